' Loads text-table settings files into keyed records and turns one record into drawing text for a
' GIS point. matchesFiletype selects files by extension, folder and existence. getContentFromFile
' skips the leading '#' lines and takes the VALIS version line. It then lets the nested Item
' constructor consume one multi-line record at a time, advancing by the line count each record
' reports, and stores the records in pContentItems under a code|scale key. createCadEnt on an Item
' combines the record's values with columns of the point's graphic row and the layout scale, and
' adds DBText entities to the block record that owns the point's base entity.
Imports Teigha.DatabaseServices
Imports Teigha.Runtime.DisposableWrapper
Imports Bricscad.EditorInput
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports Microsoft.VisualBasic.FileIO
Imports System.ComponentModel
Partial Public Class ValisEnvironmentContent

    ''' <summary>
    ''' Klasse für die Arbeitsdateien 
    ''' #############################
    ''' </summary>
    Partial Class EnvSettingsFileItem_TEXTTAB
        Inherits EnvSettingFileItem


        ''' <summary>
        ''' Fills pContentItems once and reuses it until refresh is True. Returns True only when at
        ''' least one record was stored, so an empty or invalid file yields False. Once a file is
        ''' flagged invalid it is never read again.
        ''' </summary>
        Public Overrides Function getContentFromFile(ByVal refresh As Boolean) As Boolean

            getContentFromFile = False

            If isValid = True Then

                If refresh = True OrElse pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)

                    ' Removing CR before splitting on LF handles CRLF and LF files alike.
                    ' RemoveEmptyEntries drops empty lines, so blank lines between records are not
                    ' counted, but lines holding only spaces are kept.
                    Dim allLines() As String = My.Computer.FileSystem.ReadAllText(Me.FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)

                    Dim i As Integer = 0
                    ' Leading '#' comment lines are skipped only before the header. Inside a
                    ' record, a '#' line makes that record invalid.
                    While i < allLines.Count AndAlso allLines(i).StartsWith("#") = True
                        i = i + 1
                    End While


                    ' The first non-comment line must start with upper-case VALIS. The whole
                    ' trimmed line, e.g. 'VALIS5.1.1', becomes pValisVersion and decides how many
                    ' lines each record spans.
                    If i < allLines.Count AndAlso allLines(i).StartsWith("VALIS") = True Then
                        Me.pValisVersion = allLines(i).Trim
                        i = i + 1
                        While i < allLines.Count
                            Try

                                ' The constructor reads from index i onward and reports the lines
                                ' it consumed through pLinesRead. It catches its own parse errors,
                                ' so this Catch only sees failures around it.
                                Dim tempTableItem As New Item(allLines, i, pValisVersion, pFileType)

                                If Not tempTableItem Is Nothing AndAlso tempTableItem.IsValid = True Then

                                    ' With a duplicate key the first record is kept and a message
                                    ' is logged; the duplicate's lines are still skipped.
                                    If pContentItems.ContainsKey(tempTableItem.KeyAsStr) = True Then
                                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Doppelter Code '" & tempTableItem.KeyAsStr & "' in Typ: '" & FileType & "' in Datei:  " & FileNameRelative)
                                    Else
                                        pContentItems.Add(tempTableItem.KeyAsStr, tempTableItem)
                                    End If
                                    ' A valid record advances i by 3 in a VALIS4.1.1 file, by 4 in
                                    ' VALIS4.3.1 and by 7 in VALIS5.1.1.
                                    i = i + tempTableItem.pLinesRead

                                Else
                                    ' An invalid record advances i by one line only, so the next
                                    ' line is tried as the start of a new record. Indented
                                    ' continuation lines are never taken as a code line and are
                                    ' stepped over this way.
                                    i = i + 1
                                End If

                            Catch ex As System.Exception
                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & FileType & "', Datei: " & FileNameRelative & vbNewLine & FileNameAbsolute & ".", ex)
                                ' Any exception ends the loop. Records added before it stay in the
                                ' dictionary and still count toward the result.
                                Exit While
                            End Try
                        End While
                    Else
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbNewLine & FileNameAbsolute)
                        ' Marking the item invalid stops later calls from re-reading the file,
                        ' even with refresh set.
                        isValid = False
                    End If

                End If

                getContentFromFile = Not pContentItems Is Nothing AndAlso pContentItems.Count > 0

            End If

        End Function

        ''' <summary>
        ''' Accepts a path only when it ends in .TXT, lies under a folder named VA_TEXT and exists.
        ''' Case and slash direction are ignored: 'c:/env/va_text/a.txt' becomes
        ''' 'C:\ENV\VA_TEXT\A.TXT' and matches.
        ''' </summary>
        Shared Function matchesFiletype(ByVal FullFileName As String) As Boolean
            matchesFiletype = False
            If FullFileName.ToUpper.EndsWith(".TXT") = True AndAlso FullFileName.ToUpper.Replace("/", "\").Contains("\VA_TEXT\") = True Then
                If My.Computer.FileSystem.FileExists(FullFileName) = True Then
                    matchesFiletype = True
                End If
            End If
        End Function


        Partial Class Item
            Inherits EnvSettingsFileItem_SubItem
            ''' <summary>
            ''' Taken from the record's unindented code line. Together with pScaleCode it forms the
            ''' dictionary key.
            ''' </summary>
            Private pCode As String = ""
            Private pScaleCode As String = ""
            Private pFontStyleName As String = ""
            ''' <summary>
            ''' createCadEnt looks up pFeder in the Feder table and falls back to the colour table
            ''' with the same number. pFeder2 is filled only from VALIS5.1.1 font lines.
            ''' </summary>
            Private pFeder As Integer = 0
            Private pFeder2 As Integer = 0
            ''' <summary>
            ''' Chooses the extra geometry in createCadEnt: 0 adds none, 6 and 7 call their own
            ''' helpers, and any other value only logs a message.
            ''' </summary>
            Private pTextType As Integer = 0
            Private pFontObliqueAngle As Double = 0.0
            ''' <summary>
            ''' Name looked up in the text-size table. Quotes are stripped only when it is quoted at
            ''' both ends.
            ''' </summary>
            Private pTextHeightStr As String = ""
            ''' <summary>
            ''' Default offsets from the record. createCadEnt uses them when the row's XOFFSET or
            ''' YOFFSET is missing or zero.
            ''' </summary>
            Private pDX As Double = 0.0
            Private pDY As Double = 0.0
            ''' <summary>
            ''' Quotes are removed. An empty value has to be written as "" in the file, because
            ''' split drops empty entries and the offset line must still have four fields.
            ''' </summary>
            Private pPrefix As String = ""
            Private pSuffix As String = ""
            ''' <summary>
            ''' Filled from the VALIS5.1.1 rotation line. Each Vorschrift string is trimmed text,
            ''' and each value is a number read with ',' or '.' as decimal separator.
            ''' </summary>
            Private pDrehungVorschrift As String = ""
            Private pDrehung As Double = 0.0
            Private pSperrungVorschrift As String = ""
            Private pSperrung As Double = 0.0
            Private pZeilenabstandVorschrift As String = ""
            Private pZeilenabstand As Double = 0.0
            ''' <summary>
            ''' pTrennzeichen and pZeichenzahl come from the VALIS5.1.1 separator line. pDFaktor,
            ''' pDMin and pDMax come from its factor line. Older files leave all of them at their
            ''' defaults.
            ''' </summary>
            Private pTrennzeichen As String = ""
            Private pZeichenzahl As Integer = 0
            Private pDFaktor As Double = 0.0
            Private pDMin As Double = 0.0
            Private pDMax As Double = 0.0

            ''' <summary>
            ''' Parses one record starting at StartIndex. It reads an unindented code line with a
            ''' single field, then tab-indented scale and font lines, then an offset line for
            ''' VALIS4.3.1 and later, then rotation, separator and factor lines for VALIS5.1.1. Each
            ''' step runs only while lineOk holds, so the first bad line stops parsing. pLinesRead
            ''' counts every line examined, including the one that failed.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)

                Dim linesRead As Integer = 0
                Try
                    ' The version is upper-cased here. Only the three listed versions are parsed;
                    ' any other version logs a message and leaves pLinesRead at 0.
                    Select Case ValisVersion.ToUpper
                        Case "VALIS4.1.1", "VALIS4.3.1", "VALIS5.1.1"
                            pIsValid = True
                            Dim codeLine As String = TextLines(StartIndex)
                            ' An indented, blank or '#' line is not a record start. In that case
                            ' no lines are consumed.
                            If Not String.IsNullOrWhiteSpace(codeLine) AndAlso Not codeLine.StartsWith("#") AndAlso Not codeLine.StartsWith(vbTab) Then
                                Dim lineOk As Boolean = True

                                If lineOk Then
                                    ' Split drops empty entries, so consecutive tabs act as one
                                    ' separator. Exactly one field is required.
                                    Dim codeParts() As String = codeLine.Split(vbTab.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                                    If codeParts.GetUpperBound(0) = 0 Then
                                        pCode = codeParts(0).Trim.Replace("""", "")
                                        Key = pCode
                                        DataStringLines.Add(codeLine)
                                    Else
                                        lineOk = False
                                        pIsValid = False
                                    End If
                                    linesRead = linesRead + 1
                                End If

                                If lineOk Then
                                    ' Indexing past the end of TextLines throws. The Catch below
                                    ' then logs the error and marks the item invalid.
                                    Dim scaleLine As String = TextLines(StartIndex + linesRead)
                                    If Not String.IsNullOrWhiteSpace(scaleLine) AndAlso Not scaleLine.StartsWith("#") AndAlso scaleLine.StartsWith(vbTab) Then
                                        ' Tabs inside the scale line become spaces before
                                        ' trimming. The key gains '|' plus the upper-cased scale
                                        ' code, so code ABC with scale m1 gives key 'ABC|M1'.
                                        pScaleCode = scaleLine.Replace(vbTab, " ").Replace("""", "").Trim
                                        Key = KeyAsStr & "|" & pScaleCode.ToUpper
                                        DataStringLines.Add(scaleLine)
                                        lineOk = Not String.IsNullOrWhiteSpace(pScaleCode)
                                    Else
                                        lineOk = False
                                        pIsValid = False
                                    End If
                                    linesRead = linesRead + 1
                                End If

                                If lineOk Then
                                    Dim fontLine As String = TextLines(StartIndex + linesRead)
                                    If Not String.IsNullOrWhiteSpace(fontLine) AndAlso Not fontLine.StartsWith("#") AndAlso fontLine.StartsWith(vbTab) Then
                                        Dim fontParts() As String = fontLine.Split(vbTab.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                                        Dim versionOffset As Integer = 0
                                        ' VALIS5.1.1 font lines carry one extra field at index 2
                                        ' (pFeder2), so the later indices shift by versionOffset.
                                        ' With six fields the order is: style, Feder, Feder2, text
                                        ' type, oblique angle, height name.
                                        If ValisVersion = "VALIS5.1.1" Then versionOffset = 1
                                        If fontParts.GetUpperBound(0) = 4 + versionOffset Then
                                            pFontStyleName = fontParts(0).Replace("""", "")
                                            pFeder = CInt(Val(fontParts(1)))
                                            If ValisVersion = "VALIS5.1.1" Then pFeder2 = CInt(Val(fontParts(2)))
                                            pTextType = CInt(Val(fontParts(2 + versionOffset)))
                                            ' Val stops at the first character it cannot parse, so
                                            ' '12,5' would read as 12. Replacing the comma with
                                            ' '.' gives 12.5.
                                            pFontObliqueAngle = Val(fontParts(3 + versionOffset).Replace(",", "."))
                                            pTextHeightStr = fontParts(4 + versionOffset)
                                            If pTextHeightStr.StartsWith("""") AndAlso pTextHeightStr.EndsWith("""") Then pTextHeightStr = pTextHeightStr.Replace("""", "")
                                            DataStringLines.Add(fontLine)
                                        Else
                                            lineOk = False
                                            pIsValid = False
                                        End If
                                    Else
                                        lineOk = False
                                        pIsValid = False
                                    End If
                                    linesRead = linesRead + 1
                                End If

                                ' Versions are compared as strings. For the three accepted
                                ' versions, 4.3.1 and 5.1.1 read the offset line and 4.1.1 skips
                                ' it.
                                If lineOk AndAlso ValisVersion.ToUpper >= "VALIS4.3.1" Then
                                    Dim offsetLine As String = TextLines(StartIndex + linesRead)
                                    If Not String.IsNullOrWhiteSpace(offsetLine) AndAlso Not offsetLine.StartsWith("#") AndAlso offsetLine.StartsWith(vbTab) Then
                                        Dim offsetParts() As String = offsetLine.Split(vbTab.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                                        ' Exactly four fields: DX, DY, prefix and suffix.
                                        If offsetParts.GetUpperBound(0) = 3 Then
                                            pDX = Val(offsetParts(0).Replace(",", "."))
                                            pDY = Val(offsetParts(1).Replace(",", "."))
                                            pPrefix = offsetParts(2).Replace("""", "")
                                            pSuffix = offsetParts(3).Replace("""", "")
                                            DataStringLines.Add(offsetLine)
                                        Else
                                            lineOk = False
                                            pIsValid = False
                                        End If
                                    Else
                                        lineOk = False
                                        pIsValid = False
                                    End If
                                    linesRead = linesRead + 1
                                End If

                                ' Only VALIS5.1.1 passes this test and the two that follow.
                                If lineOk AndAlso ValisVersion.ToUpper >= "VALIS5.1.1" Then
                                    Dim rotLine As String = TextLines(StartIndex + linesRead)
                                    If Not String.IsNullOrWhiteSpace(rotLine) AndAlso Not rotLine.StartsWith("#") AndAlso rotLine.StartsWith(vbTab) Then
                                        Dim rotParts() As String = rotLine.Split(vbTab.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                                        ' Exactly six fields: three pairs, each a trimmed rule
                                        ' string followed by a number.
                                        If rotParts.GetUpperBound(0) = 5 Then
                                            pDrehungVorschrift = rotParts(0).Trim
                                            pDrehung = Val(rotParts(1).Replace(",", "."))
                                            pSperrungVorschrift = rotParts(2).Trim
                                            pSperrung = Val(rotParts(3).Replace(",", "."))
                                            pZeilenabstandVorschrift = rotParts(4).Trim
                                            pZeilenabstand = Val(rotParts(5).Replace(",", "."))
                                            DataStringLines.Add(rotLine)
                                        Else
                                            lineOk = False
                                            pIsValid = False
                                        End If
                                    Else
                                        lineOk = False
                                        pIsValid = False
                                    End If
                                    linesRead = linesRead + 1
                                End If

                                If lineOk AndAlso ValisVersion.ToUpper >= "VALIS5.1.1" Then
                                    Dim sepLine As String = TextLines(StartIndex + linesRead)
                                    If Not String.IsNullOrWhiteSpace(sepLine) AndAlso Not sepLine.StartsWith("#") AndAlso sepLine.StartsWith(vbTab) Then
                                        Dim sepParts() As String = sepLine.Split(vbTab.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                                        ' Exactly two fields: a trimmed separator string and a
                                        ' count read with Val.
                                        If sepParts.GetUpperBound(0) = 1 Then
                                            pTrennzeichen = sepParts(0).Trim
                                            pZeichenzahl = CInt(Val(sepParts(1)))
                                            DataStringLines.Add(sepLine)
                                        Else
                                            lineOk = False
                                            pIsValid = False
                                        End If
                                    Else
                                        lineOk = False
                                        pIsValid = False
                                    End If
                                    linesRead = linesRead + 1
                                End If

                                If lineOk AndAlso ValisVersion.ToUpper >= "VALIS5.1.1" Then
                                    Dim factorLine As String = TextLines(StartIndex + linesRead)
                                    If Not String.IsNullOrWhiteSpace(factorLine) AndAlso Not factorLine.StartsWith("#") AndAlso factorLine.StartsWith(vbTab) Then
                                        Dim factorParts() As String = factorLine.Split(vbTab.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                                        ' Exactly three numbers, each read with ',' or '.' as
                                        ' decimal separator.
                                        If factorParts.GetUpperBound(0) = 2 Then
                                            pDFaktor = Val(factorParts(0).Replace(",", "."))
                                            pDMin = Val(factorParts(1).Replace(",", "."))
                                            pDMax = Val(factorParts(2).Replace(",", "."))
                                            DataStringLines.Add(factorLine)
                                        Else
                                            lineOk = False
                                            pIsValid = False
                                        End If
                                    Else
                                        lineOk = False
                                        pIsValid = False
                                    End If
                                    linesRead = linesRead + 1
                                End If
                            End If
                            ' Even when every line parsed, the item counts as valid only if its
                            ' key is non-blank.
                            pIsValid = pIsValid AndAlso Not String.IsNullOrWhiteSpace(KeyAsStr)
                        Case Else
                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'")
                    End Select
                Catch ex As System.Exception
                    ' Parse errors, including reading past the last line, land here. pLinesRead
                    ' still reports the lines counted so far.
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString(), ex)
                    pIsValid = False
                End Try
                pLinesRead = linesRead
            End Sub

            ''' <summary>
            ''' Category groups these read-only values under one heading when an item is shown in a
            ''' property grid. Each property only returns its parsed field.
            ''' </summary>
            <Category("EnvSettingItem")>
            ReadOnly Property Code() As String
                Get
                    Return Me.pCode
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property ScaleCode() As String
                Get
                    Return Me.pScaleCode
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property FontStyleName() As String
                Get
                    Return Me.pFontStyleName
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Feder() As Integer
                Get
                    Return Me.pFeder
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Feder2() As Integer
                Get
                    Return Me.pFeder2
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property TextType() As Integer
                Get
                    Return Me.pTextType
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property FontObliqueAngle() As Double
                Get
                    Return Me.pFontObliqueAngle
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property TextHeightStr() As String
                Get
                    Return Me.pTextHeightStr
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property DX() As Double
                Get
                    Return Me.pDX
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property DY() As Double
                Get
                    Return Me.pDY
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Prefix() As String
                Get
                    Return Me.pPrefix
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Suffix() As String
                Get
                    Return Me.pSuffix
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property DrehungVorschrift() As String
                Get
                    Return Me.pDrehungVorschrift
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Drehung() As Double
                Get
                    Return Me.pDrehung
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property SperrungVorschrift() As String
                Get
                    Return Me.pSperrungVorschrift
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Sperrung() As Double
                Get
                    Return Me.pSperrung
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property ZeilenabstandVorschrift() As String
                Get
                    Return Me.pZeilenabstandVorschrift
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Zeilenabstand() As Double
                Get
                    Return Me.pZeilenabstand
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Trennzeichen() As String
                Get
                    Return Me.pTrennzeichen
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Zeichenzahl() As Integer
                Get
                    Return Me.pZeichenzahl
                End Get
            End Property
            ''' <summary>
            ''' DFaktor, DMin and DMax stay 0.0 unless the file is VALIS5.1.1.
            ''' </summary>
            <Category("EnvSettingItem")>
            ReadOnly Property DFaktor() As Double
                Get
                    Return Me.pDFaktor
                End Get
            End Property

            <Category("EnvSettingItem")>
            ReadOnly Property DMin() As Double
                Get
                    Return Me.pDMin
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property DMax() As Double
                Get
                    Return Me.pDMax
                End Get
            End Property

            ''' <summary>
            ''' Builds the text for one GIS point from this record and the point's graphic row.
            ''' Optional row columns set justification, rotation, spacing and offsets. The
            ''' text-size, Feder and colour tables supply height, line weight and colour. Returns
            ''' the ids of everything created, or Nothing when nothing was created, so callers must
            ''' check for Nothing.
            ''' </summary>
            Public Function createCadEnt(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef GisGeomItem As DwgConnect.vGisPoint, ByRef Layout As DwgConnect.ValisLayout, ByVal TextValue As String) As ObjectIdCollection
                Dim resultIds As New ObjectIdCollection

                ' A non-zero pFeder2 only logs a message; processing continues and the value is
                ' ignored.
                If pFeder2 <> 0 Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Not supported yet: 'TEXTTABELLE: Feder2 <> 0'")

                Dim oldLayerId As ObjectId = AcadDocDB.Clayer

                ' Each row column is optional, and a missing column keeps the default shown. GAP
                ' and LINESPACE are stored as an increment on 1, so GAP '0,2' gives a gapFactor of
                ' 1.2.
                Dim hJust As Integer = -1
                If GisGeomItem.pRowGraphic.Table.Columns.Contains("HJUST") Then hJust = CInt(GisGeomItem.pRowGraphic("HJUST"))
                Dim vJust As Integer = -1
                If GisGeomItem.pRowGraphic.Table.Columns.Contains("VJUST") Then vJust = CInt(GisGeomItem.pRowGraphic("VJUST"))
                Dim rotation As Double = 0.0
                If GisGeomItem.pRowGraphic.Table.Columns.Contains("ROT") Then rotation = Val(GisGeomItem.pRowGraphic("ROT").ToString.Replace(",", "."))
                Dim textPath As Integer = -1
                If GisGeomItem.pRowGraphic.Table.Columns.Contains("PATH") Then textPath = CInt(GisGeomItem.pRowGraphic("PATH"))
                Dim gapFactor As Double = 1.0
                If GisGeomItem.pRowGraphic.Table.Columns.Contains("GAP") Then gapFactor = 1.0 + Val(GisGeomItem.pRowGraphic("GAP").ToString.Replace(",", "."))
                Dim lineSpaceFactor As Double = 0.0
                If GisGeomItem.pRowGraphic.Table.Columns.Contains("LINESPACE") Then lineSpaceFactor = 1.0 + Val(GisGeomItem.pRowGraphic("LINESPACE").ToString.Replace(",", "."))
                Dim lineDistance As Double = -1.0
                Dim darstArt As Integer = 0
                If GisGeomItem.pRowGraphic.Table.Columns.Contains("DARST_ART") Then darstArt = CInt(GisGeomItem.pRowGraphic("DARST_ART"))

                ' Like pFeder2, a PATH value other than 0 only logs a message and creation
                ' continues.
                If textPath <> 0 Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Not supported yet: 'BESCHRIFTUNG: PATH <> 0'")

                Dim baseEnt As BlockReference = GisGeomItem.getGisBaseEnt(TrAct, OpenMode.ForRead)
                Dim posX As Double = baseEnt.Position.X
                Dim posY As Double = baseEnt.Position.Y
                Dim posZ As Double = baseEnt.Position.Z

                Dim offsetX As Double = 0.0
                If GisGeomItem.pRowGraphic.Table.Columns.Contains("XOFFSET") Then offsetX = Val(GisGeomItem.pRowGraphic("XOFFSET").ToString.Replace(",", "."))
                ' A zero or missing row offset falls back to the record's pDX or pDY. A row
                ' therefore cannot force a zero offset when the record defines one.
                If offsetX = 0.0 Then offsetX = pDX
                Dim offsetY As Double = 0.0
                If GisGeomItem.pRowGraphic.Table.Columns.Contains("YOFFSET") Then offsetY = Val(GisGeomItem.pRowGraphic("YOFFSET").ToString.Replace(",", "."))
                If offsetY = 0.0 Then offsetY = pDY

                Dim textStyleId As ObjectId = createTextStyle(AcadDocDB, TrAct, True)
                ' Opened for write because the new texts are appended to the same block record
                ' that owns the base entity.
                Dim btr As BlockTableRecord = CType(TrAct.GetObject(baseEnt.BlockId, OpenMode.ForWrite), BlockTableRecord)

                ' Default height and line weight, used when pTextHeightStr has no entry in the
                ' text-size table. In that case the height is not scaled.
                Dim textHeight As Double = 3.5
                Dim textLineWeight As LineWeight = LineWeight.ByLayer
                Dim textSizeItem As EnvSettingsFileItem_TEXTGROESSENTAB.Item = getTEXTGROESSE(pTextHeightStr)
                If textSizeItem IsNot Nothing Then
                    textHeight = textSizeItem.TextSizeM
                    ' Records whose name contains PAPER take the title-block border scale; all
                    ' others take the data-border scale. The line distance comes from the unscaled
                    ' height: TextSizeM 2.5 with lineSpaceFactor 1.2 gives 2.5*1.2*1.8 = 5.4. Both
                    ' values are then multiplied by pMaßstabsZahl, so a scale of 500 gives height
                    ' 1250 and distance 2700.
                    If btr.Name.ToUpper Like "*PAPER*" Then
                        If lineDistance = -1.0 Then lineDistance = textHeight * lineSpaceFactor * 1.8
                        textHeight *= Layout.pPlaInfoView_TitleblockBorder.pMaßstabsZahl
                        lineDistance *= Layout.pPlaInfoView_TitleblockBorder.pMaßstabsZahl
                    Else
                        If lineDistance = -1.0 Then lineDistance = textHeight * lineSpaceFactor * 1.8
                        textHeight *= Layout.pPlaInfoView_DataBorder.pMaßstabsZahl
                        lineDistance *= Layout.pPlaInfoView_DataBorder.pMaßstabsZahl
                    End If
                    textLineWeight = ValisLW_to_CadLW(textSizeItem.LineWeight)
                End If

                ' Colour comes from the Feder table, then from the colour table with the same
                ' number, and otherwise stays ByLayer.
                Dim textColor As Teigha.Colors.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByLayer, 256)
                Dim federItem As EnvSettingsFileItem_FEDERNTAB.Item = getFEDER(pFeder)
                Dim insertPoint As Point3d
                If federItem IsNot Nothing Then
                    textColor = federItem.getAsCadColor()
                Else
                    Dim farbeItem As EnvSettingsFileItem_FARBENTAB.Item = getFARBE(pFeder)
                    If farbeItem IsNot Nothing Then textColor = farbeItem.getAsCadColor()
                End If

                insertPoint = New Point3d(posX, posY, posZ)
                ' The offsets are added along the drawing axes and are not rotated with the text.
                If offsetX <> 0.0 OrElse offsetY <> 0.0 Then insertPoint = New Point3d(insertPoint.X + offsetX, insertPoint.Y + offsetY, insertPoint.Z)

                Dim rotRad As Double = ValisRot_to_CadRotRad(rotation)
                Dim textBlockHeight As Double = 0.0
                Dim textStr As String = AppConstants.convertOracleStr(TextValue)

                ' An '@' splits the text into lines, while '@@', '/@' and '\@' are kept as
                ' written. They are masked with placeholder runs before the split and restored in
                ' each line, so 'A@B/@C' becomes the lines 'A' and 'B/@C'.
                If textStr.Replace("@@", "").Replace("/@", "").Replace("\@", "").Contains("@") Then
                    Dim tmpStr As String = textStr
                    tmpStr = tmpStr.Replace("@@", "DDDDDDDD")
                    tmpStr = tmpStr.Replace("/@", "EEEEEEEE")
                    tmpStr = tmpStr.Replace("\@", "FFFFFFFF")
                    Dim textParts() As String = tmpStr.Split("@".ToCharArray())

                    Dim startPoint As Point3d = insertPoint
                    ' vJust 0 and 1 put the first line at the insert point. vJust 2 moves the
                    ' start up by half the stack height, and 3 and 4 move it by the whole height,
                    ' perpendicular to the rotation. With 3 lines, distance 5.4 and vJust 2, the
                    ' start moves 5.4 up, so the lines sit at +5.4, 0 and -5.4 around the insert
                    ' point.
                    Select Case vJust
                        Case 0
                        Case 1
                        Case 2
                            startPoint = TORTERIOAcTools.getPolarPoint(insertPoint, (textParts.Length - 1) * lineDistance / 2.0, rotRad + Math.PI / 2)
                        Case 3
                            startPoint = TORTERIOAcTools.getPolarPoint(insertPoint, (textParts.Length - 1) * lineDistance, rotRad + Math.PI / 2)
                        Case 4
                            startPoint = TORTERIOAcTools.getPolarPoint(insertPoint, (textParts.Length - 1) * lineDistance, rotRad + Math.PI / 2)
                    End Select

                    Dim lineIndex As Integer = 0
                    For Each textPart As String In textParts
                        Dim lineStr As String = textPart.Replace("DDDDDDDD", "@@").Replace("EEEEEEEE", "/@").Replace("FFFFFFFF", "\@")
                        ' Each further line steps down by lineDistance at right angles to the text
                        ' direction.
                        Dim linePoint As Point3d = TORTERIOAcTools.getPolarPoint(startPoint, lineDistance * lineIndex, rotRad - Math.PI / 2)
                        lineIndex = lineIndex + 1
                        Dim lineText As DBText = createTextObj(TrAct, btr, linePoint, lineStr, textHeight, rotRad, hJust, vJust, textStyleId, gapFactor, textColor, textLineWeight)
                        If lineText IsNot Nothing Then resultIds.Add(lineText.ObjectId)
                    Next
                    ' Stack height runs from the first line to the last line plus one text height.
                    ' For 3 lines with distance 5.4 and height 2.5 it is 2*5.4+2.5 = 13.3.
                    textBlockHeight = (lineIndex - 1) * lineDistance + textHeight
                Else
                    Dim singleText As DBText = createTextObj(TrAct, btr, insertPoint, textStr, textHeight, rotRad, hJust, vJust, textStyleId, gapFactor, textColor, textLineWeight)
                    ' If no text object is returned, textBlockHeight stays 0.0 and resultIds stays
                    ' empty.
                    If singleText IsNot Nothing Then
                        resultIds.Add(singleText.ObjectId)
                        textBlockHeight = textHeight
                    End If
                End If

                Dim addIds As ObjectIdCollection
                ' Types 6 and 7 add extra entities around the created texts, sized by the stack
                ' height, and their ids join resultIds.
                Select Case pTextType
                    Case 0
                    Case 6
                        addIds = createTextObj_TYPE6(TrAct, btr, resultIds, rotRad, textBlockHeight, textColor, textLineWeight)
                        DwgConnect.addToColl(resultIds, addIds)
                    Case 7
                        addIds = createTextObj_TYPE7(TrAct, btr, resultIds, rotRad, textBlockHeight, textColor, textLineWeight)
                        DwgConnect.addToColl(resultIds, addIds)
                    Case Else
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Not supported yet: 'TEXTTABELLE: Texttype <> '" & pTextType.ToString() & "'.")
                End Select

                If resultIds IsNot Nothing AndAlso resultIds.Count = 0 Then
                    resultIds.Dispose()
                    resultIds = Nothing
                End If

                Return resultIds
            End Function

        End Class


    End Class

End Class
