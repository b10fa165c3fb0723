' Parses three kinds of tab-separated VALIS environment table files into keyed sub-items, and
' turns symbol entries into CAD block inserts. Each Item constructor receives the whole file as a
' line array plus a start index and checks the VALIS version string. It then reads one record
' spanning one or more lines and reports in pLinesRead how many lines it consumed, so the file
' reader can jump to the next record. The getContentFromFile readers split the file into non-empty
' lines, take the version from a header line starting with VALIS, and fill the pContentItems
' dictionary keyed by each item's KeyAsStr, keeping the first item of a duplicate key. Symbol
' items pass their code, scale row, key and parsed ValisLine list to the shared getSymbAsBlockDef
' helper, and createCadEnt places a reference to that block definition where an existing GIS point
' entity sits.
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.Constants
Imports System.ComponentModel
Imports OraDataTypes.OraConstants
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Teigha.Geometry

Partial Public Class ValisEnvironmentContent
    'Enthält die Konfiguration die sich auf eine Valis-Umgebung bezieht, z.B. Einstellung in .env Datei 
#Region "EnvSettingsFileItem_SYMBOLTAB ***************************************************"

    Partial Public Class EnvSettingsFileItem_SYMBOLTAB
        Inherits EnvSettingFileItem
        'Class EnvSettingsFileItem_SYMBOLTAB
        Partial Public Class Item
            Inherits ValisEnvironmentContent.EnvSettingsFileItem_SubItem

            ''' <summary>
            ''' Code from the first record line, with quotes removed and trimmed; it is also the
            ''' first part of the item key.
            ''' </summary>
            Private pCode As String = ""
            ''' <summary>
            ''' Taken from the third record line, or set to the code when that line holds only an
            ''' empty quoted string.
            ''' </summary>
            Private pSymbInfo As String = ""
            ''' <summary>
            ''' Param, label count and line count come from the second record line and are stored as
            ''' read; unlike the LINIENSYMBOLTAB item, this parser does not use the counts to decide
            ''' whether label or line blocks are present.
            ''' </summary>
            Private pParam As Integer = 0
            Private pBeschriftungAnzahl As Integer = 0
            Private pLineCount As Integer = 0
            ''' <summary>
            ''' Raw fourth record line, leading tab included and not trimmed; the same text is
            ''' appended to the key.
            ''' </summary>
            Private pScaleCode As String = ""
            ''' <summary>
            ''' Label fields from the optional label data line and label text line; they stay at
            ''' their defaults when the record has no label block.
            ''' </summary>
            Private pTextCode As String = ""
            Private pTextAlignV As Integer = 0
            Private pTextAlignH As Integer = 0
            Private pTextContent As String = ""
            ''' <summary>
            ''' Line definitions parsed from the indented lines after the label block and passed on
            ''' to getSymbAsBlockDef.
            ''' </summary>
            Private pLines As New List(Of ValisLine)

            <Category("EnvSettingItem")>
            Public ReadOnly Property Code() As String
                Get
                    Return pCode
                End Get
            End Property
            <Category("EnvSettingItem")>
            Public ReadOnly Property ScaleCode() As String
                Get
                    Return pScaleCode
                End Get
            End Property
            <Category("EnvSettingItem")>
            Public ReadOnly Property SymbInfo() As String
                Get
                    Return pSymbInfo
                End Get
            End Property
            <Category("EnvSettingItem")>
            Public ReadOnly Property Param() As Integer
                Get
                    Return pParam
                End Get
            End Property
            <Category("EnvSettingItem")>
            Public ReadOnly Property BeschriftungsAnzahl() As Integer
                Get
                    Return pBeschriftungAnzahl
                End Get
            End Property
            <Category("EnvSettingItem")>
            Public ReadOnly Property LinienAnzahl() As Integer
                Get
                    Return pLineCount
                End Get
            End Property


            ''' <summary>
            ''' Parses one record for VALIS4.3.1 or VALIS4.4.1 starting at TextLines(StartIndex): an
            ''' unindented code line, an unindented line with three numbers, an unindented info
            ''' line, an indented scale line, an optional indented label data line and text line,
            ''' then indented line definitions. Each step runs only if all earlier steps succeeded,
            ''' and a failure clears pIsValid. pLinesRead tells the caller how many array entries to
            ''' skip.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim LinesRead As Integer = 0
                Dim CurrLineText As String
                Dim CurrSplitArr() As String

                Try
                    ' The comparison ignores case because of ToUpper. Any other version only logs
                    ' a debug message and consumes no lines, so pLinesRead stays 0.
                    Select Case ValisVersion.ToUpper
                        Case "VALIS4.3.1", "VALIS4.4.1"
                            ' The item starts out valid, each failing step clears the flag, and
                            ' the final check also requires a non-blank key.
                            pIsValid = True
                            CurrLineText = TextLines(StartIndex)
                            ' A record must begin on a non-blank, unindented line that does not
                            ' start with #. Otherwise none of the steps run, no line is counted
                            ' and Key is not set here.
                            If Not String.IsNullOrWhiteSpace(CurrLineText) AndAlso Not CurrLineText.StartsWith("#") AndAlso Not CurrLineText.StartsWith(ChrW(9)) Then
                                Dim BaseDataValid As Boolean = True
                                If BaseDataValid Then
                                    'Erste Zeile 
                                    CurrSplitArr = CurrLineText.Split({ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
                                    ' Exactly one tab field is allowed. For example, the line
                                    ' "A12" gives code A12, while "A12<tab>x" splits into two
                                    ' fields and makes the record invalid.
                                    If CurrSplitArr.GetUpperBound(0) = 0 Then
                                        pCode = CurrSplitArr(0).Replace("""", "").Trim 'Punktcode
                                        ' The key is the bare code for now; the scale step extends
                                        ' it.
                                        Key = pCode
                                        DataStringLines.Add(CurrLineText)
                                        BaseDataValid = Not String.IsNullOrEmpty(Me.KeyAsStr)
                                    Else
                                        BaseDataValid = False
                                        pIsValid = False
                                    End If
                                    ' The first line counts as read even when it is rejected, so
                                    ' pLinesRead covers the bad line.
                                    LinesRead += 1
                                End If


                                If BaseDataValid Then
                                    'NOTE V4.3: neue zeilen: Parameter \t beschriftungsanzahl \t Linien anzahl
                                    'Zweite Zeile
                                    CurrLineText = TextLines(StartIndex + LinesRead)
                                    If Not String.IsNullOrWhiteSpace(CurrLineText) AndAlso Not CurrLineText.StartsWith("#") AndAlso Not CurrLineText.StartsWith(ChrW(9)) Then
                                        CurrSplitArr = CurrLineText.Split({ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
                                        ' Exactly three fields are required. CInt throws on
                                        ' non-numeric text, which lands in the Catch block and
                                        ' invalidates the whole record.
                                        If CurrSplitArr.GetUpperBound(0) = 2 Then
                                            pParam = CInt(CurrSplitArr(0))
                                            pBeschriftungAnzahl = CInt(CurrSplitArr(1))
                                            pLineCount = CInt(CurrSplitArr(2))
                                            DataStringLines.Add(CurrLineText)
                                        Else
                                            BaseDataValid = False
                                            pIsValid = False
                                        End If
                                    Else
                                        BaseDataValid = False
                                        pIsValid = False
                                    End If
                                    LinesRead += 1
                                End If

                                If BaseDataValid Then
                                    'Dritte Zeile
                                    CurrLineText = TextLines(StartIndex + LinesRead)
                                    If Not String.IsNullOrWhiteSpace(CurrLineText) AndAlso Not CurrLineText.StartsWith("#") AndAlso Not CurrLineText.StartsWith(ChrW(9)) Then
                                        ' Quotes are stripped before the split. A line holding
                                        ' only "" therefore yields zero fields rather than one
                                        ' empty field.
                                        CurrSplitArr = CurrLineText.Replace("""", "").Split({ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
                                        'NOTE V4.3: neue zeilen: Info Statt Param beschriftungsanzahl linienanzahl

                                        If CurrSplitArr.GetUpperBound(0) = 0 Then  'NOTE V4.3: ab jetzt wird beschriftungsanzahl und linienanzahl nach hinten versetzt gegenüber V4.2
                                            pSymbInfo = CurrSplitArr(0).Replace("""", "")
                                            DataStringLines.Add(CurrLineText)
                                        ElseIf CurrSplitArr.GetUpperBound(0) = -1 Then
                                            pSymbInfo = pCode
                                        Else
                                            BaseDataValid = False
                                            pIsValid = False
                                        End If
                                    Else
                                        BaseDataValid = False
                                        pIsValid = False
                                    End If
                                    LinesRead += 1
                                End If
                                If BaseDataValid Then
                                    'Vierte Zeile
                                    CurrLineText = TextLines(StartIndex + LinesRead)
                                    ' From here on every record line must start with a tab, while
                                    ' the first three lines must not.
                                    If Not String.IsNullOrWhiteSpace(CurrLineText) AndAlso Not CurrLineText.StartsWith("#") AndAlso CurrLineText.StartsWith(ChrW(9)) Then
                                        CurrSplitArr = CurrLineText.Split({ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
                                        If CurrSplitArr.GetUpperBound(0) >= 0 Then
                                            ' The whole line is kept, tab included, so two scale
                                            ' rows differing only in spacing count as different
                                            ' scale codes.
                                            pScaleCode = CurrLineText  'NOTE V4.3: ein Maßstabscode entspricht einer "Maßstabsstufe/" oder mehreren
                                            ' Example: code A12 with scale line "<tab>500" gives
                                            ' the key "A12|<tab>500", so entries with the same
                                            ' code but different scale rows get distinct keys.
                                            Key = Me.KeyAsStr & "|" & pScaleCode
                                            DataStringLines.Add(CurrLineText)
                                        Else
                                            BaseDataValid = False
                                            pIsValid = False
                                        End If
                                    Else
                                        BaseDataValid = False
                                        pIsValid = False
                                    End If
                                    LinesRead += 1
                                End If
                                'NOTE V4.3: jeden Maßstab kann es eine beliebige Anzahl von Beschriftungen geben
                                'Beschriftung-Block
                                Dim BeschriftungIsValid As Boolean = True
                                If BaseDataValid Then
                                    'Beschriftungsdatenzeile
                                    CurrLineText = TextLines(StartIndex + LinesRead)
                                    If Not String.IsNullOrWhiteSpace(CurrLineText) AndAlso Not CurrLineText.StartsWith("#") AndAlso CurrLineText.StartsWith(ChrW(9)) Then
                                        CurrSplitArr = CurrLineText.Split({ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
                                        ' Any field count other than six means the record has no
                                        ' label. The line is not consumed, the text-line step is
                                        ' skipped, and the line is next examined by the
                                        ' line-definition loop.
                                        If CurrSplitArr.GetUpperBound(0) = 5 Then
                                            ' Commas become dots because Val only accepts a dot as
                                            ' decimal separator. For example, "12,5" becomes 12.5,
                                            ' whereas Val("12,5") would give 12.
                                            pTextRot = Val(CurrSplitArr(0).Replace(",", "."))
                                            pTextRelX = Val(CurrSplitArr(1).Replace(",", "."))
                                            pTextRelY = Val(CurrSplitArr(2).Replace(",", "."))
                                            pTextCode = CurrSplitArr(3).Replace("""", "")
                                            ' Val comes before CInt, so non-numeric alignment text
                                            ' yields 0 instead of throwing.
                                            pTextAlignV = CInt(Val(CurrSplitArr(4)))
                                            pTextAlignH = CInt(Val(CurrSplitArr(5)))
                                            DataStringLines.Add(CurrLineText)
                                            BeschriftungIsValid = True
                                            LinesRead += 1
                                        Else
                                            BeschriftungIsValid = False
                                        End If
                                    Else
                                        ' A blank, comment or unindented line where the label line
                                        ' would be ends the record as invalid; it is not treated
                                        ' as a missing label.
                                        BaseDataValid = False
                                        pIsValid = False
                                    End If
                                End If
                                If BaseDataValid AndAlso BeschriftungIsValid Then
                                    'Beschriftungstextzeile
                                    CurrLineText = TextLines(StartIndex + LinesRead)
                                    If Not String.IsNullOrWhiteSpace(CurrLineText) AndAlso Not CurrLineText.StartsWith("#") AndAlso CurrLineText.StartsWith(ChrW(9)) Then
                                        CurrSplitArr = CurrLineText.Split({ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
                                        ' The label text must be a single field, so text
                                        ' containing a tab splits into several fields and
                                        ' invalidates the record.
                                        If CurrSplitArr.GetUpperBound(0) = 0 Then
                                            pTextContent = CurrSplitArr(0).Replace("""", "")
                                            DataStringLines.Add(CurrLineText)
                                        Else
                                            BaseDataValid = False
                                            pIsValid = False
                                        End If
                                    Else
                                        BaseDataValid = False
                                        pIsValid = False
                                    End If
                                    ' The text line is counted even when it is rejected.
                                    LinesRead += 1
                                End If
                                'end Beschriftung-Block

                                'NOTE V4.3: flag ist in der Config nicht mehr enthalten, keine Abfrage mehr

                                If BaseDataValid Then
                                    ' Line definitions follow until a terminator, a non-indented
                                    ' line, or the end of the array is reached.
                                    Do While TextLines.GetUpperBound(0) > StartIndex + LinesRead
                                        CurrLineText = TextLines(StartIndex + LinesRead)
                                        ' A blank or comment line stops the loop. So does an
                                        ' unindented line, which is the start of the next record.
                                        If Not String.IsNullOrWhiteSpace(CurrLineText) AndAlso Not CurrLineText.StartsWith("#") AndAlso CurrLineText.StartsWith(ChrW(9)) Then
                                            ' A line that is exactly a tab followed by 0 ends the
                                            ' list. It is not counted as read, so the caller's
                                            ' next start index points at it.
                                            If CurrLineText <> ChrW(9) & "0" Then
                                                Dim NewValisLine As ValisLine
                                                ' ValisLine parses from this index on its own and
                                                ' reports in pLinesRead how many lines it used.
                                                NewValisLine = New ValisLine(TextLines, StartIndex + LinesRead, ValisVersion)
                                                If Not (NewValisLine Is Nothing) Then
                                                    If NewValisLine.pIsValid Then
                                                        pLines.Add(NewValisLine)
                                                    End If
                                                    ' The lines a definition used are counted even when
                                                    ' it is invalid, so a bad definition is skipped
                                                    ' rather than retried.
                                                    LinesRead += NewValisLine.pLinesRead
                                                Else
                                                    'Keine Linien mehr einlesen
                                                    Exit Do
                                                End If
                                            Else
                                                Exit Do
                                            End If
                                        Else
                                            Exit Do
                                        End If
                                    Loop
                                End If
                            End If 'GetLineStr für 1. Zeile erfolgreich
                            ' Even when every step succeeded, a blank key leaves the item invalid.
                            pIsValid = pIsValid AndAlso Not String.IsNullOrWhiteSpace(Me.KeyAsStr)
                        Case Else
                            ' An unsupported version only logs the message; pIsValid is not
                            ' changed here.
                            MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, MsgTypes.Debug, False, Nothing)
                    End Select
                Catch ex As Exception
                    ' A record running past the end of TextLines (index out of range) or a CInt
                    ' failure ends here. The record is marked invalid, and the logged message
                    ' omits the exception.
                    pIsValid = False
                    MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString, Nothing, MsgTypes.Debug, False, Nothing)
                End Try
                ' The count is stored after failures too; it covers the lines counted up to the
                ' failing step.
                pLinesRead = LinesRead
            End Sub

            ''' <summary>
            ''' Obtains this entry's block definition through getSymbAsBlockDef and inserts one
            ''' reference to it. The reference goes into the block table record that owns the GIS
            ''' point's base entity, at that entity's position and rotation, on the database's
            ''' current layer, scaled from ScaleCodeStr. Returns a collection holding the new
            ''' ObjectId, or Nothing when either the definition or the insert fails, so callers must
            ''' test for Nothing rather than for an empty collection.
            ''' </summary>
            Public Function createCadEnt(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef GisGeomItem As DwgConnect.vGisPoint, ByVal ScaleCodeStr As String) As ObjectIdCollection
                'erzeugt für den mitgegebenen GisGeomitem einen Block-Insert
                Dim RetIDs As ObjectIdCollection = New ObjectIdCollection
                ' An erased or invalid id means no usable definition, and no insert is attempted.
                Dim BlockDefId As ObjectId = getSymbAsBlockDef(AcadDocDB, TrAct)
                If BlockDefId.IsValid AndAlso Not (BlockDefId.IsErased) Then
                    Dim tmpBlockName As String = getBlockName(Me.KeyAsStr)
                    ' The new reference goes on the current layer of the drawing, not on the layer
                    ' of the point entity.
                    Dim tmplayerId As ObjectId = AcadDocDB.Clayer 'aktuellen layer verwenden
                    ' The point's entity is opened read-only; only its owner id, position and
                    ' rotation are used.
                    Dim tmpSymEnt As BlockReference = GisGeomItem.getGisBaseEnt(TrAct, OpenMode.ForRead)
                    ' An entity's BlockId is the id of the block table record that owns it, such
                    ' as model space. That record is opened for write so the new reference lands
                    ' beside the point.
                    Dim thisBlockTableRecord As BlockTableRecord = CType(TrAct.GetObject(tmpSymEnt.BlockId, OpenMode.ForWrite), BlockTableRecord)

                    ' The scale comes from the caller's string, not from this item's ScaleCode.
                    Dim newScale As Scale3d = ValisEnvironmentContent.getScaleFromScaleCodeStr(ScaleCodeStr)

                    Dim tmpBlockIref As ObjectId = TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, thisBlockTableRecord, tmpBlockName, tmpSymEnt.Position, tmplayerId, newScale, tmpSymEnt.Rotation, True, MsgTypes.Debug)
                    If tmpBlockIref.IsValid AndAlso Not tmpBlockIref.IsErased Then
                        RetIDs.Add(tmpBlockIref)
                    Else
                        MessageAdd2("Error inserting block '" & tmpBlockName & "' for Point Code '" & Me.pCode & "'.", Nothing, MsgTypes.Debug, False, Nothing)
                    End If
                Else
                    MessageAdd2("Error: Blockdefinition could not be created for Key '" & Me.KeyAsStr & "'", Nothing, MsgTypes.Debug, False, Nothing)
                End If
                ' An empty collection is disposed and replaced by Nothing, so an empty result is
                ' never returned.
                If Not (RetIDs Is Nothing) AndAlso RetIDs.Count = 0 Then
                    RetIDs.Dispose()
                    RetIDs = Nothing
                End If
                Return RetIDs
            End Function

            ''' <summary>
            ''' Passes this entry's code, raw scale line, combined key and line definitions to the
            ''' shared helper; the LINIENSYMBOLTAB item has the same wrapper.
            ''' </summary>
            Friend Function getSymbAsBlockDef(ByRef AcadDocDB As Database, ByRef TrAct As Transaction) As ObjectId
                Dim RetID As ObjectId = ObjectId.Null
                RetID = ValisEnvironmentContent.getSymbAsBlockDef(AcadDocDB, TrAct, Me.Code, Me.ScaleCode, Me.KeyAsStr, Me.pLines)
                Return RetID
            End Function

        End Class


    End Class

#End Region


#Region "EnvSettingsFileItem_LINIENSYMBOLTAB ***************************************************"

    ''' <summary>
    ''' Reads .LSYM line-symbol tables written in the VALIS4.1.1 layout into Item records keyed by
    ''' code plus scale line.
    ''' </summary>
    Public Class EnvSettingsFileItem_LINIENSYMBOLTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Returned by FileType and passed to every Item as CallingTypeStr, so version messages
        ''' name this file type.
        ''' </summary>
        Private pFileType As String = "LINIENSYMBOLTABELLE"

        Public Sub New(ByVal EnvSettingName As String, ByVal EnvFileNameRelative As String, ByVal EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' One line-symbol record in the VALIS4.1.1 layout. Code and counts share the first line,
        ''' and the counts decide whether the label block and the line definitions are read.
        ''' </summary>
        Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            Private pCode As String = ""
            Private pParam As Integer = 0
            ''' <summary>
            ''' The label count and line count gate the label block and the line loop in the
            ''' constructor.
            ''' </summary>
            Private pBeschriftungAnzahl As Integer = 0
            Private pLineCount As Integer = 0
            ''' <summary>
            ''' Raw second record line including its leading tab, also appended to the key.
            ''' </summary>
            Private pScaleCode As String = ""
            ''' <summary>
            ''' Label rotation and offsets, parsed from text with comma or dot decimals.
            ''' </summary>
            Private pTextRot As Double
            Private pTextRelX As Double
            Private pTextRelY As Double
            Private pTextCode As String = ""
            Private pTextAlignV As Integer = 0
            Private pTextAlignH As Integer = 0
            Private pTextContent As String = ""
            ''' <summary>
            ''' Filled by the constructor and handed to getSymbAsBlockDef.
            ''' </summary>
            Friend pLines As New List(Of ValisLine)
            <Category("EnvSettingItem")>
            Public ReadOnly Property Code() As String
                Get
                    Return pCode
                End Get
            End Property
            <Category("EnvSettingItem")>
            Public ReadOnly Property ScaleCode() As String
                Get
                    Return pScaleCode
                End Get
            End Property
            <Category("EnvSettingItem")>
            Public ReadOnly Property Param() As Integer
                Get
                    Return pParam
                End Get
            End Property
            <Category("EnvSettingItem")>
            Public ReadOnly Property BeschriftungsAnzahl() As Integer
                Get
                    Return pBeschriftungAnzahl
                End Get
            End Property
            <Category("EnvSettingItem")>
            Public ReadOnly Property LinienAnzahl() As Integer
                Get
                    Return pLineCount
                End Get
            End Property


            ''' <summary>
            ''' Parses one VALIS4.1.1 record: an unindented line with param, label count, line count
            ''' and code; an indented scale line; a label data line and text line when the label
            ''' count is positive; then indented line definitions when the line count is positive.
            ''' Failure handling and the pLinesRead result work as in the SYMBOLTAB item.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim LinesRead As Integer = 0
                Dim CurrLineText As String
                Dim CurrSplitArr() As String

                Try
                    ' Only VALIS4.1.1 is accepted, compared in upper case.
                    Select Case ValisVersion.ToUpper
                        'NOTE 4: bis V4.1.1 Parameter \t beschriftungsanzahl \t Linien anzahl \t Code \n
                        Case "VALIS4.1.1"
                            pIsValid = True
                            CurrLineText = TextLines(StartIndex)
                            If Not String.IsNullOrWhiteSpace(CurrLineText) AndAlso Not CurrLineText.StartsWith("#") AndAlso Not CurrLineText.StartsWith(ChrW(9)) Then
                                Dim DatenValid As Boolean = True
                                Dim BeschriftungDataValid As Boolean
                                If DatenValid Then
                                    'Erste Zeile 
                                    CurrSplitArr = CurrLineText.Split({ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
                                    ' Four fields in the order param, label count, line count,
                                    ' code. Val before CInt means "2,5" gives 2 and plain text
                                    ' gives 0 instead of throwing.
                                    If CurrSplitArr.GetUpperBound(0) = 3 Then
                                        pParam = CInt(Val(CurrSplitArr(0)))
                                        pBeschriftungAnzahl = CInt(Val(CurrSplitArr(1)))
                                        pLineCount = CInt(Val(CurrSplitArr(2)))
                                        ' Here the code is the last field of the first line,
                                        ' whereas the SYMBOLTAB layout gives it a line of its own.
                                        pCode = CurrSplitArr(3).Replace("""", "").Trim 'Punktcode
                                        Me.Key = pCode
                                        DataStringLines.Add(CurrLineText)
                                        DatenValid = Not String.IsNullOrEmpty(Me.KeyAsStr)
                                    Else
                                        DatenValid = False
                                        pIsValid = False
                                    End If
                                    LinesRead += 1
                                End If
                                If DatenValid Then
                                    'NOTE V4: jedem Code bzw. Maßstab ist eine Maßstabsstufe zugeordnet
                                    ' dieser Maßstabsstufe kann es eine beliebige Anzahl von Beschriftungen geben
                                    'Zweite Zeile
                                    CurrLineText = TextLines(StartIndex + LinesRead)
                                    ' The scale row must be indented; it is stored raw and extends
                                    ' the key exactly as in the SYMBOLTAB item.
                                    If Not String.IsNullOrWhiteSpace(CurrLineText) AndAlso Not CurrLineText.StartsWith("#") AndAlso CurrLineText.StartsWith(ChrW(9)) Then
                                        CurrSplitArr = CurrLineText.Split({ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
                                        If CurrSplitArr.GetUpperBound(0) >= 0 Then
                                            pScaleCode = CurrLineText  'NOTE V4: eine Maßstabsstufe entspricht einer "Maßstabsstufe" mit beliebig vielen Beschriftungen (TextContent)
                                            Me.Key = Me.KeyAsStr & "|" & pScaleCode
                                            DataStringLines.Add(CurrLineText)
                                        Else
                                            DatenValid = False
                                            pIsValid = False
                                        End If
                                    Else
                                        DatenValid = False
                                        pIsValid = False
                                    End If
                                    LinesRead += 1
                                End If
                                'NOTE V4: jeden Maßstab kann es beliebige Anzahl von Beschriftungen geben
                                'Beschriftung-Block
                                BeschriftungDataValid = False
                                ' With a label count of 0 nothing is read here, and the next
                                ' indented line goes to the line loop.
                                If DatenValid AndAlso pBeschriftungAnzahl > 0 Then
                                    'Beschriftungsdatenzeile
                                    'dritte Zeile
                                    CurrLineText = TextLines(StartIndex + LinesRead)
                                    If Not String.IsNullOrWhiteSpace(CurrLineText) AndAlso Not CurrLineText.StartsWith("#") AndAlso CurrLineText.StartsWith(ChrW(9)) Then
                                        CurrSplitArr = CurrLineText.Split({ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
                                        ' Any field count other than six means no label; the line
                                        ' is not consumed and the text step is skipped.
                                        If CurrSplitArr.GetUpperBound(0) = 5 Then
                                            pTextRot = Val(CurrSplitArr(0).Replace(",", "."))
                                            pTextRelX = Val(CurrSplitArr(1).Replace(",", "."))
                                            pTextRelY = Val(CurrSplitArr(2).Replace(",", "."))
                                            pTextCode = CurrSplitArr(3).Replace("""", "")
                                            pTextAlignV = CInt(Val(CurrSplitArr(4)))
                                            pTextAlignH = CInt(Val(CurrSplitArr(5)))
                                            DataStringLines.Add(CurrLineText)
                                            BeschriftungDataValid = True
                                            LinesRead += 1
                                        Else
                                            BeschriftungDataValid = False
                                        End If
                                    Else
                                        ' A blank, comment or unindented line where a label line
                                        ' is expected invalidates the record.
                                        DatenValid = False
                                        pIsValid = False
                                    End If
                                End If
                                If DatenValid AndAlso BeschriftungDataValid Then
                                    'vierte Zeile
                                    CurrLineText = TextLines(StartIndex + LinesRead)
                                    If Not String.IsNullOrWhiteSpace(CurrLineText) AndAlso Not CurrLineText.StartsWith("#") AndAlso CurrLineText.StartsWith(ChrW(9)) Then
                                        CurrSplitArr = CurrLineText.Split({ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
                                        If CurrSplitArr.GetUpperBound(0) = 0 Then
                                            pTextContent = CurrSplitArr(0).Replace("""", "")
                                            DataStringLines.Add(CurrLineText)
                                        Else
                                            DatenValid = False
                                            pIsValid = False
                                        End If
                                    Else
                                        DatenValid = False
                                        pIsValid = False
                                    End If
                                    LinesRead += 1
                                End If
                                ' Line definitions are read only for a positive line count. The
                                ' count is not compared with the number of definitions actually
                                ' parsed.
                                If DatenValid AndAlso pLineCount > 0 Then
                                    Do While TextLines.GetUpperBound(0) > StartIndex + LinesRead
                                        CurrLineText = TextLines(StartIndex + LinesRead)
                                        If Not String.IsNullOrWhiteSpace(CurrLineText) AndAlso Not CurrLineText.StartsWith("#") AndAlso CurrLineText.StartsWith(ChrW(9)) Then
                                            ' A terminator line of exactly tab and 0 is not
                                            ' consumed here. The file reader then tries a record
                                            ' at it, which fails and advances one line.
                                            If CurrLineText <> ChrW(9) & "0" Then
                                                Dim NewValisLine As ValisLine
                                                NewValisLine = New ValisLine(TextLines, StartIndex + LinesRead, ValisVersion)
                                                If Not (NewValisLine Is Nothing) Then
                                                    If NewValisLine.pIsValid Then
                                                        pLines.Add(NewValisLine)
                                                    End If
                                                    ' The lines used by an invalid definition are still
                                                    ' counted, so that definition is skipped.
                                                    LinesRead += NewValisLine.pLinesRead
                                                Else
                                                    'Keine Linien mehr einlesen
                                                    Exit Do
                                                End If
                                            Else
                                                Exit Do
                                            End If
                                        Else
                                            Exit Do
                                        End If
                                    Loop
                                End If
                            End If 'GetLineStr für 1. Zeile erfolgreich
                            ' A record only counts as valid if it also has a non-blank key.
                            pIsValid = pIsValid AndAlso Not String.IsNullOrWhiteSpace(Me.KeyAsStr)
                        Case Else
                            MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, MsgTypes.Debug, False, Nothing)
                    End Select
                Catch ex As Exception
                    ' Out-of-range reads at the end of the array end up here as well; the record
                    ' becomes invalid and the exception text is not logged.
                    pIsValid = False
                    MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString, Nothing, MsgTypes.Debug, False, Nothing)
                End Try
                pLinesRead = LinesRead
            End Sub

            ''' <summary>
            ''' Same delegation as the SYMBOLTAB item, using this record's code, scale line, key and
            ''' line definitions.
            ''' </summary>
            Friend Function getSymbAsBlockDef(ByRef AcadDocDB As Database, ByRef TrAct As Transaction) As ObjectId
                Dim RetID As ObjectId = ObjectId.Null
                RetID = ValisEnvironmentContent.getSymbAsBlockDef(AcadDocDB, TrAct, Me.Code, Me.ScaleCode, Me.KeyAsStr, Me.pLines)
                Return RetID
            End Function
        End Class

        ''' <summary>
        ''' Rebuilds pContentItems from the file when refresh is set or nothing has been loaded yet;
        ''' otherwise the cached dictionary is reused. Returns True only if at least one item is
        ''' held. Once the file item is invalid it does nothing and returns False.
        ''' </summary>
        Public Overrides Function getContentFromFile(ByVal refresh As Boolean) As Boolean
            Dim RetVal As Boolean = False
            If Me.isValid Then
                If (refresh OrElse pContentItems Is Nothing) Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    ' Removing CR and splitting on LF handles both CRLF and LF files. Empty lines
                    ' are dropped, but lines of only spaces remain and are rejected by the Item
                    ' parser.
                    Dim TextLines() As String = My.Computer.FileSystem.ReadAllText(Me.FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    Dim LineCount As Integer = 0
                    'lese erste Zeilen, bis zur VALIS-Version Angabe
                    While LineCount < TextLines.Count AndAlso TextLines(LineCount).StartsWith("#")
                        LineCount += 1
                    End While

                    ' The header must start with upper-case VALIS. The whole trimmed line becomes
                    ' the version passed to every item, where it is compared without regard to
                    ' case.
                    If LineCount < TextLines.Count AndAlso TextLines(LineCount).StartsWith("VALIS") Then
                        Me.pValisVersion = TextLines(LineCount).Trim
                        LineCount += 1 'Nächste Zeile, hier beginnen die Daten
                        While LineCount < TextLines.Count
                            Try
                                Dim ContentItem As EnvSettingsFileItem_LINIENSYMBOLTAB.Item
                                ' Each item gets the full array and the current index and reads as
                                ' many lines as its record needs.
                                ContentItem = New EnvSettingsFileItem_LINIENSYMBOLTAB.Item(TextLines, LineCount, pValisVersion, Me.pFileType)
                                If Not (ContentItem Is Nothing) AndAlso ContentItem.IsValid Then
                                    ' For a duplicate key the first item is kept; the later one is
                                    ' reported and discarded, but its lines are still skipped.
                                    If pContentItems.ContainsKey(ContentItem.KeyAsStr) Then
                                        MessageAdd2("Doppelter Punkttyp (Punktcode) '" & ContentItem.KeyAsStr & "' in Datei: " & Me.FileNameRelative, Nothing, MsgTypes.Debug, False, Nothing)
                                    Else
                                        pContentItems.Add(ContentItem.KeyAsStr, ContentItem)
                                    End If
                                    LineCount += ContentItem.pLinesRead
                                Else
                                    ' An invalid item moves the reader on by one line only.
                                    ' Comment lines, terminator lines and the rest of a broken
                                    ' record are thus stepped over one line at a time.
                                    LineCount += 1
                                End If
                            Catch ex As Exception
                                ' Reading stops at the first exception caught here; items already
                                ' added stay in the dictionary.
                                MessageAdd2("Fehler beim Einlesen der '" & Me.FileType & "', Datei: " & Me.FileNameRelative & vbCrLf & Me.FileNameAbsolute & ".", ex, MsgTypes.Debug, False, Nothing)
                                Exit While
                            End Try
                        End While
                    Else
                        MessageAdd2("Keine gültige Datei vom Typ '" & Me.FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & Me.FileNameRelative & vbCrLf & Me.FileNameAbsolute, Nothing, MsgTypes.Debug, False, Nothing)
                        ' Marking the file item invalid makes later calls return False without
                        ' reading the file again.
                        Me.isValid = False
                    End If
                End If 'refresh
                ' A cached but empty dictionary also returns False, and it is not reread unless
                ' refresh is set.
                RetVal = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            End If 'Me.isValid
            Return RetVal
        End Function

        ''' <summary>
        ''' True only for a name ending in .LSYM, in any letter case, that also exists on disk.
        ''' </summary>
        Public Shared Function matchesFiletype(ByVal FullFileName As String) As Boolean
            Dim RetVal As Boolean = False
            If FullFileName.ToUpper.EndsWith(".LSYM") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then RetVal = True
            End If
            Return RetVal
        End Function

    End Class

#End Region


#Region "EnvSettingsFileItem_FONTTAB ***************************************************"

    Partial Public Class EnvSettingsFileItem_FONTTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Returned by FileType and passed to each Item as CallingTypeStr for its messages.
        ''' </summary>
        Private pFileType As String = "ZEICHENSATZTABELLE"

        Public Sub New(ByVal EnvSettingName As String, ByVal EnvFileNameRelative As String, ByVal EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        Partial Public Class Item
            Inherits ValisEnvironmentContent.EnvSettingsFileItem_SubItem

            Private pCode As String = ""
            ''' <summary>
            ''' Stays -1 until a record line is parsed successfully.
            ''' </summary>
            Private pIndex As Integer = -1
            Private pEinfach As String = ""
            Private pFontName As String = ""

            <Category("EnvSettingItem")>
            Public ReadOnly Property Code() As String
                Get
                    Return pCode
                End Get
            End Property
            <Category("EnvSettingItem")>
            Public ReadOnly Property Index() As Integer
                Get
                    Return pIndex
                End Get
            End Property
            <Category("EnvSettingItem")>
            Public ReadOnly Property EinfachStr() As String
                Get
                    Return pEinfach
                End Get
            End Property
            <Category("EnvSettingItem")>
            Public ReadOnly Property FontName() As String
                Get
                    Return pFontName
                End Get
            End Property


            ''' <summary>
            ''' Parses a one-line VALIS4.1.1 font record with four tab fields: code, numeric index,
            ''' the Einfach string and the font name, each trimmed. A successful parse consumes one
            ''' line, anything else consumes none.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim LinesRead As Integer = 0
                Dim CurrLineText As String
                Dim CurrSplitArr() As String

                Try
                    Select Case ValisVersion.ToUpper
                        Case "VALIS4.1.1"
                            CurrLineText = TextLines(StartIndex)
                            ' A blank, comment or indented line is not parsed; pCode stays empty,
                            ' so the item ends up invalid.
                            If Not String.IsNullOrWhiteSpace(CurrLineText) AndAlso Not CurrLineText.StartsWith("#") AndAlso Not CurrLineText.StartsWith(ChrW(9)) Then
                                Dim DatenValid As Boolean = True
                                If DatenValid Then
                                    'Erste Zeile
                                    CurrSplitArr = CurrLineText.Split({ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
                                    ' Exactly four fields are required, for example
                                    ' "F1<tab>3<tab>E<tab>NameA"; any other count leaves the code
                                    ' empty.
                                    If CurrSplitArr.GetUpperBound(0) = 3 Then
                                        pCode = CurrSplitArr(0).Trim
                                        ' CInt throws on a non-numeric index, which goes to the
                                        ' Catch block with LinesRead still 0.
                                        pIndex = CInt(CurrSplitArr(1))
                                        pEinfach = CurrSplitArr(2).Trim
                                        pFontName = CurrSplitArr(3).Trim
                                        Key = pCode
                                        DataStringLines.Add(CurrLineText)
                                        LinesRead += 1
                                    Else
                                        DatenValid = False
                                    End If
                                End If
                            End If
                            ' Validity depends on the code and the font name, not on the key.
                            pIsValid = Not String.IsNullOrWhiteSpace(pCode) AndAlso Not String.IsNullOrWhiteSpace(pFontName)
                        Case Else
                            ' An unsupported version only logs the message and consumes no lines.
                            MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, MsgTypes.Debug, False, Nothing)
                    End Select
                Catch ex As Exception
                    ' The error is only logged here; the line count stays at what was read before
                    ' the failure.
                    MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString, Nothing, MsgTypes.Debug, False, Nothing)
                End Try
                pLinesRead = LinesRead
            End Sub

        End Class

        ''' <summary>
        ''' Same caching and return rules as the LINIENSYMBOLTAB reader, except that the VALIS
        ''' header must be the very first non-empty line; comment lines before it are not skipped.
        ''' </summary>
        Public Overrides Function getContentFromFile(ByVal refresh As Boolean) As Boolean
            Dim RetVal As Boolean = False
            If Me.isValid Then
                If (refresh OrElse pContentItems Is Nothing) Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)

                    Dim TextLines() As String = My.Computer.FileSystem.ReadAllText(Me.FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    If TextLines.Length > 0 AndAlso TextLines(0).StartsWith("VALIS") Then
                        Me.pValisVersion = TextLines(0).Trim
                        ' Each record is one line, starting right after the header.
                        Dim CurrLine As Integer = 1
                        While CurrLine <= TextLines.GetUpperBound(0)
                            Try
                                Dim ContentItem As EnvSettingsFileItem_FONTTAB.Item
                                ' Comment and other unparsable lines reach the Item, fail
                                ' validation and are stepped over one at a time.
                                ContentItem = New EnvSettingsFileItem_FONTTAB.Item(TextLines, CurrLine, pValisVersion, Me.pFileType)
                                If Not (ContentItem Is Nothing) AndAlso ContentItem.IsValid Then
                                    ' For a duplicate font code the first item is kept and the
                                    ' later one is only reported.
                                    If pContentItems.ContainsKey(ContentItem.KeyAsStr) Then
                                        MessageAdd2("Doppelter Zeichensatz-Code '" & ContentItem.KeyAsStr & "' in Datei: " & Me.FileNameRelative, Nothing, MsgTypes.Debug, False, Nothing)
                                    Else
                                        pContentItems.Add(ContentItem.KeyAsStr, ContentItem)
                                    End If
                                    ' A valid font item reports exactly one consumed line.
                                    CurrLine += ContentItem.pLinesRead
                                Else
                                    CurrLine += 1
                                End If
                            Catch ex As Exception
                                MessageAdd2("Fehler beim Einlesen der '" & Me.FileType & "', Datei: " & Me.FileNameRelative & vbCrLf & Me.FileNameAbsolute & ".", ex, MsgTypes.Debug, False, Nothing)
                                ' Reading stops at the first exception here, and items already
                                ' added are kept.
                                Exit While
                            End Try
                        End While
                    Else
                        MessageAdd2("Keine gültige Datei vom Typ '" & Me.FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & Me.FileNameRelative & vbCrLf & Me.FileNameAbsolute, Nothing, MsgTypes.Debug, False, Nothing)
                        ' Later calls return False without rereading the file.
                        Me.isValid = False
                    End If
                End If 'refresh
                RetVal = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            End If 'Me.isValid
            Return RetVal
        End Function

        Public Shared Function matchesFiletype(ByVal FullFileName As String) As Boolean
            Dim RetVal As Boolean = False
            ' True only for a name ending in .FTB, in any letter case, that also exists on disk.
            If FullFileName.ToUpper.EndsWith(".FTB") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then RetVal = True
            End If
            Return RetVal
        End Function

    End Class

#End Region

End Class
