' Builds two kinds of traffic-marking objects in an AutoCAD drawing: a filled area bounded by a
' picked curve and oriented by a direction-arrow block, and a parking area defined by up to four
' curves. Creation follows one path: prompt for or receive the curves, call getDefaults to turn
' the type name chosen in the main UI combo box into a type ID, store the object IDs, then call
' saveCacheData. createObj returns Nothing on any failure. For the filled area,
' createObj_Richtungspfeil places the arrow block that createObj later asks the user to pick, and
' createDispElements redraws the fill from the stored curve and arrow. All drawing work runs
' inside the Transaction the caller passes in.
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices

Imports ISHST = TORTERIO.TORTERIOTools
Imports ISHACT = TORTERIO.TORTERIOAcadConn
Imports ISHDTT = TORTERIO.TORTERIODkmTools
Imports ISHSLIB = TORTERIO.TORTERIOStringLib

Partial Public Class HMapObjects

    Partial Public Class HMapVerkFlaeche
        Inherits HMapVerkBase

        ''' <summary>
        ''' Prompts for a boundary curve and a direction arrow, then stores both IDs in a new
        ''' area object. Any failure returns Nothing. An exception also returns Nothing, and its
        ''' message is logged.
        ''' </summary>
        Public Overloads Shared Function createObj(ByRef TrAct As Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As HMapVerkFlaeche

            ' Setting the result first means every early exit, including the Catch branch, returns
            ' Nothing.
            createObj = Nothing
            Dim GrenzCurve As Curve = Nothing
            Dim RichtungspfeilBlRef As BlockReference = Nothing
            Dim BlRefRichtungspfeil As BlockReference = Nothing

            Try
                ' Model space is opened here only so the boundary's OwnerId can be compared with
                ' it. Curves in block definitions or paper space are rejected.
                Dim TrSpace As BlockTableRecord = ISHACT.TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database)

                'Begrenzungselement wählen
                GrenzCurve = ISHACT.TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Flächengrenze wählen: ")
                If Not GrenzCurve Is Nothing AndAlso GrenzCurve.OwnerId = TrSpace.ObjectId Then
                    'Richtungspfeil wählen
                    RichtungspfeilBlRef = ISHACT.TORTERIOAcTools.selectSingle_byGeomName(TrAct, AcadDoc, vbCr & "Richtungspfeil wählen: ", GetType(BlockReference).ToString(), OpenMode.ForRead, False)
                    If Not RichtungspfeilBlRef Is Nothing Then
                        ' The key combines a fixed prefix with the boundary's handle in hex. For
                        ' example, handle value 675 gives "2A3", so the key follows that one
                        ' curve.
                        Dim HMapObj As New HMapVerkFlaeche(GrenzCurve.ObjectId, HMapSigBase.CreateSigKey("HMapVerkehrFlaeche", Hex(GrenzCurve.Handle.Value)))
                        ' getDefaults returns False when the combo text matches no area type name,
                        ' which is why that case is reported as no type selected.
                        If Not HMapObj Is Nothing AndAlso HMapObj.getDefaults() Then
                            HMapObj.pLineObjID = GrenzCurve.ObjectId
                            HMapObj.pBlRefObjID = RichtungspfeilBlRef.ObjectId
                            ' The object is returned only when its cache data was saved. A failed
                            ' save returns Nothing without a message here.
                            If HMapObj.saveCacheData(TrAct, AcadDoc) Then
                                createObj = HMapObj
                            End If
                        Else
                            ISHST.TORTERIOMessaging.MessageAdd("Kein Verkehrslinientyp ausgewählt", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj")
                        End If
                    Else
                        ISHST.TORTERIOMessaging.MessageAdd("Kein Richtungspfeil gezeigt", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj")
                    End If
                Else
                    ISHST.TORTERIOMessaging.MessageAdd("Kein Element gezeigt oder Element nicht im Modellbereich", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj")
                End If
            Catch ex As Exception
                ISHST.TORTERIOMessaging.MessageAdd("Fehler bei Erstellung Verkehrsfläche", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj", ex)
            End Try
        End Function

        ''' <summary>
        ''' Searches the parallel name and ID arrays linearly, and the first matching name wins.
        ''' Assigning through Type runs the setter's check, so an ID without a type definition
        ''' leaves Type unchanged, yet the method still returns True.
        ''' </summary>
        Public Overrides Function getDefaults() As Boolean
            getDefaults = False
            Dim selTyp As String = AppGlobal.HMapMainUI.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.Text
            For I As Integer = 0 To HMapVerkTypes.pVerkTypeDefNamesF.GetUpperBound(0)
                If HMapVerkTypes.pVerkTypeDefNamesF(I) = selTyp Then
                    Me.Type = HMapVerkTypes.pVerkTypeDefIDsF(I)
                    getDefaults = True
                    Exit For
                End If
            Next
        End Function

        Public Overrides Function createDispElements(ByRef TrAct As Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean
            createDispElements = False
            ' AndAlso short-circuits, so deleteDispLines runs only when both stored IDs are valid.
            ' If it fails, nothing is redrawn and False is returned.
            If Me.pLineObjID.IsValid AndAlso Me.pBlRefObjID.IsValid AndAlso deleteDispLines(TrAct, AcadDoc) Then
                Dim verkTypeDef As HMapVerkTypeDef = getTypeDef()
                If Not verkTypeDef Is Nothing Then
                    If My.Settings.HMapDebugOutput Then ISHACT.TORTERIOAcConn.AcSendMessage(vbCr & "Regen HMapObj: " & Me.Key, False, False, True)
                    ' The previous ID collection is disposed before a fresh one replaces it, so
                    ' the result at the end counts only elements created in this call.
                    If Not Me.pDispLines Is Nothing Then
                        Me.pDispLines.Dispose()
                        Me.pDispLines = Nothing
                    End If
                    Me.pDispLines = New ObjectIdCollection

                    Dim TrSpace As BlockTableRecord = ISHACT.TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                    Dim GrenzCurve As Curve = ISHACT.TORTERIOAcTools.getObjectByObjectID(TrAct, Me.pLineObjID, OpenMode.ForRead)
                    Dim RichtungspfeilBlRef As BlockReference = ISHACT.TORTERIOAcTools.getObjectByObjectID(TrAct, Me.pBlRefObjID, OpenMode.ForRead)
                    If Not GrenzCurve Is Nothing AndAlso GrenzCurve.IsErased = False Then
                        ' Arcs in the boundary are broken into straight segments using the
                        ' chord-height setting, with half of that value as the second tolerance;
                        ' for example, a setting of 0.02 passes 0.02 and 0.01.
                        Dim pts As Point3dCollection = ISHACT.TORTERIOCurveSegmented.CurveToPoints_SegArcsOnly(GrenzCurve, My.Settings.HMapArcSegmentation_Verkehr_ChordHeight, My.Settings.HMapArcSegmentation_Verkehr_ChordHeight / 2)
                        If Not pts Is Nothing Then
                            'std Muster einsetzen
                            Dim FullBlName As String = ISHACT.TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, verkTypeDef.FBlockName_Fill,
                                                                New String() {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper(), "<TORTERIOAcadAppsPath>".ToUpper(), My.Settings.TORTERIOAcadAppsPath),
                                                                              Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)})
                            ' The fill block is looked up in two folders, the preferred one first.
                            ' The preferred path is upper-cased before the placeholder is
                            ' replaced, so that placeholder matches in any letter case. Nothing or
                            ' an empty name means the block was not found.
                            If Not FullBlName Is Nothing AndAlso FullBlName.Length > 0 Then
                                'Muster einsetzen
                                Dim dispLayerID As ObjectId = ISHACT.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, verkTypeDef.ALayerName2, verkTypeDef.ALayerColor2, -1, 0, "", True)
                                ' The fill block takes the arrow's position and rotation at unit
                                ' scale, so moving or turning the arrow moves or turns the pattern
                                ' on the next redraw.
                                Dim newBlRefObjID As ObjectId = ISHACT.TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, TrSpace, FullBlName, RichtungspfeilBlRef.Position,
                                            dispLayerID, New Scale3d(1, 1, 1), RichtungspfeilBlRef.Rotation)
                                If newBlRefObjID.IsValid Then
                                    'Muster clippen
                                    Dim newBlRef As BlockReference = ISHACT.TORTERIOAcTools.getObjectByObjectID(TrAct, newBlRefObjID, OpenMode.ForWrite)
                                    ' Duplicate points are removed from the segmented outline
                                    ' before it is used as the clip boundary.
                                    Dim GrenzPtsClear As Point3dCollection = ISHACT.TORTERIOAcTools.cleanDuplicatePoints(pts)
                                    ' If clipping fails, the inserted block is erased so no
                                    ' unclipped fill is left behind. Only a clipped block is
                                    ' recorded in pBlRefID and pDispLines.
                                    If ISHACT.TORTERIOAcConn.BlockRefClip(newBlRef, GrenzPtsClear) Then
                                        Me.pBlRefID = newBlRef.ObjectId
                                        pDispLines.Add(newBlRef.ObjectId)
                                        createDispElements = True
                                    Else
                                        newBlRef.Erase(True)
                                    End If
                                Else
                                    ISHST.TORTERIOMessaging.MessageAdd("Fehler Erstellung Verkehrsfläche, Block nicht eingesetzt ('" & verkTypeDef.FBlockName_Fill & "')", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createDispElements")
                                End If
                            Else
                                ISHST.TORTERIOMessaging.MessageAdd("Fehler Erstellung Verkehrsfläche, Block nicht gefunden ('" & verkTypeDef.FBlockName_Fill & "')", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createDispElements")
                            End If
                        Else
                            ISHST.TORTERIOMessaging.MessageAdd("Fehler bei Segmentierung des Grenzelements", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createDispElements")
                        End If
                    End If
                    ' The result is recomputed from the new collection, so it is True only when a
                    ' clipped fill block was added. A missing or erased boundary curve ends here
                    ' with False and no message.
                    createDispElements = Not Me.pDispLines Is Nothing AndAlso Me.pDispLines.Count > 0
                End If
                ' The debug " finished" message is sent whenever the opening check passed, even
                ' when no type definition was found.
                If My.Settings.HMapDebugOutput Then ISHACT.TORTERIOAcConn.AcSendMessage(" finished", True, False, True)
            End If
        End Function

        ''' <summary>
        ''' Inserts the direction-arrow block of the type selected in the area combo at a picked
        ''' point and rotation. Returns True only when the block was inserted.
        ''' </summary>
        Public Shared Function createObj_Richtungspfeil(ByRef TrAct As Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean

            createObj_Richtungspfeil = False
            Try
                Dim selTyp As String = AppGlobal.HMapMainUI.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.Text
                Dim verkTypeID As Integer = -1
                ' This is the same name-to-ID lookup as getDefaults, but into a local variable
                ' because no area object exists yet. The default of -1 marks that no match was
                ' found.
                For I As Integer = 0 To HMapVerkTypes.pVerkTypeDefNamesF.GetUpperBound(0)
                    If HMapVerkTypes.pVerkTypeDefNamesF(I) = selTyp Then
                        verkTypeID = HMapVerkTypes.pVerkTypeDefIDsF(I)
                        Exit For
                    End If
                Next
                If verkTypeID >= 0 Then

                    'Richtungspfeil wählen
                    Dim pt As Point3d = Nothing
                    ' When point input is cancelled or fails, the method returns False without a
                    ' message.
                    If ISHACT.TORTERIOAcTools.getPoint(AcadDoc.Editor, vbCrLf & "Einfügepunkt Richtungsblock zeigen: ", pt) Then
                        ' The block is inserted at the WCS-converted point, while the rotation
                        ' prompt uses the raw picked point as its base.
                        Dim wpt As Point3d = ISHACT.TORTERIOAcTools.getWcsPoint(AcadDoc, pt)
                        Dim rot As Double = ISHACT.TORTERIOAcTools.getRotAngle(AcadDoc.Editor, vbCrLf & "Drehung: ", pt)

                        Dim verkTypeDef As HMapVerkTypeDef = Nothing
                        ' A type ID missing from the definitions collection, or a definition
                        ' without a direction block name, ends the method with False and no
                        ' message.
                        If verkTypeID >= 0 AndAlso HMapVerkTypes.HMapVerkTypeDefs.Contains(HMapVerkTypeDef.IDtoKey(verkTypeID)) Then
                            verkTypeDef = HMapVerkTypes.HMapVerkTypeDefs(HMapVerkTypeDef.IDtoKey(verkTypeID))
                            If Not verkTypeDef.FBlockName_Direction Is Nothing AndAlso verkTypeDef.FBlockName_Direction.Length > 0 Then
                                Dim TrSpace As BlockTableRecord = ISHACT.TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                                Dim FullBlName As String = ISHACT.TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, verkTypeDef.FBlockName_Direction,
                                                                New String() {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper(), "<TORTERIOAcadAppsPath>".ToUpper(), My.Settings.TORTERIOAcadAppsPath),
                                                                              Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)})
                                ' The arrow goes on the type's third layer, while
                                ' createDispElements puts the fill on the second layer, so arrow
                                ' and fill can be shown or hidden separately.
                                Dim dispLayerID As ObjectId = ISHACT.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, verkTypeDef.ALayerName3, verkTypeDef.ALayerColor3, -1, 0, "", False)
                                Dim newObjID As ObjectId = ISHACT.TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, TrSpace, FullBlName, wpt, dispLayerID, New Scale3d(1, 1, 1), rot)
                                If newObjID.IsValid Then
                                    createObj_Richtungspfeil = True
                                Else
                                    ISHST.TORTERIOMessaging.MessageAdd("Fehler bei Blockeinfügung", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj_Richtungspfeil")
                                End If
                            End If
                        End If
                    End If
                Else
                    ISHST.TORTERIOMessaging.MessageAdd("Kein Flächentyp gewählt", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj_Richtungspfeil")
                End If
            Catch ex As Exception
                ISHST.TORTERIOMessaging.MessageAdd("Fehler bei Blockeinfügung", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj_Richtungspfeil", ex)
            End Try
        End Function

        ''' <summary>
        ''' These attributes expose the type ID in a property grid under the HMapSig-Verkehr
        ''' category, with display name Markierungstyp and default 0.
        ''' </summary>
        <System.ComponentModel.Browsable(True)>
        <System.ComponentModel.DefaultValue(0)>
        <System.ComponentModel.DisplayName("Markierungstyp")>
        <System.ComponentModel.Description("Typ der Bodenmarkierung")>
        <System.ComponentModel.Category("HMapSig-Verkehr")>
        Public Overloads Property Type As Integer
            Get
                Return Me.pVerkTypeID
            End Get
            Set(value As Integer)
                ' The cached definition is cleared and then refilled by getTypeDef(value). If no
                ' definition exists for value, the cache stays Nothing and pVerkTypeID keeps its
                ' old value.
                Me.pVerkTypeDef = Nothing
                getTypeDef(value)
                If Not Me.pVerkTypeDef Is Nothing Then
                    Me.pVerkTypeID = value
                End If
            End Set
        End Property

    End Class

    Partial Public Class HMapVerkParkplatzFlaeche
        Inherits HMapVerkBase

        ''' <summary>
        ''' Adds no work of its own and only calls the base class cleanup.
        ''' </summary>
        Public Overloads Sub myFinalize()
            MyBase.myFinalize()
        End Sub

        ''' <summary>
        ''' Asks for four curves in order. Each later prompt is reached only when the curve before
        ''' it exists and lies in model space, and only the first curve is required.
        ''' </summary>
        Public Overloads Shared Function createObj(ByRef TrAct As Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As HMapVerkParkplatzFlaeche

            createObj = Nothing
            Dim GrenzCurve1 As Curve = Nothing
            Dim GrenzCurve2 As Curve = Nothing
            Dim WinkelCurve1 As Curve = Nothing
            Dim WinkelCurve2 As Curve = Nothing

            Try
                Dim TrSpace As BlockTableRecord = ISHACT.TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database)

                'Begrenzungselement wählen
                GrenzCurve1 = ISHACT.TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Grenze1 wählen (Grenze bei Gehsteig): ", , False)
                If Not GrenzCurve1 Is Nothing AndAlso GrenzCurve1.OwnerId = TrSpace.ObjectId Then

                    GrenzCurve2 = ISHACT.TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Grenze2 wählen (Grenze zu fließendem Verkehr/Fahrbahn): ", , False)
                    If Not GrenzCurve2 Is Nothing AndAlso GrenzCurve2.OwnerId = TrSpace.ObjectId Then

                        WinkelCurve1 = ISHACT.TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Grenze3 wählen (für Startwinkel der Teilung): ", , False)
                        If Not WinkelCurve1 Is Nothing AndAlso WinkelCurve1.OwnerId = TrSpace.ObjectId Then

                            WinkelCurve2 = ISHACT.TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Grenze4 wählen (für Endwinkel der Teilung): ", , False)

                        End If

                    End If

                    ' The object is created whenever the first curve is valid, even if the user
                    ' stopped after it. Missing later curves leave their ID slots unset.
                    Dim HMapObj As New HMapVerkParkplatzFlaeche(GrenzCurve1.ObjectId, HMapSigBase.CreateSigKey("HMapParkplatzFlaeche", Hex(GrenzCurve1.Handle.Value)))
                    If Not HMapObj Is Nothing AndAlso HMapObj.getDefaults() Then
                        HMapObj.pLineObjID = GrenzCurve1.ObjectId
                        ' Each optional curve is checked again for model-space ownership here,
                        ' because the fourth curve is never checked at its prompt.
                        If Not GrenzCurve2 Is Nothing AndAlso GrenzCurve2.OwnerId = TrSpace.ObjectId Then
                            HMapObj.pCurveID2 = GrenzCurve2.ObjectId
                        End If
                        If Not WinkelCurve1 Is Nothing AndAlso WinkelCurve1.OwnerId = TrSpace.ObjectId Then
                            HMapObj.pCurveID3 = WinkelCurve1.ObjectId
                        End If
                        If Not WinkelCurve2 Is Nothing AndAlso WinkelCurve2.OwnerId = TrSpace.ObjectId Then
                            HMapObj.pCurveID4 = WinkelCurve2.ObjectId
                        End If

                        If HMapObj.saveCacheData(TrAct, AcadDoc) Then
                            createObj = HMapObj
                        End If

                    Else
                        ISHST.TORTERIOMessaging.MessageAdd("Kein HMapParkplatzflächentyp ausgewählt", "TORTERIO.HMap.HMapObjects.HMapParkplatzFlaeche.createObj")
                    End If

                Else
                    ISHST.TORTERIOMessaging.MessageAdd("Kein Element gezeigt oder Element nicht im Modellbereich", "TORTERIO.HMap.HMapObjects.HMapParkplatzFlaeche.createObj")
                End If

            Catch ex As Exception
                ISHST.TORTERIOMessaging.MessageAdd("Fehler bei Erstellung Parkplatzfläche", "TORTERIO.HMap.HMapObjects.HMapParkplatzFlaeche.createObj", ex)
            End Try
        End Function

        ''' <summary>
        ''' This overload is for callers that already hold the curves. It skips the prompts and the
        ''' model-space checks and has no Try block, so exceptions reach the caller.
        ''' </summary>
        Friend Overloads Shared Function createObj(ByRef TrAct As Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document,
                                                   ByRef GehsteigCurve As Curve, ByRef FahrbahnCurve As Curve, ByRef Winkel1Cuve As Curve, ByRef Winkel2Curve As Curve,
                                                   DefaultFzgName As String, BlockName_ANZAHL As String) As HMapVerkParkplatzFlaeche
            createObj = Nothing
            Dim Begrenzung1 As Curve = GehsteigCurve
            Dim Begrenzung2 As Curve = FahrbahnCurve
            Dim Winkel1 As Curve = Winkel1Cuve
            Dim Winkel2 As Curve = Winkel2Curve
            ' The key uses the same prefix and hex-handle scheme as the prompting overload, so
            ' both produce the same key for the same first curve.
            Dim HMapObj As New HMapVerkParkplatzFlaeche(Begrenzung1.ObjectId, HMapSigBase.CreateSigKey("HMapParkplatzFlaeche", Hex(Begrenzung1.Handle.Value)))
            If Not HMapObj Is Nothing AndAlso HMapObj.getDefaults() Then
                HMapObj.pLineObjID = Begrenzung1.ObjectId
                If Not Begrenzung2 Is Nothing Then
                    HMapObj.pCurveID2 = Begrenzung2.ObjectId
                End If
                If Not Winkel1 Is Nothing Then
                    HMapObj.pCurveID3 = Winkel1.ObjectId
                End If
                If Not Winkel2 Is Nothing Then
                    HMapObj.pCurveID4 = Winkel2.ObjectId
                End If

                'Defaults anpassen
                Dim NahBereichVorsichtig As Double = 4.2
                ' When every endpoint of the curb curve is more than 4.2 from every endpoint of
                ' the roadway curve, the two spacing defaults are swapped to 2.5 and 5. For
                ' example, curves whose nearest endpoints are 6 apart get the swap. If one
                ' start-point pair is only 3 apart, the values 5 and 2.5 from getDefaults are
                ' kept.
                If Begrenzung1.StartPoint.DistanceTo(Begrenzung2.StartPoint) > NahBereichVorsichtig AndAlso
                   Begrenzung1.EndPoint.DistanceTo(Begrenzung2.StartPoint) > NahBereichVorsichtig AndAlso
                   Begrenzung1.StartPoint.DistanceTo(Begrenzung2.EndPoint) > NahBereichVorsichtig AndAlso
                   Begrenzung1.EndPoint.DistanceTo(Begrenzung2.EndPoint) > NahBereichVorsichtig Then
                    HMapObj.TypeGeomDist1 = 2.5
                    HMapObj.TypeGeomDist2 = 5
                End If
                ' A vehicle name that is not blank after trimming replaces the empty default
                ' symbol and sets the count from 0 to 1.
                If DefaultFzgName.Trim.Length > 0 Then
                    HMapObj.TypeGeomSymbol = DefaultFzgName
                    HMapObj.TypeGeomCount = 1
                End If

                If HMapObj.saveCacheData(TrAct, AcadDoc) Then
                    createObj = HMapObj
                End If

            Else
                ISHST.TORTERIOMessaging.MessageAdd("Kein HMapParkplatzflächentyp ausgewählt", "TORTERIO.HMap.HMapObjects.HMapParkplatzFlaeche.createObj")
            End If
        End Function

        ''' <summary>
        ''' Uses the parking-line combo and arrays instead of the area ones. It writes pVerkTypeID
        ''' directly, without the Type setter's definition check, and copies the same ID into slots
        ''' two to five.
        ''' </summary>
        Public Overrides Function getDefaults() As Boolean
            getDefaults = False
            Dim selTyp As String = AppGlobal.HMapMainUI.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.Text
            For I As Integer = 0 To HMapVerkTypes.pVerkTypeDefNamesPPL.GetUpperBound(0)
                If HMapVerkTypes.pVerkTypeDefNamesPPL(I) = selTyp Then
                    Me.pVerkTypeID = HMapVerkTypes.pVerkTypeDefIDsPPL(I)
                    Me.pTypeID2 = Me.pVerkTypeID
                    Me.pTypeID3 = Me.pVerkTypeID
                    Me.pTypeID4 = Me.pVerkTypeID
                    Me.pTypeID5 = Me.pVerkTypeID

                    ' Slot one is hidden and slots two to five are shown, all using the one type
                    ' ID set above.
                    Me.pTypeShow1 = False
                    Me.pTypeShow2 = True
                    Me.pTypeShow3 = True
                    Me.pTypeShow4 = True
                    Me.pTypeShow5 = True

                    ' These are the base geometry defaults that the curve-based createObj overload
                    ' may change: no symbol and a count of 0, with distances 5 and 2.5.
                    Me.pTypeGeomCount = 0
                    Me.pTypeGeomDist1 = 5
                    Me.pTypeGeomDist2 = 2.5
                    Me.pTypeGeomSymbol = ""
                    ' The second symbol block and the parking-number block, with its angle mode,
                    ' scale and X/Y offsets, come from application settings. Numbering starts at 0
                    ' with interval 1.
                    Me.pTypeGeomSymbol2 = My.Settings.HMapVerkVerkehrFzgAnzahl_BlockName

                    Me.pTypePlatzNummerBlock = My.Settings.HMapVerkVerkehrParkPlatzNummer_BlockName
                    Me.pTypePlatzNummerStart = 0
                    Me.pTypePlatzNummerIntervall = 1
                    Me.pTypePlatzNummerInsAngleRelative = My.Settings.HMapVerkVerkehrParkPlatzNummer_InsAngleRelative
                    Me.pTypePlatzNummerBlockScale = My.Settings.HMapVerkVerkehrParkPlatzNummer_InsScale
                    Me.pTypePlatzNummerBlockMoveX = My.Settings.HMapVerkVerkehrParkPlatzNummer_InsMoveX
                    Me.pTypePlatzNummerBlockMoveY = My.Settings.HMapVerkVerkehrParkPlatzNummer_InsMoveY

                    getDefaults = True
                    Exit For
                End If
            Next
        End Function

    End Class

End Class
