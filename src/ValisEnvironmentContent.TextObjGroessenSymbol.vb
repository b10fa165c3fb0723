Option Explicit On
Option Strict On
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn
Imports System.ComponentModel
Imports Teigha.Colors

Partial Public Class ValisEnvironmentContent

#Region "EnvSettingsFileItem_%%%%%%%%%%%%%%%%%%%%%"
#Region "TEXTGROESSENTAB"
    ''' <summary>
    ''' Class representing Type:= TEXTGROESSENTAB. 
    ''' --> inheriting from EnvSettingsFileItem (holding a complete file's content in pContentItems) 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class EnvSettingsFileItem_TEXTGROESSENTAB
        Inherits EnvSettingFileItem
        Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Private pFileType As String = "TEXTGROESZENTABELLE"
        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            getContentFromFile = False
            If isValid Then
                If refresh OrElse pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    ' CR is removed and text split on LF with empty entries dropped, so blank
                    ' lines never reach the parser. Indices count only non-empty lines.
                    Dim LineArr() As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    Dim IsFirstLine As Boolean = True

                    ' This file type has no header line. A fixed version is used, and it is the
                    ' one version the entry constructor accepts, so every line is parsed.
                    pValisVersion = "VALIS.unknown"
                    For i As Integer = 0 To LineArr.GetUpperBound(0)
                        Try
                            Dim I_TEXTGROESSENTAB As EnvSettingsFileItem_TEXTGROESSENTAB.Item = New EnvSettingsFileItem_TEXTGROESSENTAB.Item(LineArr, i, pValisVersion, pFileType)
                            ' Dictionary.Add throws on a repeated key. The Catch below logs it and
                            ' reading goes on, so the first line with a key wins.
                            If I_TEXTGROESSENTAB IsNot Nothing AndAlso I_TEXTGROESSENTAB.IsValid Then pContentItems.Add(I_TEXTGROESSENTAB.KeyAsStr, I_TEXTGROESSENTAB)
                        Catch ex As Exception
                            ' An error on one line is logged and reading continues with the next
                            ' line.
                            TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & FileType & "'.", ex)
                        End Try
                    Next
                End If
                ' True only if at least one entry was read. With refresh = False and content
                ' already loaded, the cached content decides.
                getContentFromFile = (pContentItems IsNot Nothing AndAlso pContentItems.Count > 0)
            End If
        End Function

        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            matchesFiletype = False
            ' The extension test ignores case; the file must also exist.
            If FullFileName.ToUpper.EndsWith(".HOH") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    matchesFiletype = True
                End If
            End If
        End Function
#Region "EnvSettingsFileItem_TEXTGROESSENTAB.Item LEGENDE"
        'ZB.:
        'RS    #Textgroesse, Zeilenabstand und Buchstabengroesse
        '         1,00      2,00         # 0,35       0,23 ##

        ' *** FORMAT 
        'RS
        '         0,35      0,65         # 0,35       0,65 ##
#End Region ' EnvSettingsFileItem_TEXTGROESSENTAB.Item LEGENDE

        ''' <summary>
        ''' Class representing one entry ("Item") of Type:= TEXTGROESSENTAB. 
        ''' --> inheriting from EnvSettingsFileItem_SubItem (holding a single Item of pContentItems)
        ''' </summary>
        ''' <remarks></remarks>
        Public Class Item
            Inherits EnvSettingsFileItem_SubItem
            Friend Sub New(ByRef TextLines As String(), StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)

                ' Only "VALIS.unknown" is accepted, in any letter case. Any other version is
                ' logged and construction ends before a validity flag is set here.
                Select Case ValisVersion.ToUpper
                    Case "VALIS.UNKNOWN"
                        'OK, gültige Version
                    Case Else
                        TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "'" &
                                 " / Filetype: '" & CallingTypeStr & "'")
                        Exit Sub
                End Select

                ' Only a "#" in the very first character marks a comment line; leading spaces are
                ' not trimmed.
                Dim tmpLine As String = TextLines(StartIndex)
                'NO:
                If tmpLine.StartsWith("#") Then
                Else
                    ' Fields are split on tabs only, and runs of tabs count as one separator. A
                    ' line separated by spaces gives a single field and is ignored.
                    Dim LineSplit() As String = tmpLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    ' Exactly three fields are required: key, line weight, text size.
                    If LineSplit.GetUpperBound(0) = 2 Then
                        Key = LineSplit(0).Trim
                        ' A comma decimal becomes a dot because Val reads only dots. Example:
                        ' "0,35" gives 0.35. Non-numeric text gives 0.
                        pLineWeight = Val(LineSplit(1).Replace(",", "."))
                        pTextSizeM = Val(LineSplit(2).Replace(",", "."))

                        DataStringLines.Add(tmpLine)
                        ' Valid only with a non-blank key and a positive text size. A line weight
                        ' of 0 is allowed.
                        pIsValid = (Not String.IsNullOrWhiteSpace(KeyAsStr)) AndAlso (pTextSizeM > 0)
                    End If
                End If
            End Sub


            <Category("EnvSettingItem")>
            ReadOnly Property Code As String
                Get
                    ' The code is the entry's key.
                    Code = KeyAsStr
                End Get
            End Property

            Private pLineWeight As Double = 0.0#
            <Category("EnvSettingItem")>
            ReadOnly Property LineWeight As Double
                Get
                    LineWeight = pLineWeight
                End Get
            End Property

            Private pTextSizeM As Double = 0.0#
            <Category("EnvSettingItem")>
            ReadOnly Property TextSizeM As Double
                Get
                    TextSizeM = pTextSizeM
                End Get
            End Property

        End Class
#Region "EnvSettingsFileItem_TEXTGROESSENTAB LEGENDE"
        'LEGENDE:
        ' The first (item)-line of the Info File:

        ' *** FORMAT 

        'RS    #Textgroesse, Zeilenabstand und Buchstabengroesse
        '         1,00      2,00         # 0,35       0,20 ## 
#End Region ' "EnvSettingsFileItem_TEXTGROESSENTAB LEGENDE"
    End Class
#End Region ' End-TEXTGROESSENTAB

#Region "SYMBOLTAB"
    ''' <summary>
    ''' Class representing Type:= SYMBOLTAB. 
    ''' --> inheriting from EnvSettingsFileItem (holding a complete file's content in pContentItems)
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class EnvSettingsFileItem_SYMBOLTAB
        Inherits EnvSettingFileItem
        Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Private pFileType As String = "SYMBOLTABELLE"
        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            getContentFromFile = False
            If isValid Then
                If refresh OrElse pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    Dim LineArr() As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    ' Lines starting with "#" before the header are skipped. "#" lines after the
                    ' header are left to the entry parser.
                    Dim CurrentPos As Integer = 0

                    'Read Header with VALIS-Version
                    While CurrentPos < LineArr.Count AndAlso
                            LineArr(CurrentPos).StartsWith("#")
                        CurrentPos += 1
                    End While
                    'fail-safe
                    If CurrentPos < LineArr.Count AndAlso LineArr(CurrentPos).StartsWith("VALIS") Then
                        ' The header must be the first line not starting with "#" and must itself
                        ' start with "VALIS". Its trimmed text is passed as the version to every
                        ' entry.
                        pValisVersion = LineArr(CurrentPos).Trim
                        CurrentPos += 1


                        While CurrentPos < LineArr.Count
                            Try
                                Dim tmpItem As EnvSettingsFileItem_SYMBOLTAB.Item = New EnvSettingsFileItem_SYMBOLTAB.Item(LineArr, CurrentPos, pValisVersion, pFileType)
                                If tmpItem IsNot Nothing AndAlso tmpItem.IsValid Then
                                    ' For a duplicate code, the first entry is kept and the
                                    ' duplicate is only logged. The position still advances past
                                    ' its lines.
                                    If pContentItems.ContainsKey(tmpItem.KeyAsStr) Then
                                        TORTERIOMessaging.MessageAdd2("Doppelter Punkttyp (Punktcode) '" & tmpItem.KeyAsStr & "' in Datei: " & FileNameRelative)
                                    Else
                                        pContentItems.Add(tmpItem.KeyAsStr, tmpItem)
                                    End If
                                    ' pLinesRead is how many lines the entry consumed, since one
                                    ' symbol can span several lines. It must be at least 1, or
                                    ' this loop never advances.
                                    CurrentPos += tmpItem.pLinesRead
                                Else
                                    ' An invalid entry advances only one line, so the lines of a
                                    ' broken block are tried again one by one as new entries.
                                    CurrentPos += 1
                                End If
                            Catch ex As Exception
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & FileType & "'," &
                                                         " Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute & ".", ex)
                                ' Any exception stops reading the rest of the file. Entries
                                ' already added stay, and the file still counts as loaded when at
                                ' least one exists.
                                Exit While
                            End Try
                        End While
                    Else
                        TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>" &
                                             ", Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute)
                        ' Marking the file invalid makes later calls return False without reading.
                        ' The dictionary stays empty.
                        isValid = False
                    End If
                End If
                ' True only if at least one entry was read. With refresh = False and content
                ' already loaded, the cached content decides.
                getContentFromFile = (pContentItems IsNot Nothing AndAlso pContentItems.Count > 0)
            End If
        End Function

        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            matchesFiletype = False
            ' The extension test ignores case; the file must also exist.
            If FullFileName.ToUpper.EndsWith(".SYM") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    matchesFiletype = True
                End If
            End If
        End Function

#Region "EnvSettingsFileItem_SYMBOLTAB.Item LEGENDE"
        'LEGENDE:
        ' The File looks like this at the beginning and then repeats:

        ' *** FORMAT FIELDS 
        'NW5      23   M    10  S1        1    -1000000.0000    -1000000.0000  2  N    10  S2        0.0000    0.000000    4 30.0000000000  0.000000 N 1  S3  H3
        '|--code--||featurecode|| | |----|-|----x----y showPnt hdir    DummyNr  | |
        '    1             3       1   4   1    2       3           4       1   4     3        2      4       4       4      4            2     1 3 5  2

        ' --Punktcode
        '|--Beschreibung--||skalwert-||sich||-------------Einzelsymbolbedingungen-------------||-------------------------------Beschriftungsbedingungen------------------------------------------------------------>>>>>
        'SY2 TPBEZE                  10  S3        1    -1000000.0000    -1000000.0000  2         N 100  L400  S400     0.00    0.500000  0.000000  0.000000 N 2  H3  H1  DV    
        '         6                    2   2        1    1             1    2       3        4        3  4      4     4    4        2        1         2         2          1     1  2  2 7  # % ## 


        ' <<<--Beschriftung-------------------------------->>>
        '  1  15.0000000000  0.500000 N 1  H1  H3    V   Adler ## #
        '              5          2      1  4  2 7     6   8     9 10

        '  3  17.0000000000  0.500000 H5N F1 STR 1 L 1 c8 1 o32__0__ ## #
        '            5          2      1 6 1  2 3  4 2   4 2 4 7  6 7 8 9 10

        ' [13 additional lines for "TYPE 7" relative symbol]

        ' ## #
        '5 6 7

#End Region ' EnvSettingsFileItem_SYMBOLTAB.Item LEGENDE

        ''' <summary>
        ''' Class representing one entry ("Item") of Type:= SYMBOLTAB. 
        ''' --> inheriting from EnvSettingsFileItem_SubItem (holding a single Item of pContentItems)
        ''' </summary>
        ''' <remarks></remarks>
        Partial Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            Private pTextRot As Double
            Private pTextRelX As Double
            Private pTextRelY As Double
        End Class
    End Class
#End Region ' EnvSettingsFileItem_SYMBOLTAB

#Region "TEXTTAB"
    ''' <summary>
    ''' Class representing Type:= TEXTTAB. 
    ''' --> inheriting from EnvSettingsFileItem (holding a complete file's content in pContentItems) 
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class EnvSettingsFileItem_TEXTTAB
        Inherits EnvSettingFileItem


        Partial Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            Private Function createTextObj(ByRef TrAct As Transaction, ByRef Space As BlockTableRecord,
                         ByRef Pnt3D As Point3d, TextValue As String, TextSize As Double,
                         Rotation As Double, HAdjust As Integer, VAdjust As Integer,
                         TextStyleID As ObjectId, TextWidthFactor As Double, Color As Color, LineWeight As LineWeight) As DBText
                createTextObj = Nothing
                Dim newDbTxtObj As DBText = New DBText
                TORTERIOAcTools.setPositionPoint(newDbTxtObj, Pnt3D)
                newDbTxtObj.Height = TextSize
                newDbTxtObj.TextStyleId = TextStyleID
                ' The given width factor is always scaled by 0.75. Example: 1.0 becomes 0.75.
                newDbTxtObj.WidthFactor = TextWidthFactor * 0.75 'in UserView scheinen die zu breit geschrieben!!!
                newDbTxtObj.LineWeight = LineWeight
                newDbTxtObj.Color = Color
                newDbTxtObj.Rotation = Rotation 'Geht sicher schief bei flip!??!!!!

                ' Prefix and suffix are added around the converted value, not converted
                ' themselves.
                newDbTxtObj.TextString = pPrefix & AppConstants.convertOracleStr(TextValue) & pSuffix
                'HAdjust, hierfür gibt es bei DbText nur 4 mögliche Werte !, darum gibt es bei anderen eingestellten 
                'Werten unbedingt immer noch einen zweiten Alignment-Punkt (man muss dann also für die richtige 
                'geometry der erstellten Entities die richtigen vars wählen!)
                newDbTxtObj.HorizontalMode = TextHorizontalMode.TextLeft
                ' The mapping follows the code, not the labels: 0 gives left, 1 centre, 2 right, 5
                ' left with a message, 6 right with a message. Any other value keeps the left mode
                ' set above.
                Select Case HAdjust
                    Case 0 '                               : kein Eintrag (Standard=LJ)
                        newDbTxtObj.HorizontalMode = TextHorizontalMode.TextLeft
                    Case 1 '                       LJ/Left : Linksbündig
                        newDbTxtObj.HorizontalMode = TextHorizontalMode.TextCenter
                    Case 2 '                        Center : Zentriert
                        newDbTxtObj.HorizontalMode = TextHorizontalMode.TextRight
                    Case 5 '                       BR/Rechtsbündig
                        newDbTxtObj.HorizontalMode = TextHorizontalMode.TextLeft
                        TORTERIOMessaging.MessageAdd2("Not supported yet: 'BESCHRIFTUNG: HJUST = 5' (used 0 instead) ")
                    Case 6 '                       ZE/Zentriert im Explorer (360-Grad)
                        newDbTxtObj.HorizontalMode = TextHorizontalMode.TextRight
                        TORTERIOMessaging.MessageAdd2("Not supported yet: 'BESCHRIFTUNG: HJUST = 6' (used 2 instead) ")
                End Select
                newDbTxtObj.VerticalMode = TextVerticalMode.TextBase
                'VJust, hierfür gibt es bei DbText nur 4 mögliche Werte !, darum gibt es bei anderen eingestellten 
                'Werten unbedingt immer noch einen zweiten Alignment-Punkt (man muss dann also für die richtige 
                'geometry der erstellten Entities die richtigen vars wählen!)
                Dim AlignPnt As Point3d = Pnt3D
                ' For VAdjust 0, top alignment is used and the point moves half a text height
                ' along Rotation - PI/2, i.e. perpendicular to the baseline. Example: height 2.5
                ' at rotation 0 moves the point 1.25 down in Y. VAdjust values not listed keep the
                ' base mode.
                Select Case VAdjust
                    Case 0 '                             : kein Eintrag (Standard=BA)
                        newDbTxtObj.VerticalMode = TextVerticalMode.TextTop
                        AlignPnt = TORTERIOAcTools.getPolarPoint(AlignPnt, newDbTxtObj.Height / 2.0, newDbTxtObj.Rotation - Math.PI / 2)
                    Case 1 '                     OB-BA/OB : Oben - Beschriftungsachse
                        newDbTxtObj.VerticalMode = TextVerticalMode.TextTop
                    Case 2 '                         ZE/ZT: Zentriert
                        newDbTxtObj.VerticalMode = TextVerticalMode.TextVerticalMid
                    Case 3 '                               : UN-BA/UN : Unter - Beschrtiftungsachse
                        newDbTxtObj.VerticalMode = TextVerticalMode.TextBase
                    Case 4
                        newDbTxtObj.VerticalMode = TextVerticalMode.TextBottom
                End Select
                ' The position is set again after both modes are chosen, so the final modes and
                ' the shifted point for VAdjust 0 are applied together.
                TORTERIOAcTools.setPositionPoint(newDbTxtObj, AlignPnt)

                Space.AppendEntity(newDbTxtObj)
                ' Registering the new entity with the transaction is needed after AppendEntity, or
                ' it is not committed with TrAct.
                TrAct.AddNewlyCreatedDBObject(newDbTxtObj, True) 'so funktioniert es endlich!!! 7.12.2011

                ' Nothing is returned when the appended text did not get a valid id.
                If newDbTxtObj.ObjectId.IsValid Then
                    createTextObj = newDbTxtObj
                End If
            End Function

            Private Function createTextObj_TYPE6(ByRef TrAct As Transaction,
                                                 ByRef Space As BlockTableRecord,
                                                 ByRef SourceTextObjIDs As ObjectIdCollection,
                                                 Rotation As Double,
                                                 OverallHeight As Double,
                                                 Color As Color, LineWeight As LineWeight) As ObjectIdCollection
                ' An empty collection is returned when OverallHeight <= 0 or there are no source
                ' ids.
                createTextObj_TYPE6 = New Teigha.DatabaseServices.ObjectIdCollection

                'TYP 6 "RELATIV, RECHTECK, ZEICHNEN"
                If OverallHeight > 0 AndAlso SourceTextObjIDs IsNot Nothing AndAlso SourceTextObjIDs.Count > 0 Then
                    Dim extCombined As Extents3d = Nothing 'Rectangle ensouling all text-objects
                    Dim hasEnt As Boolean = False
                    For Each objID As ObjectId In SourceTextObjIDs
                        ' Every id must belong to a DBText; any other object makes CType throw.
                        Dim tmpText As DBText = CType(TrAct.GetObject(objID, OpenMode.ForRead), DBText)
                        ' Alignment is recomputed first so that GeometricExtents reflect the
                        ' text's alignment settings and not a stale position.
                        tmpText.AdjustAlignment(Space.Database)
                        Dim ext As Extents3d = tmpText.GeometricExtents
                        If hasEnt = False Then
                            extCombined = ext
                            hasEnt = True
                        Else
                            extCombined.AddExtents(ext)
                        End If
                    Next

                    ' The centre of the combined extents, with Z forced to 0.
                    Dim pntCenter As Point3d = New Point3d((extCombined.MaxPoint.X + extCombined.MinPoint.X) / 2.0,
                                                                         (extCombined.MaxPoint.Y + extCombined.MinPoint.Y) / 2.0, 0)
                    ' Half the diagonal of the combined box, not half its width, so the frame is
                    ' always wider than the text. Example: a 10 x 4 box gives oneSide = sqrt(25 +
                    ' 4) = 5.39 and width 10.77.
                    Dim oneSide As Double = pntCenter.DistanceTo(extCombined.MinPoint)
                    Dim width As Double = oneSide * 2
                    ' The frame height comes only from OverallHeight, never from the text extents.
                    ' Example: 2.5 gives 3.75.
                    Dim height As Double = OverallHeight * 1.5

                    'small rectangle around text-objects
                    Dim plPlus As Polyline = New Polyline()
                    ' The vertices are built around the origin, then moved to pntCenter and
                    ' rotated about pntCenter. Rotating before the move would turn the shape about
                    ' the drawing origin. A bulge of -1 on vertices 1 and 3 turns both short sides
                    ' into outward semicircles of radius height/2. The frame is therefore a slot
                    ' shape of total length width + height.
                    plPlus.AddVertexAt(0, New Point2d(-width / 2.0, height / 2.0), 0, 0, 0)
                    plPlus.AddVertexAt(1, New Point2d(width / 2.0, height / 2.0), -1, 0, 0)
                    plPlus.AddVertexAt(2, New Point2d(width / 2.0, -height / 2.0), 0, 0, 0)
                    plPlus.AddVertexAt(3, New Point2d(-width / 2.0, -height / 2.0), -1, 0, 0)
                    plPlus.AddVertexAt(4, New Point2d(-width / 2.0, height / 2.0), -1, 0, 0)
                    plPlus.Closed = True
                    plPlus.TransformBy(Matrix3d.Displacement(New Vector3d(pntCenter.X, pntCenter.Y, pntCenter.Z)))
                    plPlus.TransformBy(Matrix3d.Rotation(Rotation, Vector3d.ZAxis, pntCenter))
                    plPlus.Color = Color
                    plPlus.LineWeight = LineWeight
                    Space.AppendEntity(plPlus)
                    TrAct.AddNewlyCreatedDBObject(plPlus, True)
                    createTextObj_TYPE6.Add(plPlus.ObjectId)


                    Dim pl As Polyline = New Polyline()
                    pl.AddVertexAt(0, New Point2d(-oneSide - height / 2, 0), 0, 0, 0)
                    pl.AddVertexAt(1, New Point2d(oneSide + height / 2, 0), 0, 0, 0)
                    pl.TransformBy(Matrix3d.Displacement(New Vector3d(pntCenter.X, pntCenter.Y, pntCenter.Z)))
                    pl.TransformBy(Matrix3d.Rotation(Rotation, Vector3d.ZAxis, pntCenter))
                    pl.Color = Color
                    pl.LineWeight = LineWeight
                    Space.AppendEntity(pl)
                    TrAct.AddNewlyCreatedDBObject(pl, True)
                    createTextObj_TYPE6.Add(pl.ObjectId)
                End If
            End Function

            Private Function createTextObj_TYPE7(ByRef TrAct As Transaction,
                                                 ByRef Space As BlockTableRecord,
                                                 ByRef SourceTextObjIDs As ObjectIdCollection,
                                                 Rotation As Double,
                                                 OverallHeight As Double,
                                                 Color As Color, LineWeight As LineWeight) As ObjectIdCollection
                ' An empty collection is returned when OverallHeight <= 0 or there are no source
                ' ids.
                createTextObj_TYPE7 = New Teigha.DatabaseServices.ObjectIdCollection

                'TYP 7 "RELATIV, KREIS, ZEICHNEN"
                If OverallHeight > 0 AndAlso SourceTextObjIDs IsNot Nothing AndAlso SourceTextObjIDs.Count > 0 Then
                    Dim extCombined As Extents3d = Nothing 'Rectangle ensouling all text-objects
                    Dim hasEnt As Boolean = False
                    For Each objID As ObjectId In SourceTextObjIDs
                        ' Every id must belong to a DBText; any other object makes CType throw.
                        Dim tmpText As DBText = CType(TrAct.GetObject(objID, OpenMode.ForRead), DBText)
                        ' Alignment is recomputed first so that GeometricExtents reflect the
                        ' text's alignment settings and not a stale position.
                        tmpText.AdjustAlignment(Space.Database)
                        Dim ext As Extents3d = tmpText.GeometricExtents
                        If hasEnt = False Then
                            extCombined = ext
                            hasEnt = True
                        Else
                            extCombined.AddExtents(ext)
                        End If
                    Next
                    Dim pntCenter As Point3d = New Point3d((extCombined.MaxPoint.X + extCombined.MinPoint.X) / 2.0,
                                                                         (extCombined.MaxPoint.Y + extCombined.MinPoint.Y) / 2.0, 0)
                    ' The radius is half the diagonal of the combined box times 1.2. Example: a 10
                    ' x 4 box gives 5.39 * 1.2 = 6.46. OverallHeight only decides whether the
                    ' circle is drawn at all.
                    Dim radius As Double = pntCenter.DistanceTo(extCombined.MinPoint) * 1.2

                    Dim Circ As Circle
                    Circ = New Circle(pntCenter, Vector3d.ZAxis, radius)
                    Circ.Color = Color
                    Circ.LineWeight = LineWeight
                    Space.AppendEntity(Circ)
                    TrAct.AddNewlyCreatedDBObject(Circ, True)
                    createTextObj_TYPE7.Add(Circ.ObjectId)
                End If
            End Function

            Public Function createTextStyle(ByRef AcadDocDB As Database, ByRef TrAct As Transaction,
                OnError_ReturnDefaultTextStyleID As Boolean) As ObjectId
                createTextStyle = ObjectId.Null
                Dim tmpFontStyle As ValisEnvironmentContent.EnvSettingsFileItem_FONTTAB.Item
                tmpFontStyle = getFONT(pFontStyleName)
                If tmpFontStyle IsNot Nothing Then
                    ' The font entry creates or looks up the style.
                    createTextStyle = tmpFontStyle.createTextStyle(AcadDocDB, TrAct)
                Else
                    TORTERIOMessaging.MessageAdd2("Error creating textstyle, Font not found '" & pFontStyleName & "'")
                    ' With the flag set, the database's current text style is returned instead.
                    ' Without it, ObjectId.Null is returned.
                    If OnError_ReturnDefaultTextStyleID = True Then
                        createTextStyle = AcadDocDB.Textstyle
                    End If
                End If
            End Function

            Public Function setPropertiesToObject(ByRef AcadDocDB As Database,
                                                  ByRef TrAct As Transaction,
                                                  ByRef AttRef As AttributeReference,
                                                  DwgScale As Double) As Boolean
                ' The function always returns True. A blank or whitespace text leaves the
                ' attribute unchanged.
                setPropertiesToObject = True
                If Not String.IsNullOrWhiteSpace(AttRef.TextString) Then

                    ' A second pen is only reported; it has no effect on the attribute.
                    If pFeder2 <> 0 Then
                        TORTERIOMessaging.MessageAdd2("Not supported yet: 'TEXTTABELLE: Feder2 <> 0'")
                    End If

                    'STYLE
                    Dim tmpStyleObjID As Teigha.DatabaseServices.ObjectId
                    tmpStyleObjID = createTextStyle(AcadDocDB, TrAct, True)

                    'TXTSIZE
                    Dim TextHeightM As Double = 3.5
                    Dim LineWeight As LineWeight = LineWeight.ByLayer

                    Dim TxtSizeEntry As EnvSettingsFileItem_TEXTGROESSENTAB.Item = getTEXTGROESSE(pTextHeightStr)
                    'default, if noting found
                    If TxtSizeEntry IsNot Nothing Then
                        TextHeightM = TxtSizeEntry.TextSizeM
                        LineWeight = ValisLW_to_CadLW(TxtSizeEntry.LineWeight)
                    End If

                    'COLOR
                    Dim cadColor As Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
                    ' The pen table is tried first, then the colour table with the same number.
                    Dim tmpFederEntry As EnvSettingsFileItem_FEDERNTAB.Item = getFEDER(pFeder)
                    If tmpFederEntry IsNot Nothing Then
                        cadColor = tmpFederEntry.getAsCadColor
                    Else
                        Dim tmpFarbenTabEntry As EnvSettingsFileItem_FARBENTAB.Item = getFARBE(pFeder)
                        If tmpFarbenTabEntry IsNot Nothing Then
                            cadColor = tmpFarbenTabEntry.getAsCadColor
                        End If
                    End If

                    Dim Rotation As Double = 0.0#
                    Dim str As String = AttRef.TextString
                    ' "@@", "/@" and "\@" are stripped before the check, so only a lone "@"
                    ' counts. Such texts keep all their current properties. Example: "A@@B" is
                    ' restyled, "A@B" is left as it is.
                    If str.Replace("@@", "").Replace("/@", "").Replace("\@", "").Contains("@") Then
                    Else
                        ' The table height is scaled by DwgScale. Example: 3.5 at scale 0.5 gives
                        ' 1.75.
                        AttRef.Height = TextHeightM * DwgScale
                        AttRef.TextStyleId = tmpStyleObjID
                        AttRef.Color = cadColor
                        AttRef.LineWeight = LineWeight

                        Dim tempPnt As Point3d = TORTERIOAcTools.getTextPositionPoint2(AttRef)
                    End If
                End If
            End Function

        End Class

#Region "EnvSettingsFileItem_TEXTTAB.Item Legende"
        'TYP 0  "DATUMSFORMAT"
        'bezieht sich auf die Format-Angaben aus dem NUCLEUS, d.h
        'wenn das Systemdatum aktiviert wird, wird das Datum in dem hier angegebenen Format ausgegeben
        'Die erlaubten Formate werden in den Bildschirmmeldungen beim Aktivieren gezeigt
        'die einrücken wie vorgegeben! 
        '            MM-YY
        '#--Typ  DatumsFormat
        '    0         MM-YY

        'TYP 1

        '#--Typ--#Text-Code-
        '    1          TP1
        '##########################
        'TP1;Schrift;TP
        '0,7 KF;Text;TP
        '3,5;SchriftGroesse;TP
        ' FF 0,13;Feder;TP
        '600;Rotation;TP
        '64;HorAusrichtung;TP
        ' ;You Name_it1;TP  im Abstand zum nächsten mit #
        '##########################
        'TP2;Schrift;TP
        ' ;Text;TP
        ' ;Schriftgrösse;TP
        ' ;Feder;TP
        ' ;Rot;TP
        ' ;HorAusrichtung;TP
        'muss sein, um Text bewegen zu können in anderes layer 
        ' ;Name_2;TP  im Abstand zum nächsten mit #
        '##########################
        'TP3;Schrift;TP
        ' ;Text;TP
        ' ;Schriftgrösse;TP
        ' ;Feder;TP
        ' ;Rot;TP
        ' ;HorAusrichtung;TP
        ' ;Name_3;TP  im Abstand zum nächsten mit #  ##--Name_3 wurde bei XI mit # (#Name_3 )markiert --> #ist das Problem!
        'NUCLEUS* Aufpassen, daß die Hintergrundbilder nicht überdeckt werden


        ' TYP 2 .
        ' RELATIV, PLUS


        '#Typ##Name#Gerade#Plus#
        '    2    TRP1     150
        '
        ';Schrift;TPZ    (F2 .7RS)
        '0,7RS;Text;TPZ  (kann Oracle-Strings enthalten)
        '3,5;Grösse;TPZ
        ' FF 0,13;Feder;TPZ
        '300;HorAusrichtung;ZE/ZT
        ' ;VerAusrichtung;BA/BA
        '0;ZeichnenJeneinander;ZE/ZT
        ' ;Name_1;ZE/ZT
        ';Schrift;TPZ
        '0,7KF;Text;TPZ
        '3,5;Grösse;TPZ
        ' FF 0,13;Feder;TPZ
        '300;HorAusrichtung;ZE/ZT
        ' ;VerAusrichtung;BA/BA
        '0;ZeichnenJeneinander;ZE/ZT
        ' ;Name_2;ZE/ZT
        ';Schrift;TPZ
        '0,7 KF;Text;TPZ
        '3,5;Grösse;TPZ
        'FF 1,10;Feder;TPZ
        '300;HorAusrichtung;ZE/ZT
        ' ;VerAusrichtung;BA/BA
        '0;ZeichnenJeneinander;ZE/ZT
        ' ;Name_3;ZE/ZT



        'BRB$STR 1 L 1 BRB   1 L 1 c6 1 o34__48___430__1
        'TYP 3
        'RELATIV, PARALLEL
        '
        '#Typ##Name#Gerade#Plus#StandardDatum#
        '    3     TRP1      300
        '
        ';Schrift;TPZ
        '0,7 KF;Text;TPZ
        '2,5;Grösse;TPZ
        ' FF 0,13;Feder;TPZ
        ';HorAusrichtung;ZE/ZT
        ' ;VerAusrichtung;BA/BA
        '0;ZeichnenJeneinander;ZE/ZT
        ' ;Name_1;ZE/ZT


        'TYP 4
        'RELATIV, SENKRECHT

        '#Typ##Name#Gerade#Plus#tandardDatum#
        '    4   TRP1          50000
        '
        ';Schrift;TPZ
        '0,7 KF;Text;TPZ
        '2,5;Grösse;TPZ
        ' FF 0,13;Feder;TPZ
        ';HorAusrichtung;ZE/ZT
        ' ;VerAusrichtung;BA/BA
        '0;ZeichnenJeneinander;ZE/ZT
        ' ;Name_1;ZE/ZT



        'TYP 5 
        'RELATIV, POLAR

        '#Typ##Name#Gerade#Plus#StandardDatum#
        '    5    TRP1   300
        '
        ';Schrift;TPZ
        '0,7 KF;Text;TPZ
        '2,5;Grösse;TPZ
        ' FF 0,13;Feder;TPZ
        ';HorAusrichtung;ZE/ZT
        ' ;VerAusrichtung;BA/BA
        '0;ZeichnenJeneinander;ZE/ZT
        ' ;Name_1;ZE/ZT
        ';Schrift;TPZ
        '0,7; KF Text;TPZ
        '2,5;Grösse;TPZ
        '-1,00; Feder;ZE/ZT
        ' ;HorAusrichtung;ZE/ZT
        ' ;VerAusrichtung;BA/BA
        '0;ZeichnenJeneinander;ZE/ZT
        ' ;Name_2;ZE/ZT

        'STRkonst     4  14.0000000000 AF    C  ## 0.500000 N 1  ADLER         0.500000 N 1  DVTPR  0.250000 N 1  DRUTR  ##  #T$  1  30.0000000000  0.250000 H5 F1 STR 1 L 1 BR  1 L 1 c5 1 _8_0___0__30  ## #T$  2  30.0000000000  0.250000 H5 F1 STR 1 L 1 BR  1 L 1 c5 1 _8_0___0__30  ## #T$ -1  30.0000000000  0.250000 H5 F1 STR 1 L 1 BR  1 L 1 c5 1 _8_0___0__30  ## #


#End Region ' "EnvSettingsFileItem_TEXTTAB.Item Legende"
    End Class

#End Region ' End-TEXTTAB

#End Region ' End - EnvSettingsFileItem_%%%%%%%%%%%%%%%%%%%%%%

End Class
