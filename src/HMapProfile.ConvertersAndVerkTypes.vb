' Provides property-grid converters that map numeric option codes to German display labels for
' profile and traffic-line objects. It also has a helper that finds the stations where curves on
' chosen layers cross an alignment in plan, and the loader for traffic-type definitions from a
' semicolon-separated configuration file. getConfigFileData reads the file line by line and hands
' each line to HMapVerkTypeDef.createType, which parses it and, on success, appends its ID and
' name to shared per-type arrays. getConfigFileData then stores each new definition in a shared
' keyed collection and fills the combo boxes from those arrays. CalcTypeConverter reads the shared
' line-type arrays when it is built, so the configuration must be loaded before such a converter
' is created.
Option Explicit On
Option Strict On
Option Infer On

Imports System.Windows.Forms

Imports BricscadApp

Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime

Imports TORTERIO.HMap.DBxBase
Imports TORTERIO.TORTERIOTools.TypeDescriptor
Imports TORTERIO.HMap.CalcFunctions
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.HMap.TORTERIOAutoCADTools
Imports TORTERIO.TORTERIOTools
Imports Bricscad.ApplicationServices


Partial Public Class HMapObjects

#Region "grafische Objekte"
    Partial Public Class HMapProfile
        Inherits HMapObjectBase

#Region "Type-Converter-Klassen z.T. in AutoCAD-unabhängiger Datei"
        Partial Private Class TypeConv_BandLabelTypes
            Inherits System.ComponentModel.StringConverter

            ''' <summary>
            ''' Turns a label picked or typed in the grid back into its code by comparing it
            ''' case-insensitively with each entry of the label array and returning the value-array
            ''' entry at the same index as Short. Text that matches no label yields 1, so an unknown
            ''' label becomes code 1 instead of raising an error.
            ''' </summary>
            Public Overrides Function ConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
                Dim Res As Short = 1S
                Dim found As Boolean = False
                For i = pValues.GetLowerBound(0) To pValues.GetUpperBound(0)
                    If pArr(i).ToUpper = CStr(value).ToUpper Then
                        Res = CShort(pValues(i))
                        found = True : Exit For 'exits for...next
                    End If
                Next
                Return Res
            End Function

            ''' <summary>
            ''' Finds the label for a code by comparing each code's string form with the value's
            ''' string form, so a Short 2 and the text "2" both match code 2. When no code matches,
            ''' the base StringConverter produces the text, so an unknown code is still shown.
            ''' </summary>
            Public Overrides Function ConvertTo(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As System.Type) As Object
                'Called automatically by TypeDescriptor-Browser to present values as text

                Dim Res = ""
                Dim found As Boolean = False
                For i = pValues.GetLowerBound(0) To pValues.GetUpperBound(0)
                    If pValues(i).ToString = CStr(value) Then
                        Res = pArr(i)
                        found = True : Exit For
                    End If
                Next
                If Not found Then Res = CStr(MyBase.ConvertTo(context, culture, value, destinationType))
                Return Res
            End Function

        End Class

        ''' <summary>
        ''' Offers the three cut-height options as a drop-down of labels, mapped by index to the
        ''' Short codes 1, 2 and 3. GetStandardValuesExclusive is not overridden, so the grid also
        ''' accepts typed text, and ConvertFrom turns any non-matching text into 1.
        ''' </summary>
        Private Class TypeConv_RasterXCUT
            Inherits System.ComponentModel.StringConverter

            ''' <summary>
            ''' Parallel arrays: pValues(i) belongs to pArr(i), so both must keep the same length
            ''' and order.
            ''' </summary>
            Private pValues() As Short
            Private pArr() As String

            Public Sub New()
                MyBase.New()
                ' ReDim with upper bound 2 gives three elements, indices 0 to 2.
                ReDim pValues(2)
                pValues(0) = 1S : pValues(1) = 2S : pValues(2) = 3S 'short
                ReDim pArr(2)
                pArr(0) = "bis DGM"
                pArr(1) = "bis höchstes Objekt (not supported yet)"
                pArr(2) = "bis Diagramm-Y-Max"
            End Sub
            Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            ''' <summary>
            ''' The drop-down lists the labels, not the codes; the chosen label then goes through
            ''' ConvertFrom to become its code.
            ''' </summary>
            Public Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                'Set the values for the dropdown box
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pArr)
            End Function

            ''' <summary>
            ''' Example: "BIS DGM" matches index 0 ignoring case and returns 1S. "xyz" matches
            ''' nothing and also returns 1S, so a typo falls back to the first option.
            ''' </summary>
            Public Overrides Function ConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
                Dim Res As Short = 1S
                Dim found As Boolean = False
                For i = pValues.GetLowerBound(0) To pValues.GetUpperBound(0)
                    If pArr(i).ToUpper = CStr(value).ToUpper Then
                        Res = CShort(pValues(i))
                        found = True : Exit For 'exits for...next
                    End If
                Next
                Return Res
            End Function

            ''' <summary>
            ''' Example: a stored 3 matches pValues(2) and shows the third label. A stored 7 matches
            ''' nothing and is shown as "7" through the base converter.
            ''' </summary>
            Public Overrides Function ConvertTo(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As System.Type) As Object
                'Called automatically by TypeDescriptor-Browser to present values as text

                Dim Res = ""
                Dim found As Boolean = False
                For i = pValues.GetLowerBound(0) To pValues.GetUpperBound(0)
                    If pValues(i).ToString = CStr(value) Then
                        Res = pArr(i)
                        found = True : Exit For
                    End If
                Next
                If Not found Then Res = CStr(MyBase.ConvertTo(context, culture, value, destinationType))
                Return Res
            End Function

        End Class

        ''' <summary>
        ''' Maps the integer block-position options 0, 1, 2, 4 and 8 to their German labels. Unlike
        ''' the other converters, the standard values here are the integers themselves and are
        ''' exclusive, so the grid shows only a closed drop-down and asks ConvertTo for each entry's
        ''' label.
        ''' </summary>
        Friend Class BlockPositionConverter
            Inherits System.ComponentModel.StringConverter

            ''' <summary>
            ''' Parallel arrays: pOptionsToUse(i) is shown as pOptionsToShow(i). The codes are not
            ''' consecutive, so a code's position in the array, not its value, selects the label.
            ''' </summary>
            Private pOptionsToUse() As Integer
            Private pOptionsToShow() As String

            Public Sub New()
                MyBase.New()
                pOptionsToUse = New Integer() {0, 1, 2, 4, 8}
                pOptionsToShow = New String() {"deaktiviert", "auf DGM-Profil", "auf LTG-Profil", "über Diagramm", "auf Diagrammbasislinie"}
            End Sub

            Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesExclusive(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                'Set the values for the dropdown box
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pOptionsToUse)
            End Function

            ''' <summary>
            ''' Matching here is exact and case-sensitive, unlike TypeConv_RasterXCUT. Any text that
            ''' is not one of the labels yields 0, the first option.
            ''' </summary>
            Public Overrides Function ConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
                Dim found As Boolean = False
                Dim Res As Integer = 0
                For i = pOptionsToUse.GetLowerBound(0) To pOptionsToUse.GetUpperBound(0)
                    If pOptionsToShow(i) = CStr(value) Then
                        Res = CInt(pOptionsToUse(i)) : found = True : Exit For
                    End If
                Next
                Return Res
            End Function
            ''' <summary>
            ''' Val reads the leading number of the value, so code 4 matches index 3 and shows the
            ''' fourth label. A number that is not one of the five codes, such as 3, falls back to
            ''' the first label instead of the base converter. Label text passed in reads as 0 and
            ''' therefore also shows the first label.
            ''' </summary>
            Public Overrides Function ConvertTo(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As System.Type) As Object
                Dim Res = pOptionsToShow(0)
                Dim found As Boolean = False
                For i = pOptionsToUse.GetLowerBound(0) To pOptionsToUse.GetUpperBound(0)
                    If pOptionsToUse(i) = CInt(Val(value)) Then
                        Res = CStr(pOptionsToShow(i)) : found = True : Exit For
                    End If
                Next
                Return Res
            End Function

        End Class

#End Region

#Region "Hilfsobjekt für Nullmerkung der Stationen"
        ''' <summary>
        ''' Pairs a crossing point with its station, which is the distance from the start of the
        ''' alignment measured along the alignment's XY projection.
        ''' </summary>
        Private Class mySectionSta
            'hält die Punkte und Stationen der Querschnittslinien (Beginn bzw. Ende Querschnitt) auf der Achslinie
            Private Shared pBaseVector As Vector3d = Vector3d.ZAxis 'Entity must be orthogonal to this vector (vertical)
            ''' <summary>
            ''' Shared by all instances: the XY plane through the origin. Both the alignment and the
            ''' crossing curves are projected onto it, so their crossings are found in plan
            ''' regardless of elevation.
            ''' </summary>
            Private Shared pBasePlane As New Plane(Point3d.Origin, pBaseVector)

            Private pPnt As Point3d
            Private pSta As Double = 0
            Public Sub New(ByVal Pnt As Point3d, ByVal Sta As Double)
                pPnt = Pnt : pSta = Sta
            End Sub
            ''' <summary>
            ''' Returns one entry per crossing of the alignment with any curve on the filtered
            ''' layers, so a curve that crosses twice gives two entries. The list is not sorted; it
            ''' follows selection and intersection order, and it is empty when nothing is selected
            ''' or nothing crosses. The caller's transaction must be active, because the selected
            ''' curves are opened through it, and only the projected copies made here are disposed.
            ''' </summary>
            Public Shared Function getSectionStas(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef Alignment As Curve, SourceCurveLayerFilter As String) As List(Of mySectionSta)
                Dim res As New List(Of mySectionSta)
                ' GetOrthoProjectedCurve creates a new curve outside the database, which is why it
                ' is disposed at the end. An exception at this step is not caught and leaves the
                ' method.
                Dim curAlignment As Curve = Alignment.GetOrthoProjectedCurve(pBasePlane)

                ' The filter arrives semicolon-separated and is passed on comma-separated, so
                ' "A;B" becomes "A,B".
                Dim AutoCADLayers As String = SourceCurveLayerFilter.Replace(";", ",").Trim()
                Dim lcoll As ObjectIdCollection = TORTERIOAcadConn.TORTERIOAcTools.selectMultipleCurves(AcadDoc, "", AutoCADLayers, True, False, True, False, False, False)
                If (lcoll IsNot Nothing AndAlso lcoll.Count > 0) Then
                    For Each id As ObjectId In lcoll
                        ' Invalid or already erased ids are skipped without being opened.
                        If id.IsValid AndAlso Not id.IsErased Then
                            Dim crv As Curve = Nothing
                            Try
                                ' Each curve is projected onto the same plane as the alignment so
                                ' IntersectWith compares both in plan. A failure while opening,
                                ' projecting or intersecting skips only this curve.
                                crv = CType(TrAct.GetObject(id, OpenMode.ForRead), Curve).GetOrthoProjectedCurve(pBasePlane)
                                Dim collPnt As New Point3dCollection
                                ' OnBothOperands keeps only crossings that lie on both curves, not
                                ' on their extensions.
                                crv.IntersectWith(curAlignment, Intersect.OnBothOperands, collPnt, IntPtr.Zero, IntPtr.Zero)
                                If collPnt IsNot Nothing AndAlso collPnt.Count > 0 Then
                                    For Each pnt As Point3d In collPnt
                                        Try
                                            ' The crossing is snapped to the projected alignment
                                            ' along the Z axis without extension, and the length
                                            ' from the alignment's start to that point is the
                                            ' station. Example: a crossing 25 units along a
                                            ' straight projected alignment gives 25. A point that
                                            ' fails here is dropped, and the curve's other
                                            ' crossings are kept.
                                            Dim dat As Double = curAlignment.GetDistAtPoint(curAlignment.GetClosestPointTo(pnt, pBaseVector, False))
                                            res.Add(New mySectionSta(pnt, dat))
                                        Catch ex As System.Exception
                                        End Try
                                    Next
                                End If
                            Catch ex As System.Exception
                            Finally
                                ' Only the projected copy is disposed; the opened original stays
                                ' with the transaction.
                                If crv IsNot Nothing Then crv.Dispose()
                            End Try
                        End If
                    Next
                End If

                ' The projected alignment is disposed only after every curve has been intersected
                ' with it.
                If curAlignment IsNot Nothing Then
                    curAlignment.Dispose() : curAlignment = Nothing
                End If
                Return res
            End Function

            Friend ReadOnly Property Sta0() As Double
                Get
                    Return pSta
                End Get
            End Property

        End Class

#End Region

    End Class

    Partial Public MustInherit Class HMapVerkBase
        Inherits HMapObjectBase

#Region "SBK-Verkehrsobjekte: Haupttypen Verkehrsflaechen bzw. Verkehrslinien bzw. Parklatzlinien bzw. Symbol"

#Region "Konfig-Objekt für Verkehrstypen"

#Region "Steuerung über Konfigurationsfile"

        ''' <summary>
        ''' Holds the loaded traffic-type definitions and, for each main type, parallel arrays of
        ''' their IDs and names that feed combo boxes and grid drop-downs. All members are Shared,
        ''' so one configuration applies to the whole process.
        ''' </summary>
        Public Class HMapVerkTypes
            ''' <summary>
            ''' Keyed by HMapVerkTypeDef.Key, which lets getConfigFileData keep only the first
            ''' definition for each ID.
            ''' </summary>
            Public Shared HMapVerkTypeDefs As New Collection 'key = ID-Wert als string = typedef.Key

            ''' <summary>
            ''' Names and IDs at the same index belong to the same definition. The arrays start
            ''' empty, with upper bound -1, and only HMapVerkTypeDef.createType grows them after a
            ''' line has parsed in full; L and LS types share the L arrays.
            ''' </summary>
            Friend Shared pVerkTypeDefNamesF() As String = {}
            Friend Shared pVerkTypeDefNamesL() As String = {}
            Friend Shared pVerkTypeDefNamesP() As String = {}
            Friend Shared pVerkTypeDefIDsF() As Integer = {}
            Friend Shared pVerkTypeDefIDsL() As Integer = {}
            Friend Shared pVerkTypeDefIDsP() As Integer = {}
            Friend Shared pVerkTypeDefNamesPPL() As String = {}
            Friend Shared pVerkTypeDefIDsPPL() As Integer = {}


            ''' <summary>
            ''' Loads the configuration file named in the settings and fills the surface, line and
            ''' parking-line combo boxes, selecting the first entry of each. Returns True only when
            ''' at least one definition was loaded. A missing file name, a missing file, too few
            ''' lines and exceptions are reported through the messaging class. An unset setting, or
            ''' a file without a usable definition, returns False with no message from this method.
            ''' Point-type names are loaded but not put into any combo box.
            ''' </summary>
            Public Shared Function getConfigFileData(ByRef CombVFlaechen As ComboBox, ByRef CombVLinien As ComboBox, ByRef CombVParkplatzLinien As ComboBox) As Boolean
                Dim res As Boolean = False
                Dim fnameTemp = ""
                Try
                    ' The collection is emptied before each load, or created if it is Nothing.
                    If HMapVerkTypeDefs Is Nothing Then HMapVerkTypeDefs = New Collection Else HMapVerkTypeDefs.Clear()

                    If My.Settings.HMapConfigFile_Verkehr IsNot Nothing Then
                        ' The placeholder in the configured path is replaced by the apps-path
                        ' setting, so placeholder\types.txt becomes the apps path followed by
                        ' \types.txt.
                        fnameTemp = Replace(My.Settings.HMapConfigFile_Verkehr.Trim, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)
                        If fnameTemp.Length > 0 Then
                            If My.Computer.FileSystem.FileExists(fnameTemp) Then
                                'einlesen Datei
                                Dim allCont = My.Computer.FileSystem.ReadAllText(fnameTemp, System.Text.Encoding.Default)
                                ' Lines are split on CRLF only, so a file with LF-only endings
                                ' arrives as a single line. The text is read with the system
                                ' default encoding, so non-ASCII characters in names depend on the
                                ' file using that code page.
                                Dim allLines() As String = Split(allCont, vbCrLf)
                                ' An upper bound above 0 needs at least one line break; a file
                                ' holding a single definition without a trailing CRLF is reported
                                ' as having no valid data.
                                If allLines IsNot Nothing AndAlso allLines.GetUpperBound(0) > 0 Then
                                    Dim cntlines As Integer = allLines.GetUpperBound(0)
                                    For i = 0 To cntlines
                                        ' Lines whose first field is not a known type, or that
                                        ' fail to parse, come back as Nothing and are skipped. For
                                        ' a repeated ID, only the first definition enters the
                                        ' collection.
                                        Dim lDef As HMapVerkTypeDef = HMapVerkTypeDef.createType(allLines(i))
                                        If lDef IsNot Nothing AndAlso Not HMapVerkTypeDefs.Contains(lDef.Key) Then
                                            HMapVerkTypeDefs.Add(lDef, lDef.Key)
                                        End If
                                    Next
                                    ' Items are appended to whatever the combo boxes already hold.
                                    ' LS definitions appear in the line combo because they share
                                    ' the L arrays.
                                    If HMapVerkTypeDefs.Count > 0 Then
                                        CombVFlaechen.Items.AddRange(pVerkTypeDefNamesF) : If CombVFlaechen.Items.Count > 0 Then CombVFlaechen.SelectedIndex = 0
                                        CombVLinien.Items.AddRange(pVerkTypeDefNamesL) : If CombVLinien.Items.Count > 0 Then CombVLinien.SelectedIndex = 0
                                        CombVParkplatzLinien.Items.AddRange(pVerkTypeDefNamesPPL) : If CombVParkplatzLinien.Items.Count > 0 Then CombVParkplatzLinien.SelectedIndex = 0
                                        res = True
                                    End If
                                Else
                                    TORTERIOMessaging.MessageAdd("keine gültigen Daten in Konfigurationsdatei für Verkehrsobjekte ('" & fnameTemp & "')", "TORTERIO.HMap.HMapObjects.HMapVerkBase.HMapVerkTypes.getConfigFileData", Nothing, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                                End If
                            Else
                                TORTERIOMessaging.MessageAdd("Konfigurationsdatei für Verkehrsobjekte nicht vorhanden ('" & fnameTemp & "')", "TORTERIO.HMap.HMapObjects.HMapVerkBase.HMapVerkTypes.getConfigFileData", Nothing, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                            End If
                        Else
                            TORTERIOMessaging.MessageAdd("keine Konfigurationsdatei für Verkehrsobjekte definiert", "TORTERIO.HMap.HMapObjects.HMapVerkBase.HMapVerkTypes.getConfigFileData", Nothing, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                        End If
                    End If
                Catch ex As System.Exception
                    ' Any exception, including file access errors, ends the load with False;
                    ' definitions already added stay in the collection.
                    TORTERIOMessaging.MessageAdd("Fehler bei Einlesen der Konfigurationsdatei für Verkehrsobjekte ('" & fnameTemp & "')", "TORTERIO.HMap.HMapObjects.HMapVerkBase.HMapVerkTypes.getConfigFileData", Nothing, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                End Try
                Return res
            End Function
        End Class

        ''' <summary>
        ''' One traffic type parsed from a configuration line. Which fields are filled depends on
        ''' MainType, and the others keep their defaults.
        ''' </summary>
        Public Class HMapVerkTypeDef
            Public ID As Integer = -1 'required
            Public Name As String = "" 'required
            Public Desc As String = "" 'required
            Public MainType As String = "" 'required
            Public SubType As String = "Default" 'required
            Public FBlockName_Fill As String = "" 'nur Typ F
            Public FBlockName_Direction As String = "" 'nur Typ F
            Public FBlockScale_Fill As Double = 1 'nur Typ F
            Public FBlockScale_Direction As Double = 1 'nur Typ F
            Public BlName As String = "" 'nur Typ LS 
            Public BlScaleX As Double 'nur Typ LS 
            Public BlScaleY As Double 'nur Typ LS 
            Public BlRotate As Double 'nur Typ LS Rotation angle in degrees, relative to x-Axis
            ''' <summary>
            ''' LDistA to LDistF are read for L and PPL lines; LS lines fill only LDistA.
            ''' </summary>
            Public LDistA As Double 'nur Typ L 
            Public LDistB As Double 'nur Typ L 
            Public LDistC As Double 'nur Typ L 
            Public LDistD As Double 'nur Typ L 
            Public LDistE As Double 'nur Typ L 
            Public LDistF As Double 'nur Typ L 
            ''' <summary>
            ''' Layer name and color pairs 0 to 2 are read for F, L, PPL and LS lines, and pair 3
            ''' only for F. P lines fill only pair 0.
            ''' </summary>
            Public ALayerName0 As String 'required
            Public ALayerColor0 As Short ' required  0=byBlock
            Public ALayerName1 As String 'required
            Public ALayerColor1 As Short ' required
            Public ALayerName2 As String 'required
            Public ALayerColor2 As Short ' required
            Public ALayerName3 As String 'nur Typ F
            Public ALayerColor3 As Short ' required
            Public PBlockName As String = "" 'nur Typ P
            Public PBlockScale As Double = 1 'nur Typ P

            ''' <summary>
            ''' The key depends only on ID, so two definitions with the same ID share a key whatever
            ''' their main type.
            ''' </summary>
            Public ReadOnly Property Key As String
                Get
                    Return IDtoKey(Me.ID)
                End Get
            End Property

            ''' <summary>
            ''' Parses one semicolon-separated line: field 0 is the main type, 1 the ID, 2 the name
            ''' and 3 the description, and the fields from 4 on depend on the type. Returns Nothing
            ''' for empty input, an unknown type, an ID below 1, an empty name or a line with too
            ''' few fields. The ID and name are appended to the shared arrays only on success,
            ''' because those appends come after every field has been read.
            ''' </summary>
            Public Shared Function createType(ConfLine As String) As HMapVerkTypeDef
                Dim res As HMapVerkTypeDef = Nothing
                If ConfLine IsNot Nothing AndAlso ConfLine.Length > 0 Then
                    Try
                        ' Split keeps empty fields, so "F;;x" yields three fields and positions
                        ' stay fixed when a value is left blank.
                        Dim TBuffTypeLineArr As String() = ConfLine.Split((";").ToCharArray)
                        Dim lDef As New HMapVerkTypeDef
                        If TBuffTypeLineArr IsNot Nothing AndAlso TBuffTypeLineArr.GetUpperBound(0) >= 0 Then
                            ' The type field is upper-cased but not trimmed, so " F" with a
                            ' leading blank is not recognised and the line is dropped.
                            Select Case TBuffTypeLineArr(0).ToUpper
                                Case "F", "L", "LS", "P", "PPL"
                                    'keep ID: we will do some checks for this before creating the type
                                    lDef.MainType = TBuffTypeLineArr(0).Trim
                                    ' Val reads the leading digits and ignores the rest, so "12 x"
                                    ' gives 12 and a non-numeric ID gives 0, which the check below
                                    ' rejects. A line with fewer than four fields throws here and
                                    ' is dropped by the outer handler without a message.
                                    lDef.ID = CInt(Val(TBuffTypeLineArr(1)))
                                    lDef.Name = TBuffTypeLineArr(2).Trim
                                    lDef.Desc = TBuffTypeLineArr(3).Trim
                            End Select
                            ' Lines of other types keep ID -1 and fail this check, so they return
                            ' Nothing without a message.
                            If lDef.ID > 0 AndAlso lDef.Name.Length > 0 AndAlso lDef.MainType.Length > 0 Then
                                Try
                                    Select Case TBuffTypeLineArr(0).ToUpper
                                        Case "F"
                                            lDef.FBlockName_Fill = TBuffTypeLineArr(4).Trim
                                            lDef.FBlockName_Direction = TBuffTypeLineArr(5).Trim
                                            ' Val accepts only a dot as decimal separator, so a
                                            ' comma is replaced first: "0,5" becomes 0.5.
                                            lDef.FBlockScale_Fill = CDbl(Val(TBuffTypeLineArr(6).Trim.Replace(",", ".")))
                                            lDef.FBlockScale_Direction = CDbl(Val(TBuffTypeLineArr(7).Trim.Replace(",", ".")))
                                            ' CShort throws on a non-numeric color, which drops
                                            ' the whole line and logs an error quoting it.
                                            lDef.ALayerName0 = TBuffTypeLineArr(8).Trim : lDef.ALayerColor0 = CShort(TBuffTypeLineArr(9).Trim)
                                            lDef.ALayerName1 = TBuffTypeLineArr(10).Trim : lDef.ALayerColor1 = CShort(TBuffTypeLineArr(11).Trim)
                                            lDef.ALayerName2 = TBuffTypeLineArr(12).Trim : lDef.ALayerColor2 = CShort(TBuffTypeLineArr(13).Trim)
                                            lDef.ALayerName3 = TBuffTypeLineArr(14).Trim : lDef.ALayerColor3 = CShort(TBuffTypeLineArr(15).Trim)

                                            ' UBound of an empty array is -1, so the first append
                                            ' creates index 0. ReDim Preserve allocates a new
                                            ' array, so code still holding the old array reference
                                            ' does not see the new entry.
                                            ReDim Preserve HMapVerkTypes.pVerkTypeDefIDsF(UBound(HMapVerkTypes.pVerkTypeDefIDsF) + 1) : HMapVerkTypes.pVerkTypeDefIDsF(UBound(HMapVerkTypes.pVerkTypeDefIDsF)) = lDef.ID
                                            ReDim Preserve HMapVerkTypes.pVerkTypeDefNamesF(UBound(HMapVerkTypes.pVerkTypeDefNamesF) + 1) : HMapVerkTypes.pVerkTypeDefNamesF(UBound(HMapVerkTypes.pVerkTypeDefNamesF)) = lDef.Name
                                        Case "L", "PPL"
                                            lDef.LDistA = CDbl(Val(TBuffTypeLineArr(4).Trim.Replace(",", ".")))
                                            lDef.LDistB = CDbl(Val(TBuffTypeLineArr(5).Trim.Replace(",", ".")))
                                            lDef.LDistC = CDbl(Val(TBuffTypeLineArr(6).Trim.Replace(",", ".")))
                                            lDef.LDistD = CDbl(Val(TBuffTypeLineArr(7).Trim.Replace(",", ".")))
                                            lDef.LDistE = CDbl(Val(TBuffTypeLineArr(8).Trim.Replace(",", ".")))
                                            lDef.LDistF = CDbl(Val(TBuffTypeLineArr(9).Trim.Replace(",", ".")))
                                            lDef.ALayerName0 = TBuffTypeLineArr(10).Trim : lDef.ALayerColor0 = CShort(TBuffTypeLineArr(11).Trim)
                                            lDef.ALayerName1 = TBuffTypeLineArr(12).Trim : lDef.ALayerColor1 = CShort(TBuffTypeLineArr(13).Trim)
                                            lDef.ALayerName2 = TBuffTypeLineArr(14).Trim : lDef.ALayerColor2 = CShort(TBuffTypeLineArr(15).Trim)
                                            ' L and PPL share one field layout but go into
                                            ' separate arrays.
                                            If TBuffTypeLineArr(0).ToUpper = "L" Then
                                                ReDim Preserve HMapVerkTypes.pVerkTypeDefIDsL(UBound(HMapVerkTypes.pVerkTypeDefIDsL) + 1) : HMapVerkTypes.pVerkTypeDefIDsL(UBound(HMapVerkTypes.pVerkTypeDefIDsL)) = lDef.ID
                                                ReDim Preserve HMapVerkTypes.pVerkTypeDefNamesL(UBound(HMapVerkTypes.pVerkTypeDefNamesL) + 1) : HMapVerkTypes.pVerkTypeDefNamesL(UBound(HMapVerkTypes.pVerkTypeDefNamesL)) = lDef.Name
                                            Else
                                                ReDim Preserve HMapVerkTypes.pVerkTypeDefIDsPPL(UBound(HMapVerkTypes.pVerkTypeDefIDsPPL) + 1) : HMapVerkTypes.pVerkTypeDefIDsPPL(UBound(HMapVerkTypes.pVerkTypeDefIDsPPL)) = lDef.ID
                                                ReDim Preserve HMapVerkTypes.pVerkTypeDefNamesPPL(UBound(HMapVerkTypes.pVerkTypeDefNamesPPL) + 1) : HMapVerkTypes.pVerkTypeDefNamesPPL(UBound(HMapVerkTypes.pVerkTypeDefNamesPPL)) = lDef.Name
                                            End If
                                        Case "LS"
                                            ' LS lines get a fixed subtype and are listed together
                                            ' with the L types.
                                            lDef.SubType = "SYMBFOLLOWLINE"
                                            lDef.LDistA = CDbl(Val(TBuffTypeLineArr(4).Trim.Replace(",", ".")))
                                            ' Field 5 is not read for LS lines; the block name
                                            ' comes from field 6.
                                            lDef.BlName = TBuffTypeLineArr(6).Trim
                                            lDef.BlScaleX = CDbl(Val(TBuffTypeLineArr(7).Trim.Replace(",", ".")))
                                            lDef.BlScaleY = CDbl(Val(TBuffTypeLineArr(8).Trim.Replace(",", ".")))
                                            ' The file value is converted from radians to degrees
                                            ' to match the field's unit: 1.5708 gives about 90.
                                            lDef.BlRotate = CDbl(Val(TBuffTypeLineArr(9).Trim.Replace(",", "."))) * 180.0 / Math.PI
                                            lDef.ALayerName0 = TBuffTypeLineArr(10).Trim : lDef.ALayerColor0 = CShort(TBuffTypeLineArr(11).Trim)
                                            lDef.ALayerName1 = TBuffTypeLineArr(12).Trim : lDef.ALayerColor1 = CShort(TBuffTypeLineArr(13).Trim)
                                            lDef.ALayerName2 = TBuffTypeLineArr(14).Trim : lDef.ALayerColor2 = CShort(TBuffTypeLineArr(15).Trim)

                                            ReDim Preserve HMapVerkTypes.pVerkTypeDefIDsL(UBound(HMapVerkTypes.pVerkTypeDefIDsL) + 1) : HMapVerkTypes.pVerkTypeDefIDsL(UBound(HMapVerkTypes.pVerkTypeDefIDsL)) = lDef.ID
                                            ReDim Preserve HMapVerkTypes.pVerkTypeDefNamesL(UBound(HMapVerkTypes.pVerkTypeDefNamesL) + 1) : HMapVerkTypes.pVerkTypeDefNamesL(UBound(HMapVerkTypes.pVerkTypeDefNamesL)) = lDef.Name
                                        Case "P"
                                            lDef.PBlockName = TBuffTypeLineArr(4).Trim
                                            lDef.PBlockScale = CDbl(Val(TBuffTypeLineArr(5).Trim.Replace(",", ".")))
                                            ' P lines carry a single layer pair, in fields 6 and
                                            ' 7.
                                            lDef.ALayerName0 = TBuffTypeLineArr(6).Trim : lDef.ALayerColor0 = CShort(TBuffTypeLineArr(7).Trim)
                                            ReDim Preserve HMapVerkTypes.pVerkTypeDefIDsP(UBound(HMapVerkTypes.pVerkTypeDefIDsP) + 1) : HMapVerkTypes.pVerkTypeDefIDsP(UBound(HMapVerkTypes.pVerkTypeDefIDsP)) = lDef.ID
                                            ReDim Preserve HMapVerkTypes.pVerkTypeDefNamesP(UBound(HMapVerkTypes.pVerkTypeDefNamesP) + 1) : HMapVerkTypes.pVerkTypeDefNamesP(UBound(HMapVerkTypes.pVerkTypeDefNamesP)) = lDef.Name
                                    End Select
                                    res = lDef
                                Catch ex As System.Exception
                                    TORTERIOMessaging.MessageAdd("Fehler in Konfigurationszeile: '" & ConfLine & "'", "TORTERIO.HMap.HMapObjects.HMapVerkBase.HMapVerkType.createType", ex, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                                    res = Nothing
                                End Try
                            End If
                        End If

                    Catch ex As System.Exception
                        res = Nothing
                    End Try
                End If
                Return res
            End Function

            ''' <summary>
            ''' Builds the collection key from a fixed prefix and the decimal ID, so ID 12 gives the
            ''' prefix followed by "12".
            ''' </summary>
            Public Shared Function IDtoKey(ID As Integer) As String
                Return "TORTERIOKey_" & ID.ToString
            End Function
        End Class

#End Region

#End Region

#End Region

    End Class

    Partial Public Class HMapVerkLinie
        Inherits HMapVerkBase

        Partial Private Class CalcTypeConverter
            Inherits System.ComponentModel.StringConverter

            Private pID() As Integer
            Private pArr() As String

            ''' <summary>
            ''' Takes the shared L-type ID and name arrays as they are at construction. Definitions
            ''' appended later go into new arrays that this instance does not see.
            ''' </summary>
            Sub New()
                MyBase.New()
                pID = HMapVerkBase.HMapVerkTypes.pVerkTypeDefIDsL
                pArr = HMapVerkBase.HMapVerkTypes.pVerkTypeDefNamesL
            End Sub


            ''' <summary>
            ''' Not marked exclusive, so the grid also accepts typed names besides the listed ones.
            ''' </summary>
            Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            ''' <summary>
            ''' The drop-down lists the names of all L and LS types in load order, and it is empty
            ''' if nothing was loaded before construction.
            ''' </summary>
            Public Overrides Function GetStandardValues(context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                'Set the values for the dropdown box
                Return New System.ComponentModel.TypeConverter.StandardValuesCollection(pArr)
            End Function

        End Class

    End Class

#End Region

End Class
