Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("TORTERIO.HMap.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_ANSAUS_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_ANSAUS_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_ANSEIN_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_ANSEIN_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_ANSENTF_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_ANSENTF_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_ANSMACH_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_ANSMACH_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_ANSNEU_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_ANSNEU_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_ANSSCHIEB_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_ANSSCHIEB_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_BLKANPAS_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_BLKANPAS_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_BLKDREH_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_BLKDREH_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_BLKEINF_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_BLKEINF_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_BLKEINVP_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_BLKEINVP_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_BLKSKAL_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_BLKSKAL_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_BLKTAU_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_BLKTAU_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_BLKTRANS_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_BLKTRANS_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_BOESCH_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_BOESCH_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_DIM1_99x99_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_DIM1_99x99_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_DIM2_99x99_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_DIM2_99x99_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_FLSTKNR_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_FLSTKNR_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_GSRTEIN_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_GSRTEIN_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_INFO_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_INFO_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_INITDWG_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_INITDWG_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_KLEINPKT_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_KLEINPKT_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_KLOTOIDE_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_KLOTOIDE_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_MACH3D_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_MACH3D_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_MAUER_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_MAUER_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_MPEDIT_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_MPEDIT_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_ORTHO_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_ORTHO_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_PN_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_PN_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_RAHMEN_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_RAHMEN_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_SOLLIST_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_SOLLIST_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_STEUER_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_STEUER_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_TRANS_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_TRANS_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_TREPPE_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_TREPPE_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_TXTSKAL_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_TXTSKAL_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_TXTUNTER_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_TXTUNTER_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_VPAUS02_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_VPAUS02_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_VPEDIT_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_VPEDIT_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_VPEDIT02_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_VPEDIT02_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_VPEIN02_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_VPEIN02_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_VPEING_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_VPEING_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_VPFILTER_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_VPFILTER_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_VPLIST_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_VPLIST_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_VPMACH_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_VPMACH_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_VPMANIP_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_VPMANIP_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_VPPRUEF_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_VPPRUEF_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_VPZOOM_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_VPZOOM_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property AG_ZAUN_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("AG_ZAUN_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property checkall() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("checkall", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property [Checked]() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Checked", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DATA_RestoreFromDB_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DATA_RestoreFromDB_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DATA_RestoreFromDB_ALL_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DATA_RestoreFromDB_ALL_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DATA_RestoreFromDB_WINDOW_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DATA_RestoreFromDB_WINDOW_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DATA_SaveToDB_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DATA_SaveToDB_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property DirSelect_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DirSelect_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property [File]() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("File", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property FileOpen_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FileOpen_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_bem_laufmass16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_bem_laufmass16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_bem_polylinie16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_bem_polylinie16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_bem_rechtwinkelmass16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_bem_rechtwinkelmass16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_bem_sperrmass16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_bem_sperrmass16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_block_createpoint16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_block_createpoint16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_block_displayorder16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_block_displayorder16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_block_textlesbar16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_block_textlesbar16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_BLOCK_ZtoH_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_BLOCK_ZtoH_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_boesch1_create16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_boesch1_create16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_DGMBreaklineUpdate_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_DGMBreaklineUpdate_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_DGMCreate01_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_DGMCreate01_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_draw_pline2d16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_draw_pline2d16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_draw_pline3d16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_draw_pline3d16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_DRAWORDER_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_DRAWORDER_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_gel_breaklines() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_gel_breaklines", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_gel_breaklines2hlines() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_gel_breaklines2hlines", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_gel_createboundary() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_gel_createboundary", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_gel_createfaces() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_gel_createfaces", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_gel_createhlines() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_gel_createhlines", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_gel_createpoint() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_gel_createpoint", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_gel_deletefaces() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_gel_deletefaces", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_gel_deletehlines() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_gel_deletehlines", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_gel_txthlines() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_gel_txthlines", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_geomraster() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_geomraster", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_INTERPOLATE_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_INTERPOLATE_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_massstab_update16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_massstab_update16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_mauer_create16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_mauer_create16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_mauer_offsetcreate16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_mauer_offsetcreate16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_point_hoeheinterpolieren16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_point_hoeheinterpolieren16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_point_renumber16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_point_renumber16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_point_ZtoHeight16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_point_ZtoHeight16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_PointAlongCurve_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_PointAlongCurve_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_PROFILECreate_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_PROFILECreate_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_PROFILEMove_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_PROFILEMove_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_PROFILEUpdate_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_PROFILEUpdate_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_schnitt_asciiexport() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_schnitt_asciiexport", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_schnitt_eigenschaften_uebernehmen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_schnitt_eigenschaften_uebernehmen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_schnitt_explode() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_schnitt_explode", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_schnitt_movediagramm() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_schnitt_movediagramm", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_schnitt_movediagramm1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_schnitt_movediagramm1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_schnitt_movediagramm2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_schnitt_movediagramm2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_schnitt_punktmanuell_entfernen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_schnitt_punktmanuell_entfernen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_schnitt_punktmanuell_hinzufuegen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_schnitt_punktmanuell_hinzufuegen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_schnitt_querprofil() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_schnitt_querprofil", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_schnitt_rastereinfuegepunkt() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_schnitt_rastereinfuegepunkt", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_schnitt_station0() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_schnitt_station0", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_schnitt_updatediagramm() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_schnitt_updatediagramm", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_schnitt_vermessungspunktwahl_plusminus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_schnitt_vermessungspunktwahl_plusminus", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_sig_explode1_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_sig_explode1_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_sig_explode16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_sig_explode16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_sig_update16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_sig_update16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_SkatInt_DBConnect_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_SkatInt_DBConnect_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_SkatInt_DBDisConnect_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_SkatInt_DBDisConnect_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_SkatInt_DBtoCAD_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_SkatInt_DBtoCAD_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_SkatInt_DeleteBMFromDB_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_SkatInt_DeleteBMFromDB_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_SkatInt_DeleteFromDB_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_SkatInt_DeleteFromDB_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_SkatInt_MessageShow_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_SkatInt_MessageShow_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_SkatInt_SaveToDB_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_SkatInt_SaveToDB_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_SkatInt_VZnotSelect2_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_SkatInt_VZnotSelect2_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_SkatInt_VZSelect_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_SkatInt_VZSelect_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_template_import16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_template_import16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMap_TEXTLESBAR_32x32_TORTERIO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMap_TEXTLESBAR_32x32_TORTERIO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_treppe_create16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_treppe_create16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_verkehr_BMFlaechenCreate16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_verkehr_BMFlaechenCreate16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_verkehr_BMFlaechenCreate2_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_verkehr_BMFlaechenCreate2_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_verkehr_BMLinienCreate16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_verkehr_BMLinienCreate16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_verkehr_InsertBefestigung16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_verkehr_InsertBefestigung16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_verkehr_InsertBetrachtung16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_verkehr_InsertBetrachtung16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_verkehr_InsertBodenText16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_verkehr_InsertBodenText16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_verkehr_ZuweisungBefBetrVz16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_verkehr_ZuweisungBefBetrVz16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_zaun0_create16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_zaun0_create16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property hmap_zaun1_create16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("hmap_zaun1_create16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMapCoding_Lines_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMapCoding_Lines_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMapCoding_Points_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMapCoding_Points_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMapCoding_Points_16x161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMapCoding_Points_16x161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMapCoding_PointsAndLines_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMapCoding_PointsAndLines_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMapDgm_Dgm_CreateRaster_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMapDgm_Dgm_CreateRaster_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMapDgm_Update_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMapDgm_Update_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMapOpen_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMapOpen_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMapPnt_HeightZeroOff_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMapPnt_HeightZeroOff_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMapPnt_HeightZeroOn_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMapPnt_HeightZeroOn_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMapProjectPolyline_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMapProjectPolyline_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMapProjectPolyline_16x161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMapProjectPolyline_16x161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property HMapVZ_VerweisLinien01_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HMapVZ_VerweisLinien01_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TORTERIO_GISy_CADn_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TORTERIO_GISy_CADn_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TORTERIO_GISy_CADy_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TORTERIO_GISy_CADy_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TORTERIO_MsgErrShow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TORTERIO_MsgErrShow", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TORTERIO_MSn_PSy_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TORTERIO_MSn_PSy_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TORTERIO_MSy_PSn_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TORTERIO_MSy_PSn_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TORTERIO_MSy_PSy_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TORTERIO_MSy_PSy_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property TORTERIO_SelEntity_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TORTERIO_SelEntity_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Letter_D_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_D_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Letter_E_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_E_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Letter_M_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_M_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Letter_N_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_N_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property PANVisible() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PANVisible", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property PANVisible1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PANVisible1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property PANVisible2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PANVisible2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Search_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Search_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SelectChangedObjects_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SelectChangedObjects_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property uncheckall() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("uncheckall", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property update() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("update", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property VALIS_ImportLayout_64x64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VALIS_ImportLayout_64x64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
