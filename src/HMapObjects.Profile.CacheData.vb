' Reads and writes a height profile's settings as extended entity data (XData) on the CAD profile
' line, and tags the linked drawing entities with the profile's key. getCacheData first loads
' slave and base geometry, then finds the profile's record in the profile line's XData and reads
' values from fixed offsets after the application-name entry. The optional "Add01 {", "Add02 {"
' and "Add03 {" blocks fall back to My.Settings when they are absent. saveCacheData rebuilds the
' slave geometry and then calls saveCacheData2, which writes the tags and a 53-entry record whose
' offsets match what getCacheData reads. Both paths need the caller's open transaction, report
' problems through TORTERIOMessaging and signal failure by returning False.
Imports System.ComponentModel
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
#If BRXAPP Then
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Runtime
Imports Bricscad.Runtime
#Else
#End If

Partial Public Class HMapObjects

    ''' <summary>
    ''' ein Profil im Profilplan entlang dem ein Höhenschnitt angelegt wird
    ''' </summary>
    Partial Public Class HMapProfile
        Inherits HMapObjectBase

#Region "zusätzliche Eigenschaften"
        ''' <summary>
        ''' liefert die ObjectID der CAD-Profillinie
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ProfilLineObjID() As ObjectId
            Get
                Return pProfileLineObjID
            End Get
        End Property
        ''' <summary>
        ''' Filter (Name des Layers), --> TrAssoz
        ''' </summary>
        <Browsable(True), DefaultValue(""),
        DisplayName("SectionPoints - Layerfilter"),
        Description("Filter für Layername(n) von Objekten/Linienzügen, deren Schnittpunkte mit der Achse " &
                    "ausgewertet werden sollen. Wenn kein Layer angegeben, werden keine Punkte gerechnet. " & "Wildchar und ';' für Mehrfachangaben zulässig."),
        Category("Schnittpunkte aus Lageplan")>
        Public Property HMapPro_SectionPoint_SourceCurveLayer() As String
            Get
                Return pSectionPoint_SourceCurveLayer
            End Get
            Set(ByVal value As String)
                ' Blank or whitespace-only input is stored as an empty string, which per the
                ' description means no section points are computed. Other input is trimmed, so "
                ' A*;B " is stored as "A*;B".
                If String.IsNullOrWhiteSpace(value) Then
                    pSectionPoint_SourceCurveLayer = ""
                Else
                    pSectionPoint_SourceCurveLayer = value.Trim
                End If

            End Set
        End Property
        ''' <summary>
        ''' Blockname, --> TrAssoz
        ''' </summary>
        <Browsable(True), DefaultValue(""),
        DisplayName("SectionPoints - Blockname"),
        Description("Blockname des im Profil einzusetzenden Blocks." & " Wenn kein Name angegeben, werden keine Punkte ausgewertet."),
        Category("Schnittpunkte aus Lageplan")>
        Public Property HMapPro_SectionPoint_BlockName() As String
            Get
                Return pSectionPoint_BlockName
            End Get
            Set(ByVal value As String)
                ' Unlike the layer filter, a non-blank block name is stored as given, without
                ' trimming.
                If String.IsNullOrWhiteSpace(value) Then
                    pSectionPoint_BlockName = ""
                Else
                    pSectionPoint_BlockName = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Blockposition, --> TrAssoz
        ''' </summary>
        <Browsable(True), DefaultValue(0R),
        DisplayName("SectionPoints - Blockposition"),
        Description("Grundposition für die Schnittpunktdarstellung (über/unter dem Diagramm, auf der Linie von DGM oder LTG."),
        Category("Schnittpunkte aus Lageplan")>
        Public Overridable Property HMapPro_SectionPoint_BlockPosition() As Integer
            Get
                ' The value is written to XData as a Short in saveCacheData2, so values outside
                ' -32768..32767 make that write throw and return False.
                Return pSectionPoint_BlockPosition
            End Get
            Set(ByVal value As Integer)
                pSectionPoint_BlockPosition = value
            End Set
        End Property
        ''' <summary>
        ''' Blockverschiebung in Y-Richtung
        ''' </summary>
        <Browsable(True), DefaultValue(0R),
        DisplayName("SectionPoints - Blockverschiebung Y"),
        Description("dieser Wert bestimmt, ob bzw. um wieviele CAD-Einheiten der Block in Y-Richtung verschoben werden soll."),
        Category("Schnittpunkte aus Lageplan")>
        Public Overridable Property HMapPro_SectionPoint_AddDistY() As Double
            Get
                Return pSectionPoint_AddDistY
            End Get
            Set(ByVal value As Double)
                pSectionPoint_AddDistY = value
            End Set
        End Property

#End Region

#Region "CAD-Objekt Read/Write"

#Region "Übertrag der CAD-Objekt-Daten in Arbeitsbereich"

        ''' <summary>
        ''' die Geometrischen Daten werden aus der Transaktion gelesen
        ''' </summary>
        Public Overridable Overloads Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean
            ' Stays False unless a matching XData record is found and all of its fixed offsets
            ' parse.
            Dim oRet As Boolean = False

            'Geometrie und allg Daten holen
            If (getAllSlaveGeom(TrAct, AcadDoc, ReInit, True) AndAlso getAllBaseGeom(TrAct, AcadDoc, ReInit)) Then
                ' This runs only when both geometry loaders succeed, because AndAlso skips
                ' getAllBaseGeom once getAllSlaveGeom fails. pProfileLineObjID must already be set
                ' by them or earlier.
                Dim oProfileLine As DBObject = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pProfileLineObjID, OpenMode.ForRead)
                'jetzt die neuen Daten
                If oProfileLine IsNot Nothing AndAlso oProfileLine.XData IsNot Nothing Then
                    Dim vXData As TypedValue() = oProfileLine.XData.AsArray
                    ' Scans every XData entry for an application-name entry that starts this
                    ' profile's record. i is that entry's index, and every later read is an offset
                    ' from it.
                    For i As Integer = 0 To vXData.GetUpperBound(0)
                        ' "HMapProf" is accepted only when the runtime type is exactly
                        ' HMapProfile. A derived type must match ObjectName2, which mirrors
                        ' saveCacheData2 writing "HMapProf" or "HMapProS" by the same type test.
                        If vXData(i).TypeCode = DxfCode.ExtendedDataRegAppName AndAlso
                            (((vXData(i).Value).ToString = "HMapProf" AndAlso Me.GetType.Equals(GetType(HMapProfile))) OrElse
                                (vXData(i).Value.ToString = ObjectName2)) Then
                            ' Any out-of-range index, failed conversion or failed Entity cast
                            ' below jumps to the Catch. The loop then keeps looking for another
                            ' matching record.
                            Try
                                ' The offsets match saveCacheData2's layout with the app name at
                                ' offset 0. For example, offset 2..4 is the insertion point, 5 is
                                ' ScaleAll and 6 is BaseHeight. Offsets 1, 13, 17, 22, 23 and 26
                                ' are written but not read here.
                                pInsPnt = New Point3d(CDbl(vXData(i + 2).Value),
                                                      CDbl(vXData(i + 3).Value),
                                                      CDbl(vXData(i + 4).Value))
                                pBaseHeight = CDbl(vXData(i + 6).Value)
                                pScaleAll = CDbl(vXData(i + 5).Value)
                                pScaleX = CDbl(vXData(i + 8).Value)
                                pScaleY = CDbl(vXData(i + 9).Value)
                                pStationBaseOffset = CDbl(vXData(i + 7).Value)
                                ' Stored flags are 0 or 1 as Short, and here any value of 1 or
                                ' more counts as shown.
                                pAxisLinesShow = CShort(vXData(i + 12).Value) >= 1
                                pAxisTextXScale = CDbl(vXData(i + 14).Value)
                                pAxisTextYScale = CDbl(vXData(i + 15).Value)
                                pTicsXInterval = CDbl(vXData(i + 10).Value)
                                pTicsYInterval = CDbl(vXData(i + 11).Value)
                                ' Offsets 18 and 19 hold the point-line X/Y flags as Short, and
                                ' offset 20 holds the symbol flag as the text "TRUE" or "FALSE".
                                pPntLineXShow = CShort(vXData(i + 18).Value) >= 1
                                pPntLineYShow = CShort(vXData(i + 19).Value) >= 1
                                ' This is a case-insensitive text compare, so "true" or "True"
                                ' also yield True and any other text yields False.
                                pPntSymbDraw = ((vXData(i + 20).Value).ToString.ToUpper = "TRUE")
                                ' Offset 16 holds the value saveCacheData2 writes from
                                ' PntTextScale, and here it feeds the DGM text scale.
                                pPntTextScaleDGM = CDbl(vXData(i + 16).Value)
                                pBlRefShow = CShort(vXData(i + 21).Value) >= 1
                                pBlRefTEXT1 = CStr(vXData(i + 24).Value)
                                pBlRefTEXT2 = CStr(vXData(i + 25).Value)

                                ' An interval of 0 or less encodes "tics hidden". The interval is
                                ' replaced by the settings default so a usable value remains. For
                                ' example, a stored 0 gives TicsXShow = False with the default
                                ' interval, and saveCacheData2 writes 0 back while TicsXShow stays
                                ' False.
                                If pTicsXInterval <= 0 Then
                                    pTicsXInterval = My.Settings.HMapPro_AxisTicsXInterval
                                    pTicsXShow = False
                                Else
                                    pTicsXShow = True
                                End If

                                ' The Y tics follow the same rule as X: a stored 0 or a negative
                                ' value hides them and restores the default interval.
                                If pTicsYInterval <= 0 Then
                                    pTicsYInterval = My.Settings.HMapPro_AxisTicsYInterval
                                    pTicsYShow = False
                                Else
                                    pTicsYShow = True
                                End If

                                'Add-Kennung suchen
                                Dim vStartIndex As Integer = -1
                                ' The search starts at i+27, the "DefaultEnd" marker position, so
                                ' the fixed part of the record is never mistaken for a block
                                ' start. Like without wildcards acts as an exact match here.
                                For j As Integer = i + 27 To vXData.GetUpperBound(0)
                                    If vXData(j).TypeCode = DxfCode.ExtendedDataAsciiString AndAlso vXData(j).Value.ToString Like "Add01 {" Then
                                        vStartIndex = j
                                        Exit For
                                    End If
                                Next
                                ' Any index found is at least i+27, so a value above 0 reliably
                                ' means found and -1 means absent.
                                If vStartIndex > 0 Then
                                    ' Entries follow the "Add01 {" marker in write order: profile
                                    ' index, band offset, base block name and DGM point block
                                    ' name.
                                    pProfileIndex = CShort(vXData(vStartIndex + 1).Value)
                                    pBandOffset = CDbl(vXData(vStartIndex + 2).Value)
                                    pBandBaseBlockName = CStr(vXData(vStartIndex + 3).Value)
                                    pBandPntBlockNameDGM = CStr(vXData(vStartIndex + 4).Value)
                                    ' The LTG text scale is set from settings in both branches.
                                    ' When an Add02 block exists, it is overwritten further down.
                                    pPntTextScaleLTG = My.Settings.HMapPro_PntTextScaleLTG
                                Else
                                    ' Records without an Add01 block get index 0, offset 0 and the
                                    ' block names from My.Settings.
                                    pProfileIndex = 0
                                    pBandOffset = 0
                                    pBandBaseBlockName = My.Settings.HMapPro_BaseBlockName
                                    pBandPntBlockNameDGM = My.Settings.HMapPro_AxisPntXBlockName
                                    pPntTextScaleLTG = My.Settings.HMapPro_PntTextScaleLTG
                                End If
                                ' The profile layer is taken from the entity itself.
                                ' saveCacheData2 later compares against it to move the line back
                                ' onto this layer.
                                pProfileLayer = DirectCast(oProfileLine, Entity).Layer

                                ' Copies the just-loaded geometry values into the Prev fields.
                                ' This happens before the Add blocks are applied, since those
                                ' blocks do not touch these values.
                                pInsPntPrev = pInsPnt
                                pBaseHeightPrev = pBaseHeight
                                pScaleAllPrev = pScaleAll
                                pScaleXPrev = pScaleX
                                pScaleYPrev = pScaleY

                                'So nun zweiten Add-Satz suchen
                                vStartIndex = -1
                                ' The Add02 block is searched separately from i+27, so the three
                                ' Add blocks are found regardless of their order.
                                For j As Integer = i + 27 To vXData.GetUpperBound(0)
                                    If vXData(j).TypeCode = DxfCode.ExtendedDataAsciiString AndAlso vXData(j).Value.ToString Like "Add02 {" Then
                                        vStartIndex = j
                                        Exit For
                                    End If
                                Next
                                If vStartIndex > 0 Then
                                    ' These flags count as shown only for exactly 1, not for 1 or
                                    ' more as in the fixed part.
                                    pPntLineRasterXShow = CShort(vXData(vStartIndex + 1).Value) = 1
                                    pPntLineRasterYShow = CShort(vXData(vStartIndex + 2).Value) = 1
                                    pBandLabelType = CShort(vXData(vStartIndex + 3).Value)
                                    ' Entry 4 after "Add02 {" is converted with CShort, so a
                                    ' non-numeric or out-of-range value throws and aborts the load
                                    ' via the Catch.
                                    PntLineRasterXCUT = CShort(vXData(vStartIndex + 4).Value)
                                    pBandPntBlockNameLTG = vXData(vStartIndex + 5).Value.ToString
                                    pBandPntBlockNameINTERVAL = vXData(vStartIndex + 6).Value.ToString
                                    ' When Add02 is present, this replaces the settings value
                                    ' assigned in the Add01 step.
                                    pPntTextScaleLTG = CDbl(vXData(vStartIndex + 7).Value)
                                Else
                                    ' Without an Add02 block, every field comes from My.Settings,
                                    ' and pPntTextScaleLTG keeps its Add01-step value.
                                    pPntLineRasterXShow = My.Settings.HMapPro_PntLineRasterXShow
                                    pPntLineRasterYShow = My.Settings.HMapPro_PntLineRasterYShow
                                    pBandLabelType = My.Settings.HMapPro_BandLabelType
                                    PntLineRasterXCUT = My.Settings.HMapPro_PntLineRasterX_CUT
                                    pBandPntBlockNameLTG = My.Settings.HMapPro_AxisPntXBlockName2
                                    pBandPntBlockNameINTERVAL = My.Settings.HMapPro_AxisPntXBlockNameINTERVAL
                                End If

                                'So nun dritten Add-Satz suchen
                                vStartIndex = -1
                                For j As Integer = i + 27 To vXData.GetUpperBound(0)
                                    If vXData(j).TypeCode = DxfCode.ExtendedDataAsciiString AndAlso vXData(j).Value.ToString Like "Add03 {" Then
                                        vStartIndex = j
                                        Exit For
                                    End If
                                Next
                                If vStartIndex > 0 Then
                                    ' The Add03 order is Y shift, block name, block position and
                                    ' source layer, matching saveCacheData2's entries 48 to 51.
                                    ' The fields are assigned directly, bypassing the property
                                    ' setters' blank and trim handling.
                                    pSectionPoint_AddDistY = CDbl(vXData(vStartIndex + 1).Value)
                                    pSectionPoint_BlockName = vXData(vStartIndex + 2).Value.ToString
                                    pSectionPoint_BlockPosition = CInt(vXData(vStartIndex + 3).Value)
                                    pSectionPoint_SourceCurveLayer = vXData(vStartIndex + 4).Value.ToString
                                Else
                                    ' Records without an Add03 block take all section-point
                                    ' settings from My.Settings.
                                    pSectionPoint_AddDistY = My.Settings.HMapPro_SectionPoint_AddDistY
                                    pSectionPoint_BlockName = My.Settings.HMapPro_SectionPoint_BlockName
                                    pSectionPoint_BlockPosition = My.Settings.HMapPro_SectionPoint_BlockPosition
                                    pSectionPoint_SourceCurveLayer = My.Settings.HMapPro_SectionPoint_SourceCurveLayer
                                End If
                                ' This is reached only after every read above succeeded, so a
                                ' partly parsed record never sets the flags.
                                CacheValuesOK = True
                                oRet = True
                            Catch ex As Exception
                                ' The handle is shown in hex, matching how handles are written
                                ' into the XData.
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Daten der Profillinie nicht konsistent, Detailinformation-Abrufen wurde abgebrochen (ProfilID: '" &
                                                                  Me.Key & "', Element-Handle: '" & Hex(pProfileLineObjID.Handle.Value) & "')",
                                                                  "TORTERIO.HMap.HMapObjects.HMapProfile.getCacheData",
                                                                  ex,
                                                                  TORTERIOTools.TORTERIOMessaging.MsgTypes.Err,
                                                                  False,
                                                                  Nothing)
                                ' A malformed record does not end the search. A later matching
                                ' record can still load and set oRet.
                                Continue For
                            End Try
                            ' The first successfully parsed record ends the scan, so any later
                            ' matching records are ignored.
                            Exit For
                        End If
                    Next
                End If
            End If
            Return oRet
        End Function
#End Region

#Region "Übertrag der Werte in die Datenbank"
        ''' <summary>
        ''' Speichern der Daten aus dem Arbeitsbereich in die CAD-Elemente (Programmierung!)
        ''' </summary>
        ''' <param name="TrAct">akt. Datenbanktransaktion</param>
        ''' <param name="AcadDoc">akt. Dokument</param>
        Public Overridable Overloads Function saveCacheData(ByRef TrAct As Transaction,
                                                            ByRef AcadDoc As Document,
                                                            ByVal ReInit As Boolean,
                                                            ByVal DoUpdateGeom As Boolean) As Boolean
            ' Starts as True, so a call with DoUpdateGeom = False does nothing and reports
            ' success.
            Dim oRet As Boolean = True
            If DoUpdateGeom Then
                ' Without a valid axis nothing is rebuilt, and the method reports "Achselement
                ' nicht vorhanden".
                If pAchseObjID.IsValid Then
                    If getAllBaseGeom(TrAct, AcadDoc, ReInit) Then
                        ' -999 acts as the "compute automatically" marker. getBaseHeightAuto
                        ' replaces it before the extents are calculated, because the extents may
                        ' depend on the base height.
                        If BaseHeight = -999 Then
                            BaseHeight = getBaseHeightAuto()
                        End If
                        ' The extents are taken before deleteSlaveObjects runs and are then passed
                        ' into createSlaveObjects. The order is delete old, create new, then tag.
                        Dim ProfileExtents As Double() = getProfileExtents()
                        deleteSlaveObjects(TrAct, AcadDoc)
                        'jetzt die neue Geometrie eintragen
                        If createSlaveObjects(TrAct, AcadDoc, ProfileExtents) AndAlso
                            pProfileLineObjID.IsValid AndAlso
                            saveCacheData2(TrAct, AcadDoc) Then
                        Else
                            ' Reached when createSlaveObjects fails, the profile line ID is
                            ' invalid afterwards, or saveCacheData2 fails. The empty Then branch
                            ' above is the success path.
                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Es konnten keine Profilelemente generiert werden",
                                                             "TORTERIO.HMap.HMapObjects.HMapProfile.saveCacheData",
                                                             Nothing,
                                                             TORTERIOTools.TORTERIOMessaging.MsgTypes.Err,
                                                             False,
                                                             Nothing)
                            oRet = False
                        End If
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Es konnten keine Höheninformationen errechnet werden",
                                                         "TORTERIO.HMap.HMapObjects.HMapProfile.saveCacheData",
                                                         Nothing,
                                                         TORTERIOTools.TORTERIOMessaging.MsgTypes.Err,
                                                         False,
                                                         Nothing)
                        oRet = False
                    End If
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Achselement nicht vorhanden",
                                                     "TORTERIO.HMap.HMapObjects.HMapProfile.saveCacheData",
                                                     Nothing,
                                                     TORTERIOTools.TORTERIOMessaging.MsgTypes.Err,
                                                     False,
                                                     Nothing)
                    oRet = False
                End If
            End If
            Return oRet
        End Function

        ''' <summary>
        ''' Schreiben der AllgemeinDaten zur Höhenmapinfo an die CAD-Elemente (Verknüpfung "DGM-Info" - "zugehöriges CAD-Objekte")
        ''' </summary>
        ''' <param name="TrAct">akt. Datenbanktransaktion</param>
        ''' <param name="AcadDoc">akt. Dokument</param>
        Friend Function saveCacheData2(ByRef TrAct As Transaction,
                                       ByRef AcadDoc As Document) As Boolean
            ' Stays True unless the Catch runs. Any failure, such as a wrong cast or an invalid
            ' ObjectId, aborts all remaining writes at that point.
            Dim oRet As Boolean = True
            'Prüfung welche CAD-Elmente pro SQL-EinzelDB-Satz hinzuzufügen sind/zu ändern sind
            'Mapinfo zu Objekten 1:1-Zuordnung
            'speziell Punkt0 und PunktPos müssen in einen neuen DGM-Satz übernommen werden, alle anderen Daten in die Profillinie

            Dim ProfilInfoArr(2) As Short
            ' A three-entry tag buffer, reused for every entity: 1001 app name (the profile Key),
            ' 1071 entity type, then a 1070 number. Only entries 1 and 2 change between entity
            ' kinds.
            Dim ProfilInfoVal(2) As Object

            Dim ProfilArr() As Short
            Dim ProfilVal() As Object

            Try
                'Grundlinie(n)
                If pSlaveObjectIDs IsNot Nothing AndAlso
                    pSlaveObjectIDs.Count > 0 Then
                    ' Each slave object gets the tag with type SubEnt and the number 2.
                    ProfilInfoArr(0) = 1001
                    ProfilInfoVal(0) = Key
                    ProfilInfoArr(1) = 1071
                    ProfilInfoVal(1) = ProfEntityType.SubEnt
                    ProfilInfoArr(2) = 1070
                    ProfilInfoVal(2) = 2
                    For Each ItmID As ObjectId In pSlaveObjectIDs
                        DirectCast(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, ItmID, OpenMode.ForWrite).AcadObject,
                                   BricscadDb.AcadEntity).SetXData(ProfilInfoArr, ProfilInfoVal)
                    Next
                End If

                'DGMpunkte
                If pStations IsNot Nothing AndAlso
                    pStations.Count > 0 Then

                    ProfilInfoArr(0) = 1001
                    ProfilInfoVal(0) = Key
                    ProfilInfoArr(1) = 1071
                    ProfilInfoVal(1) = ProfEntityType.Punkt
                    ProfilInfoArr(2) = 1070
                    ProfilInfoVal(2) = 2

                    Dim oCol As New Collection
                    ' Each station is tagged according to its point type. Other types are left
                    ' untagged.
                    For Each SingleProfPkt As HMapObjects.HMapProfile.HMapProfilePoint In pStations.Values
                        Select Case SingleProfPkt.PntType
                            Case HMapObjects.HMapProfile.ProfEntityType.Dgm
                                ' Several stations can lie on the same DGM entity. The Collection,
                                ' keyed by "TORTERIOKey_" plus the handle string, makes each DGM
                                ' entity get tagged once. Stations with an empty handle or an
                                ' invalid ID are skipped.
                                If SingleProfPkt.DgmHandleStr.Length > 0 AndAlso
                                        Not oCol.Contains("TORTERIOKey_" & SingleProfPkt.DgmHandleStr) AndAlso
                                        SingleProfPkt.DgmObjID.IsValid Then
                                    ProfilInfoArr(1) = 1071
                                    ProfilInfoVal(1) = ProfEntityType.Dgm
                                    ProfilInfoArr(2) = 1070
                                    ProfilInfoVal(2) = 2
                                    DirectCast(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, SingleProfPkt.DgmObjID, OpenMode.ForWrite).AcadObject,
                                               BricscadDb.AcadEntity).SetXData(ProfilInfoArr, ProfilInfoVal)
                                    ' The same string serves as item and key, so Contains above
                                    ' finds it on the next station with that handle.
                                    oCol.Add("TORTERIOKey_" & SingleProfPkt.DgmHandleStr, "TORTERIOKey_" & SingleProfPkt.DgmHandleStr)
                                End If
                            Case HMapObjects.HMapProfile.ProfEntityType.Punkt
                                ' Point blocks get the number 1, unlike DGM entities and slave
                                ' objects, which get 2.
                                If SingleProfPkt.BlockObjID.IsValid Then
                                    ProfilInfoArr(1) = 1071
                                    ProfilInfoVal(1) = ProfEntityType.Punkt
                                    ProfilInfoArr(2) = 1070
                                    ProfilInfoVal(2) = 1
                                    DirectCast(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, SingleProfPkt.BlockObjID, OpenMode.ForWrite).AcadObject,
                                               BricscadDb.AcadEntity).SetXData(ProfilInfoArr, ProfilInfoVal)
                                End If
                            Case HMapObjects.HMapProfile.ProfEntityType.CuttingCurve
                                ' Cutting curves are tagged only when their CurveID is valid, with
                                ' the number 1.
                                If SingleProfPkt.CurveID.IsValid Then
                                    ProfilInfoArr(1) = 1071
                                    ProfilInfoVal(1) = ProfEntityType.CuttingCurve
                                    ProfilInfoArr(2) = 1070
                                    ProfilInfoVal(2) = 1
                                    DirectCast(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, SingleProfPkt.CurveID, OpenMode.ForWrite).AcadObject,
                                               BricscadDb.AcadEntity).SetXData(ProfilInfoArr, ProfilInfoVal)
                                End If
                        End Select
                    Next
                End If

                'Achse
                ProfilInfoArr(0) = 1001
                ' The axis is always tagged and the profile line below is always tagged too. An
                ' invalid pAchseObjID or pProfileLineObjID throws here and ends in the Catch.
                ProfilInfoVal(0) = Key
                ProfilInfoArr(1) = 1071
                ProfilInfoVal(1) = ProfEntityType.Achse
                ProfilInfoArr(2) = 1070
                ProfilInfoVal(2) = 1
                DirectCast(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pAchseObjID, OpenMode.ForWrite).AcadObject,
                           BricscadDb.AcadEntity).SetXData(ProfilInfoArr, ProfilInfoVal)

                'Profillinie
                ProfilInfoArr(0) = 1001
                ' The profile line carries two XData sets: this Key-named tag and, at the end, the
                ' full "HMapProf"/"HMapProS" record under its own application name.
                ProfilInfoVal(0) = Key
                ProfilInfoArr(1) = 1071
                ProfilInfoVal(1) = ProfEntityType.ProfilLine
                ProfilInfoArr(2) = 1070
                ProfilInfoVal(2) = 2
                DirectCast(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pProfileLineObjID, OpenMode.ForWrite).AcadObject,
                           BricscadDb.AcadEntity).SetXData(ProfilInfoArr, ProfilInfoVal)


                'den Datensatz für die Profillinie herstellen
                ReDim ProfilArr(52)
                ReDim ProfilVal(52)
                ' The exact type test chooses the application name, and getCacheData applies the
                ' same test when it searches.
                If Me.GetType.Equals(GetType(HMapProfile)) Then
                    ProfilArr(0) = 1001
                    ProfilVal(0) = "HMapProf"
                Else
                    ProfilArr(0) = 1001
                    ProfilVal(0) = "HMapProS"
                End If
                ProfilArr(1) = 1000
                ' The axis handle is stored as a hex string, and getCacheData does not read this
                ' entry.
                ProfilVal(1) = Hex(pAchseObjID.Handle.Value)
                '1040
                ProfilArr(2) = 1040
                ' Entries 2 to 11 hold the geometry and scale values that getCacheData reads at
                ' the same offsets.
                ProfilVal(2) = InsPnt.X
                ProfilArr(3) = 1040
                ProfilVal(3) = InsPnt.Y
                ProfilArr(4) = 1040
                ProfilVal(4) = InsPnt.Z
                ProfilArr(5) = 1040
                ProfilVal(5) = ScaleAll
                ProfilArr(6) = 1040
                ProfilVal(6) = BaseHeight
                ProfilArr(7) = 1040
                ProfilVal(7) = StationBaseOffset
                ProfilArr(8) = 1040
                ProfilVal(8) = ScaleX
                ProfilArr(9) = 1040
                ProfilVal(9) = ScaleY
                ProfilArr(10) = 1040
                ProfilVal(10) = TicsXInterval
                ProfilArr(11) = 1040
                ProfilVal(11) = TicsYInterval
                ProfilArr(12) = 1070
                ProfilVal(12) = CShort(IIf(AxisLineShow, 1, 0))
                ' Entry 13 repeats the axis-line flag and entry 17 repeats AxisTextXScale.
                ' getCacheData skips both, but they keep the later offsets in place.
                ProfilArr(13) = 1070
                ProfilVal(13) = CShort(IIf(AxisLineShow, 1, 0))
                ProfilArr(14) = 1040
                ProfilVal(14) = AxisTextXScale
                ProfilArr(15) = 1040
                ProfilVal(15) = AxisTextYScale
                ProfilArr(16) = 1040
                ProfilVal(16) = PntTextScale
                ProfilArr(17) = 1040
                ProfilVal(17) = AxisTextXScale
                ProfilArr(18) = 1070
                ProfilVal(18) = CShort(IIf(PntLineXShow, 1, 0))
                ProfilArr(19) = 1070
                ProfilVal(19) = CShort(IIf(PntLineYShow, 1, 0))
                ProfilArr(20) = 1000
                ' The symbol flag is stored as the text "TRUE" or "FALSE", which matches the
                ' uppercase compare in getCacheData.
                ProfilVal(20) = IIf(PntSymbDraw, "TRUE", "FALSE").ToString
                ProfilArr(21) = 1070
                ProfilVal(21) = CShort(IIf(BlRefShow, 1, 0))
                ProfilArr(22) = 1000
                ' Entries 22, 23 and 26 hold placeholder values that getCacheData does not read.
                ' They keep BlRefTEXT1/2 at offsets 24 and 25.
                ProfilVal(22) = ""
                ProfilArr(23) = 1000
                ProfilVal(23) = ""
                ProfilArr(24) = 1000
                ProfilVal(24) = BlRefTEXT1
                ProfilArr(25) = 1000
                ProfilVal(25) = BlRefTEXT2
                ProfilArr(26) = 1070
                ProfilVal(26) = -1
                ' getCacheData starts its Add-block search at this offset (27).
                ProfilArr(27) = 1000  'Default Ende
                ProfilVal(27) = "DefaultEnd"
                ProfilArr(28) = 1000  'VP
                ' The "VP {"/"} VP" and "MP {"/"} MP" pairs are written as empty brackets with no
                ' content between them.
                ProfilVal(28) = "VP {"
                ProfilArr(29) = 1000
                ProfilVal(29) = "} VP"
                ProfilArr(30) = 1000  'MP
                ProfilVal(30) = "MP {"
                ProfilArr(31) = 1000
                ProfilVal(31) = "} MP"
                'vor dem Schreiben korrigieren
                If Not TicsXShow Then ProfilVal(10) = 0
                If Not TicsYShow Then ProfilVal(11) = 0
                ProfilArr(32) = 1000  'Add01
                ' Each Add block is framed by an opening "AddNN {" marker that getCacheData looks
                ' for and a closing "} AddNN" marker. The entries in between are in the order
                ' getCacheData reads them.
                ProfilVal(32) = "Add01 {"
                ProfilArr(33) = 1070
                ProfilVal(33) = pProfileIndex
                ProfilArr(34) = 1040
                ProfilVal(34) = pBandOffset
                ProfilArr(35) = 1000
                ProfilVal(35) = pBandBaseBlockName
                ProfilArr(36) = 1000
                ProfilVal(36) = pBandPntBlockNameDGM
                ProfilArr(37) = 1000
                ProfilVal(37) = "} Add01"
                ProfilArr(38) = 1000  'Add02
                ProfilVal(38) = "Add02 {"
                ProfilArr(39) = 1070
                ProfilVal(39) = CShort(IIf(pPntLineRasterXShow, 1, 0))
                ProfilArr(40) = 1070
                ProfilVal(40) = CShort(IIf(pPntLineRasterYShow, 1, 0))
                ProfilArr(41) = 1070
                ProfilVal(41) = pBandLabelType
                ProfilArr(42) = 1040
                ' The value is written with group code 1040, and getCacheData reads it back
                ' through CShort.
                ProfilVal(42) = pPntLineRasterXCUT
                ProfilArr(43) = 1000
                ProfilVal(43) = pBandPntBlockNameLTG
                ProfilArr(44) = 1000
                ProfilVal(44) = pBandPntBlockNameINTERVAL
                ProfilArr(45) = 1040
                ProfilVal(45) = pPntTextScaleLTG
                ProfilArr(46) = 1000
                ProfilVal(46) = "} Add02"
                ProfilArr(47) = 1000  'Add03
                ProfilVal(47) = "Add03 {"
                ProfilArr(48) = 1040
                ProfilVal(48) = HMapPro_SectionPoint_AddDistY
                ProfilArr(49) = 1000
                ProfilVal(49) = HMapPro_SectionPoint_BlockName
                ProfilArr(50) = 1070
                ' The Integer position is narrowed to Short here, so values outside the Short
                ' range throw and the write fails via the Catch.
                ProfilVal(50) = CShort(HMapPro_SectionPoint_BlockPosition)
                ProfilArr(51) = 1000
                ProfilVal(51) = HMapPro_SectionPoint_SourceCurveLayer
                ProfilArr(52) = 1000
                ProfilVal(52) = "} Add03"
                'laden der Profilinie
                Dim oProfLine As Entity = DirectCast(
                                          TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pProfileLineObjID, OpenMode.ForWrite),
                                          Entity)
                ' The layer names are compared without regard to case. When the line has moved to
                ' another layer, the layer stored in pProfileLayer is created or fetched and the
                ' line is put back on it.
                If oProfLine.Layer.ToUpper <> pProfileLayer.ToUpper Then
                    Dim vNewLayerId As ObjectId =
                            TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, pProfileLayer, 7S, -1, 0R, "", True, True, 0S)
                    ' When the layer cannot be obtained, the line keeps its current layer and the
                    ' write continues.
                    If vNewLayerId.IsValid Then
                        oProfLine.LayerId = vNewLayerId
                    End If
                End If
                ' Setting the XData of one application name leaves the Key-named tag written above
                ' in place.
                DirectCast(oProfLine.AcadObject, BricscadDb.AcadEntity).SetXData(ProfilArr, ProfilVal)
            Catch ex As Exception
                ' Tags already set on other entities before the failure are not undone here.
                ' Rolling them back depends on the caller's transaction.
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Schreiben der Profil-Detailinformation wurde abgebrochen (ProfilID: '" &
                                                 Me.Key & "')",
                                                 "TORTERIO.HMap.HMapObjects.HMapProfile.saveCacheData2",
                                                 ex,
                                                 TORTERIOTools.TORTERIOMessaging.MsgTypes.Err,
                                                 False,
                                                 Nothing)
                oRet = False
            End Try
            Return oRet
        End Function

#End Region

#End Region


    End Class


End Class
