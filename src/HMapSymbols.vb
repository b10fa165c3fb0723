' Builds a shared, in-memory catalog of point symbol blocks and answers lookups against it.
' InitSymbols must run first: it scans the configured preferred and standard folders for DWG files
' and reads each one's neighbouring .cfg file into HMapBlockInfos. It also builds a delimited name
' list for every feature flag, writes auto-rotate values into the stored block definitions, and
' then derives the property and group collections. The lookup functions only read this static
' state, so before init they find nothing or fail. getPointsCollection lets the user pick inserts
' and keeps those whose block name is in the catalog. getNextPNr increments the numeric tail of a
' point number.
Imports TORTERIO.HMap.HMapObjects.HMapBlock
Imports TORTERIO.HMap.HMapVerkDB

Public Class HMapSymbols

    ''' <summary>
    ''' Type2Block definitions keyed by CKP plus the trimmed, upper-case block name; the whole
    ''' collection is replaced on every InitSymbols_getBlockColl call and is Nothing until then.
    ''' </summary>
    Public Shared HMapBlockInfos As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Set only together with HMapBlockGroups, and only when both collected sets are non-empty;
    ''' otherwise the values from an earlier init are kept.
    ''' </summary>
    Public Shared HMapBlockProperties As Microsoft.VisualBasic.Collection
    Public Shared HMapBlockGroups As Microsoft.VisualBasic.Collection

    ''' <summary>
    ''' After init, each list has the form ",A,B," with a separator on both ends, so an exact name
    ''' can be found by searching ",NAME,"; an empty list becomes "," and before init it is "".
    ''' </summary>
    Private Shared pBlockNames_ALL As String = ""
    Private Shared pBlockNames_PNR As String = ""
    Private Shared pBlockNames_HOEHE As String = ""
    Private Shared pBlockNames_WIPEOUT As String = ""
    Private Shared pBlockNames_ASCIIOUT As String = ""
    Private Shared pBlockNames_AUTOSCALE As String = ""
    Private Shared pBlockNames_GNR As String = ""
    ''' <summary>
    ''' The lists are built with this separator, so changing it after init makes
    ''' torteRioMapKnownBlock miss names that are present.
    ''' </summary>
    Friend Shared pBlockNameListSep As String = ","

    ''' <summary>
    ''' Order matters: auto-rotate values are written into the Type2Block objects already in
    ''' HMapBlockInfos, and the group/property pass iterates that collection. The result is True
    ''' only when both the block collection and the derived collections are non-empty.
    ''' </summary>
    Public Shared Function InitSymbols() As Boolean
        Dim Result As Boolean = False
        If InitSymbols_getBlockColl() Then
            InitSymbols_getAutoRotateValues()
            If InitSymbols_getOtherColl() Then Result = True
        End If
        Return Result
    End Function

    Private Shared Function InitSymbols_getBlockColl() As Boolean
        Dim tmpColl As New Microsoft.VisualBasic.Collection
        ' The lists are cleared so that a repeated init rebuilds them instead of appending to the
        ' old ones.
        pBlockNames_ALL = ""
        pBlockNames_PNR = ""
        pBlockNames_HOEHE = ""
        pBlockNames_WIPEOUT = ""
        pBlockNames_ASCIIOUT = ""
        pBlockNames_AUTOSCALE = ""
        pBlockNames_GNR = ""
        ' If the standard folder setting is empty, nothing is scanned, even when a preferred
        ' folder is set; HMapBlockInfos then becomes an empty collection and the function returns
        ' False.
        If My.Settings.HMapSymbolDir IsNot Nothing AndAlso My.Settings.HMapSymbolDir.Length > 0 Then
            Dim Pattern() As String = New String() {"*.DWG"}
            'bevorzugtes Symbolverzeichnis
            Dim PreferredDir As String = Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath)
            Dim PreferredFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
            If My.Computer.FileSystem.DirectoryExists(PreferredDir) Then PreferredFiles = My.Computer.FileSystem.GetFiles(PreferredDir, FileIO.SearchOption.SearchAllSubDirectories, Pattern)
            'Standard Symbolverzeichnis
            Dim SymbolDir As String = Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)
            Dim SymbolFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
            If My.Computer.FileSystem.DirectoryExists(SymbolDir) Then SymbolFiles = My.Computer.FileSystem.GetFiles(SymbolDir, FileIO.SearchOption.SearchAllSubDirectories, Pattern)
            ' Preferred files go in first; because a symbol name already loaded is skipped later,
            ' a preferred symbol wins over a standard one with the same file name.
            Dim AllFiles As New Microsoft.VisualBasic.Collection
            If PreferredFiles IsNot Nothing AndAlso PreferredFiles.Count > 0 Then
                For Each SymFile As String In PreferredFiles
                    AllFiles.Add(SymFile)
                Next
            End If
            If SymbolFiles IsNot Nothing AndAlso SymbolFiles.Count > 0 Then
                For Each SymFile As String In SymbolFiles
                    If Not AllFiles.Contains(SymFile) Then AllFiles.Add(SymFile)
                Next
            End If
            If AllFiles IsNot Nothing AndAlso AllFiles.Count > 0 Then
                Dim VerkBlocks As Microsoft.VisualBasic.Collection = Nothing
                ' Traffic blocks found in the scan are added to the collection returned here, and
                ' only when that module reports it is installed.
                If HMapVerkConfig.IsInstalled() Then VerkBlocks = HMapVerkConfig.VerkBlockColl()
                For Each SymFile As String In AllFiles
                    ' The names below are cut at "\"; where the system lists paths with another
                    ' separator (Mono on Linux: "/"), it is written as "\" (read back through MONO_IOMAP).
                    SymFile = SymFile.Replace(IO.Path.DirectorySeparatorChar, "\"c)
                    ' Any file whose upper-case path contains "DONTUSE\" is ignored.
                    If Not SymFile.ToUpper.Contains("DONTUSE\") Then
                        ' Example: "C:\Sym\Pkt\BAUM.DWG" gives SymFileName "BAUM.DWG", SymPath
                        ' "C:\Sym\Pkt" and, after the last four characters are dropped, SymName
                        ' "BAUM".
                        Dim SymFileName As String = SymFile.Substring(SymFile.LastIndexOf("\") + 1)
                        Dim SymPath As String = SymFile.Substring(0, SymFile.Length - SymFileName.Length - 1)
                        Dim SymName As String = SymFileName.Substring(0, SymFileName.Length - 4)
                        ' A file is skipped when a block with its file name is already catalogued,
                        ' and also when no .cfg file with the same base name sits beside it.
                        If Not tmpColl.Contains(CKP + SymName.ToUpper) Then
                            If My.Computer.FileSystem.FileExists(SymPath + "\" + SymName + ".cfg") Then
                                Dim BlockDef As Type2Block = Type2Block.Point_ReadCfgFile(SymPath + "\" + SymName + ".cfg")
                                ' The key comes from the BlockName inside the .cfg, which may
                                ' differ from the file name, so it is checked again; adding a
                                ' duplicate key to a Collection would throw.
                                If BlockDef IsNot Nothing AndAlso Not tmpColl.Contains(CKP + BlockDef.BlockName.Trim.ToUpper) Then
                                    tmpColl.Add(BlockDef, CKP + BlockDef.BlockName.Trim.ToUpper)
                                    pBlockNames_ALL = pBlockNames_ALL + pBlockNameListSep + BlockDef.BlockName.ToUpper
                                    If BlockDef.IncludesPNR Then pBlockNames_PNR = pBlockNames_PNR + pBlockNameListSep + BlockDef.BlockName.ToUpper
                                    If BlockDef.IncludesHOEHE Then pBlockNames_HOEHE = pBlockNames_HOEHE + pBlockNameListSep + BlockDef.BlockName.ToUpper
                                    If BlockDef.IncludesWIPEOUT Then pBlockNames_WIPEOUT = pBlockNames_WIPEOUT + pBlockNameListSep + BlockDef.BlockName.ToUpper
                                    If BlockDef.IncludesASCIIOUT Then pBlockNames_ASCIIOUT = pBlockNames_ASCIIOUT + pBlockNameListSep + BlockDef.BlockName.ToUpper
                                    If BlockDef.IncludesAUTOSCALE Then pBlockNames_AUTOSCALE = pBlockNames_AUTOSCALE + pBlockNameListSep + BlockDef.BlockName.ToUpper
                                    If BlockDef.IncludesGNR Then pBlockNames_GNR = pBlockNames_GNR + pBlockNameListSep + BlockDef.BlockName.ToUpper
                                    'Verkehrsblöcke ergänzen
                                    If VerkBlocks IsNot Nothing AndAlso BlockDef.BlockFullName.ToUpper Like "*\HMAP\CARLO\??\*" AndAlso Not VerkBlocks.Contains(CKP + BlockDef.BlockName.ToUpper) Then
                                        VerkBlocks.Add(BlockDef.BlockFullName, CKP + BlockDef.BlockName.ToUpper)
                                    End If
                                End If
                                BlockDef = Nothing
                            End If
                        End If
                    End If
                Next
            End If
        End If
        ' Doubled separators are collapsed and a closing separator is appended; for example ",A,B"
        ' becomes ",A,B,", and "" becomes ",".
        pBlockNames_ALL = pBlockNames_ALL.Replace(pBlockNameListSep + pBlockNameListSep, pBlockNameListSep) + pBlockNameListSep
        pBlockNames_PNR = pBlockNames_PNR.Replace(pBlockNameListSep + pBlockNameListSep, pBlockNameListSep) + pBlockNameListSep
        pBlockNames_HOEHE = pBlockNames_HOEHE.Replace(pBlockNameListSep + pBlockNameListSep, pBlockNameListSep) + pBlockNameListSep
        pBlockNames_WIPEOUT = pBlockNames_WIPEOUT.Replace(pBlockNameListSep + pBlockNameListSep, pBlockNameListSep) + pBlockNameListSep
        pBlockNames_ASCIIOUT = pBlockNames_ASCIIOUT.Replace(pBlockNameListSep + pBlockNameListSep, pBlockNameListSep) + pBlockNameListSep
        pBlockNames_AUTOSCALE = pBlockNames_AUTOSCALE.Replace(pBlockNameListSep + pBlockNameListSep, pBlockNameListSep) + pBlockNameListSep
        pBlockNames_GNR = pBlockNames_GNR.Replace(pBlockNameListSep + pBlockNameListSep, pBlockNameListSep) + pBlockNameListSep
        ' The collection is assigned even when it is empty, so after a scan that finds nothing,
        ' lookups see an empty collection rather than Nothing.
        HMapBlockInfos = tmpColl
        Return tmpColl IsNot Nothing AndAlso tmpColl.Count > 0
    End Function

    ''' <summary>
    ''' Collects distinct properties by PropName, where the first block's property object is kept.
    ''' It groups blocks by trimmed, upper-case GroupName, keeping the first block's spelling as the
    ''' group name, and records each block's name in its group's BlockNameList.
    ''' </summary>
    Private Shared Function InitSymbols_getOtherColl() As Boolean
        Dim Result As Boolean = False
        Dim PropColl As New Microsoft.VisualBasic.Collection
        Dim GroupColl As New Microsoft.VisualBasic.Collection
        Dim BlockGroup As Type2BlockGroups
        If HMapBlockInfos IsNot Nothing AndAlso HMapBlockInfos.Count > 0 Then
            For Each BlockDef As Type2Block In HMapBlockInfos
                'Eigenschaften sammeln
                If BlockDef.Properties IsNot Nothing AndAlso BlockDef.Properties.Count > 0 Then
                    For Each BlockProp As Type2BlockProperties In BlockDef.Properties
                        If Not PropColl.Contains(CKP + BlockProp.PropName) Then PropColl.Add(BlockProp, CKP + BlockProp.PropName)
                    Next
                End If
                'Gruppen sammeln
                If GroupColl.Contains(CKP + BlockDef.GroupName.Trim.ToUpper) Then
                    BlockGroup = CType(GroupColl(CKP + BlockDef.GroupName.Trim.ToUpper), Type2BlockGroups)
                Else
                    BlockGroup = New Type2BlockGroups
                    BlockGroup.GroupName = BlockDef.GroupName
                    GroupColl.Add(BlockGroup, CKP + BlockGroup.GroupName.Trim.ToUpper)
                End If
                If BlockGroup IsNot Nothing Then
                    ' The block name is stored under the key CKP plus the name as it stands, so
                    ' two blocks whose names differ only in trailing spaces land as separate
                    ' entries.
                    BlockGroup.BlockNameList.Add(BlockDef.BlockName, CKP + BlockDef.BlockName)
                    BlockGroup = Nothing
                End If
            Next
            If PropColl.Count > 0 AndAlso GroupColl.Count > 0 Then
                HMapBlockProperties = PropColl
                HMapBlockGroups = GroupColl
                Result = True
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Each line has the form "Blockname;AutoRotate;Winkel", with the angle given in degrees.
    ''' Example: "BAUM;1;45,5" sets AutoRotate to 1 and AutoRotateAngleRad to 45.5·π/180 ≈ 0.7941.
    ''' Lines with fewer than three fields, or naming a block not in the catalog, are ignored.
    ''' </summary>
    Private Shared Sub InitSymbols_getAutoRotateValues()
        If My.Settings.HMapConfigFile_AutoRotate IsNot Nothing AndAlso pBlockNames_ALL.Length > 0 Then
            Dim CfgFile As String = Replace(My.Settings.HMapConfigFile_AutoRotate, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)
            If My.Computer.FileSystem.FileExists(CfgFile) Then
                Try
                    Dim FileText As String = My.Computer.FileSystem.ReadAllText(CfgFile)
                    Dim CfgLines() As String = Split(FileText, vbCrLf)
                    For LineNo As Integer = 0 To CfgLines.GetUpperBound(0)
                        Dim CfgLine As String = CfgLines(LineNo)
                        'Kommentare entfernen
                        If Not CfgLine.IndexOf("#") < 0 Then CfgLine = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(CfgLine, 0, "#")
                        If Not CfgLine.IndexOf("'") < 0 Then CfgLine = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(CfgLine, 0, "'")
                        ' A line that is empty, or still begins with a comment mark after the cut,
                        ' carries no data.
                        If CfgLine.Length > 0 AndAlso Not CfgLine.StartsWith("#") AndAlso Not CfgLine.StartsWith("'") Then
                            'Blockname;AutoRotate;Winkel
                            Dim CfgParts() As String = CfgLine.Split(";"c)
                            If CfgParts.GetUpperBound(0) >= 2 AndAlso HMapBlockInfos.Contains(CKP + CfgParts(0).ToUpper.Trim) Then
                                Dim BlockDef As Type2Block = CType(HMapBlockInfos(CKP + CfgParts(0).ToUpper.Trim), Type2Block)
                                ' Val reads only the leading number and gives 0 for non-numeric
                                ' text; CInt then rounds it to an integer.
                                BlockDef.AutoRotate = CInt(Val(CfgParts(1)))
                                ' Val accepts only "." as the decimal point, so a decimal comma is
                                ' converted first.
                                BlockDef.AutoRotateAngleRad = Val(CfgParts(2).Replace(",", ".")) * Math.PI / 180
                                BlockDef = Nothing
                            End If
                        End If
                    Next
                Catch ex As Exception
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Einlesen der Konfigurationsdatei fuer 'AutoRotate'", "TORTERIO.HMap.HMapSymbols.InitSymbols_getAutoRotateValues", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prompts for INSERT entities and opens each valid, non-erased selection for reading in the
    ''' caller's transaction. Only catalogued blocks are wrapped as HMapBlock by their ObjectId. The
    ''' result is an empty collection when TrAct is Nothing or nothing is selected.
    ''' </summary>
    Public Shared Function getPointsCollection(ByRef TrAct As Teigha.DatabaseServices.Transaction) As Microsoft.VisualBasic.Collection
        Dim PointColl As New Microsoft.VisualBasic.Collection
        Dim SelSet As Bricscad.EditorInput.SelectionSet
        Dim Ed As Bricscad.EditorInput.Editor
        If TrAct IsNot Nothing Then
            Ed = AcadDocHandler.AcadDocED
            SelSet = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByObjectType(Ed, "INSERT", Nothing, True, False, "Punkte zeigen: ")
            If SelSet IsNot Nothing AndAlso SelSet.GetObjectIds.Length > 0 Then
                For Each SelObj As Bricscad.EditorInput.SelectedObject In SelSet
                    If SelObj.ObjectId.IsValid AndAlso Not SelObj.ObjectId.IsErased Then
                        Dim BlRef As Teigha.DatabaseServices.BlockReference = CType(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, SelObj.ObjectId, Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.BlockReference)
                        ' Passing False for both flags accepts any catalogued block, whether or
                        ' not it carries PNR or HOEHE.
                        If BlRef IsNot Nothing AndAlso torteRioMapKnownBlock(TrAct, BlRef, False, False) Then
                            PointColl.Add(New HMapObjects.HMapBlock(BlRef.ObjectId))
                        End If
                        BlRef = Nothing
                    End If
                Next
            End If
        End If
        Return PointColl
    End Function

    ''' <summary>
    ''' Resolves the reference's block name and delegates to the string overload; any error is
    ''' logged as a user error and gives False.
    ''' </summary>
    Public Shared Function torteRioMapKnownBlock(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef BlRef As Teigha.DatabaseServices.BlockReference, Optional IncludesPNR As Boolean = False, Optional IncludesHOEHE As Boolean = False) As Boolean
        Dim Result As Boolean = False
        Try
            Dim BlockName As String = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getBlockName(TrAct, BlRef, True)
            Result = torteRioMapKnownBlock(BlockName, IncludesPNR, IncludesHOEHE)
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error getting BlockName", "TORTERIO.HMap.HMapSymbols.torteRioMapKnownBlock", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.MsgUserError, False, Nothing)
        End Try
        Return Result
    End Function

    Public Shared Function torteRioMapKnownBlock(BlockName As String, Optional IncludesPNR As Boolean = False, Optional IncludesHOEHE As Boolean = False) As Boolean
        Dim Result As Boolean = False
        If BlockName IsNot Nothing Then
            ' Example: "baum" becomes ",BAUM,", which matches in ",BAUM,BAUMX," only as the exact
            ' entry. An empty name gives ",,", which the length check rejects.
            Dim SearchName As String = pBlockNameListSep + BlockName.ToUpper + pBlockNameListSep
            If SearchName.Length > 2 AndAlso pBlockNames_ALL.Contains(SearchName) Then
                If Not IncludesPNR AndAlso Not IncludesHOEHE Then
                    Result = True
                ElseIf IncludesPNR AndAlso IncludesHOEHE Then
                    Result = pBlockNames_PNR.IndexOf(SearchName) >= 0 AndAlso pBlockNames_HOEHE.IndexOf(SearchName) >= 0
                ElseIf IncludesPNR Then
                    Result = pBlockNames_PNR.IndexOf(SearchName) >= 0
                ElseIf IncludesHOEHE Then
                    Result = pBlockNames_HOEHE.IndexOf(SearchName) >= 0
                End If
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Returns Nothing when the name is empty, is not catalogued, or its group is missing. The
    ''' block is looked up by its upper-case name without trimming, and the group by the block's
    ''' trimmed, upper-case GroupName.
    ''' </summary>
    Public Shared Function getPointGroup(BlockName As String) As Type2BlockGroups
        Dim Result As Type2BlockGroups = Nothing
        If BlockName IsNot Nothing AndAlso BlockName.Length > 0 Then
            If HMapBlockInfos.Contains(CKP + BlockName.ToUpper) Then
                Dim BlockDef As Type2Block = CType(HMapBlockInfos(CKP + BlockName.ToUpper), Type2Block)
                If HMapBlockGroups IsNot Nothing AndAlso HMapBlockGroups.Contains(CKP + BlockDef.GroupName.Trim.ToUpper) Then Result = CType(HMapBlockGroups(CKP + BlockDef.GroupName.Trim.ToUpper), Type2BlockGroups)
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Returns the stored Type2Block object itself, or Nothing when the collection is not built or
    ''' the name is unknown.
    ''' </summary>
    Public Shared Function getPointDef(BlockName As String) As Type2Block
        Dim Result As Type2Block = Nothing
        If BlockName.Length > 0 AndAlso HMapBlockInfos IsNot Nothing AndAlso HMapBlockInfos.Contains(CKP + BlockName.ToUpper) Then
            Result = CType(HMapBlockInfos(CKP + BlockName.ToUpper), Type2Block)
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Increments the trailing digits while keeping their width. Examples: "P012" becomes "P013",
    ''' "A9" becomes "A10", "099" becomes "100", "AB" becomes "AB1", and Nothing or "" becomes "1".
    ''' When the setting is off, the input is returned unchanged.
    ''' </summary>
    Public Shared Function getNextPNr(PNr As String) As String
        Dim Result As String = PNr
        If My.Settings.HMapAG_BlockInsert_PnrCount Then
            Dim Digits As String = "0123456789"
            Dim tmpPNr As String = PNr
            If tmpPNr Is Nothing Then tmpPNr = ""
            If tmpPNr.Length = 0 Then tmpPNr = "0"
            If Digits.IndexOf(Right(tmpPNr, 1)) < 0 Then tmpPNr += "0"
            Dim NumStart As Integer = 0
            Dim NewNum As Integer
            'Beginn des numerischen Endes suchen
            For Pos As Integer = tmpPNr.Length - 1 To 0 Step -1
                If Digits.IndexOf(tmpPNr.Substring(Pos, 1)) < 0 Then
                    NumStart = Pos + 1
                    Exit For
                End If
            Next
            ' A numeric tail beyond the Integer range makes CInt throw an OverflowException.
            NewNum = CInt(Val(tmpPNr.Substring(NumStart))) + 1
            ' The zero mask has as many digits as the old tail, so leading zeros are kept; a carry
            ' simply adds a digit, as when "9" becomes "10".
            Result = tmpPNr.Substring(0, NumStart) + Format(NewNum, StrDup(tmpPNr.Length - NumStart, "0"))
        Else
            Result = PNr
        End If
        Return Result
    End Function

    ''' <summary>
    ''' These read-only properties expose the delimited lists built at init; searching them requires
    ''' wrapping the name in pBlockNameListSep on both sides.
    ''' </summary>
    Public Shared ReadOnly Property BlockNames_ALL As String
        Get
            Return pBlockNames_ALL
        End Get
    End Property

    Public Shared ReadOnly Property BlockNames_PNR As String
        Get
            Return pBlockNames_PNR
        End Get
    End Property

    Public Shared ReadOnly Property BlockNames_HOEHE As String
        Get
            Return pBlockNames_HOEHE
        End Get
    End Property

    Public Shared ReadOnly Property BlockNames_WIPEOUT As String
        Get
            Return pBlockNames_WIPEOUT
        End Get
    End Property

    Public Shared ReadOnly Property BlockNames_ASCIIOUT As String
        Get
            Return pBlockNames_ASCIIOUT
        End Get
    End Property

    Public Shared ReadOnly Property BlockNames_AUTOSCALE As String
        Get
            Return pBlockNames_AUTOSCALE
        End Get
    End Property

    Public Shared ReadOnly Property BlockNames_GNR As String
        Get
            Return pBlockNames_GNR
        End Get
    End Property

    ''' <summary>
    ''' Symbol display for choosing symbols in advance: init checks that the configured symbol folders
    ''' (preferred and standard) can be read. Each missing folder is reported; the result is True when at
    ''' least one of them exists.
    ''' </summary>
    Public Class TORTERIO_HMapBlockSymbolenAnzeigen
        Public Shared Function init() As Boolean
            Dim Result As Boolean = False
            Dim Configured As Boolean = False
            ' The preferred folder is checked first, then the standard one; each configured but
            ' missing folder produces its own warning.
            For Each SettingDir As String In New String() {My.Settings.HMapSymbolDirPreferred, My.Settings.HMapSymbolDir}
                If SettingDir IsNot Nothing AndAlso SettingDir.Trim.Length > 0 Then
                    Configured = True
                    ' Unlike InitSymbols_getBlockColl, the setting is trimmed here and the
                    ' placeholder is matched case-insensitively without changing the case of the
                    ' rest of the path.
                    Dim SymbolDir As String = Replace(SettingDir.Trim, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath, Compare:=CompareMethod.Text)
                    If My.Computer.FileSystem.DirectoryExists(SymbolDir) Then
                        Result = True
                    Else
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Symbolverzeichnis existiert nicht ('" & SymbolDir & "')", "TORTERIO.HMap.HMapSymbols.TORTERIO_HMapBlockSymbolenAnzeigen.init", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                    End If
                End If
            Next
            ' This warning appears only when both settings are empty or blank, and in that case
            ' the result stays False.
            If Not Configured Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("kein Symbolverzeichnis definiert", "TORTERIO.HMap.HMapSymbols.TORTERIO_HMapBlockSymbolenAnzeigen.init", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
            End If
            Return Result
        End Function
    End Class

    End Class
