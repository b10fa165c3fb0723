' Loads three kinds of tab-indented setting tables (files ending in .NETZ, .BOE and .FLIN) into
' dictionaries of parsed entries, and creates a drawing text style for a font-table entry. Each
' table class has a shared matchesFiletype that checks the extension and whether the file exists.
' Its getContentFromFile reads every line, takes the first line as the "VALIS" version header, and
' walks the rest by building an Item at each index. The Item constructor consumes a fixed sequence
' of data lines, skips "#" lines between them, and reports pLinesRead so the loop can jump past
' the entry. createTextStyle must run inside an open transaction on the target database.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Drawing.Design
Imports TORTERIO.TORTERIOTools

Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.LayerManager
Imports Teigha.Runtime
Imports Bricscad.EditorInput
Imports AcadAppl = Bricscad.ApplicationServices.Application


Partial Public Class ValisEnvironmentContent

    Partial Public Class EnvSettingsFileItem_FONTTAB
        Inherits EnvSettingFileItem

        Partial Public Class Item
            Inherits EnvSettingsFileItem_SubItem


            ''' <summary>
            ''' Returns the id of the text style named from "VALIS_" plus pCode, creating the record
            ''' only when no usable one exists. An existing style is returned unchanged, so font
            ''' settings are applied only when the style is first created. The caller owns the
            ''' transaction and must commit it for a new style to persist.
            ''' </summary>
            Public Function createTextStyle(ByRef AcadDocDB As Database, ByRef TrAct As Transaction) As ObjectId
                Dim pTS_OId As ObjectId = ObjectId.Null
                ' convertToValidName runs on the whole name, so two codes that reduce to the same
                ' valid name share one style.
                Dim pTSName As String = convertToValidName("VALIS_" & pCode & "")

                Dim TextStyleTab As TextStyleTable = DirectCast(TrAct.GetObject(AcadDocDB.TextStyleTableId, OpenMode.ForRead), TextStyleTable)

                ' The indexer is read only after Has confirms the name, so an absent name is never
                ' looked up.
                If TextStyleTab.Has(pTSName) Then
                    pTS_OId = TextStyleTab.Item(pTSName)
                End If

                ' An id that is not valid or points at an erased record falls through to the Else
                ' branch, which builds a new record.
                If (pTS_OId.IsValid AndAlso Not pTS_OId.IsErased) Then

                Else
                    Dim pTSR As New TextStyleTableRecord
                    pTSR.Name = pTSName

                    ' The table is first opened for read and is upgraded to write only when a
                    ' record is actually added, within the same transaction.
                    If (Not TextStyleTab.IsWriteEnabled) Then
                        TextStyleTab = DirectCast(TrAct.GetObject(AcadDocDB.TextStyleTableId, OpenMode.ForWrite), TextStyleTable)
                    End If
                    ' Add returns the new record's id, which becomes the function's result.
                    pTS_OId = TextStyleTab.Add(pTSR)

                    ' Registering the new record with the transaction must follow Add so the
                    ' transaction tracks it. The font assignments below still reach the record
                    ' because it stays open in this transaction.
                    TrAct.AddNewlyCreatedDBObject(pTSR, True)

                    Dim pFont As String = "Arial"

                    ' The match ignores case because of ToUpper. Shape fonts set FileName, HELV
                    ' gets a TrueType font descriptor, and any other name gets a descriptor plus
                    ' an error message. The style is still created and its id returned in every
                    ' case.
                    Select Case pFontName.ToUpper
                        Case "SIMPLEX"
                            pTSR.FileName = "simplex8.shx"
                        Case "TRIPLEX"
                            pTSR.FileName = "simplex8.shx"
                        Case "SCRIPT"
                            pTSR.FileName = "scriptc.shx"
                        Case "GOTHIC"
                            pTSR.FileName = "gothice.shx"
                        Case "HELV"
                            pTSR.Font = New Teigha.GraphicsInterface.FontDescriptor("SansSerif", False, False, 0, 0)
                        Case Else
                            pTSR.Font = New Teigha.GraphicsInterface.FontDescriptor("simplex8.shx", False, False, 0, 0)
                            ' The problem is only reported through the messaging helper, with no
                            ' exception, so the caller still gets a usable style id.
                            TORTERIOMessaging.MessageAdd2("Unsupported font '" & pFontName & "'", Nothing, TORTERIOMessaging.MsgTypes.Errors, False, Nothing)
                    End Select
                End If

                Return pTS_OId
            End Function

        End Class

    End Class

    ''' <summary>
    ''' Table for .NETZ files with FileType "NETZMARKENTABELLE". Each entry holds a scale code, a
    ''' color, a size, and text placement fields.
    ''' </summary>
    Public Class EnvSettingsFileItem_NETZMARKENTAB
        Inherits EnvSettingFileItem

        Private pFileType As String
        ''' <summary>
        ''' Every successfully parsed entry takes this code as its key. Within one file only the
        ''' first valid entry is stored, and later ones are reported as duplicates.
        ''' </summary>
        Private Const pDefaultCode As String = "DEFAULT"
        Sub New(ByVal EnvSettingName As String, _
                ByVal EnvFileNameRelative As String, _
                ByVal EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
            pFileType = "NETZMARKENTABELLE"
        End Sub
        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property
        ''' <summary>
        ''' Returns True when at least one entry is stored. Parsing happens only when refresh is set
        ''' or nothing is loaded yet; otherwise the cached dictionary decides the result. A bad
        ''' header sets isValid to False, so later calls return False without reading the file
        ''' again.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            If isValid Then
                If refresh OrElse pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    ' CR characters are dropped before splitting on LF, so CRLF and LF files split
                    ' the same way. Empty lines are removed, so blank lines never count as
                    ' indices. Example: "VALIS4.3.1" CRLF TAB "M1" CRLF CRLF becomes two elements,
                    ' "VALIS4.3.1" and TAB "M1".
                    Dim pLines() As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    ' The header has to be the first non-empty line. Its trimmed text selects the
                    ' parser branch in the Item constructor.
                    If pLines.Length > 0 AndAlso pLines(0).StartsWith("VALIS") Then
                        pValisVersion = pLines(0).Trim

                        ' Index 0 is the header, so entries start at index 1.
                        Dim i As Integer = 1
                        Do Until i > pLines.GetUpperBound(0)
                            Try
                                ' The constructor reads from index i onward and does not move i
                                ' itself. The loop advances using the count the item reports.
                                Dim it As Item = New Item(pLines, i, pValisVersion, pFileType)
                                If it IsNot Nothing AndAlso it.IsValid Then
                                    ' A duplicate key is reported and dropped, but its lines are
                                    ' still skipped below.
                                    If pContentItems.ContainsKey(it.KeyAsStr) Then
                                        TORTERIOMessaging.MessageAdd2("Doppelter Code '" & it.KeyAsStr & "' in Datei: " & FileNameRelative, Nothing, TORTERIOMessaging.MsgTypes.Errors, False, Nothing)
                                    Else
                                        pContentItems.Add(it.KeyAsStr, it)
                                    End If
                                    ' A valid item has read at least its first line, because pCode
                                    ' is set only after that line is counted, so i moves forward.
                                    ' Example: a code line, one "#" line and two more data lines
                                    ' give pLinesRead 4.
                                    i += it.pLinesRead
                                Else
                                    ' An invalid item's pLinesRead is ignored and the scan moves
                                    ' on one line, so the lines of a broken entry are each retried
                                    ' as possible entry starts.
                                    i += 1
                                End If
                            Catch ex As Exception
                                ' Any exception that reaches here ends the whole scan. Entries
                                ' already stored stay in the dictionary.
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & FileType & "', Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute & ".", ex, TORTERIOMessaging.MsgTypes.Errors, False, Nothing)
                                Exit Do
                            End Try
                        Loop

                    Else
                        TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute, Nothing, TORTERIOMessaging.MsgTypes.Errors, False, Nothing)
                        ' Clearing isValid makes every later call return False at once, even with
                        ' refresh set.
                        isValid = False
                    End If
                End If
                ' An empty dictionary also counts as a failed load.
                Return pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' The extension test ignores case and comes before the file-system check. Example:
        ''' "a.netz" matches when the file exists, but "a.netz.bak" never matches.
        ''' </summary>
        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim matches As Boolean = False
            If FullFileName.ToUpper.EndsWith(".NETZ") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then matches = True
            End If
            Return matches
        End Function

        ''' <summary>
        ''' One entry of a .NETZ table, built from three data lines: a scale line, a color and size
        ''' line, and a text layout line.
        ''' </summary>
        Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            Private pCode As String
            ''' <summary>
            ''' These defaults remain when parsing stops early or the file ends before a later line.
            ''' </summary>
            Private pScaleCode As String = ""
            Private pColor As Integer = 0
            Private pSize As Double = 0
            Private pTextCode As String = ""
            Private pDist As Double = 0
            Private pIMMERx As String = ""
            Private pIMMERY As String = ""
            Private pX_Prefix As String = ""
            Private pX_Format As String = ""
            Private pY_Prefix As String = ""
            Private pY_Format As String = ""

            ''' <summary>
            ''' Parse errors never escape. They leave pIsValid False and are reported through
            ''' TORTERIOMessaging. pLinesRead counts data and comment lines consumed from
            ''' StartIndex.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                ' Only version "VALIS4.3.1" is parsed, matched without regard to case. The first
                ' line must start with a tab and hold one field. The second must start with a tab
                ' and hold color and size. The third holds seven fields. Any run of "#" lines
                ' between them is skipped and counted.
                MyBase.New(ValisVersion, CallingTypeStr)
                ' This local shadows the field. It is copied to Me.pLinesRead after the Try, so
                ' the count is stored even when an exception is caught.
                Dim pLinesRead As Integer = 0
                Try
                    Select Case ValisVersion.ToUpper
                        Case "VALIS4.3.1"
                            Dim pOK As Boolean = True

                            ' The caller only passes an index within the array, so this first read
                            ' needs no bounds check.
                            Dim s As String = TextLines(StartIndex)
                            ' A first line that does not start with a tab leaves pCode unset, so
                            ' the item is invalid and the caller moves on one line.
                            If Not String.IsNullOrWhiteSpace(s) AndAlso Not s.StartsWith("#") AndAlso s.StartsWith(vbTab) Then
                                If pOK Then
                                    Dim words() As String = s.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                    ' An upper bound of 0 means exactly one non-empty field. A
                                    ' line such as TAB "M1" TAB "x" is rejected.
                                    If words.GetUpperBound(0) = 0 Then
                                        pScaleCode = words(0).Trim
                                        pCode = pDefaultCode
                                        Key = pCode
                                        DataStringLines.Add(s)
                                        pLinesRead += 1
                                    Else
                                        pOK = False
                                    End If
                                End If

                                If pOK Then
                                    ' The skip stops at the end of the array or at the first line
                                    ' not starting with "#". Blank lines never reach here because
                                    ' the caller removed them.
                                    Do Until StartIndex + pLinesRead > TextLines.GetUpperBound(0) OrElse Not TextLines(StartIndex + pLinesRead).StartsWith("#")
                                        pLinesRead += 1
                                    Loop
                                End If
                                ' When the array ends here, the later fields keep their defaults
                                ' and pOK stays True, so the item is still valid.
                                If pOK AndAlso StartIndex + pLinesRead <= TextLines.GetUpperBound(0) Then
                                    Dim s2 As String = TextLines(StartIndex + pLinesRead)
                                    If Not String.IsNullOrWhiteSpace(s2) AndAlso Not s2.StartsWith("#") AndAlso s2.StartsWith(vbTab) Then
                                        Dim words2() As String = s2.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        If words2.GetUpperBound(0) = 1 Then
                                            ' Val reads the leading number and yields 0 for text.
                                            ' CInt then rounds, so "3" gives 3 and "abc" gives 0.
                                            pColor = CInt(Val(words2(0)))
                                            ' Val only accepts a dot as decimal separator, so
                                            ' "2,5" is turned into "2.5" and gives 2.5. Without
                                            ' the replace it would stop at the comma and give 2.
                                            pSize = Val(words2(1).Replace(",", "."))
                                            DataStringLines.Add(s2)
                                            pLinesRead += 1
                                        Else
                                            pOK = False
                                        End If
                                    Else
                                        pOK = False
                                    End If
                                End If

                                If pOK Then
                                    Do Until StartIndex + pLinesRead > TextLines.GetUpperBound(0) OrElse Not TextLines(StartIndex + pLinesRead).StartsWith("#")
                                        pLinesRead += 1
                                    Loop
                                End If
                                If pOK AndAlso StartIndex + pLinesRead <= TextLines.GetUpperBound(0) Then
                                    Dim s3 As String = TextLines(StartIndex + pLinesRead)
                                    ' Unlike the first two data lines, this one need not begin
                                    ' with a tab.
                                    If Not String.IsNullOrWhiteSpace(s3) AndAlso Not s3.StartsWith("#") Then
                                        Dim words3() As String = s3.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        ' Exactly seven fields, in this order: text code,
                                        ' distance, one field that fills both ImmerX and ImmerY, Y
                                        ' prefix, Y format, X prefix, X format.
                                        If words3.GetUpperBound(0) = 6 Then
                                            pTextCode = words3(0).Trim
                                            pDist = Val(words3(1).Replace(",", "."))
                                            pIMMERx = words3(2).Trim
                                            pIMMERY = words3(2).Trim
                                            pY_Prefix = words3(3).Trim
                                            pY_Format = words3(4).Trim
                                            pX_Prefix = words3(5).Trim
                                            pX_Format = words3(6).Trim
                                            DataStringLines.Add(s3)
                                            pLinesRead += 1
                                        Else
                                            pOK = False
                                        End If
                                    Else
                                        pOK = False
                                    End If
                                End If

                            End If

                            ' Valid only if the first line set the code and every stage that ran
                            ' kept pOK True.
                            pIsValid = Not String.IsNullOrWhiteSpace(pCode) AndAlso pOK
                        ' This version and any unknown one are reported and leave pIsValid False
                        ' with pLinesRead 0. The caller then advances one line at a time, so the
                        ' message repeats for each remaining line.
                        Case "VALIS5.1.1"
                            TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "', yet. / Filetype: '" & CallingTypeStr & "'",
                                                     Nothing, TORTERIOMessaging.MsgTypes.Errors, False, Nothing)
                        Case Else
                            TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'",
                                                     Nothing, TORTERIOMessaging.MsgTypes.Errors, False, Nothing)
                    End Select
                Catch ex As Exception
                    ' The message gives the start index but does not pass on the caught exception.
                    TORTERIOMessaging.MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString,
                                             Nothing, TORTERIOMessaging.MsgTypes.Errors, False, Nothing)
                End Try
                ' Publishes the count the caller uses to advance its index.
                Me.pLinesRead = pLinesRead
            End Sub


            ''' <summary>
            ''' The category attribute groups these read-only values under one heading when shown in
            ''' a property grid. For a valid entry Code is "DEFAULT".
            ''' </summary>
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property Code As String
                Get
                    Return pCode
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property Color As Integer
                Get
                    Return pColor
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property Size As Double
                Get
                    Return pSize
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property ScaleCode As String
                Get
                    Return pScaleCode
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property TextCode As String
                Get
                    Return pTextCode
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property Dist As Double
                Get
                    Return pDist
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property ImmerX As String
                Get
                    Return pIMMERx
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property PrefixX As String
                Get
                    Return pX_Prefix
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property FormatX As String
                Get
                    Return pX_Format
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property ImmerY As String
                Get
                    Return pIMMERY
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property PrefixY As String
                Get
                    Return pY_Prefix
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property FormatY As String
                Get
                    Return pY_Format
                End Get
            End Property

        End Class

    End Class

    ''' <summary>
    ''' Table for .BOE files with FileType "BOESCHUNGSTABELLE". Entries are keyed by code plus scale
    ''' code, so one code can appear once for each scale.
    ''' </summary>
    Public Class EnvSettingsFileItem_BOESCHUNGTAB
        Inherits EnvSettingFileItem

        Private pFileType As String
        Sub New(ByVal EnvSettingName As String, _
                ByVal EnvFileNameRelative As String, _
                ByVal EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
            pFileType = "BOESCHUNGSTABELLE"
        End Sub
        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property
        ''' <summary>
        ''' Loads the file with the same rules as the .NETZ table: parse on refresh or first use,
        ''' keep the first entry for each key, and stop at the first exception. Keys here have the
        ''' form "CODE|SCALE".
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            If isValid Then
                If refresh OrElse pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    Dim pLines() As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    If pLines.Length > 0 AndAlso pLines(0).StartsWith("VALIS") Then
                        pValisVersion = pLines(0).Trim

                        Dim i As Integer = 1
                        Do Until i > pLines.GetUpperBound(0)
                            Try
                                ' A new entry starts at a line not beginning with a tab, because
                                ' every later data line of an entry begins with one.
                                Dim it As Item = New Item(pLines, i, pValisVersion, pFileType)
                                If it IsNot Nothing AndAlso it.IsValid Then
                                    If pContentItems.ContainsKey(it.KeyAsStr) Then
                                        TORTERIOMessaging.MessageAdd2("Doppelter Code '" & it.KeyAsStr & "' in Datei: " & FileNameRelative, Nothing, TORTERIOMessaging.MsgTypes.Errors, False, Nothing)
                                    Else
                                        pContentItems.Add(it.KeyAsStr, it)
                                    End If
                                    ' Skips the lines the entry consumed, including unknown lines
                                    ' collected in its final block.
                                    i += it.pLinesRead
                                Else
                                    ' Lines that do not start a valid entry, such as stray
                                    ' tab-indented lines, are passed over one by one.
                                    i += 1
                                End If
                            Catch ex As Exception
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & FileType & "', Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute & ".", ex, TORTERIOMessaging.MsgTypes.Errors, False, Nothing)
                                Exit Do
                            End Try
                        Loop

                    Else
                        TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute, Nothing, TORTERIOMessaging.MsgTypes.Errors, False, Nothing)
                        isValid = False
                    End If
                End If
                Return pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Same rule as the .NETZ check, using the ".BOE" extension without regard to case.
        ''' </summary>
        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim matches As Boolean = False
            If FullFileName.ToUpper.EndsWith(".BOE") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then matches = True
            End If
            Return matches
        End Function

        ''' <summary>
        ''' One .BOE entry, parsed from a code line, a scale line, a line of three codes, a line of
        ''' four integers, and a tab-indented block ending in a seven-value line.
        ''' </summary>
        Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            Private pCode As String
            Private pScaleCode As String
            Private pSchraffurLinienCode As String
            Private pOberkanteCode As String
            Private pUnterkanteCode As String
            Private pDarstellung As Integer = 0
            Private pFeder As Integer = 0
            Private pWinkelSymmFlag As Integer = 0
            Private pAnzahlMusterlaengen As Integer = 0
            Private pDist As Double = 0
            Private pDistMin As Double = 0
            Private pDistMax As Double = 0
            Private pDistToPseudoDestEdge As Double = 0
            Private pProportionalFactor As Double = 0
            Private pMaxLen As Double = 0
            Private pAng As Double = 0
            ''' <summary>
            ''' Collects lines in the final block that are not the seven-value line, so their text
            ''' is kept with the entry rather than lost.
            ''' </summary>
            Private pLinesUnkown As New List(Of String)


            ''' <summary>
            ''' Accepts versions "VALIS4.1.1" and "VALIS4.3.1" without regard to case. The stages
            ''' run in a fixed order, and a failed stage sets pOK so that the later stages are
            ''' skipped.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)

                Dim pLinesRead As Integer = 0
                Try
                    Select Case ValisVersion.ToUpper
                        Case "VALIS4.1.1", "VALIS4.3.1"
                            Dim pOK As Boolean = True

                            Dim s As String = TextLines(StartIndex)
                            ' The code line must not start with a tab. That is the opposite of the
                            ' .NETZ entry and is what separates one .BOE entry from the next.
                            If Not String.IsNullOrWhiteSpace(s) AndAlso Not s.StartsWith("#") AndAlso Not s.StartsWith(vbTab) Then
                                If pOK Then
                                    Dim words() As String = s.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                    If words.GetUpperBound(0) = 0 Then
                                        ' Double quotes are removed, so a field written with
                                        ' quotes around B1 becomes the code B1.
                                        pCode = words(0).Trim.Replace("""", "")
                                        Key = pCode
                                        DataStringLines.Add(s)
                                        pLinesRead += 1
                                    Else
                                        pOK = False
                                    End If
                                End If

                                If pOK Then
                                    Do Until StartIndex + pLinesRead > TextLines.GetUpperBound(0) OrElse Not TextLines(StartIndex + pLinesRead).StartsWith("#")
                                        pLinesRead += 1
                                    Loop
                                End If
                                If pOK Then
                                    Dim s2 As String = TextLines(StartIndex + pLinesRead)
                                    If Not String.IsNullOrWhiteSpace(s2) AndAlso Not s2.StartsWith("#") AndAlso s2.StartsWith(vbTab) Then
                                        ' The whole trimmed line becomes the scale code, even if
                                        ' it contains several tab-separated fields. Example: TAB
                                        ' "M500" gives "M500".
                                        pScaleCode = s2.Trim
                                        ' The upper-cased scale is appended to the key. Code B1
                                        ' with scale "m500" gives "B1|M500", so lookups must
                                        ' upper-case the scale part too.
                                        Key = KeyAsStr & "|" & pScaleCode.ToUpper
                                        DataStringLines.Add(s2)
                                        pLinesRead += 1
                                    Else
                                        pOK = False
                                    End If
                                End If

                                If pOK Then
                                    Do Until StartIndex + pLinesRead > TextLines.GetUpperBound(0) OrElse Not TextLines(StartIndex + pLinesRead).StartsWith("#")
                                        pLinesRead += 1
                                    Loop
                                End If
                                If pOK AndAlso StartIndex + pLinesRead <= TextLines.GetUpperBound(0) Then
                                    Dim s3 As String = TextLines(StartIndex + pLinesRead)
                                    If Not String.IsNullOrWhiteSpace(s3) AndAlso Not s3.StartsWith("#") AndAlso s3.StartsWith(vbTab) Then
                                        Dim words2() As String = s3.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        ' Exactly three fields are required: hatch line code,
                                        ' upper edge code and lower edge code.
                                        If words2.GetUpperBound(0) = 2 Then
                                            pSchraffurLinienCode = words2(0).Trim
                                            pOberkanteCode = words2(1).Trim
                                            pUnterkanteCode = words2(2).Trim
                                            DataStringLines.Add(s3)
                                            pLinesRead += 1
                                        Else
                                            pOK = False
                                        End If
                                    Else
                                        pOK = False
                                    End If
                                End If

                                If pOK Then
                                    Do Until StartIndex + pLinesRead > TextLines.GetUpperBound(0) OrElse Not TextLines(StartIndex + pLinesRead).StartsWith("#")
                                        pLinesRead += 1
                                    Loop
                                End If
                                If pOK AndAlso StartIndex + pLinesRead <= TextLines.GetUpperBound(0) Then
                                    Dim s4 As String = TextLines(StartIndex + pLinesRead)
                                    ' Like the last .NETZ line, this line need not start with a
                                    ' tab.
                                    If Not String.IsNullOrWhiteSpace(s4) AndAlso Not s4.StartsWith("#") Then
                                        Dim words3() As String = s4.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        ' Four integer fields, each read with Val and rounded by
                                        ' CInt, so "2.6" gives 3 and text gives 0.
                                        If words3.GetUpperBound(0) = 3 Then
                                            pDarstellung = CInt(Val(words3(0).Trim))
                                            pFeder = CInt(Val(words3(1).Trim))
                                            pWinkelSymmFlag = CInt(Val(words3(2).Trim))
                                            pAnzahlMusterlaengen = CInt(Val(words3(3).Trim))
                                            DataStringLines.Add(s4)
                                            pLinesRead += 1
                                        Else
                                            pOK = False
                                        End If
                                    Else
                                        pOK = False
                                    End If
                                End If


                                If pOK Then
                                    Do Until StartIndex + pLinesRead > TextLines.GetUpperBound(0) OrElse Not TextLines(StartIndex + pLinesRead).StartsWith("#")
                                        pLinesRead += 1
                                    Loop
                                End If

                                If pOK Then
                                    ' The block runs while lines start with a tab. It ends at the
                                    ' array's end or at the next non-indented line, which is the
                                    ' next entry's code line.
                                    Do Until StartIndex + pLinesRead > TextLines.GetUpperBound(0) OrElse Not TextLines(StartIndex + pLinesRead).StartsWith(vbTab)
                                        Dim s5 As String = TextLines(StartIndex + pLinesRead)
                                        ' A line holding only tabs or spaces fails the whole entry
                                        ' and ends the block.
                                        If Not String.IsNullOrWhiteSpace(s5) AndAlso Not s5.StartsWith("#") Then
                                            Dim words4() As String = s5.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                            ' The first seven-field line fills all distances and
                                            ' the angle and closes the block. Example: TAB 1 TAB
                                            ' 0,5 TAB 2 TAB 0 TAB 1 TAB 10 TAB 45 gives Dist 1,
                                            ' DistMin 0.5, DistMax 2, DistToPseudoDestEdge 0,
                                            ' ProportionalFactor 1, MaxLen 10 and Ang 45.
                                            If words4.GetUpperBound(0) = 6 Then
                                                pDist = Val(words4(0).Replace(",", "."))
                                                pDistMin = Val(words4(1).Replace(",", "."))
                                                pDistMax = Val(words4(2).Replace(",", "."))
                                                pDistToPseudoDestEdge = Val(words4(3).Replace(",", "."))
                                                pProportionalFactor = Val(words4(4).Replace(",", "."))
                                                pMaxLen = Val(words4(5).Replace(",", "."))
                                                pAng = Val(words4(6).Replace(",", "."))
                                                DataStringLines.Add(s5)
                                                pLinesRead += 1
                                                Exit Do
                                            Else
                                                ' Lines with another field count are kept and
                                                ' counted, so the outer loop skips them instead of
                                                ' retrying them as entry starts.
                                                pLinesUnkown.Add(s5)
                                                pLinesRead += 1
                                            End If
                                        Else
                                            pOK = False
                                            Exit Do
                                        End If
                                    Loop
                                End If

                            End If


                            ' If the block ends without a seven-field line, pOK stays True and the
                            ' distance values keep their zero defaults.
                            pIsValid = Not String.IsNullOrWhiteSpace(pCode) AndAlso pOK
                        ' Unsupported versions are reported, the item stays invalid and pLinesRead
                        ' stays 0, so the caller moves on one line.
                        Case Else
                            TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'",
                                                     Nothing, TORTERIOMessaging.MsgTypes.Errors, False, Nothing)
                    End Select
                Catch ex As Exception
                    ' Only the start index is reported; the caught exception itself is not passed
                    ' on.
                    TORTERIOMessaging.MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString,
                                             Nothing, TORTERIOMessaging.MsgTypes.Errors, False, Nothing)
                End Try
                ' The count is stored even after a caught exception, but the caller uses it only
                ' for valid items.
                Me.pLinesRead = pLinesRead
            End Sub


            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property Code As String
                Get
                    Return pCode
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property SchraffurLinienCode As String
                Get
                    Return pSchraffurLinienCode
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property OberkanteCode As String
                Get
                    Return pOberkanteCode
                End Get
            End Property

            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property UnterkanteCode As String
                Get
                    Return pUnterkanteCode
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property Darstellung As Integer
                Get
                    Return pDarstellung
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property Feder As Integer
                Get
                    Return pFeder
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property WinkelSymmFlag As Integer
                Get
                    Return pWinkelSymmFlag
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property AnzahlMusterlaengen As Integer
                Get
                    Return pAnzahlMusterlaengen
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property Dist As Double
                Get
                    Return pDist
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property DistMin As Double
                Get
                    Return pDistMin
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property DistMax As Double
                Get
                    Return pDistMax
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property DistToPseudoDestEdge As Double
                Get
                    Return pDistToPseudoDestEdge
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property ProportionalFactor As Double
                Get
                    Return pProportionalFactor
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property MaxLen As Double
                Get
                    Return pMaxLen
                End Get
            End Property
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property Ang As Double
                Get
                    Return pAng
                End Get
            End Property
            ''' <summary>
            ''' Returns the field's own list, so changes a caller makes show up in this entry.
            ''' </summary>
            <CategoryAttribute("EnvSettingItem")> _
            Public ReadOnly Property LinesUnknown As List(Of String)
                Get
                    Return pLinesUnkown
                End Get
            End Property

        End Class

    End Class

    Partial Public Class EnvSettingsFileItem_SCHRAFFURLINIENTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Holds the type name "SCHRAFFURLINIENTABELLE", which FileType returns and which the Item
        ''' constructor receives for its messages.
        ''' </summary>
        Private pFileType As String
        Sub New(ByVal EnvSettingName As String, _
                ByVal EnvFileNameRelative As String, _
                ByVal EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
            pFileType = "SCHRAFFURLINIENTABELLE"
        End Sub
        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property
        ''' <summary>
        ''' Loads the file with the same rules as the other two tables. Entry parsing comes from the
        ''' Item type visible in this class's scope, built with the same arguments.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            If isValid Then
                If refresh OrElse pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    Dim pLines() As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    If pLines.Length > 0 AndAlso pLines(0).StartsWith("VALIS") Then
                        pValisVersion = pLines(0).Trim

                        Dim i As Integer = 1
                        Do Until i > pLines.GetUpperBound(0)
                            Try
                                Dim it As Item = New Item(pLines, i, pValisVersion, pFileType)
                                If it IsNot Nothing AndAlso it.IsValid Then
                                    If pContentItems.ContainsKey(it.KeyAsStr) Then
                                        TORTERIOMessaging.MessageAdd2("Doppelter Code '" & it.KeyAsStr & "' in Datei: " & FileNameRelative, Nothing, TORTERIOMessaging.MsgTypes.Errors, False, Nothing)
                                    Else
                                        pContentItems.Add(it.KeyAsStr, it)
                                    End If
                                    i += it.pLinesRead
                                Else
                                    i += 1
                                End If
                            Catch ex As Exception
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & FileType & "', Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute & ".", ex, TORTERIOMessaging.MsgTypes.Errors, False, Nothing)
                                Exit Do
                            End Try
                        Loop

                    Else
                        TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute, Nothing, TORTERIOMessaging.MsgTypes.Errors, False, Nothing)
                        isValid = False
                    End If
                End If
                Return pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Same rule as the other tables, using the ".FLIN" extension without regard to case, and
        ''' the file must exist.
        ''' </summary>
        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim matches As Boolean = False
            If FullFileName.ToUpper.EndsWith(".FLIN") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then matches = True
            End If
            Return matches
        End Function


    End Class

End Class
