Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.7.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<TORTERIOAcadAppsPath>\Symbols\HMap")>  _
        Public Property HMapSymbolDir() As String
            Get
                Return CType(Me("HMapSymbolDir"),String)
            End Get
            Set
                Me("HMapSymbolDir") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property LastSelected_COMB_AcadBlockCodeGroups() As String
            Get
                Return CType(Me("LastSelected_COMB_AcadBlockCodeGroups"),String)
            End Get
            Set
                Me("LastSelected_COMB_AcadBlockCodeGroups") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property AppForm_Point_RotateToView() As Boolean
            Get
                Return CType(Me("AppForm_Point_RotateToView"),Boolean)
            End Get
            Set
                Me("AppForm_Point_RotateToView") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property AppForm_Point_Zto0() As Boolean
            Get
                Return CType(Me("AppForm_Point_Zto0"),Boolean)
            End Get
            Set
                Me("AppForm_Point_Zto0") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property AppForm_Point_VorgabePNR() As String
            Get
                Return CType(Me("AppForm_Point_VorgabePNR"),String)
            End Get
            Set
                Me("AppForm_Point_VorgabePNR") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<TORTERIOAcadAppsPath>\HMapNET\SymbInsertRotFunctions.cfg")>  _
        Public Property HMapConfigFile_AutoRotate() As String
            Get
                Return CType(Me("HMapConfigFile_AutoRotate"),String)
            End Get
            Set
                Me("HMapConfigFile_AutoRotate") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<TORTERIOAcadAppsPath>\HMapNET\TextLesbar.cfg")>  _
        Public Property HMapConfigFile_Textlesbar() As String
            Get
                Return CType(Me("HMapConfigFile_Textlesbar"),String)
            End Get
            Set
                Me("HMapConfigFile_Textlesbar") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property AppForm_Point_KGNrUsed() As Boolean
            Get
                Return CType(Me("AppForm_Point_KGNrUsed"),Boolean)
            End Get
            Set
                Me("AppForm_Point_KGNrUsed") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<TORTERIOAcadAppsPath>\Vorlagen\20.0\HMap99_allblocksDkmHMap.dwt")>  _
        Public Property HMapTemplateFile() As String
            Get
                Return CType(Me("HMapTemplateFile"),String)
            End Get
            Set
                Me("HMapTemplateFile") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
        Public Property HMapPnt_HeightDecPlaces() As Short
            Get
                Return CType(Me("HMapPnt_HeightDecPlaces"),Short)
            End Get
            Set
                Me("HMapPnt_HeightDecPlaces") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute(".")>  _
        Public Property HMapPnt_HeightDecSep() As String
            Get
                Return CType(Me("HMapPnt_HeightDecSep"),String)
            End Get
            Set
                Me("HMapPnt_HeightDecSep") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapDGM_UpdateRaisesEvent() As Boolean
            Get
                Return CType(Me("HMapDGM_UpdateRaisesEvent"),Boolean)
            End Get
            Set
                Me("HMapDGM_UpdateRaisesEvent") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property AppForm_AsciiFile() As String
            Get
                Return CType(Me("AppForm_AsciiFile"),String)
            End Get
            Set
                Me("AppForm_AsciiFile") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("4")>  _
        Public Property AppForm_AsciiExport_DecPlacesCoordinates() As String
            Get
                Return CType(Me("AppForm_AsciiExport_DecPlacesCoordinates"),String)
            End Get
            Set
                Me("AppForm_AsciiExport_DecPlacesCoordinates") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("4")>  _
        Public Property AppForm_AsciiExport_DecPlacesHeight() As String
            Get
                Return CType(Me("AppForm_AsciiExport_DecPlacesHeight"),String)
            End Get
            Set
                Me("AppForm_AsciiExport_DecPlacesHeight") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property AppForm_AsciiFormatName() As String
            Get
                Return CType(Me("AppForm_AsciiFormatName"),String)
            End Get
            Set
                Me("AppForm_AsciiFormatName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMK13")>  _
        Public Property AppForm_AsciiInOut_DefaultSymbolName() As String
            Get
                Return CType(Me("AppForm_AsciiInOut_DefaultSymbolName"),String)
            End Get
            Set
                Me("AppForm_AsciiInOut_DefaultSymbolName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMap_Pnt")>  _
        Public Property AppForm_AsciiInOut_DefaultLayerName() As String
            Get
                Return CType(Me("AppForm_AsciiInOut_DefaultLayerName"),String)
            End Get
            Set
                Me("AppForm_AsciiInOut_DefaultLayerName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property AppForm_AsciiInOut_ToCombinedLayer() As Boolean
            Get
                Return CType(Me("AppForm_AsciiInOut_ToCombinedLayer"),Boolean)
            End Get
            Set
                Me("AppForm_AsciiInOut_ToCombinedLayer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("20")>  _
        Public Property HMapSig_BoeschDistLong() As Double
            Get
                Return CType(Me("HMapSig_BoeschDistLong"),Double)
            End Get
            Set
                Me("HMapSig_BoeschDistLong") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property HMapSig_BoeschDistShort() As Double
            Get
                Return CType(Me("HMapSig_BoeschDistShort"),Double)
            End Get
            Set
                Me("HMapSig_BoeschDistShort") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("6")>  _
        Public Property HMapSig_BoeschDist() As Double
            Get
                Return CType(Me("HMapSig_BoeschDist"),Double)
            End Get
            Set
                Me("HMapSig_BoeschDist") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapSig_BoeschSigLines")>  _
        Public Property HMapSig_BoeschSigLineLayer() As String
            Get
                Return CType(Me("HMapSig_BoeschSigLineLayer"),String)
            End Get
            Set
                Me("HMapSig_BoeschSigLineLayer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("40")>  _
        Public Property HMapSig_BoeschSigLineLayerColor() As Short
            Get
                Return CType(Me("HMapSig_BoeschSigLineLayerColor"),Short)
            End Get
            Set
                Me("HMapSig_BoeschSigLineLayerColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("6")>  _
        Public Property HMapSig_MauerDist() As Double
            Get
                Return CType(Me("HMapSig_MauerDist"),Double)
            End Get
            Set
                Me("HMapSig_MauerDist") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.5")>  _
        Public Property HMapSig_MauerDist2() As Double
            Get
                Return CType(Me("HMapSig_MauerDist2"),Double)
            End Get
            Set
                Me("HMapSig_MauerDist2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapSig_MauerSigLines")>  _
        Public Property HMapSig_MauerSigLineLayer() As String
            Get
                Return CType(Me("HMapSig_MauerSigLineLayer"),String)
            End Get
            Set
                Me("HMapSig_MauerSigLineLayer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property HMapSig_BoeschCalcType() As Integer
            Get
                Return CType(Me("HMapSig_BoeschCalcType"),Integer)
            End Get
            Set
                Me("HMapSig_BoeschCalcType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property HMapSig_MauerCalcType() As Integer
            Get
                Return CType(Me("HMapSig_MauerCalcType"),Integer)
            End Get
            Set
                Me("HMapSig_MauerCalcType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("40")>  _
        Public Property HMapSig_MauerSigLineLayerColor() As Short
            Get
                Return CType(Me("HMapSig_MauerSigLineLayerColor"),Short)
            End Get
            Set
                Me("HMapSig_MauerSigLineLayerColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapSig_ZaunSigLines")>  _
        Public Property HMapSig_ZaunSigLineLayer() As String
            Get
                Return CType(Me("HMapSig_ZaunSigLineLayer"),String)
            End Get
            Set
                Me("HMapSig_ZaunSigLineLayer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property HMapSig_ZaunCalcType() As Integer
            Get
                Return CType(Me("HMapSig_ZaunCalcType"),Integer)
            End Get
            Set
                Me("HMapSig_ZaunCalcType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("40")>  _
        Public Property HMapSig_ZaunSigLineLayerColor() As Short
            Get
                Return CType(Me("HMapSig_ZaunSigLineLayerColor"),Short)
            End Get
            Set
                Me("HMapSig_ZaunSigLineLayerColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("6")>  _
        Public Property HMapSig_ZaunDist() As Double
            Get
                Return CType(Me("HMapSig_ZaunDist"),Double)
            End Get
            Set
                Me("HMapSig_ZaunDist") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1.5")>  _
        Public Property HMapSig_ZaunDist2() As Double
            Get
                Return CType(Me("HMapSig_ZaunDist2"),Double)
            End Get
            Set
                Me("HMapSig_ZaunDist2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMap_Sperr_01")>  _
        Public Property HMapDim_StyleNameSperrmass() As String
            Get
                Return CType(Me("HMapDim_StyleNameSperrmass"),String)
            End Get
            Set
                Me("HMapDim_StyleNameSperrmass") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapBem")>  _
        Public Property HMapDim_Layer() As String
            Get
                Return CType(Me("HMapDim_Layer"),String)
            End Get
            Set
                Me("HMapDim_Layer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property HMapDim_LayerColor() As Short
            Get
                Return CType(Me("HMapDim_LayerColor"),Short)
            End Get
            Set
                Me("HMapDim_LayerColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapDim_OnActiveLayer() As Boolean
            Get
                Return CType(Me("HMapDim_OnActiveLayer"),Boolean)
            End Get
            Set
                Me("HMapDim_OnActiveLayer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMap_Lauf_01")>  _
        Public Property HMapDim_StyleNameLaufmass() As String
            Get
                Return CType(Me("HMapDim_StyleNameLaufmass"),String)
            End Get
            Set
                Me("HMapDim_StyleNameLaufmass") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\WORK\TORTERIOAcadAppsBaseNET")>  _
        Public Property TORTERIOAcadAppsPath() As String
            Get
                Return CType(Me("TORTERIOAcadAppsPath"),String)
            End Get
            Set
                Me("TORTERIOAcadAppsPath") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapPro_ProfilLinie")>  _
        Public Property HMapPro_ProfLineLayer() As String
            Get
                Return CType(Me("HMapPro_ProfLineLayer"),String)
            End Get
            Set
                Me("HMapPro_ProfLineLayer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapPro_ProfLineLayerColor() As Short
            Get
                Return CType(Me("HMapPro_ProfLineLayerColor"),Short)
            End Get
            Set
                Me("HMapPro_ProfLineLayerColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapPro_DiagRef")>  _
        Public Property HMapPro_AxisLineLayer() As String
            Get
                Return CType(Me("HMapPro_AxisLineLayer"),String)
            End Get
            Set
                Me("HMapPro_AxisLineLayer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property HMapPro_AxisLineLayerColor() As Short
            Get
                Return CType(Me("HMapPro_AxisLineLayerColor"),Short)
            End Get
            Set
                Me("HMapPro_AxisLineLayerColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapPro_PntLine")>  _
        Public Property HMapPro_PntLineLayer() As String
            Get
                Return CType(Me("HMapPro_PntLineLayer"),String)
            End Get
            Set
                Me("HMapPro_PntLineLayer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property HMapPro_PntLineLayerColor() As Short
            Get
                Return CType(Me("HMapPro_PntLineLayerColor"),Short)
            End Get
            Set
                Me("HMapPro_PntLineLayerColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapPro_PntText")>  _
        Public Property HMapPro_PntTextLayer() As String
            Get
                Return CType(Me("HMapPro_PntTextLayer"),String)
            End Get
            Set
                Me("HMapPro_PntTextLayer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("5")>  _
        Public Property HMapPro_PntTextLayerColor() As Short
            Get
                Return CType(Me("HMapPro_PntTextLayerColor"),Short)
            End Get
            Set
                Me("HMapPro_PntTextLayerColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapPro_ProfText")>  _
        Public Property HMapPro_ProfTextLayer() As String
            Get
                Return CType(Me("HMapPro_ProfTextLayer"),String)
            End Get
            Set
                Me("HMapPro_ProfTextLayer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("5")>  _
        Public Property HMapPro_ProfTextLayerColor() As Short
            Get
                Return CType(Me("HMapPro_ProfTextLayerColor"),Short)
            End Get
            Set
                Me("HMapPro_ProfTextLayerColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapPro_PntManuell")>  _
        Public Property HMapPro_PntManuellLayer() As String
            Get
                Return CType(Me("HMapPro_PntManuellLayer"),String)
            End Get
            Set
                Me("HMapPro_PntManuellLayer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property HMapPro_PntManuellLayerColor() As Short
            Get
                Return CType(Me("HMapPro_PntManuellLayerColor"),Short)
            End Get
            Set
                Me("HMapPro_PntManuellLayerColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapPro_PntLineXShow() As Boolean
            Get
                Return CType(Me("HMapPro_PntLineXShow"),Boolean)
            End Get
            Set
                Me("HMapPro_PntLineXShow") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapPro_PntTextShow() As Boolean
            Get
                Return CType(Me("HMapPro_PntTextShow"),Boolean)
            End Get
            Set
                Me("HMapPro_PntTextShow") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapPro_AxisTextXShow() As Boolean
            Get
                Return CType(Me("HMapPro_AxisTextXShow"),Boolean)
            End Get
            Set
                Me("HMapPro_AxisTextXShow") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapPro_AxisTextYShow() As Boolean
            Get
                Return CType(Me("HMapPro_AxisTextYShow"),Boolean)
            End Get
            Set
                Me("HMapPro_AxisTextYShow") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapPro_AxisLineShow() As Boolean
            Get
                Return CType(Me("HMapPro_AxisLineShow"),Boolean)
            End Get
            Set
                Me("HMapPro_AxisLineShow") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapPro_AxisTicsYShow() As Boolean
            Get
                Return CType(Me("HMapPro_AxisTicsYShow"),Boolean)
            End Get
            Set
                Me("HMapPro_AxisTicsYShow") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("20")>  _
        Public Property HMapPro_AxisTicsXInterval() As Double
            Get
                Return CType(Me("HMapPro_AxisTicsXInterval"),Double)
            End Get
            Set
                Me("HMapPro_AxisTicsXInterval") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapPro_AxisTicsYInterval() As Double
            Get
                Return CType(Me("HMapPro_AxisTicsYInterval"),Double)
            End Get
            Set
                Me("HMapPro_AxisTicsYInterval") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapPro_PntLineYShow() As Boolean
            Get
                Return CType(Me("HMapPro_PntLineYShow"),Boolean)
            End Get
            Set
                Me("HMapPro_PntLineYShow") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapPro_AxisTicsXShow() As Boolean
            Get
                Return CType(Me("HMapPro_AxisTicsXShow"),Boolean)
            End Get
            Set
                Me("HMapPro_AxisTicsXShow") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapPro_Tics")>  _
        Public Property HMapPro_AxisTicsLayer() As String
            Get
                Return CType(Me("HMapPro_AxisTicsLayer"),String)
            End Get
            Set
                Me("HMapPro_AxisTicsLayer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("5")>  _
        Public Property HMapPro_AxisTicsLayerColor() As Short
            Get
                Return CType(Me("HMapPro_AxisTicsLayerColor"),Short)
            End Get
            Set
                Me("HMapPro_AxisTicsLayerColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapProfilBeschriftungXSkala")>  _
        Public Property HMapPro_AxisTicsXBlockName() As String
            Get
                Return CType(Me("HMapPro_AxisTicsXBlockName"),String)
            End Get
            Set
                Me("HMapPro_AxisTicsXBlockName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapProfilBeschriftungYSkala")>  _
        Public Property HMapPro_AxisTicsYBlockName() As String
            Get
                Return CType(Me("HMapPro_AxisTicsYBlockName"),String)
            End Get
            Set
                Me("HMapPro_AxisTicsYBlockName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapPro_DiagScaleAll() As Double
            Get
                Return CType(Me("HMapPro_DiagScaleAll"),Double)
            End Get
            Set
                Me("HMapPro_DiagScaleAll") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property HMapPro_DiagScaleX() As Double
            Get
                Return CType(Me("HMapPro_DiagScaleX"),Double)
            End Get
            Set
                Me("HMapPro_DiagScaleX") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property HMapPro_DiagScaleY() As Double
            Get
                Return CType(Me("HMapPro_DiagScaleY"),Double)
            End Get
            Set
                Me("HMapPro_DiagScaleY") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapPro_AxisTextXScale() As Double
            Get
                Return CType(Me("HMapPro_AxisTextXScale"),Double)
            End Get
            Set
                Me("HMapPro_AxisTextXScale") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapPro_AxisTextYScale() As Double
            Get
                Return CType(Me("HMapPro_AxisTextYScale"),Double)
            End Get
            Set
                Me("HMapPro_AxisTextYScale") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapPro_PntTextScaleDGM() As Double
            Get
                Return CType(Me("HMapPro_PntTextScaleDGM"),Double)
            End Get
            Set
                Me("HMapPro_PntTextScaleDGM") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapPro_BlrefShow() As Boolean
            Get
                Return CType(Me("HMapPro_BlrefShow"),Boolean)
            End Get
            Set
                Me("HMapPro_BlrefShow") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property HMapSig_BoeschStep() As Integer
            Get
                Return CType(Me("HMapSig_BoeschStep"),Integer)
            End Get
            Set
                Me("HMapSig_BoeschStep") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property HMapSig_BoeschLenType() As Integer
            Get
                Return CType(Me("HMapSig_BoeschLenType"),Integer)
            End Get
            Set
                Me("HMapSig_BoeschLenType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapPro_ShowHeightZero() As Boolean
            Get
                Return CType(Me("HMapPro_ShowHeightZero"),Boolean)
            End Get
            Set
                Me("HMapPro_ShowHeightZero") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapProfilBeschriftungXAchseBB")>  _
        Public Property HMapPro_AxisPntXBlockName() As String
            Get
                Return CType(Me("HMapPro_AxisPntXBlockName"),String)
            End Get
            Set
                Me("HMapPro_AxisPntXBlockName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapProfilBeschriftungYAchse")>  _
        Public Property HMapPro_AxisPntYBlockName() As String
            Get
                Return CType(Me("HMapPro_AxisPntYBlockName"),String)
            End Get
            Set
                Me("HMapPro_AxisPntYBlockName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapProfilBeschriftung00")>  _
        Public Property HMapPro_BaseBlockName() As String
            Get
                Return CType(Me("HMapPro_BaseBlockName"),String)
            End Get
            Set
                Me("HMapPro_BaseBlockName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapProfilBeschriftungPAchse")>  _
        Public Property HMapPro_PLinePntBlockName() As String
            Get
                Return CType(Me("HMapPro_PLinePntBlockName"),String)
            End Get
            Set
                Me("HMapPro_PLinePntBlockName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapDebugOutput() As Boolean
            Get
                Return CType(Me("HMapDebugOutput"),Boolean)
            End Get
            Set
                Me("HMapDebugOutput") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapDkmImport_AutoReplace() As Boolean
            Get
                Return CType(Me("HMapDkmImport_AutoReplace"),Boolean)
            End Get
            Set
                Me("HMapDkmImport_AutoReplace") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<TORTERIOAcadAppsPath>\HMapNET\VerkehrFormats.dat")>  _
        Public Property HMapConfigFile_Verkehr() As String
            Get
                Return CType(Me("HMapConfigFile_Verkehr"),String)
            End Get
            Set
                Me("HMapConfigFile_Verkehr") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapVerk_VZScaleFromMassstab() As Boolean
            Get
                Return CType(Me("HMapVerk_VZScaleFromMassstab"),Boolean)
            End Get
            Set
                Me("HMapVerk_VZScaleFromMassstab") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<TORTERIOAcadAppsPath>\HMapNET\SymbViewRotFunctions.cfg")>  _
        Public Property HMapConfigFile_SymbViewRotate() As String
            Get
                Return CType(Me("HMapConfigFile_SymbViewRotate"),String)
            End Get
            Set
                Me("HMapConfigFile_SymbViewRotate") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("TS2")>  _
        Public Property HMapSymbName_Gnr1zeilig() As String
            Get
                Return CType(Me("HMapSymbName_Gnr1zeilig"),String)
            End Get
            Set
                Me("HMapSymbName_Gnr1zeilig") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("TS4")>  _
        Public Property HMapSymbName_Gnr2zeilig() As String
            Get
                Return CType(Me("HMapSymbName_Gnr2zeilig"),String)
            End Get
            Set
                Me("HMapSymbName_Gnr2zeilig") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("TS2_U")>  _
        Public Property HMapSymbName_Gnr1zeiligGK() As String
            Get
                Return CType(Me("HMapSymbName_Gnr1zeiligGK"),String)
            End Get
            Set
                Me("HMapSymbName_Gnr1zeiligGK") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("TS4_U")>  _
        Public Property HMapSymbName_Gnr2zeiligGK() As String
            Get
                Return CType(Me("HMapSymbName_Gnr2zeiligGK"),String)
            End Get
            Set
                Me("HMapSymbName_Gnr2zeiligGK") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("X-B1")>  _
        Public Property HMapSymbLayer_Gnr() As String
            Get
                Return CType(Me("HMapSymbLayer_Gnr"),String)
            End Get
            Set
                Me("HMapSymbLayer_Gnr") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("EIGENTUEMER")>  _
        Public Property HMapSymbLayer_Eigentuemer() As String
            Get
                Return CType(Me("HMapSymbLayer_Eigentuemer"),String)
            End Get
            Set
                Me("HMapSymbLayer_Eigentuemer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("GDS5")>  _
        Public Property HMapSymbName_HektMark() As String
            Get
                Return CType(Me("HMapSymbName_HektMark"),String)
            End Get
            Set
                Me("HMapSymbName_HektMark") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("GDS6")>  _
        Public Property HMapSymbName_HektText() As String
            Get
                Return CType(Me("HMapSymbName_HektText"),String)
            End Get
            Set
                Me("HMapSymbName_HektText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("K-P")>  _
        Public Property HMapSymbLayer_HektMark() As String
            Get
                Return CType(Me("HMapSymbLayer_HektMark"),String)
            End Get
            Set
                Me("HMapSymbLayer_HektMark") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("K-S")>  _
        Public Property HMapSymbLayer_HektText() As String
            Get
                Return CType(Me("HMapSymbLayer_HektText"),String)
            End Get
            Set
                Me("HMapSymbLayer_HektText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.25")>  _
        Public Property HMapVerk_BoundarySegDist() As Double
            Get
                Return CType(Me("HMapVerk_BoundarySegDist"),Double)
            End Get
            Set
                Me("HMapVerk_BoundarySegDist") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapPro_PntSymbEval() As Boolean
            Get
                Return CType(Me("HMapPro_PntSymbEval"),Boolean)
            End Get
            Set
                Me("HMapPro_PntSymbEval") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapPro_ProfPntSymbol")>  _
        Public Property HMapPro_PntSymbLayer() As String
            Get
                Return CType(Me("HMapPro_PntSymbLayer"),String)
            End Get
            Set
                Me("HMapPro_PntSymbLayer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("5")>  _
        Public Property HMapPro_PntSymbLayerColor() As Short
            Get
                Return CType(Me("HMapPro_PntSymbLayerColor"),Short)
            End Get
            Set
                Me("HMapPro_PntSymbLayerColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapPro_AutoUpdate() As Boolean
            Get
                Return CType(Me("HMapPro_AutoUpdate"),Boolean)
            End Get
            Set
                Me("HMapPro_AutoUpdate") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapAsciiInOut_ImportIncludeNoPNR() As Boolean
            Get
                Return CType(Me("HMapAsciiInOut_ImportIncludeNoPNR"),Boolean)
            End Get
            Set
                Me("HMapAsciiInOut_ImportIncludeNoPNR") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapAsciiInOut_ExportIncludeNoPNR() As Boolean
            Get
                Return CType(Me("HMapAsciiInOut_ExportIncludeNoPNR"),Boolean)
            End Get
            Set
                Me("HMapAsciiInOut_ExportIncludeNoPNR") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property ProjectTo3DTolerance() As Double
            Get
                Return CType(Me("ProjectTo3DTolerance"),Double)
            End Get
            Set
                Me("ProjectTo3DTolerance") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapPro_AsciiExportOpt_BezAs2Lines() As Boolean
            Get
                Return CType(Me("HMapPro_AsciiExportOpt_BezAs2Lines"),Boolean)
            End Get
            Set
                Me("HMapPro_AsciiExportOpt_BezAs2Lines") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapProfilBeschriftungXAchseBB")>  _
        Public Property HMapPro_AxisPntXBlockName2() As String
            Get
                Return CType(Me("HMapPro_AxisPntXBlockName2"),String)
            End Get
            Set
                Me("HMapPro_AxisPntXBlockName2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapProfilBeschriftung002")>  _
        Public Property HMapPro_BaseBlockName2() As String
            Get
                Return CType(Me("HMapPro_BaseBlockName2"),String)
            End Get
            Set
                Me("HMapPro_BaseBlockName2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapDGM_BrkLineDraw_AutoUpdate() As Boolean
            Get
                Return CType(Me("HMapDGM_BrkLineDraw_AutoUpdate"),Boolean)
            End Get
            Set
                Me("HMapDGM_BrkLineDraw_AutoUpdate") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapDGM_CutObjSlopeCut() As Double
            Get
                Return CType(Me("HMapDGM_CutObjSlopeCut"),Double)
            End Get
            Set
                Me("HMapDGM_CutObjSlopeCut") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapDGM_CutObjSlopeFill() As Double
            Get
                Return CType(Me("HMapDGM_CutObjSlopeFill"),Double)
            End Get
            Set
                Me("HMapDGM_CutObjSlopeFill") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.2")>  _
        Public Property HMapDGM_ProjectArcSegDist() As Double
            Get
                Return CType(Me("HMapDGM_ProjectArcSegDist"),Double)
            End Get
            Set
                Me("HMapDGM_ProjectArcSegDist") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapDraw_LastConfig() As String
            Get
                Return CType(Me("HMapDraw_LastConfig"),String)
            End Get
            Set
                Me("HMapDraw_LastConfig") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property AppForm_AsciiInOut_CodeListUse() As Boolean
            Get
                Return CType(Me("AppForm_AsciiInOut_CodeListUse"),Boolean)
            End Get
            Set
                Me("AppForm_AsciiInOut_CodeListUse") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property AppForm_AsciiInOut_CodeListFilename() As String
            Get
                Return CType(Me("AppForm_AsciiInOut_CodeListFilename"),String)
            End Get
            Set
                Me("AppForm_AsciiInOut_CodeListFilename") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMap_Rechtw_01")>  _
        Public Property HMapDim_StyleNameRechtWinkelMass() As String
            Get
                Return CType(Me("HMapDim_StyleNameRechtWinkelMass"),String)
            End Get
            Set
                Me("HMapDim_StyleNameRechtWinkelMass") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\")>  _
        Public Property HMapConfigDirectory_XmlExport() As String
            Get
                Return CType(Me("HMapConfigDirectory_XmlExport"),String)
            End Get
            Set
                Me("HMapConfigDirectory_XmlExport") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapAsciiInOut_LayerFieldName() As String
            Get
                Return CType(Me("HMapAsciiInOut_LayerFieldName"),String)
            End Get
            Set
                Me("HMapAsciiInOut_LayerFieldName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapSurveyCoding_LastConfig() As String
            Get
                Return CType(Me("HMapSurveyCoding_LastConfig"),String)
            End Get
            Set
                Me("HMapSurveyCoding_LastConfig") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
        Public Property HMapVerk_UseProgVersion() As Integer
            Get
                Return CType(Me("HMapVerk_UseProgVersion"),Integer)
            End Get
            Set
                Me("HMapVerk_UseProgVersion") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<TORTERIOAcadAppsPath>\Symbols\HMap\Fahrzeuge\ViewTOP")>  _
        Public Property HMapVerkVerkehrFzgTopView_Directory() As String
            Get
                Return CType(Me("HMapVerkVerkehrFzgTopView_Directory"),String)
            End Get
            Set
                Me("HMapVerkVerkehrFzgTopView_Directory") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapVerk_ParkPlatzFzg")>  _
        Public Property HMapVerkVerkehrFzgTopView_Layer() As String
            Get
                Return CType(Me("HMapVerkVerkehrFzgTopView_Layer"),String)
            End Get
            Set
                Me("HMapVerkVerkehrFzgTopView_Layer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-1")>  _
        Public Property HMapPnt_XYDecPlaces_PropGrid() As Short
            Get
                Return CType(Me("HMapPnt_XYDecPlaces_PropGrid"),Short)
            End Get
            Set
                Me("HMapPnt_XYDecPlaces_PropGrid") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-1")>  _
        Public Property HMapPnt_ZDecPlaces_PropGrid() As Short
            Get
                Return CType(Me("HMapPnt_ZDecPlaces_PropGrid"),Short)
            End Get
            Set
                Me("HMapPnt_ZDecPlaces_PropGrid") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMap_GstBeschriftung_FileName_GstToEz() As String
            Get
                Return CType(Me("HMap_GstBeschriftung_FileName_GstToEz"),String)
            End Get
            Set
                Me("HMap_GstBeschriftung_FileName_GstToEz") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMap_GstBeschriftung_FileName_EzToEigentuemer() As String
            Get
                Return CType(Me("HMap_GstBeschriftung_FileName_EzToEigentuemer"),String)
            End Get
            Set
                Me("HMap_GstBeschriftung_FileName_EzToEigentuemer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMap_GstBeschriftung_BlockName() As String
            Get
                Return CType(Me("HMap_GstBeschriftung_BlockName"),String)
            End Get
            Set
                Me("HMap_GstBeschriftung_BlockName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMap_GstBeschriftung_LayerName() As String
            Get
                Return CType(Me("HMap_GstBeschriftung_LayerName"),String)
            End Get
            Set
                Me("HMap_GstBeschriftung_LayerName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMap_GstBeschriftung_BlockPosReassign() As Boolean
            Get
                Return CType(Me("HMap_GstBeschriftung_BlockPosReassign"),Boolean)
            End Get
            Set
                Me("HMap_GstBeschriftung_BlockPosReassign") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0,-3")>  _
        Public Property HMap_GstBeschriftung_BlockPosRelative() As String
            Get
                Return CType(Me("HMap_GstBeschriftung_BlockPosRelative"),String)
            End Get
            Set
                Me("HMap_GstBeschriftung_BlockPosRelative") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMap_BANUversion() As Integer
            Get
                Return CType(Me("HMap_BANUversion"),Integer)
            End Get
            Set
                Me("HMap_BANUversion") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapVerk_ParkPlatzAnzahl")>  _
        Public Property HMapVerkVerkehrFzgAnzahl_Layer() As String
            Get
                Return CType(Me("HMapVerkVerkehrFzgAnzahl_Layer"),String)
            End Get
            Set
                Me("HMapVerkVerkehrFzgAnzahl_Layer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapVerk_ParkPlatzNummer")>  _
        Public Property HMapVerkVerkehrParkPlatzNummer_Layer() As String
            Get
                Return CType(Me("HMapVerkVerkehrParkPlatzNummer_Layer"),String)
            End Get
            Set
                Me("HMapVerkVerkehrParkPlatzNummer_Layer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("FzgPlatzNummer.dwg")>  _
        Public Property HMapVerkVerkehrParkPlatzNummer_BlockName() As String
            Get
                Return CType(Me("HMapVerkVerkehrParkPlatzNummer_BlockName"),String)
            End Get
            Set
                Me("HMapVerkVerkehrParkPlatzNummer_BlockName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property HMapVerkVerkehrParkPlatzNummer_InsAngleRelative() As Double
            Get
                Return CType(Me("HMapVerkVerkehrParkPlatzNummer_InsAngleRelative"),Double)
            End Get
            Set
                Me("HMapVerkVerkehrParkPlatzNummer_InsAngleRelative") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapVerkVerkehrParkPlatzNummer_InsScale() As Double
            Get
                Return CType(Me("HMapVerkVerkehrParkPlatzNummer_InsScale"),Double)
            End Get
            Set
                Me("HMapVerkVerkehrParkPlatzNummer_InsScale") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property HMapVerkVerkehrParkPlatzNummer_InsMoveX() As Double
            Get
                Return CType(Me("HMapVerkVerkehrParkPlatzNummer_InsMoveX"),Double)
            End Get
            Set
                Me("HMapVerkVerkehrParkPlatzNummer_InsMoveX") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property HMapVerkVerkehrParkPlatzNummer_InsMoveY() As Double
            Get
                Return CType(Me("HMapVerkVerkehrParkPlatzNummer_InsMoveY"),Double)
            End Get
            Set
                Me("HMapVerkVerkehrParkPlatzNummer_InsMoveY") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("FzgAnzahl.dwg")>  _
        Public Property HMapVerkVerkehrFzgAnzahl_BlockName() As String
            Get
                Return CType(Me("HMapVerkVerkehrFzgAnzahl_BlockName"),String)
            End Get
            Set
                Me("HMapVerkVerkehrFzgAnzahl_BlockName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapAsciiInOut_ExportH0as0() As Boolean
            Get
                Return CType(Me("HMapAsciiInOut_ExportH0as0"),Boolean)
            End Get
            Set
                Me("HMapAsciiInOut_ExportH0as0") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property AppForm_AsciiInOut_LayerSourceToUseForImport() As String
            Get
                Return CType(Me("AppForm_AsciiInOut_LayerSourceToUseForImport"),String)
            End Get
            Set
                Me("AppForm_AsciiInOut_LayerSourceToUseForImport") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.25")>  _
        Public Property ProjectTo3DSegmentionDist() As Double
            Get
                Return CType(Me("ProjectTo3DSegmentionDist"),Double)
            End Get
            Set
                Me("ProjectTo3DSegmentionDist") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property GMLImport_SourceFolder() As String
            Get
                Return CType(Me("GMLImport_SourceFolder"),String)
            End Get
            Set
                Me("GMLImport_SourceFolder") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property GMLImport_DestDxfFile() As String
            Get
                Return CType(Me("GMLImport_DestDxfFile"),String)
            End Get
            Set
                Me("GMLImport_DestDxfFile") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<TORTERIOAcadAppsPath>\Symbols\HMap\Fahrzeuge\ViewTOP_BehindertenSymb")>  _
        Public Property HMapVerkVerkehrFzgTopViewBehindertenFzg_Directory() As String
            Get
                Return CType(Me("HMapVerkVerkehrFzgTopViewBehindertenFzg_Directory"),String)
            End Get
            Set
                Me("HMapVerkVerkehrFzgTopViewBehindertenFzg_Directory") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMap_GstBeschriftung_ReplaceOESTERREICH() As Boolean
            Get
                Return CType(Me("HMap_GstBeschriftung_ReplaceOESTERREICH"),Boolean)
            End Get
            Set
                Me("HMap_GstBeschriftung_ReplaceOESTERREICH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.2")>  _
        Public Property HMapArcSegmentation_DGM_ChordHeight() As Double
            Get
                Return CType(Me("HMapArcSegmentation_DGM_ChordHeight"),Double)
            End Get
            Set
                Me("HMapArcSegmentation_DGM_ChordHeight") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.005")>  _
        Public Property HMapArcSegmentation_Verkehr_ChordHeight() As Double
            Get
                Return CType(Me("HMapArcSegmentation_Verkehr_ChordHeight"),Double)
            End Get
            Set
                Me("HMapArcSegmentation_Verkehr_ChordHeight") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property HMapPnt_Renumber_MaxDistToPoly() As Double
            Get
                Return CType(Me("HMapPnt_Renumber_MaxDistToPoly"),Double)
            End Get
            Set
                Me("HMapPnt_Renumber_MaxDistToPoly") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property AppForm_PanDGM_visible() As Boolean
            Get
                Return CType(Me("AppForm_PanDGM_visible"),Boolean)
            End Get
            Set
                Me("AppForm_PanDGM_visible") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property IFCFileSelectedPreviously() As String
            Get
                Return CType(Me("IFCFileSelectedPreviously"),String)
            End Get
            Set
                Me("IFCFileSelectedPreviously") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapPro*PROJ*")>  _
        Public Property HMapPro_ProjGeom_LayerFilter() As String
            Get
                Return CType(Me("HMapPro_ProjGeom_LayerFilter"),String)
            End Get
            Set
                Me("HMapPro_ProjGeom_LayerFilter") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapPro_ProfTextLTG")>  _
        Public Property HMapPro_ProfTextLayerLTG() As String
            Get
                Return CType(Me("HMapPro_ProfTextLayerLTG"),String)
            End Get
            Set
                Me("HMapPro_ProfTextLayerLTG") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("30")>  _
        Public Property HMapPro_ProfTextLayerColorLTG() As Short
            Get
                Return CType(Me("HMapPro_ProfTextLayerColorLTG"),Short)
            End Get
            Set
                Me("HMapPro_ProfTextLayerColorLTG") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapPro_ProfilLinie2")>  _
        Public Property HMapPro_ProfLineLayer2() As String
            Get
                Return CType(Me("HMapPro_ProfLineLayer2"),String)
            End Get
            Set
                Me("HMapPro_ProfLineLayer2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("30")>  _
        Public Property HMapPro_ProfLineLayerColor2() As Short
            Get
                Return CType(Me("HMapPro_ProfLineLayerColor2"),Short)
            End Get
            Set
                Me("HMapPro_ProfLineLayerColor2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapSymbolDirPreferred() As String
            Get
                Return CType(Me("HMapSymbolDirPreferred"),String)
            End Get
            Set
                Me("HMapSymbolDirPreferred") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapPro_PntLineRasterXShow() As Boolean
            Get
                Return CType(Me("HMapPro_PntLineRasterXShow"),Boolean)
            End Get
            Set
                Me("HMapPro_PntLineRasterXShow") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapPro_PntLineRasterYShow() As Boolean
            Get
                Return CType(Me("HMapPro_PntLineRasterYShow"),Boolean)
            End Get
            Set
                Me("HMapPro_PntLineRasterYShow") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapPro_RasterLinesX")>  _
        Public Property HMapPro_PntLineRasterX_Layer() As String
            Get
                Return CType(Me("HMapPro_PntLineRasterX_Layer"),String)
            End Get
            Set
                Me("HMapPro_PntLineRasterX_Layer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("252")>  _
        Public Property HMapPro_PntLineRasterX_LayerColor() As Short
            Get
                Return CType(Me("HMapPro_PntLineRasterX_LayerColor"),Short)
            End Get
            Set
                Me("HMapPro_PntLineRasterX_LayerColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapPro_RasterLinesY")>  _
        Public Property HMapPro_PntLineRasterY_Layer() As String
            Get
                Return CType(Me("HMapPro_PntLineRasterY_Layer"),String)
            End Get
            Set
                Me("HMapPro_PntLineRasterY_Layer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("252")>  _
        Public Property HMapPro_PntLineRasterY_LayerColor() As Short
            Get
                Return CType(Me("HMapPro_PntLineRasterY_LayerColor"),Short)
            End Get
            Set
                Me("HMapPro_PntLineRasterY_LayerColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapPro_BandLabelType() As Short
            Get
                Return CType(Me("HMapPro_BandLabelType"),Short)
            End Get
            Set
                Me("HMapPro_BandLabelType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapPro_PntLineRasterX_CUT() As Short
            Get
                Return CType(Me("HMapPro_PntLineRasterX_CUT"),Short)
            End Get
            Set
                Me("HMapPro_PntLineRasterX_CUT") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapProfilBeschriftungXAchseBB")>  _
        Public Property HMapPro_AxisPntXBlockNameINTERVAL() As String
            Get
                Return CType(Me("HMapPro_AxisPntXBlockNameINTERVAL"),String)
            End Get
            Set
                Me("HMapPro_AxisPntXBlockNameINTERVAL") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapPro_ProfTextInterval")>  _
        Public Property HMapPro_ProfTextLayerINT() As String
            Get
                Return CType(Me("HMapPro_ProfTextLayerINT"),String)
            End Get
            Set
                Me("HMapPro_ProfTextLayerINT") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("252")>  _
        Public Property HMapPro_ProfTextLayerColorINT() As Short
            Get
                Return CType(Me("HMapPro_ProfTextLayerColorINT"),Short)
            End Get
            Set
                Me("HMapPro_ProfTextLayerColorINT") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapPro_PntTextScaleLTG() As Double
            Get
                Return CType(Me("HMapPro_PntTextScaleLTG"),Double)
            End Get
            Set
                Me("HMapPro_PntTextScaleLTG") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapPro_PntLineRasterXCUT() As Short
            Get
                Return CType(Me("HMapPro_PntLineRasterXCUT"),Short)
            End Get
            Set
                Me("HMapPro_PntLineRasterXCUT") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property HMapPro_SectionPoint_BlockPosition() As Integer
            Get
                Return CType(Me("HMapPro_SectionPoint_BlockPosition"),Integer)
            End Get
            Set
                Me("HMapPro_SectionPoint_BlockPosition") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property HMapPro_SectionPoint_AddDistY() As Double
            Get
                Return CType(Me("HMapPro_SectionPoint_AddDistY"),Double)
            End Get
            Set
                Me("HMapPro_SectionPoint_AddDistY") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapProfilBeschriftungSection")>  _
        Public Property HMapPro_SectionPoint_BlockName() As String
            Get
                Return CType(Me("HMapPro_SectionPoint_BlockName"),String)
            End Get
            Set
                Me("HMapPro_SectionPoint_BlockName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapPro_SectionPoint_SourceCurveLayer() As String
            Get
                Return CType(Me("HMapPro_SectionPoint_SourceCurveLayer"),String)
            End Get
            Set
                Me("HMapPro_SectionPoint_SourceCurveLayer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapPro_SectionPoint")>  _
        Public Property HMapPro_SectionPoint_LayerName() As String
            Get
                Return CType(Me("HMapPro_SectionPoint_LayerName"),String)
            End Get
            Set
                Me("HMapPro_SectionPoint_LayerName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ModuleUse_Valis() As Boolean
            Get
                Return CType(Me("ModuleUse_Valis"),Boolean)
            End Get
            Set
                Me("ModuleUse_Valis") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ModuleUse_Autograf() As Boolean
            Get
                Return CType(Me("ModuleUse_Autograf"),Boolean)
            End Get
            Set
                Me("ModuleUse_Autograf") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1000")>  _
        Public Property HMapAG_DEFAULTS_DwgDrawingScale() As Double
            Get
                Return CType(Me("HMapAG_DEFAULTS_DwgDrawingScale"),Double)
            End Get
            Set
                Me("HMapAG_DEFAULTS_DwgDrawingScale") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property HMapAG_DEFAULTS_DwgDrawingOrientation() As Double
            Get
                Return CType(Me("HMapAG_DEFAULTS_DwgDrawingOrientation"),Double)
            End Get
            Set
                Me("HMapAG_DEFAULTS_DwgDrawingOrientation") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapAG_DEFAULTS_DwgDrawingGDDFile() As String
            Get
                Return CType(Me("HMapAG_DEFAULTS_DwgDrawingGDDFile"),String)
            End Get
            Set
                Me("HMapAG_DEFAULTS_DwgDrawingGDDFile") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapAG_DEFAULTS_DwgDrawingBDDFile() As String
            Get
                Return CType(Me("HMapAG_DEFAULTS_DwgDrawingBDDFile"),String)
            End Get
            Set
                Me("HMapAG_DEFAULTS_DwgDrawingBDDFile") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapAG_UC_MenuSideLeft() As Boolean
            Get
                Return CType(Me("HMapAG_UC_MenuSideLeft"),Boolean)
            End Get
            Set
                Me("HMapAG_UC_MenuSideLeft") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.49")>  _
        Public Property HMapSig_MauerOffsetDist() As Double
            Get
                Return CType(Me("HMapSig_MauerOffsetDist"),Double)
            End Get
            Set
                Me("HMapSig_MauerOffsetDist") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapAG_UC_MenuMainAsLetter() As Boolean
            Get
                Return CType(Me("HMapAG_UC_MenuMainAsLetter"),Boolean)
            End Get
            Set
                Me("HMapAG_UC_MenuMainAsLetter") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.6")>  _
        Public Property HMapSig_TreppeDist() As Double
            Get
                Return CType(Me("HMapSig_TreppeDist"),Double)
            End Get
            Set
                Me("HMapSig_TreppeDist") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
        Public Property HMapSig_TreppeType() As Integer
            Get
                Return CType(Me("HMapSig_TreppeType"),Integer)
            End Get
            Set
                Me("HMapSig_TreppeType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMapSig_TreppeSigLines")>  _
        Public Property HMapSig_TreppeSigLineLayer() As String
            Get
                Return CType(Me("HMapSig_TreppeSigLineLayer"),String)
            End Get
            Set
                Me("HMapSig_TreppeSigLineLayer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("40")>  _
        Public Property HMapSig_TreppeSigLineLayerColor() As Short
            Get
                Return CType(Me("HMapSig_TreppeSigLineLayerColor"),Short)
            End Get
            Set
                Me("HMapSig_TreppeSigLineLayerColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("32")>  _
        Public Property DwgExplorer_IconSize() As Integer
            Get
                Return CType(Me("DwgExplorer_IconSize"),Integer)
            End Get
            Set
                Me("DwgExplorer_IconSize") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property DwgExplorer_ListType() As Integer
            Get
                Return CType(Me("DwgExplorer_ListType"),Integer)
            End Get
            Set
                Me("DwgExplorer_ListType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property DwgExplorer_IconType() As Integer
            Get
                Return CType(Me("DwgExplorer_IconType"),Integer)
            End Get
            Set
                Me("DwgExplorer_IconType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property DwgExplorer_ShowNames() As Boolean
            Get
                Return CType(Me("DwgExplorer_ShowNames"),Boolean)
            End Get
            Set
                Me("DwgExplorer_ShowNames") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property DwgExplorer_ShowAttributes() As Boolean
            Get
                Return CType(Me("DwgExplorer_ShowAttributes"),Boolean)
            End Get
            Set
                Me("DwgExplorer_ShowAttributes") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DwgExplorer_Paths() As String
            Get
                Return CType(Me("DwgExplorer_Paths"),String)
            End Get
            Set
                Me("DwgExplorer_Paths") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DwgExplorer_Path() As String
            Get
                Return CType(Me("DwgExplorer_Path"),String)
            End Get
            Set
                Me("DwgExplorer_Path") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapAG_UC_MenuUseWithClick() As Boolean
            Get
                Return CType(Me("HMapAG_UC_MenuUseWithClick"),Boolean)
            End Get
            Set
                Me("HMapAG_UC_MenuUseWithClick") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property HMapAG_BlockInsert_LayerNameDefault() As String
            Get
                Return CType(Me("HMapAG_BlockInsert_LayerNameDefault"),String)
            End Get
            Set
                Me("HMapAG_BlockInsert_LayerNameDefault") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("HMK13")>  _
        Public Property HMapAG_BlockInsert_BlocknameDefault() As String
            Get
                Return CType(Me("HMapAG_BlockInsert_BlocknameDefault"),String)
            End Get
            Set
                Me("HMapAG_BlockInsert_BlocknameDefault") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("90")>  _
        Public Property HMapAG_BlockRotate_AngleDeg() As Double
            Get
                Return CType(Me("HMapAG_BlockRotate_AngleDeg"),Double)
            End Get
            Set
                Me("HMapAG_BlockRotate_AngleDeg") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapAG_BlockRotate_AngleIsRelative() As Boolean
            Get
                Return CType(Me("HMapAG_BlockRotate_AngleIsRelative"),Boolean)
            End Get
            Set
                Me("HMapAG_BlockRotate_AngleIsRelative") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapAG_BlockScale_ScaleFactor() As Double
            Get
                Return CType(Me("HMapAG_BlockScale_ScaleFactor"),Double)
            End Get
            Set
                Me("HMapAG_BlockScale_ScaleFactor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapAG_BlockScale_ScaleFactorIsRelative() As Boolean
            Get
                Return CType(Me("HMapAG_BlockScale_ScaleFactorIsRelative"),Boolean)
            End Get
            Set
                Me("HMapAG_BlockScale_ScaleFactorIsRelative") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapAG_PointFilter_PNRfrom() As String
            Get
                Return CType(Me("HMapAG_PointFilter_PNRfrom"),String)
            End Get
            Set
                Me("HMapAG_PointFilter_PNRfrom") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapAG_PointFilter_PNRto() As String
            Get
                Return CType(Me("HMapAG_PointFilter_PNRto"),String)
            End Get
            Set
                Me("HMapAG_PointFilter_PNRto") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-9999")>  _
        Public Property HMapAG_PointFilter_ELEVfrom() As Double
            Get
                Return CType(Me("HMapAG_PointFilter_ELEVfrom"),Double)
            End Get
            Set
                Me("HMapAG_PointFilter_ELEVfrom") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("9999")>  _
        Public Property HMapAG_PointFilter_ELEVto() As Double
            Get
                Return CType(Me("HMapAG_PointFilter_ELEVto"),Double)
            End Get
            Set
                Me("HMapAG_PointFilter_ELEVto") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property HMapAG_BlockManipulate_ElevValue() As Double
            Get
                Return CType(Me("HMapAG_BlockManipulate_ElevValue"),Double)
            End Get
            Set
                Me("HMapAG_BlockManipulate_ElevValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapAG_BlockManipulate_ElevValueIsRelative() As Boolean
            Get
                Return CType(Me("HMapAG_BlockManipulate_ElevValueIsRelative"),Boolean)
            End Get
            Set
                Me("HMapAG_BlockManipulate_ElevValueIsRelative") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapAG_TextScale_ScaleFactor() As Double
            Get
                Return CType(Me("HMapAG_TextScale_ScaleFactor"),Double)
            End Get
            Set
                Me("HMapAG_TextScale_ScaleFactor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapAG_TextScale_ScaleFactorIsRelative() As Boolean
            Get
                Return CType(Me("HMapAG_TextScale_ScaleFactorIsRelative"),Boolean)
            End Get
            Set
                Me("HMapAG_TextScale_ScaleFactorIsRelative") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("*")>  _
        Public Property HMapAG_PointFilter_LayerNameFilter() As String
            Get
                Return CType(Me("HMapAG_PointFilter_LayerNameFilter"),String)
            End Get
            Set
                Me("HMapAG_PointFilter_LayerNameFilter") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("*")>  _
        Public Property HMapAG_PointFilter_BlockNameFilter() As String
            Get
                Return CType(Me("HMapAG_PointFilter_BlockNameFilter"),String)
            End Get
            Set
                Me("HMapAG_PointFilter_BlockNameFilter") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Block")>  _
        Public Property HMapAG_BlockRotate_RotType() As String
            Get
                Return CType(Me("HMapAG_BlockRotate_RotType"),String)
            End Get
            Set
                Me("HMapAG_BlockRotate_RotType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("DefByWidth")>  _
        Public Property HMapAG_Mauer_DefBy() As String
            Get
                Return CType(Me("HMapAG_Mauer_DefBy"),String)
            End Get
            Set
                Me("HMapAG_Mauer_DefBy") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("dd.MM.yyyy")>  _
        Public Property HMap_DateFormat() As String
            Get
                Return CType(Me("HMap_DateFormat"),String)
            End Get
            Set
                Me("HMap_DateFormat") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Select")>  _
        Public Property HMapAG_PunktPruefen_ActionType() As String
            Get
                Return CType(Me("HMapAG_PunktPruefen_ActionType"),String)
            End Get
            Set
                Me("HMapAG_PunktPruefen_ActionType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapAG_PunktZoom_Pnr() As String
            Get
                Return CType(Me("HMapAG_PunktZoom_Pnr"),String)
            End Get
            Set
                Me("HMapAG_PunktZoom_Pnr") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapAG_PunktZoom_ZoomFactor() As Double
            Get
                Return CType(Me("HMapAG_PunktZoom_ZoomFactor"),Double)
            End Get
            Set
                Me("HMapAG_PunktZoom_ZoomFactor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapAG_BlockManipulate_ElevChange() As Boolean
            Get
                Return CType(Me("HMapAG_BlockManipulate_ElevChange"),Boolean)
            End Get
            Set
                Me("HMapAG_BlockManipulate_ElevChange") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapAG_BlockManipulate_PnrChange() As Boolean
            Get
                Return CType(Me("HMapAG_BlockManipulate_PnrChange"),Boolean)
            End Get
            Set
                Me("HMapAG_BlockManipulate_PnrChange") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapAG_PNrToCoord_as2D() As Boolean
            Get
                Return CType(Me("HMapAG_PNrToCoord_as2D"),Boolean)
            End Get
            Set
                Me("HMapAG_PNrToCoord_as2D") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<<DrawingName>>.xlsx")>  _
        Public Property HMapAG_PunktListe_FileName() As String
            Get
                Return CType(Me("HMapAG_PunktListe_FileName"),String)
            End Get
            Set
                Me("HMapAG_PunktListe_FileName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapAG_PunktListe_FileOverwrite() As Boolean
            Get
                Return CType(Me("HMapAG_PunktListe_FileOverwrite"),Boolean)
            End Get
            Set
                Me("HMapAG_PunktListe_FileOverwrite") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapAG_PunktListe_FileOpen() As Boolean
            Get
                Return CType(Me("HMapAG_PunktListe_FileOpen"),Boolean)
            End Get
            Set
                Me("HMapAG_PunktListe_FileOpen") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("4")>  _
        Public Property HMapAG_PunktListe_CoordRoundDigits() As Integer
            Get
                Return CType(Me("HMapAG_PunktListe_CoordRoundDigits"),Integer)
            End Get
            Set
                Me("HMapAG_PunktListe_CoordRoundDigits") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property HMapAG_PunktListe_ElevRoundDigits() As Integer
            Get
                Return CType(Me("HMapAG_PunktListe_ElevRoundDigits"),Integer)
            End Get
            Set
                Me("HMapAG_PunktListe_ElevRoundDigits") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("CurrentLayer")>  _
        Public Property HMapAG_3Dfrom2D_Layer() As String
            Get
                Return CType(Me("HMapAG_3Dfrom2D_Layer"),String)
            End Get
            Set
                Me("HMapAG_3Dfrom2D_Layer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.01")>  _
        Public Property HMapAG_3Dfrom2D_Tolerance() As Double
            Get
                Return CType(Me("HMapAG_3Dfrom2D_Tolerance"),Double)
            End Get
            Set
                Me("HMapAG_3Dfrom2D_Tolerance") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapAG_3Dfrom2D_EraseSource() As Boolean
            Get
                Return CType(Me("HMapAG_3Dfrom2D_EraseSource"),Boolean)
            End Get
            Set
                Me("HMapAG_3Dfrom2D_EraseSource") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapAG_TextUnderline_Double() As Boolean
            Get
                Return CType(Me("HMapAG_TextUnderline_Double"),Boolean)
            End Get
            Set
                Me("HMapAG_TextUnderline_Double") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("PointToZ")>  _
        Public Property HMapAG_PunktZtoH_Action() As String
            Get
                Return CType(Me("HMapAG_PunktZtoH_Action"),String)
            End Get
            Set
                Me("HMapAG_PunktZtoH_Action") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapAG_BlockInsert_PnrCount() As Boolean
            Get
                Return CType(Me("HMapAG_BlockInsert_PnrCount"),Boolean)
            End Get
            Set
                Me("HMapAG_BlockInsert_PnrCount") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("""Pnr/Rechts/Hoch/Z""")>  _
        Public Property HMapAG_BlockList_ColumnOrder() As String
            Get
                Return CType(Me("HMapAG_BlockList_ColumnOrder"),String)
            End Get
            Set
                Me("HMapAG_BlockList_ColumnOrder") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VALIS_ORA_ConnIP() As String
            Get
                Return CType(Me("VALIS_ORA_ConnIP"),String)
            End Get
            Set
                Me("VALIS_ORA_ConnIP") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1521")>  _
        Public Property VALIS_ORA_ConnPort() As String
            Get
                Return CType(Me("VALIS_ORA_ConnPort"),String)
            End Get
            Set
                Me("VALIS_ORA_ConnPort") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VALIS_ORA_SID() As String
            Get
                Return CType(Me("VALIS_ORA_SID"),String)
            End Get
            Set
                Me("VALIS_ORA_SID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VALIS_ORA_DBName() As String
            Get
                Return CType(Me("VALIS_ORA_DBName"),String)
            End Get
            Set
                Me("VALIS_ORA_DBName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VALIS_ORA_LoginUser() As String
            Get
                Return CType(Me("VALIS_ORA_LoginUser"),String)
            End Get
            Set
                Me("VALIS_ORA_LoginUser") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VALIS_ORA_LoginPwd() As String
            Get
                Return CType(Me("VALIS_ORA_LoginPwd"),String)
            End Get
            Set
                Me("VALIS_ORA_LoginPwd") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VALIS_EnvironmentFile() As String
            Get
                Return CType(Me("VALIS_EnvironmentFile"),String)
            End Get
            Set
                Me("VALIS_EnvironmentFile") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VALIS_PlaFolder() As String
            Get
                Return CType(Me("VALIS_PlaFolder"),String)
            End Get
            Set
                Me("VALIS_PlaFolder") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
        Public Property VALIS_QRY_Geom_ModelSpacePaperSpace() As Integer
            Get
                Return CType(Me("VALIS_QRY_Geom_ModelSpacePaperSpace"),Integer)
            End Get
            Set
                Me("VALIS_QRY_Geom_ModelSpacePaperSpace") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property VALIS_QRY_Geom_GIS_CAD() As Integer
            Get
                Return CType(Me("VALIS_QRY_Geom_GIS_CAD"),Integer)
            End Get
            Set
                Me("VALIS_QRY_Geom_GIS_CAD") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VALIS_EnvironmentLastSearchChar() As String
            Get
                Return CType(Me("VALIS_EnvironmentLastSearchChar"),String)
            End Get
            Set
                Me("VALIS_EnvironmentLastSearchChar") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property VALIS_UI_DbConnectionDetails_PanelMinimized() As Boolean
            Get
                Return CType(Me("VALIS_UI_DbConnectionDetails_PanelMinimized"),Boolean)
            End Get
            Set
                Me("VALIS_UI_DbConnectionDetails_PanelMinimized") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1000")>  _
        Public Property VALIS_DRAW_ScaleTemp() As String
            Get
                Return CType(Me("VALIS_DRAW_ScaleTemp"),String)
            End Get
            Set
                Me("VALIS_DRAW_ScaleTemp") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-1")>  _
        Public Property VALIS_SQL_DbLastSelectedID() As Integer
            Get
                Return CType(Me("VALIS_SQL_DbLastSelectedID"),Integer)
            End Get
            Set
                Me("VALIS_SQL_DbLastSelectedID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property VALIS_UI_DbSelect_PanelMinimized() As Boolean
            Get
                Return CType(Me("VALIS_UI_DbSelect_PanelMinimized"),Boolean)
            End Get
            Set
                Me("VALIS_UI_DbSelect_PanelMinimized") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property VALIS_UI_AsciiConfigDetails_PanelMinimized() As Boolean
            Get
                Return CType(Me("VALIS_UI_AsciiConfigDetails_PanelMinimized"),Boolean)
            End Get
            Set
                Me("VALIS_UI_AsciiConfigDetails_PanelMinimized") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("SELECT ID,NAME   FROM V_DATENBANK where NAME <> 'VALIS-DATENBANK' ORDER BY NAM"& _ 
            "E")>  _
        Public Property VALIS_SQL_DbTablesQueryUser() As String
            Get
                Return CType(Me("VALIS_SQL_DbTablesQueryUser"),String)
            End Get
            Set
                Me("VALIS_SQL_DbTablesQueryUser") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("SELECT ID,NAME   FROM V_DATENBANK where NAME <> 'VALIS-DATENBANK' ORDER BY NAM"& _ 
            "E")>  _
        Public Property VALIS_SQL_DbTablesQueryDefault() As String
            Get
                Return CType(Me("VALIS_SQL_DbTablesQueryDefault"),String)
            End Get
            Set
                Me("VALIS_SQL_DbTablesQueryDefault") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Selectionset has to return fields ID and NAME")>  _
        Public Property VALIS_SQL_QueryHelptext() As String
            Get
                Return CType(Me("VALIS_SQL_QueryHelptext"),String)
            End Get
            Set
                Me("VALIS_SQL_QueryHelptext") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Selectionset to get the datatables for an ID value ... ID from the above query-res"& _ 
            "ult has to be included into the statement as <ID>, the return field has to be na"& _ 
            "med NAME")>  _
        Public Property VALIS_SQL_PlotViewTablesQueryHelptext() As String
            Get
                Return CType(Me("VALIS_SQL_PlotViewTablesQueryHelptext"),String)
            End Get
            Set
                Me("VALIS_SQL_PlotViewTablesQueryHelptext") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("SELECT * FROM <TABLENAME>")>  _
        Public Property VALIS_SQL_TableQueryUser() As String
            Get
                Return CType(Me("VALIS_SQL_TableQueryUser"),String)
            End Get
            Set
                Me("VALIS_SQL_TableQueryUser") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property VALIS_ObjCreateLastVal_PUNKT_CODE() As Integer
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_PUNKT_CODE"),Integer)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_PUNKT_CODE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property VALIS_ObjCreateLastVal_PUNKT_MODE() As Integer
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_PUNKT_MODE"),Integer)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_PUNKT_MODE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property VALIS_ObjCreateLastVal_PUNKT_LAYERID() As Integer
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_PUNKT_LAYERID"),Integer)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_PUNKT_LAYERID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("kat_sonstige")>  _
        Public Property VALIS_ObjCreateLastVal_LINE_CODE() As String
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_LINE_CODE"),String)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_LINE_CODE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property VALIS_ObjCreateLastVal_LINE_LAYERID() As Integer
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_LINE_LAYERID"),Integer)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_LINE_LAYERID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property VALIS_ObjCreateLastVal_LINE_POINTCREATE() As Boolean
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_LINE_POINTCREATE"),Boolean)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_LINE_POINTCREATE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property VALIS_ObjCreateLastVal_PUNKT_CREATIONTYPE() As Integer
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_PUNKT_CREATIONTYPE"),Integer)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_PUNKT_CREATIONTYPE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property VALIS_ObjCreateLastVal_LINE_CREATIONTYPE() As Integer
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_LINE_CREATIONTYPE"),Integer)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_LINE_CREATIONTYPE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("H;HOE;HOEHE;HÖHE;ELEV;ELEVATION;Z")>  _
        Public Property VALIS_ObjCreate_ValidAttNames_ELEVATION() As String
            Get
                Return CType(Me("VALIS_ObjCreate_ValidAttNames_ELEVATION"),String)
            End Get
            Set
                Me("VALIS_ObjCreate_ValidAttNames_ELEVATION") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.001")>  _
        Public Property VALIS_ObjCreateLastVal_PUNKT_XN() As Double
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_PUNKT_XN"),Double)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_PUNKT_XN") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.001")>  _
        Public Property VALIS_ObjCreateLastVal_PUNKT_YN() As Double
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_PUNKT_YN"),Double)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_PUNKT_YN") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property VALIS_ObjCreateLastVal_PUNKT_RN() As Double
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_PUNKT_RN"),Double)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_PUNKT_RN") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.001")>  _
        Public Property VALIS_ObjCreateLastVal_PUNKT_XH() As Double
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_PUNKT_XH"),Double)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_PUNKT_XH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-0.002")>  _
        Public Property VALIS_ObjCreateLastVal_PUNKT_YH() As Double
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_PUNKT_YH"),Double)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_PUNKT_YH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property VALIS_ObjCreateLastVal_PUNKT_RH() As Double
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_PUNKT_RH"),Double)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_PUNKT_RH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property VALIS_ObjCreateLastVal_BESCH_CODE() As String
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_BESCH_CODE"),String)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_BESCH_CODE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property VALIS_ObjCreateLastVal_BESCH_LAYERID() As Integer
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_BESCH_LAYERID"),Integer)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_BESCH_LAYERID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property VALIS_ObjCreateLastVal_BESCH_XOFFSET() As Double
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_BESCH_XOFFSET"),Double)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_BESCH_XOFFSET") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property VALIS_ObjCreateLastVal_BESCH_YOFFSET() As Double
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_BESCH_YOFFSET"),Double)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_BESCH_YOFFSET") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property VALIS_ObjCreateLastVal_BESCH_HJUST() As Integer
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_BESCH_HJUST"),Integer)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_BESCH_HJUST") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property VALIS_ObjCreateLastVal_BESCH_VJUST() As Integer
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_BESCH_VJUST"),Integer)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_BESCH_VJUST") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VALIS_ObjCreateLastVal_BESCH_TEXT() As String
            Get
                Return CType(Me("VALIS_ObjCreateLastVal_BESCH_TEXT"),String)
            End Get
            Set
                Me("VALIS_ObjCreateLastVal_BESCH_TEXT") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VALIS_PlotTemplateSelected() As String
            Get
                Return CType(Me("VALIS_PlotTemplateSelected"),String)
            End Get
            Set
                Me("VALIS_PlotTemplateSelected") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VALIS_PlotTemplatesPrevious() As String
            Get
                Return CType(Me("VALIS_PlotTemplatesPrevious"),String)
            End Get
            Set
                Me("VALIS_PlotTemplatesPrevious") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property VALIS_UI_PlotFunctions_PanelMinimized() As Boolean
            Get
                Return CType(Me("VALIS_UI_PlotFunctions_PanelMinimized"),Boolean)
            End Get
            Set
                Me("VALIS_UI_PlotFunctions_PanelMinimized") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VALIS_PlotPlaFileLastSelected() As String
            Get
                Return CType(Me("VALIS_PlotPlaFileLastSelected"),String)
            End Get
            Set
                Me("VALIS_PlotPlaFileLastSelected") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("<TORTERIOAcadAppsPath>\Symbols\HMap\Valis\Templates")>  _
        Public Property VALIS_TemplateFolder() As String
            Get
                Return CType(Me("VALIS_TemplateFolder"),String)
            End Get
            Set
                Me("VALIS_TemplateFolder") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("ValisStart_Vorlage_AN01.dwg")>  _
        Public Property VALIS_TemplateFileLast() As String
            Get
                Return CType(Me("VALIS_TemplateFileLast"),String)
            End Get
            Set
                Me("VALIS_TemplateFileLast") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VALIS_QRY_FilterValue() As String
            Get
                Return CType(Me("VALIS_QRY_FilterValue"),String)
            End Get
            Set
                Me("VALIS_QRY_FilterValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VALIS_QRY_FunctionLast() As String
            Get
                Return CType(Me("VALIS_QRY_FunctionLast"),String)
            End Get
            Set
                Me("VALIS_QRY_FunctionLast") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property VALIS_QRY_FilterTableName() As String
            Get
                Return CType(Me("VALIS_QRY_FilterTableName"),String)
            End Get
            Set
                Me("VALIS_QRY_FilterTableName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapDGM_ShowTriangles() As Boolean
            Get
                Return CType(Me("HMapDGM_ShowTriangles"),Boolean)
            End Get
            Set
                Me("HMapDGM_ShowTriangles") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapDGM_ShowContours() As Boolean
            Get
                Return CType(Me("HMapDGM_ShowContours"),Boolean)
            End Get
            Set
                Me("HMapDGM_ShowContours") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapDGM_ShowBorders() As Boolean
            Get
                Return CType(Me("HMapDGM_ShowBorders"),Boolean)
            End Get
            Set
                Me("HMapDGM_ShowBorders") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property HMapDGM_ContDistA() As Double
            Get
                Return CType(Me("HMapDGM_ContDistA"),Double)
            End Get
            Set
                Me("HMapDGM_ContDistA") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapDGM_ContDistB() As Double
            Get
                Return CType(Me("HMapDGM_ContDistB"),Double)
            End Get
            Set
                Me("HMapDGM_ContDistB") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapDGM_ContColA() As Integer
            Get
                Return CType(Me("HMapDGM_ContColA"),Integer)
            End Get
            Set
                Me("HMapDGM_ContColA") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
        Public Property HMapDGM_ContColB() As Integer
            Get
                Return CType(Me("HMapDGM_ContColB"),Integer)
            End Get
            Set
                Me("HMapDGM_ContColB") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapDGM_ContSmooth() As Boolean
            Get
                Return CType(Me("HMapDGM_ContSmooth"),Boolean)
            End Get
            Set
                Me("HMapDGM_ContSmooth") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapDGM_ShowGrid() As Boolean
            Get
                Return CType(Me("HMapDGM_ShowGrid"),Boolean)
            End Get
            Set
                Me("HMapDGM_ShowGrid") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property HMapAGSettingsNoSaveAsDefault() As Boolean
            Get
                Return CType(Me("HMapAGSettingsNoSaveAsDefault"),Boolean)
            End Get
            Set
                Me("HMapAGSettingsNoSaveAsDefault") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property
    End Module
End Namespace
