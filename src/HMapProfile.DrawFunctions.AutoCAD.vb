' Draws profile extras into AutoCAD model space within the caller's transaction: a symbol block
' per station, the symbols and polylines requested by each station's draw-function string, and
' blocks at the cross-section stations found along an alignment. Each function returns True unless
' it logged a failure, and it adds every entity it creates to ObjIDs. The LineBack function in
' execDrawFunctions reads attributes from the station blocks whose IDs createPLineSymbs stores in
' ProfileExtraBlockID, so createPLineSymbs must run first in the same transaction. The getParamAs
' helpers read typed values from the semicolon-split parts of one draw-function code.
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOGisConn
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports TORTERIO.TORTERIOTypeDescriptor
Imports HMapGlobal

Partial Public Class HMapObjects
    Partial Public Class HMapProfile
        Inherits HMapObjectBase

        ''' <summary>
        ''' Inserts the block named in each station's BlNameProfile at that station's profile
        ''' position, on the point-symbol layer, and records the new reference in the station's
        ''' ProfileExtraBlockID.
        ''' </summary>
        Private Function createPLineSymbs( _
               ByRef TrAct As Transaction, _
               ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, _
               ByRef ModSp As BlockTableRecord, _
               ByRef ObjIDs As ObjectIdCollection _
        ) As Boolean
            ' Stays True unless something fails; a missing block definition sets it False but the
            ' loop goes on with the next station.
            Dim ErrRet As Boolean = True

            ' With no stations, or with point-symbol drawing switched off, nothing is drawn and
            ' True is returned.
            If Not (pStations Is Nothing) AndAlso pStations.Count > 0 AndAlso pPntSymbDraw Then
                Try

                    ' The point-symbol layer is created or fetched once, before the loop, and
                    ' every station symbol goes on it.
                    Dim Layer_HMapPntSymb As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, _
                               My.Settings.HMapPro_PntSymbLayer, _
                               My.Settings.HMapPro_PntSymbLayerColor, _
                               -1, 0.0, "", _
                               True, True)

                    For Each akt As HMapProfilePoint In pStations.Values
                        ' Cleared first so that a station left without a block never keeps an ID
                        ' from an earlier run; LineBack checks this ID with IsValid.
                        akt.ProfileExtraBlockID = ObjectId.Null

                        If akt.BlNameProfile <> "" Then
                            ' Two symbol directories are passed, each with its path placeholder
                            ' replaced; the preferred path is uppercased before its replace, so
                            ' that placeholder matches in any case, while the second replace needs
                            ' the exact case. An empty result means the block was not found.
                            Dim BlkName As String = TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, akt.BlNameProfile, _
                                    {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper(), "<ISHACADAPPSPATH>".ToUpper(), My.Settings.TORTERIOAcadAppsPath), _
                                    Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
                            If BlkName.Length > 0 Then
                                Dim ptPnt As New Point3d
                                ' getCADCoord turns station distance (with pStationBaseOffset) and
                                ' height into a drawing point; when it returns False the station
                                ' gets no symbol and no message.
                                If HMapProfilePoint.getCADCoord(Me, akt.Dist0 + pStationBaseOffset, akt.Height, ptPnt) Then
                                    ' figure how much to scale the geometry by
                                    Dim ptScale As Scale3d = New Scale3d(akt.BlScaleXProfile * ScaleX, akt.BlScaleYProfile * ScaleY, 1) * ScaleAll

                                    ' Scale is the station's own factor times the axis scale, all
                                    ' times ScaleAll; e.g. BlScaleXProfile 1.5, ScaleX 2,
                                    ' BlScaleYProfile 1, ScaleY 10, ScaleAll 0.5 gives (1.5, 5,
                                    ' 0.5).
                                    Dim blkId As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, _
                                            BlkName, ptPnt, Layer_HMapPntSymb, _
                                            ptScale, 0.0, _
                                            True)
                                    If blkId.IsValid Then
                                        ObjIDs.Add(blkId)
                                        akt.ProfileExtraBlockID = blkId
                                    Else
                                        ErrRet = False
                                        TORTERIOMessaging.MessageAdd("Fehler bei Profil-Symbol-Erstellung (0)", "TORTERIO.HMap.HMapObjects.HMapProfile.createPLineSymbs")
                                        ' The first failed insert stops the loop, so all later
                                        ' stations keep a Null ProfileExtraBlockID.
                                        Exit For
                                    End If
                                End If
                            Else
                                ' A block name that cannot be resolved is logged and the station
                                ' is skipped; the loop continues.
                                TORTERIOMessaging.MessageAdd("BlockDefinition nicht gefunden ('" & My.Settings.HMapPro_PLinePntBlockName & "')", "TORTERIO.HMap.HMapObjects.HMapProfile.createPLineBlocks")
                                ErrRet = False
                            End If
                        End If
                    Next

                Catch ex As System.Exception
                    ' An exception ends the loop at once; blocks inserted before it stay in
                    ' ObjIDs.
                    TORTERIOMessaging.MessageAdd("Fehler bei Profil-Symbol-Erstellung (1)", "TORTERIO.HMap.HMapObjects.HMapProfile.createPLineSymbs")
                    ErrRet = False
                End Try
            End If

            Return ErrRet
        End Function

        ''' <summary>
        ''' Runs each station's DrawFuncProfile: codes are separated by "|||", and each code is
        ''' split on ";" with the command name first. BasicLineInvisible, SetLtgAngSymb and LineBack
        ''' are handled; other names are skipped. LineBack polylines are kept by the code's position
        ''' within the station string, so the same position in consecutive stations keeps extending
        ''' one polyline.
        ''' </summary>
        Private Function execDrawFunctions( _
               ByRef TrAct As Transaction, _
               ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, _
               ByRef ModSp As BlockTableRecord, _
               ByRef ObjIDs As ObjectIdCollection _
        ) As Boolean
            Dim ErrRet As Boolean = True
            ' Same gate as createPLineSymbs, including pPntSymbDraw.
            If Not (pStations Is Nothing) AndAlso pStations.Count > 0 AndAlso pPntSymbDraw Then
                Try

                    ' Starts empty (upper bound -1) and grows with ReDim Preserve to the highest
                    ' code position that produced a LineBack segment.
                    Dim myFuncPolys(-1) As Polyline
                    ' Vertical drawing scale, used to flatten a LineBack segment before its
                    ' catenary is computed and to stretch the result back afterwards.
                    Dim dbScaleY As Double = ScaleY * ScaleAll


                    ' ----------------------------------------------------------------------------
                    ' sequentiellen Aufruf realisieren
                    Dim akt_KP As HMapProfilePoint = Nothing
                    ' Keeps the last parsed code after the loops; the final endPoly calls all
                    ' receive these parameters.
                    Dim Arr() As String = Nothing
                    Dim PCount As Integer = 0
                    ' Index of the current station in pStations.Values, used to find the next
                    ' station and to skip the first and last ones.
                    Dim StationIdx As Integer = -1
                    Dim HMapProfileLine_BasicLineInvisible As Boolean = False
                    Dim ptPnt As Point3d
                    ' akt_KP holds the previous station during each pass; it is Nothing only on
                    ' the first.
                    For Each HMapProfileAkt As HMapProfilePoint In pStations.Values
                        StationIdx += 1
                        Dim FuncCodes As String = HMapProfileAkt.DrawFuncProfile
                        If Not (FuncCodes Is Nothing) AndAlso FuncCodes.Length > 0 Then
                            ' E.g. "LineBack;FromAtt:SPEC_Q;ToAtt:TEXT1|||BasicLineInvisible"
                            ' yields two codes; the first splits into {"LineBack",
                            ' "FromAtt:SPEC_Q", "ToAtt:TEXT1"}.
                            Dim ex_ArrA() As String = Split(FuncCodes, "|||")
                            ' jetzt die einzelnen Codes durchlaufen und parsen
                            PCount = 0
                            For Each Func As String In ex_ArrA
                                ' Blank codes are not parsed but still advance PCount, so
                                ' positions stay aligned between stations.
                                If Func.Trim.Length > 0 Then
                                    Arr = Func.Split(";")
                                    ' Both sides are uppercased, so command names match in any
                                    ' case.
                                    Select Case Arr(0).Trim.ToUpper
                                        Case "BasicLineInvisible".ToUpper
                                            ' One station with this code is enough to hide the
                                            ' profile line for the whole profile.
                                            HMapProfileLine_BasicLineInvisible = True
                                        Case "SetLtgAngSymb".ToUpper
                                            ' Only interior stations qualify: a previous station
                                            ' is needed for the incoming direction and a next one
                                            ' for the outgoing; StationIdx > 0 also ensures akt_KP
                                            ' is set.
                                            If StationIdx > 0 AndAlso StationIdx < pStations.Values.Count - 1 Then
                                                ' Analoge Berechnung/Ausrichtung-Vergleich zur HMapLageObj-Berechnung
                                                Dim WinkelAlignmentAkt As Double = (New Point2d(akt_KP.pHMapBlock.PntX, akt_KP.pHMapBlock.PntY)).GetVectorTo(New Point2d(HMapProfileAkt.pHMapBlock.PntX, HMapProfileAkt.pHMapBlock.PntY)).Angle

                                                Dim HMapProfileAkt_NEXT As HMapProfilePoint = pStations.Values.Item(StationIdx + 1)
                                                Dim WinkelAlignmentNEXT As Double = (New Point2d(HMapProfileAkt.pHMapBlock.PntX, HMapProfileAkt.pHMapBlock.PntY)).GetVectorTo(New Point2d(HMapProfileAkt_NEXT.pHMapBlock.PntX, HMapProfileAkt_NEXT.pHMapBlock.PntY)).Angle

                                                ' Bends are folded into 0..π; e.g. incoming 350°
                                                ' (6.109 rad) and outgoing 10° (0.175 rad) give
                                                ' 5.934, which exceeds π and becomes 2π − 5.934 =
                                                ' 0.349 rad, a 20° bend.
                                                Dim LtgAngle As Double = Math.Abs(WinkelAlignmentAkt - WinkelAlignmentNEXT)
                                                While LtgAngle > 2 * Math.PI : LtgAngle -= 2 * Math.PI : End While
                                                If LtgAngle > Math.PI Then : LtgAngle = 2 * Math.PI - LtgAngle : End If

                                                ' Min-Min-Winkel zwischen NEXT bis AKT bis zu Neigungswechsel überschreitet
                                                Dim WinkelMin As Double = getParamAsDouble(Arr, "AngMin:", True, -1) / 180 * Math.PI

                                                ' AngMin is given in degrees and converted to
                                                ' radians; when it is missing the default -1 gives a
                                                ' negative limit, so every bend, including a
                                                ' straight run, passes.
                                                If Math.Abs(LtgAngle) > WinkelMin Then
                                                    ' Without a symbol name only a message is logged; no
                                                    ' symbol is placed.
                                                    Dim SymbName As String = getParamAsString(Arr, "SymbName", True, "")
                                                    If SymbName.Length > 0 Then
                                                        Dim BlkName As String = TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, SymbName, _
                                                                {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper(), "<ISHACADAPPSPATH>".ToUpper(), My.Settings.TORTERIOAcadAppsPath), _
                                                                Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
                                                        ' The block name is resolved through the same two
                                                        ' symbol directories as the station symbols.
                                                        If Not (BlkName Is Nothing) AndAlso BlkName.Length > 0 Then
                                                            ' Block vorhanden?
                                                            Dim YDelta As Double = getParamAsDouble(Arr, "YDelta:", True, 0)
                                                            Dim DestAttributName As String = getParamAsString(Arr, "SymbDestVarName:", True, "")

                                                            ' YDelta is added to the station height in profile
                                                            ' units before conversion, so the symbol is placed
                                                            ' above or below the profile point.
                                                            If HMapProfilePoint.getCADCoord(Me, HMapProfileAkt.Dist0 + pStationBaseOffset, HMapProfileAkt.Height + YDelta, ptPnt) Then
                                                                ' einfügen
                                                                Dim SymbLayerID As ObjectId = ObjectId.Null
                                                                Dim SymbLayerName As String = getParamAsString(Arr, "Layer:", True, "")
                                                                ' A Layer: parameter creates or fetches that layer
                                                                ' with colour 7; without it SymbLayerID stays Null.
                                                                If SymbLayerName <> "" Then
                                                                    SymbLayerID = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, SymbLayerName, _
                                                                            7, -1, 0, _
                                                                            "", _
                                                                            True, True)
                                                                End If

                                                                ' Inserted at scale 1 and rotation 0, unlike the
                                                                ' station symbols, which are scaled by the profile
                                                                ' factors.
                                                                Dim NewBlRefID As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, _
                                                                        BlkName, ptPnt, SymbLayerID, _
                                                                        1, 0.0, _
                                                                        True)
                                                                ' A failed insert is neither logged nor counted in
                                                                ' ErrRet.
                                                                If NewBlRefID.IsValid Then
                                                                    Dim BlRef As BlockReference = TORTERIOAcTools.getObjectByObjectID(TrAct, NewBlRefID, OpenMode.ForWrite)

                                                                    ' The raw signed difference is written, not the
                                                                    ' folded bend; for 350° in and 10° out this is −340°
                                                                    ' (−5.934 rad) while the test above used 20°.
                                                                    Dim _DeltaAngle As Double = WinkelAlignmentNEXT - WinkelAlignmentAkt

                                                                    ' Werte eintragen
                                                                    TORTERIOAcTools.BlockRefSetDynamicPropValue(BlRef, DestAttributName, _DeltaAngle, True)
                                                                    ObjIDs.Add(NewBlRefID)
                                                                End If
                                                            End If
                                                        Else
                                                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Blockname '" & SymbName & "' für 'SetLtgAngSymb' nicht gefunden", "TORTERIO.HMap.HMapObjects.HMapProfile.execDrawFunctions")
                                                        End If
                                                    Else
                                                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Blockname für 'SetLtgAngSymb' nicht angegeben", "TORTERIO.HMap.HMapObjects.HMapProfile.execDrawFunctions")
                                                    End If
                                                End If

                                            End If
                                        Case "LineBack".ToUpper
                                            ' LineBack joins the previous station to the current
                                            ' one, so it needs a previous station and station
                                            ' blocks on both from createPLineSymbs.
                                            If Not (akt_KP Is Nothing) Then
                                                If akt_KP.ProfileExtraBlockID.IsValid Then
                                                    ' 'LineBack'
                                                    ' Parameter:
                                                    ' FromAtt:SPEC_Q : von = akt_KP. Quelle: akt.HMapProfile Attribut
                                                    ' ToAtt:TEXT1 : nach = Attribut im aktuellen Block
                                                    If HMapProfileAkt.ProfileExtraBlockID.IsValid Then
                                                        Dim FromAtt As String = getParamAsString(Arr, "FromAtt:", True, "")
                                                        Dim ToAtt As String = getParamAsString(Arr, "ToAtt:", True, "")

                                                        If FromAtt.Length > 0 AndAlso ToAtt.Length > 0 Then
                                                            ' The attribute tags are trimmed and uppercased
                                                            ' before the lookup.
                                                            Dim s_AttFrom As String = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(FromAtt, -1, ":").Trim.ToUpper
                                                            Dim s_AttTo As String = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(ToAtt, -1, ":").Trim.ToUpper
                                                            If s_AttFrom.Length > 0 AndAlso s_AttTo.Length > 0 Then

                                                                ' Both attribute references are opened read-only:
                                                                ' From in the previous station's block, To in the
                                                                ' current one.
                                                                Dim AttRef_From As AttributeReference = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefGetAttRef(TrAct, akt_KP.ProfileExtraBlockID, s_AttFrom, OpenMode.ForRead)
                                                                Dim AttRef_To As AttributeReference = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefGetAttRef(TrAct, HMapProfileAkt.ProfileExtraBlockID, s_AttTo, OpenMode.ForRead)

                                                                If Not (AttRef_From Is Nothing) AndAlso Not (AttRef_To Is Nothing) Then

                                                                    ' The text positions of the two attributes become
                                                                    ' the segment's start and end.
                                                                    Dim ptFrom As Point3d = TORTERIOAcTools.getTextPositionPoint(AttRef_From)
                                                                    Dim ptTo As Point3d = TORTERIOAcTools.getTextPositionPoint(AttRef_To)

                                                                    ' Verschiebung
                                                                    Dim DY As Double = getParamAsDouble(Arr, "MoveY", True, 0)
                                                                    ' MoveY is in profile units and is scaled like
                                                                    ' heights; e.g. MoveY 2 with ScaleY 10 and ScaleAll
                                                                    ' 0.5 lifts both ends by 10 drawing units.
                                                                    If DY <> 0 Then
                                                                        ptFrom = New Point3d(ptFrom.X, ptFrom.Y + DY * ScaleY * ScaleAll, ptFrom.Z)
                                                                        ptTo = New Point3d(ptTo.X, ptTo.Y + DY * ScaleY * ScaleAll, ptTo.Z)
                                                                    End If

                                                                    ' Verlängerung vorhanden?
                                                                    Dim Pline_Laenge As Double = getParamAsDouble(Arr, "LengthenPercent", True, -1)

                                                                    ' Polyline eintragen
                                                                    If myFuncPolys.GetUpperBound(0) >= PCount AndAlso Not (myFuncPolys(PCount) Is Nothing) AndAlso myFuncPolys(PCount).EndPoint.DistanceTo(ptFrom) > 0.0001 Then
                                                                        ' Polyline PCount muss beendet werden
                                                                        endPoly(TrAct, AcadDoc, ModSp, myFuncPolys(PCount), ObjIDs, Arr)

                                                                    ElseIf myFuncPolys.GetUpperBound(0) >= PCount AndAlso Not (myFuncPolys(PCount) Is Nothing) AndAlso myFuncPolys(PCount).EndPoint.DistanceTo(ptFrom) < 0.0001 Then
                                                                        ' Polyline PCount ist schon vorhanden und der Punkt ist idente
                                                                        If Pline_Laenge <= 0 Then
                                                                            ' This branch runs when slot PCount already has a
                                                                            ' polyline ending within 0.0001 of ptFrom, so the
                                                                            ' segment is added to it; with LengthenPercent
                                                                            ' missing (default -1) or ≤ 0 it is a straight
                                                                            ' vertex at ptTo.
                                                                            myFuncPolys(PCount).AddVertexAt(myFuncPolys(PCount).NumberOfVertices, New Point2d(ptTo.X, ptTo.Y), 0, 0, 0)
                                                                        Else
                                                                            ' A polyline with no vertices has nothing to hang a
                                                                            ' curve from, so only ptTo is added.
                                                                            If myFuncPolys(PCount).NumberOfVertices = 0 Then
                                                                                myFuncPolys(PCount).AddVertexAt(myFuncPolys(PCount).NumberOfVertices, New Point2d(ptTo.X, ptTo.Y), 0, 0, 0)
                                                                            Else
                                                                                ' The curve is computed in unexaggerated space: the
                                                                                ' end's height offset is divided by dbScaleY; e.g.
                                                                                ' ptFrom.Y 100, ptTo.Y 130, dbScaleY 10 gives
                                                                                ' _LastPnt.Y 103.
                                                                                Dim _FirstPnt As New Point2d(ptFrom.X, ptFrom.Y)
                                                                                Dim _LastPnt As New Point2d(ptTo.X, (ptTo.Y - ptFrom.Y) / dbScaleY + ptFrom.Y)

                                                                                Dim dbDistBasicPoly As Double = _FirstPnt.GetDistanceTo(_LastPnt)
                                                                                ' The sag is LengthenPercent percent of the chord;
                                                                                ' e.g. chord 50 and LengthenPercent 2 give 1, and
                                                                                ' the fourth argument is one hundredth of the chord,
                                                                                ' 0.5.
                                                                                Dim dbNewPolyHeight As Double = _FirstPnt.GetDistanceTo(_LastPnt) * (Pline_Laenge / 100)
                                                                                Dim ptPLPoints As Point2dCollection = TORTERIOAcKPoly.getKettenLinie2(_FirstPnt, _LastPnt, _
                                                                                       dbNewPolyHeight, _
                                                                                       dbDistBasicPoly / 100)   ' Kettenlinie generieren 

                                                                                ' Kettenlinie hinzufügen
                                                                                If Not (ptPLPoints Is Nothing) AndAlso ptPLPoints.Count > 0 Then
                                                                                    ' Index 0 is skipped because it is the start point,
                                                                                    ' which is already the polyline's last vertex.
                                                                                    For ii As Integer = 1 To ptPLPoints.Count - 1
                                                                                        Dim _Pnt_ As Point2d = ptPLPoints.Item(ii)

                                                                                        ' Heights are stretched back by dbScaleY around
                                                                                        ' ptFrom; e.g. a curve point at Y 102.5 with
                                                                                        ' ptFrom.Y 100 and dbScaleY 10 becomes 125.
                                                                                        Dim newPLinePnt As New Point2d(_Pnt_.X, (_Pnt_.Y - ptFrom.Y) * dbScaleY + ptFrom.Y)
                                                                                        myFuncPolys(PCount).AddVertexAt(myFuncPolys(PCount).NumberOfVertices, newPLinePnt, 0, 0, 0)
                                                                                    Next
                                                                                End If
                                                                            End If

                                                                        End If
                                                                    End If

                                                                    ' A new polyline is started only when slot PCount is
                                                                    ' beyond the array or still Nothing; after an append
                                                                    ' above, the slot is filled and this block is
                                                                    ' skipped.
                                                                    If myFuncPolys.GetUpperBound(0) < PCount OrElse myFuncPolys(PCount) Is Nothing Then
                                                                        If myFuncPolys.GetUpperBound(0) < PCount Then
                                                                            ' Growing to PCount may leave lower slots Nothing;
                                                                            ' the final loop skips them.
                                                                            ReDim Preserve myFuncPolys(PCount)
                                                                        End If

                                                                        myFuncPolys(PCount) = New Polyline
                                                                        ' The layer is read only when a polyline starts;
                                                                        ' segments added later keep the first code's layer.
                                                                        Dim SymbLayerName As String = getParamAsString(Arr, "Layer:", True, "")
                                                                        If (SymbLayerName Is Nothing) = False AndAlso SymbLayerName.Trim.Length > 0 Then
                                                                            Dim SymbLayerID As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, SymbLayerName, _
                                                                                    7, -1, 0, _
                                                                                    "", _
                                                                                    True, True)

                                                                            myFuncPolys(PCount).LayerId = SymbLayerID
                                                                        End If

                                                                        ' A new polyline starts at ptFrom and then gets
                                                                        ' either a straight vertex at ptTo or the same
                                                                        ' stretched catenary as in the append branch.
                                                                        myFuncPolys(PCount).AddVertexAt(myFuncPolys(PCount).NumberOfVertices, New Point2d(ptFrom.X, ptFrom.Y), 0, 0, 0)
                                                                        If Pline_Laenge <= 0 Then
                                                                            myFuncPolys(PCount).AddVertexAt(myFuncPolys(PCount).NumberOfVertices, New Point2d(ptTo.X, ptTo.Y), 0, 0, 0)
                                                                        Else
                                                                            Dim _FirstPnt As New Point2d(ptFrom.X, ptFrom.Y)
                                                                            Dim _LastPnt As New Point2d(ptTo.X, (ptTo.Y - ptFrom.Y) / dbScaleY + ptFrom.Y)

                                                                            Dim dbDistBasicPoly As Double = _FirstPnt.GetDistanceTo(_LastPnt)
                                                                            Dim dbNewPolyHeight As Double = _FirstPnt.GetDistanceTo(_LastPnt) * (Pline_Laenge / 100)
                                                                            Dim ptPLPoints As Point2dCollection = TORTERIOAcKPoly.getKettenLinie2(_FirstPnt, _LastPnt, _
                                                                                   dbNewPolyHeight, _
                                                                                   dbDistBasicPoly / 100)   ' Kettenlinie generieren 

                                                                            ' Kettenlinie hinzufügen
                                                                            If Not (ptPLPoints Is Nothing) AndAlso ptPLPoints.Count > 0 Then
                                                                                For ii As Integer = 1 To ptPLPoints.Count - 1
                                                                                    Dim _Pnt_ As Point2d = ptPLPoints.Item(ii)

                                                                                    Dim newPLinePnt As New Point2d(_Pnt_.X, (_Pnt_.Y - ptFrom.Y) * dbScaleY + ptFrom.Y)
                                                                                    myFuncPolys(PCount).AddVertexAt(myFuncPolys(PCount).NumberOfVertices, newPLinePnt, 0, 0, 0)
                                                                                Next
                                                                            End If

                                                                        End If
                                                                    End If

                                                                    ' ENDE Polyline eintragen
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                    End Select
                                End If
                                ' Every code, whatever its command and even when blank, takes up
                                ' one position.
                                PCount += 1 'Index inkrementieren
                            Next
                        End If
                        ' The current station becomes the previous one even when it had no codes,
                        ' so LineBack always links neighbouring stations.
                        akt_KP = HMapProfileAkt
                    Next

                    ' Basic-Line (gezeichnete Profillinie) invisible machen?
                    If HMapProfileLine_BasicLineInvisible Then
                        ' Hides the drawn profile line whose ID is stored in pProfileLineObjID.
                        Dim akt_CADPline As Curve = TORTERIOAcTools.getEntityByObjectID(TrAct, Me.pProfileLineObjID, OpenMode.ForWrite)
                        akt_CADPline.Visible = False
                    End If

                    ' geometrien in  den CAD-Layer einfügen und dazu alle Geometrien durchlaufen
                    For i As Integer = myFuncPolys.GetLowerBound(0) To myFuncPolys.GetUpperBound(0)
                        If Not (myFuncPolys(i) Is Nothing) Then
                            Call endPoly(TrAct, AcadDoc, ModSp, myFuncPolys(i), ObjIDs, Arr)
                        End If
                    Next
                Catch ex As System.Exception
                    ' On an exception the polylines not yet passed to endPoly are not added to the
                    ' drawing.
                    TORTERIOMessaging.MessageAdd("Fehler bei Profil-Symbol-Erstellung (2)", "TORTERIO.HMap.HMapObjects.HMapProfile.execDrawFunctions")
                    ErrRet = False
                End Try
            End If
            Return ErrRet
        End Function

        ''' <summary>
        ''' Takes the stations that mySectionSta.getSectionStas finds along the alignment for the
        ''' source-curve layers, and inserts the section-point block at each one, at a height chosen
        ''' by pSectionPoint_BlockPosition, then fills its location attributes through
        ''' calcAttributes.
        ''' </summary>
        Private Function createCrossSectionPoints( _
               ByRef TrAct As Transaction, _
               ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, _
               ByRef ModSp As BlockTableRecord, _
               ByVal AlignmentObjID As ObjectId, _
               ByRef ObjIDs As ObjectIdCollection, _
               ByVal AllExtents As Double(), _
               ByRef projectedGeoms As Dictionary(Of Integer, projectedGeomPoints) _
       ) As Boolean

            Dim ErrRet As Boolean = True
            ' Each stage runs only if all earlier ones succeeded; a stage that stops here leaves
            ' ErrRet True, and only a failed insert in the final loop returns False.
            Dim working As Boolean = True

            ' Needs a non-zero position mode, a source layer and a block name; any one missing
            ' skips the whole step.
            If working Then working = pSectionPoint_BlockPosition <> 0 AndAlso Not String.IsNullOrWhiteSpace(pSectionPoint_SourceCurveLayer) AndAlso Not String.IsNullOrWhiteSpace(pSectionPoint_BlockName)
            Dim sections As List(Of mySectionSta) = Nothing

            If working Then
                ' A semicolon-separated layer list is turned into a comma-separated one before the
                ' search.
                Dim _sourceLayerName As String = pSectionPoint_SourceCurveLayer.Replace(";", ",").Trim
                Dim alignment As Curve = TrAct.GetObject(AlignmentObjID, OpenMode.ForRead)
                sections = mySectionSta.getSectionStas(TrAct, AcadDoc, alignment, _sourceLayerName)
                working = Not sections Is Nothing AndAlso sections.Count > 0
            End If
            ' Falls back to the current layer and is replaced by the configured section-point
            ' layer when that is set.
            Dim activeLayer As ObjectId = AcadDoc.Database.Clayer

            If (working) Then
                ' Layer mit dem Namen pro Punkt erstellen
                Dim _LayerName As String = My.Settings.HMapPro_SectionPoint_LayerName
                If Not String.IsNullOrWhiteSpace(_LayerName) Then
                    activeLayer = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, _LayerName, 7, -1, 0.0, "", True, True)
                Else
                    ' With an empty layer setting the step stops after logging a message.
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Layer für Profil-Sectionpoints kann nicht erstellt werden (Layername: '" & _LayerName & "'.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.ErrorCustom)
                    working = False
                End If
            End If

            Dim symbolName As String = pSectionPoint_BlockName
            If working Then
                Dim BlkName As String = TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, symbolName, _
                        {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper(), "<ISHACADAPPSPATH>".ToUpper(), My.Settings.TORTERIOAcadAppsPath), _
                        Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)

                If Not String.IsNullOrWhiteSpace(BlkName) Then
                    ' alle Punkte in CAD-Datei als BlockRef. einfügen und deren Skalierung mitgeben
                    Dim CADBasePnt As Autodesk.AutoCAD.Geometry.Point3d = Autodesk.AutoCAD.Geometry.Point3d.Origin
                    Dim BaseBlkRefScale As New Autodesk.AutoCAD.Geometry.Scale3d(1)

                    ' Einfügen & Temp-Entfernen
                    Dim TmpBlkObjID As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, ModSp, BlkName, CADBasePnt, activeLayer, BaseBlkRefScale, 0.0, True)
                    If TmpBlkObjID.IsValid Then
                        TrAct.GetObject(TmpBlkObjID, OpenMode.ForWrite).Erase()
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Block für Profil-Sectionpoints konnte nicht verwendet werden (Blockname: '" & pSectionPoint_BlockName & "'.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.ErrorCustom)
                        working = False
                    End If
                Else
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Block für Profil-Sectionpoints nicht gefunden (Blockname: '" & pSectionPoint_BlockName & "'.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.ErrorCustom)
                    working = False
                End If

            End If

            If working Then
                ' One uniform scale, PntTextScale times ScaleAll, is used for every section block.
                Dim textScale As Scale3d = New Scale3d(PntTextScale * ScaleAll)
                Dim rotation As Double = 0

                For Each tmpSec As mySectionSta In sections
                    Dim CADPnt As New Autodesk.AutoCAD.Geometry.Point3d

                    Dim pntElevation As Double = pBaseHeight
                    ' 1 and 2 take the terrain or line height at the station from projectedGeoms;
                    ' 4 converts the extents difference back to profile units, e.g. AllExtents(3)
                    ' − AllExtents(1) = 200 with ScaleY 10 and ScaleAll 1 gives pBaseHeight + 20;
                    ' 3, 8 and any other value keep pBaseHeight.
                    Select Case pSectionPoint_BlockPosition
                        Case 1 'DGM
                            pntElevation = calcAttributes_getHoehe(tmpSec.Sta0 + pStationBaseOffset, "DGM", 1, projectedGeoms)
                        Case 2 'OK LTG
                            pntElevation = calcAttributes_getHoehe(tmpSec.Sta0 + pStationBaseOffset, "LTG", 1, projectedGeoms)
                        Case 4 'abs
                            pntElevation = (AllExtents(3) - AllExtents(1)) / ScaleY / ScaleAll + pBaseHeight
                        Case 8 'absInfo
                            pntElevation = pBaseHeight
                        Case 3 'ref

                    End Select

                    If HMapProfilePoint.getCADCoord(Me, tmpSec.Sta0 + pStationBaseOffset, pntElevation, CADPnt) Then
                        ' pSectionPoint_AddDistY is added after conversion, so it is in drawing
                        ' units and not scaled.
                        CADPnt = New Autodesk.AutoCAD.Geometry.Point3d(CADPnt.X, CADPnt.Y + pSectionPoint_AddDistY, CADPnt.Z)
                        Dim BlRefId As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, ModSp, symbolName, CADPnt, activeLayer, textScale, rotation, True)
                        If BlRefId.IsValid Then
                            'Werte eintragen
                            ObjIDs.Add(BlRefId)
                            ' Verortungsdaten eintragen
                            calcAttributes(TrAct, AcadDoc, BlRefId, tmpSec.Sta0 + pStationBaseOffset, Double.MinValue, "", "", "", Nothing, projectedGeoms)
                        Else
                            ' The first failed insert stops the loop, leaving the remaining
                            ' sections without blocks.
                            ErrRet = False
                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Profil-Symbol-Erstellung (0)", "TORTERIO.HMap.HMapObjects.HMapProfile.createPLineSymbs")
                            Exit For
                        End If
                    End If

                Next

            End If


            Return ErrRet
        End Function

        ''' <summary>
        ''' parameterstring an Position searchStartStr hernehmen, als string retournieren. sonst NothingValue retournieren
        ''' </summary>
        Private Function getParamAsString(ByVal Arr() As String, ByVal SearchStartStr As String, ByVal IgnoreCase As Boolean, ByVal NothingValue As String) As String
            ' Falls back to NothingValue only when getParam returns Nothing; an empty parameter
            ' text is returned as it is.
            Dim ErrRet As String = NothingValue
            Dim str As String = getParam(Arr, SearchStartStr, IgnoreCase)
            If Not str Is Nothing Then
                ErrRet = str
            End If

            Return ErrRet
        End Function

        ''' <summary>
        ''' parameterstring an Position searchStartStr hernehmen, als double retournieren. sonst NothingValue retournieren
        ''' </summary>
        Private Function getParamAsDouble(ByVal Arr() As String, ByVal SearchStartStr As String, ByVal IgnoreCase As Boolean, ByVal NothingValue As Double) As Double
            Dim ErrRet As Double = NothingValue
            Dim str As String = getParam(Arr, SearchStartStr, IgnoreCase)
            If Not str Is Nothing Then
                Try
                    ' Commas become dots, so "1,5" reads as 1.5; Val reads only the leading number
                    ' and gives 0 for text such as "abc", so unreadable text yields 0, not
                    ' NothingValue.
                    ErrRet = Val(str.Replace(",", "."))
                Catch ex As System.Exception
                    Return NothingValue
                End Try

            End If
            Return ErrRet
        End Function


        ''' <summary>
        ''' parameterstring an Position searchStartStr hernehmen, als integer retournieren. sonst NothingValue retournieren
        ''' </summary>
        Private Function getParamAsInteger(ByVal Arr() As String, ByVal SearchStartStr As String, ByVal IgnoreCase As Boolean, ByVal NothingValue As Integer) As Integer
            Dim ErrRet As Integer = NothingValue
            Dim str As String = getParam(Arr, SearchStartStr, IgnoreCase)
            If Not str Is Nothing Then
                Try
                    ' Int rounds down before CInt, so "-2,7" gives -3; a value outside the Integer
                    ' range throws in CInt and NothingValue is returned.
                    ErrRet = CInt(Int(Val(str.Replace(",", "."))))
                Catch ex As System.Exception
                    Return NothingValue
                End Try

            End If
            Return ErrRet
        End Function

    End Class
End Class
