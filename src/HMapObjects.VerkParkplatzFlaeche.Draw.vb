' Rebuilds the display objects of a parking area laid along a main curve. The main curve, the
' curb-lowering curve and the two boundary curves are drawn with their configured line styles.
' Boundary curves 3 and 4 set the station range (line1Width to line2Width) on the main curve and
' the start and end angles (line1Angle, line2Angle) of the bay divider lines. The method can then
' place a vehicle-count label at the middle of that range. It then walks the range in equal steps,
' drawing dividers and placing vehicle and bay-number blocks between each pair of dividers. Case 1
' of the curve loop must run before cases 3 and 4, because they measure against pl1Curve, and the
' count label uses the widths before they are put in ascending order.
Imports TORTERIO.TORTERIOAcadConn
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports System.Math
Imports Teigha.Geometry
Imports TORTERIO.TORTERIOTools


Partial Public Class HMapObjects


    Partial Public Class HMapVerkParkplatzFlaeche
        Inherits HMapVerkBase


        ''' <summary>
        ''' Does nothing but the debug message when pLineObjID is invalid. Otherwise every object it
        ''' keeps is added to pDispLines. It returns True once it reaches the end, whether or not
        ''' any geometry was built.
        ''' </summary>
        Public Overrides Function createDispElements(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean

            ' vertPosi and vertPosi2 first hold the boundary-3 crossing and its foot point on the
            ' main curve. Inside the bay loop they hold the start and end of the previous divider
            ' line, which make up two corners of the current bay.
            Dim vertPosi As Point3d
            Dim vertPosi2 As Point3d
            Dim cLayerFzgObjID As ObjectId
            Dim cLayerPlatzNummerObjID As ObjectId
            ' Running bay number, written into each number block and then advanced by
            ' pTypePlatzNummerIntervall.
            Dim platzNummerNew As Integer

            If Me.pLineObjID.IsValid Then
                ' Runs first, while pDispLines still refers to the collection from the previous
                ' build. Only after that is the collection replaced by an empty one.
                deleteDispLines(TrAct, AcadDoc)

                ' line1Width and line2Width are stations (distances along the main curve) bounding
                ' the bay range. line1Angle and line2Angle are the directions of the first and
                ' last divider lines.
                Dim line1Width As Double = 0.0
                Dim line2Width As Double = 0.0
                Dim line1Angle As Double = 0.0
                Dim line2Angle As Double = 0.0
                ' Set when boundary curve 3 lies at the end of the main curve instead of its
                ' start. The angle interpolation then runs from line2Angle toward line1Angle.
                Dim line2ReverseAngle As Boolean = False


                If Me.pDispLines IsNot Nothing Then Me.pDispLines.Dispose() : Me.pDispLines = Nothing
                Me.pDispLines = New ObjectIdCollection

                Dim pl1Curve As Curve = Nothing
                Dim pl2Curve As Curve = Nothing
                Dim vertCurve1 As Curve = Nothing
                Dim vertCurve2 As Curve = Nothing

                'Anschlußpolyline1
                platzNummerNew = Me.pTypePlatzNummerStart
                If My.MySettings.Default.HMapDebugOutput Then TORTERIOAcConn.AcSendMessage(vbCr & "Regen HMapObj: " & Me.Key, False, False, True)
                ' Pass 1 handles the main curve, pass 2 the curb lowering, passes 3 and 4 the two
                ' boundary curves. Each pass picks a type definition, a curve id and a show flag,
                ' and draws the curve at the end of the pass.
                For i As Integer = 1 To 4
                    Dim vertTypedef As HMapVerkBase.HMapVerkTypeDef = Nothing
                    Dim curveObjId As ObjectId
                    Dim typeShow As Boolean = True

                    Select Case i
                        Case 1 'Linie 1 (längste Kante), nur Drehwinkel
                            vertTypedef = Me.getTypeDef(Me.pVerkTypeID)
                            curveObjId = Me.pLineObjID
                            typeShow = Me.pTypeShow1
                            ' pl1Curve stays set for the rest of the method. Cases 3 and 4 and the
                            ' whole bay layout measure against it.
                            pl1Curve = TORTERIOAcTools.getObjectByObjectID(TrAct, curveObjId, OpenMode.ForRead)
                            Try
                                ' Tangent angle plus PI/2 gives the direction perpendicular to the
                                ' main curve. Without boundary curves, dividers start
                                ' perpendicular at the start point and end perpendicular at the
                                ' end point.
                                line1Angle = pl1Curve.GetFirstDerivative(pl1Curve.StartPoint).AngleOnPlane(New Plane(Point3d.Origin, New Vector3d(0, 0, 1))) + PI / 2
                                line2Angle = pl1Curve.GetFirstDerivative(pl1Curve.EndPoint).AngleOnPlane(New Plane(Point3d.Origin, New Vector3d(0, 0, 1))) + PI / 2
                            Catch ex As Exception
                                ' The derivative call throws on polylines with repeated vertices.
                                ' The error is reported with the entity handle in hex, and the
                                ' angles keep their previous values.
                                TORTERIOMessaging.MessageAdd("Polylinien mit mehrfachen Vertizes, bitte zuerst bereinigen, Handle: &h" & Hex(pl1Curve.Handle.Value), "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                            End Try
                            ' Default range is the whole main curve, from station 0 to its full
                            ' length. Cases 3 and 4 narrow it when their curves cross the main
                            ' curve.
                            line1Width = 0.0
                            line2Width = pl1Curve.GetDistanceAtParameter(pl1Curve.EndParam)
                        Case 2 'Bordsteinabsenkung
                            vertTypedef = Me.getTypeDef(Me.pTypeID2)
                            curveObjId = Me.pCurveID2
                            ' The show flag and pl2Curve are only taken when the curb curve
                            ' exists. pl2Curve stays Nothing otherwise, which later switches how
                            ' divider ends are found.
                            If curveObjId.IsValid AndAlso curveObjId.IsErased = False Then
                                typeShow = Me.pTypeShow2
                                pl2Curve = TORTERIOAcTools.getObjectByObjectID(TrAct, curveObjId, OpenMode.ForRead)
                            End If
                        Case 3 'Linie3 z.B. Grundstücksgrenze 
                            vertTypedef = Me.getTypeDef(Me.pTypeID3)
                            curveObjId = Me.pCurveID3
                            typeShow = Me.pTypeShow3
                            If curveObjId.IsValid AndAlso curveObjId.IsErased = False Then
                                vertCurve1 = TORTERIOAcTools.getObjectByObjectID(TrAct, curveObjId, OpenMode.ForRead)
                                Dim Funktionsrichtung1 As New Point2d(vertCurve1.StartPoint.X, vertCurve1.StartPoint.Y)
                                Dim Funktionsrichtung2 As New Point2d(vertCurve1.EndPoint.X, vertCurve1.EndPoint.Y)
                                ' Direction of boundary curve 3 from its start to its end,
                                ' measured in the XY plane only.
                                line1Angle = Funktionsrichtung1.GetVectorTo(Funktionsrichtung2).Angle

                                ' True when both ends of curve 3 are nearer the main curve's end
                                ' than its start. That means curve 3 bounds the far end of the
                                ' range.
                                If pl1Curve.StartPoint.DistanceTo(vertCurve1.StartPoint) > pl1Curve.EndPoint.DistanceTo(vertCurve1.StartPoint) AndAlso pl1Curve.StartPoint.DistanceTo(vertCurve1.EndPoint) > pl1Curve.EndPoint.DistanceTo(vertCurve1.EndPoint) Then
                                    line2ReverseAngle = True
                                    ' Flips the angle by PI when curve 3's start point lies
                                    ' farther from the main curve's end than its end point. This
                                    ' makes the direction point away from the main curve rather
                                    ' than toward it.
                                    If pl1Curve.EndPoint.DistanceTo(vertCurve1.StartPoint) > pl1Curve.EndPoint.DistanceTo(vertCurve1.EndPoint) Then
                                        line1Angle = line1Angle + PI
                                    End If
                                Else
                                    ' The same flip, tested against the main curve's start point
                                    ' for the usual case where curve 3 sits at the start.
                                    If pl1Curve.StartPoint.DistanceTo(vertCurve1.StartPoint) > pl1Curve.StartPoint.DistanceTo(vertCurve1.EndPoint) Then
                                        line1Angle = line1Angle + PI
                                    End If
                                End If
                                ' Without a curve 4, both ends of the range use curve 3's
                                ' direction, so all dividers are parallel.
                                line2Angle = line1Angle
                                'nach links raus
                                Dim curveInterPts As Point3dCollection = TORTERIOAcTools.getIntersectPoints(pl1Curve, vertCurve1, Intersect.ExtendArgument)
                                If curveInterPts IsNot Nothing AndAlso curveInterPts.Count > 0 Then
                                    ' Picks the crossing lying closest to the main curve. Distance
                                    ' is taken from each point to the main-curve point at the
                                    ' station of its nearest point.
                                    Dim p3Dminsdist As Double = Double.MaxValue
                                    For Each vertPo3 In curveInterPts
                                        Dim vertPosi3 As Point3d = vertPo3
                                        Dim vertPosi3Inters = pl1Curve.GetClosestPointTo(vertPosi3, False)

                                        Dim vertPosi3IntDist = pl1Curve.GetPointAtDist(pl1Curve.GetDistAtPoint(vertPosi3Inters)).DistanceTo(vertPosi3)
                                        If vertPosi3IntDist < p3Dminsdist Then
                                            p3Dminsdist = vertPosi3IntDist
                                            vertPosi = vertPosi3
                                        End If
                                    Next
                                    If p3Dminsdist < Double.MaxValue Then
                                        ' Foot point of the chosen crossing on the main curve. Its
                                        ' station becomes the start of the range.
                                        vertPosi2 = pl1Curve.GetClosestPointTo(vertPosi, False)
                                        line1Width = pl1Curve.GetDistAtPoint(vertPosi2)
                                    Else
                                        'entferntere Punkte
                                    End If
                                End If
                            End If
                        Case 4 'Linie4 z.B. Grundstücksgrenze
                            vertTypedef = Me.getTypeDef(Me.pTypeID4)
                            curveObjId = Me.pCurveID4
                            typeShow = Me.pTypeShow4
                            If curveObjId.IsValid AndAlso curveObjId.IsErased = False Then
                                vertCurve2 = TORTERIOAcTools.getObjectByObjectID(TrAct, curveObjId, OpenMode.ForRead)
                                Dim Funktionsrichtung3 As New Point2d(vertCurve2.StartPoint.X, vertCurve2.StartPoint.Y)
                                Dim Funktionsrichtung4 As New Point2d(vertCurve2.EndPoint.X, vertCurve2.EndPoint.Y)
                                ' Same orientation rule as curve 3, without setting
                                ' line2ReverseAngle. Curve 4 only sets line2Angle and line2Width.
                                line2Angle = Funktionsrichtung3.GetVectorTo(Funktionsrichtung4).Angle
                                If pl1Curve.StartPoint.DistanceTo(vertCurve2.StartPoint) > pl1Curve.EndPoint.DistanceTo(vertCurve2.StartPoint) Then
                                    If pl1Curve.EndPoint.DistanceTo(vertCurve2.StartPoint) > pl1Curve.EndPoint.DistanceTo(vertCurve2.EndPoint) Then
                                        line2Angle = line2Angle + PI
                                    End If
                                Else
                                    If pl1Curve.StartPoint.DistanceTo(vertCurve2.StartPoint) > pl1Curve.StartPoint.DistanceTo(vertCurve2.EndPoint) Then
                                        line2Angle = line2Angle + PI
                                    End If
                                End If
                                'nach links raus
                                Dim curveInterPts As Point3dCollection = TORTERIOAcTools.getIntersectPoints(pl1Curve, vertCurve2, Intersect.ExtendBoth)
                                If curveInterPts IsNot Nothing AndAlso curveInterPts.Count > 0 Then
                                    Dim p3Dminsdist As Double = Double.MaxValue
                                    Dim vertPosi4Min As Point3d
                                    For Each vertPo4 In curveInterPts
                                        Dim vertPosi4 As Point3d = vertPo4
                                        Dim vertPosi4Inters = pl1Curve.GetClosestPointTo(vertPosi4, False)
                                        Dim vertPosi4IntDist = pl1Curve.GetPointAtDist(pl1Curve.GetDistAtPoint(vertPosi4Inters)).DistanceTo(vertPosi4)
                                        If vertPosi4IntDist < p3Dminsdist Then
                                            p3Dminsdist = vertPosi4IntDist
                                            vertPosi4Min = vertPosi4
                                        End If
                                    Next
                                    If p3Dminsdist < Double.MaxValue Then
                                        ' Station of the crossing's nearest main-curve point
                                        ' becomes the end of the range.
                                        line2Width = pl1Curve.GetDistAtPoint(pl1Curve.GetClosestPointTo(vertPosi4Min, False))
                                    Else
                                        'entferntere Punkte
                                    End If
                                End If
                            End If
                    End Select
                    ' Draws the curve in its type's line style only when the type exists, the
                    ' curve is still in the drawing and its show flag is set. The type definition
                    ' is still looked up for a missing curve.
                    If vertTypedef IsNot Nothing AndAlso curveObjId.IsValid AndAlso curveObjId.IsErased = False Then
                        If typeShow Then HMapVerkLinie.createLineObjs(AcadDoc, TrAct, curveObjId, vertTypedef, Me.pDispLines)
                    End If
                Next

                ' A collapsed range, for example both boundary crossings landing at station 12.5,
                ' is reset to the whole main curve from 0 to its full length.
                If line1Width = line2Width Then
                    line1Width = 0.0
                    line2Width = pl1Curve.GetDistAtPoint(pl1Curve.EndPoint)
                End If

                ' The count label needs a vehicle spacing count above zero and a label block name.
                ' It is placed on the main curve at the middle station of the range.
                If Me.pTypeGeomCount > 0 AndAlso Me.pTypeGeomSymbol2.Trim.Length > 0 Then
                    'Anzahl Fahrzeuge Parkplatz (0..n, aber nicht Orthogonal)
                    Dim FzgAnzPosi As Point3d = pl1Curve.GetPointAtDist((line1Width + line2Width) / 2)
                    Dim MSpace As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                    ' Replace the apps-path placeholder in the configured folder setting,
                    ' ignoring its case.
                    Dim bkFullPath1 As String = Replace(My.MySettings.Default.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.MySettings.Default.TORTERIOAcadAppsPath, Compare:=CompareMethod.Text)
                    ' The preferred folder is searched first, but only the plain symbol folder is
                    ' checked for existence. A missing plain folder skips the label even if the
                    ' preferred folder exists.
                    Dim bkFullPath2 As String = Replace(My.MySettings.Default.HMapSymbolDirPreferred, "<TORTERIOAcadAppsPath>", My.MySettings.Default.TORTERIOAcadAppsPath, Compare:=CompareMethod.Text)
                    If Not My.Computer.FileSystem.DirectoryExists(bkFullPath1) Then
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Directory (für BlockName: Anzahl Fzg-Beschriftung) existiert nicht: '" & bkFullPath1 & "'", "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche.createDispElements", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    Else
                        ' Resolves the block name against both folders. An empty or Nothing result
                        ' is treated as not found.
                        Dim bkFullName As String = TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, Me.pTypeGeomSymbol2, {bkFullPath2, bkFullPath1}, True)

                        If bkFullName Is Nothing OrElse bkFullName.Trim.Length = 0 Then
                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein Block für Anzahl Fzg-Beschriftung gefunden: '" & Me.pTypeGeomSymbol2 & "'", "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche.createDispElements", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        Else
                            ' The label goes on the configured count layer, suffixed with the
                            ' category text when one is set. With no layer configured it uses the
                            ' drawing's current layer.
                            Dim layer As ObjectId = AcadDoc.Database.Clayer
                            If My.MySettings.Default.HMapVerkVerkehrFzgAnzahl_Layer.Trim.Length > 0 Then
                                Dim fzgLayerName As String = My.MySettings.Default.HMapVerkVerkehrFzgAnzahl_Layer.Trim
                                If Me.pTypePlatzKAT.Trim.Length > 0 Then fzgLayerName = fzgLayerName & Me.pTypePlatzKAT.Trim
                                layer = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, fzgLayerName, 7, -1, 0.0, "", True, True, 0)
                            End If

                            Dim blockScale1 As Scale3d = New Scale3d(1.0, 1.0, 1.0)
                            ' A scale of zero or less in pTypePlatzAnzahlBlockScale leaves the
                            ' label at unit scale.
                            If Me.pTypePlatzAnzahlBlockScale > 0.0 Then blockScale1 = New Scale3d(Me.pTypePlatzAnzahlBlockScale, Me.pTypePlatzAnzahlBlockScale, Me.pTypePlatzAnzahlBlockScale)
                            Dim blockRefWBlockObjId As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, MSpace, bkFullName, FzgAnzPosi, layer, blockScale1, 0.0, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                            If blockRefWBlockObjId.IsValid Then
                                Dim createdBlockRef As BlockReference = TORTERIOAcTools.getObjectByObjectID(TrAct, blockRefWBlockObjId, OpenMode.ForRead)
                                ' When a position was cached before this rebuild, the new label is
                                ' moved back to it if it drifted beyond the tolerance. The cache
                                ' is used only once, since the flag is then cleared.
                                If Me.pPreviousPos_FzgAnzahl_IsCached Then 'Objekt zuvor erstellt, moved
                                    If createdBlockRef.Position.DistanceTo(Me.pPreviousPos_FzgAnzahl) > Me.pPreviousPos_FzgAnzahl_Tolerance Then
                                        If createdBlockRef.IsWriteEnabled = False Then createdBlockRef.UpgradeOpen()
                                        TORTERIOAcTools.BlockRefMove(TrAct, createdBlockRef, Me.pPreviousPos_FzgAnzahl)
                                    End If
                                    Me.pPreviousPos_FzgAnzahl_IsCached = False
                                End If

                                If createdBlockRef.AttributeCollection IsNot Nothing AndAlso createdBlockRef.AttributeCollection.Count > 0 Then
                                    Dim createAttRef As AttributeReference = Nothing
                                    Dim createAttRefIsZAHLoption As Boolean = False
                                    For Each Ao As ObjectId In createdBlockRef.AttributeCollection
                                        Dim createAttRef2 As AttributeReference = TORTERIOAcTools.getObjectByObjectID(TrAct, Ao, OpenMode.ForRead)
                                        If createAttRef IsNot Nothing Then createAttRef = createAttRef2
                                        ' The first attribute whose tag contains ZAHL, in any
                                        ' case, receives the count.
                                        If createAttRef2.Tag.ToUpper Like "*ZAHL*" Then
                                            createAttRef = createAttRef2
                                            Exit For
                                        End If
                                    Next
                                    If createAttRef IsNot Nothing Then
                                        'only Com2.ZAHL        'if attr = Com2.ZAHL: text = Länge [m] / dist1 -> Ganzzahliger Anteil
                                        If createAttRef.IsWriteEnabled = False Then createAttRef.UpgradeOpen()
                                        ' Worked against the widths before they are sorted, so the
                                        ' span can be negative. Example: range 0 to 26 with
                                        ' spacing 2.5 gives Int(10.4) = 10.
                                        Dim pllength As Double = line2Width - line1Width
                                        Dim pliAnzahl As Integer = Int(pllength / Me.pTypeGeomDist1)
                                        ' Int floors toward negative infinity, so the reversed
                                        ' span -26 gives Int(-10.4) = -11. Abs minus one turns
                                        ' that back into 10.
                                        If pliAnzahl < 0 Then pliAnzahl = Abs(pliAnzahl) - 1
                                        createAttRef.TextString = pliAnzahl.ToString
                                    End If
                                End If
                                ' Only the label block is kept in pDispLines. Its attribute is
                                ' already filled in.
                                Me.pDispLines.Add(blockRefWBlockObjId)
                            End If
                        End If
                    End If
                End If

                Dim createLines As Boolean = Me.pTypeShow5
                Dim createFzgBlock As Boolean = Me.pTypeGeomCount > 0 AndAlso Me.pTypeGeomSymbol.Trim.Length > 0
                ' Numbering needs a block name, a start number above zero and a non-zero step. A
                ' negative step counts down, for example start 20 with step -1 gives 20, 19, 18.
                Dim createNumbbBlock As Boolean = Me.pTypePlatzNummerBlock.Trim.Length > 0 AndAlso Me.pTypePlatzNummerStart > 0 AndAlso Me.pTypePlatzNummerIntervall <> 0
                ' The bay walk runs when any of divider lines, vehicle blocks or number blocks is
                ' wanted.
                If Not (createLines = False AndAlso createFzgBlock = False) OrElse createNumbbBlock Then

                    'Zwischen Linien normale Linien erzeugen (Parkplätze)
                    '################################################################################
                    'Parkplätze, ohne Anschlüsse
                    Dim msp As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                    ' Puts the range in ascending order, because the walk advances currDist upward
                    ' from line1Width.
                    If line2Width < line1Width Then
                        Dim wTemp As Double = line2Width
                        line2Width = line1Width
                        line1Width = wTemp
                    End If
                    Dim lineLength As Double = line2Width - line1Width
                    ' The range is split into whole steps and the step is stretched so dividers
                    ' land on both ends. Example: length 26 and spacing 2.5 give 10 steps of 2.6,
                    ' and 11 dividers at 0, 2.6, …, 26.
                    Dim intervallAnzahl As Integer = Int(lineLength / Me.pTypeGeomDist1)
                    ' The quotient is computed before the count is checked, but it is only used
                    ' inside the branch below, where the count is at least 1.
                    Dim intervallDist As Double = lineLength / intervallAnzahl
                    If intervallAnzahl > 0 Then

                        ' Starts at -1 so the first divider only opens a bay. Blocks are placed
                        ' from the second divider on, between it and the previous one.
                        Dim iCounter As Integer = -1
                        Dim angleDiff As Double = line2Angle - line1Angle
                        ' Keeps the total turn within minus PI to PI, so dividers rotate the short
                        ' way. Example: 6.1 rad becomes 6.1 - 2π ≈ -0.18 rad.
                        If angleDiff > PI Then angleDiff = -2 * PI + angleDiff
                        If angleDiff < -PI Then angleDiff = 2 * PI + angleDiff

                        Dim intervallAngleDiff As Double = angleDiff / intervallAnzahl

                        Dim currDist As Double = line1Width
                        Dim currAngle As Double = line1Angle
                        Dim startPosi As Point3d = pl1Curve.GetPointAtDist(line1Width)
                        Dim currangle2 As Double = line1Angle
                        ' With curve 3 at the far end, the walk starts at line2Angle and turns by
                        ' -angleDiff/n per step, ending at line1Angle.
                        If line2ReverseAngle Then
                            intervallAngleDiff = -angleDiff / intervallAnzahl
                            currAngle = line2Angle
                            currangle2 = line2Angle
                        End If

                        'block oder anlge
                        Dim iFzgBlock As Integer = 1
                        Dim fzgBlocks As Collection = Nothing
                        Dim strPlatzNummerBlock As String = ""
                        If createFzgBlock Then
                            ' getFzgList supplies the vehicle block names. The walk cycles through
                            ' them with a 1-based index, as VB Collection indexing uses.
                            fzgBlocks = Me.getFzgList(Me.pTypeGeomSymbol)
                            If fzgBlocks IsNot Nothing AndAlso fzgBlocks.Count > 0 Then
                                Dim strLayer As String = My.MySettings.Default.HMapVerkVerkehrFzgTopView_Layer.Trim
                                If strLayer.Length > 0 Then
                                    If Me.pTypePlatzKAT.Trim.Length > 0 Then strLayer = strLayer & Me.pTypePlatzKAT.Trim
                                    cLayerFzgObjID = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, strLayer, 7, -1, 0.0, "", True, True, 0)
                                Else
                                    cLayerFzgObjID = AcadDoc.Database.Clayer
                                End If
                            Else
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine (gültigen) Fahrzeugblöcke gefunden: '" & Me.pTypeGeomSymbol & "'.", "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche.createDispElements", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                ' With no usable vehicle blocks the walk continues without them,
                                ' after one message.
                                createFzgBlock = False
                            End If
                        End If
                        If createNumbbBlock Then
                            Dim bkFullPath1 As String = Replace(My.MySettings.Default.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.MySettings.Default.TORTERIOAcadAppsPath, Compare:=CompareMethod.Text)
                            Dim bkFullPath2 As String = Replace(My.MySettings.Default.HMapSymbolDirPreferred, "<TORTERIOAcadAppsPath>", My.MySettings.Default.TORTERIOAcadAppsPath, Compare:=CompareMethod.Text)
                            Dim bkFullName As String = TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, Me.pTypePlatzNummerBlock, {bkFullPath2, bkFullPath1}, True)
                            If bkFullName IsNot Nothing AndAlso bkFullName.Trim.Length > 0 Then
                                strPlatzNummerBlock = bkFullName
                                Dim strLayer As String = My.MySettings.Default.HMapVerkVerkehrParkPlatzNummer_Layer.Trim
                                If strLayer.Length > 0 Then
                                    If Me.pTypePlatzKAT.Trim.Length > 0 Then strLayer = strLayer & Me.pTypePlatzKAT.Trim
                                    cLayerPlatzNummerObjID = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, strLayer, 7, -1, 0.0, "", True, True, 0)
                                Else
                                    cLayerPlatzNummerObjID = AcadDoc.Database.Clayer
                                End If
                            Else
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine (gültigen) Platznummernblock gefunden: '" & Me.pTypePlatzNummerBlock & "'.", "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche.createDispElements", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                ' Without a resolvable number block, numbering is turned off for
                                ' the whole walk, after one message.
                                createNumbbBlock = False
                            End If
                        End If

                        ' The 0.001 tolerance keeps the last divider at line2Width from being lost
                        ' to floating-point drift in the summed steps.
                        While currDist <= line2Width + 0.001

                            'Basispunkt und endpunkt 
                            Dim basePosi As Point3d = pl1Curve.GetPointAtDist(currDist)
                            Dim endPosi As Point3d = Nothing
                            ' When the spacing exceeds the divider length pTypeGeomDist2 and there
                            ' is no curb curve, each divider is perpendicular to the main curve at
                            ' its own point. The interpolated angle is not used in that case.
                            If Me.pTypeGeomDist1 > Me.pTypeGeomDist2 AndAlso pl2Curve Is Nothing Then
                                Dim vdaVektor As Vector3d = pl1Curve.GetFirstDerivative(basePosi)
                                Dim vdaVektorAngle As Double = vdaVektor.AngleOnPlane(New Plane(Point3d.Origin, New Vector3d(0, 0, 1))) + PI / 2
                                endPosi = TORTERIOAcTools.getPolarPoint(basePosi, Me.pTypeGeomDist2, vdaVektorAngle)
                            Else
                                endPosi = TORTERIOAcTools.getPolarPoint(basePosi, Me.pTypeGeomDist2, currAngle)
                            End If


                            ' Temporary divider used for measuring and drawing. It is erased and
                            ' disposed at the end of each step.
                            Dim linie2p As New Teigha.DatabaseServices.Line(basePosi, endPosi)

                            If pl2Curve IsNot Nothing Then
                                ' With a curb curve, the divider is cut or lengthened to the
                                ' crossing nearest its start on the extended curb curve. Without
                                ' any crossing it keeps length pTypeGeomDist2.
                                Dim cp3d As Point3dCollection = TORTERIOAcTools.getIntersectPoints(pl2Curve, linie2p, Intersect.ExtendBoth)
                                Dim mindist As Double = -1
                                If cp3d IsNot Nothing AndAlso cp3d.Count > 0 Then
                                    linie2p.EndPoint = cp3d(0)
                                    If cp3d.Count > 1 Then
                                        Dim vPosi As Point3d = cp3d(0)
                                        For ics As Integer = 1 To cp3d.Count - 1
                                            If linie2p.StartPoint.DistanceTo(cp3d(ics)) < linie2p.StartPoint.DistanceTo(linie2p.EndPoint) Then
                                                linie2p.EndPoint = cp3d(ics)
                                            End If
                                        Next
                                    End If
                                    If mindist < 0.0 OrElse linie2p.Length < mindist * 5 Then
                                        mindist = linie2p.Length
                                    Else
                                        linie2p.EndPoint = endPosi
                                    End If
                                End If
                            End If

                            ' Divider lines are added to model space only so createLineObjs can
                            ' draw the styled line objects from them. Those styled objects are
                            ' what pDispLines keeps.
                            If Me.pTypeShow5 Then
                                Dim vertTypedef As HMapVerkBase.HMapVerkTypeDef = Me.getTypeDef(Me.pTypeID5)
                                If vertTypedef IsNot Nothing Then
                                    msp.AppendEntity(linie2p)
                                    TrAct.AddNewlyCreatedDBObject(linie2p, True)
                                    HMapVerkLinie.createLineObjs(AcadDoc, TrAct, linie2p.ObjectId, vertTypedef, Me.pDispLines)
                                End If
                            End If

                            If createFzgBlock OrElse createNumbbBlock Then
                                'Nur vor Platznummerangaben alle Parkplatzlinien -> Für alle Typen der erste Parkplatz
                                If iCounter >= 0 Then

                                    ' Bay centre as the average of four corners: this divider's
                                    ' start and end, plus the previous divider's start and end
                                    ' from vertPosi and vertPosi2.
                                    Dim ptCenter2 As New Point3d((basePosi.X + linie2p.EndPoint.X + vertPosi.X + vertPosi2.X) / 4, (basePosi.Y + linie2p.EndPoint.Y + vertPosi.Y + vertPosi2.Y) / 4, 0.0)
                                    ' Average of the previous and current divider angles, turned
                                    ' by PI so blocks face back toward the main curve.
                                    Dim currAngleMid As Double = (currangle2 + currAngle) / 2 + PI
                                    ' A divider shorter than the spacing marks a shallow bay, for
                                    ' example one clipped by the curb. Blocks there are aligned
                                    ' with the main curve's tangent nearest the bay centre
                                    ' instead.
                                    If linie2p.Length < intervallDist Then
                                        Dim ptClose As Point3d = pl1Curve.GetClosestPointTo(ptCenter2, False)
                                        Dim vdaVektorAngle As Double = pl1Curve.GetFirstDerivative(ptClose).AngleOnPlane(New Plane(Point3d.Origin, New Vector3d(0, 0, 1)))
                                        currAngleMid = vdaVektorAngle            'schräge endstücke verdreht
                                    End If
                                    ' Vehicle blocks go into every pTypeGeomCount-th bay. For
                                    ' example, a count of 2 fills bays 0, 2, 4 and leaves the
                                    ' others empty.
                                    If createFzgBlock AndAlso iCounter Mod Me.pTypeGeomCount = 0 Then
                                        'Fzg-Block zwischen Parkplätze (1..n, inkl. Orthogonal), evtl Beschriftung
                                        Dim iFzgBlockName As String = fzgBlocks(iFzgBlock).ToString

                                        Dim createFzg As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, msp, iFzgBlockName, ptCenter2, cLayerFzgObjID, New Scale3d(1.0, 1.0, 1.0), currAngleMid, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                                        If createFzg.IsValid Then
                                            Dim createdBlockRef As BlockReference = TrAct.GetObject(createFzg, OpenMode.ForRead)
                                            'Attribute
                                            If createdBlockRef.AttributeCollection IsNot Nothing AndAlso createdBlockRef.AttributeCollection.Count > 0 Then
                                                ' Known attribute tags, in any case, receive the
                                                ' matching parking property text. Empty properties
                                                ' leave the block's default attribute text in place.
                                                For Each Ao As ObjectId In createdBlockRef.AttributeCollection
                                                    Dim actAttRef As AttributeReference = TryCast(TrAct.GetObject(Ao, OpenMode.ForRead), AttributeReference)
                                                    If actAttRef IsNot Nothing Then
                                                        Select Case actAttRef.Tag.ToUpper
                                                            Case "KATEGORIE" 'Kategorie
                                                                If Me.pTypePlatzKAT.Trim.Length > 0 Then
                                                                    actAttRef.UpgradeOpen()
                                                                    actAttRef.TextString = Me.pTypePlatzKAT.Trim
                                                                End If
                                                            Case "BESCHRAENKUNG" 'Beschränkung Text
                                                                If Me.pTypePlatzBESCHRAENKUNG.Trim.Length > 0 Then
                                                                    actAttRef.UpgradeOpen()
                                                                    actAttRef.TextString = Me.pTypePlatzBESCHRAENKUNG.Trim
                                                                End If
                                                            Case "BESCHRAENKUNG_ZEITEN1" 'Beschränkung Zeiten1 Text
                                                                If Me.pTypePlatzBESCHRAENKUNG_ZEITEN1.Trim.Length > 0 Then
                                                                    actAttRef.UpgradeOpen()
                                                                    actAttRef.TextString = Me.pTypePlatzBESCHRAENKUNG_ZEITEN1.Trim
                                                                End If
                                                            Case "BESCHRAENKUNG_ZEITEN2" 'Beschränkung Zeiten2 Text
                                                                If Me.pTypePlatzBESCHRAENKUNG_ZEITEN2.Trim.Length > 0 Then
                                                                    actAttRef.UpgradeOpen()
                                                                    actAttRef.TextString = Me.pTypePlatzBESCHRAENKUNG_ZEITEN2.Trim
                                                                End If
                                                            Case "GEBUEHRENPFLICHT" 'Gebührenpflicht
                                                                If Me.pTypePlatzGEBUEHRENPFLICHT.Trim.Length > 0 Then
                                                                    actAttRef.UpgradeOpen()
                                                                    actAttRef.TextString = Me.pTypePlatzGEBUEHRENPFLICHT.Trim
                                                                End If
                                                            Case "HANDYZONEN" 'Handyzonen
                                                                If Me.pTypePlatzHANDYZONEN.Trim.Length > 0 Then
                                                                    actAttRef.UpgradeOpen()
                                                                    actAttRef.TextString = Me.pTypePlatzHANDYZONEN.Trim
                                                                End If
                                                            Case "ZUSATZINFO" 'Zusatzinfo
                                                                If Me.pTypePlatzZUSATZINFO.Trim.Length > 0 Then
                                                                    actAttRef.UpgradeOpen()
                                                                    actAttRef.TextString = Me.pTypePlatzZUSATZINFO.Trim
                                                                End If
                                                            Case "ZUWEISUNG_PLZ" 'Zuweisung PLZ
                                                                If Me.pTypePlatzZUWEISUNG_PLZ.Trim.Length > 0 Then
                                                                    actAttRef.UpgradeOpen()
                                                                    actAttRef.TextString = Me.pTypePlatzZUWEISUNG_PLZ.Trim
                                                                End If
                                                            Case "ZUWEISUNG_ORT" 'Zuweisung Ort
                                                                If Me.pTypePlatzZUWEISUNG_ORT.Trim.Length > 0 Then
                                                                    actAttRef.UpgradeOpen()
                                                                    actAttRef.TextString = Me.pTypePlatzZUWEISUNG_ORT.Trim
                                                                End If
                                                            Case "ZUWEISUNG_STR" 'Zuweisung Str
                                                                If Me.pTypePlatzZUWEISUNG_STR.Trim.Length > 0 Then
                                                                    actAttRef.UpgradeOpen()
                                                                    actAttRef.TextString = Me.pTypePlatzZUWEISUNG_STR.Trim
                                                                End If
                                                            Case "ZUWEISUNG_HNR" 'Zuweisung HNr
                                                                If Me.pTypePlatzZUWEISUNG_HNR.Trim.Length > 0 Then
                                                                    actAttRef.UpgradeOpen()
                                                                    actAttRef.TextString = Me.pTypePlatzZUWEISUNG_HNR.Trim
                                                                End If
                                                        End Select
                                                    End If
                                                Next
                                            End If


                                            Me.pDispLines.Add(createFzg)
                                            iFzgBlock = iFzgBlock + 1
                                            ' Wraps the index back to 1 after the last vehicle
                                            ' block, so the list repeats along the row.
                                            If iFzgBlock > fzgBlocks.Count Then iFzgBlock = 1
                                        End If
                                    End If
                                    If createNumbbBlock Then
                                        ' The relative insertion angle is given in degrees and
                                        ' converted to radians before it is added to the bay
                                        ' angle.
                                        Dim blAngle As Double = currAngleMid + Me.pTypePlatzNummerInsAngleRelative * PI / 180

                                        Dim temppos As Point3d = ptCenter2
                                        ' The condition reads as MoveX non-zero or MoveY non-zero.
                                        ' X shifts along the block angle and Y shifts at right
                                        ' angles to it.
                                        If Me.pTypePlatzNummerBlockMoveX <> 0.0 OrElse Me.pTypePlatzNummerBlockMoveY = 0.0 = False Then
                                            temppos = TORTERIOAcTools.getPolarPoint(temppos, Me.pTypePlatzNummerBlockMoveX, blAngle)
                                            temppos = TORTERIOAcTools.getPolarPoint(temppos, Me.pTypePlatzNummerBlockMoveY, blAngle + PI / 2)
                                        End If

                                        ' The number block is scaled by pTypePlatzNummerBlockScale
                                        ' as given, with no fallback for zero.
                                        Dim blockScale2 As Scale3d = New Scale3d(Me.pTypePlatzNummerBlockScale, Me.pTypePlatzNummerBlockScale, Me.pTypePlatzNummerBlockScale)
                                        Dim bnr As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, msp, strPlatzNummerBlock, temppos, cLayerPlatzNummerObjID, blockScale2, blAngle, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                                        If bnr.IsValid Then
                                            Dim pnrBlock As BlockReference = TORTERIOAcTools.getObjectByObjectID(TrAct, bnr, OpenMode.ForRead)
                                            Dim added As Boolean = False
                                            If pnrBlock.AttributeCollection IsNot Nothing AndAlso pnrBlock.AttributeCollection.Count > 0 Then
                                                Dim createAttRef As AttributeReference = Nothing
                                                Dim createAttRefIsZAHLoption As Boolean = False
                                                For Each Ao As ObjectId In pnrBlock.AttributeCollection
                                                    Dim createAttRef2 As AttributeReference = TORTERIOAcTools.getObjectByObjectID(TrAct, Ao, OpenMode.ForRead)
                                                    If createAttRef IsNot Nothing Then createAttRef = createAttRef2
                                                    ' The first attribute whose tag contains NUMMER, in
                                                    ' any case, takes the bay number.
                                                    If createAttRef2.Tag.ToUpper Like "*NUMMER*" Then
                                                        createAttRef = createAttRef2
                                                        Exit For
                                                    End If
                                                Next
                                                If createAttRef IsNot Nothing Then
                                                    If createAttRef.IsWriteEnabled = False Then createAttRef.UpgradeOpen()
                                                    createAttRef.TextString = platzNummerNew.ToString
                                                    ' The number advances only when it was actually
                                                    ' written. A block without a NUMMER attribute does
                                                    ' not use up a number.
                                                    platzNummerNew = platzNummerNew + Me.pTypePlatzNummerIntervall
                                                    added = True
                                                End If
                                            End If
                                            If added = True Then
                                                Me.pDispLines.Add(bnr)
                                            Else
                                                'delete
                                                If pnrBlock.IsWriteEnabled = False Then pnrBlock.UpgradeOpen()
                                                ' A number block without a usable attribute is
                                                ' erased again and reported. This repeats for each
                                                ' bay where it is tried.
                                                pnrBlock.Erase()
                                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein (gültiges) Attribut im Block für PLatznummern-Beschriftung gefunden: '" & Me.pTypePlatzNummerBlock & "', Attributsbezeichnung muss 'NUMMER' enthalten", "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche.createDispElements", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                            End If

                                        End If

                                    End If


                                    startPosi = linie2p.StartPoint
                                    ' The current angle becomes the previous angle for the next
                                    ' bay's mid-angle average.
                                    currangle2 = currAngle
                                End If
                            End If


                            ' Stores this divider's ends as the previous-divider corners for the
                            ' next bay centre. This happens even when no blocks are being placed.
                            vertPosi = linie2p.StartPoint
                            vertPosi2 = linie2p.EndPoint
                            ' The helper line is erased here if it was added to the drawing. Only
                            ' the objects collected in pDispLines stay in the drawing.
                            If Not linie2p.ObjectId.IsNull Then linie2p.Erase()
                            linie2p.Dispose()
                            linie2p = Nothing

                            iCounter = iCounter + 1
                            ' Advances station and angle together, so the last divider reaches
                            ' line2Width and the end angle in the same step.
                            currDist = currDist + intervallDist
                            currAngle = currAngle + intervallAngleDiff

                        End While
                    End If
                End If

            End If
            If My.MySettings.Default.HMapDebugOutput Then TORTERIOAcConn.AcSendMessage(" finished", True, False, True)
            Return True
        End Function


    End Class

End Class
