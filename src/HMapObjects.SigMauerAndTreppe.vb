' Two signature types are built here on top of HMapSigBase: a wall ("Mauer") drawn between two
' border curves, and a stair ("Treppe") whose settings are read back from entity XData. For a
' wall, createSig asks for the first edge and then either a second picked edge or a width, which
' it turns into an offset curve. It loads the default parameters from My.Settings through
' getDefaults and stores the result with saveCacheData. createSigLines then draws short cross
' lines between the two edges for each active scale, puts them in one block per scale, inserts
' that block in model space and records the insert IDs in pSigLines. My.Settings is shared state:
' createSig and both savePropertiesAsDefaults overloads write to it, and getDefaults reads it. For
' a stair, getCacheData first needs getAllGeom to succeed and then reads CalcType and Dist from
' the "HMapSig" XData block on the first signature entity.
Option Explicit On

Imports TORTERIOTools = TORTERIO.TORTERIOTools
Imports TORTERIOAcad = TORTERIO.TORTERIOAcadConn
Imports TORTERIOAcadTextLesbar

Imports System
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.ComponentModel.Design

Imports Bricscad
Imports BricscadEdap = Bricscad.EditorInput
Imports BrxApp = Bricscad.ApplicationServices

Imports Teigha
Imports TeighaGe = Teigha.Geometry
Imports TeighaDb = Teigha.DatabaseServices

Partial Public Class HMapObjects

    '''----------------------------------- HMapSigMauer
    ''' <summary>
    ''' Klasse für Sig-Objekt "Mauer", Parent: HMapSigBase
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class HMapSigMauer
    Inherits HMapObjects.HMapSigBase

        ''' <summary>
        ''' Anlegen einer Mauer-Sig
        ''' </summary>
        ''' <param name="TrAct"></param>
        ''' <param name="AcadDoc"></param>
        ''' <param name="twoK"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function createSig(ByRef TrAct As TeighaDb.Transaction,
                                                     ByRef AcadDoc As BrxApp.Document,
                                                     twoK As Boolean) As HMapObjects.HMapSigMauer
            ' Stays Nothing on every failure path, such as a cancelled prompt, identical edges or
            ' a failed cache save, so callers must test the result for Nothing.
            Dim retSig As HMapObjects.HMapSigMauer = Nothing
            Dim BorderObj1 As TeighaDb.Curve = Nothing
            Dim BorderObj2 As TeighaDb.Curve = Nothing
            Try
                ' Model space is opened only so its ObjectId can be compared with the owner of the
                ' picked curve.
                Dim bt As TeighaDb.BlockTableRecord = TORTERIOAcad.TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, TeighaDb.OpenMode.ForWrite)

                '1. Border-Curve holen
                BorderObj1 = TORTERIOAcad.TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Mauerkante 1 wählen: ", TeighaDb.OpenMode.ForRead, False)
                ' An OwnerId equal to model space accepts only curves lying directly in model
                ' space, not curves inside blocks or on layouts; anything else ends in the info
                ' message at the bottom.
                If Not BorderObj1 Is Nothing AndAlso BorderObj1.OwnerId = bt.ObjectId Then

                    'Zweite Mauerkante abfragen, wenn twoK = True
                    If twoK Then
                        ' In the two-pick path the same curve can be chosen twice, which the
                        ' handle comparison further down rejects.
                        BorderObj2 = TORTERIOAcad.TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, String.Concat(vbCr, "Mauerkante 2 wählen: "), TeighaDb.OpenMode.ForRead, False)
                    Else
                        ' The last used wall width is the default; it is shown in the prompt and
                        ' reused when a keyword answer comes back.
                        Dim Dist As Double = My.Settings.HMapSig_MauerOffsetDist
                        ' The decimal comma is replaced so the default always shows with a dot,
                        ' for example 0,25 on a German system appears as "<0.25>".
                        Dim pdo As New BricscadEdap.PromptDistanceOptions(String.Concat("Mauerbreite <", Replace(Dist.ToString, ",", "."), ">: "))
                        pdo.AllowZero = False
                        pdo.AllowArbitraryInput = True
                        Dim pdr As BricscadEdap.PromptDoubleResult = AcadDoc.Editor.GetDistance(pdo)
                        ' A keyword result falls back to the stored width, a valid distance is
                        ' remembered as the new default, and any other status (cancel, error) sets
                        ' -1 so the Dist > 0 test below skips the offset step.
                        If pdr.Status = BricscadEdap.PromptStatus.Keyword Then
                            Dist = My.Settings.HMapSig_MauerOffsetDist
                        ElseIf pdr.Status = BricscadEdap.PromptStatus.OK Then
                            Dist = pdr.Value
                            ' Settings are written only when the value actually changed, which
                            ' avoids a Save on every run.
                            If My.Settings.HMapSig_MauerOffsetDist <> Dist Then
                                My.Settings.HMapSig_MauerOffsetDist = Dist
                                My.Settings.Save()
                            End If
                        Else
                            Dist = -1
                        End If

                        ' AllowZero = False plus the -1 marker means this branch only runs with a
                        ' positive width entered or taken from the settings.
                        If Dist > 0 Then

                            'Seite für Offset abfragen
                            Dim PickedPoint As BricscadEdap.PromptPointResult = AcadDoc.Editor.GetPoint("Seite für Mauerbreite: ")
                            If PickedPoint.Status = BricscadEdap.PromptStatus.OK Then

                                'Offsetkurve erstellen, ermitteln und RefCurve festlegen
                                Dim RefPoint As TeighaGe.Point3d = TORTERIOAcad.TORTERIOAcTools.getWcsPoint(AcadDoc, PickedPoint.Value)
                                Dim BorderObjOffsets As New TeighaDb.DBObjectCollection
                                Dim intOffsetResult As Integer = 0

                                ' The curve is offset on both sides through COM, and each attempt
                                ' has its own empty Catch, so a failure on one side does not stop
                                ' the other; the new entities are reopened by handle for write so
                                ' they can be erased later.
                                Try
                                    Dim OffsetObjCom As BricscadDb.AcadEntity = BorderObj1.AcadObject
                                    Dim OffsetObjectsCom As Array = TORTERIOAcad.TORTERIOAcTools.OffsetCOM(OffsetObjCom, Dist)
                                    If Not OffsetObjectsCom Is Nothing AndAlso OffsetObjectsCom.GetUpperBound(0) >= 0 Then
                                        For Each OCom As BricscadDb.AcadEntity In OffsetObjectsCom
                                            Dim DBObj As TeighaDb.DBObject = TORTERIOAcad.TORTERIOAcTools.getObjectByHandle(TrAct, AcadDoc.Database, OCom.Handle, TeighaDb.OpenMode.ForWrite)
                                            BorderObjOffsets.Add(DBObj)
                                        Next
                                        ' intOffsetResult acts as a bit mask: 1 means the positive
                                        ' offset produced curves, 2 the negative one, so 3 means
                                        ' both sides succeeded.
                                        intOffsetResult = 1
                                    End If
                                Catch ex As Exception
                                End Try
                                Try
                                    Dim OffsetObjCom As BricscadDb.AcadEntity = BorderObj1.AcadObject
                                    Dim OffsetObjectsCom As Array = TORTERIOAcad.TORTERIOAcTools.OffsetCOM(OffsetObjCom, -1 * Dist)
                                    If Not OffsetObjectsCom Is Nothing AndAlso OffsetObjectsCom.GetUpperBound(0) >= 0 Then
                                        For Each OCom As BricscadDb.AcadEntity In OffsetObjectsCom
                                            Dim DBObj As TeighaDb.DBObject = TORTERIOAcad.TORTERIOAcTools.getObjectByHandle(TrAct, AcadDoc.Database, OCom.Handle, TeighaDb.OpenMode.ForWrite)
                                            BorderObjOffsets.Add(DBObj)
                                        Next
                                        intOffsetResult += 2
                                    End If
                                Catch ex As Exception
                                End Try

                                Dim RefCurveObj As TeighaDb.DBObject = Nothing
                                ' A second edge is chosen only when both offsets exist; with one
                                ' side missing RefCurveObj stays Nothing and every offset curve is
                                ' erased below, leaving BorderObj2 Nothing and creating no wall.
                                If Not BorderObjOffsets Is Nothing AndAlso BorderObjOffsets.Count > 0 AndAlso intOffsetResult = 3 Then
                                    'Verbleibende soll RefCurve sein, wenn BorderObj1 und ein Offset bereits "zugewiesen" sind
                                    Dim MinDist As Double = -1
                                    ' The offset curve nearest to the picked side point becomes
                                    ' the second edge, for example a point 0.1 from the +Dist
                                    ' curve and 0.5 from the −Dist curve selects the +Dist curve.
                                    For Each BObj As TeighaDb.DBObject In BorderObjOffsets
                                        'Distanz von RefPunkt zu "Zuketrennter" Border-Kurve ermitteln
                                        Dim CrvPoint As TeighaGe.Point3d = CType(BObj, TeighaDb.Curve).GetClosestPointTo(RefPoint, False)
                                        Dim CrvDist As Double = CrvPoint.DistanceTo(RefPoint)
                                        If MinDist = -1 OrElse CrvDist < MinDist Then
                                            MinDist = CrvDist
                                            RefCurveObj = BObj
                                        End If
                                    Next
                                    If Not RefCurveObj Is Nothing Then BorderObj2 = CType(RefCurveObj, TeighaDb.Curve)
                                End If

                                'Bei Bedarf alle Offset-Kurven löschen, RefCurve soll als Border-Kurve 2 genutzt werden, löschen wenn RefCurve != BorderObj2
                                If Not BorderObjOffsets Is Nothing AndAlso BorderObjOffsets.Count > 0 Then
                                    ' Only the chosen curve is kept in the drawing; every other
                                    ' offset result, including extra pieces one offset may have
                                    ' produced, is erased and disposed.
                                    For Each BObj As TeighaDb.DBObject In BorderObjOffsets
                                        If Not RefCurveObj Is Nothing Then
                                            If Not BObj.Equals(BorderObj2) Then
                                                BObj.Erase(True)
                                                BObj.Dispose()
                                            End If
                                        Else
                                            BObj.Erase(True)
                                            BObj.Dispose()
                                        End If
                                    Next
                                End If
                                ' Disposing the collection does not touch the kept BorderObj2,
                                ' which is still used through its own reference below.
                                BorderObjOffsets.Dispose()

                            End If
                        End If
                    End If
                    If Not BorderObj2 Is Nothing Then
                        ' Comparing handles catches the case where both prompts returned the same
                        ' entity; a wall between one curve and itself is refused with a warning.
                        If BorderObj2.Handle.Value = BorderObj1.Handle.Value Then
                            TORTERIOTools.TORTERIOMessaging.MessageAdd("2 Mauerkanten dürfen nicht das gleiche Element sein", "TORTERIO.HMap.HMapObjects.HMapSigMauer.CreateSig", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Excla, False, Nothing)
                        Else
                            'Neue Mauer erstellen
                            Dim newMauer As New HMapObjects.HMapSigMauer(BorderObj1.ObjectId, HMapObjects.HMapSigBase.CreateSigKey("HMapMauer", Hex(BorderObj1.Handle.Value)))
                            ' getDefaults fills CalcType and both distances from the settings
                            ' before the border IDs are set and the object is written through
                            ' saveCacheData; retSig is only set if that save succeeds.
                            If Not newMauer Is Nothing AndAlso newMauer.getDefaults Then
                                newMauer.pBorderObjID1 = BorderObj1.ObjectId
                                newMauer.pBorderObjID2 = BorderObj2.ObjectId
                                If newMauer.saveCacheData(TrAct, AcadDoc) Then
                                    retSig = newMauer
                                End If
                            End If
                        End If
                    End If
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein Element gezeigt oder Element nicht im Modellbereich", "TORTERIO.HMap.HMapObjects.HMapSigMauer.createSig", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Info, False, Nothing)
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Mauer-Signatur konnte nicht erstellt werden", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Excla, False, Nothing)
            End Try
            Return retSig
        End Function

        ''' <summary>
        ''' Berechnen und neues grafisches Element für Signatur: Mauer-Signatur
        ''' </summary>
        ''' <param name="TrAct"></param>
        ''' <param name="AcadDoc"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function createSigLines(ByRef TrAct As TeighaDb.Transaction, ByRef AcadDoc As BrxApp.Document) As Boolean
            ' True is returned only when at least one block reference was added to pSigLines.
            Dim retVal As Boolean = False

            ' Both borders must still be valid, and deleteSigLines must return True, before
            ' anything is drawn, so a regeneration replaces the old graphics instead of adding to
            ' them.
            If pBorderObjID1.IsValid AndAlso pBorderObjID2.IsValid AndAlso deleteSigLines(TrAct, AcadDoc) Then
                If My.Settings.HMapDebugOutput Then TORTERIOAcad.TORTERIOAcConn.AcSendMessage(String.Concat(vbCr, "Regen HMapObj: ", Key), False, False, True)
                If Not pSigLines Is Nothing Then
                    pSigLines.Dispose()
                    pSigLines = Nothing
                End If
                ' pSigLines is rebuilt from scratch and will hold only the block reference IDs,
                ' not the individual lines inside the blocks.
                pSigLines = New TeighaDb.ObjectIdCollection

                '### nun doch 2S nutzbar machen
                Dim ModelSpace2S As TeighaDb.BlockTableRecord = Nothing
                Dim BasisPoint As TeighaGe.Point3d
                Dim refVector As TeighaGe.Vector3d
                ' Without annotative scaling there is a single factor from the drawing scale, for
                ' example HMapDWGMassstab 500 gives 0.5; with it active, one pass is made per
                ' annotative scale.
                Dim ScaleMultiSigAllList As Double() = {HMapDWGMassstab / 1000}
                If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then ScaleMultiSigAllList = F_HMapScaleListEdit.getAnnoScales_asValueArray(AcadDoc.Database).ToArray
                For Each ScaleMultiSigAll As Double In ScaleMultiSigAllList
                    'Border-Points für Sig-Berechnung holen
                    Dim BorderObjPoints As TeighaGe.Point3dCollection = TORTERIOAcad.TORTERIOAcTools.CurveToPoints(TrAct, pBorderObjID1, pSigDist * ScaleMultiSigAll, True, False)
                    Dim LineList As TeighaGe.Point3dCollection = Nothing
                    If Not BorderObjPoints Is Nothing AndAlso BorderObjPoints.Count >= 2 Then

                        'create Signature-Geometrie
                        Dim ModelSpace As TeighaDb.BlockTableRecord = TORTERIOAcad.TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, TeighaDb.OpenMode.ForWrite)
                        Dim BorderObj1 As TeighaDb.Curve = TORTERIOAcad.TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID1, TeighaDb.OpenMode.ForRead)
                        Dim BorderObj2 As TeighaDb.Curve = TORTERIOAcad.TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID2, TeighaDb.OpenMode.ForRead)

                        Dim SigLayerID As TeighaDb.ObjectId = TORTERIOAcad.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapSig_MauerSigLineLayer, My.Settings.HMapSig_MauerSigLineLayerColor, -1, 0, "", True, True, 0)
                        Dim NewObjectLayerID As TeighaDb.ObjectId = TORTERIOAcad.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, "0", 7, -1, 0, "", True, True, 0)

                        '1. Punkt der Kurve setzen (Middle @Curve = an Point ist es doch dort am Besten zeichenbar)
                        Dim StartCrvAngle As Double = 0
                        ' The middle sample point is used for the side test, for example 7 points
                        ' give index Int(3.5) = 3.
                        Dim ICurvePoint As TeighaGe.Point3d = BorderObjPoints.Item(Int(BorderObjPoints.Count / 2))
                        'Der Angle um ICurve-Punkt muss Nähe BorderObj2 sein: Kurzen Winkel Automatic rechnen
                        Dim LotPoint As TeighaGe.Point3d = BorderObj2.GetClosestPointTo(ICurvePoint, True)  'Abstand ***Lot*** Punkt zu BorderObj2
                        Dim LotPoAPo1 As TeighaGe.Point3d = TORTERIOAcad.TORTERIOAcTools.getPolarPoint(ICurvePoint, pSigDist / 10, Math.PI / 2)
                        Dim LotPoAPo2 As TeighaGe.Point3d = TORTERIOAcad.TORTERIOAcTools.getPolarPoint(ICurvePoint, pSigDist / 10, 1.5 * Math.PI)
                        If LotPoint.DistanceTo(LotPoAPo1) < LotPoint.DistanceTo(LotPoAPo2) Then
                            StartCrvAngle = Math.PI / 2
                        Else
                            StartCrvAngle = 1.5 * Math.PI
                        End If
                        ' CalcType 0 tilts the cross lines by +15° (π/12), 1 by −15°, and 2 or any
                        ' other value leaves them at the plain base angle.
                        Select Case pCalcType
                            Case 0
                                StartCrvAngle += Math.PI / 12
                            Case 1
                                StartCrvAngle -= Math.PI / 12
                            Case 2
                                'nothing to do
                        End Select

                        Dim dist1 As Double = pSigDist * ScaleMultiSigAll
                        Dim dist2 As Double = pSigDist2 * ScaleMultiSigAll
                        ' Each sample point on the first border yields one group of cross lines,
                        ' laid out in the direction of the curve angle at that point plus
                        ' StartCrvAngle.
                        For PointCount = 0 To BorderObjPoints.Count - 1

                            'Angle auf BorderCurve 1 => will be Base-Kurve
                            Dim AngleOnBorderObj1 As Double = TORTERIOAcad.TORTERIOAcTools.CurvePointAngle(BorderObj1, BorderObjPoints.Item(PointCount)) + StartCrvAngle
                            'gezielter Punkt
                            Dim LotPointStart As TeighaGe.Point3d = BorderObjPoints.Item(PointCount)
                            'Punkt auf BorderCurve 2
                            Dim PointNegDist1 As TeighaGe.Point3d = TORTERIOAcad.TORTERIOAcTools.getPolarPoint(BorderObjPoints.Item(PointCount), dist2, AngleOnBorderObj1)

                            ' A group has room for four lines; Cnt steps through −1.5, −0.5, 0.5
                            ' and 1.5 and places them side by side at Cnt·dist2 across the base
                            ' direction, while CalcType 2 uses only Cnt = 0 and yields one line.
                            Dim LineA(0 To 3) As TeighaDb.Line
                            Dim i As Integer = 0
                            Dim startI As Double = -1.5
                            Dim endI As Double = 1.5
                            If pCalcType = 2 Then
                                startI = 0
                                endI = 0
                            End If
                            For Cnt = startI To endI
                                'Line -----------------------------------X
                                LineA(i) = New TeighaDb.Line(TORTERIOAcad.TORTERIOAcTools.getPolarPoint(LotPointStart, Cnt * dist2, AngleOnBorderObj1 + Math.PI / 2), TORTERIOAcad.TORTERIOAcTools.getPolarPoint(PointNegDist1, Cnt * dist2, AngleOnBorderObj1 + Math.PI / 2))

                                'schneiden mit BorderCurve 1
                                If Not LineA(i) Is Nothing Then
                                    ' The extended line is trimmed to the first border, taking the
                                    ' intersection closest to its far end; with no intersection
                                    ' the line and the rest of the group are dropped.
                                    Dim LinePoints As TeighaGe.Point3dCollection = TORTERIOAcad.TORTERIOAcTools.getIntersectPoints(LineA(i), BorderObj1, TeighaDb.Intersect.ExtendThis)
                                    If Not LinePoints Is Nothing AndAlso LinePoints.Count > 0 Then
                                        LineA(i).StartPoint = TORTERIOAcad.TORTERIOAcTools.getNearestPointInCollection(LineA(i).EndPoint, LinePoints)
                                    Else
                                        LineA(i).Dispose()
                                        LineA(i) = Nothing
                                        Exit For
                                    End If
                                End If

                                'schneiden mit BorderCurve 2
                                If Not LineA(i) Is Nothing Then
                                    ' The same trim against the second border, taking the point
                                    ' nearest the new start; again no hit ends the group.
                                    Dim LinePoints As TeighaGe.Point3dCollection = TORTERIOAcad.TORTERIOAcTools.getIntersectPoints(LineA(i), BorderObj2, TeighaDb.Intersect.ExtendThis)
                                    If Not LinePoints Is Nothing AndAlso LinePoints.Count > 0 Then
                                        LineA(i).EndPoint = TORTERIOAcad.TORTERIOAcTools.getNearestPointInCollection(LineA(i).StartPoint, LinePoints)
                                    Else
                                        LineA(i).Dispose()
                                        LineA(i) = Nothing
                                        Exit For
                                    End If
                                End If

                                'distance prüfen  --  aber nur, wenn nicht CalcType 2
                                If Not LineA(i) Is Nothing AndAlso pCalcType <> 2 Then
                                    ' For types 0 and 1 the trimmed start must lie within
                                    ' |2·Cnt·dist2| of the sample point, for example dist2 = 0.5
                                    ' and Cnt = 1.5 allow 1.5, which drops lines that would slide
                                    ' far along a bent border.
                                    If LotPointStart.DistanceTo(LineA(i).StartPoint) > System.Math.Abs(2 * Cnt * dist2) Then
                                        LineA(i).Dispose()
                                        LineA(i) = Nothing
                                        Exit For
                                    End If
                                End If

                                'Linie darf jede Kante höchstens einmal schneiden
                                If Not LineA(i) Is Nothing Then
                                    ' A line that crosses either border more than once on the real
                                    ' geometry is dropped; zero crossings are not rejected here.
                                    Dim CheckPoints As TeighaGe.Point3dCollection = TORTERIOAcad.TORTERIOAcTools.getIntersectPoints(LineA(i), BorderObj1, TeighaDb.Intersect.OnBothOperands)
                                    If CheckPoints Is Nothing OrElse CheckPoints.Count > 1 Then
                                        LineA(i).Dispose()
                                        LineA(i) = Nothing
                                    Else
                                        CheckPoints = TORTERIOAcad.TORTERIOAcTools.getIntersectPoints(LineA(i), BorderObj2, TeighaDb.Intersect.OnBothOperands)
                                        If CheckPoints Is Nothing OrElse CheckPoints.Count > 1 Then
                                            LineA(i).Dispose()
                                            LineA(i) = Nothing
                                        End If
                                    End If
                                End If
                                ' i only advances for accepted lines, so a rejection leaves the
                                ' later slots Nothing.
                                If LineA(i) Is Nothing Then Exit For

                                i += 1
                            Next
                            ' A group is kept only if it is complete: one line for CalcType 2, all
                            ' four lines otherwise, so a partial group is disposed and never
                            ' drawn.
                            If Not LineA(0) Is Nothing AndAlso (pCalcType = 2 OrElse (Not LineA(1) Is Nothing AndAlso Not LineA(2) Is Nothing AndAlso Not LineA(3) Is Nothing)) Then
                                'Anlegen als Block und Blockeinfügung in der Zeichnung
                                Dim blkName As String
                                ' The first complete group of each scale creates the block
                                ' definition, named from the first border handle and the scale,
                                ' and inserts it on the signature layer at that group's first
                                ' start point.
                                If ModelSpace2S Is Nothing Then
                                    'add new Block
                                    blkName = HMapSigBase.CreateBlockName("HMapMauer", Hex(BorderObj1.Handle.Value), ScaleMultiSigAll)

                                    'BlockDef checken, schaffen, holen
                                    ModelSpace2S = HMapSigBase.createBlockDef(TrAct, AcadDoc.Database, blkName, AcadDoc.Database.Insunits, Nothing, True)

                                    'add blockRef to modelspace
                                    BasisPoint = LineA(0).StartPoint
                                    ' refVector holds the insertion point, and every later group
                                    ' of the same scale is moved by its negation so the block
                                    ' content is stored relative to that same base.
                                    refVector = LineA(0).StartPoint.GetAsVector
                                    Dim newBl As New TeighaDb.BlockReference(BasisPoint, ModelSpace2S.ObjectId)
                                    If SigLayerID.IsValid Then newBl.LayerId = SigLayerID
                                    ' Only the block reference ID is recorded in pSigLines, which
                                    ' is what deleteSigLines and getCacheData work with.
                                    pSigLines.Add(ModelSpace.AppendEntity(newBl))
                                    TrAct.AddNewlyCreatedDBObject(newBl, True)
                                    If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then F_HMapScaleListEdit.updateSymbAnnoScalable_Single(TrAct, newBl, ScaleMultiSigAll)
                                End If
                                'Koordinatenursprung verschieben in Block
                                If Not ModelSpace2S.IsWriteEnabled Then ModelSpace2S.UpgradeOpen()
                                ' Inside the block the lines go on layer "0"; with annotative
                                ' scaling they are also scaled by 1/factor about the origin, for
                                ' example a factor of 0.5 stores them twice as large, and the
                                ' scaled reference brings them back.
                                For Cnt = 0 To 3
                                    If Not LineA(Cnt) Is Nothing Then
                                        LineA(Cnt).TransformBy(TeighaGe.Matrix3d.Displacement(refVector.Negate))
                                        If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then LineA(Cnt).TransformBy(TeighaGe.Matrix3d.Scaling(1.0# / ScaleMultiSigAll, TeighaGe.Point3d.Origin))
                                        'add to block
                                        LineA(Cnt).LayerId = NewObjectLayerID
                                        ModelSpace2S.AppendEntity(LineA(Cnt))
                                        TrAct.AddNewlyCreatedDBObject(LineA(Cnt), True)
                                    End If
                                Next
                            Else
                                ' Lines of an incomplete group were never added to the database,
                                ' so disposing them here is enough to release them.
                                For Cnt = 0 To 3
                                    If Not LineA(Cnt) Is Nothing Then
                                        LineA(Cnt).Dispose()
                                    End If
                                Next
                            End If
                            ' The slots are cleared so the next sample point starts with an empty
                            ' group and the completeness test cannot see lines from the previous
                            ' point.
                            For Cnt = 0 To 3
                                LineA(Cnt) = Nothing
                            Next
                        Next
                        ' Set after every scale pass from the cumulative pSigLines count, so a
                        ' later scale with no lines does not clear an earlier success.
                        retVal = (Not pSigLines Is Nothing AndAlso pSigLines.Count > 0)
                    End If

                    'dispose Block in ModelSpace, nach jedem Scale Anlegen
                    ModelSpace2S = Nothing
                Next

                If My.Settings.HMapDebugOutput Then TORTERIOAcad.TORTERIOAcConn.AcSendMessage(" finished", True, False, True)
            End If
            Return retVal
        End Function

        ''' <summary>
        ''' Herunterschreiben der MauerObj.Properties als Defaults in User-Settings
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function savePropertiesAsDefaults() As Boolean
            ' False only if writing or saving the settings throws; values are copied without any
            ' range check.
            Dim RetVal As Boolean = True
            Try
                My.Settings.HMapSig_MauerCalcType = pCalcType
                ' This instance version reads the public SigDist and SigDist2 properties, while
                ' the shared overload below reads the private fields of the object passed in.
                My.Settings.HMapSig_MauerDist = SigDist
                My.Settings.HMapSig_MauerDist2 = SigDist2
                My.Settings.Save()
            Catch ex As Exception
                RetVal = False
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' Save MauerSig-Default-Properties in User-Settings
        ''' </summary>
        ''' <param name="MauerObj"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function savePropertiesAsDefaults(ByRef MauerObj As HMapObjects.HMapSigMauer) As Boolean
            ' Same settings keys as the instance version, so either call sets the defaults that
            ' the next createSig picks up through getDefaults.
            Dim RetVal As Boolean = True
            Try
                My.Settings.HMapSig_MauerCalcType = MauerObj.pCalcType
                My.Settings.HMapSig_MauerDist = MauerObj.pSigDist
                My.Settings.HMapSig_MauerDist2 = MauerObj.pSigDist2
                My.Settings.Save()
            Catch ex As Exception
                RetVal = False
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' Laden der po-Properties für die Mauer aus den User-Settings
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getDefaults() As Boolean
            ' Always returns True, so the getDefaults check in createSig never blocks creation;
            ' the values come straight from the settings without checks.
            pCalcType = My.Settings.HMapSig_MauerCalcType
            pSigDist = My.Settings.HMapSig_MauerDist
            pSigDist2 = My.Settings.HMapSig_MauerDist2
            Return True
        End Function


    End Class

    '''----------------------------------- HMapSigTreppe
    ''' <summary>
    ''' Klasse für Sig-Objekt "Treppe", Parent: HMapSigBase
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class HMapSigTreppe
    Inherits HMapObjects.HMapSigBase

        ''' <summary>
        ''' distance between Bezugslinie and parallel lines
        ''' </summary>
        ''' <remarks></remarks>
        <Browsable(True),
         Category("HMapSig-Treppe"),
         Description("Abstand zwischen den Stufenlinien"),
         DefaultValue(0.6),
         DisplayName("Abstand Stufenlinien")>
        Public Property Dist() As Double
            Get
                Return pDist
            End Get
            Set(value As Double)
                ' Zero or negative values are refused with a message box and the previous distance
                ' is kept, so pDist stays positive as long as it is set only through this
                ' property.
                If value <= 0 Then
                    MsgBox("Wert unzulässig, muss > 0 sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                Else
                    pDist = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Darstellungstyp (Winkel) des Treppenverlaufs
        ''' </summary>
        ''' <remarks></remarks>
        <Browsable(True),
         Category("HMapSig-Treppe"),
         Description("Darstellungstyp (Winkel) des Treppenverlaufs" & vbCrLf &
                     "Vektor Start- und Endpunkt der ersten Kante bestimmen Richtung" & vbCrLf &
                     "Vektor Start- und Endpunkt der zweiten Kante bestimmen Richtung" & vbCrLf &
                     "Vektor Mitte zwischen den beiden Startpunkten und Mitte zwischen den beiden Endpunkten"),
         DefaultValue(0),
         DisplayName("Verlauf/Richtung Stufen")>
        Public Property CalcType() As Integer
            Get
                Return pCalcType
            End Get
            Set(value As Integer)
                ' No validation here; as in the wall code, a value outside the handled cases falls
                ' through to the default behaviour of whatever code reads it.
                pCalcType = value
            End Set
        End Property

#Region "new Types"
        Public Sub New(ByRef ParentClassType As Type)
            MyBase.New(ParentClassType)
            ' Sets the same 0.6 as the DefaultValue attribute, so the property grid shows the
            ' initial value as the default.
            pDist = 0.6
        End Sub

#End Region

        ''' <summary>
        ''' Freigabe aller verwendeten zus. Objekte (interrupt- und sicherer)
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub myFinalize()
            ' Adds nothing of its own; all cleanup is done by the base class.
            MyBase.myFinalize()
        End Sub

        Public Function getCacheData(ByRef TrAct As TeighaDb.Transaction, ByRef AcadDoc As BrxApp.Document, ReInit As Boolean) As Boolean
            Dim RetVal As Boolean = False
            ' getAllGeom must succeed first; after that the code reads pSigLines.Item(0), so it
            ' expects at least one signature entity.
            If getAllGeom(TrAct, AcadDoc, ReInit) Then
                Dim LineObj As TeighaDb.DBObject = TORTERIOAcad.TORTERIOAcTools.getObjectByObjectID(TrAct, pSigLines.Item(0), TeighaDb.OpenMode.ForRead)
                If Not LineObj Is Nothing AndAlso Not LineObj.XData Is Nothing Then
                    Dim actXData() As TeighaDb.TypedValue = LineObj.XData.AsArray
                    For i As Integer = 0 To actXData.GetUpperBound(0)
                        ' Group code 1001 marks the start of an application's XData, so the search
                        ' looks for the block registered as "HMapSig".
                        If actXData(i).TypeCode = 1001 AndAlso
                                                    actXData(i).Value.ToString = "HMapSig" Then
                            Try
                                ' The values are read by fixed position after the app name: the
                                ' entry 3 places on holds CalcType and the entry 4 places on holds
                                ' the stair distance.
                                pCalcType = actXData(i + 3).Value
                                ' Val only understands a dot as decimal separator, so a stored
                                ' "0,6" is first turned into "0.6" and parsed as 0.6 rather than
                                ' 0.
                                pDist = Val(actXData(i + 4).Value.ToString.Replace(",", "."))
                                RetVal = True
                            Catch ex As Exception

                                ' A short or unconvertible XData block ends up here; the message
                                ' names the signature key and the entity handle, and the search
                                ' goes on in case a later "HMapSig" block is readable.
                                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Daten der Signatur nicht konsistent, Detailinformation Abrufen wurde abgebrochen (SignaturID: '" &
                                    Key & "', Element-Handle: '" &
                                    Hex(pSigLines.Item(0).Handle.Value) & "')", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Excla, False, Nothing)
                                Continue For
                            End Try
                            ' Only the first readable "HMapSig" block is used.
                            Exit For
                        End If
                    Next
                End If
            End If
            ' False when the geometry could not be loaded, the entity has no XData, or no
            ' "HMapSig" block could be read.
            Return RetVal
        End Function

    End Class

End Class
