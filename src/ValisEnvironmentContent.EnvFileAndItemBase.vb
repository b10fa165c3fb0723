' Loads a tab-separated environment file into a sorted table of setting entries. Values starting
' with "../" are resolved into typed file entries, found by reflection over the direct subclasses
' of EnvSettingFileItem. The shared lookup functions scan the table of the shared environment
' object for items by code, and each one only runs once initEnvironment has returned True. Helper
' functions turn environment values into Teigha colours, line weights, scales and block
' definitions inside a caller's transaction. Every entry can place itself in a WinForms TreeView,
' and file entries are asked for their sub-items through getContentFromFile when they are added
' there.
Imports System.IO
Imports System.Reflection
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Imports Cad = Teigha.DatabaseServices   'Alias: Kurzform von Acad

Partial Public Class ValisEnvironmentContent

    ''' <summary>
    ''' Path of the environment file; it stays empty when isValidEnvFile rejects the file in the
    ''' constructor.
    ''' </summary>
    Private pContentFileName As String = ""

    ''' <summary>
    ''' Walks every setting whose exact runtime type is EnvSettingsFileItem_FEDERNTAB (subclasses do
    ''' not match) and skips invalid settings and items. It returns the first valid item whose Code
    ''' equals CODE, in the key order of the sorted content. It returns Nothing when no item matches
    ''' or initEnvironment fails.
    ''' </summary>
    Public Shared Function getFEDER(ByVal CODE As Integer) As EnvSettingsFileItem_FEDERNTAB.Item
        Dim result As EnvSettingsFileItem_FEDERNTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each Setting As EnvSettingItem In pValisEnvContent.Content.Values
                If Setting.GetType.Equals(GetType(EnvSettingsFileItem_FEDERNTAB)) Then
                    If Setting.isValid Then
                        For Each FederItem As EnvSettingsFileItem_FEDERNTAB.Item In CType(Setting, EnvSettingsFileItem_FEDERNTAB).pContentItems.Values
                            If FederItem IsNot Nothing AndAlso FederItem.IsValid Then
                                If FederItem.Code = CODE Then result = FederItem
                            End If
                            ' Leaves the item loop as soon as a match is set, so a later item with
                            ' the same code never replaces the first one.
                            If result IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If result IsNot Nothing Then Exit For
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same scan as getFEDER, but over EnvSettingsFileItem_FARBENTAB settings: the first valid item
    ''' with a matching integer code wins, and Nothing means no match or no environment.
    ''' </summary>
    Public Shared Function getFARBE(ByVal CODE As Integer) As EnvSettingsFileItem_FARBENTAB.Item
        Dim result As EnvSettingsFileItem_FARBENTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each Setting As EnvSettingItem In pValisEnvContent.Content.Values
                If Setting.GetType.Equals(GetType(EnvSettingsFileItem_FARBENTAB)) Then
                    If Setting.isValid Then
                        For Each FarbItem As EnvSettingsFileItem_FARBENTAB.Item In CType(Setting, EnvSettingsFileItem_FARBENTAB).pContentItems.Values
                            If FarbItem IsNot Nothing AndAlso FarbItem.IsValid Then
                                If FarbItem.Code = CODE Then result = FarbItem
                            End If
                            If result IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If result IsNot Nothing Then Exit For
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same scan pattern with a string code over EnvSettingsFileItem_TEXTGROESSENTAB settings; the
    ''' codes are compared with the plain "=" operator.
    ''' </summary>
    Public Shared Function getTEXTGROESSE(ByVal CODE As String) As EnvSettingsFileItem_TEXTGROESSENTAB.Item
        Dim result As EnvSettingsFileItem_TEXTGROESSENTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each Setting As EnvSettingItem In pValisEnvContent.Content.Values
                If Setting.GetType.Equals(GetType(EnvSettingsFileItem_TEXTGROESSENTAB)) Then
                    If Setting.isValid Then
                        For Each TextItem As EnvSettingsFileItem_TEXTGROESSENTAB.Item In CType(Setting, EnvSettingsFileItem_TEXTGROESSENTAB).pContentItems.Values
                            If TextItem IsNot Nothing AndAlso TextItem.IsValid Then
                                If TextItem.Code = CODE Then result = TextItem
                            End If
                            If result IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If result IsNot Nothing Then Exit For
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Like the other lookups, but an item must also accept the plot scale through isScaleValid.
    ''' Two symbols may therefore share a code when their scale lists differ, and the first one that
    ''' accepts ScaleCodeStr is returned.
    ''' </summary>
    Public Shared Function getSYMBOL(ByVal CODE As String, ByVal ScaleCodeStr As String) As EnvSettingsFileItem_SYMBOLTAB.Item
        Dim result As EnvSettingsFileItem_SYMBOLTAB.Item = Nothing
        If initEnvironment(False, False, False) Then
            For Each Setting As EnvSettingItem In pValisEnvContent.Content.Values
                If Setting.GetType.Equals(GetType(EnvSettingsFileItem_SYMBOLTAB)) Then
                    If Setting.isValid Then
                        For Each SymbolItem As EnvSettingsFileItem_SYMBOLTAB.Item In CType(Setting, EnvSettingsFileItem_SYMBOLTAB).pContentItems.Values
                            If SymbolItem IsNot Nothing AndAlso SymbolItem.IsValid Then
                                If SymbolItem.Code = CODE AndAlso isScaleValid(ScaleCodeStr, SymbolItem.ScaleCode) Then result = SymbolItem
                            End If
                            If result IsNot Nothing Then Exit For
                        Next
                    End If
                End If
                If result IsNot Nothing Then Exit For
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Decides whether a symbol definition's scale field covers the plot scale. Tabs become spaces,
    ''' and the field is upper-cased and trimmed. "ALLE" accepts every scale; otherwise the field
    ''' must equal the plot scale or contain it as one space-separated word. Example: field
    ''' "500&lt;TAB&gt;1000" with plot scale "1000" gives the words {"500","1000"} and returns True.
    ''' PlotScale is upper-cased but not trimmed, so surrounding blanks in it prevent a match.
    ''' </summary>
    Private Shared Function isScaleValid(ByVal PlotScale As String, ByVal SymbolDefScale As String) As Boolean
        Dim result As Boolean = False
        Dim ScaleStr As String = SymbolDefScale.Replace(vbTab, " ").ToUpper.Trim
        If ScaleStr = "ALLE" Then
            result = True
        ElseIf ScaleStr = PlotScale.ToUpper Then
            result = True
        ElseIf ScaleStr.Contains(" ") Then
            Dim ScaleParts As String() = ScaleStr.Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            For Each ScalePart As String In ScaleParts
                If ScalePart = PlotScale.ToUpper Then
                    result = True
                    Exit For
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Parses the environment file line by line. Blank lines and lines starting with "#" are
    ''' skipped. Otherwise the first tab-separated field is the name and the second, if present, is
    ''' the value. When validation fails, pContent stays Nothing and isValid reports False.
    ''' </summary>
    Friend Sub New(ByVal EnvFileName As String)
        If isValidEnvFile(EnvFileName) Then
            pContentFileName = EnvFileName
            pContent = New SortedList(Of String, EnvSettingItem)
            ' Base folder is the parent of the environment file's directory; createFileItem
            ' resolves "../" references against it.
            Dim BaseFolder As String = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.GetFileInfo(EnvFileName).DirectoryName, "..\")
            Dim FileContent As String = My.Computer.FileSystem.ReadAllText(EnvFileName)
            ' Carriage returns are removed before splitting on line feeds, so files with CRLF and
            ' LF line endings parse the same way.
            Dim FileLines As String() = FileContent.Replace(vbCr, "").Split(vbLf.ToCharArray)
            Dim LineNo As Integer = 0
            For Each LineStr As String In FileLines
                LineNo += 1
                ' The Try is per line: a failing line is reported with its number as MsgTypes.Die
                ' and parsing continues with the next line. A plain setting whose uppercase
                ' Name|||Value key already exists makes Add throw and ends up here.
                Try
                    If String.IsNullOrWhiteSpace(LineStr) OrElse LineStr.StartsWith("#") Then
                    Else
                        ' Empty entries are dropped, so several tabs between the name and the
                        ' value count as one separator.
                        Dim Parts As String() = LineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                        Dim SettingName As String = Parts(0).Trim
                        Dim SettingValue As String = ""
                        If Not Parts.GetUpperBound(0) < 1 Then SettingValue = Parts(1).Trim
                        If SettingValue.StartsWith("../") Then
                            Dim isPathValid As Boolean = True
                            ' A value containing ":/" is accepted only when the folder of the
                            ' path, with ":/" turned into "/" and combined with the environment
                            ' file's directory, exists. In that case the value keeps the
                            ' replacement; otherwise the entry is stored as unknown.
                            If SettingValue.Contains(":/") Then
                                isPathValid = False
                                Dim CheckPath As String = SettingValue.Replace(":/", "/")
                                If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.GetFileInfo(My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.GetFileInfo(EnvFileName).DirectoryName, CheckPath)).DirectoryName) Then
                                    SettingValue = SettingValue.Replace(":/", "/")
                                    isPathValid = True
                                End If
                            End If
                            If isPathValid Then
                                Dim FileItems As List(Of EnvSettingFileItem) = EnvSettingFileItem.createFileItem(SettingName, SettingValue, BaseFolder)
                                If FileItems IsNot Nothing AndAlso FileItems.Count > 0 Then
                                    For Each FileItem As EnvSettingItem In FileItems
                                        ' Several files can match one reference. When two items
                                        ' get the same key, the first one is kept and later ones
                                        ' only produce a warning.
                                        If pContent.ContainsKey(FileItem.Key) Then
                                            TORTERIOMessaging.MessageAdd2("Doppelter Eintrag bei Dateiname: '" & FileItem.Key & "'", Nothing, MsgTypes.Warning, False, Nothing)
                                        Else
                                            pContent.Add(FileItem.Key, FileItem)
                                        End If
                                    Next
                                Else
                                    ' No matching file or no recognised file type: the value is
                                    ' still kept as an unknown file entry, so it stays visible in
                                    ' the content.
                                    Dim UnknownItem As EnvSettingFileItem = New EnvSettingsFileItem_unknown(SettingName, SettingValue)
                                    pContent.Add(UnknownItem.Key, UnknownItem)
                                End If
                            Else
                                Dim UnknownItem As EnvSettingFileItem = New EnvSettingsFileItem_unknown(SettingName, SettingValue)
                                pContent.Add(UnknownItem.Key, UnknownItem)
                            End If
                        Else
                            Dim NewItem As New EnvSettingItem(SettingName, SettingValue)
                            pContent.Add(NewItem.Key, NewItem)
                        End If
                    End If
                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd2("Fehler in Zeile '" & LineNo.ToString & "' beim Einlesen von '" & EnvFileName & "'", Nothing, MsgTypes.Die, False, Nothing)
                End Try
            Next
        Else
            TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen von '" & EnvFileName & "', Dateiname inkorrekt oder existiert nicht", Nothing, MsgTypes.Die, False, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Path the content was loaded from, or an empty string if the file was rejected.
    ''' </summary>
    Friend ReadOnly Property ContentFileName() As String
        Get
            Return pContentFileName
        End Get
    End Property

    ''' <summary>
    ''' Entries keyed by their uppercase Key, so the SortedList keeps them in case-insensitive
    ''' alphabetical order.
    ''' </summary>
    Friend ReadOnly Property Content() As SortedList(Of String, EnvSettingItem)
        Get
            Return pContent
        End Get
    End Property

    ''' <summary>
    ''' True only when at least one line produced an entry.
    ''' </summary>
    Friend ReadOnly Property isValid() As Boolean
        Get
            Return Content IsNot Nothing AndAlso Content.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Reads the whole file in upper case and accepts it when the texts LAYERTABELLE and PROJEKTION
    ''' both appear anywhere in it. A missing file and a file without these texts each raise their
    ''' own MsgTypes.Die message.
    ''' </summary>
    Friend Shared Function isValidEnvFile(ByVal EnvFileName As String) As Boolean
        Dim result As Boolean = False
        If My.Computer.FileSystem.FileExists(EnvFileName) Then
            Dim FileContent As String = My.Computer.FileSystem.ReadAllText(EnvFileName).ToUpper
            If FileContent.Contains("LAYERTABELLE") AndAlso FileContent.Contains("PROJEKTION") Then
                result = True
            Else
                TORTERIOMessaging.MessageAdd2("Angegebene Datei ist keine gülte Environment-Datei '" & EnvFileName & "'.", Nothing, MsgTypes.Die, False, Nothing)
            End If
        Else
            TORTERIOMessaging.MessageAdd2("Environment-Datei existiert nicht '" & EnvFileName & "'.", Nothing, MsgTypes.Die, False, Nothing)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Finds the files a relative reference points to. Slashes become backslashes, the last segment
    ''' is the file name, and a leading "..\" is dropped from the folder part because BasePath
    ''' already points one level up. Only the top level of the folder is searched, for name.*.
    ''' Example: "../TABELLEN/TEXTGROESSENTAB" searches BasePath\TABELLEN for "TEXTGROESSENTAB.*".
    ''' </summary>
    Private Shared Function getFiles(ByVal BasePath As String, ByVal FileNameRelative As String) As List(Of String)
        Dim result As List(Of String) = Nothing
        Try
            Dim SearchOpt As FileIO.SearchOption = FileIO.SearchOption.SearchTopLevelOnly
            Dim SearchSubDirs As Boolean = False
            Dim PathStr As String = BasePath.Replace("/", "\")
            Dim RelPathStr As String = FileNameRelative.Replace("/", "\")
            Dim FileName As String = RelPathStr.Split(New Char() {"\"c}).Last
            Dim SubPathStr As String = Left(RelPathStr, RelPathStr.Length - FileName.Length)
            If RelPathStr.StartsWith("..\") Then SubPathStr = Mid(SubPathStr, 4)
            PathStr = My.Computer.FileSystem.CombinePath(PathStr, SubPathStr)
            Dim Wildcards As String() = New String() {FileName & ".*"}
            Dim FoundFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(PathStr, SearchOpt, Wildcards)
            If FoundFiles IsNot Nothing AndAlso FoundFiles.Count > 0 Then
                For Each FoundFile As String In FoundFiles
                    Dim ExtStr As String = My.Computer.FileSystem.GetFileInfo(FoundFile).Extension.ToUpper
                    ' Files whose extension contains OLD or ORIG are left out of the result.
                    If ExtStr.Contains("OLD") OrElse ExtStr.Contains("ORIG") Then
                    Else
                        If result Is Nothing Then result = New List(Of String)
                        result.Add(FoundFile)
                    End If
                Next
            End If
        Catch ex As Exception
            ' A failed search reports no files; the result is Nothing, never an empty list.
            result = Nothing
        End Try
        Return result
    End Function

    Friend Shared Function ValisRot_to_CadRotRad(ByVal ValisRot As Double) As Double
        Return ValisRot
    End Function

    ''' <summary>
    ''' Each channel is inverted before the colour is built, so R=0 becomes 255 and R=255 becomes 0.
    ''' CByte raises OverflowException for channels outside 0..255.
    ''' </summary>
    Friend Shared Function ValisRGB_to_CadColor(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer) As Teigha.Colors.Color
        Return Teigha.Colors.Color.FromRgb(CByte(255 - R), CByte(255 - G), CByte(255 - B))
    End Function

    ''' <summary>
    ''' Scales the value by 1000 and looks for the first LineWeight enum value, in GetValues order,
    ''' that is at least that large. It then takes the preceding enum value instead if that one is
    ''' strictly closer. Example with neighbouring values 30 and 35: 32 gives 30, 33 gives 35, and a
    ''' tie at 32.5 keeps 35. If no value is large enough, or the lookup throws, ByLineWeightDefault
    ''' is returned.
    ''' </summary>
    Friend Shared Function ValisLW_to_CadLW(ByVal ValisLW As Double) As LineWeight
        Dim result As LineWeight = LineWeight.ByLineWeightDefault
        Try
            Dim LWValue As Double = ValisLW * 1000
            Dim LWNames As String() = [Enum].GetNames(GetType(LineWeight))
            Dim LWValues As Integer() = CType([Enum].GetValues(GetType(LineWeight)), Integer())
            For i As Integer = 0 To LWNames.GetUpperBound(0)
                If LWValues(i) >= LWValue Then
                    result = CType(LWValues(i), LineWeight)
                    If i > 0 Then
                        Dim DiffLower As Double = Math.Abs(LWValues(i - 1) - LWValue)
                        Dim DiffUpper As Double = Math.Abs(LWValues(i) - LWValue)
                        If DiffLower < DiffUpper Then result = CType(LWValues(i - 1), LineWeight)
                    End If
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns the block definition for KeyStr and creates it on first use inside the caller's
    ''' transaction. A non-erased block with the same name is reused as it is, so later changes to
    ''' Lines do not reach an existing definition.
    ''' </summary>
    Friend Shared Function getSymbAsBlockDef(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByVal Code As String, ByVal ScaleCode As String, ByVal KeyStr As String, ByRef Lines As List(Of ValisLine)) As ObjectId
        Dim result As ObjectId = ObjectId.Null
        Dim BlockName As String = getBlockName(KeyStr)
        Dim BlockTab As BlockTable = CType(TrAct.GetObject(AcadDocDB.BlockTableId, OpenMode.ForRead), BlockTable)
        If BlockTab.Has(BlockName) Then result = BlockTab(BlockName)
        If result.IsValid AndAlso Not result.IsErased Then
        Else
            Dim BlockDef As New BlockTableRecord
            BlockDef.Name = BlockName
            ' The block table is opened for read first and only upgraded to write when a new
            ' record must be added.
            If Not BlockTab.IsWriteEnabled Then BlockTab = CType(TrAct.GetObject(AcadDocDB.BlockTableId, OpenMode.ForWrite), BlockTable)
            result = BlockTab.Add(BlockDef)
            TrAct.AddNewlyCreatedDBObject(BlockDef, True)
            For Each VLine As ValisLine In Lines
                ' Each ValisLine becomes an open polyline with zero bulge and zero widths, so it
                ' is drawn with straight segments between the vertices in their given order.
                Dim PLine As New Polyline(VLine.VertexCount)
                For Each Vertex As Double() In VLine.Vertices
                    PLine.AddVertexAt(PLine.NumberOfVertices, New Point2d(Vertex(0), Vertex(1)), 0, 0, 0)
                Next
                ' Wipeout lines are not added to the block. Their polyline was never added to the
                ' database, so it is disposed here.
                If Not VLine.isWipeout Then
                    BlockDef.AppendEntity(PLine)
                    TrAct.AddNewlyCreatedDBObject(PLine, True)
                Else
                    PLine.Dispose()
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Block names are "VALIS_" plus the key with tabs turned into underscores, passed through
    ''' AppConstants.convertToValidName.
    ''' </summary>
    Friend Shared Function getBlockName(ByVal KeyStr As String) As String
        Return AppConstants.convertToValidName("VALIS_" & KeyStr.Replace(vbTab, "_"))
    End Function

    ''' <summary>
    ''' Builds a uniform scale of the numeric value divided by 1000, with a comma accepted as the
    ''' decimal sign. Example: "2,5" becomes 2.5 and then a factor of 0.0025. A zero or unreadable
    ''' value raises a MsgTypes.Die message and falls back to a factor of 1.
    ''' </summary>
    Friend Shared Function getScaleFromScaleCodeStr(ByVal ScaleCodeStr As String) As Scale3d
        Dim result As Scale3d
        Dim ScaleFactor As Double = 1
        Dim ScaleValue As Double = Val(ScaleCodeStr.Replace(",", "."))
        If ScaleValue = 0 Then
            TORTERIOMessaging.MessageAdd2("Invalid ScaleCodeStr '" & ScaleCodeStr & "'.", Nothing, MsgTypes.Die, False, Nothing)
        Else
            ScaleFactor = ScaleValue / 1000
        End If
        result = New Scale3d(ScaleFactor)
        Return result
    End Function

    ''' <summary>
    ''' Plain name/value setting from the environment file; it is the base of the file entries.
    ''' </summary>
    Public Class EnvSettingItem

        Public Name As String   'Attributname
        Public Value As String  'Attributwert

        ''' <summary>
        ''' Plain settings stay invalid unless a caller sets the flag.
        ''' </summary>
        Private pIsValid As Boolean = False

        Public Sub New(ByVal EnvSettingName As String, ByVal EnvSettingValue As String)
            Name = EnvSettingName
            Value = EnvSettingValue
        End Sub


        ''' <summary>
        ''' Uppercase key of name and value joined by "|||". Equal settings that differ only in case
        ''' therefore collide in the content list.
        ''' </summary>
        Friend Overridable ReadOnly Property Key() As String
            Get
                Return (Name & "|||" & Value).ToUpper
            End Get
        End Property
        Friend Overridable ReadOnly Property NodeText() As String
            Get
                Return Name & " = " & Value
            End Get
        End Property

        <System.ComponentModel.ReadOnly(True)> _
        Public Overridable Property isValid() As Boolean
            Get
                Return pIsValid
            End Get
            Set(ByVal Value As Boolean)
                pIsValid = Value
            End Set
        End Property


        ''' <summary>
        ''' Liefert den Namen der Klasse zu Information.
        ''' </summary>
        ''' <value>Kompletter Name der Klasse in der Projektmappe.</value>
        ''' <returns>Wert der aktuell aus Klasse.FullName abgeleitet wird.</returns>
        Public ReadOnly Property ClassName() As String
            Get
                Return [GetType]().FullName
            End Get
        End Property

        ''' <summary>
        ''' Puts the setting under a shared "SETTINGS" root node. A setting whose Name already has a
        ''' node there is not shown a second time.
        ''' </summary>
        Public Overridable Sub addNode(ByRef TreeView As System.Windows.Forms.TreeView)
            If Not TreeView.Nodes.ContainsKey("SETTINGS") Then
                TreeView.Nodes.Add("SETTINGS", "Einstellungen")
            End If
            Dim rootNode As System.Windows.Forms.TreeNode = TreeView.Nodes("SETTINGS")
            If Not rootNode.Nodes.ContainsKey(Name) Then
                Dim NewNode As System.Windows.Forms.TreeNode = rootNode.Nodes.Add(Name, NodeText)
                NewNode.Tag = Me
            End If
        End Sub

    End Class


    ''' <summary>
    ''' Setting whose value refers to a file. Subclasses supply the file type and the parser, and
    ''' createFileItem picks the subclass through its shared matchesFiletype method.
    ''' </summary>
    Public MustInherit Class EnvSettingFileItem
        Inherits EnvSettingItem

        Private pFileNameRelative As String
        Private pFileNameAbsolute As String
        ''' <summary>
        ''' Makes isValid check the file only once; the setter also marks the flag as evaluated.
        ''' </summary>
        Private pIsValidEvaluted As Boolean = False

        Public MustOverride ReadOnly Property FileType() As String
        Public MustOverride Function getContentFromFile(ByVal refresh As Boolean) As Boolean

        Friend pValisVersion As String = ""
        ''' <summary>
        ''' Parsed items of the file, keyed by string. They are filled by the subclasses'
        ''' getContentFromFile and read by addSubNodes.
        ''' </summary>
        Friend pContentItems As Dictionary(Of String, EnvSettingsFileItem_SubItem) = Nothing


        ''' <summary>
        ''' Erzeugt einen Datei-Eintrag mit relativem und absolutem Dateinamen.
        ''' </summary>
        ''' <param name="EnvSettingName">z.B: "GRENZTAB oder "TEXTGROESSENTAB"</param>
        ''' <param name="EnvFileNameRelative">relativer Pfad zur ba-Datei (z.B: "..\TABELLEN\TEXTGROESSENTAB.txt")</param>
        ''' <param name="EnvFileNameAbsolute">Volst. Dateiname vom BaseFolder und relativen Dateiname.</param>
        Public Sub New(ByVal EnvSettingName As String, ByVal EnvFileNameRelative As String, ByVal EnvFileNameAbsolute As String)
            ' The relative name is rebuilt from the folder part of the reference and the real file
            ' name found on disk. Example: "../TABELLEN/TEXTGROESSENTAB" with absolute
            ' "...\TABELLEN\TEXTGROESSENTAB.txt" gives "..\TABELLEN\TEXTGROESSENTAB.txt". Colons
            ' are removed in both branches.
            MyBase.New(EnvSettingName, EnvFileNameRelative)

            If Not String.IsNullOrWhiteSpace(EnvFileNameAbsolute) Then
                Dim fInfo As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(EnvFileNameAbsolute)
                Dim FolderStr As String = fInfo.DirectoryName
                Dim FileName As String = fInfo.Name

                Dim PathStr As String = EnvFileNameRelative.Replace(":", "").Replace("/", "\")
                If PathStr.Contains("\") Then PathStr = Left(PathStr, PathStr.LastIndexOf("\"))

                pFileNameRelative = PathStr & "\" & FileName
            Else
                pFileNameRelative = EnvFileNameRelative.Replace(":", "").Replace("/", "\")
            End If

            pFileNameAbsolute = EnvFileNameAbsolute
        End Sub
        ''' <summary>
        ''' Uses the rebuilt relative name, so several files matched by one reference get distinct
        ''' keys in the content list.
        ''' </summary>
        Friend Overrides ReadOnly Property Key() As String
            Get
                Return (Name & "|||" & FileNameRelative).ToUpper
            End Get
        End Property
        Friend Overrides ReadOnly Property NodeText() As String
            Get
                Return FileNameRelative
            End Get
        End Property

        ''' <summary>
        ''' On first read the entry is valid only if the absolute file exists at that moment. Later
        ''' reads return the cached result, even if the file is removed or created afterwards.
        ''' </summary>
        <System.ComponentModel.ReadOnly(True)> _
        Public Overrides Property isValid() As Boolean
            Get
                If Not pIsValidEvaluted Then
                    If Not String.IsNullOrWhiteSpace(pFileNameAbsolute) Then
                        If My.Computer.FileSystem.FileExists(pFileNameAbsolute) Then
                            MyBase.isValid = True
                        End If
                    End If
                    pIsValidEvaluted = True
                End If
                Return MyBase.isValid
            End Get
            Set(ByVal Value As Boolean)
                MyBase.isValid = Value
                pIsValidEvaluted = True
            End Set
        End Property

        Public ReadOnly Property FileNameRelative() As String
            Get
                Return pFileNameRelative
            End Get
        End Property
        Public ReadOnly Property FileNameAbsolute() As String
            Get
                Return pFileNameAbsolute
            End Get
        End Property

        ''' <summary>
        ''' Builds the path FILES root, then a group node per setting name, then a node for this
        ''' file keyed by Key. It then lets addSubNodes fill in the parsed items.
        ''' </summary>
        Public Overrides Sub addNode(ByRef TreeView As System.Windows.Forms.TreeView)
            If Not TreeView.Nodes.ContainsKey("FILES") Then
                TreeView.Nodes.Add("FILES", "Dateien")
            End If
            Dim rootNode As System.Windows.Forms.TreeNode = TreeView.Nodes("FILES")
            Dim ParentNode As System.Windows.Forms.TreeNode = Nothing
            If rootNode.Nodes.ContainsKey(Name) Then
                ParentNode = rootNode.Nodes(Name)
            Else
                ParentNode = rootNode.Nodes.Add(Name, Name)
            End If

            Dim subNode As System.Windows.Forms.TreeNode = ParentNode.Nodes.Add(Key, FileNameRelative)
            subNode.Tag = Me

            Me.addSubNodes(subNode)
        End Sub

        ''' <summary>
        ''' Runs only for valid entries whose getContentFromFile returns True, and it expects at
        ''' least one content item at that point. When the first item's parent type text differs
        ''' from the group name, an extra node with that text is inserted. The file node is moved
        ''' below it as a clone, and because BaseNode is ByRef the caller's node is replaced too.
        ''' </summary>
        Public Overridable Sub addSubNodes(ByRef BaseNode As System.Windows.Forms.TreeNode)
            If Me.isValid AndAlso getContentFromFile(False) Then
                Dim hasChangedKey As Boolean = False

                Dim ChildKeyStr As String = pContentItems.Values.First.pParentTypeStr
                If BaseNode.Parent.Text.ToUpper <> ChildKeyStr.ToUpper Then
                    Dim newBaseNode As New System.Windows.Forms.TreeNode(ChildKeyStr)
                    Dim NewListNode As System.Windows.Forms.TreeNode = BaseNode.Clone

                    BaseNode.Parent.Nodes.Add(newBaseNode)
                    newBaseNode.Nodes.Add(NewListNode)
                    BaseNode.Remove()
                    BaseNode = NewListNode

                    hasChangedKey = True
                End If

                ' One child node per parsed item, keyed by KeyAsStr and tagged with the item for
                ' later lookups.
                For Each C As KeyValuePair(Of String, EnvSettingsFileItem_SubItem) In pContentItems

                    Dim subNode As System.Windows.Forms.TreeNode = BaseNode.Nodes.Add(C.Value.KeyAsStr, C.Value.NodeText)
                    subNode.Tag = C.Value
                Next
                ' Blue marks the file node and its ancestors up to the name group. When an extra
                ' type node was inserted there is one more level, so Parent.Parent is coloured as
                ' well.
                BaseNode.ForeColor = System.Drawing.Color.Blue
                BaseNode.Parent.ForeColor = System.Drawing.Color.Blue
                If hasChangedKey Then BaseNode.Parent.Parent.ForeColor = System.Drawing.Color.Blue
            End If
        End Sub

        ''' <summary>
        ''' Turns one reference into file entries. For every file found and every exported class
        ''' derived directly from EnvSettingFileItem, it calls that class's shared matchesFiletype
        ''' with the file path. A matching class is created with (name, relative, absolute) and kept
        ''' only if its FileType equals the setting name. A file can yield entries from more than
        ''' one class. The result is Nothing when nothing is kept.
        ''' </summary>
        Public Shared Function createFileItem(ByVal EnvSettingName As String, ByVal EnvFileNameRelative As String, ByVal EnvBaseFolderName As String) As List(Of EnvSettingFileItem)
            Dim result As List(Of EnvSettingFileItem) = Nothing
            Dim Filelist As List(Of String) = getFiles(EnvBaseFolderName, EnvFileNameRelative)

            If Filelist IsNot Nothing AndAlso Filelist.Count > 0 Then
                'Automatische Identifikation des Filetyps (davon abhängig auch der objekttyp)
                Dim g As System.Reflection.Assembly = Assembly.GetExecutingAssembly
                For Each ExportedType As Type In g.GetExportedTypes
                    If ExportedType.IsClass AndAlso ExportedType.BaseType.Equals(GetType(EnvSettingFileItem)) Then

                        ' Methode "matchesFiletype(ByVal FileNameAbsolute As String) As Boolean" ausführen, um die Definition zu ermitteln:
                        Dim MethodInfo As System.Reflection.MethodInfo = ExportedType.GetMethod("matchesFiletype")
                        ' eigene Methode ausführen:
                        For Each fileName As String In Filelist

                            ' Each direct subclass needs a public shared matchesFiletype; without
                            ' it MethodInfo is Nothing and the call throws into the constructor's
                            ' per-line handler.
                            Dim res As Boolean = CBool(MethodInfo.Invoke(Nothing, New String() {fileName}))
                            If res Then
                                Dim newItem As EnvSettingFileItem = TryCast(Activator.CreateInstance(ExportedType, EnvSettingName, EnvFileNameRelative, fileName), EnvSettingFileItem)

                                If newItem IsNot Nothing AndAlso newItem.FileType = EnvSettingName Then
                                    If result Is Nothing Then result = New List(Of EnvSettingFileItem)
                                    result.Add(newItem)
                                End If
                            End If
                        Next
                    End If
                Next
            Else
                ' No file found raises a MsgTypes.Die message, and the constructor then stores the
                ' reference as an unknown entry.
                TORTERIOMessaging.MessageAdd2("Dateien nicht gefunden für '" & EnvFileNameRelative & "'.", Nothing, MsgTypes.Die, False, Nothing)
                result = Nothing
            End If

            Return result
        End Function


    End Class


    Partial Public MustInherit Class EnvSettingsFileItem_SubItem

        Private pValisVersion As String = ""
        Private pKey As Object
        Friend Property Key As Object
            Get
                Return pKey
            End Get
            Set(value As Object)
                pKey = value
            End Set
        End Property
        Friend ReadOnly Property KeyAsStr As String
            Get
                Dim result As String = ""
                If pKey IsNot Nothing Then
                    result = pKey.ToString
                End If
                Return result
            End Get
        End Property
        ''' <summary>
        ''' Val reads the leading number of the key text, so "12abc" gives 12 and "abc" gives 0. A
        ''' missing key gives -1.
        ''' </summary>
        Friend ReadOnly Property KeyAsInt As Integer
            Get
                Dim result As Integer = -1
                If pKey IsNot Nothing Then
                    result = CInt(Val(pKey.ToString))
                End If
                Return result
            End Get
        End Property

        Private pDataStringLines As List(Of String) = New List(Of String)
        Friend Property DataStringLines As List(Of String)
            Get
                Return pDataStringLines
            End Get
            Set(value As List(Of String))
                pDataStringLines = value
            End Set
        End Property

        Friend pIsValid As Boolean = False
        ''' <summary>
        ''' Compared with the group node text in addSubNodes to decide whether an extra type node is
        ''' inserted.
        ''' </summary>
        Friend pParentTypeStr As String = ""
        Friend pLinesRead As Integer = 0

        <System.ComponentModel.Category("internal")> _
        Public ReadOnly Property NodeText() As String
            Get
                ' Example: key 5 with data lines "a<TAB>b" and "c" shows as "5 (a · b | c)".
                Return KeyAsStr & " (" & Join(pDataStringLines.ToArray, " | ").Replace(vbTab, " · ") & ")"
            End Get
        End Property


        Private pNode As System.Windows.Forms.TreeNode = Nothing

        Public Sub New(ByVal ValisVersionStr As String, ByVal CallingTypeStr As String)
            pValisVersion = ValisVersionStr
            pParentTypeStr = CallingTypeStr
        End Sub


    End Class


End Class
