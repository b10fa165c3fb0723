' Reads several kinds of tab-separated environment setting files into dictionaries of parsed
' entries. Each reader derives from EnvSettingFileItem, splits its file into non-empty lines and
' treats the first meaningful line, which starts with VALIS, as the version. It hands groups of
' lines to its nested Item class and stores the valid results in pContentItems, keyed by KeyAsStr.
' getContentFromFile rebuilds that dictionary only when refresh is set or nothing has been loaded
' yet, and returns whether it holds any entry. Each reader's shared matchesFiletype tells from the
' file name, and for FEDERN also from the content, whether it can read a file. Parse errors are
' reported through TORTERIOMessaging.MessageAdd2 and do not propagate to the caller.
Imports Teigha.Colors
Imports TORTERIO.TORTERIOTools
Imports System.ComponentModel

Partial Public Class ValisEnvironmentContent

    Partial Public MustInherit Class EnvSettingsFileItem_SubItem
        ''' <summary>
        ''' Exposes pIsValid, which the Item constructors set while parsing; the loaders keep only
        ''' items that report True here. The "internal" category groups the property separately in a
        ''' property grid.
        ''' </summary>
        <Category("internal")>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return pIsValid
            End Get
        End Property
        ''' <summary>
        ''' Showing both the short and the full type name lets a property grid tell the concrete
        ''' Item subclasses apart, because several of them are simply called Item.
        ''' </summary>
        <Category("internal")>
        Public ReadOnly Property ClassName As String
            Get
                ' For a nested Item this reads, for example, "Item
                ' (TORTERIO.HMap.ValisEnvironmentContent+EnvSettingsFileItem_FEDERNTAB+Item)".
                ' Nested type names use "+".
                Return Me.GetType.Name & " (" & Me.GetType.FullName & ")"
            End Get
        End Property
    End Class

    '###################################################################################################################
    Friend Class EnvSettingsFileItem_unknown
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Friend rather than Private, so code elsewhere in the assembly can change the FileType
        ''' this item reports.
        ''' </summary>
        Friend pFileType As String = "unknown"
        ''' <summary>
        ''' No absolute file name is passed on, so this item has no resolvable file to read from.
        ''' </summary>
        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, "")
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' Overrides the base with no action, so no child tree nodes are added under BaseNode for
        ''' this item.
        ''' </summary>
        Public Overrides Sub addSubNodes(ByRef BaseNode As Windows.Forms.TreeNode)
            ' nichts tun

        End Sub
        ''' <summary>
        ''' Reports success without touching any file, so callers treat this item as loaded even
        ''' though it has no entries.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            Return True
        End Function
    End Class

    Public Class EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Used both as the reported FileType and as the CallingTypeStr that each Item puts into
        ''' its messages.
        ''' </summary>
        Private pFileType As String = "ATTRIBUTBESCHRIFTUNGSTABELLE"

        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' Reads a .TAT file as consecutive blocks of lines, and each Item reports through
        ''' pLinesRead how many lines its block used. Parsing stops at the first exception, but the
        ''' items gathered before it are kept.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            Dim returnValue As Boolean = False
            ' A file that was flagged invalid earlier is never read again, and the method returns
            ' False.
            If Me.isValid Then
                ' Caches the result: without refresh a second call reuses the existing dictionary
                ' and does not read the file again.
                If refresh = True OrElse pContentItems Is Nothing Then
                    pContentItems = New Generic.Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    Dim content As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute)
                    ' Removing CR before splitting on LF handles both CRLF and LF files, and
                    ' RemoveEmptyEntries drops blank lines. For example "A\r\n\r\nB" becomes
                    ' {"A","B"}. Lines that contain only spaces or tabs are not empty and survive.
                    Dim contentLines As String() = content.Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                    Dim currFileLine As Integer = 0
                    ' Leading lines that start with "#" are a header and are skipped before the
                    ' version line is looked for.
                    Do While currFileLine < contentLines.Count AndAlso contentLines(currFileLine).StartsWith("#")
                        currFileLine += 1
                    Loop
                    ' The version line must start with "VALIS"; its trimmed text, such as
                    ' "VALIS4.4.1", selects the parsing rules inside Item.
                    If currFileLine < contentLines.Count AndAlso contentLines(currFileLine).StartsWith("VALIS") Then
                        pValisVersion = contentLines(currFileLine).Trim
                        currFileLine += 1
                        Do While currFileLine < contentLines.Count
                            Try
                                ' The Item reads from currFileLine onward and may use several
                                ' lines, so the position is advanced by its pLinesRead rather than
                                ' by one.
                                Dim newItem As New Item(contentLines, currFileLine, pValisVersion, pFileType)
                                If newItem IsNot Nothing AndAlso newItem.IsValid Then
                                    ' When a key appears twice the first block wins; the later one
                                    ' is reported and dropped, but its lines are still skipped.
                                    If pContentItems.ContainsKey(newItem.KeyAsStr) Then
                                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Doppelter Code '" & newItem.KeyAsStr & "' in Typ: '" & Me.FileType & "' in Datei:  " & Me.FileNameRelative, Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                    Else
                                        pContentItems.Add(newItem.KeyAsStr, newItem)
                                    End If
                                    ' A valid block always uses at least two lines, a key line and
                                    ' a type line, so the loop moves forward. For example, a key
                                    ' line, a type line and two attribute lines give pLinesRead 4.
                                    currFileLine += newItem.pLinesRead
                                Else
                                    ' When the block is rejected, only one line is skipped so the
                                    ' loop can try again on the very next line, even if the Item
                                    ' read further.
                                    currFileLine += 1
                                End If
                            Catch ex As Exception
                                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & Me.FileType & "', Datei: " & Me.FileNameRelative & vbCrLf & Me.FileNameAbsolute & ".", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                ' A single failure ends the whole read, because the remaining line
                                ' position can no longer be trusted.
                                Exit Do
                            End Try
                        Loop
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & Me.FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & Me.FileNameRelative & vbCrLf & Me.FileNameAbsolute, Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        ' Marks the item invalid so that later calls return False at once instead
                        ' of reading the file again.
                        Me.isValid = False
                    End If
                End If
                ' True only when at least one entry was loaded, so a file holding only a header
                ' and a version line counts as a failure.
                returnValue = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            End If
            Return returnValue
        End Function

        ''' <summary>
        ''' Decides on a case-insensitive ".TAT" extension and on the file existing; the content is
        ''' not checked.
        ''' </summary>
        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim returnValue As Boolean = False
            If FullFileName.ToUpper.EndsWith(".TAT") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    returnValue = True
                End If
            End If
            Return returnValue
        End Function

        ''' <summary>
        ''' One code block of a .TAT file: a key line without indentation, a tab-indented line with
        ''' an object type and a number, then, depending on the version, further tab-indented
        ''' attribute lines.
        ''' </summary>
        Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            ''' <summary>
            ''' Filled from the first value of the block's second line.
            ''' </summary>
            Private pObjectType As String = ""
            ''' <summary>
            ''' Filled from the second value of the second line by Val, so text that is not a number
            ''' gives 0.
            ''' </summary>
            Private pNumber As Integer = 0

            ''' <summary>
            ''' currFileLine counts the lines used relative to StartIndex. It is written to
            ''' pLinesRead at the end even when parsing fails or throws, and the reader relies on
            ''' that value.
            ''' </summary>
            Friend Sub New(ByRef TextLines As String(), StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim currFileLine As Integer = 0
                Try
                    ' Versionen Prüfen
                    Select Case ValisVersion.ToUpper
                        ' Only these three versions are parsed. Any other version is reported, and
                        ' Exit Try skips the parsing, so pLinesRead stays 0.
                        Case "VALIS4.2.1"
                            'ok
                        Case "VALIS4.4.1"
                            ' ok
                        Case "VALIS5.1.1"
                            'ok
                        Case Else
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                            Exit Try
                    End Select
                    ' The block starts out valid, and each failed check below clears the flag
                    ' again.
                    pIsValid = True
                    Dim firstCodeLine As String = TextLines(StartIndex)
                    ' A block may only start at a non-blank line that is neither a comment nor
                    ' tab-indented. Otherwise no line is used and only the key check at the end
                    ' decides.
                    If Not String.IsNullOrWhiteSpace(firstCodeLine) AndAlso Not firstCodeLine.StartsWith("#") AndAlso Not firstCodeLine.StartsWith(vbTab) Then
                        ' keine Kommentarzeile, keine Tab-Zeile
                        Dim HasContent As Boolean = True
                        If HasContent Then
                            Dim vals As String() = firstCodeLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            ' The key line must hold exactly one value after splitting on tabs:
                            ' "ABC" becomes the key, while "ABC\tX" rejects the block.
                            If vals.GetUpperBound(0) = 0 Then
                                Me.Key = vals(0).Trim
                                Me.DataStringLines.Add(firstCodeLine)
                            Else
                                HasContent = False
                                pIsValid = False
                            End If
                            ' The key line is counted even when it is rejected, so the reader's
                            ' position still moves past it.
                            currFileLine += 1
                        End If
                        ' A key line that is the last line of the file has no type line after it,
                        ' and the block is rejected.
                        If HasContent AndAlso StartIndex + currFileLine >= TextLines.Count Then
                            HasContent = False
                            pIsValid = False
                        End If
                        If HasContent Then
                            Dim secondCodeLine As String = TextLines(StartIndex + currFileLine)
                            ' The type line must be indented with a tab, unlike the key line.
                            If Not String.IsNullOrWhiteSpace(secondCodeLine) AndAlso Not secondCodeLine.StartsWith("#") AndAlso secondCodeLine.StartsWith(vbTab) Then
                                Dim vals As String() = secondCodeLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                ' Because empty entries are removed, the leading tab adds no empty
                                ' value: "\tLINE\t5" splits into {"LINE","5"}, giving pObjectType
                                ' "LINE" and pNumber 5.
                                If vals.GetUpperBound(0) = 1 Then
                                    pObjectType = vals(0).Trim
                                    pNumber = Val(vals(1))
                                    Me.DataStringLines.Add(secondCodeLine)
                                Else
                                    HasContent = False
                                    pIsValid = False
                                End If
                            Else
                                HasContent = False
                                pIsValid = False
                            End If
                            ' The type line is counted even if it was rejected, so a failed block
                            ' reports two lines used.
                            currFileLine += 1
                        End If
                        ' Attribute lines are optional; a block whose type line is the last line
                        ' of the file stays valid with just two lines.
                        If HasContent AndAlso StartIndex + currFileLine < TextLines.Count Then
                            ' For 4.2.1 and 4.4.1 each attribute line must hold exactly two
                            ' tab-separated values, while for 5.1.1 it must hold at least three.
                            If ValisVersion.ToUpper = "VALIS4.2.1" Then
                                ' The loop ends at the first line that does not fit. That line is
                                ' not counted, so it becomes the start of the next block.
                                Do While HasContent
                                    Dim currLine As String = TextLines(StartIndex + currFileLine)
                                    If Not String.IsNullOrWhiteSpace(currLine) AndAlso Not currLine.StartsWith("#") AndAlso currLine.StartsWith(vbTab) Then
                                        Dim vals As String() = currLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        If vals.GetUpperBound(0) = 1 Then
                                            Me.DataStringLines.Add(currLine)
                                        Else
                                            HasContent = False
                                        End If
                                    Else
                                        HasContent = False
                                    End If
                                    If HasContent Then currFileLine += 1
                                    ' Stops when the block reaches the end of the array, so the
                                    ' index is never read past the last line.
                                    If StartIndex + currFileLine >= TextLines.Count Then
                                        Exit Do
                                    End If
                                Loop
                            ElseIf ValisVersion.ToUpper = "VALIS4.4.1" Then
                                Do While HasContent
                                    Dim currLine As String = TextLines(StartIndex + currFileLine)
                                    If Not String.IsNullOrWhiteSpace(currLine) AndAlso Not currLine.StartsWith("#") AndAlso currLine.StartsWith(vbTab) Then
                                        Dim vals As String() = currLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        If vals.GetUpperBound(0) = 1 Then
                                            Me.DataStringLines.Add(currLine)
                                        Else
                                            HasContent = False
                                        End If
                                    Else
                                        HasContent = False
                                    End If
                                    If HasContent Then currFileLine += 1
                                    If StartIndex + currFileLine >= TextLines.Count Then
                                        Exit Do
                                    End If
                                Loop
                            ElseIf ValisVersion.ToUpper = "VALIS5.1.1" Then
                                Do While HasContent
                                    Dim currLine As String = TextLines(StartIndex + currFileLine)
                                    If Not String.IsNullOrWhiteSpace(currLine) AndAlso Not currLine.StartsWith("#") AndAlso currLine.StartsWith(vbTab) Then
                                        Dim vals As String() = currLine.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        ' Version 5.1.1 attribute lines carry at least three
                                        ' values, for example "\tA\tB\tC".
                                        If vals.GetUpperBound(0) >= 2 Then
                                            Me.DataStringLines.Add(currLine)
                                        Else
                                            HasContent = False
                                        End If
                                    Else
                                        HasContent = False
                                    End If
                                    If HasContent Then currFileLine += 1
                                    If StartIndex + currFileLine >= TextLines.Count Then
                                        Exit Do
                                    End If
                                Loop
                            End If
                        End If
                    End If
                    ' Even a block that passed every structural check is only valid with a
                    ' non-blank key.
                    pIsValid = pIsValid AndAlso Not String.IsNullOrWhiteSpace(Me.KeyAsStr)
                Catch ex As Exception
                    ' The message gives the block's start index, which counts only the lines left
                    ' after blank lines were removed.
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error importing  " & Me.pParentTypeStr & " Line " & StartIndex.ToString, ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End Try
                pLinesRead = currFileLine
            End Sub

            ''' <summary>
            ''' Shows the key under the name Code in the property grid's EnvSettingItem category.
            ''' </summary>
            <Category("EnvSettingItem")>
            Public ReadOnly Property Code As String
                Get
                    Return KeyAsStr
                End Get
            End Property

        End Class

    End Class

    '###################################################################################################################
    Public Class EnvSettingsFileItem_BLATTSCHNITTTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Used both as the reported FileType and as the CallingTypeStr passed to each Item.
        ''' </summary>
        Private pFileType As String = "BLATTSCHNITTTABELLE"

        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        ''' <summary>
        ''' Reads a .BLS file as a version line followed by fixed pairs of lines. Each pair is a key
        ''' line and a data line, and a failing pair is reported without stopping the read.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            Dim returnValue As Boolean = False
            If Me.isValid Then
                If refresh = True OrElse pContentItems Is Nothing Then
                    pContentItems = New Generic.Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    Dim content As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute)
                    Dim contentLines As String() = content.Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    ' The first non-empty line is taken as the version without checking its
                    ' prefix; whether it is supported is decided inside Item.
                    If contentLines.Length > 0 Then pValisVersion = contentLines(0).Trim
                    For i As Integer = 1 To contentLines.GetUpperBound(0) - 1 Step 2
                        Try
                            Dim newItem As New Item(contentLines, i, pValisVersion, pFileType)
                            If newItem IsNot Nothing Then
                                ' Dictionary.Add throws on a duplicate key; the Catch below
                                ' reports it and the loop goes on with the next pair.
                                pContentItems.Add(newItem.KeyAsStr, newItem) ' einfach hinzufügen
                            End If
                        Catch ex As Exception
                            ' Unlike the .TAT reader, an error here affects only this pair.
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & Me.FileType & "'.", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        End Try
                    Next
                End If
                ' True only when at least one pair was loaded.
                returnValue = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            End If
            Return returnValue
        End Function

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' Decides on a case-insensitive ".BLS" extension and on the file existing.
        ''' </summary>
        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim returnValue As Boolean = False
            If FullFileName.ToUpper.EndsWith(".BLS") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    returnValue = True
                End If
            End If
            Return returnValue
        End Function

        ''' <summary>
        ''' One pair of lines: a key line and a data line with exactly seven tab-separated values.
        ''' </summary>
        Friend Class Item
            Inherits EnvSettingsFileItem_SubItem

            Private pColor As Integer
            Private pBeschriftungsCode As String
            Private pSperrung As Double
            Private pRotation As Double
            Private pDX As Double
            Private pDY As Double
            Private pBasepointType As Integer

            ''' <summary>
            ''' Only VALIS4.2.1 is parsed. Other versions are reported and the constructor returns
            ''' with its fields left at their defaults.
            ''' </summary>
            Friend Sub New(ByRef TextLines As String(), StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Select Case ValisVersion.ToUpper
                    Case "VALIS4.2.1"
                    Case Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        Exit Sub
                End Select

                ValisVersion = ValisVersion.Trim
                ' The trimmed first line of the pair is the key, and both raw lines are kept in
                ' DataStringLines.
                Me.Key = TextLines(StartIndex).Trim
                Me.DataStringLines.Add(TextLines(StartIndex + 0))
                Me.DataStringLines.Add(TextLines(StartIndex + 1))
                Dim vals As String() = TextLines(StartIndex + 1).Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                ' Any count other than seven throws. The loader catches the exception, so the pair
                ' is reported and skipped. The index in the message is that of the data line after
                ' blank lines were removed.
                If vals.GetLength(0) <> 7 Then
                    Throw New Exception("ungültiger Syntax in Zeile " & (StartIndex + 1).ToString)
                Else
                    ' Val always reads "." as the decimal point and stops at the first character
                    ' it cannot use, which is why commas are replaced below: "1,5" becomes "1.5"
                    ' and gives 1.5, whereas without the replacement it would give 1.
                    pColor = Val(vals(0))
                    pBeschriftungsCode = vals(1).Trim
                    pSperrung = Val(vals(2).Replace(",", "."))
                    pRotation = Val(vals(3).Replace(",", "."))
                    pDX = Val(vals(4).Replace(",", "."))
                    pDY = Val(vals(5).Replace(",", "."))
                    ' Stored as a plain integer; VA_BasePointTypeConverter turns it into a label
                    ' for display.
                    pBasepointType = Val(vals(6))
                End If
            End Sub

            <Category("EnvSettingItem")>
            Public ReadOnly Property Color As Integer
                Get
                    Return pColor
                End Get
            End Property

            <Category("EnvSettingItem")>
            Public ReadOnly Property BeschriftungsCode As String
                Get
                    Return pBeschriftungsCode
                End Get
            End Property

            <Category("EnvSettingItem")>
            Public ReadOnly Property Sperrung As Double
                Get
                    Return pSperrung
                End Get
            End Property

            <Category("EnvSettingItem")>
            Public ReadOnly Property Rotation As Double
                Get
                    Return pRotation
                End Get
            End Property

            <Category("EnvSettingItem")>
            Public ReadOnly Property DX As Double
                Get
                    Return pDX
                End Get
            End Property

            <Category("EnvSettingItem")>
            Public ReadOnly Property DY As Double
                Get
                    Return pDY
                End Get
            End Property

            ''' <summary>
            ''' The converter shows the stored number as one of five labels in the property grid.
            ''' </summary>
            <Category("EnvSettingItem"), TypeConverterAttribute(GetType(VA_BasePointTypeConverter))>
            Public ReadOnly Property BasepointType As Integer
                Get
                    Return pBasepointType
                End Get
            End Property
            ''' <summary>
            ''' Maps the base point numbers 0 to 4 to display labels and back for a property grid
            ''' drop-down.
            ''' </summary>
            Public Class VA_BasePointTypeConverter : Inherits Int32Converter

                ''' <summary>
                ''' These two arrays are parallel: the same index links a number to its label, so
                ''' both must keep the same order and length.
                ''' </summary>
                Private pValuesToUse() As Integer = {0, 1, 2, 3, 4}
                Private pValuesToShow() As String = {"links-unten", "rechts-unten", "links-oben", "rechts-oben", "zentrum"}

                Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                    Return True
                End Function
                ''' <summary>
                ''' Exclusive means only the listed values can be picked, and no free text can be
                ''' typed in.
                ''' </summary>
                Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                    Return True
                End Function

                ''' <summary>
                ''' The list offers the numbers, and ConvertTo turns each one into its label for
                ''' display.
                ''' </summary>
                Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
                    Return New TypeConverter.StandardValuesCollection(pValuesToUse)
                End Function

                ''' <summary>
                ''' Looks up the label text and returns its number: "rechts-oben" gives 3. Text that
                ''' matches no label gives 0, the first value.
                ''' </summary>
                Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                    Dim returnValue As Integer = pValuesToUse(0)
                    Dim hasEntry As Boolean = False
                    For i As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        If pValuesToShow(i) = CStr(value) Then
                            returnValue = pValuesToUse(i)
                            hasEntry = True
                            Exit For
                        End If
                    Next
                    Return returnValue
                End Function
                ''' <summary>
                ''' Returns the label for a number whatever destinationType asks for: 4 gives
                ''' "zentrum". A number outside 0 to 4 gives the first label.
                ''' </summary>
                Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                    Dim returnValue As String = pValuesToShow(0)
                    Dim hasEntry As Boolean = False
                    For i As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        If pValuesToUse(i) = Val(value) Then
                            returnValue = pValuesToShow(i)
                            hasEntry = True
                            Exit For
                        End If
                    Next
                    Return returnValue
                End Function
            End Class

        End Class

    End Class

    '###################################################################################################################
    Public Class EnvSettingsFileItem_FEDERNTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Used both as the reported FileType and as the CallingTypeStr passed to each Item.
        ''' </summary>
        Private pFileType As String = "FEDERN"

        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)

        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' Reads a .FED file as sections: a header line sets BereichsTypNow, and the lines after it
        ''' are parsed according to that section until the next header. The header lines themselves
        ''' never become items.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            Dim returnValue As Boolean = False
            If Me.isValid Then
                If refresh = True OrElse pContentItems Is Nothing Then
                    pContentItems = New Generic.Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    Dim content As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute)
                    Dim contentLines As String() = content.Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    If contentLines(0).StartsWith("VALIS") Then
                        Me.pValisVersion = contentLines(0).Trim
                        Dim currFileLine As Integer = 1
                        Dim BereichsTypNow As String = ""
                        ' Each line is handled on its own, and an error on one line does not stop
                        ' the read.
                        Do While currFileLine <= contentLines.GetUpperBound(0)
                            Try
                                ' Headers are matched in upper case, so their spelling in the file
                                ' may be in any case.
                                Dim testTT As String = contentLines(currFileLine).ToUpper
                                ' GRAFIKFEDERNBEREICH has to be tested before GRAFIKFEDERN,
                                ' because the shorter name is a prefix of the longer one; in the
                                ' other order range headers would open a plain GRAFIKFEDERN
                                ' section.
                                If testTT.StartsWith("GRAFIKFEDERNBEREICH") Then
                                    BereichsTypNow = "GRAFIKFEDERNBEREICH"
                                ElseIf testTT.StartsWith("GRAFIKFEDERN") Then
                                    BereichsTypNow = "GRAFIKFEDERN"
                                ElseIf testTT.StartsWith("TEXTFEDERNBEREICH") Then
                                    BereichsTypNow = "TEXTFEDERNBEREICH"
                                Else
                                    If BereichsTypNow = "GRAFIKFEDERN" Then ' eigentlicher Inhalt
                                        ' der Key und das erste Element stehen in der selben Zeile
                                        Dim newItem As New Item(contentLines, currFileLine, pValisVersion, pFileType)
                                        If newItem IsNot Nothing AndAlso newItem.IsValid Then
                                            ' A duplicate key makes Add throw; the Catch below
                                            ' reports the line and reading goes on.
                                            pContentItems.Add(newItem.KeyAsStr, newItem)
                                        End If
                                    ElseIf BereichsTypNow = "GRAFIKFEDERNBEREICH" Then
                                        ' Bereich muassig aufzaehlung
                                        Dim tmpStr As String = contentLines(currFileLine)
                                        Dim vals As String() = tmpStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        ' A range line holds a start number, an end number and a
                                        ' colour number. "10\t12\t5" creates items 10, 11 and 12,
                                        ' each with colour 5.
                                        If vals.GetUpperBound(0) >= 2 Then ' 3 werte haben wir zu erwarten
                                            Dim startVal As Integer = Val(vals(0))
                                            Dim endeVal As Integer = Val(vals(1))
                                            ' The start must be positive and the end must not be
                                            ' lower than the start; otherwise the line is skipped
                                            ' without a message.
                                            If startVal > 0 AndAlso endeVal >= startVal Then
                                                For bereichsIDcount As Integer = startVal To endeVal
                                                    Dim bereichItem As New Item(bereichsIDcount, tmpStr, Me.pValisVersion, pFileType)
                                                    If bereichItem IsNot Nothing AndAlso bereichItem.IsValid Then
                                                        pContentItems.Add(bereichItem.KeyAsStr, bereichItem)
                                                    End If
                                                Next
                                            End If
                                        End If
                                    ElseIf BereichsTypNow = "TEXTFEDERNBEREICH" Then
                                        ' Bereich muessig aufzaehlung
                                    End If
                                End If
                            Catch ex As Exception
                                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & Me.FileType & "'.", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                            End Try
                            ' Always advances by one line, including after an error, so every line
                            ' is seen once.
                            currFileLine += 1
                        Loop
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & Me.FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & Me.FileNameRelative & vbCrLf & Me.FileNameAbsolute, Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        ' Marks the item invalid so that later calls return False without reading
                        ' the file again.
                        Me.isValid = False
                    End If
                End If
                returnValue = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            End If
            Return returnValue
        End Function

        ''' <summary>
        ''' Unlike the other readers, this also reads the whole file and requires, in upper case,
        ''' GRAFIKFEDERN or TEXTFEDERN somewhere in it.
        ''' </summary>
        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim returnValue As Boolean = False
            If FullFileName.ToUpper.EndsWith(".FED") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    Dim content As String = My.Computer.FileSystem.ReadAllText(FullFileName).ToUpper              ' kompletten Text einlesen
                    If content.Contains("GRAFIKFEDERN") OrElse content.Contains("TEXTFEDERN") Then ' Key check
                        returnValue = True
                    End If
                End If
            End If
            Return returnValue
        End Function

        Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            ''' <summary>
            ''' Starting at -1 keeps an item that never parsed a colour invalid, because validity
            ''' needs a colour above 0.
            ''' </summary>
            Private pColor As Integer = -1
            Private pColorName As String = ""

            ''' <summary>
            ''' Parses one line of a GRAFIKFEDERN section: a positive key and a colour number,
            ''' separated by a tab.
            ''' </summary>
            Friend Sub New(ByRef TextLines As String(), StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Select Case ValisVersion.ToUpper
                    Case "VALIS4.2.1"
                    Case Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        Exit Sub
                End Select

                Dim DataString As String = TextLines(StartIndex)
                If Not DataString.StartsWith("#") Then
                    ' kein Kommentarzeile
                    Dim splitStr As String() = DataString.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    ' Exactly two values, the first of them positive: "3\t7" gives key 3 and
                    ' colour 7.
                    If splitStr.GetUpperBound(0) = 1 AndAlso Val(splitStr(0)) > 0 Then
                        Me.Key = CInt(Val(splitStr(0)))
                        ' Quotes are removed and commas turned into points before Val, so "\"7\""
                        ' gives 7.
                        pColor = Val(splitStr(1).Trim.Replace("""", "").Replace(",", "."))
                        Me.DataStringLines.Add(DataString)
                        ' The entry is valid only with a positive colour number.
                        pIsValid = pColor > 0
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Builds one entry of a range line. The key comes from FederID, the colour from the
            ''' third value, and an optional fourth value becomes the colour name.
            ''' </summary>
            Friend Sub New(FederID As Integer, ByRef TextLine As String, ValisVersion As String, CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Select Case ValisVersion.ToUpper
                    Case "VALIS4.2.1"
                    Case Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        Exit Sub
                End Select

                Dim DataString As String = TextLine
                If Not DataString.StartsWith("#") Then
                    ' kein Kommentarzeile
                    Dim splitStr As String() = DataString.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    ' The range line itself must hold at least three values and start with a
                    ' positive number, the same check the loader made.
                    If splitStr.GetUpperBound(0) >= 2 AndAlso Val(splitStr(0)) > 0 Then
                        Me.Key = FederID
                        pColor = Val(splitStr(2).Trim.Replace("""", "").Replace(",", "."))
                        If splitStr.GetUpperBound(0) >= 3 Then pColorName = splitStr(3).Replace("/*", "").Trim()
                        Me.DataStringLines.Add(DataString)
                        pIsValid = pColor > 0
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Shows the key as an integer under the name Code in the property grid.
            ''' </summary>
            <Category("EnvSettingItem")>
            Public ReadOnly Property Code As Integer
                Get
                    Return KeyAsInt
                End Get
            End Property

            <Category("EnvSettingItem")>
            Public ReadOnly Property FarbNummer As Integer
                Get
                    Return pColor
                End Get
            End Property
            <Category("EnvSettingItem")>
            Public ReadOnly Property ColorName As String
                Get
                    Return pColorName
                End Get
            End Property

            ''' <summary>
            ''' Starts from a ByLayer colour. If getFARBE finds an entry for pColor, that entry's
            ''' own getAsCadColor is returned; otherwise the missing colour number is reported and
            ''' ByLayer is kept.
            ''' </summary>
            Public Function getAsCadColor() As Teigha.Colors.Color
                Dim returnValue As Teigha.Colors.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByLayer, 256)
                Dim col As EnvSettingsFileItem_FARBENTAB.Item = getFARBE(pColor)
                If col IsNot Nothing Then returnValue = col.getAsCadColor
                If col Is Nothing Then
                    ' Farbe nicht deffiniert, muss global behandelt werden
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Color not found in FEDERN '" & pColor & "'", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If
                Return returnValue
            End Function

        End Class

    End Class

    '###################################################################################################################
    Partial Public Class EnvSettingsFileItem_FARBENTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Used both as the reported FileType and as the CallingTypeStr passed to each Item.
        ''' </summary>
        Private pFileType As String = "FARBENTABELLE"

        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property
        ''' <summary>
        ''' Reads a .FAR file in which each line after the version line is handed on its own to
        ''' Item. Items that are not valid are dropped, and a duplicate key makes Add throw, which
        ''' is reported while reading goes on.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            Dim returnValue As Boolean = False
            If Me.isValid Then
                If refresh = True OrElse pContentItems Is Nothing Then
                    pContentItems = New Generic.Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    Dim content As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute)
                    Dim contentLines As String() = content.Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    ' An empty file or a first line without the VALIS prefix is reported, and the
                    ' item is marked invalid.
                    If contentLines.Length > 0 AndAlso contentLines(0).StartsWith("VALIS") Then
                        pValisVersion = contentLines(0).Trim
                        Dim currFileLine As Integer = 1
                        Dim BereichsTypNow As String = ""
                        Do While currFileLine <= contentLines.GetUpperBound(0)
                            Try
                                Dim newItem As New Item(contentLines, currFileLine, pValisVersion, pFileType)
                                If newItem IsNot Nothing AndAlso newItem.IsValid Then
                                    Me.pContentItems.Add(newItem.KeyAsStr, newItem)
                                End If
                            Catch ex As Exception
                                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & Me.FileType & "'.", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                            End Try
                            currFileLine += 1
                        Loop
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & Me.FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & Me.FileNameRelative & vbCrLf & Me.FileNameAbsolute, Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        Me.isValid = False
                    End If
                End If
                ' True only when at least one colour entry was loaded.
                returnValue = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            End If
            Return returnValue
        End Function

        ''' <summary>
        ''' Decides on a case-insensitive ".FAR" extension and on the file existing.
        ''' </summary>
        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim returnValue As Boolean = False
            If FullFileName.ToUpper.EndsWith(".FAR") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    returnValue = True
                End If
            End If
            Return returnValue
        End Function

        Partial Public Class Item
            Inherits EnvSettingsFileItem_SubItem

        End Class
    End Class

End Class
