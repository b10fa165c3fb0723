' Supplies the property-grid type converters and a few geometry and lookup helpers that the nested
' profile and civil object classes use inside an AutoCAD drawing. The fixed-table converters
' translate numeric option codes to display text and back by index into two parallel arrays set in
' their constructors. The style-list converters build no list of their own and read the dropdown
' entries from the object being edited, through the descriptor context. mySectionSta flattens an
' alignment curve and a set of layer-filtered curves onto the XY plane, intersects them and
' records each crossing with its distance along the alignment. HMapProfilePoint exposes three text
' columns of its block record, and HMapVerkTypes holds shared, initially empty name and ID arrays.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Imports TORTERIO.HMap.DGMChecks

Imports System.ComponentModel
Imports System.Linq
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

Imports System.ComponentModel.Design

Imports TORTERIO.HMap.DGMExport
Imports TORTERIO.Oracle
Imports TORTERIO.Verk
Imports TORTERIO.HMap.DataBases
Imports TORTERIO.HMap.Mapping
Imports TORTERIO.TORTERIOAcadConn
Imports System.Collections.Generic

Imports Application = Autodesk.AutoCAD.ApplicationServices.Application
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application


Partial Public Class HMapObjects


#Region "HMapProfile"

    Partial Public Class HMapProfile
        Inherits HMapObjectBase

#Region "Private Types"

        Partial Friend Class HMapProfilePoint

            ''' <summary>
            ''' Reads the BLNAMEPROFILE column of pHMapBlock; a missing block gives an empty string
            ''' instead of Nothing, so callers can compare or concatenate without a null check.
            ''' </summary>
            Friend ReadOnly Property BlNameProfile() As String
                Get
                    Dim res As String = ""
                    Try
                        ' Any exception from the lookup or from CStr, for example CStr on a DBNull
                        ' value, is caught below and also turns into an empty string.
                        If Not pHMapBlock Is Nothing Then res = CStr(pHMapBlock("BLNAMEPROFILE"))
                    Catch ex As Exception
                        res = ""
                    End Try
                    Return res
                End Get
            End Property

            ''' <summary>
            ''' Same pattern for the DRAWFUNCDGM column: no block or a failed lookup or conversion
            ''' yields an empty string.
            ''' </summary>
            Friend ReadOnly Property DrawFuncDgm() As String
                Get
                    Dim res As String = ""
                    Try
                        If Not pHMapBlock Is Nothing Then res = CStr(pHMapBlock("DRAWFUNCDGM"))
                    Catch ex As Exception
                        res = ""
                    End Try
                    Return res
                End Get
            End Property

            ''' <summary>
            ''' Same pattern for the DRAWFUNCPROFILE column: no block or a failed lookup or
            ''' conversion yields an empty string.
            ''' </summary>
            Friend ReadOnly Property DrawFuncProfile() As String
                Get
                    Dim res As String = ""
                    Try
                        If Not pHMapBlock Is Nothing Then res = CStr(pHMapBlock("DRAWFUNCPROFILE"))
                    Catch ex As Exception
                        res = ""
                    End Try
                    Return res
                End Get
            End Property

        End Class

#End Region

#Region "Converters"

        Partial Private Class TypeConv_BandLabelTypes : Inherits StringConverter

            Public Sub New()
                ' The two arrays are parallel, so index i pairs a code with its text; each
                ' combined entry's code is the sum of its parts, e.g. "DGM+LTG" = 1 + 2 = 3 and
                ' "DGM+LTG+Interval" = 1 + 2 + 4 = 7.
                pValues = New Short() {1, 2, 4, 3, 5, 6, 7}
                pArr = New String() {"DGM", "LTG", "Interval", "DGM+LTG", "DGM+Interval", "LTG+Interval", "DGM+LTG+Interval"}
            End Sub

            'return true for GetStandardValuesSupported so that the drop down is displayed in the property browser
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            'provide the values for the dropdown
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                ' The dropdown offers the display strings themselves, so the text the user picks
                ' comes back through ConvertFrom.
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pArr)
            End Function

            ''' <summary>
            ''' Maps display text to its code by a case-insensitive match against the text array;
            ''' e.g. "dgm+interval" matches index 4 and returns 5. Unmatched text returns 1, the
            ''' code of "DGM".
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                Dim res As Short = 1
                Dim found As Boolean = False
                For i As Integer = pValues.GetLowerBound(0) To pValues.GetUpperBound(0)
                    If pArr(i).ToUpper = CStr(value).ToUpper Then
                        res = pValues(i)
                        found = True
                        Exit For
                    End If
                Next
                ' The function always returns a Short, never Nothing, so the bound property gets
                ' the default code 1 whenever the text is not in the table.
                Return res
            End Function

            ''' <summary>
            ''' Maps a code to its display text by comparing each code's string form with
            ''' CStr(value); e.g. value 6 matches "6" at index 5 and gives "LTG+Interval".
            ''' </summary>
            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                Dim res As String = ""
                Dim found As Boolean = False
                For i As Integer = pValues.GetLowerBound(0) To pValues.GetUpperBound(0)
                    If pValues(i).ToString = CStr(value) Then
                        res = pArr(i)
                        found = True
                        Exit For
                    End If
                Next
                ' A code outside the table falls back to the base StringConverter, so the grid
                ' shows the raw value rather than an empty cell.
                If Not found Then res = CStr(MyBase.ConvertTo(context, culture, value, destinationType))
                Return res
            End Function

        End Class

        Partial Private Class TypeConv_RasterXCUT : Inherits StringConverter

            Public Sub New()
                ' Parallel code and text arrays as in TypeConv_BandLabelTypes; code i+1 sits at
                ' index i here, so code 3 shows "bis Diagramm-Y-Max".
                pValues = New Short() {1, 2, 3}
                pArr = New String() {"bis DGM", "bis höchstes Objekt (not supported yet)", "bis Diagramm-Y-Max"}
            End Sub

            'return true for GetStandardValuesSupported so that the drop down is displayed in the property browser
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            'provide the values for the dropdown
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pArr)
            End Function

            ''' <summary>
            ''' Case-insensitive text-to-code lookup; unknown text gives 1, the code of "bis DGM".
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                Dim res As Short = 1
                Dim found As Boolean = False
                For i As Integer = pValues.GetLowerBound(0) To pValues.GetUpperBound(0)
                    If pArr(i).ToUpper = CStr(value).ToUpper Then
                        res = pValues(i)
                        found = True
                        Exit For
                    End If
                Next
                Return res
            End Function

            ''' <summary>
            ''' Code-to-text lookup by string comparison; e.g. value 2 gives the second entry, and a
            ''' code outside 1 to 3 is passed to the base StringConverter.
            ''' </summary>
            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                Dim res As String = ""
                Dim found As Boolean = False
                For i As Integer = pValues.GetLowerBound(0) To pValues.GetUpperBound(0)
                    If pValues(i).ToString = CStr(value) Then
                        res = pArr(i)
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then res = CStr(MyBase.ConvertTo(context, culture, value, destinationType))
                Return res
            End Function

        End Class

        Partial Friend Class BlockPositionConverter : Inherits StringConverter

            Public Sub New()
                ' Parallel arrays where index i pairs option code pOptionsToUse(i) with text
                ' pOptionsToShow(i); e.g. code 4 pairs with "über Diagramm". Code 0 at index 0 is
                ' also the fallback in both conversion directions.
                pOptionsToUse = New Integer() {0, 1, 2, 4, 8}
                pOptionsToShow = New String() {"deaktiviert", "auf DGM-Profil", "auf LTG-Profil", "über Diagramm", "auf Diagrammbasislinie"}
            End Sub

            'return true for GetStandardValuesSupported so that the drop down is displayed in the property browser
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            ''' <summary>
            ''' Exclusive standard values keep the grid from accepting typed text, so only the five
            ''' listed options can be set.
            ''' </summary>
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            'provide the values for the dropdown
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                ' Unlike the other fixed-table converters, the dropdown holds the integer codes,
                ' and the grid shows each one as text through ConvertTo.
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pOptionsToUse)
            End Function

            ''' <summary>
            ''' Matching here is exact and case-sensitive, unlike the other converters; text that
            ''' matches no entry returns 0, the "deaktiviert" code.
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                Dim res As Integer = 0
                Dim found As Boolean = False
                For i As Integer = pOptionsToUse.GetLowerBound(0) To pOptionsToUse.GetUpperBound(0)
                    If pOptionsToShow(i) = CStr(value) Then
                        res = pOptionsToUse(i)
                        found = True
                        Exit For
                    End If
                Next
                Return res
            End Function

            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                ' Starting from the text of index 0 means an unknown code shows as "deaktiviert"
                ' instead of going to the base converter.
                Dim res As String = pOptionsToShow(0)
                Dim found As Boolean = False
                For i As Integer = pOptionsToUse.GetLowerBound(0) To pOptionsToUse.GetUpperBound(0)
                    ' Val parses the leading number of the value's text form, so an integer or a
                    ' numeric string both work; e.g. "8" gives 8 and selects "auf
                    ' Diagrammbasislinie", and a non-numeric value gives 0.
                    If pOptionsToUse(i) = CInt(Val(value)) Then
                        res = pOptionsToShow(i)
                        found = True
                        Exit For
                    End If
                Next
                Return res
            End Function

        End Class

#End Region

#Region "Section Stations"

        ''' <summary>
        ''' One crossing of a section curve with an alignment: the crossing point and its station,
        ''' the distance from the alignment's start along the flattened alignment.
        ''' </summary>
        Private Class mySectionSta
            ''' <summary>
            ''' Shared by every instance: the Z axis is both the plane normal used for flattening
            ''' and the direction used to find the closest point on the flattened alignment.
            ''' </summary>
            Private Shared pBaseVector As Vector3d = Vector3d.ZAxis
            ''' <summary>
            ''' The XY plane through the origin; curves projected onto it lose their elevation, so
            ''' crossings are found in plan view whatever the Z values of the source curves.
            ''' </summary>
            Private Shared pBasePlane As Plane = New Plane(Point3d.Origin, pBaseVector)
            Private pPnt As Point3d
            Private pSta As Double = 0

            Public Sub New(ByVal Pnt As Point3d, ByVal Sta As Double)
                pPnt = Pnt
                pSta = Sta
            End Sub

            ''' <summary>
            ''' Flattens the alignment once, gathers curves through selectMultipleCurves with the
            ''' layer filter, then intersects each flattened curve with the flattened alignment and
            ''' collects one entry per crossing. The result keeps selection order and intersection
            ''' order and is not sorted by station; it is empty when nothing is gathered or nothing
            ''' crosses.
            ''' </summary>
            Public Shared Function getSectionStas(ByRef TrAct As Transaction, _
                                                  ByRef AcadDoc As Document, _
                                                  ByRef Alignment As Curve, _
                                                  ByVal SourceCurveLayerFilter As String) As List(Of mySectionSta)
                Dim res As New List(Of mySectionSta)
                ' The projected alignment is a new entity outside the database, so it is disposed
                ' near the end of this function.
                Dim setAlign As Curve = Alignment.GetOrthoProjectedCurve(pBasePlane)

                ' Semicolon-separated layer names are rewritten to commas before being passed on,
                ' e.g. "A;B" becomes "A,B".
                Dim Layers As String = SourceCurveLayerFilter.Replace(";", ",").Trim
                Dim oids As ObjectIdCollection = TORTERIOAcTools.selectMultipleCurves(AcadDoc, _
                                                                                 "", _
                                                                                 Layers, _
                                                                                 True, _
                                                                                 False, True, False, False, False)
                ' A Nothing or empty selection skips the loop, and the function returns an empty
                ' list.
                If Not oids Is Nothing AndAlso oids.Count > 0 Then

                    For Each oid As ObjectId In oids
                        ' Invalid or erased IDs are skipped instead of being opened, since the
                        ' transaction cannot read an erased object.
                        If oid.IsValid AndAlso (Not oid.IsErased) Then
                            Dim cv As Curve = Nothing
                            Try
                                ' The source curve is opened read-only in the caller's transaction
                                ' and only its projected copy is used; a non-curve entity fails
                                ' the DirectCast and is skipped by the outer Catch.
                                cv = DirectCast(TrAct.GetObject(oid, OpenMode.ForRead), Curve).GetOrthoProjectedCurve(pBasePlane)
                                Dim pnts As New Autodesk.AutoCAD.Geometry.Point3dCollection
                                ' OnBothOperands keeps only crossings that lie within both curves,
                                ' not on extensions of either one.
                                cv.IntersectWith(setAlign, Intersect.OnBothOperands, pnts, IntPtr.Zero, IntPtr.Zero)
                                If Not pnts Is Nothing AndAlso pnts.Count > 0 Then
                                    For Each pnt As Point3d In pnts
                                        Try
                                            ' The crossing is snapped to the flattened alignment
                                            ' along the Z axis without extending it, and the
                                            ' distance to that point is the station; e.g. a
                                            ' crossing 25 units along the alignment from its start
                                            ' gives sta = 25.
                                            Dim sta As Double = setAlign.GetDistAtPoint(setAlign.GetClosestPointTo(pnt, pBaseVector, False))
                                            ' A point whose station cannot be computed is dropped
                                            ' alone by the empty Catch, while the other crossings
                                            ' of the same curve are still added.
                                            res.Add(New mySectionSta(pnt, sta))
                                        Catch ex As Exception
                                        End Try
                                    Next
                                End If
                            Catch ex As Exception
                            Finally
                                ' The projected copy is disposed in Finally so it is freed whether
                                ' or not the intersection or station lookup threw.
                                If Not cv Is Nothing Then cv.Dispose()
                            End Try
                        End If
                    Next
                End If
                ' The projected alignment is disposed after every curve has been intersected with
                ' it, since it is used until the loop ends.
                If Not setAlign Is Nothing Then setAlign.Dispose() : setAlign = Nothing
                Return res
            End Function

            ''' <summary>
            ''' The station recorded for this crossing, as computed in getSectionStas.
            ''' </summary>
            Friend ReadOnly Property Sta0() As Double
                Get
                    Return pSta
                End Get
            End Property

        End Class

#End Region

    End Class 'profile

#End Region


    Partial Public Class HMapCivilAlignment : Inherits HMapObjectBase

        ''' <summary>
        ''' Dropdown of style names read from pStyleNameList of the HMapCivilAlignment being edited;
        ''' the exclusive flag limits input to those names.
        ''' </summary>
        Private Class TypeConv_StyleNameList : Inherits StringConverter

            Public Sub New()
            End Sub

            'return true for GetStandardValuesSupported so that the drop down is displayed in the property browser
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            'provide the values for the dropdown
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim rv As TypeConverter.StandardValuesCollection = Nothing
                Try
                    ' If the edited instance is not an HMapCivilAlignment the cast throws, the
                    ' empty Catch swallows it and Nothing is returned.
                    With DirectCast(context.Instance, HMapCivilAlignment)
                        rv = New System.ComponentModel.TypeConverter.StandardValuesCollection(.pStyleNameList)
                    End With

                Catch ex As Exception

                End Try
                Return rv
            End Function

        End Class

        ''' <summary>
        ''' Same lookup as TypeConv_StyleNameList but reading pLabelStyleNameList of the edited
        ''' alignment.
        ''' </summary>
        Private Class TypeConv_LabelStyleNameList : Inherits StringConverter

            Public Sub New()
            End Sub

            'return true for GetStandardValuesSupported so that the drop down is displayed in the property browser
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            'provide the values for the dropdown
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim rv As TypeConverter.StandardValuesCollection = Nothing
                Try
                    With DirectCast(context.Instance, HMapCivilAlignment)
                        rv = New System.ComponentModel.TypeConverter.StandardValuesCollection(.pLabelStyleNameList)
                    End With

                Catch ex As Exception

                End Try
                Return rv
            End Function

        End Class


    End Class ' HMapCivilAlignment


    Partial Public Class HMapCivilProfile : Inherits HMapObjectBase

        ''' <summary>
        ''' Dropdown of style names from pStyleNameList of the HMapCivilProfile being edited; any
        ''' failed cast or list read makes GetStandardValues return Nothing.
        ''' </summary>
        Private Class TypeConv_StyleNameList : Inherits StringConverter

            Public Sub New()
            End Sub

            'return true for GetStandardValuesSupported so that the drop down is displayed in the property browser
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            'provide the values for the dropdown
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim rv As TypeConverter.StandardValuesCollection = Nothing
                Try
                    With DirectCast(context.Instance, HMapCivilProfile)
                        rv = New System.ComponentModel.TypeConverter.StandardValuesCollection(.pStyleNameList)
                    End With

                Catch ex As Exception

                End Try
                Return rv
            End Function

        End Class


    End Class ' HMapCivilProfile

    Partial Public Class HMapCivilProfileView : Inherits HMapObjectBase

        ''' <summary>
        ''' Dropdown of style names from pStyleNameList of the HMapCivilProfileView being edited,
        ''' limited to those names by the exclusive flag.
        ''' </summary>
        Private Class TypeConv_StyleNameList : Inherits StringConverter

            Public Sub New()
            End Sub

            'return true for GetStandardValuesSupported so that the drop down is displayed in the property browser
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            'provide the values for the dropdown
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim rv As TypeConverter.StandardValuesCollection = Nothing
                Try
                    With DirectCast(context.Instance, HMapCivilProfileView)
                        rv = New System.ComponentModel.TypeConverter.StandardValuesCollection(.pStyleNameList)
                    End With

                Catch ex As Exception

                End Try
                Return rv
            End Function

        End Class

        ''' <summary>
        ''' Same lookup on the edited profile view, reading pDataBandStyleNameList for the data band
        ''' style choices.
        ''' </summary>
        Private Class TypeConv_DataBandStyleNameList : Inherits StringConverter

            Public Sub New()
            End Sub

            'return true for GetStandardValuesSupported so that the drop down is displayed in the property browser
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            'provide the values for the dropdown
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim rv As TypeConverter.StandardValuesCollection = Nothing
                Try
                    With DirectCast(context.Instance, HMapCivilProfileView)
                        rv = New System.ComponentModel.TypeConverter.StandardValuesCollection(.pDataBandStyleNameList)
                    End With

                Catch ex As Exception

                End Try
                Return rv
            End Function

        End Class

        ''' <summary>
        ''' Same lookup on the edited profile view, reading pSectionBandStyleNameList for the
        ''' section band style choices.
        ''' </summary>
        Private Class TypeConv_SectionBandStyleNameList : Inherits StringConverter

            Public Sub New()
            End Sub

            'return true for GetStandardValuesSupported so that the drop down is displayed in the property browser
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            'provide the values for the dropdown
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim rv As TypeConverter.StandardValuesCollection = Nothing
                Try
                    With DirectCast(context.Instance, HMapCivilProfileView)
                        rv = New System.ComponentModel.TypeConverter.StandardValuesCollection(.pSectionBandStyleNameList)
                    End With

                Catch ex As Exception

                End Try
                Return rv
            End Function

        End Class

        ''' <summary>
        ''' Shows a Boolean as direction text: True is "links nach rechts" and False is "rechts nach
        ''' links", so the True/False choices of BooleanConverter appear as those two strings.
        ''' </summary>
        Private Class TypeConv_Direction : Inherits BooleanConverter

            Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                ' Any text whose upper-case form starts with "LINKS" gives True, e.g. "links nach
                ' rechts"; every other text, including "rechts nach links", gives False.
                Return value.ToString.ToUpper.StartsWith("LINKS")
            End Function

            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                ' IIf yields the text for True or False, and ToString turns the Object result into
                ' the String the grid displays.
                Return IIf(value, "links nach rechts", "rechts nach links").ToString
            End Function

        End Class

    End Class ' HMapCivilProfileView


    Partial Public Class HMapCivilSampleLine : Inherits HMapObjectBase

        ''' <summary>
        ''' Dropdown of sample line style names from the HMapCivilSampleLine being edited; handles
        ''' both a single edited object and a multi-selection.
        ''' </summary>
        Private Class TypeConv_SampleLineStyleNameList : Inherits StringConverter

            Public Sub New()
            End Sub

            'return true for GetStandardValuesSupported so that the drop down is displayed in the property browser
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            'provide the values for the dropdown
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim rv As TypeConverter.StandardValuesCollection = Nothing
                Try
                    ' With several objects selected, the grid passes an array as the instance; the
                    ' list is then taken from the first element only.
                    If IsArray(context.Instance) Then
                        rv = New System.ComponentModel.TypeConverter.StandardValuesCollection(CType(context.Instance(0), HMapCivilSampleLine).pSampleLineStyleNameList)
                    Else
                        With DirectCast(context.Instance, HMapCivilSampleLine)
                            rv = New System.ComponentModel.TypeConverter.StandardValuesCollection(.pSampleLineStyleNameList)
                        End With
                    End If

                Catch ex As Exception

                End Try
                Return rv
            End Function

        End Class

        ''' <summary>
        ''' Dropdown of sample label style names from pSampleLabelStyleNameList; it casts the
        ''' instance directly, so an array instance makes the cast fail and Nothing is returned.
        ''' </summary>
        Private Class TypeConv_SampleLabelStyleNameList : Inherits StringConverter

            Public Sub New()
            End Sub

            'return true for GetStandardValuesSupported so that the drop down is displayed in the property browser
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            'provide the values for the dropdown
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim rv As TypeConverter.StandardValuesCollection = Nothing
                Try
                    With DirectCast(context.Instance, HMapCivilSampleLine)
                        rv = New System.ComponentModel.TypeConverter.StandardValuesCollection(.pSampleLabelStyleNameList)
                    End With

                Catch ex As Exception

                End Try
                Return rv
            End Function

        End Class

    End Class ' HMapCivilSampleLine


    Partial Public Class HMapCivilSectionLine : Inherits HMapObjectBase

        ''' <summary>
        ''' Dropdown of section line style names from pSectionLineStyleNameList of the
        ''' HMapCivilSectionLine being edited.
        ''' </summary>
        Private Class TypeConv_SectionLineStyleNameList : Inherits StringConverter

            Public Sub New()
            End Sub

            'return true for GetStandardValuesSupported so that the drop down is displayed in the property browser
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            'provide the values for the dropdown
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim rv As TypeConverter.StandardValuesCollection = Nothing
                Try
                    With DirectCast(context.Instance, HMapCivilSectionLine)
                        rv = New System.ComponentModel.TypeConverter.StandardValuesCollection(.pSectionLineStyleNameList)
                    End With

                Catch ex As Exception

                End Try
                Return rv
            End Function

        End Class

        ''' <summary>
        ''' Same lookup on the edited section line, reading pSectionLineLabelStyleNameList for the
        ''' label style choices.
        ''' </summary>
        Private Class TypeConv_SectionLineLabelStyleNameList : Inherits StringConverter

            Public Sub New()
            End Sub

            'return true for GetStandardValuesSupported so that the drop down is displayed in the property browser
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            'provide the values for the dropdown
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim rv As TypeConverter.StandardValuesCollection = Nothing
                Try
                    With DirectCast(context.Instance, HMapCivilSectionLine)
                        rv = New System.ComponentModel.TypeConverter.StandardValuesCollection(.pSectionLineLabelStyleNameList)
                    End With

                Catch ex As Exception

                End Try
                Return rv
            End Function

        End Class

    End Class ' HMapCivilSectionLine

    Partial Public Class HMapCivilSectionView : Inherits HMapObjectBase

        ''' <summary>
        ''' Dropdown of style names from pStyleNameList of the HMapCivilSectionView being edited; a
        ''' failed cast or list read gives Nothing.
        ''' </summary>
        Private Class TypeConv_StyleNameList : Inherits StringConverter

            Public Sub New()
            End Sub

            'return true for GetStandardValuesSupported so that the drop down is displayed in the property browser
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            'provide the values for the dropdown
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                Dim rv As TypeConverter.StandardValuesCollection = Nothing
                Try
                    With DirectCast(context.Instance, HMapCivilSectionView)
                        rv = New System.ComponentModel.TypeConverter.StandardValuesCollection(.pStyleNameList)
                    End With

                Catch ex As Exception

                End Try
                Return rv
            End Function

        End Class

    End Class ' HMapCivilSectionView


    ''' <summary>
    ''' Base class für Verk Objects, kümmert sich ums liegen und stehen
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public MustInherit Class HMapVerkBase
        Inherits HMapObjects.HMapObjectBase

        ''' <summary>
        ''' HMAP Typeklasse, like Faktoren in ORACLE
        ''' </summary>
        ''' <remarks></remarks>
        Public Class HMapVerkTypes

            ''' <summary>
            ''' Shared by every instance of HMapVerkTypes, so all callers see the same type
            ''' definitions.
            ''' </summary>
            Private Shared HMapVerkTypeDefs As New Collection
            ''' <summary>
            ''' Name arrays start as empty arrays rather than Nothing, so Length is 0 and loops run
            ''' zero times until they are filled.
            ''' </summary>
            Private Shared pVerkTypeDefNamesF() As String = {}
            Private Shared pVerkTypeDefNamesL() As String = {}
            Private Shared pVerkTypeDefNamesP() As String = {}

            ''' <summary>
            ''' The ID arrays start empty in the same way, and each one is declared beside a name
            ''' array with the same F, L or P suffix.
            ''' </summary>
            Private Shared pVerkTypeDefIDsF() As Integer = {}
            Private Shared pVerkTypeDefIDsL() As Integer = {}
            Private Shared pVerkTypeDefIDsP() As Integer = {}

            ''' <summary>
            ''' A further shared pair with the PPL suffix, also starting as empty name and ID
            ''' arrays.
            ''' </summary>
            Private Shared pVerkTypeDefNamesPPL() As String = {}
            Private Shared pVerkTypeDefIDsPPL() As Integer = {}

        End Class

    End Class


End Class
