' Holds shared names, layer settings and segment-type tables for the Valis side of the
' application, plus helpers that find symbol files and clean up names. The lookups form a chain:
' each block-file lookup first asks getValisSymbolFolder for the folder, then searches it
' recursively for a .dwg named after a constant. All three keep their result in module-level
' fields and mark it as evaluated only after a success, so a failed lookup runs again on the next
' call. The two string helpers keep no state.
Option Strict On
Option Explicit On
Imports Teigha.Geometry

Imports TORTERIO.TORTERIOAcadTextLesbar
Imports TORTERIO.TORTERIOTools
Imports Bricscad.ApplicationServices

Module AppConstants


    Public Const TREE_SETTINGS_DisplayName As String = "Einstellungen"
    Public Const TREE_FILES_DisplayName As String = "Dateien"


    '#############################################################################################################################################
    'Name of VALIS-Segments
    ' SegmentDB-Segment Types in V48.VALISACAD.AcadEntityDefs
    Public Const ValisAcadDefNames_PREFIX As String = "VALIS_"
    Public Const ValisAcadDefNames_SUFFIX As String = ""


    '#############################################################################################################################################
    'Values for the "DWG-file-Settings"
    'Values stored in the DWG-file. Note-Values for Table V48.VALISACAD.AcadSettings
    Public Const ValisDwgSettings_EEDAppName As String = "ValisDwgSettings"

    '#############################################################################################################################################
    'Values for the GisBaseData
    'Values stored in the DWG-file. Note-Values for Table V48.VALISACAD.AcadSettings
    Public Const ValisGisBaseData_EEDAppName As String = "ValisGisBaseData"

    ''' <summary>
    ''' getValisGisPoint_BlockNameFile also uses this name as a file name and appends .dwg, so the
    ''' symbol folder tree must hold a ValisGisPoint.dwg.
    ''' </summary>
    Public Const ValisGisPointBlock_BlockName As String = "ValisGisPoint"
    Public Const ValisGisPointBlock_LayerName As String = "ValisGisPoint"
    Public Const ValisGisPointBlock_LayerViewportFreeze As Boolean = True
    Public Const ValisGisPointBlock_LayerColorIndex As Short = 254
    Public Const ValisGisLine_LayerName As String = "ValisGisLine"
    Public Const ValisGisLine_LayerViewportFreeze As Boolean = True
    Public Const ValisGisLine_LayerColorIndex As Short = 254

    ''' <summary>
    ''' Used by getValisGisLabel_BlockNameFile as the file name ValisLabelBase.dwg; unlike the point
    ''' block, block and layer names differ here.
    ''' </summary>
    Public Const ValisGisLabelBlock_BlockName As String = "ValisLabelBase"
    Public Const ValisGisLabelBlock_LayerName As String = "ValisGisLabel"
    Public Const ValisGisLabelBlock_LayerViewportFreeze As Boolean = True
    Public Const ValisGisLabelBlock_LayerColorIndex As Short = 254

    Public Const ValisGisBaseGraphic_EEDAppName As String = "ValisGisBaseGraphic"
    Public Const ValisGisSourceData_EEDAppName2 As String = "ValisGisSourceData"

    Public Const ValisGisBaseData_EEDAppNameChangedFlag As String = "ValisGisBaseChangedFlag"

    Public Const ValisGisBase_LayerName As String = "GisBaseGeom"
    Public Const ValisGisBase_LayerColorIndex As Short = 254 'ACI = 255 = BYBLOCK, 256 = BYLAYER
    Public Const ValisGisBase_ZoomExtentsAfterImport As Boolean = True

    Public Const ValisDispRep_EEDAppName As String = "ValisDispRep"

    Public Const ValisDispRep_LayerName As String = "DispRep"
    Public Const ValisDispRep_LayerColorIndex As Short = 30

    ''' <summary>
    ''' Example: a text height of 2.5 gives a line step of 2.5 * 1.8 = 4.5.
    ''' </summary>
    Public Const ValisDispRep_TextLineSpaceFactor As Double = 1.8 ' Factor which multiplies the TextHeight

    Public Const ValidDispRep_TextWidthFactorDefault As Double = 0.75


    Public Const ValisView_EEDAppName As String = "ValisView"
    Public Const ValisView_LayerName As String = "ValisView"
    Public Const ValisView_LayerColorIndex As Short = 254

    'Common used message-settings
    Public Const MessagesShowGrouped As Boolean = True

    '#############################################################################################################################################
    ' TORTERIOAcadConn - Table: VALIS.AcadEntities - Field VNR
    Public Enum ValisSegmentType
        Punkt = 0
        Beschriftung = 1
        Symbol = 2
        Netzmarke = 3
        Verbindung = 4
        Bemassung = 5
        Flaeche = 6
        ''' <summary>
        ''' No member has the value 7, so enum values cannot index the parallel arrays below: Raster
        ''' has ID 8 but sits at index 7.
        ''' </summary>
        Raster = 8
    End Enum

    ''' <summary>
    ''' IDs, object type names and table names are parallel arrays, so one index gives one type's
    ''' ID, display name and table name. Find the ID's position here first: ID 8 is at index 7,
    ''' giving "Raster" and "RASTER". A new type must go into all three arrays at the same position.
    ''' </summary>
    Public ValisSegmentType_IDs() As Integer = New Integer() {ValisSegmentType.Punkt,
                                                             ValisSegmentType.Beschriftung,
                                                             ValisSegmentType.Symbol,
                                                             ValisSegmentType.Netzmarke,
                                                             ValisSegmentType.Verbindung,
                                                             ValisSegmentType.Bemassung,
                                                             ValisSegmentType.Flaeche,
                                                             ValisSegmentType.Raster}

    ''' <summary>
    ''' Display names keep the umlaut ("Fläche"), while the matching table name below is spelled
    ''' FLAECHE.
    ''' </summary>
    Public ValisSegmentType_ObjectTypeNames() As String = New String() {"Punkt",
                                                                        "Beschriftung",
                                                                       "Symbol",
                                                                       "Netzmarke",
                                                                       "Verbindung",
                                                                       "Bemassung",
                                                                       "Fläche",
                                                                       "Raster"}

    ''' <summary>
    ''' Table names do not always follow the object names (Netzmarke gives HEKTAR, Verbindung gives
    ''' GRAFIK), so take them only from this array.
    ''' </summary>
    Public ValisSegmentType_TableNames() As String = New String() {"PUNKT",
                                                        "BESCH",
                                                        "SYMBOL",
                                                        "HEKTAR",
                                                        "GRAFIK",
                                                        "BEMASS",
                                                        "FLAECHE",
                                                        "RASTER"}


    ''' <summary>
    ''' Cache for getValisSymbolFolder; the flag is set only once the folder exists.
    ''' </summary>
    Private pSymbFolder As String = ""
    Private pSymbFolderEvaluated As Boolean = False

    ''' <summary>
    ''' Returns the symbol folder, creating it if needed, or an empty string when it is still
    ''' missing, which the block lookups treat as "no folder".
    ''' </summary>
    Public Function getValisSymbolFolder() As String

        Dim tempstr As String

        If Not pSymbFolderEvaluated Then

            ' The folder lies two levels above the application directory, under
            ' Symbols\HMap\Valis.
            tempstr = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "..\..\Symbols\HMap\Valis")

            If Not My.Computer.FileSystem.DirectoryExists(tempstr) Then

                ' Creation errors are swallowed on purpose; the existence test below alone decides
                ' success.
                Try
                    My.Computer.FileSystem.CreateDirectory(tempstr)
                Catch ex As Exception

                End Try

            End If

            If My.Computer.FileSystem.DirectoryExists(tempstr) Then

                pSymbFolder = tempstr
                pSymbFolderEvaluated = True

            Else

                ' The flag stays False here, so every later call retries and posts this message
                ' again.
                TORTERIOMessaging.MessageAdd2("Symbolverzeichnis nicht gefunden '" & tempstr & "'")

                pSymbFolder = ""

            End If

        End If

        Return pSymbFolder

    End Function

    Private pGisPointBlock_FullFileName As String = ""
    Private pGisPointBlock_FullFileName_Evaluated As Boolean = False
    ''' <summary>
    ''' Limits the not-found message to one per session, while the search itself repeats on each
    ''' call until it succeeds.
    ''' </summary>
    Private pGisPointBlock_FullFileName_notFoundMessageOut As Boolean = False
    ''' <summary>
    ''' Returns the full path of the point block file, or an empty string when the folder or the
    ''' file is missing.
    ''' </summary>
    Public Function getValisGisPoint_BlockNameFile() As String

        Dim mSymbFolder As String
        Dim tempBlockName As String
        Dim tempFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String)

        If Not pGisPointBlock_FullFileName_Evaluated Then

            mSymbFolder = getValisSymbolFolder()
            If Not String.IsNullOrWhiteSpace(mSymbFolder) Then

                If Not String.IsNullOrWhiteSpace(ValisGisPointBlock_BlockName) Then

                    tempBlockName = ValisGisPointBlock_BlockName.Trim
                    ' Example: "ValisGisPoint" becomes "ValisGisPoint.dwg"; a name already ending
                    ' in .dwg in any case is left alone.
                    If Not tempBlockName.ToUpper.EndsWith(".DWG") Then tempBlockName = tempBlockName & ".dwg"
                    ' All subfolders are searched and the first match in the order GetFiles
                    ' returns is taken, so duplicate file names in different subfolders are
                    ' ambiguous.
                    tempFiles = My.Computer.FileSystem.GetFiles(mSymbFolder, FileIO.SearchOption.SearchAllSubDirectories, tempBlockName)

                    If tempFiles IsNot Nothing AndAlso tempFiles.Count > 0 Then

                        pGisPointBlock_FullFileName = tempFiles(0)
                        pGisPointBlock_FullFileName_Evaluated = True

                    End If

                End If

            End If

            If Not pGisPointBlock_FullFileName_Evaluated Then

                pGisPointBlock_FullFileName = ""

                If Not pGisPointBlock_FullFileName_notFoundMessageOut Then

                    TORTERIOMessaging.MessageAdd2("ValisGisPointBlock nicht gefunden, Name: '" & ValisGisPointBlock_BlockName & "'")
                    pGisPointBlock_FullFileName_notFoundMessageOut = True

                End If

            End If

        End If

        Return pGisPointBlock_FullFileName

    End Function

    Private pLabelBlock_FullFileName As String = ""
    Private pLabelBlock_FullFileName_Evaluated As Boolean = False
    Private pLabelBlock_FullFileName_notFoundMessageOut As Boolean = False
    ''' <summary>
    ''' Same steps as getValisGisPoint_BlockNameFile, with its own cache and its own once-only
    ''' message.
    ''' </summary>
    Public Function getValisGisLabel_BlockNameFile() As String

        Dim mSymbFolder As String
        Dim tempBlockName As String
        Dim tempFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String)

        If Not pLabelBlock_FullFileName_Evaluated Then

            mSymbFolder = getValisSymbolFolder()
            If Not String.IsNullOrWhiteSpace(mSymbFolder) Then

                If Not String.IsNullOrWhiteSpace(ValisGisLabelBlock_BlockName) Then

                    tempBlockName = ValisGisLabelBlock_BlockName.Trim
                    If Not tempBlockName.ToUpper.EndsWith(".DWG") Then tempBlockName = tempBlockName & ".dwg"
                    tempFiles = My.Computer.FileSystem.GetFiles(mSymbFolder, FileIO.SearchOption.SearchAllSubDirectories, tempBlockName)

                    If tempFiles IsNot Nothing AndAlso tempFiles.Count > 0 Then

                        pLabelBlock_FullFileName = tempFiles(0)
                        pLabelBlock_FullFileName_Evaluated = True

                    End If

                End If

            End If

            If Not pLabelBlock_FullFileName_Evaluated Then

                pLabelBlock_FullFileName = ""

                If Not pLabelBlock_FullFileName_notFoundMessageOut Then

                    TORTERIOMessaging.MessageAdd2("ValisGisLabelBlock nicht gefunden, Name: '" & ValisGisLabelBlock_BlockName & "'")
                    pLabelBlock_FullFileName_notFoundMessageOut = True

                End If

            End If

        End If

        Return pLabelBlock_FullFileName

    End Function

    ''' <summary>
    ''' Each of these characters is replaced by the "$" below; spaces are not in the list.
    ''' </summary>
    Private Const disallowedCharForNAMES As String = "\/|:;"",'=*?<>"
    Private Const disallowedCharReplacement As String = "$"
    ''' <summary>
    ''' Builds the result one character at a time: upper-case umlauts and ß become two letters,
    ''' disallowed characters become "$", all else is copied. Example: "Straße/Ä" gives
    ''' "StraSSe$AE"; lower-case umlauts such as "ü" pass through unchanged. An empty input returns
    ''' ""; a Nothing input throws when Length is read.
    ''' </summary>
    Public Function convertToValidName(ByVal SourceName As String) As String

        Dim newName, tempName As String
        Dim tempChar As String


        newName = ""
        tempName = SourceName

        Do While tempName.Length > 0

            tempChar = Left(tempName, 1)

            If tempChar = "Ä" Then
                newName = newName & "AE"
            ElseIf tempChar = "Ö" Then
                newName = newName & "OE"
            ElseIf tempChar = "Ü" Then
                newName = newName & "UE"
            ElseIf tempChar = "ß" Then
                newName = newName & "SS"
            ElseIf tempChar.Trim.IndexOfAny(disallowedCharForNAMES.ToCharArray) >= 0 Then
                newName = newName & disallowedCharReplacement
            Else
                newName = newName & tempChar
            End If

            tempName = Mid(tempName, 2)

        Loop

        Return newName

    End Function

    ''' <summary>
    ''' Replaces the two byte sequences shown above with the letters they stand for, across the
    ''' whole string. Any literal "G?" is replaced too, so "WEG?" becomes "WEÄ".
    ''' </summary>
    Public Function convertOracleStr(ByVal SourceStr As String) As String

        Dim convOracleStr As String

        convOracleStr = SourceStr

        '-> Oracle hat:  Statt  "Ö" steht  "\"?"
        '-> Oracle hat:  Statt  "Ä" steht  "G?"

        If convOracleStr.Contains("""?") Then

            convOracleStr = convOracleStr.Replace("""?", "Ö")

        End If

        If convOracleStr.Contains("G?") Then

            convOracleStr = convOracleStr.Replace("G?", "Ä")

        End If

        Return convOracleStr

    End Function

End Module
