''' <summary>
''' Holds program-wide constants and switches. CKP is prefixed to every key added to the Collection
''' objects in HMapSymbols, so each lookup must build its key the same way. The *_XDataAppName
''' constants are fixed name strings, and the module flags are plain public fields.
''' ModuleEnable_Valis and ModuleEnable_AutoGraf take their values from the verify functions below
''' when the module is first initialized, and those functions return False as shown.
''' </summary>
Module M_Declaration

    ' Globales Kzp für die Id's der TORTERIO Collections
    Public Const CKP As String = "TORTERIOKey_"


    ''Indikator, ob die Verkehrsmodule enteilt oder gelöscht werden sollen....
    ''
    'Nummern aller verkehrsber. Buustragungen muüssen von 10000 bis 34999 vergeben werden
    'alle davor und danach bleiben auch in einer Verkehrs-losen Version "aktiv"
    Public Const ModuleEnabled_Verkehr As Boolean = True

    Public ModuleEnabled_DGM As Boolean = False
    Public ModuleEnabled_DGMV2 As Boolean = False
    Public ModuleEnabled_DGM_BC As Boolean = False
    Public ModuleEnabled_VerkehrDB As Boolean = True
    Public ModuleEnabled_SurveyCoding As Boolean = True

    ''' <summary>
    ''' These initializers call functions, so their values are fixed once when the module is first
    ''' accessed; later changes take effect only by assigning the fields directly.
    ''' </summary>
    Public ModuleEnable_Valis As Boolean = Valis_EnableVerify()
    Public ModuleEnable_AutoGraf As Boolean = Autograf_EnableVerify()
    Private Function Valis_EnableVerify() As Boolean
        Valis_EnableVerify = False

    End Function
    Private Function Autograf_EnableVerify() As Boolean

        Autograf_EnableVerify = False


    End Function

    Public ProductDisplayNamesList() As String = New String() _
        {"HMap", "Autograf"}

    'Fuer alle 
    Public Const HMapDWG_XDataAppName As String = "HMapDWG"
    Public Const HMapPoint_XDataAppName As String = "HMapPoint"
    Public Const HMapProfile_XDataAppName As String = "HMapProf"
    Public Const HMapProfSec_XDataAppName As String = "HMapProS"
    Public Const HMapProfVerw_XDataAppName As String = "HMapProV"
    Public Const HMapSig_XDataAppName As String = "HMapSig"
    Public Const HMapSigBoesch_XDataAppName As String = "HMapBoesch"
    Public Const HMapSigMauer_XDataAppName As String = "HMapMauer"
    Public Const HMapSigZaun_XDataAppName As String = "HMapZaun"
    Public Const HMapSigTreppe_XDataAppName As String = "HMapTreppe"
    Public Const HMapVerkFlaeche_XDataAppName As String = "HMapVerkehrFlaeche"
    Public Const HMapVerkLinie_XDataAppName As String = "HMapVerkehrLinie"
    Public Const HMapVerkParkplatzFlaeche_XDataAppName As String = "HMapParkplatzFlaeche"
    Public Const HMapSig_Sep As String = "$"
    Public Const HMapProf_Sep As String = "$"
    Public Const HMapAchsStat_XDataAppName As String = "HMapAchsStat"

    Public Const HMapAsciiConfigFileName As String = "..\AsciiFormats.dat"
    Public Const HMapAsciiConfigFileNameBASE As String = "..\AsciiFormats_base.dat"

    ''' <summary>
    ''' The doubled quote inside the literal is a single character, so the string holds twelve
    ''' characters: \ / | : ; " ' = * ? &lt; &gt;.
    ''' </summary>
    Public Const DisallowedCharForNAMES As String = "\/|:;""'=*?<>"
End Module
