' Wraps a CAD block reference as an editable point object, caching its position, symbol scale,
' symbol group and definition-driven properties in memory and writing them back later.
' getCacheData reads the block reference inside a transaction and resolves its symbol definition
' through HMapSymbols. It then builds one typed property per definition property, filling each
' from extended entity data first and from matching attribute references otherwise. The property
' setters change only the cached fields and raise isChanged, and saveCacheData then moves,
' rescales and re-attributes the block reference in a transaction. Both the getters and
' saveCacheData depend on CacheValuesOK, which only a successful getCacheData sets.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports Teigha.DatabaseServices
Imports Teigha.Runtime

Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports Teigha.Colors
Partial Public Class HMapObjects

    Partial Public Class HMapBlock
        Inherits HMapObjectBase

        ''' <summary>
        ''' Hands the parent type on to the base type descriptor; no cached values exist until
        ''' getCacheData succeeds.
        ''' </summary>
        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
        End Sub


        ''' <summary>
        ''' Clears the stored object id through the base myFinalize.
        ''' </summary>
        Public Overloads Sub myFinalizes()
            Call myFinalize()
        End Sub

#Region "Block-Ziele"
        '###############################################################################
        '   von abgeleiteter Klasse zu definieren
        '###############################################################################
        Protected pLCodeInternal As String = ""

        ''' <summary>
        ''' World X/Y of the insertion point as last read or set; saveCacheData compares them
        ''' against the block reference to decide whether to move it.
        ''' </summary>
        Protected pPntX As Double
        Protected pPntY As Double
        ''' <summary>
        ''' Symbol definition resolved from the block name; it supplies the property list, the
        ''' attribute layout and the ScaleToPlanscale flag used by both cache routines.
        ''' </summary>
        Protected Friend pBlock As Type2Block
        ''' <summary>
        ''' Symbol scale in the user-facing form; for plan-scale symbols it includes the factor 1000
        ''' / HMapDWGMassstab rather than the raw X scale factor of the block reference.
        ''' </summary>
        Protected pScale As Double
        ''' <summary>
        ''' Symbol group looked up by block name; it may be Nothing, which SymbolGroupName reports
        ''' as an empty string.
        ''' </summary>
        Protected pGroup As Type2BlockGroups
        Protected pSymbScaleToPlanscale As Boolean

        ''' <summary>
        ''' Fills the cache from the drawing once. It does nothing and returns the current flag when
        ''' CacheValuesOK is already True or no transaction is given, and it returns False when any
        ''' step throws, so callers can test the result before reading properties.
        ''' </summary>
        Overloads Function getCacheData(ByRef TrAct As Transaction) As Boolean
            If Not CacheValuesOK AndAlso Not TrAct Is Nothing Then
                '--- Cached Data update - Key und dwg-File sind bereits gesetzt und OK!!!
                Try
                    ' The base opens the entity for reading and caches its layer name; Nothing
                    ' means the id was invalid, erased or unreadable, and CacheValuesOK then stays
                    ' False.
                    Dim CadEnt As Entity = MyBase.getCacheData(TrAct)
                    If Not CadEnt Is Nothing Then
                        ' DirectCast throws when the entity is not a block reference, and the
                        ' outer Catch turns that into CacheValuesOK = False.
                        Dim aktPt As BlockReference = DirectCast(CadEnt, BlockReference)
                        If Not aktPt Is Nothing Then
                            pPntX = aktPt.Position.X
                            pPntY = aktPt.Position.Y
                            ' The definition is chosen by the name from getBlockName, so a
                            ' different block name in the drawing yields a different property
                            ' list.
                            pBlock = HMapSymbols.getPointDef(getBlockName(TrAct, aktPt, True))
                            pGroup = HMapSymbols.getPointGroup(pBlock.BlockName)
                            ' Example: with HMapDWGMassstab 500 the factor is 1000 / 500 = 2, so a
                            ' block reference with X scale 1.5 shows pScale 3 when the definition
                            ' scales to plan, and 1.5 when ScaleToPlanscale is 0. Only the X scale
                            ' factor is read.
                            If pBlock.ScaleToPlanscale = 0 Then
                                pScale = aktPt.ScaleFactors.X
                                pSymbScaleToPlanscale = False
                            Else
                                pScale = aktPt.ScaleFactors.X * (1000 / AppGlobal.HMapDWGMassstab)
                                pSymbScaleToPlanscale = True
                            End If
                            '--- kleiner BugFix, wenn Block ueberhaupt keine Attribute hat
                            pBlock.evalAttIndex(TrAct, CadEnt.Database)
                            ' Only definitions with properties build typed properties; otherwise
                            ' only the extended entity data is loaded, and only when the reference
                            ' carries XData.
                            If Not pBlock.Properties Is Nothing AndAlso pBlock.Properties.Count > 0 Then
                                Try

                                    ' Attribute references of this block, matched against the
                                    ' definition attributes; they are used only as a fallback when
                                    ' no EED value was found for a property.
                                    Dim collAttValues As Collection = getAttValues(TrAct, aktPt, pBlock.Attributes)
                                    ' EED values keyed by property name, kept in pEEDDataCached
                                    ' for the later look-ups of "Z" and "HeightDecPlaces".
                                    pEEDDataCached = getEEDValues(aktPt)
                                    ' Each definition property becomes one property under its
                                    ' upper-case name, while the EED look-ups use the name as
                                    ' written in the definition.
                                    For Each actBlockProps As Type2BlockProperties In pBlock.Properties
                                        Dim AttFoundValue As Boolean = False
                                        ' HOEHE is always typed Double with default 0.0 and never
                                        ' sets AttFoundValue here, so its value always comes from
                                        ' the attribute scan below.
                                        If actBlockProps.PropName.ToUpper = "HOEHE" Then

                                            ' Only the height property carries the
                                            ' TypeConv_DoubleDecPlacesZ converter; the other
                                            ' properties get no converter.
                                            MyBase.AddProperty(actBlockProps.PropName.ToUpper,
                                                                "Höhe",
                                                               GetType(Double),
                                                               actBlockProps.PropName,
                                                               0.0,
                                                               "HMap-PunktDetails",
                                                               New TypeConv_DoubleDecPlacesZ(),
                                                               Nothing, Nothing, False)
                                        Else
                                            ' The definition type picks the property type: Int,
                                            ' Dbl and DateStr get typed properties, and every
                                            ' other type becomes a String.
                                            Select Case actBlockProps.PropType
                                                Case Type2BlockProperties.PropTypeEnum.Int
                                                    MyBase.AddProperty(actBlockProps.PropName.ToUpper,
                                                                        actBlockProps.PropName,
                                                                       GetType(Int32),
                                                                       actBlockProps.PropName,
                                                                       "",
                                                                       "HMap-PunktDetails", Nothing, Nothing, False)

                                                    ' Val reads the leading number and CInt rounds it.
                                                    ' For example, "12.7" gives 13, while "12,7" gives
                                                    ' 12 because no comma replacement is made here.
                                                    If pEEDDataCached.Contains(actBlockProps.PropName) Then
                                                        Dim intVal As Int32 = CInt(Val(CType(pEEDDataCached(actBlockProps.PropName), ISHXData).ValueStr))
                                                        MyBase.Item(actBlockProps.PropName.ToUpper) = intVal
                                                        AttFoundValue = True
                                                    End If
                                                Case Type2BlockProperties.PropTypeEnum.Dbl
                                                    MyBase.AddProperty(actBlockProps.PropName.ToUpper,
                                                                        actBlockProps.PropName,
                                                                       GetType(Double),
                                                                       actBlockProps.PropName,
                                                                       "",
                                                                       "HMap-PunktDetails", Nothing, Nothing, False)

                                                    If pEEDDataCached.Contains(actBlockProps.PropName) Then
                                                        ' Commas become points because Val accepts only a
                                                        ' point as decimal separator, so "3,25" gives 3.25;
                                                        ' text that is not a number gives 0.
                                                        Dim dblVal As Double = Val(CType(pEEDDataCached(actBlockProps.PropName), ISHXData).ValueStr.Replace(",", "."))

                                                        MyBase.Item(actBlockProps.PropName.ToUpper) = dblVal
                                                        AttFoundValue = True
                                                    End If
                                                Case Type2BlockProperties.PropTypeEnum.DateStr
                                                    MyBase.AddProperty(actBlockProps.PropName.ToUpper,
                                                                        actBlockProps.PropName,
                                                                       GetType(Date?),
                                                                       actBlockProps.PropName,
                                                                       "",
                                                                       "HMap-PunktDetails", Nothing, Nothing, False)
                                                    ' DateTime.TryParse uses the current culture.
                                                    ' Unparsable text leaves the property unset, so the
                                                    ' attribute scan can still fill it, and errors are
                                                    ' logged without stopping the property loop.
                                                    Try
                                                        Dim dtmFinale As DateTime
                                                        If pEEDDataCached.Contains(actBlockProps.PropName) AndAlso
                                                            DateTime.TryParse(CType(pEEDDataCached(actBlockProps.PropName), ISHXData).ValueStr,
                                                                               dtmFinale) Then

                                                            MyBase.Item(actBlockProps.PropName.ToUpper) = dtmFinale
                                                            AttFoundValue = True
                                                        End If
                                                    Catch ex3 As System.Exception
                                                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Datumsauswertung", ex3,
                                                                                           TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                                                    End Try
                                                Case Else
                                                    ' Any other property type falls back to a String
                                                    ' property with an empty default.
                                                    MyBase.AddProperty(actBlockProps.PropName.ToUpper,
                                                                        actBlockProps.PropName,
                                                                       GetType(String),
                                                                       actBlockProps.PropName,
                                                                       "",
                                                                       "HMap-PunktDetails",
                                                                       Nothing, Nothing, False)

                                                    '--- mit Blockdefinition ZIel vergleichen, ob Attribut bereits vorhanden
                                                    If pEEDDataCached.Contains(actBlockProps.PropName) Then
                                                        ' An empty EED string is still assigned but counts
                                                        ' as not found, so a non-empty attribute value can
                                                        ' replace it in the scan below.
                                                        Dim attVal As String = CType(pEEDDataCached(actBlockProps.PropName), ISHXData).ValueStr
                                                        MyBase.Item(actBlockProps.PropName.ToUpper) = attVal
                                                        AttFoundValue = Not String.IsNullOrEmpty(attVal)
                                                    End If
                                            End Select
                                        End If
                                        '--- Properties aufbauen

                                        '--- mit Blockdefinition ZIel vergleichen, ob Attribut bereits vorhanden
                                        If Not AttFoundValue Then
                                            ' Scans the attribute references for a configuration
                                            ' line that names this property, case-insensitively,
                                            ' as "<NAME>" or followed by a pipe as "<NAME|". Every
                                            ' matching attribute writes its value, so with several
                                            ' matches the one processed last remains.
                                            For Each AttInBlock As TORTERIOAttRef In collAttValues
                                                '--- auch Abgleich machen, ob es zugehoerige Attribute zum Blockattributname gibt
                                                '--- wenn es das Attribut im Block nicht so gibt und es kein "Zusammengesetzes Attribut" ist.
                                                '--- sobald ein pnr- oder Hoehenwerts-Attribut als "speziellen annotiert ist", ist nur der erste wichtig
                                                If AttInBlock.CfgLine.ToUpper.IndexOf("<" & actBlockProps.PropName.ToUpper & ">") >= 0 OrElse
                                                        AttInBlock.CfgLine.ToUpper.IndexOf("<" & actBlockProps.PropName.ToUpper & "|") >= 0 Then
                                                    '--- hier muesste der gerade gefundene Blockreference-Attributwert stehen
                                                    Dim blockAttValue As String = AttInBlock.getPropValue(actBlockProps.PropName)
                                                    ' HOEHE and PNR get special handling; every other
                                                    ' property takes the attribute text unchanged.
                                                    Select Case actBlockProps.PropName.ToUpper
                                                        Case "HOEHE"
                                                            '--- die 3 sind als Spezial-Attribute zu handeln!!!
                                                            '--- #3.2# wenn HoehenAttribut identifiziert und niemals als "zusammengesetztes" Attribut
                                                            '---       extra Punkt und Sichtbarkeit  aufnehmen
                                                            If Item("HOEHE_Visible") Is Nothing Then
                                                                MyBase.AddProperty(actBlockProps.PropName.ToUpper & "_Visible",
                                                                    "Höhe sichtbar",
                                                                    GetType(Boolean),
                                                                    "HöhenAttribut sichtbar/unsichtbar",
                                                                    AttInBlock.AcadAttVisible,
                                                                    "HMap-PunktDetails", Nothing, Nothing, False)
                                                            End If
                                                            ' Decimal places are managed only when the height
                                                            ' attribute is not written with a pipe. The value is
                                                            ' the EED "HeightDecPlaces" entry if present, else
                                                            ' an already set HOEHE_DecPlaces, else the setting
                                                            ' HMapPnt_HeightDecPlaces.
                                                            If AttInBlock.CfgLine.ToUpper.IndexOf("<" & actBlockProps.PropName.ToUpper & "|") < 0 Then
                                                                '--- Decimal-Punkt
                                                                '--- #5.9.1# default-Decimal-Stellen aus Einstellungen lesen
                                                                Dim iDecPlaces As Integer = My.Settings.HMapPnt_HeightDecPlaces

                                                                ' Keeps a value from an earlier match, so a second
                                                                ' plain height attribute does not reset it to the
                                                                ' default.
                                                                If Not Item("HOEHE_DecPlaces") Is Nothing Then
                                                                    iDecPlaces = CInt(Item("HOEHE_DecPlaces"))
                                                                Else
                                                                    AddProperty("HOEHE_DecPlaces",
                                                                        "Höhe DezimalStellen",
                                                                        GetType(Int16),
                                                                        "Höhenwert-Dezimalsstellen, wenn -1, dann unbegrenzte Stellenanzahl",
                                                                        iDecPlaces,
                                                                        "HMap-PunktDetails", Nothing, Nothing, False)
                                                                End If
                                                                ' A non-numeric EED entry makes CInt throw, which
                                                                ' ends the read with CacheValuesOK False.
                                                                If pEEDDataCached.Contains("HeightDecPlaces") Then
                                                                    MyBase.Item(actBlockProps.PropName.ToUpper & "_DecPlaces") =
                                                                        CInt(CType(pEEDDataCached("HeightDecPlaces"), ISHXData).ValueStr)
                                                                Else
                                                                    MyBase.Item(actBlockProps.PropName.ToUpper & "_DecPlaces") = iDecPlaces
                                                                End If

                                                            End If

                                                            ' The EED "Z" value wins over the attribute text
                                                            ' unless it parses to 0. For example, EED "0" with
                                                            ' attribute "412,35" gives 412.35.
                                                            If pEEDDataCached.Contains("Z") Then
                                                                Dim dHeightValue As Double =
                                                                    Val(CType(pEEDDataCached("Z"), ISHXData).ValueStr.Replace(",", "."))
                                                                If dHeightValue <> 0 Then
                                                                    MyBase.Item(actBlockProps.PropName.ToUpper) = dHeightValue
                                                                Else
                                                                    MyBase.Item(actBlockProps.PropName.ToUpper) = Val(CStr(blockAttValue).Replace(",", "."))
                                                                End If
                                                            Else
                                                                ' Without an EED "Z" entry the attribute text is
                                                                ' parsed, and non-numeric text gives 0.
                                                                MyBase.Item(actBlockProps.PropName.ToUpper) = Val(CStr(blockAttValue).Replace(",", "."))
                                                            End If


                                                        Case "PNR"
                                                            '--- #3.2# wenn PNR-Attribut identifiziert
                                                            '--- extra Punkt und Sichtbarkeit  aufnehmen
                                                            If Item("PNR_Visible") Is Nothing Then
                                                                MyBase.AddProperty("PNR_Visible",
                                                                    actBlockProps.PropName & " sichtbar",
                                                                    GetType(Boolean),
                                                                    "PunktnummernAttribut sichtbar/unsichtbar",
                                                                    AttInBlock.AcadAttVisible,
                                                                    "HMap-PunktDetails", Nothing, Nothing, False)
                                                            End If
                                                            MyBase.Item("PNR") = blockAttValue
                                                        Case Else
                                                            '--- Attribut-Wert zuordnen
                                                            MyBase.Item(actBlockProps.PropName.ToUpper) = blockAttValue
                                                    End Select
                                                End If

                                            Next

                                        End If
                                    Next
                                Catch ex2 As System.Exception
                                    ' Rethrown to the outer handler, which sets CacheValuesOK to
                                    ' False; properties added before the error remain on the
                                    ' object.
                                    Throw
                                End Try
                            ElseIf Not aktPt.XData Is Nothing Then
                                ' Blocks without definition properties keep only their EED values,
                                ' and no typed properties are built.
                                pEEDDataCached = getEEDValues(aktPt)
                            End If

                            ' Set only after all properties are built; the getters of PntX, PntY,
                            ' PntSymbScale, SymbolGroupName and LayerName throw until this is
                            ' True.
                            CacheValuesOK = True
                        End If

                    End If
                Catch ex As System.Exception
                    CacheValuesOK = False
                End Try

            End If
            Return CacheValuesOK
        End Function
        ''' <summary>
        ''' Writes the cached values back to the block reference. Without a prior successful
        ''' getCacheData or without a transaction it does nothing and returns True; it returns False
        ''' only when an exception occurs. ignoreAutomaticScalingCalc skips the rescaling step.
        ''' </summary>
        Overloads Function saveCacheData(ByRef TrAct As Transaction, Optional ByVal ignoreAutomaticScalingCalc As Boolean = False) As Boolean
            saveCacheData = True
            If CacheValuesOK AndAlso Not TrAct Is Nothing Then
                '--- akt. Id und dwg-File neuermitteln, sonst geht's schon schief!!
                Try
                    ' Set before calling the base because the base writes only while isChanged is
                    ' True; this forces the layer comparison and returns the entity opened for
                    ' writing.
                    isChanged = True
                    Dim CadEnt As Entity = MyBase.saveCacheData(TrAct)
                    If Not CadEnt Is Nothing Then
                        '--- Block-Symbol aktualisieren
                        '--- Blockname evtl. schon fuer saveProperties noetig
                        Dim aktPt As BlockReference = DirectCast(CadEnt, BlockReference)
                        If Not aktPt Is Nothing Then
                            ' pBlockPrev receives the definition for the block name currently in
                            ' the drawing, before anything is written.
                            pBlockPrev = HMapSymbols.getPointDef(getBlockName(TrAct, aktPt, True))

                            ' When X or Y differ, the block moves to the cached X/Y with Z 0 if
                            ' AppForm_Point_Zto0 is set, or else with Z from PntZ, the HOEHE
                            ' property. When only Z differs, it moves just when its Z must become
                            ' 0 or PntZ.
                            Dim bPntPosChanged As Boolean = False

                            '--- feststellen ob Position geaendert
                            If pPntX <> aktPt.Position.X OrElse
                                    pPntY <> aktPt.Position.Y Then
                                bPntPosChanged = True
                                If My.Settings.AppForm_Point_Zto0 Then
                                    BlockRefMove_noMatrix(TrAct, aktPt, New Teigha.Geometry.Point3d(pPntX, pPntY, 0))

                                ElseIf Not My.Settings.AppForm_Point_Zto0 Then
                                    '--- #5.6.1# Höhenwert auf Wert aus pnt-Liste übertragen
                                    BlockRefMove_noMatrix(TrAct, aktPt, New Teigha.Geometry.Point3d(pPntX, pPntY, PntZ))
                                End If


                            ElseIf PntZ <> aktPt.Position.Z Then
                                '--- #5.6.1# feststellen ob Hoehe geaendert - jetzt in Abstimmung mit vorz. Einstellung für Höhennull in Vermarkungspunkten
                                bPntPosChanged = True
                                ' With AppForm_Point_Zto0 set, a block already at Z 0 is not
                                ' moved. For example, Z 0 with HOEHE 412 is left in place but
                                ' still counts as changed for the sync below.
                                If My.Settings.AppForm_Point_Zto0 AndAlso aktPt.Position.Z <> 0 Then
                                    BlockRefMove_noMatrix(TrAct, aktPt, New Teigha.Geometry.Point3d(pPntX, pPntY, 0))

                                ElseIf Not My.Settings.AppForm_Point_Zto0 AndAlso aktPt.Position.Z <> PntZ Then
                                    '---#5.6.1# Höhenwert auf Wert aus pnt-Liste übertragen
                                    BlockRefMove_noMatrix(TrAct, aktPt, New Teigha.Geometry.Point3d(pPntX, pPntY, PntZ))

                                End If
                            End If

                            ' Position changes reach syncBlockPositions only while annotation
                            ' scaling is active and only for definitions with ScaleToPlanscale 1;
                            ' a False result is only printed to the debug output.
                            If bPntPosChanged AndAlso F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                                If pBlock.ScaleToPlanscale = 1 Then
                                    If Not F_HMapScaleListEdit.syncBlockPositions(TrAct, aktPt, aktPt.Position) Then
                                        Debug.Print("wieso?")
                                    End If
                                End If
                            End If

                            ' Inverse of getCacheData: with HMapDWGMassstab 500 and pScale 3 on a
                            ' plan-scale symbol, the compared and written factor is 3 / 1000 * 500
                            ' = 1.5. ScaleToPlanscale values other than 0 and 1 are never
                            ' rescaled.
                            If Not ignoreAutomaticScalingCalc Then
                                If pBlock.ScaleToPlanscale = 0 AndAlso
                                        pScale <> aktPt.ScaleFactors.X Then
                                    Call BlockRefScale(TrAct, aktPt, pScale)
                                ElseIf pBlock.ScaleToPlanscale = 1 AndAlso
                                        pScale / (1000 / AppGlobal.HMapDWGMassstab) <> aktPt.ScaleFactors.X Then
                                    Call BlockRefScale(TrAct, aktPt, pScale / 1000 * AppGlobal.HMapDWGMassstab)
                                End If
                            End If
                            ' Reloads the definition when the block reference carries a block name
                            ' different from pBlock, so the EED and attribute writing below use
                            ' the definition that matches the drawing.
                            If pBlock.BlockName <> getBlockName(TrAct, aktPt, True) Then
                                pBlock = HMapSymbols.getPointDef(getBlockName(TrAct, aktPt, True))
                                pBlock.evalAttIndex(TrAct, CadEnt.Database)
                            End If
                            ' EED is written from this object's current property values before the
                            ' attributes are written.
                            Call setEEDValues(TrAct, aktPt, Me)

                            Dim collAttValues As Collection = getAttValues(TrAct, aktPt, pBlock.Attributes)
                            If Not collAttValues Is Nothing AndAlso collAttValues.Count > 0 Then
                                Dim bHasChanged As Boolean = False
                                For Each AttInBlock As TORTERIOAttRef In collAttValues
                                    ' Or rather than OrElse, so setAttValues runs for every
                                    ' attribute even after one has reported a change.
                                    bHasChanged = bHasChanged Or AttInBlock.setAttValues(TrAct, Me)
                                Next
                                If bHasChanged Then
                                    ' setBodenMarkTextAttributes is applied only when at least one
                                    ' attribute value changed.
                                    Call HMapObjects.HMapVerkPunkt.setBodenMarkTextAttributes(TrAct, aktPt)
                                End If
                            End If
                            ' Reset only on success; after an exception isChanged stays True and
                            ' the result is False.
                            isChanged = False
                        End If
                    End If
                Catch ex As System.Exception
                    saveCacheData = False
                End Try
            End If
        End Function
#End Region

#Region "Block-Properties"
        ''' <summary>
        ''' Always returns True without touching any value.
        ''' </summary>
        Public Function getDefaults() As Boolean
            getDefaults = True
        End Function
        ''' <summary>
        ''' Shadows the base property only to make it browsable in a property grid. Get and set go
        ''' to the base, so the getter still throws when not cached and the setter keeps the base
        ''' validation.
        ''' </summary>
        <Browsable(True)> _
        Public Shadows Property LayerName As String
            Get
                LayerName = MyBase.LayerName
            End Get
            Set(ByVal value As String)
                MyBase.LayerName = value
            End Set
        End Property
        <DisplayName("Rechtswert (Welt-X)"), Description("Position (CAD-X) des Punktes in bezug auf Weltkoordinatensystem"), _
        Category("HMap-PunktEigenschaften")> _
        Public Property PntX As Double
            Get
                ' Reading before a successful getCacheData throws. Writing is allowed at any time
                ' and sets isChanged only when the value differs, which saveCacheData later
                ' applies as a move.
                If CacheValuesOK Then
                    PntX = pPntX
                Else
                    Throw New System.Exception("ElementData not cached")
                End If
            End Get
            Set(ByVal value As Double)
                If pPntX <> value Then
                    pPntX = value
                    isChanged = True
                End If
            End Set
        End Property

        <DisplayName("Hochwert (Welt-Y)"), Description("Position (CAD-Y) des Punktes in bezug auf Weltkoordinatensystem"), _
        Category("HMap-PunktEigenschaften")> _
        Public Property PntY As Double
            Get
                If CacheValuesOK Then
                    PntY = pPntY
                Else
                    Throw New System.Exception("ElementData not cached")
                End If
            End Get
            Set(ByVal value As Double)
                If pPntY <> value Then
                    pPntY = value
                    isChanged = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Derived from the HOEHE property and not cached, so it does not test CacheValuesOK. A
        ''' missing HOEHE or any conversion error gives 0, and commas are replaced before Val, so
        ''' "412,35" gives 412.35.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property PntZ As Double
            Get
                Try
                    If Not Me("HOEHE") Is Nothing Then
                        PntZ = Val(Me("HOEHE").ToString.Replace(",", "."))
                    Else
                        PntZ = 0.0
                    End If
                Catch ex As System.Exception
                    PntZ = 0.0
                End Try

            End Get
        End Property
        <DisplayName("SymbolSkalierung"), Description("Vergroesserung/Verkleinerung des gesamten Symbols fest"), _
        Category("HMap-PunktEigenschaften")> _
        Public Property PntSymbScale As Double
            Get
                If CacheValuesOK Then
                    PntSymbScale = pScale
                Else
                    Throw New System.Exception("ElementData not cached")
                End If
            End Get
            Set(ByVal value As Double)
                ' The value is in the user-facing form, including the plan-scale factor, and
                ' saveCacheData divides that factor back out before rescaling.
                If pScale <> value Then
                    pScale = value
                    isChanged = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Set from the definition at read time, where a nonzero ScaleToPlanscale gives True;
        ''' unlike the other getters it does not test CacheValuesOK and is False before a read.
        ''' </summary>
        <DisplayName("SymbolSkalierung maßstabsabhängig"), [ReadOnly](True), _
        Description("Symbolskalierung richtet sich nach Maßstab (TRUE) oder Skalierfaktor maßstabsunabhängig (FALSE)"), _
        Category("HMap-PunktEigenschaften")> _
        Public ReadOnly Property SymbScaleToPlanscale As Boolean
            Get
                SymbScaleToPlanscale = pSymbScaleToPlanscale
            End Get
        End Property

        <DisplayName("SymbolGruppe"), [ReadOnly](True), _
         Description("HMap-SymbolGruppe, zu der dieses Symbol gehört"), _
         Category("HMap-PunktEigenschaften")> _
        Public ReadOnly Property SymbolGroupName As String
            Get
                If CacheValuesOK Then
                    ' Yields "" when no group was found for the block name.
                    SymbolGroupName = If(Not pGroup Is Nothing, pGroup.GroupName, "").ToString
                Else
                    Throw New System.Exception("ElementData not cached")
                End If

            End Get
        End Property
#End Region

    End Class

End Class
