' Rebuilds the drawing elements of a parking-space area from a base curve. A four-step loop draws
' the configured line types of the base curve, an optional control curve and optional start and
' end symbol lines. The start and end symbol lines also narrow the stretch of the base curve that
' is used and set the direction of the first and last stall. That stretch and those two angles
' then drive a vehicle-count label at its middle and a walk along the curve that places stall
' dividers, vehicle blocks and stall-number blocks. Every created object ID is collected in
' pDispLines, which is emptied and recreated at the start of each rebuild.
Imports TORTERIO.HMap.HMapObjects.HMapVerkBase
Imports TORTERIO.TORTERIOAcadConn
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices

Partial Public Class HMapObjects

    '#######################################################
    Public Class HMapVerkParkplatzFlaeche
        Inherits HMapVerkBase

        ''' <summary>
        ''' Returns True on every path that does not throw, including when the base curve ID is
        ''' invalid and nothing is drawn. Both the transaction and the document must be open,
        ''' because blocks and layers are created in the document's database within TrAct.
        ''' </summary>
        Public Overrides Function createDispElements(ByRef TrAct As Transaction,
                                                     ByRef AcadDoc As Document) As Boolean
            Dim blnResult As Boolean = False

            ' Nothing is deleted or rebuilt unless the base curve ID is valid. The whole method
            ' depends on crvGrundLine, which is read in the first loop step.
            If (Me.pLineObjID.IsValid = True) Then
                ' Runs while pDispLines still holds the previous IDs, before that collection is
                ' disposed and replaced further down.
                Me.deleteDispLines(TrAct, AcadDoc)
                ' dblAnfPar and dblEndPar hold distances along the base curve, not curve
                ' parameters. They bound the stretch that is labelled and filled with stalls.
                Dim dblAnfPar As Double = 0
                Dim dblEndPar As Double = 0
                ' Directions in radians of the first and last stall divider. They start as
                ' perpendiculars to the base curve and are replaced by the directions of the start
                ' and end symbol lines when those exist.
                Dim dblAVertAng As Double = 0
                Dim dblEVertAng As Double = 0
                ' Set only when the start symbol line lies at the end of the base curve. The stall
                ' walk then starts from the end angle and steps its angle the other way.
                Dim blnRotated As Boolean = False
                ' Running stall number. It advances by pTypePlatzNummerIntervall each time a
                ' number attribute is actually written.
                Dim intNr = Me.pTypePlatzNummerStart
                Dim ObjID As ObjectId
                Dim TypeDef As HMapObjects.HMapVerkBase.HMapVerkTypeDef
                Dim bShow As Boolean

                Dim crvGrundLine As Curve = Nothing
                Dim crvControl As Curve = Nothing
                Dim crvStartLineSymbol As Curve = Nothing
                Dim crvEndLineSymbol As Curve = Nothing

                ' The old collection is released and a fresh one is created, so this run's IDs
                ' never mix with the previous ones.
                If Me.pDispLines IsNot Nothing Then
                    Me.pDispLines.Dispose()
                    Me.pDispLines = Nothing
                End If
                Me.pDispLines = New ObjectIdCollection

                If My.Settings.HMapDebugOutput = True Then TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCr & "Regen HMapObj: " & Me.Key, False, False, True)

                'Alle Linien aufbauen:
                For i = 1 To 4
                    ' Each pass resets the type definition and show flag. Step 1 must come first,
                    ' because steps 3 and 4 measure against crvGrundLine, which only step 1 loads.
                    TypeDef = Nothing
                    bShow = True

                    Select Case i
                        Case 1
                            ' Step 1 is the base curve itself: its line type, its show flag and
                            ' the default angles and stretch.
                            TypeDef = Me.getTypeDef(Me.pVerkTypeID)
                            ObjID = Me.pLineObjID
                            bShow = Me.pTypeShow1

                            'rem  Grundlinie ermitteln:
                            crvGrundLine = TORTERIOAcTools.getObjectByObjectID(TrAct, ObjID, OpenMode.ForRead)

                            Try
                                ' The tangent angle in the XY plane plus π/2 gives the left-hand
                                ' perpendicular. For example, a curve starting along +X has
                                ' tangent angle 0, so the divider points along +Y (π/2).
                                dblAVertAng = crvGrundLine.GetFirstDerivative(crvGrundLine.StartPoint).AngleOnPlane(New Plane(Point3d.Origin, New Vector3d(0, 0, 1))) + Math.PI / 2
                                dblEVertAng = crvGrundLine.GetFirstDerivative(crvGrundLine.EndPoint).AngleOnPlane(New Plane(Point3d.Origin, New Vector3d(0, 0, 1))) + Math.PI / 2
                            Catch ex As Exception
                                ' GetFirstDerivative can throw on polylines with repeated
                                ' vertices. The message reports the handle, and the angles keep
                                ' their earlier values of 0.
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Polylinien mit mehrfachen Vertizes, bitte zuerst bereinigen, Handle: &h" & Hex(crvGrundLine.Handle.Value), "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Erro, False, Nothing)
                            End Try

                            ' The default stretch is the whole curve: from 0 to the length at the
                            ' end parameter.
                            dblAnfPar = 0
                            dblEndPar = crvGrundLine.GetDistanceAtParameter(crvGrundLine.EndParam)

                        Case 2
                            TypeDef = Me.getTypeDef(Me.pTypeID2)
                            ObjID = Me.pCurveID2
                            ' The control curve is only loaded when it is valid and not erased.
                            ' Otherwise crvControl stays Nothing, and the stall walk uses dividers
                            ' of fixed length.
                            If ObjID.IsValid = True AndAlso ObjID.IsErased = False Then
                                bShow = Me.pTypeShow2
                                crvControl = TORTERIOAcTools.getObjectByObjectID(TrAct, ObjID, OpenMode.ForRead)
                            End If

                        Case 3
                            ' Step 3 is the start symbol line. Its direction replaces both stall
                            ' angles, and its crossing with the base curve sets the start of the
                            ' stretch.
                            TypeDef = Me.getTypeDef(Me.pTypeID3)
                            ObjID = Me.pCurveID3
                            bShow = Me.pTypeShow3
                            If ObjID.IsValid = True AndAlso ObjID.IsErased = False Then
                                crvStartLineSymbol = TORTERIOAcTools.getObjectByObjectID(TrAct, ObjID, OpenMode.ForRead)
                                Dim ptStart As New Point2d(crvStartLineSymbol.StartPoint.X, crvStartLineSymbol.StartPoint.Y)
                                Dim ptEnd As New Point2d(crvStartLineSymbol.EndPoint.X, crvStartLineSymbol.EndPoint.Y)
                                ' The direction of the symbol line is measured in 2D from its
                                ' start point to its end point, so the Z values are ignored.
                                dblAVertAng = ptStart.GetVectorTo(ptEnd).Angle

                                ' The symbol line counts as lying at the curve's end only when
                                ' both of its endpoints are nearer the base curve's end point than
                                ' its start point.
                                If _
                                crvGrundLine.StartPoint.DistanceTo(crvStartLineSymbol.StartPoint) > _
                                crvGrundLine.EndPoint.DistanceTo(crvStartLineSymbol.StartPoint) AndAlso _
                                crvGrundLine.StartPoint.DistanceTo(crvStartLineSymbol.EndPoint) > _
                                crvGrundLine.EndPoint.DistanceTo(crvStartLineSymbol.EndPoint) Then
                                    blnRotated = True

                                    ' Makes the direction point away from the base curve. Example:
                                    ' the curve ends at (0,0) and the symbol runs from (0,5) to
                                    ' (0,0). The vector angle is -π/2, and because the symbol
                                    ' start is the farther point, π is added, giving π/2.
                                    If crvGrundLine.EndPoint.DistanceTo(crvStartLineSymbol.StartPoint) > crvGrundLine.EndPoint.DistanceTo(crvStartLineSymbol.EndPoint) Then
                                        dblAVertAng += Math.PI
                                    End If
                                Else
                                    If crvGrundLine.StartPoint.DistanceTo(crvStartLineSymbol.StartPoint) > crvGrundLine.StartPoint.DistanceTo(crvStartLineSymbol.EndPoint) Then
                                        dblAVertAng += Math.PI
                                    End If
                                End If
                                ' The end angle copies the start angle. Without an end symbol,
                                ' every divider is parallel to the start symbol line.
                                dblEVertAng = dblAVertAng

                                ' The start symbol line uses ExtendArgument, while the end symbol
                                ' line below uses ExtendBoth, so the two cases can find different
                                ' crossings.
                                Dim intersTyp As Intersect = Intersect.ExtendArgument

                                Dim IntPointsCol As Point3dCollection = TORTERIOAcTools.getIntersectPoints(crvGrundLine, crvStartLineSymbol, intersTyp)
                                If Not IntPointsCol Is Nothing AndAlso IntPointsCol.Count > 0 Then

                                    ' Among all crossings, the one with the smallest gap to the
                                    ' base curve wins. Crossings found only on an extension can
                                    ' lie off the curve.
                                    Dim dblDistanceToIntPoint As Double = Double.MaxValue
                                    Dim ptIntPoint As Point3d
                                    For Each actIntPoint As Point3d In IntPointsCol
                                        Dim pt As Point3d = crvGrundLine.GetClosestPointTo(actIntPoint, False)
                                        ' The closest point is turned into a distance and back
                                        ' into a point, and the gap from that point to the
                                        ' crossing is measured.
                                        Dim dist As Double = crvGrundLine.GetPointAtDist(crvGrundLine.GetDistAtPoint(pt)).DistanceTo(actIntPoint)

                                        If dist < dblDistanceToIntPoint Then
                                            dblDistanceToIntPoint = dist
                                            ptIntPoint = actIntPoint
                                        End If
                                    Next

                                    If dblDistanceToIntPoint < Double.MaxValue Then
                                        Dim ptNearestOnGrundLine As Point3d = crvGrundLine.GetClosestPointTo(ptIntPoint, False)
                                        ' The stretch now starts at the foot of the chosen
                                        ' crossing on the base curve.
                                        dblAnfPar = crvGrundLine.GetDistAtPoint(ptNearestOnGrundLine)
                                    End If
                                End If
                            End If

                        Case 4
                            ' Step 4 is the end symbol line. It mirrors step 3 but only sets the
                            ' end angle and end of the stretch, and never sets blnRotated.
                            TypeDef = Me.getTypeDef(Me.pTypeID4)
                            ObjID = Me.pCurveID4
                            bShow = Me.pTypeShow4
                            If ObjID.IsValid = True AndAlso ObjID.IsErased = False Then
                                crvEndLineSymbol = TORTERIOAcTools.getObjectByObjectID(TrAct, ObjID, OpenMode.ForRead)
                                Dim ptStart As New Point2d(crvEndLineSymbol.StartPoint.X, crvEndLineSymbol.StartPoint.Y)
                                Dim ptEnd As New Point2d(crvEndLineSymbol.EndPoint.X, crvEndLineSymbol.EndPoint.Y)
                                dblEVertAng = ptStart.GetVectorTo(ptEnd).Angle

                                ' Same orientation rule as the start symbol: the angle is turned
                                ' by π when the symbol line points toward the base curve end it
                                ' lies nearest.
                                If crvGrundLine.StartPoint.DistanceTo(crvEndLineSymbol.StartPoint) > crvGrundLine.EndPoint.DistanceTo(crvEndLineSymbol.StartPoint) Then
                                    If crvGrundLine.EndPoint.DistanceTo(crvEndLineSymbol.StartPoint) > crvGrundLine.EndPoint.DistanceTo(crvEndLineSymbol.EndPoint) Then
                                        dblEVertAng += Math.PI
                                    End If
                                Else
                                    If crvGrundLine.StartPoint.DistanceTo(crvEndLineSymbol.StartPoint) > crvGrundLine.StartPoint.DistanceTo(crvEndLineSymbol.EndPoint) Then
                                        dblEVertAng += Math.PI
                                    End If
                                End If

                                Dim intersTyp As Intersect = Intersect.ExtendBoth
                                Dim IntPointsCol As Point3dCollection = TORTERIOAcTools.getIntersectPoints(crvGrundLine, crvEndLineSymbol, intersTyp)
                                If Not IntPointsCol Is Nothing AndAlso IntPointsCol.Count > 0 Then

                                    Dim dblDistanceToIntPoint As Double = Double.MaxValue
                                    Dim ptIntPoint As Point3d
                                    For Each actIntPoint As Point3d In IntPointsCol
                                        Dim pt As Point3d = crvGrundLine.GetClosestPointTo(actIntPoint, False)
                                        Dim dist As Double = crvGrundLine.GetPointAtDist(crvGrundLine.GetDistAtPoint(pt)).DistanceTo(actIntPoint)
                                        If dist < dblDistanceToIntPoint Then
                                            dblDistanceToIntPoint = dist
                                            ptIntPoint = actIntPoint
                                        End If
                                    Next

                                    If dblDistanceToIntPoint < Double.MaxValue Then
                                        ' The stretch now ends at the foot of the chosen crossing.
                                        ' This value can be smaller than dblAnfPar, which is
                                        ' handled further down.
                                        dblEndPar = crvGrundLine.GetDistAtPoint(crvGrundLine.GetClosestPointTo(ptIntPoint, False))
                                    End If
                                End If
                            End If
                    End Select

                    ' A line set is drawn only when a type definition exists, the curve is valid
                    ' and not erased, and the step's show flag is set. New IDs go into pDispLines
                    ' through createLineObjs.
                    If TypeDef IsNot Nothing AndAlso _
                        ObjID.IsValid = True AndAlso _
                        ObjID.IsErased = False AndAlso _
                        bShow = True Then
                        'Linien erstellen:
                        HMapVerkLinie.createLineObjs(AcadDoc, TrAct, ObjID, TypeDef, Me.pDispLines)
                    End If

                Next
                ' A stretch of zero length, for example when both symbols cross the curve at the
                ' same spot, falls back to the whole curve. GetDistAtPoint at the end point gives
                ' the full length.
                If dblAnfPar = dblEndPar Then
                    dblAnfPar = 0
                    dblEndPar = crvGrundLine.GetDistAtPoint(crvGrundLine.EndPoint)
                End If

                '#########################################################################################
                '####    Anzahl Fahrzeuge beschriften:
                '#########################################################################################
                If Me.pTypeGeomCount > 0 AndAlso Me.pTypeGeomSymbol2.Trim.Length > 0 Then
                    ' The label point is the middle of the section from dblAnfPar to dblEndPar.
                    Dim ptEinf As Point3d = crvGrundLine.GetPointAtDist((dblAnfPar + dblEndPar) / 2)
                    ' Model space is opened for writing because the label block is inserted into
                    ' it.
                    Dim dbsModelSpace As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)

                    ' The placeholder in the setting is replaced by the application path, and the
                    ' general search folder is upper-cased.
                    Dim strSearchDir As String = Replace(My.Settings.HMapSymbolDir.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath.ToUpper)
                    Dim strSearchDirPref As String = Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath)

                    ' Only the general folder is checked. The preferred folder is passed on
                    ' without a check and is searched first.
                    If My.Computer.FileSystem.DirectoryExists(strSearchDir) Then
                        Dim strBlockFullName As String = TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, Me.pTypeGeomSymbol2, {strSearchDirPref, strSearchDir}, True)
                        If strBlockFullName Is Nothing OrElse strBlockFullName.Trim.Length = 0 Then
                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein Block für Anzahl Fzg-Beschriftung gefunden: '" & Me.pTypeGeomSymbol2 & "'", "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche.createDispElements", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Erro, False, Nothing)
                        Else
                            ' The label goes on the current layer unless a layer is configured.
                            ' The category is then appended, so setting "P_" with category "A"
                            ' gives layer "P_A".
                            Dim ObjIDlay As ObjectId = AcadDoc.Database.Clayer
                            If My.Settings.HMapVerkVerkehrFzgAnzahl_Layer.Trim.Length > 0 Then
                                Dim strLayer As String = My.Settings.HMapVerkVerkehrFzgAnzahl_Layer.Trim
                                If Me.pTypePlatzKAT.Trim.Length > 0 Then
                                    strLayer &= Me.pTypePlatzKAT.Trim
                                End If
                                ObjIDlay = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, strLayer, 7, -1, 0, "", True, True, 0)
                            End If

                            ' Scale stays 1 unless a positive label scale is set, which is then
                            ' applied uniformly.
                            Dim scal As New Scale3d(1, 1, 1)
                            If Me.pTypePlatzAnzahlBlockScale > 0 Then
                                scal = New Scale3d(Me.pTypePlatzAnzahlBlockScale, Me.pTypePlatzAnzahlBlockScale, Me.pTypePlatzAnzahlBlockScale)
                            End If

                            ' The label is inserted at the middle of the stretch with rotation 0.
                            Dim ObjIDBr As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, dbsModelSpace, strBlockFullName, ptEinf, ObjIDlay, scal, 0, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.Erro)
                            If ObjIDBr.IsValid = True Then
                                Dim brBlockRef As BlockReference = TORTERIOAcTools.getObjectByObjectID(TrAct, ObjIDBr, OpenMode.ForRead)

                                ' A cached earlier position wins over the computed one when the
                                ' two are farther apart than the tolerance. The cache is cleared
                                ' after one use.
                                If Me.pPreviousPos_FzgAnzahl_IsCached = True Then
                                    If brBlockRef.Position.DistanceTo(Me.pPreviousPos_FzgAnzahl) > Me.pPreviousPos_FzgAnzahl_Tolerance Then
                                        If brBlockRef.IsWriteEnabled = False Then brBlockRef.UpgradeOpen()
                                        TORTERIOAcTools.BlockRefMove(TrAct, brBlockRef, Me.pPreviousPos_FzgAnzahl)
                                    End If
                                    Me.pPreviousPos_FzgAnzahl_IsCached = False
                                End If

                                ' The first attribute whose tag contains ZAHL, case-insensitively,
                                ' receives the count.
                                If Not brBlockRef.AttributeCollection Is Nothing AndAlso brBlockRef.AttributeCollection.Count > 0 Then
                                    'Attribut 'Zahl'
                                    Dim attFzgAnzahl As AttributeReference = Nothing
                                    Dim attFzgAnzahlSetzen As Boolean = False
                                    For Each ObjIDAtt As ObjectId In brBlockRef.AttributeCollection
                                        Dim attActu As AttributeReference = TORTERIOAcTools.getObjectByObjectID(TrAct, ObjIDAtt, OpenMode.ForRead)
                                        If Not attFzgAnzahl Is Nothing Then attFzgAnzahl = attActu
                                        If attActu.Tag.ToUpper Like "*ZAHL*" Then
                                            attFzgAnzahl = attActu
                                            Exit For
                                        End If
                                    Next

                                    If Not attFzgAnzahl Is Nothing Then
                                        If attFzgAnzahl.IsWriteEnabled = False Then attFzgAnzahl.UpgradeOpen()
                                        'Anzahl errechnen:
                                        Dim dblGesLenStell As Double = dblEndPar - dblAnfPar
                                        ' Stall count is the floor of length divided by stall
                                        ' width: 23 / 5 = 4.6 gives 4. A reversed stretch gives
                                        ' Int(-4.6) = -5, and the correction below turns that into
                                        ' abs(-5) - 1 = 4.
                                        Dim intAnzahl As Integer = CInt(Int(dblGesLenStell / Me.pTypeGeomDist1))
                                        If intAnzahl < 0 Then
                                            intAnzahl = Math.Abs(intAnzahl) - 1
                                        End If
                                        attFzgAnzahl.TextString = intAnzahl.ToString
                                    End If
                                End If
                                ' The label block is tracked with the other display elements, so
                                ' the next rebuild can remove it.
                                Me.pDispLines.Add(ObjIDBr)
                            End If
                        End If
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Directory (für BlockName: Anzahl Fzg-Beschriftung) existiert nicht: '" & strSearchDir & "'", "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche.createDispElements", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Erro, False, Nothing)
                    End If
                End If

                '#########################################################################################
                '####    Blöcke einsetzen:
                '#########################################################################################
                Dim bShowStellplaetze As Boolean = Me.pTypeShow5
                ' Vehicle blocks need a positive per-stall count and a symbol list name.
                Dim bShowFzgBlock As Boolean = (Me.pTypeGeomCount > 0 AndAlso Me.pTypeGeomSymbol.Trim.Length > 0)
                ' Stall numbers need a block name, a start number above 0 and a non-zero interval.
                ' A negative interval counts down.
                Dim bShowStellplatzNummer As Boolean = (Me.pTypePlatzNummerBlock.Trim.Length > 0 AndAlso Me.pTypePlatzNummerStart > 0 AndAlso Me.pTypePlatzNummerIntervall <> 0)
                If bShowStellplaetze = True OrElse bShowFzgBlock = True OrElse bShowStellplatzNummer = True Then

                    ' Divider lines and blocks are appended directly to model space.
                    Dim dbsModelSpace As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)

                    ' The stretch is made ascending, so the walk always moves forward along the
                    ' curve.
                    If dblEndPar < dblAnfPar Then
                        Dim dblStausch As Double = dblEndPar
                        dblEndPar = dblAnfPar
                        dblAnfPar = dblStausch
                    End If
                    Dim dblGesParLen As Double = dblEndPar - dblAnfPar
                    ' Stalls are spread evenly over the stretch. With 23 units and a width of 5
                    ' there are 4 stalls, each 5.75 wide, bounded by 5 dividers.
                    Dim intAnzahl As Integer = CInt(Int(dblGesParLen / Me.pTypeGeomDist1))
                    Dim dblAbstand As Double = (dblGesParLen) / intAnzahl

                    ' With zero stalls the loop is skipped, so nothing is placed.
                    If intAnzahl > 0 Then
                        ' Starting at -1 means the first divider has no preceding one and gets no
                        ' symbol. Each later divider closes one stall.
                        Dim intCount As Integer = -1

                        ' The angle change is brought into the range -π to π so it takes the short
                        ' way round. Example: 350° to 10° is -340°, which becomes +20°.
                        Dim dblGesDiff As Double = dblEVertAng - dblAVertAng
                        If dblGesDiff > Math.PI Then
                            dblGesDiff = -(2 * Math.PI) + dblGesDiff
                        End If
                        If dblGesDiff < -Math.PI Then
                            dblGesDiff = (2 * Math.PI) + dblGesDiff
                        End If

                        ' The angle grows linearly by this step per stall, fanning the dividers
                        ' from the start direction to the end direction.
                        Dim dblDiffAbst As Double = dblGesDiff / intAnzahl
                        Dim dblAktuLen As Double = dblAnfPar
                        Dim dblActAng As Double = dblAVertAng
                        Dim ptStart As Point3d = crvGrundLine.GetPointAtDist(dblAnfPar)

                        Dim dblStartWinkel As Double = dblAVertAng
                        ' When the start symbol lies at the curve's end, the walk starts from the
                        ' end angle and steps by the negated amount.
                        If blnRotated = True Then
                            dblDiffAbst = -dblGesDiff / intAnzahl
                            dblActAng = dblEVertAng
                            dblStartWinkel = dblEVertAng
                        End If

                        ' One-based index into the vehicle symbol list. It cycles back to 1 after
                        ' the last entry.
                        Dim intFzgSymbCount As Integer = 1
                        Dim collFzgSymbListe As Microsoft.VisualBasic.Collection = Nothing
                        Dim strPlatzNummerBlkFullname As String = ""
                        Dim objidFZGSymbLay As ObjectId
                        Dim objidPlatzNummerLay As ObjectId
                        If bShowFzgBlock = True Then
                            'Layer für die Fahrzeug-Symbole ermitteln:
                            collFzgSymbListe = Me.getFzgList(Me.pTypeGeomSymbol)
                            ' An empty or missing symbol list disables vehicle blocks for the
                            ' whole walk and logs an error.
                            If collFzgSymbListe IsNot Nothing AndAlso collFzgSymbListe.Count > 0 Then
                                Dim strLayerFzgTopView As String = My.Settings.HMapVerkVerkehrFzgTopView_Layer.Trim

                                If strLayerFzgTopView.Length > 0 Then
                                    If Me.pTypePlatzKAT.Trim.Length > 0 Then
                                        strLayerFzgTopView &= Me.pTypePlatzKAT.Trim
                                    End If
                                    objidFZGSymbLay = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, strLayerFzgTopView, 7, -1, 0, "", True, True, 0)

                                Else
                                    ' Without a configured layer, vehicle blocks go on the current
                                    ' layer.
                                    objidFZGSymbLay = AcadDoc.Database.Clayer
                                End If
                            Else
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine (gültigen) Fahrzeugblöcke gefunden: '" & Me.pTypeGeomSymbol & "'.", "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche.createDispElements", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Erro, False, Nothing)
                                bShowFzgBlock = False
                            End If
                        End If

                        If bShowStellplatzNummer = True Then
                            Dim strSearchDir As String = Replace(My.Settings.HMapSymbolDir.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath.ToUpper)
                            Dim strSearchDirPref As String = Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath.ToUpper)

                            ' The stall-number block is resolved once before the walk, searching
                            ' the preferred folder first.
                            strPlatzNummerBlkFullname = TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, Me.pTypePlatzNummerBlock, {strSearchDirPref, strSearchDir}, True)
                            If strPlatzNummerBlkFullname IsNot Nothing AndAlso strPlatzNummerBlkFullname.Trim.Length > 0 Then
                                'Layer für die Platznummern ermitteln:
                                Dim strLayerPlatzNummer As String = My.Settings.HMapVerkVerkehrParkPlatzNummer_Layer.Trim
                                If strLayerPlatzNummer.Length > 0 Then
                                    If Me.pTypePlatzKAT.Trim.Length > 0 Then
                                        strLayerPlatzNummer &= Me.pTypePlatzKAT.Trim
                                    End If
                                    objidPlatzNummerLay = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, strLayerPlatzNummer, 7, -1, 0, "", True, True, 0)
                                Else
                                    objidPlatzNummerLay = AcadDoc.Database.Clayer
                                End If
                            Else
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine (gültigen) Platznummernblock gefunden: '" & Me.pTypePlatzNummerBlock & "'.", "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche.createDispElements", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Erro, False, Nothing)
                                ' An unresolved block name disables stall numbers for the whole
                                ' walk.
                                bShowStellplatzNummer = False
                            End If
                        End If

                        ' The previous divider's endpoints, together with the current divider's,
                        ' give the four corners of a stall.
                        Dim lastStartPoint As New Point3d
                        Dim lastEndPoint As New Point3d
                        ' The 0.001 tolerance keeps the final divider even when the summed spacing
                        ' lands just past the end, for example at 23.0000001 instead of 23.
                        While dblAktuLen <= dblEndPar + 0.001
                            ' Each divider starts on the base curve at the current distance.
                            Dim ptSLObj As Point3d = crvGrundLine.GetPointAtDist(dblAktuLen)
                            Dim ptELObj As New Point3d(0, 0, 0)
                            ' Without a control curve, and with a stall width larger than dist2,
                            ' the divider follows the local perpendicular of the curve. Otherwise
                            ' it uses the interpolated angle. In both cases its length is dist2.
                            If Me.pTypeGeomDist1 > Me.pTypeGeomDist2 AndAlso crvControl Is Nothing Then
                                Dim FirstDerivative As Vector3d = crvGrundLine.GetFirstDerivative(ptSLObj)
                                Dim blkAngle As Double = FirstDerivative.AngleOnPlane(New Plane(Point3d.Origin, New Vector3d(0, 0, 1))) + (Math.PI / 2)
                                ptELObj = TORTERIOAcTools.getPolarPoint(ptSLObj, Me.pTypeGeomDist2, blkAngle)
                            Else
                                ptELObj = TORTERIOAcTools.getPolarPoint(ptSLObj, Me.pTypeGeomDist2, dblActAng)
                            End If
                            ' A temporary divider line that is only added to the database when
                            ' dividers are shown.
                            Dim oLine As New Line(ptSLObj, ptELObj)

                            If Not crvControl Is Nothing Then
                                ' With a control curve, the divider is cut or extended to end
                                ' where it meets that curve.
                                Dim IntPointsCol As Point3dCollection = TORTERIOAcTools.getIntersectPoints(crvControl, oLine, Intersect.ExtendBoth)

                                Dim dblDistance As Double = -1
                                If Not IntPointsCol Is Nothing AndAlso IntPointsCol.Count > 0 Then
                                    oLine.EndPoint = IntPointsCol(0)

                                    If IntPointsCol.Count > 1 Then
                                        Dim ptAct = IntPointsCol(0)
                                        For i = 1 To IntPointsCol.Count - 1
                                            ' Of several crossings, the one nearest the divider's
                                            ' start point is kept.
                                            If oLine.StartPoint.DistanceTo(IntPointsCol(i)) < oLine.StartPoint.DistanceTo(oLine.EndPoint) Then
                                                oLine.EndPoint = IntPointsCol(i)
                                            End If
                                        Next
                                    End If

                                    'rem versuchen, Schnittpunkt am ControlCurve zu bestimmen
                                    If dblDistance < 0 OrElse oLine.Length < (dblDistance * 5) Then
                                        ' dblDistance is still -1 at this point, so this branch is
                                        ' taken and the divider keeps its end on the control
                                        ' curve.
                                        dblDistance = oLine.Length
                                    Else
                                        oLine.EndPoint = ptELObj
                                    End If
                                End If
                            End If

                            ' Dividers are drawn only when their show flag is set and a type
                            ' definition exists. The line must be in the database before
                            ' createLineObjs receives its ID.
                            If Me.pTypeShow5 = True Then
                                Dim TypeDefLine As HMapObjects.HMapVerkBase.HMapVerkTypeDef = Me.getTypeDef(Me.pTypeID5)
                                If Not TypeDefLine Is Nothing Then
                                    dbsModelSpace.AppendEntity(oLine)
                                    TrAct.AddNewlyCreatedDBObject(oLine, True)
                                    HMapVerkLinie.createLineObjs(AcadDoc, TrAct, oLine.ObjectId, TypeDefLine, Me.pDispLines)
                                End If
                            End If

                            ' Symbols are placed between the previous divider and the current one.
                            If bShowFzgBlock = True OrElse bShowStellplatzNummer = True Then
                                'Symbole:
                                If intCount >= 0 Then
                                    ' The insertion point is the average of the stall's four
                                    ' corners, with Z forced to 0. Dividers (0,0)-(0,5) and
                                    ' (2.5,0)-(2.5,5) give (1.25, 2.5, 0).
                                    Dim ptBlkIns As Point3d = New Point3d((ptSLObj.X + oLine.EndPoint.X + lastStartPoint.X + lastEndPoint.X) / 4, (ptSLObj.Y + oLine.EndPoint.Y + lastStartPoint.Y + lastEndPoint.Y) / 4, 0)
                                    ' Uses the mean of the two divider angles, turned by π so the
                                    ' block faces back toward the curve. Two dividers at π/2 give
                                    ' 3π/2.
                                    Dim Angle As Double = ((dblStartWinkel + dblActAng) / 2) + Math.PI
                                    ' A divider shorter than the stall spacing, for example one
                                    ' cut by the control curve, makes the block follow the base
                                    ' curve's tangent at the nearest point instead.
                                    If oLine.Length < dblAbstand Then
                                        'rem Winkel anpassen:
                                        Dim pt As Point3d = crvGrundLine.GetClosestPointTo(ptBlkIns, False)
                                        Angle = crvGrundLine.GetFirstDerivative(pt).AngleOnPlane(New Plane(Point3d.Origin, New Vector3d(0, 0, 1)))
                                    End If

                                    ' A vehicle is placed only in every pTypeGeomCount-th stall. A
                                    ' count of 2 fills stalls 0, 2, 4 and so on.
                                    If bShowFzgBlock = True AndAlso (intCount Mod Me.pTypeGeomCount = 0) Then
                                        ' Vehicle blocks are taken from the symbol list in turn,
                                        ' so several vehicle types alternate along the row.
                                        Dim strFzgBlk As String = collFzgSymbListe(intFzgSymbCount).ToString
                                        Dim objIDFzg As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, dbsModelSpace, strFzgBlk, ptBlkIns, objidFZGSymbLay, New Scale3d(1, 1, 1), Angle, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.Erro)
                                        If objIDFzg.IsValid = True Then
                                            Dim brBlockRef As BlockReference = TrAct.GetObject(objIDFzg, OpenMode.ForRead)
                                            If Not brBlockRef.AttributeCollection Is Nothing Then
                                                If brBlockRef.AttributeCollection.Count > 0 Then
                                                    For Each ObjIDAtt As ObjectId In brBlockRef.AttributeCollection
                                                        Dim attRef As AttributeReference = TryCast(TrAct.GetObject(ObjIDAtt, OpenMode.ForRead), AttributeReference)
                                                        If Not attRef Is Nothing Then
                                                            ' Known attribute tags are filled from the area's
                                                            ' properties. Blank properties leave the block's
                                                            ' default text in place, and other tags are ignored.
                                                            Select Case attRef.Tag.ToUpper
                                                                Case "KATEGORIE"
                                                                    If Me.pTypePlatzKAT.Trim.Length > 0 Then
                                                                        attRef.UpgradeOpen()
                                                                        attRef.TextString = Me.pTypePlatzKAT.Trim
                                                                    End If

                                                                Case "BESCHRAENKUNG"
                                                                    If Me.pTypePlatzBESCHRAENKUNG.Trim.Length > 0 Then
                                                                        attRef.UpgradeOpen()
                                                                        attRef.TextString = Me.pTypePlatzBESCHRAENKUNG.Trim
                                                                    End If

                                                                Case "BESCHRAENKUNG_ZEITEN1"
                                                                    If Me.pTypePlatzBESCHRAENKUNG_ZEITEN1.Trim.Length > 0 Then
                                                                        attRef.UpgradeOpen()
                                                                        attRef.TextString = Me.pTypePlatzBESCHRAENKUNG_ZEITEN1.Trim
                                                                    End If
                                                                Case "BESCHRAENKUNG_ZEITEN2"
                                                                    If Me.pTypePlatzBESCHRAENKUNG_ZEITEN2.Trim.Length > 0 Then
                                                                        attRef.UpgradeOpen()
                                                                        attRef.TextString = Me.pTypePlatzBESCHRAENKUNG_ZEITEN2.Trim
                                                                    End If
                                                                Case "GEBUEHRENPFLICHT"
                                                                    If Me.pTypePlatzGEBUEHRENPFLICHT.Trim.Length > 0 Then
                                                                        attRef.UpgradeOpen()
                                                                        attRef.TextString = Me.pTypePlatzGEBUEHRENPFLICHT.Trim
                                                                    End If

                                                                Case "HANDYZONEN"
                                                                    If Me.pTypePlatzHANDYZONEN.Trim.Length > 0 Then
                                                                        attRef.UpgradeOpen()
                                                                        attRef.TextString = Me.pTypePlatzHANDYZONEN.Trim
                                                                    End If

                                                                Case "ZUSATZINFO"
                                                                    If Me.pTypePlatzZUSATZINFO.Trim.Length > 0 Then
                                                                        attRef.UpgradeOpen()
                                                                        attRef.TextString = Me.pTypePlatzZUSATZINFO.Trim
                                                                    End If

                                                                Case "ZUWEISUNG_PLZ"
                                                                    If Me.pTypePlatzZUWEISUNG_PLZ.Trim.Length > 0 Then
                                                                        attRef.UpgradeOpen()
                                                                        attRef.TextString = Me.pTypePlatzZUWEISUNG_PLZ.Trim
                                                                    End If

                                                                Case "ZUWEISUNG_ORT"
                                                                    If Me.pTypePlatzZUWEISUNG_ORT.Trim.Length > 0 Then
                                                                        attRef.UpgradeOpen()
                                                                        attRef.TextString = Me.pTypePlatzZUWEISUNG_ORT.Trim
                                                                    End If

                                                                Case "ZUWEISUNG_STR"
                                                                    If Me.pTypePlatzZUWEISUNG_STR.Trim.Length > 0 Then
                                                                        attRef.UpgradeOpen()
                                                                        attRef.TextString = Me.pTypePlatzZUWEISUNG_STR.Trim
                                                                    End If

                                                                Case "ZUWEISUNG_HNR"
                                                                    If Me.pTypePlatzZUWEISUNG_HNR.Trim.Length > 0 Then
                                                                        attRef.UpgradeOpen()
                                                                        attRef.TextString = Me.pTypePlatzZUWEISUNG_HNR.Trim
                                                                    End If
                                                                Case Else
                                                            End Select
                                                        End If
                                                    Next
                                                End If
                                            End If

                                            ' Only vehicle blocks that were inserted successfully
                                            ' are tracked and advance the symbol index.
                                            Me.pDispLines.Add(objIDFzg)

                                            intFzgSymbCount += 1
                                            If intFzgSymbCount > collFzgSymbListe.Count Then
                                                intFzgSymbCount = 1
                                            End If
                                        End If
                                    End If

                                    If bShowStellplatzNummer = True Then
                                        ' The relative angle setting is in degrees: 90 adds π/2 to
                                        ' the stall angle.
                                        Dim blkActAng As Double = Angle + (Me.pTypePlatzNummerInsAngleRelative * Math.PI / 180)
                                        Dim ptIns As Point3d = ptBlkIns
                                        ' The X offset moves along the number block's rotation,
                                        ' and the Y offset moves perpendicular to it, at +90°.
                                        If Me.pTypePlatzNummerBlockMoveX <> 0 OrElse Me.pTypePlatzNummerBlockMoveY <> 0 Then
                                            ptIns = TORTERIOAcTools.getPolarPoint(ptIns, Me.pTypePlatzNummerBlockMoveX, blkActAng)
                                            ptIns = TORTERIOAcTools.getPolarPoint(ptIns, Me.pTypePlatzNummerBlockMoveY, blkActAng + (Math.PI / 2))
                                        End If

                                        Dim scal As New Scale3d(Me.pTypePlatzNummerBlockScale, Me.pTypePlatzNummerBlockScale, Me.pTypePlatzNummerBlockScale)
                                        Dim ObjIDNr As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, dbsModelSpace, strPlatzNummerBlkFullname, ptIns, objidPlatzNummerLay, scal, blkActAng, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.Erro)
                                        If ObjIDNr.IsValid = True Then
                                            Dim brBlockRef As BlockReference = TORTERIOAcTools.getObjectByObjectID(TrAct, ObjIDNr, OpenMode.ForRead)

                                            Dim blnAttFound As Boolean = False
                                            If Not brBlockRef.AttributeCollection Is Nothing Then
                                                If brBlockRef.AttributeCollection.Count > 0 Then
                                                    'Attribut 'Nummer'
                                                    Dim attNummer As AttributeReference = Nothing
                                                    Dim attNummerSetzen As Boolean = False
                                                    ' The first attribute whose tag contains NUMMER,
                                                    ' case-insensitively, receives the stall number.
                                                    For Each ObjID2 As ObjectId In brBlockRef.AttributeCollection
                                                        Dim attActu As AttributeReference = TORTERIOAcTools.getObjectByObjectID(TrAct, ObjID2, OpenMode.ForRead)
                                                        If Not attNummer Is Nothing Then attNummer = attActu
                                                        If attActu.Tag.ToUpper Like "*NUMMER*" Then
                                                            attNummer = attActu
                                                            Exit For
                                                        End If
                                                    Next

                                                    If Not attNummer Is Nothing Then
                                                        If attNummer.IsWriteEnabled = False Then attNummer.UpgradeOpen()
                                                        ' The number is written and then advanced. Start 1
                                                        ' with interval 2 gives 1, 3, 5.
                                                        attNummer.TextString = intNr.ToString
                                                        intNr += Me.pTypePlatzNummerIntervall
                                                        blnAttFound = True
                                                    End If
                                                End If
                                            End If

                                            ' A number block without a matching attribute is
                                            ' erased again and reported, once for each stall where
                                            ' this happens.
                                            If blnAttFound = True Then
                                                Me.pDispLines.Add(ObjIDNr)
                                            Else
                                                If brBlockRef.IsWriteEnabled = False Then brBlockRef.UpgradeOpen()
                                                brBlockRef.Erase()
                                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein (gültiges) Attribut im Block für PLatznummern-Beschriftung gefunden: '" & Me.pTypePlatzNummerBlock & "', Attributsbezeichnung muss 'NUMMER' enthalten", "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche.createDispElements", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Erro, False, Nothing)
                                            End If
                                        End If
                                    End If

                                    ptStart = oLine.StartPoint
                                    ' The current divider angle becomes the starting side of the
                                    ' next stall's averaged angle.
                                    dblStartWinkel = dblActAng
                                End If
                            End If
                            ' The divider's endpoints are remembered for the next stall's corners,
                            ' including any cut made by the control curve.
                            lastStartPoint = oLine.StartPoint
                            lastEndPoint = oLine.EndPoint
                            ' The divider line itself is not kept. It is erased if it was added to
                            ' the database, and disposed in either case.
                            If oLine.IsTransactionResident = True Then
                                oLine.Erase()
                            End If
                            oLine.Dispose()
                            oLine = Nothing
                            ' Moves on to the next divider: one more stall, one spacing further,
                            ' one angle step further.
                            intCount += 1
                            dblAktuLen += dblAbstand
                            dblActAng += dblDiffAbst
                        End While
                    End If
                End If
            End If
            blnResult = True
            If My.Settings.HMapDebugOutput = True Then TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(" finished", True, False, True)
            ' The result is returned by assigning it to the function name.
            createDispElements = blnResult
        End Function


    End Class

End Class
