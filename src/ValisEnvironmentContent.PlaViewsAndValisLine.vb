' Reads the section blocks and line blocks of a tab-separated *.pla text file into objects, and
' turns a parsed section into a BricsCAD entity. ViewItem.getViewItem parses a section header, a
' mode line and 512 layer lines starting at a given array index. createCadEntity then draws the
' section as a rectangle frame or a viewport and tags it through addViewEED with XData that
' repeats every parsed value. ValisLine parses a line header followed by its vertex lines. Both
' parsers report how many lines they consumed in pLinesRead so the caller can step past the block.
' ModeStringConverter lets a property grid edit an integer mode code through display labels.
#Region "Imports"
Imports System.ComponentModel

Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports _acApp = Bricscad.ApplicationServices.Application
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput

Imports HmapGeneralFunctions = TORTERIO.GeneralFunctions
Imports TORTERIOTools = TORTERIO.TORTERIOTools
Imports TORTERIOMessaging = TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIOGisConn = TORTERIO.TORTERIO_GisConn
Imports TORTERIOGisConnSM = TORTERIO.TORTERIO_GisConn.TORTERIO_Sheet_Manager
Imports TORTERIOGisConnTables = TORTERIO.TORTERIO_GisConn.TORTERIO_Table_Structure

Imports TORTERIODkmLib = TORTERIO.HMap.DgmLib
Imports LMHelper = TORTERIO.HMap.neHMapLandesmodell

Imports System.IO

Imports HMapDGM = TORTERIO.HMapDGM
Imports HMapVERKDB = TORTERIO.HMapDBConnect
Imports TORTERIOFlächenBerechnung = TORTERIO.GeofileService.Algorithms.AreaCalculation
#End Region

Partial Public Class ValisEnvironmentContent
    Partial Public Class EnvSettings_PLA
        Partial Friend Class ViewItem

            ''' <summary>
            ''' Returns Nothing unless the line at Index starts with AUSSCHNITT in any letter case.
            ''' It also returns Nothing when the clip-area count or cutting-edge count is above
            ''' zero. Otherwise it returns a valid item whose pLinesRead tells the caller how far to
            ''' advance.
            ''' </summary>
            Public Shared Function getViewItem(ByVal FileName As String, ByRef FileContentArr As String(), ByVal Index As Integer) As ViewItem
                Dim result As ViewItem = Nothing
                If FileContentArr(Index).ToUpper().StartsWith("AUSSCHNITT") Then
                    result = New ViewItem()
                    result.pFilename = FileName
                    ' Header fields are tab-separated; field 0 is the keyword and fields 1 to 15
                    ' are read by position, so a header with fewer fields throws on indexing.
                    Dim headerValues As String() = FileContentArr(Index).Split(vbTab.ToCharArray)
                    result.pPlannummer = CInt(headerValues(1))
                    result.pAusschnittName = headerValues(2).Replace("""", "")
                    result.pBlattName = headerValues(3).Replace("""", "")
                    result.pMaßstabsZahl = CInt(headerValues(4))
                    ' Val always reads a period as the decimal point, so a decimal comma is turned
                    ' into a period first; for example "12,5" becomes 12.5 rather than stopping at
                    ' 12.
                    result.pMinX = Val(headerValues(5).Replace(",", "."))
                    result.pMinY = Val(headerValues(6).Replace(",", "."))
                    result.pMaxX = Val(headerValues(7).Replace(",", "."))
                    result.pMaxY = Val(headerValues(8).Replace(",", "."))
                    result.pX = Val(headerValues(9).Replace(",", "."))
                    result.pY = Val(headerValues(10).Replace(",", "."))
                    result.pWidth = Val(headerValues(11).Replace(",", "."))
                    result.pHeight = Val(headerValues(12).Replace(",", "."))
                    result.pRot = Val(headerValues(13).Replace(",", "."))
                    result.pAnzahlClipbereiche = CInt(headerValues(14))
                    result.pAnzahlSchnittkanten = CInt(headerValues(15))
                    ' pLinesRead is the offset from Index to the next unread line; after the
                    ' header it points at the mode line.
                    result.pLinesRead += 1
                    If result.pAnzahlClipbereiche > 0 Then
                        TORTERIOMessaging.MessageAdd2("Cliparea Number > 0 not supported, yet", Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                        result = Nothing
                    End If
                    If result IsNot Nothing AndAlso result.pAnzahlSchnittkanten > 0 Then
                        TORTERIOMessaging.MessageAdd2("Cutting-Edges Number > 0 not supported, yet", Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                        result = Nothing
                    End If
                    Dim layerIndex As Integer
                    If result IsNot Nothing Then
                        ' The mode line is the one directly after the header (Index + 1); its
                        ' fields 1 to 4 are read and field 0 is skipped.
                        Dim modeValues As String() = FileContentArr(Index + result.pLinesRead).Split(vbTab.ToCharArray)
                        result.pModi = CInt(modeValues(1))
                        result.pModiBlattschnitt = CInt(modeValues(2))
                        result.pModiBlattnummer = CInt(modeValues(3))
                        result.pModiBlattnummerDaten = CInt(modeValues(4))
                        result.pLinesRead += 1
                    End If
                    If result IsNot Nothing Then
                        ' Exactly 512 layer lines follow the mode line, one integer per line,
                        ' starting at Index + 2.
                        For layerIndex = 0 To 511
                            result.pLayerSettings(layerIndex) = CLng(FileContentArr(Index + result.pLinesRead + layerIndex))
                        Next
                        ' A valid section consumes 1 header + 1 mode line + 512 layer lines = 514
                        ' lines.
                        result.pLinesRead += 512
                    End If
                    If result IsNot Nothing Then
                        result.pIsValid = True
                    End If
                Else
                    result = Nothing
                End If
                Return result
            End Function

            ''' <summary>
            ''' Adds either a closed rectangle (asViewport False) or a Viewport (asViewport True) to
            ''' DestSpace inside TrAct and returns its ObjectId. Both are placed on the ValisView
            ''' layer and tagged with the view XData. Section sizes are multiplied by 1000 to give
            ''' drawing units.
            ''' </summary>
            Friend Function createCadEntity(ByRef TrAct As Transaction, ByRef DestSpace As BlockTableRecord, ByVal PntLL As Point3d, ByVal asViewport As Boolean) As ObjectId
                Dim result As ObjectId = ObjectId.Null
                Dim layerId As ObjectId
                Dim pntLowerLeft, pntUpperRight As Point3d
                Dim db As Database = DestSpace.Database
                ' The layer is passed to createLayer on every call and is used only by the frame
                ' branch.
                layerId = DwgConnect.createLayer(db, TrAct, "ValisView", 254, True, -1, False)
                pntLowerLeft = PntLL
                ' The upper-right corner is PntLL shifted by the section size times 1000; for
                ' example, a width of 0.2 and a height of 0.1 give a 200 by 100 rectangle.
                pntUpperRight = New Point3d(pWidth * 1000.0 + pntLowerLeft.X, pHeight * 1000.0 + pntLowerLeft.Y, 0.0)
                If Not asViewport Then
                    Dim frame As New Polyline()
                    frame.AddVertexAt(0, New Point2d(pntLowerLeft.X, pntLowerLeft.Y), 0.0, 0.0, 0.0)
                    frame.AddVertexAt(1, New Point2d(pntUpperRight.X, pntLowerLeft.Y), 0.0, 0.0, 0.0)
                    frame.AddVertexAt(2, New Point2d(pntUpperRight.X, pntUpperRight.Y), 0.0, 0.0, 0.0)
                    frame.AddVertexAt(3, New Point2d(pntLowerLeft.X, pntUpperRight.Y), 0.0, 0.0, 0.0)
                    frame.Closed = True
                    frame.LayerId = layerId
                    ' XData is attached before the frame is appended, whereas the viewport below
                    ' gets it after being appended.
                    addViewEED(TrAct, CType(frame, DBObject))
                    result = DestSpace.AppendEntity(frame)
                    TrAct.AddNewlyCreatedDBObject(frame, True)
                End If
                If asViewport Then
                    Dim vp As New Viewport()
                    ' The paper size and place are the section's times 1000. For example, a
                    ' width of 0.5 gives a viewport 500 wide.
                    vp.Width = pWidth * 1000.0
                    vp.Height = pHeight * 1000.0
                    ' The viewport is centred on the section's own min corner plus half its size,
                    ' times 1000, so PntLL does not affect its position.
                    vp.CenterPoint = New Point3d((pMinX + pWidth / 2.0) * 1000.0, (pMinY + pHeight / 2.0) * 1000.0, 0.0)
                    ' The half-size of the shown model area is the section size times the scale
                    ' number, turned by pRot radians. For a width of 0.2, a height of 0.1 and
                    ' scale 1000, it is (100, 50) before rotation.
                    Dim viewOffset As Vector2d = New Vector2d(pWidth / 2.0 * pMaßstabsZahl, pHeight / 2.0 * pMaßstabsZahl).RotateBy(pRot)
                    vp.ViewCenter = Point2d.Origin
                    ' (pX, pY) is treated as the lower-left corner of the model area, so the
                    ' target is that corner plus the rotated half-size, which is the area's
                    ' centre.
                    vp.ViewTarget = New Point3d(pX + viewOffset.X, pY + viewOffset.Y, 0.0)
                    ' The view is twisted by the opposite angle, so a model area rotated by pRot
                    ' appears upright on the sheet.
                    vp.TwistAngle = -pRot
                    ' The paper size is the section size times 1000 and the model extent is the
                    ' section size times the scale number, so their ratio is 1000 / scale. For
                    ' example, scale 500 gives 2 paper units per model unit.
                    vp.CustomScale = 1000.0 / pMaßstabsZahl
                    vp.GridOn = False
                    result = DestSpace.AppendEntity(vp)
                    TrAct.AddNewlyCreatedDBObject(vp, True)
                    addViewEED(TrAct, CType(vp, DBObject))
                End If
                Return result
            End Function

            ''' <summary>
            ''' Writes all parsed section values as ValisView XData on Ent. It returns True on
            ''' success; on any exception it logs an error message and returns False, and
            ''' createCadEntity ignores this result.
            ''' </summary>
            Private Function addViewEED(ByRef TrAct As Transaction, ByRef Ent As DBObject) As Boolean
                Dim result As Boolean = False
                Try
                    ' Code 1001 names the XData application; each value follows as a 1000 string
                    ' in the form "Key:value". ToString follows the current culture, so commas
                    ' become periods to keep decimals uniform.
                    Dim rb As New ResultBuffer(New TypedValue() {
                        New TypedValue(1001, "ValisView"),
                        New TypedValue(1000, "FileName:" & pFilename),
                        New TypedValue(1000, "Plannummer:" & pPlannummer),
                        New TypedValue(1000, "AusschnittName:" & pAusschnittName),
                        New TypedValue(1000, "BlattName:" & pBlattName),
                        New TypedValue(1000, "MassstabsZahl:" & pMaßstabsZahl.ToString()),
                        New TypedValue(1000, "MinX:" & pMinX.ToString().Replace(",", ".")),
                        New TypedValue(1000, "MinY:" & pMinY.ToString().Replace(",", ".")),
                        New TypedValue(1000, "MaxX:" & pMaxX.ToString().Replace(",", ".")),
                        New TypedValue(1000, "MaxY:" & pMaxY.ToString().Replace(",", ".")),
                        New TypedValue(1000, "X:" & pX.ToString().Replace(",", ".")),
                        New TypedValue(1000, "Y:" & pY.ToString().Replace(",", ".")),
                        New TypedValue(1000, "Width:" & pWidth.ToString().Replace(",", ".")),
                        New TypedValue(1000, "Height:" & pHeight.ToString().Replace(",", ".")),
                        New TypedValue(1000, "Rotation:" & pRot.ToString().Replace(",", ".")),
                        New TypedValue(1000, "AnzahlClipbereiche:" & pAnzahlClipbereiche.ToString().Replace(",", ".")),
                        New TypedValue(1000, "AnzahlSchnittkanten:" & pAnzahlSchnittkanten.ToString().Replace(",", ".")),
                        New TypedValue(1000, "Modi:" & pModi.ToString().Replace(",", ".")),
                        New TypedValue(1000, "ModiBlattschnitt:" & pModiBlattschnitt.ToString().Replace(",", ".")),
                        New TypedValue(1000, "ModiBlattnummer:" & pModiBlattnummer.ToString().Replace(",", ".")),
                        New TypedValue(1000, "ModiBlattnummerDaten:" & pModiBlattnummerDaten.ToString().Replace(",", "."))})
                    Ent.XData = rb
                    rb = Nothing
                    result = True
                Catch ex As System.Exception
                    TORTERIOMessaging.MessageAdd2("ViewEED could not be saved to entity", ex, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                    result = False
                End Try
                Return result
            End Function
        End Class
    End Class

    'Kleine Klasse zur Verwaltung des aufeinanderfolgeneen Arrays aus X-Punkten in der *.pla Datei. Im File ist es als Polylinie oder als Flave / Input-Masken abzulesen
    Public Class ValisLine
        Private pColor As Integer = 0 'Diesen Proeprties müssen immer Werte größer (>) 0 enthalten
        Private pLinetype As Integer = 0
        Private pVertexCount As Integer = 0
        ''' <summary>
        ''' Each entry is a two-element array holding an X and a Y coordinate, in file order.
        ''' </summary>
        Private pVertices As New List(Of Double())
        Private pIsWipeout As Boolean = False

        ''' <summary>
        ''' Number of lines consumed from the start index, including the header, so the caller can
        ''' step past this block.
        ''' </summary>
        Friend pLinesRead As Integer = 0
        Friend pIsValid As Boolean = False

        ''' <summary>
        ''' Parses a line block at StartIndex. A header with three fields gives colour, line type
        ''' and vertex count, and is valid when both colour and count are above zero. A header with
        ''' a single field gives only the vertex count and marks a wipeout. Then exactly
        ''' pVertexCount vertex lines are read.
        ''' </summary>
        Public Sub New(ByRef TextLines As String(), ByVal StartIndex As Integer, ByVal ValisVersion As String)
            Dim lineIndex As Integer = StartIndex
            Dim line As String = TextLines(lineIndex)
            ' Empty entries are dropped, so repeated tabs do not change how many fields are
            ' counted.
            Dim lineSplitted As String() = line.Split(vbTab.ToCharArray, System.StringSplitOptions.RemoveEmptyEntries)

            'Nächste Zeile sollte die Flavenzeile sein
            If lineSplitted.GetUpperBound(0) = 2 Then
                ' Val reads only the leading numeric part of a field, and CInt rounds the result
                ' to a whole number.
                Me.pColor = CInt(Val(lineSplitted(0)))
                Me.pLinetype = CInt(Val(lineSplitted(1)))
                Me.pVertexCount = CInt(Val(lineSplitted(2)))
                Me.pIsValid = Me.pColor > 0 AndAlso Me.pVertexCount > 0
            ElseIf lineSplitted.GetUpperBound(0) = 0 Then
                Me.pVertexCount = CInt(Val(lineSplitted(0)))
                Me.pIsWipeout = True 'Die erste Zeile wird nur die Nummer enthalten
                Me.pIsValid = Me.pVertexCount > 0
            Else
                Me.pIsValid = False
            End If
            ' An invalid header still counts as one consumed line, so pLinesRead becomes 1 and the
            ' caller skips it.
            If Not Me.pIsValid Then
                lineIndex += 1 'Header beinhaltet nicht die Anzahl der Versize, deswegen folgende Zeile 
            End If
            'Jetzt das Vertices-Array aufbauen 
            If Me.pIsValid Then
                lineIndex += 1
                ' Vertex lines run from StartIndex + 1 to StartIndex + pVertexCount inclusive. For
                ' a count of 3 with all lines valid, lineIndex ends at StartIndex + 4 and
                ' pLinesRead is 4.
                While lineIndex <= StartIndex + Me.pVertexCount AndAlso Me.pIsValid
                    line = TextLines(lineIndex)
                    Dim lineSplitted1 As String() = line.Split(vbTab.ToCharArray, System.StringSplitOptions.RemoveEmptyEntries)
                    ' A vertex line must hold exactly two fields; decimal commas are turned into
                    ' periods for Val.
                    If lineSplitted1.GetUpperBound(0) = 1 Then
                        Dim vertexX As Double = Val(lineSplitted1(0).Replace(",", "."))
                        Dim vertexY As Double = Val(lineSplitted1(1).Replace(",", "."))
                        Me.pVertices.Add(New Double() {vertexX, vertexY})
                        lineIndex += 1
                    Else
                        ' A malformed vertex line ends parsing and is not counted; the vertices
                        ' already read stay in the list.
                        Me.pIsValid = False
                        Exit While
                    End If
                End While
            End If
            Me.pLinesRead = lineIndex - StartIndex
        End Sub
        ''' <summary>
        ''' The Category attribute groups these read-only properties under one heading in a
        ''' PropertyGrid.
        ''' </summary>
        <Category("EnvSettingItem-Line")> _
        Public ReadOnly Property Color() As Integer
            Get
                Return pColor
            End Get
        End Property
        <Category("EnvSettingItem-Line")> _
        Public ReadOnly Property Linetype() As Integer
            Get
                Return pLinetype
            End Get
        End Property
        <Category("EnvSettingItem-Line")> _
        Public ReadOnly Property isWipeout() As Boolean
            Get
                Return pIsWipeout
            End Get
        End Property
        <Category("EnvSettingItem-Line")> _
        Public ReadOnly Property VertexCount() As Integer
            Get
                Return pVertexCount
            End Get
        End Property
        <Category("EnvSettingItem-Line")> _
        Public ReadOnly Property Vertices() As List(Of Double())
            Get
                ' Returns the internal list itself, so changes made by a caller affect this
                ' object.
                Return pVertices
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Shows an integer mode code 0 to 7 as a fixed label in a property grid dropdown. Exclusive
    ''' standard values mean that only these eight codes can be picked.
    ''' </summary>
    Public Class ModeStringConverter
        Inherits System.ComponentModel.StringConverter
        ''' <summary>
        ''' The two arrays are parallel and must keep the same length, because each label is found
        ''' at the same index as its code.
        ''' </summary>
        Friend Shared pValuesToUse As Integer() = New Integer() {0, 1, 2, 3, 4, 5, 6, 7}
        Friend Shared pValuesToShow As String() = New String() {"<keine>", "PNr", "Höhe", "PNr + Höhe", "Symbol", "Symbol + PNr", "Symbol + Höhe", "Symbol + PNr + Höhe"}
        Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overloads Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
            Return New TypeConverter.StandardValuesCollection(pValuesToUse)
        End Function
        ''' <summary>
        ''' Maps a label to its code by exact, case-sensitive string match, so "Symbol + Höhe" gives
        ''' 6. Any text not in the list gives 1.
        ''' </summary>
        Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
            Dim result As Integer = 1, mapFound As Boolean = False
            Dim showValues As String() = pValuesToShow
            For I As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                If showValues(I) = CStr(value) Then
                    result = pValuesToUse(I)
                    mapFound = True
                    Exit For
                End If
            Next
            Return result
        End Function
        ''' <summary>
        ''' Maps a code to its label regardless of destinationType; a code outside 0 to 7 gives an
        ''' empty string.
        ''' </summary>
        Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            Dim result As String = "", mapFound As Boolean = False
            For I As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                If pValuesToUse(I) = Convert.ToInt32(value) Then
                    result = pValuesToShow(I)
                    mapFound = True
                    Exit For
                End If
            Next
            Return result
        End Function
    End Class
End Class
