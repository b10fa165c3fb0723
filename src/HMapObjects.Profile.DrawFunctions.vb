' Turns the per-station draw-function strings of a profile into drawing entities, and places
' cross-section marker blocks along the profile, all inside a transaction the caller supplies.
' execDrawFunctions walks the stations in order and splits each station's commands on "|||" and
' their parameters on ";". It reads "Key:value" parameters through the getParam helpers, inserts
' angle symbols, builds back lines between attribute positions on successive stations' extra
' blocks, and can hide the profile line. Open back lines are kept per command slot across stations
' and handed to endPoly, which appends each one to model space and empties its slot.
' createCrossSectionPoints checks its settings, resolves and test-inserts the configured block,
' then inserts one reference per section station and fills in its attributes.
Imports TORTERIO.TORTERIOTypeDescriptor
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIODkmTools
Imports TORTERIO.TORTERIOStringLib
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Teigha.Colors
Imports Teigha.BoundaryRepresentation
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcKPoly
Imports TORTERIO.HMapVerkDB2.TypeDefIDs
Imports TORTERIO.TORTERIOTools.TORTERIOString
Partial Public Class HMapObjects

    Partial Public Class HMapProfile : Inherits HMapObjectBase

        ''' <summary>
        ''' Returns True when there is nothing to do or every command ran, and False only when an
        ''' exception stops the run. Entities created before the exception stay in the drawing and
        ''' in ObjIDs.
        ''' </summary>
        Private Function execDrawFunctions(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord,
                                              ByRef ObjIDs As ObjectIdCollection
                                              ) As Boolean
            Dim retval As Boolean = True
            ' Nothing is drawn unless stations exist and pPntSymbDraw is set. In that case the
            ' result stays True.
            If Me.pStations IsNot Nothing AndAlso Me.pStations.Count > 0 AndAlso pPntSymbDraw Then
                Try
                    '** Polylines 
                    Dim pP() As Teigha.DatabaseServices.Polyline = {}
                    ' Vertical exaggeration between profile units and drawing units. LineBack
                    ' divides height differences by it before computing a curve and multiplies
                    ' them back afterwards.
                    Dim Fakt As Double = Me.ScaleY * Me.ScaleAll
                    ' Nothing while the first station is processed. SetLtgAngSymb is guarded by
                    ' the index check and LineBack by an explicit null test, so neither reads it
                    ' then.
                    Dim prevProfilePoint As HMapProfilePoint = Nothing
                    Dim Arr() As String = Nothing
                    Dim ii As Integer = 0
                    ' Starts at -1 so the first station gets index 0. It is used to fetch the
                    ' following station from pStations.Values.
                    Dim profilePointIdx As Integer = -1
                    ' Set by a BasicLineInvisible command at any station, and applied only once,
                    ' after all stations are done.
                    Dim setInvisible As Boolean = False
                    For Each ProfilePoint As HMapProfilePoint In Me.pStations.Values

                        profilePointIdx = profilePointIdx + 1

                        Dim drawFunc As String = ProfilePoint.DrawFuncProfile
                        If drawFunc IsNot Nothing AndAlso drawFunc.Length > 0 Then
                            ' Each "|||" part is one command. Its ";"-separated pieces are the
                            ' command name followed by "Key:value" parameters.
                            Dim drawFuncArr() As String = Split(drawFunc, "|||")
                            ' ii is the slot number: the position of the command within this
                            ' station's list. A LineBack at position 1 on several stations extends
                            ' the polyline in pP(1). So two LineBack commands per station give two
                            ' separate chains.
                            ii = 0
                            For Each drawFuncItem As String In drawFuncArr
                                If drawFuncItem.Trim.Length > 0 Then
                                    Arr = drawFuncItem.Split(";")
                                    ' Command names match without regard to case or surrounding
                                    ' spaces. Unknown names fall through and do nothing.
                                    Select Case Arr(0).Trim.ToUpper
                                        Case "BasicLineInvisible".ToUpper
                                            setInvisible = True
                                        Case "SetLtgAngSymb".ToUpper
                                            ' Only interior stations qualify, because both the
                                            ' incoming and the outgoing segment are needed. The
                                            ' first and last stations never get this symbol.
                                            If profilePointIdx > 0 AndAlso profilePointIdx < Me.pStations.Values.Count - 1 Then
                                                ' Directions are taken from the plan coordinates of
                                                ' the stations' map blocks (PntX/PntY), not from
                                                ' profile coordinates. Angle is measured in radians
                                                ' from the X axis.
                                                Dim v1Ang As Double = New Point2d(prevProfilePoint.pHMapBlock.PntX, prevProfilePoint.pHMapBlock.PntY).GetVectorTo(New Point2d(ProfilePoint.pHMapBlock.PntX, ProfilePoint.pHMapBlock.PntY)).Angle
                                                Dim nextProfilePoint As HMapProfilePoint = Me.pStations.Values(profilePointIdx + 1)
                                                Dim v2Ang As Double = New Point2d(ProfilePoint.pHMapBlock.PntX, ProfilePoint.pHMapBlock.PntY).GetVectorTo(New Point2d(nextProfilePoint.pHMapBlock.PntX, nextProfilePoint.pHMapBlock.PntY)).Angle
                                                ' Folds the absolute difference into 0..π to get the
                                                ' turning angle. For example, 0.1 and 6.2 rad differ
                                                ' by 6.1, which becomes 2π − 6.1 ≈ 0.183 rad.
                                                Dim diffAng As Double = Math.Abs(v1Ang - v2Ang)
                                                While diffAng > 2.0 * Math.PI
                                                    diffAng = diffAng - 2.0 * Math.PI
                                                End While
                                                If diffAng > Math.PI Then
                                                    diffAng = 2.0 * Math.PI - diffAng
                                                End If
                                                ' AngMin is given in degrees and converted to
                                                ' radians. Without it the limit is −1° in radians,
                                                ' so every interior station passes. With AngMin:10
                                                ' the limit is 0.1745 rad, and the 0.183 rad example
                                                ' above still gets a symbol.
                                                Dim ltgAngLimit As Double = getParamAsDouble(Arr, "AngMin:", True, -1.0) / 180.0 * Math.PI
                                                If Math.Abs(diffAng) > ltgAngLimit Then
                                                    ' The key has no colon, but getParam matches by
                                                    ' prefix, so "SymbName:xyz" is found. A missing or
                                                    ' empty name only produces the message further down.
                                                    Dim blocknameSd As String = getParamAsString(Arr, "SymbName", True, "")
                                                    If blocknameSd.Length > 0 Then
                                                        ' The short name is resolved against the preferred
                                                        ' symbol directory and then the general one, each
                                                        ' with the <TORTERIOAcadAppsPath> placeholder
                                                        ' replaced from settings. An empty result leads to
                                                        ' the "nicht gefunden" message.
                                                        Dim blocknameFull As String = BlockNameToFullName(TrAct, AcadDoc, blocknameSd, {Replace(My.MySettings.Default.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.MySettings.Default.TORTERIOAcadAppsPath), Replace(My.MySettings.Default.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.MySettings.Default.TORTERIOAcadAppsPath)}, True)
                                                        If blocknameFull IsNot Nothing AndAlso blocknameFull.Length > 0 Then
                                                            Dim ySym As Double = getParamAsDouble(Arr, "YDelta:", True, 0.0)
                                                            Dim ltgDestVarName As String = getParamAsString(Arr, "SymbDestVarName:", True, "")
                                                            Dim pt As Point3d
                                                            ' The station is shifted by pStationBaseOffset, and
                                                            ' the height is raised by YDelta in profile units
                                                            ' before conversion to drawing coordinates. If the
                                                            ' conversion fails, the station gets no symbol and
                                                            ' no message.
                                                            If HMapProfilePoint.getCADCoord(Me,
                                                                              ProfilePoint.Dist0 + Me.pStationBaseOffset,
                                                                              ProfilePoint.Height + ySym,
                                                                              pt,
                                                                              0.0
                                                                             ) Then
                                                                Dim layerId As ObjectId = Nothing
                                                                Dim layerName As String = getParamAsString(Arr, "Layer:", True, "")
                                                                If layerName <> "" Then
                                                                    ' An optional layer is created or fetched with color
                                                                    ' 7. Without Layer: the block is inserted with an
                                                                    ' empty ObjectId as its layer argument.
                                                                    layerId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, layerName, 7, -1, 0.0, "", True, True, 0)
                                                                End If
                                                                Dim blRefId As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct,
                                                                                                                                    AcadDoc,
                                                                                                                                    ModSp,
                                                                                                                                    blocknameFull,
                                                                                                                                    pt,
                                                                                                                                    layerId,
                                                                                                                                    1.0,
                                                                                                                                    0.0,
                                                                                                                                    True
                                                                                                                                   )
                                                                If blRefId.IsValid Then
                                                                    Dim blRef As BlockReference = CType(getObjectByObjectID(TrAct, blRefId, OpenMode.ForWrite), BlockReference)
                                                                    ' The dynamic property named by SymbDestVarName
                                                                    ' receives the signed raw difference v2Ang − v1Ang,
                                                                    ' not the folded angle. In the example above that is
                                                                    ' 6.1 rad, not 0.183.
                                                                    BlockRefSetDynamicPropValue(blRef, ltgDestVarName, v2Ang - v1Ang, True)
                                                                    ObjIDs.Add(blRefId)
                                                                End If
                                                            End If
                                                        Else
                                                            MessageAdd("Blockname '" & blocknameSd & "' für 'SetLtgAngSymb' nicht gefunden", "TORTERIO.HMap.HMapObjects.HMapProfile.execDrawFunctions", Nothing)
                                                        End If
                                                    Else
                                                        MessageAdd("Blockname für 'SetLtgAngSymb' nicht angegeben", "TORTERIO.HMap.HMapObjects.HMapProfile.execDrawFunctions", Nothing)
                                                    End If
                                                End If

                                            End If

                                        Case "LineBack".ToUpper
                                            ' Both the previous and the current station need a
                                            ' valid extra block. Otherwise the command is skipped,
                                            ' and an open polyline in this slot stays open for
                                            ' later stations.
                                            If Not prevProfilePoint Is Nothing AndAlso prevProfilePoint.ProfileExtraBlockID.IsValid Then
                                                If ProfilePoint.ProfileExtraBlockID.IsValid Then
                                                    Dim fromAtt As String = getParamAsString(Arr, "FromAtt:", True, "")
                                                    Dim toAtt As String = getParamAsString(Arr, "ToAtt:", True, "")
                                                    If fromAtt.Length > 0 AndAlso toAtt.Length > 0 Then

                                                        ' The attribute tag is taken from the parameter
                                                        ' value through TORTERIO_StringPart with index -1
                                                        ' and ":", then trimmed and upper-cased to match
                                                        ' BlockRefGetAttRef lookups.
                                                        Dim fromAttTag As String = TORTERIO_StringPart(fromAtt, -1, ":").Trim.ToUpper
                                                        Dim toAttTag As String = TORTERIO_StringPart(toAtt, -1, ":").Trim.ToUpper
                                                        If fromAttTag.Length > 0 AndAlso toAttTag.Length > 0 Then
                                                            ' The segment runs from the FromAtt attribute on the
                                                            ' previous station's block to the ToAtt attribute on
                                                            ' the current station's block. If either attribute
                                                            ' is missing, nothing is drawn.
                                                            Dim fromAttRef As AttributeReference = BlockRefGetAttRef(TrAct, prevProfilePoint.ProfileExtraBlockID, fromAttTag, OpenMode.ForRead)
                                                            Dim toAttRef As AttributeReference = BlockRefGetAttRef(TrAct, ProfilePoint.ProfileExtraBlockID, toAttTag, OpenMode.ForRead)
                                                            If fromAttRef IsNot Nothing AndAlso toAttRef IsNot Nothing Then
                                                                '** Anfangspunkt
                                                                Dim fromPos As Point3d = getTextPositionPoint(fromAttRef)
                                                                '** Endpunkt
                                                                Dim toPos As Point3d = getTextPositionPoint(toAttRef)
                                                                ' MoveY is given in profile units and scaled to
                                                                ' drawing units. For example, 0.5 with ScaleY 10 and
                                                                ' ScaleAll 1 moves both ends up by 5.
                                                                Dim ymove As Double = getParamAsDouble(Arr, "MoveY", True, 0.0)
                                                                If ymove <> 0 Then
                                                                    fromPos = New Point3d(fromPos.X, fromPos.Y + ymove * Me.ScaleY * Me.ScaleAll, fromPos.Z)
                                                                    toPos = New Point3d(toPos.X, toPos.Y + ymove * Me.ScaleY * Me.ScaleAll, toPos.Z)
                                                                End If
                                                                ' The default −1, like any value ≤ 0, gives straight
                                                                ' segments. A positive value replaces the segment
                                                                ' with points from getKettenLinie2.
                                                                Dim LengthenPercent As Double = getParamAsDouble(Arr, "LengthenPercent", True, -1.0)
                                                                ' A gap of more than 0.0001 between the slot's
                                                                ' polyline end and the new start finishes that
                                                                ' polyline. endPoly receives pP(ii) by reference and
                                                                ' sets it to Nothing, so the check further down
                                                                ' starts a fresh polyline at fromPos.
                                                                If pP.GetUpperBound(0) >= ii AndAlso pP(ii) IsNot Nothing AndAlso pP(ii).EndPoint.DistanceTo(fromPos) > 0.0001 Then
                                                                    'Last Point not connected -> Close last PLine
                                                                    Me.endPoly(TrAct, AcadDoc, ModSp, pP(ii), ObjIDs, Arr)
                                                                ElseIf pP.GetUpperBound(0) >= ii AndAlso pP(ii) IsNot Nothing AndAlso pP(ii).EndPoint.DistanceTo(fromPos) < 0.0001 Then
                                                                    ' When the ends meet, the chain continues by adding
                                                                    ' only the new end point, because fromPos is already
                                                                    ' the last vertex.
                                                                    If LengthenPercent <= 0 Then
                                                                        pP(ii).AddVertexAt(pP(ii).NumberOfVertices, New Point2d(toPos.X, toPos.Y), 0.0, 0, 0)
                                                                    Else
                                                                        If pP(ii).NumberOfVertices = 0 Then
                                                                            'pp(ii)ist ein neuer Polyline? -> anfangspunkt hinzufügen
                                                                            pP(ii).AddVertexAt(pP(ii).NumberOfVertices, New Point2d(toPos.X, toPos.Y), 0.0, 0, 0)
                                                                        Else
                                                                            ' The curve is computed in unexaggerated space: the
                                                                            ' end's height offset from fromPos is divided by
                                                                            ' Fakt. The same steps are repeated further down for
                                                                            ' a newly started polyline.
                                                                            Dim shorter As New Point2d(fromPos.X, fromPos.Y)
                                                                            Dim longer As New Point2d(toPos.X, (toPos.Y - fromPos.Y) / Fakt + fromPos.Y)
                                                                            Dim dist As Double = shorter.GetDistanceTo(longer)
                                                                            Dim distLonger As Double = shorter.GetDistanceTo(longer) * (LengthenPercent / 100.0)
                                                                            ' Example: fromPos (0,0), toPos (10,20), Fakt 10
                                                                            ' gives longer (10,2) and dist ≈ 10.2.
                                                                            ' LengthenPercent 5 then passes distLonger ≈ 0.51
                                                                            ' and a last argument of ≈ 0.102.
                                                                            Dim kwPointsColl As Point2dCollection = getKettenLinie2(shorter, longer, distLonger, dist / 100.0)
                                                                            If kwPointsColl IsNot Nothing AndAlso kwPointsColl.Count > 0 Then
                                                                                ' Index 0 is skipped, so the curve's first point is
                                                                                ' not added again on top of the existing end vertex.
                                                                                For i As Integer = 1 To kwPointsColl.Count - 1
                                                                                    Dim tmpPt As Point2d = kwPointsColl.Item(i)
                                                                                    ' Height offsets are multiplied back by Fakt. In the
                                                                                    ' example above, a curve point (5,1) becomes the
                                                                                    ' vertex (5,10).
                                                                                    Dim pt3 As New Point2d(tmpPt.X, (tmpPt.Y - fromPos.Y) * Fakt + fromPos.Y)
                                                                                    pP(ii).AddVertexAt(pP(ii).NumberOfVertices, pt3, 0.0, 0, 0)
                                                                                Next
                                                                            End If

                                                                        End If
                                                                    End If
                                                                End If
                                                                ' A new polyline is needed when the slot lies beyond
                                                                ' the array or was emptied by endPoly.
                                                                If pP.GetUpperBound(0) < ii OrElse pP(ii) Is Nothing Then
                                                                    'erste Line
                                                                    If pP.GetUpperBound(0) < ii Then
                                                                        ' Growing the array keeps existing chains. Slots
                                                                        ' skipped in between stay Nothing and are ignored
                                                                        ' when the chains are flushed.
                                                                        ReDim Preserve pP(ii)
                                                                    End If
                                                                    ' The polyline lives only in memory until endPoly
                                                                    ' appends it to model space and the transaction.
                                                                    pP(ii) = New Teigha.DatabaseServices.Polyline()
                                                                    Dim layName As String = getParamAsString(Arr, "Layer:", True, "")
                                                                    If layName IsNot Nothing AndAlso layName.Trim.Length > 0 Then
                                                                        CType(pP(ii), Entity).LayerId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, layName, 7, -1, 0.0, "", True, True, 0)
                                                                    End If
                                                                    ' A new chain starts at fromPos. Its end is either
                                                                    ' toPos or the rescaled curve points.
                                                                    pP(ii).AddVertexAt(pP(ii).NumberOfVertices, New Point2d(fromPos.X, fromPos.Y), 0.0, 0, 0)
                                                                    If LengthenPercent <= 0 Then
                                                                        pP(ii).AddVertexAt(pP(ii).NumberOfVertices, New Point2d(toPos.X, toPos.Y), 0.0, 0, 0)
                                                                    Else
                                                                        Dim shorter As New Point2d(fromPos.X, fromPos.Y)
                                                                        Dim longer As New Point2d(toPos.X, (toPos.Y - fromPos.Y) / Fakt + fromPos.Y)
                                                                        Dim dist As Double = shorter.GetDistanceTo(longer)
                                                                        Dim distLonger As Double = shorter.GetDistanceTo(longer) * (LengthenPercent / 100.0)
                                                                        Dim kwPointsColl As Point2dCollection = getKettenLinie2(shorter, longer, distLonger, dist / 100.0)
                                                                        If kwPointsColl IsNot Nothing AndAlso kwPointsColl.Count > 0 Then
                                                                            For i As Integer = 1 To kwPointsColl.Count - 1
                                                                                Dim tmpPt As Point2d = kwPointsColl.Item(i)
                                                                                Dim pt3 As New Point2d(tmpPt.X, (tmpPt.Y - fromPos.Y) * Fakt + fromPos.Y)
                                                                                pP(ii).AddVertexAt(pP(ii).NumberOfVertices, pt3, 0.0, 0, 0)
                                                                            Next
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                        End If
                                                    End If
                                                End If
                                            End If

                                    End Select
                                End If
                                ' Blank items also advance ii, so slot numbers follow the raw
                                ' positions in the "|||" list.
                                ii = ii + 1
                            Next
                        End If
                        ' Updated for every station, even one with no draw functions. LineBack
                        ' therefore always pairs neighbouring stations.
                        prevProfilePoint = ProfilePoint
                    Next
                    If setInvisible Then
                        Dim pLineProCP As Teigha.DatabaseServices.Curve = Nothing
                        ' The profile line is opened for write only when some station asked for
                        ' BasicLineInvisible. Hiding it keeps the entity in the drawing.
                        pLineProCP = CType(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getEntityByObjectID(TrAct, Me.pProfileLineObjID, OpenMode.ForWrite), Teigha.DatabaseServices.Curve)
                        pLineProCP.Visible = False
                    End If
                    ' Flushes every chain still open after the last station. Arr here is the last
                    ' parsed parameter list.
                    For i As Integer = pP.GetLowerBound(0) To pP.GetUpperBound(0)
                        If pP(i) IsNot Nothing Then
                            Me.endPoly(TrAct, AcadDoc, ModSp, pP(i), ObjIDs, Arr)
                        End If
                    Next
                Catch ex As Exception
                    ' Any exception in parsing or drawing ends up here. Already finished entities
                    ' stay, and the result becomes False.
                    MessageAdd("Fehler bei Profil-Symbol-Erstellung (2)", "TORTERIO.HMap.HMapObjects.HMapProfile.execDrawFunctions", Nothing)
                    retval = False
                End Try

            End If
            Return retval
        End Function
        ''' <summary>
        ''' Inserts one configured block per section station along the alignment and fills its
        ''' attributes. Missing configuration, no stations, or an unresolvable block only skip the
        ''' work and still return True. False comes only from a failed insertion.
        ''' </summary>
        Private Function createCrossSectionPoints(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord,
                                                  AlignmentObjID As ObjectId,
                                                  ByRef ObjIDs As ObjectIdCollection,
                                                  AllExtents() As Double,
                                                  ByRef projectedGeoms As Dictionary(Of Integer, projectedGeomPoints)) As Boolean
            Dim retval As Boolean = True
            Dim RunOK As Boolean = True

            ' Position code 0, or a blank source layer or block name, turns the function off.
            If RunOK Then RunOK = Me.pSectionPoint_BlockPosition <> 0 AndAlso
                    Not String.IsNullOrWhiteSpace(Me.pSectionPoint_SourceCurveLayer) AndAlso
                    Not String.IsNullOrWhiteSpace(Me.pSectionPoint_BlockName)


            Dim sectionStas As List(Of mySectionSta) = Nothing
            If RunOK Then
                ' Semicolon-separated layer lists are turned into the comma form that is passed to
                ' getSectionStas.
                Dim layerNames As String = Me.pSectionPoint_SourceCurveLayer.Replace(";", ",").Trim
                Dim sourceCurve As Curve = CType(TrAct.GetObject(AlignmentObjID, OpenMode.ForRead), Curve)
                ' Section stations come from curves on the given layers, related to the alignment
                ' curve. No stations means nothing to insert.
                sectionStas = mySectionSta.getSectionStas(TrAct, AcadDoc, sourceCurve, layerNames)
                RunOK = sectionStas IsNot Nothing AndAlso sectionStas.Count > 0
            End If
            ' Defaults to the current layer, but it is replaced when the settings layer name is
            ' present. A blank setting aborts with a message.
            Dim projBlockLayer As ObjectId = AcadDoc.Database.Clayer
            If RunOK Then
                Dim projBlockLayerName As String = My.MySettings.Default.HMapPro_SectionPoint_LayerName
                If Not String.IsNullOrWhiteSpace(projBlockLayerName) Then
                    projBlockLayer = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, projBlockLayerName, 7, -1, 0.0, "", True, True, 0)
                Else
                    MessageAdd2("Layer für Profil-Sectionpoints kann nicht erstellt werden (Layername: '" & projBlockLayerName & "'.", Nothing)
                    RunOK = False
                End If
            End If
            Dim projBlockName As String = Me.pSectionPoint_BlockName
            If RunOK Then
                ' Resolved through the same two symbol directories as in execDrawFunctions, with
                ' the path placeholder replaced.
                Dim blFull As String = BlockNameToFullName(TrAct, AcadDoc, projBlockName, {Replace(My.MySettings.Default.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.MySettings.Default.TORTERIOAcadAppsPath), Replace(My.MySettings.Default.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.MySettings.Default.TORTERIOAcadAppsPath)}, True)
                If Not String.IsNullOrWhiteSpace(blFull) Then
                    Dim posPt As Teigha.Geometry.Point3d = Teigha.Geometry.Point3d.Origin
                    Dim blSca As New Teigha.Geometry.Scale3d(1.0)
                    ' Trial insertion at the origin with scale 1. If it fails, the block is
                    ' treated as unusable. The reference itself is erased right away, and the loop
                    ' below inserts by the short name.
                    Dim blID As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, ModSp, blFull, posPt, projBlockLayer, blSca, 0.0, True)
                    If blID.IsValid Then
                        TrAct.GetObject(blID, OpenMode.ForWrite).Erase()
                    Else
                        MessageAdd2("Block für Profil-Sectionpoints konnte nicht verwendet werden (Blockname: '" & Me.pSectionPoint_BlockName & "'.", Nothing)
                        RunOK = False
                    End If

                Else
                    MessageAdd2("Block für Profil-Sectionpoints nicht gefunden (Blockname: '" & Me.pSectionPoint_BlockName & "'.", Nothing)
                    RunOK = False
                End If
            End If
            If RunOK Then
                ' Every marker uses the same scale, PntTextScale × ScaleAll, and rotation 0.
                Dim blockScale As New Teigha.Geometry.Scale3d(Me.PntTextScale * Me.ScaleAll)
                Dim rot As Double = 0
                For Each sta As mySectionSta In sectionStas
                    '** Ursprung einfügen
                    Dim pt As New Teigha.Geometry.Point3d()
                    Dim yOffset As Double = 0.0
                    Dim z As Double = Me.pBaseHeight
                    ' 1 puts the marker at the DGM height and 2 at the LTG height for the station.
                    ' 4 puts it at the top of the extents and 8 at the base height.
                    Select Case Me.pSectionPoint_BlockPosition
                        Case 1
                            z = Me.calcAttributes_getHoehe(sta.Sta0 + Me.pStationBaseOffset, "DGM", 1, projectedGeoms)
                        Case 2
                            z = Me.calcAttributes_getHoehe(sta.Sta0 + Me.pStationBaseOffset, "LTG", 1, projectedGeoms)
                        Case 4
                            ' The height of the extents (elements 3 and 1) is converted back to
                            ' profile units above the base. For example, 100 to 160 with ScaleY 10
                            ' and ScaleAll 1 gives base height + 6.
                            z = (AllExtents(3) - AllExtents(1)) / Me.ScaleY / Me.ScaleAll + Me.pBaseHeight
                        Case 8
                            z = Me.pBaseHeight
                        ' Code 3 and any unlisted code keep the base height set above.
                        Case 3 'mittig
                            'bleibt Grundhöhe
                    End Select
                    ' A station whose coordinate cannot be computed is skipped silently.
                    If HMapProfilePoint.getCADCoord(Me, sta.Sta0 + Me.pStationBaseOffset, z, pt, 0.0) Then
                        ' AddDistY is added in drawing units after conversion, so it is not
                        ' scaled.
                        pt = New Teigha.Geometry.Point3d(pt.X, pt.Y + Me.pSectionPoint_AddDistY, pt.Z)
                        '* Aufruf unsauber, da projblock-Blockname aus Layout-Options in Properties 'verschwindet'
                        Dim id As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, ModSp, projBlockName, pt, projBlockLayer, blockScale, rot, True)
                        If id.IsValid Then
                            ObjIDs.Add(id)
                            ' The attributes of the new reference are filled from the shifted
                            ' station and the projected geometries.
                            Me.calcAttributes(TrAct, AcadDoc, id, sta.Sta0 + Me.pStationBaseOffset, Double.MinValue, "", "", "", Nothing, projectedGeoms)
                        Else
                            retval = False
                            MessageAdd("Fehler bei Profil-Symbol-Erstellung (0)", "TORTERIO.HMap.HMapObjects.HMapProfile.createPLineSymbs", Nothing)
                            ' The first failed insertion stops the loop. Markers already inserted
                            ' stay in the drawing and in ObjIDs.
                            Exit For
                        End If
                    End If
                Next

            End If


            Return retval
        End Function
        ''' <summary>
        ''' Returns the parameter value, or NothingValue when the key is absent or has no colon
        ''' after its first character.
        ''' </summary>
        Private Function getParamAsString(Arr() As String, SearchStartStr As String, IgnoreCase As Boolean, NothingValue As String) As String
            Dim retval As String = NothingValue
            Dim tmpVal As String = getParam(Arr, SearchStartStr, IgnoreCase)
            If tmpVal IsNot Nothing Then
                retval = tmpVal
            End If
            Return retval
        End Function
        ''' <summary>
        ''' Returns NothingValue only when the key is missing or conversion throws.
        ''' </summary>
        Private Function getParamAsDouble(Arr() As String, SearchStartStr As String, IgnoreCase As Boolean, NothingValue As Double) As Double
            Dim retval As Double = NothingValue
            Dim tmpVal As String = getParam(Arr, SearchStartStr, IgnoreCase)
            If tmpVal IsNot Nothing Then
                Try
                    ' A comma decimal separator is turned into a dot, so "2,5" reads as 2.5. Val
                    ' reads the leading number, so present but non-numeric text gives 0, not
                    ' NothingValue.
                    Dim tmpDbl As Double = Val(tmpVal.Replace(",", "."))
                    retval = tmpDbl
                Catch ex As Exception
                    Return NothingValue
                End Try
            End If
            Return retval
        End Function
        ''' <summary>
        ''' Same lookup and number parsing as getParamAsDouble, truncated to an integer.
        ''' </summary>
        Private Function getParamAsInteger(ByVal Arr() As String, ByVal SearchStartStr As String,
                                           ByVal IgnoreCase As Boolean, ByVal NothingValue As Integer) As Integer
            Dim retval As Integer = NothingValue
            Dim tmpVal As String = getParam(Arr, SearchStartStr, IgnoreCase)
            If tmpVal IsNot Nothing Then
                Try
                    ' Int rounds down, so "7,9" gives 7 and "-2,5" gives -3. A value too large for
                    ' Integer throws on assignment and yields NothingValue.
                    Dim tmpDbl As Integer = Int(Val(tmpVal.Replace(",", ".")))
                    retval = tmpDbl
                Catch ex As Exception
                    Return NothingValue
                End Try
            End If
            Return retval
        End Function
        ''' <summary>
        ''' CBool accepts "True"/"False" and numeric text, where any nonzero number means True.
        ''' Other text throws and yields NothingValue.
        ''' </summary>
        Private Function getParamAsBoolean(Arr() As String, SearchStartStr As String, IgnoreCase As Boolean, NothingValue As Boolean) As Boolean
            Dim retval As Boolean = NothingValue
            Dim tmpVal As String = getParam(Arr, SearchStartStr, IgnoreCase)
            If tmpVal IsNot Nothing Then
                Try
                    Dim tmpDbl As Boolean = CBool(tmpVal)
                    retval = tmpDbl
                Catch ex As Exception
                    Return NothingValue
                End Try
            End If
            Return retval
        End Function
        ''' <summary>
        ''' Finds the first element of Arr that starts with SearchStartStr and returns the text that
        ''' TORTERIO_StringPart yields for index 1 with ":". Returns Nothing when no element matches
        ''' or the match has no usable colon.
        ''' </summary>
        Private Function getParam(Arr() As String, SearchStartStr As String, IgnoreCase As Boolean) As String
            Dim retval As String = Nothing
            ' The match is by prefix and the first one wins, so a later duplicate key is ignored.
            ' Arr(0), the command name, is scanned as well. Arr must not be Nothing.
            For Each valStr As String In Arr
                If IgnoreCase Then
                    If valStr.ToUpper.StartsWith(SearchStartStr.ToUpper) Then
                        retval = valStr
                        Exit For
                    End If
                Else
                    If valStr.StartsWith(SearchStartStr) Then
                        retval = valStr
                        Exit For
                    End If
                End If
            Next
            If retval IsNot Nothing Then
                ' A colon is required after at least one character. ":x" or a bare key gives
                ' Nothing, and callers then use their defaults.
                If retval.IndexOf(":"c) > 0 Then
                    retval = TORTERIO_StringPart(retval, 1, ":")
                Else
                    retval = Nothing
                End If
            End If
            Return retval
        End Function
        ''' <summary>
        ''' Finishes a polyline built in memory by putting it into the database and recording its
        ''' id. The parameter array does not change what happens.
        ''' </summary>
        Private Sub endPoly(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord,
                            ByRef PLineBack As Teigha.DatabaseServices.Polyline,
                            ByRef ObjIDs As ObjectIdCollection, ParamArr() As String)
            If ParamArr IsNot Nothing AndAlso ParamArr.GetUpperBound(0) > 0 Then

            End If
            ' The polyline is appended to model space first so it gets an ObjectId. Then it is
            ' registered with the transaction so it is committed with it.
            ModSp.AppendEntity(PLineBack)
            TrAct.AddNewlyCreatedDBObject(PLineBack, True)
            ObjIDs.Add(PLineBack.ObjectId)
            ' Clears the caller's reference. Array elements are passed by reference, so
            ' execDrawFunctions sees an empty slot and starts a new polyline there.
            PLineBack = Nothing

        End Sub

    End Class
End Class
