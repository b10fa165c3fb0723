' Turns tab-separated VALIS settings text into typed objects. Each table entry reads one block of
' lines starting at a given index: a header, one or more tab-led parameter lines, then a repeated
' list of tab-led sublines. The entry records how many lines it accepted in pLinesRead. It counts
' as valid only when the number of sublines equals the count declared in the block.
' EnvSettingsFileItem_FLAECHENTAB reads a whole file, checks its VALIS header, then walks the
' lines by building Items and jumping ahead by each one's pLinesRead, storing valid items by key.
' EnvSettings_PLA reads a plot file from fixed line positions (paper size, paper area, then a run
' of view items), and all errors are logged through TORTERIOMessaging instead of being thrown.
Imports System.IO
Imports System.Text.RegularExpressions
Imports TORTERIO.TORTERIOTools


Partial Public Class ValisEnvironmentContent

    Partial Public Class EnvSettingsFileItem_SCHRAFFURLINIENTAB
        Inherits EnvSettingFileItem


        ''' <summary>
        ''' One hatch line table entry. Its block is a header with a line count and a quoted code,
        ''' one tab-led parameter line of five numbers, then tab-led sublines of four numbers each.
        ''' </summary>
        Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            ''' <summary>
            ''' Header code with double quotes removed; it also becomes the item's Key.
            ''' </summary>
            Private pCode As String
            ''' <summary>
            ''' Number of sublines the header declares; it is compared with pSigLines.Count to
            ''' decide validity.
            ''' </summary>
            Private pNumLines As Integer = 0
            ''' <summary>
            ''' These five values come from the parameter line in the file order DistEnd, DistStart,
            ''' Dist, LenMin, LenMid, so the end distance is stored before the start distance.
            ''' </summary>
            Private pDistEnd As Double = 0
            Private pDistStart As Double = 0
            Private pDist As Double = 0
            Private pLenMin As Double = 0
            Private pLenMid As Double = 0
            ''' <summary>
            ''' Sublines in file order, one entry per accepted tab-led line of four values.
            ''' </summary>
            Private pSigLines As New List(Of SubItem)

            ''' <summary>
            ''' Parses the block that begins at StartIndex. Only a version that upper-cases to
            ''' VALIS4.1.1 is parsed; any other version is just logged. pLinesRead is assigned after
            ''' the Try, so lines accepted before an exception are still reported.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim indexOffset As Integer = 0
                Try
                    Select Case ValisVersion.ToUpper
                        Case "VALIS4.1.1"
                            'Valis leider sehr Regex-schlecht, daher aufwendiges Prüfen jeder Zeile im Vornherein
                            '(wegen der Sicherheit ein try/catch statt einfach nur prüfen.
                            'Try Catch ist noch recht schnell)
                            Dim validCodeLine As Boolean = True

                            Dim content As String = TextLines(StartIndex)

                            ' The block must start on a line that is not blank, not a comment and
                            ' not tab-led. Otherwise nothing is consumed, pCode stays empty and
                            ' the item cannot become valid.
                            If String.IsNullOrWhiteSpace(content) OrElse content.StartsWith("#") OrElse content.StartsWith(vbTab) Then
                                'Keine brauchbare Zeile
                            Else
                                If validCodeLine Then
                                    ' RemoveEmptyEntries drops empty fields caused by doubled
                                    ' tabs, and exactly two fields (upper bound 1) are required.
                                    ' For example, header 3<TAB>"SL1" gives pNumLines 3 and code
                                    ' SL1.
                                    Dim checkContent As String() = content.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                    If checkContent.GetUpperBound(0) = 1 Then
                                        ' Val reads only the leading number and returns 0 for text
                                        ' that does not start with one.
                                        pNumLines = Val(checkContent(0).Trim)
                                        pCode = checkContent(1).Trim.Replace("""", "")
                                        Me.Key = pCode
                                        DataStringLines.Add(content)
                                        indexOffset += 1
                                    Else
                                        validCodeLine = False
                                    End If
                                End If

                                ' The parameter line is read only if a line remains, and it must
                                ' be tab-led. The leading tab yields an empty first field that is
                                ' discarded, so <TAB>1<TAB>2<TAB>3<TAB>4<TAB>5 gives exactly five
                                ' fields (upper bound 4).
                                If validCodeLine AndAlso StartIndex + indexOffset <= TextLines.GetUpperBound(0) Then

                                    content = TextLines(StartIndex + indexOffset)
                                    'Regex:      ^\t(-?[0-9]+\.?[0-9]+)(\t-?[0-9]+\.?[0-9]+){4}"  '^ beginnt mit und $ endet mit
                                    If String.IsNullOrWhiteSpace(content) OrElse content.StartsWith("#") OrElse content.StartsWith(vbTab) = False Then
                                        'Keine brauchbare Zeile
                                        validCodeLine = False
                                    Else
                                        Dim checkContent As String() = content.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        If checkContent.GetUpperBound(0) = 4 Then
                                            ' Commas become points because Val only accepts a
                                            ' point as decimal separator. "2,5" turns into "2.5"
                                            ' and gives 2.5, whereas Val("2,5") would stop at the
                                            ' comma and give 2.
                                            pDistEnd = Val(checkContent(0).Trim.Replace(",", "."))
                                            pDistStart = Val(checkContent(1).Trim.Replace(",", "."))
                                            pDist = Val(checkContent(2).Trim.Replace(",", "."))
                                            pLenMin = Val(checkContent(3).Trim.Replace(",", "."))
                                            pLenMid = Val(checkContent(4).Trim.Replace(",", "."))
                                            DataStringLines.Add(content)
                                            indexOffset += 1
                                        Else
                                            validCodeLine = False
                                        End If
                                    End If
                                End If

                                ' Sublines are taken until the first line that is blank, a comment
                                ' or not tab-led. That line, normally the next block's header, is
                                ' left unconsumed so the next parse can start on it. A tab-led
                                ' line with other than four fields also ends the list without
                                ' being consumed.
                                If validCodeLine Then
                                    'Sig-Lines können beliebig oft wiederholt werden
                                    Do While (StartIndex + indexOffset) <= TextLines.GetUpperBound(0)
                                        content = TextLines(StartIndex + indexOffset)
                                        If String.IsNullOrWhiteSpace(content) OrElse content.StartsWith("#") OrElse content.StartsWith(vbTab) = False Then
                                            'Keine brauchbare Zeile (und Abbruch vor dem nächsten Code aus der Datei !!!)
                                            Exit Do

                                        Else
                                            Dim checkContent As String() = content.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                            If checkContent.GetUpperBound(0) = 3 Then
                                                ' The four values are passed in file order as Diff,
                                                ' Direction, Dist1 and Dist2, with decimal commas
                                                ' accepted.
                                                Dim newSig As New SubItem(Val(checkContent(0).Replace(",", ".")),
                                                                          Val(checkContent(1).Replace(",", ".")),
                                                                          Val(checkContent(2).Replace(",", ".")),
                                                                          Val(checkContent(3).Replace(",", ".")))

                                                pSigLines.Add(newSig)
                                                DataStringLines.Add(content)
                                                indexOffset += 1
                                            Else
                                                Exit Do
                                            End If
                                        End If
                                    Loop
                                End If
                            End If

                            ' The item is valid only with a code, well-formed header and parameter
                            ' lines, and exactly the declared number of sublines. For example,
                            ' header count 3 with two sublines read gives an invalid item, while
                            ' pLinesRead still becomes 4 (header, parameter line and two
                            ' sublines).
                            Me.pIsValid = Not String.IsNullOrWhiteSpace(pCode) AndAlso validCodeLine AndAlso
                                pSigLines.Count = pNumLines
                        Case Else
                            TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'",
                                                     Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                    End Select

                Catch ex As Exception
                    ' Only the parent type string and the start index are logged; the exception
                    ' object is not passed on.
                    TORTERIOMessaging.MessageAdd2("Error importing  " & Me.pParentTypeStr & " Line " & StartIndex.ToString, Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)

                End Try
                ' Counts the accepted header, parameter and subline lines; the count is 0 when the
                ' first line was not a header.
                Me.pLinesRead = indexOffset
            End Sub
            ''' <summary>
            ''' The Category attribute from System.ComponentModel groups these read-only values
            ''' under EnvSettingItem in property-grid style views.
            ''' </summary>
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Code As String
                Get
                    Return pCode
                End Get
            End Property

            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property DistStart As Double
                Get
                    Return pDistStart
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property DistEnd As Double
                Get
                    Return pDistEnd
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Dist As Double
                Get
                    Return pDist
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property LenMin As Double
                Get
                    Return pLenMin
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property LenMid As Double
                Get
                    Return pLenMid
                End Get
            End Property
            ''' <summary>
            ''' Returns the item's own list rather than a copy, so callers that change it change
            ''' this item.
            ''' </summary>
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property SigLines As List(Of Item.SubItem)
                Get
                    Return pSigLines
                End Get
            End Property

            Public Class SubItem
                Private tDiff As Double = 0
                Private tDirection As Double = 0
                Private tDist1 As Double = 0
                Private tDist2 As Double = 0


                Public Sub New(Diff As Double, Direction As Double, Dist1 As Double, Dist2 As Double)
                    tDiff = Diff
                    tDirection = Direction
                    tDist1 = Dist1
                    tDist2 = Dist2
                End Sub

            End Class
        End Class


    End Class
    ''' <summary>
    ''' Area table file with the .FLA extension. Its content is parsed on demand into Items keyed by
    ''' code and scale.
    ''' </summary>
    Public Class EnvSettingsFileItem_FLAECHENTAB
        Inherits EnvSettingFileItem
        ''' <summary>
        ''' Type string handed to every Item and used in error messages.
        ''' </summary>
        Private pFileType As String = "FLAECHENTABELLE"
        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' Loads items and caches them in pContentItems until refresh is requested. Returns True
        ''' only when the file is valid and at least one item is loaded, including items kept from
        ''' an earlier load.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            Dim returnBool As Boolean = False
            If Me.isValid Then
                If refresh OrElse Me.pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    ' CR is removed and the text is split on LF with empty entries dropped. CRLF
                    ' and LF files therefore parse the same, blank lines vanish, and line indices
                    ' count non-empty lines only.
                    Dim FileContent As String() = My.Computer.FileSystem.ReadAllText(Me.FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    ' The first line must start with VALIS, and its trimmed text becomes the
                    ' version the Items switch on. Only a header that upper-cases to VALIS4.1.1
                    ' produces parsed items.
                    If FileContent.Length > 0 AndAlso FileContent(0).StartsWith("VALIS") Then
                        pValisVersion = FileContent(0).Trim

                        Dim lineIndex As Integer = 1
                        ' A valid item advances lineIndex by its pLinesRead, which is at least 1
                        ' because the header was consumed. An invalid item advances by one line,
                        ' so parsing moves on until a line starts a valid block.
                        While lineIndex <= FileContent.GetUpperBound(0)
                            Try
                                Dim newItem As Item = Nothing
                                newItem = New Item(FileContent, lineIndex, pValisVersion, pFileType)
                                If newItem IsNot Nothing AndAlso newItem.IsValid Then
                                    ' On a duplicate key the first item is kept and later ones are
                                    ' logged and dropped, but their lines are still skipped.
                                    ' Because the key includes the scale, the same code with
                                    ' different scales is not a duplicate.
                                    If pContentItems.ContainsKey(newItem.KeyAsStr) Then
                                        TORTERIOMessaging.MessageAdd2("Doppelter Code '" & newItem.KeyAsStr & "' in Datei: " & Me.FileNameRelative,
                                                                 Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                                    Else
                                        pContentItems.Add(newItem.KeyAsStr, newItem)
                                    End If
                                    lineIndex += newItem.pLinesRead
                                Else
                                    lineIndex += 1
                                End If
                            Catch ex As Exception
                                ' An exception here stops reading the rest of the file, while
                                ' items already added are kept.
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & Me.FileType & "', Datei: " &
                                                         Me.FileNameRelative & vbNewLine & Me.FileNameAbsolute &
                                                         ".", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                                Exit While
                            End Try
                        End While
                    Else
                        TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & Me.FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & Me.FileNameRelative & vbNewLine & Me.FileNameAbsolute, Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                        ' Marking the file invalid makes later calls return False without reading
                        ' it again.
                        Me.isValid = False
                    End If

                End If
                returnBool = Me.pContentItems IsNot Nothing AndAlso Me.pContentItems.Count > 0
            End If
            Return returnBool
        End Function
        ''' <summary>
        ''' Matches the extension .FLA in any letter case, and only when the file exists.
        ''' </summary>
        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim match As Boolean = False
            If FullFileName.ToUpper.EndsWith(".FLA") AndAlso My.Computer.FileSystem.FileExists(FullFileName) Then
                match = True
            End If
            Return match
        End Function
        ''' <summary>
        ''' One area table entry. Its block is a header holding only the code, a tab-led scale line,
        ''' a tab-led line with the hatch line count and the border line code, then tab-led hatch
        ''' lines. Comment lines are skipped between these parts.
        ''' </summary>
        Public Class Item
            Inherits EnvSettingsFileItem_SubItem
            Private pCode As String
            ''' <summary>
            ''' The whole trimmed scale line, quotes included; it is also appended to the key.
            ''' </summary>
            Private pScaleCode As String
            ''' <summary>
            ''' Declared number of hatch lines, compared with pHatchLines.Count for validity.
            ''' </summary>
            Private pNumLines As Integer
            ''' <summary>
            ''' Second field of the count line, kept as text without removing quotes.
            ''' </summary>
            Private pRandlinienCode As String
            Private pHatchLines As New List(Of SubItem)

            ''' <summary>
            ''' Parses the block at StartIndex under the same rules as the hatch line table item.
            ''' The accepted lines, including skipped comment lines, are reported in pLinesRead.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim indexOffset As Integer = 0
                Try
                    Select Case ValisVersion.ToUpper
                        Case "VALIS4.1.1"
                            'Valis leider sehr Regex-schlecht, daher aufwendiges Prüfen jeder Zeile im Vornherein
                            '(wegen der Sicherheit ein try/catch statt einfach nur prüfen.
                            'Try Catch ist noch recht schnell)
                            Dim validCodeLine As Boolean = True

                            Dim content As String = TextLines(StartIndex)

                            If String.IsNullOrWhiteSpace(content) OrElse content.StartsWith("#") OrElse content.StartsWith(vbTab) Then
                                'Keine brauchbare Zeile
                            Else
                                If validCodeLine Then
                                    Dim checkContent As String() = content.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                    ' A header with more than one tab-separated field is rejected
                                    ' here.
                                    If checkContent.GetUpperBound(0) = 0 Then
                                        pCode = checkContent(0).Trim.Replace("""", "")
                                        Me.Key = pCode
                                        DataStringLines.Add(content)
                                        indexOffset += 1
                                    Else
                                        validCodeLine = False
                                    End If
                                End If
                                If validCodeLine Then
                                    'Kommentare zwischendurch Überspringen
                                    Do While (StartIndex + indexOffset) <= TextLines.GetUpperBound(0)
                                        If TextLines(StartIndex + indexOffset).StartsWith("#") = False Then Exit Do 'Keine Kommentarzeile
                                        indexOffset += 1
                                    Loop
                                End If
                                If validCodeLine Then
                                    content = TextLines(StartIndex + indexOffset)
                                    'Regex:      ^\t"[ a-zA-Z.,]+"$  '^ beginnt mit und $ endet mit
                                    If String.IsNullOrWhiteSpace(content) OrElse content.StartsWith("#") OrElse content.StartsWith(vbTab) = False Then
                                        'Keine brauchbare Zeile
                                        validCodeLine = False
                                    Else
                                        ' Trim removes the leading tab but keeps quotes. The key
                                        ' becomes the previous key text, "|" and the upper-cased
                                        ' scale text, so the same code with different scales gives
                                        ' distinct keys, while scales that differ only in letter
                                        ' case collide.
                                        pScaleCode = content.Trim
                                        Me.Key = Me.KeyAsStr & "|" & pScaleCode.ToUpper
                                        DataStringLines.Add(content)
                                        indexOffset += 1
                                    End If

                                End If
                                If validCodeLine Then
                                    'Kommentare zwischendurch Überspringen
                                    Do While (StartIndex + indexOffset) <= TextLines.GetUpperBound(0)
                                        If TextLines(StartIndex + indexOffset).StartsWith("#") = False Then Exit Do 'Keine Kommentarzeile
                                        indexOffset += 1
                                    Loop
                                End If
                                If validCodeLine AndAlso StartIndex + indexOffset <= TextLines.GetUpperBound(0) Then

                                    content = TextLines(StartIndex + indexOffset)
                                    If String.IsNullOrWhiteSpace(content) OrElse content.StartsWith("#") OrElse content.StartsWith(vbTab) = False Then
                                        'Keine brauchbare Zeile
                                        validCodeLine = False
                                    Else
                                        Dim checkContent As String() = content.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        ' Exactly two fields are required: the declared hatch line
                                        ' count and the border line code.
                                        If checkContent.GetUpperBound(0) = 1 Then
                                            pNumLines = Val(checkContent(0).Trim)
                                            pRandlinienCode = checkContent(1).Trim
                                            DataStringLines.Add(content)
                                            indexOffset += 1
                                        Else
                                            validCodeLine = False
                                        End If
                                    End If
                                End If
                                If validCodeLine Then
                                    'Kommentare zwischendurch Überspringen
                                    Do While (StartIndex + indexOffset) <= TextLines.GetUpperBound(0)
                                        If TextLines(StartIndex + indexOffset).StartsWith("#") = False Then Exit Do 'Keine Kommentarzeile
                                        indexOffset += 1
                                    Loop
                                End If
                                ' In this list a comment line ends the hatch lines, unlike in the
                                ' earlier sections where comments are skipped.
                                If validCodeLine Then
                                    'HatchLines können beliebig oft wiederholt werden
                                    Do While (StartIndex + indexOffset) <= TextLines.GetUpperBound(0)

                                        content = TextLines(StartIndex + indexOffset)
                                        If String.IsNullOrWhiteSpace(content) OrElse content.StartsWith("#") OrElse content.StartsWith(vbTab) = False Then
                                            'Keine brauchbare Zeile (und Abbruch vor dem nächsten Code aus der Datei !!!)
                                            Exit Do

                                        Else
                                            Dim checkContent As String() = content.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                            If checkContent.GetUpperBound(0) = 3 Then

                                                ' Angle, distance and parallel distance go through
                                                ' Val with decimal commas accepted, while the fourth
                                                ' field stays text as the line code.
                                                Dim newHatchLine As New SubItem(Val(checkContent(0).Replace(",", ".")), Val(checkContent(1).Replace(",", ".")),
                                                                                                                                        Val(checkContent(2).Replace(",", ".")),
                                                                                                                                        checkContent(3).Trim)
                                                Me.pHatchLines.Add(newHatchLine)
                                                Me.DataStringLines.Add(content)
                                                indexOffset += 1
                                            Else
                                                Exit Do
                                            End If
                                        End If
                                    Loop
                                End If
                            End If

                            ' For example, count 2, one comment after the header and two hatch
                            ' lines gives a valid item with pLinesRead 6 (header, comment, scale,
                            ' count and two hatch lines).
                            Me.pIsValid = Not String.IsNullOrWhiteSpace(pCode) AndAlso validCodeLine AndAlso
                                pHatchLines.Count = pNumLines
                        Case Else
                            TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'",
                                                     Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)

                    End Select

                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd2("Error importing  " & Me.pParentTypeStr & " Line " & StartIndex.ToString, Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)

                End Try
                ' Includes the skipped comment lines, so the caller resumes right after the last
                ' accepted line.
                Me.pLinesRead = indexOffset

            End Sub
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property Code As String
                Get
                    Return Me.pCode
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property ScaleCode As String
                Get
                    Return Me.pScaleCode
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property NumLines As Integer
                Get
                    Return Me.pNumLines
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property RandlinienCode As String
                Get
                    Return Me.pRandlinienCode
                End Get
            End Property
            <System.ComponentModel.Category("EnvSettingItem")>
            Public ReadOnly Property HatchLines As List(Of SubItem)
                Get
                    Return Me.pHatchLines
                End Get
            End Property


            Public Class SubItem
                Private tAng As Double = 0
                Private tDist As Double = 0
                Private tDistParallel As Double = 0
                Private tLineCode As String

                Public Sub New(Ang As Double, Dist As Double, DistParallel As Double, LineCode As String)
                    tAng = Ang
                    tDist = Dist
                    tDistParallel = DistParallel
                    tLineCode = LineCode
                End Sub

            End Class
        End Class
    End Class

    Partial Public Class EnvSettings_PLA

        ''' <summary>
        ''' Appended to the project name by the first constructor to build the file name.
        ''' </summary>
        Private Const pFileExtension As String = ".pla"

        ''' <summary>
        ''' Trimmed first line of the file; only the exact, case-sensitive text VALIS5.1.1 is
        ''' parsed.
        ''' </summary>
        Private pValisVersion As String = ""
        Private pPaperSizeWidh As Double = 0
        Private pPaperSizeHeight As Double = 0
        Private pPaperAreaLLX As Double = 0
        Private pPaperAreaLLY As Double = 0
        Private pPaperAreaURX As Double = 0
        Private pPaperAreaURY As Double = 0
        Private pPaperAreaRot As Double = 0
        ''' <summary>
        ''' Stays Nothing until the first valid view is read, so it is Nothing when no view is
        ''' found.
        ''' </summary>
        Friend pViewItems As List(Of ViewItem) = Nothing

        ''' <summary>
        ''' Looks for &lt;ProjectName&gt;.pla in the folder given by My.Settings.VALIS_PlaFolder and
        ''' parses it. Failures are only logged and leave the remaining values at their defaults.
        ''' </summary>
        Public Sub New(ProjectName As String)
            Dim PlaFullFileName As String = My.Computer.FileSystem.CombinePath(
                                                My.Settings.VALIS_PlaFolder,
                                                ProjectName & pFileExtension)
            If My.Computer.FileSystem.FileExists(PlaFullFileName) Then
                ' Empty entries are kept when splitting on LF, so array positions match the file's
                ' line numbers after the header.
                Dim FileContent As String() = My.Computer.FileSystem.ReadAllText(PlaFullFileName, System.Text.Encoding.Default).Replace(vbCr, "").Split(vbLf)
                If FileContent.GetLength(0) > 0 Then
                    pValisVersion = FileContent(0).Trim


                    ' The comparison is exact and case-sensitive, unlike the upper-cased check in
                    ' the table items.
                    Select Case pValisVersion
                        Case "VALIS5.1.1"
                            Dim lineIndex As Integer = 1
                            Try
                                Dim success As Boolean = True
                                'PAPERSIZE
                                If success Then
                                    ' getPaperSize and getPaperArea return True whenever they
                                    ' finish. A line with too few fields raises
                                    ' IndexOutOfRangeException instead, which the Catch below
                                    ' logs, ending the parse.
                                    success = getPaperSize(FileContent, lineIndex)
                                    If Not success Then
                                        TORTERIOMessaging.MessageAdd2("PLA-File content error: invalid paper size ('" & PlaFullFileName & "')", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                                    End If
                                End If
                                'paper area
                                If success Then
                                    success = getPaperArea(FileContent, lineIndex + 1)
                                    If Not success Then
                                        TORTERIOMessaging.MessageAdd2("PLA-File content error: invalid paper size ('" & PlaFullFileName & "')", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                                    End If
                                End If
                                'Views
                                If success Then
                                    success = getViews(PlaFullFileName, FileContent, lineIndex + 2, lineIndex)
                                    If Not success Then
                                        TORTERIOMessaging.MessageAdd2("PLA-File content error: invalid view items (Ausschnitt) ('" & PlaFullFileName & "')", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                                    End If
                                End If

                            Catch ex As Exception
                                TORTERIOMessaging.MessageAdd2("PLA-File content error ('" & PlaFullFileName & "')", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)

                            End Try
                        Case Else
                            TORTERIOMessaging.MessageAdd2("PLA-File has an unsupported ValisVersion '" & pValisVersion & "' ('" & PlaFullFileName & "')", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                    End Select
                Else
                    TORTERIOMessaging.MessageAdd2("PLA-File seems to be invalid (emtpy) '" & PlaFullFileName & "'", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                End If
            Else
                TORTERIOMessaging.MessageAdd2("PLA-File can't be found '" & PlaFullFileName & "'", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
            End If
        End Sub
        ''' <summary>
        ''' Parses the given full path directly and otherwise follows the same steps as the
        ''' project-name constructor.
        ''' </summary>
        Public Sub New(PlaFullFileName As String, isFileName As Boolean)
            If My.Computer.FileSystem.FileExists(PlaFullFileName) Then
                Dim FileContent As String() = My.Computer.FileSystem.ReadAllText(PlaFullFileName, System.Text.Encoding.Default).Replace(vbCr, "").Split(vbLf)
                If FileContent.GetLength(0) > 0 Then
                    pValisVersion = FileContent(0).Trim


                    Select Case pValisVersion
                        Case "VALIS5.1.1"
                            Dim lineIndex As Integer = 1
                            Try
                                Dim success As Boolean = True
                                'PAPERSIZE
                                If success Then
                                    success = getPaperSize(FileContent, lineIndex)
                                    If Not success Then
                                        TORTERIOMessaging.MessageAdd2("PLA-File content error: invalid paper size ('" & PlaFullFileName & "')", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                                    End If
                                End If
                                'paper area
                                If success Then
                                    success = getPaperArea(FileContent, lineIndex + 1)
                                    If Not success Then
                                        TORTERIOMessaging.MessageAdd2("PLA-File content error: invalid paper size ('" & PlaFullFileName & "')", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                                    End If
                                End If
                                'Views
                                If success Then
                                    success = getViews(PlaFullFileName, FileContent, lineIndex + 2, lineIndex)
                                    If Not success Then
                                        TORTERIOMessaging.MessageAdd2("PLA-File content error: invalid view items (Ausschnitt) ('" & PlaFullFileName & "')", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                                    End If
                                End If

                            Catch ex As Exception
                                TORTERIOMessaging.MessageAdd2("PLA-File content error ('" & PlaFullFileName & "')", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)

                            End Try
                        Case Else
                            TORTERIOMessaging.MessageAdd2("PLA-File has an unsupported ValisVersion '" & pValisVersion & "' ('" & PlaFullFileName & "')", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                    End Select
                Else
                    TORTERIOMessaging.MessageAdd2("PLA-File seems to be invalid (emtpy) '" & PlaFullFileName & "'", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                End If
            Else

                TORTERIOMessaging.MessageAdd2("PLA-File can't be found '" & PlaFullFileName & "'", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
            End If
        End Sub


        ''' <summary>
        ''' Split keeps empty fields, so positions are fixed: field 0 is skipped and fields 1 and 2
        ''' are read. If those fields hold 420 and 297,5, the result is width 420 and height 297.5.
        ''' </summary>
        Private Function getPaperSize(ByRef FileContentArr As String(), Index As Integer) As Boolean
            Dim success As Boolean = True
            Dim linecontent() As String = FileContentArr(Index).Split(vbTab.ToCharArray)
            pPaperSizeWidh = Val(linecontent(1).Replace(",", "."))
            pPaperSizeHeight = Val(linecontent(2).Replace(",", "."))
            Return success
        End Function
        ''' <summary>
        ''' Reads fields 1 to 5 as lower-left X and Y, upper-right X and Y, and rotation, with
        ''' decimal commas accepted.
        ''' </summary>
        Private Function getPaperArea(ByRef FileContentArr As String(), Index As Integer) As Boolean
            Dim success As Boolean = True
            Dim linecontent() As String = FileContentArr(Index).Split(vbTab.ToCharArray)
            pPaperAreaLLX = Val(linecontent(1).Replace(",", "."))
            pPaperAreaLLY = Val(linecontent(2).Replace(",", "."))
            pPaperAreaURX = Val(linecontent(3).Replace(",", "."))
            pPaperAreaURY = Val(linecontent(4).Replace(",", "."))
            pPaperAreaRot = Val(linecontent(5).Replace(",", "."))
            Return success
        End Function
        ''' <summary>
        ''' Reads view items starting at Index, advancing by each item's pLinesRead, until
        ''' ViewItem.getViewItem returns Nothing or an invalid item. Returns True if pViewItems
        ''' holds at least one view, which includes views appended by earlier calls.
        ''' </summary>
        Private Function getViews(FileName As String, ByRef FileContentArr As String(), Index As Integer, ByRef RetNextIndex As Integer) As Boolean
            Dim linCount As Integer = Index

            Do While linCount <= FileContentArr.GetUpperBound(0)
                Dim newViewItem As ViewItem = ViewItem.getViewItem(FileName, FileContentArr, linCount)
                If newViewItem IsNot Nothing AndAlso newViewItem.pIsValid Then
                    If pViewItems Is Nothing Then
                        pViewItems = New List(Of ViewItem)
                    End If
                    pViewItems.Add(newViewItem)
                    linCount += newViewItem.pLinesRead
                Else
                    'Finished
                    Exit Do
                End If
            Loop
            Return (pViewItems IsNot Nothing AndAlso pViewItems.Count > 0)
        End Function

        Partial Friend Class ViewItem
            ''' <summary>
            ''' getViews adds this to its line index, and pIsValid decides whether the item is kept
            ''' at all.
            ''' </summary>
            Friend pLinesRead As Integer = 0
            Friend pFilename As String = ""
            Friend pIsValid As Boolean = False
            Friend pPlannummer As Integer = 0
            Friend pAusschnittName As String = ""
            Friend pBlattName As String = ""
            Friend pMaßstabsZahl As Integer = 0
            Friend pMinX As Double = 0
            Friend pMinY As Double = 0
            Friend pMaxX As Double = 0
            Friend pMaxY As Double = 0
            Friend pX As Double = 0
            Friend pY As Double = 0
            Friend pWidth As Double = 0
            Friend pHeight As Double = 0
            Friend pRot As Double = 0
            Friend pAnzahlClipbereiche As Integer = 0
            Friend pAnzahlSchnittkanten As Integer = 0
            Friend pModi As Integer = 0
            Friend pModiBlattschnitt As Integer = 0
            Friend pModiBlattnummer As Integer = 0
            Friend pModiBlattnummerDaten As Integer = 0

            ''' <summary>
            ''' A VB array declared with bound 511 has 512 elements, indices 0 to 511.
            ''' </summary>
            Friend pLayerSettings(511) As Long
            Public Sub New()

            End Sub

        End Class
    End Class

End Class
