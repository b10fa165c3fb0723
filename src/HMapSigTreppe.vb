' Builds a stair hatching between two picked edge curves and records it in the drawing. createSig
' lets the user pick one or two model-space curves, creates the object, loads the spacing and mode
' from the user settings and calls saveCacheData. saveCacheData has createSigLines rebuild the
' lines and then tags both edges and the generated block reference with XData. createSigLines
' flattens both edges and picks a reference chord by pCalcType. It places evenly spaced cross
' lines at angle LineAng + PI/2 along that chord and keeps the segment each one cuts between the
' edges, gathered into one new block. The save and load helpers move pCalcType and pDist between
' the object and the user settings.
Imports System.Linq
Imports System.Math
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools

Partial Public Class HMapObjects

    'Signatur-Objekt für Treppen
    Partial Public Class HMapSigTreppe
        Inherits HMapSigBase

        ''' <summary>
        ''' Returns True without doing anything when either edge ID is invalid. Returns False when
        ''' no line could be built or when an XData write throws.
        ''' </summary>
        Public Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            saveCacheData = True
            If pBorderObjID1.IsValid AndAlso pBorderObjID2.IsValid Then
                'Ref-Linien löschen
                deleteSigLines(TrAct, AcadDoc)

                'Ref-Linien erzeugen
                If createSigLines(TrAct, AcadDoc) Then
                    'Signaturexistenz-Information als XData auf HMap-Linie
                    Dim ValType1(2) As Short
                    Dim ValData1(2) As Object
                    Dim ValType2(6) As Short
                    Dim ValData2(6) As Object
                    Try
                        'Signaturlinie 1
                        ValType1(0) = 1001 : ValData1(0) = Key                    'Anwendungsname
                        ' Border 1 gets a three-entry record under the application name Key: its
                        ' role (Border1) as a 1071 long and the map-line code 1 as a 1070 short.
                        ValType1(1) = 1071 : ValData1(1) = SigEntityType.Border1  '=1001
                        ValType1(2) = 1070 : ValData1(2) = 1                       'Code für MapLinie
                        CType(getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(ValType1, ValData1)

                        'Signaturlinie 2
                        If pBorderObjID2.IsValid Then
                            ' Only index 1 is overwritten, so edge 2 gets the same Key name and
                            ' code 1 with the role Border2.
                            ValType1(1) = 1071 : ValData1(1) = SigEntityType.Border2  '=1002
                            CType(getObjectByObjectID(TrAct, pBorderObjID2, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(ValType1, ValData1)
                        End If

                        'SignaturSubs setzen
                        If Not pSigLines Is Nothing AndAlso pSigLines.Count > 0 Then
                            'Setzen in Erzeugungslinien
                            ValType1(0) = 1001 : ValData1(0) = Key                  'Anwendungsname
                            ' The generated entities get the same layout with role SubEnt and code
                            ' 2, so the last value tells generated entities apart from edges.
                            ValType1(1) = 1071 : ValData1(1) = SigEntityType.SubEnt '=1000
                            ValType1(2) = 1070 : ValData1(2) = 2                    'Code für Erzeugungslinien

                            'Setzen der eigentlichen Signatur-Details auf die Erzeugungslinien
                            ValType2(0) = 1001 : ValData2(0) = "HMapSig"              'Anwendungsname
                            ' The second record is under the fixed name HMapSig: key, a type text,
                            ' pCalcType as a 1070 short, pDist as a 1040 real and two reserved
                            ' shorts. A reader finds the numbers at fixed offsets 3 and 4 after
                            ' the 1001 entry.
                            ValType2(1) = 1000 : ValData2(1) = Key                    'Signatur-Key
                            ValType2(2) = 1000 : ValData2(2) = "HMapMauer"
                            ValType2(3) = 1070 : ValData2(3) = pCalcType              'Rotations-Code
                            ValType2(4) = 1040 : ValData2(4) = pDist                  'Signatur-Abstand
                            ValType2(5) = 1070 : ValData2(5) = 0                      'reserviert (für Rotation)
                            ValType2(6) = 1070 : ValData2(6) = 4                      'reserviert
                            ' pSigLines holds the block reference IDs that createSigLines appended
                            ' to model space, not the lines inside the block, so both records land
                            ' on the insert.
                            For Each SigID As ObjectId In pSigLines
                                CType(getObjectByObjectID(TrAct, SigID, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(ValType1, ValData1)
                                CType(getObjectByObjectID(TrAct, SigID, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(ValType2, ValData2)
                            Next
                        End If

                    Catch ex As Exception
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Schreiben der Signatur-Detailinformation wurde abgebrochen (SignaturID: '" & Key & "')", "TORTERIO.HMap.HMapObjects.HMapSigMauer.saveCacheData", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                        saveCacheData = False
                    End Try
                Else    'createRefLines
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Es konnten keine Signaturlinien generiert werden", "TORTERIO.HMap.HMapObjects.HMapSigMauer.saveCacheData", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                    saveCacheData = False
                End If
            End If
        End Function
        '------------------------------------------------------------------------------------------------------------------------------------
        '- Signatur und benötigte Elemente erzeugen (inkl. Transaction)
        '- Objekt HMapSigTreppe (HMapSig) returnen
        Public Shared Function createSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document, twoK As Boolean) As HMapSigTreppe
            'Returnvariable
            createSig = Nothing

            'Lokale Variablen
            Dim BorderObj1 As Curve = Nothing
            Dim BorderObj2 As Curve = Nothing
            ' Exceptions are reported, and the result stays Nothing.
            Try
                'Start zeichnungsübergreifende Deklarationen (Prototypen)
                Dim ModelSpace As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)

                'Auswahl des Elements (der Treppenkante 1)
                BorderObj1 = selectSingleCurve(TrAct, AcadDoc, vbCr & "Treppenkante 1 wählen: ", OpenMode.ForRead, False)

                ' Comparing OwnerId with the model space ID rejects a missing pick and any curve
                ' owned by another block table record.
                If Not BorderObj1 Is Nothing AndAlso BorderObj1.OwnerId = ModelSpace.ObjectId Then
                    'Auswahl des 2. Elements (der Treppenkante 2)
                    If twoK Then
                        ' When twoK is False this pick is skipped, so BorderObj2 stays Nothing,
                        ' the warning branch below runs and no signature is returned.
                        BorderObj2 = selectSingleCurve(TrAct, AcadDoc, vbCr & "Treppenkante 2 wählen: ", OpenMode.ForRead, False)
                    Else
                    End If
                    If Not BorderObj2 Is Nothing Then
                        ' Comparing handles catches the same curve being picked twice; the stair
                        ' needs two distinct edges.
                        If BorderObj2.Handle.Value = BorderObj1.Handle.Value Then
                            TORTERIOTools.TORTERIOMessaging.MessageAdd("2 Mauerkanten dürfen nicht das gleiche Element sein", "TORTERIO.HMap.HMapObjects.HMapSigMauer.CreateSig", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
                        Else
                            'Ausgangs-Geometrie der Signatur setzen
                            Dim NewSig As HMapSigTreppe = New HMapSigTreppe(BorderObj1.ObjectId, CreateSigKey("HMapTreppe", Hex(BorderObj1.Handle.Value)))
                            ' The key and, later, the block name both derive from edge 1's handle
                            ' in hex. getDefaults loads pCalcType and pDist from the settings and
                            ' always returns True.
                            If Not NewSig Is Nothing AndAlso NewSig.getDefaults Then
                                ' Both IDs must be set before saveCacheData, which skips all work
                                ' unless both are valid.
                                NewSig.pBorderObjID1 = BorderObj1.ObjectId
                                NewSig.pBorderObjID2 = BorderObj2.ObjectId
                                'CacheDaten
                                If NewSig.saveCacheData(TrAct, AcadDoc) Then
                                    ' Only a signature whose lines were built and tagged is
                                    ' returned; otherwise the result stays Nothing.
                                    createSig = NewSig
                                End If
                            End If
                        End If
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine Kante 2 gezeigt oder Element nicht im Modellbereich", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningDialog, False, Nothing)
                    End If
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Kein Treppenkante 1 gezeigt oder Element nicht im Modellbereich", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningDialog, False, Nothing)
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Erzeugen der Signatur wurde abgebrochen", "TORTERIO.HMap.HMapObjects.HMapSigTreppe.CreateSig", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
            End Try
        End Function

        '- Signaturlinien zwischen den beiden Treppenkanten erzeugen -
        Private Function createSigLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            createSigLines = False
            If pBorderObjID1.IsValid AndAlso pBorderObjID2.IsValid Then
                If deleteSigLines(TrAct, AcadDoc) Then
                    If My.Settings.HMapDebugOutput Then TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("" & vbCr & "Regen HMapObj: " & Key, False, False, True)

                    ' The old collection object is disposed and replaced by an empty one, which
                    ' will receive the new block reference ID.
                    If Not pSigLines Is Nothing Then
                        pSigLines.Dispose()
                        pSigLines = Nothing
                    End If
                    pSigLines = New ObjectIdCollection

                    'Variablen deklarieren
                    Dim KoteBlockDef As BlockTableRecord = Nothing
                    ' GetOrthoProjectedCurve returns new curves outside the database, flattened
                    ' onto pPlaneXY, so all later distances and intersections work on the flat
                    ' shapes. Both are disposed at the end.
                    Dim BorderObj1 As Curve = CType(TrAct.GetObject(pBorderObjID1, OpenMode.ForRead), Curve).GetOrthoProjectedCurve(pPlaneXY) ' Check3d
                    Dim BorderObj2 As Curve = CType(TrAct.GetObject(pBorderObjID2, OpenMode.ForRead), Curve).GetOrthoProjectedCurve(pPlaneXY) ' Check3d
                    Dim BorderObj1StartPoint As Point3d = BorderObj1.StartPoint
                    Dim BorderObj1EndPoint As Point3d = BorderObj1.EndPoint
                    Dim BorderObj2StartPoint As Point3d = BorderObj2.StartPoint
                    Dim BorderObj2EndPoint As Point3d = BorderObj2.EndPoint
                    'Die Punkte richtig gerichtew (Start- auf Start- und End- auf Endpunkt berechnen)
                    If BorderObj1StartPoint.DistanceTo(BorderObj2StartPoint) > BorderObj1StartPoint.DistanceTo(BorderObj2EndPoint) Then
                        ' Edge 2's endpoints are swapped locally when its end lies nearer edge 1's
                        ' start. Example: edge 1 runs from (0,0) to (10,0) and edge 2 from (10,3)
                        ' to (0,3); start to start is 10.44 and start to end is 3, so edge 2 is
                        ' treated as (0,3) to (10,3). The curve itself is not reversed.
                        BorderObj2StartPoint = BorderObj2.EndPoint
                        BorderObj2EndPoint = BorderObj2.StartPoint
                    End If
                    ' Midpoints of the paired ends, with Z forced to 0, give the centre chord used
                    ' by mode 2.
                    Dim BorderObjM1Point As Point3d = New Point3d((BorderObj1StartPoint.X + BorderObj2StartPoint.X) / 2, (BorderObj1StartPoint.Y + BorderObj2StartPoint.Y) / 2, 0)
                    Dim BorderObjM2Point As Point3d = New Point3d((BorderObj1EndPoint.X + BorderObj2EndPoint.X) / 2, (BorderObj1EndPoint.Y + BorderObj2EndPoint.Y) / 2, 0)

                    'Die beiden Punkte bestimmen, zwischen welchen Signaturlinien gezogen werden sollen
                    Dim LinePoint1 As Point3d
                    Dim LinePoint2 As Point3d
                    ' pCalcType picks the chord the stations are measured along: 0 for edge 1, 1
                    ' for edge 2, 2 for the centre line. Only end points are used, so a curved
                    ' edge is measured along its straight chord. Any other value leaves both
                    ' points at the default origin.
                    Select Case pCalcType
                        Case 0
                            LinePoint1 = BorderObj1StartPoint
                            LinePoint2 = BorderObj1EndPoint
                        Case 1
                            LinePoint1 = BorderObj2StartPoint
                            LinePoint2 = BorderObj2EndPoint
                        Case 2
                            LinePoint1 = BorderObjM1Point
                            LinePoint2 = BorderObjM2Point
                    End Select

                    'Die theoretischen Linien generieren - zwischen diesen Linien dann die Signaturlinien generieren
                    Dim LineCol As DBObjectCollection = New DBObjectCollection
                    Dim PatternDist As Double = pDist
                    Dim SpaceLen As Double = LinePoint1.DistanceTo(LinePoint2)
                    ' Stations start at half the remainder, so the leftover length is split evenly
                    ' between both ends. Example: SpaceLen 10 and pDist 3 give RestDist 1 and
                    ' stations 0.5, 3.5, 6.5 and 9.5.
                    Dim RestDist As Double = SpaceLen Mod PatternDist
                    Dim LineAng As Double = LinePoint1.GetVectorTo(LinePoint2).AngleOnPlane(pPlaneXY)
                    Dim tmpDist As Double
                    Dim tmpStartPoint As Point3d
                    Dim tmpEndPoint As Point3d

                    For tmpDist = RestDist / 2 To SpaceLen Step pDist
                        tmpStartPoint = getPolarPoint(LinePoint1, tmpDist, LineAng)
                        ' The 0.1 length only fixes a direction. IntersectWith below extends these
                        ' helper lines, so they reach the edges however far apart the edges are.
                        tmpEndPoint = getPolarPoint(tmpStartPoint, 0.1, LineAng + PI / 2)
                        Dim tmpLine As Line = New Line(tmpStartPoint, tmpEndPoint)
                        LineCol.Add(tmpLine)
                    Next
                    'Die tatsächlichen Signaturlinien erzeugen
                    Dim SigLineCol As DBObjectCollection = New DBObjectCollection
                    If LineCol.Count > 0 Then
                        For Each Linie1 As Line In LineCol
                            Dim IntPointCol1 As Point3dCollection = New Point3dCollection
                            ' Intersect.ExtendThis extends only the helper line, not the edge, so
                            ' a station beyond an edge's end gets no hit there.
                            Linie1.IntersectWith(BorderObj1, Intersect.ExtendThis, IntPointCol1, IntPtr.Zero, IntPtr.Zero)
                            Dim IntPointCol2 As Point3dCollection = New Point3dCollection
                            Linie1.IntersectWith(BorderObj2, Intersect.ExtendThis, IntPointCol2, IntPtr.Zero, IntPtr.Zero)
                            If IntPointCol1.Count > 0 AndAlso IntPointCol2.Count > 0 Then
                                Dim IntPoint1 As Point3d = IntPointCol1.Item(0)
                                Dim IntPoint2 As Point3d = IntPointCol2.Item(0)
                                ' With several hits on edge 1, a later hit replaces IntPoint1
                                ' whenever it lies farther from IntPoint2, so the hit kept is the
                                ' one farthest from the first edge-2 hit. Edge 2's hits are then
                                ' resolved the same way against that choice.
                                For ii As Integer = 1 To IntPointCol1.Count - 1
                                    If IntPoint2.DistanceTo(IntPoint1) < IntPoint2.DistanceTo(IntPointCol1.Item(ii)) Then
                                        IntPoint1 = IntPointCol1.Item(ii)
                                    End If
                                Next
                                For ii As Integer = 1 To IntPointCol2.Count - 1
                                    If IntPoint1.DistanceTo(IntPoint2) < IntPoint1.DistanceTo(IntPointCol2.Item(ii)) Then
                                        IntPoint2 = IntPointCol2.Item(ii)
                                    End If
                                Next
                                ' A station needs a hit on both edges; otherwise it produces no
                                ' segment.
                                SigLineCol.Add(New Line(IntPoint1, IntPoint2))
                            End If
                            ' The helper lines never enter the database, so each one is disposed
                            ' here.
                            Linie1.Dispose()
                        Next
                    End If

                    If SigLineCol.Count > 0 Then
                        ' Model space, the layers and the block are only touched when at least one
                        ' segment exists.
                        Dim ModelSpace As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                        Dim SigLineLayer As ObjectId = createLayer(TrAct, AcadDoc.Database, My.Settings.HMapSig_TreppeSigLineLayer, My.Settings.HMapSig_TreppeSigLineLayerColor, -1, 0.0, "", True, True, 0)
                        ' The segments inside the block go on layer 0, so that they take on the
                        ' layer of the reference, which is the signature layer from the settings.
                        Dim HBeleg As ObjectId = createLayer(TrAct, AcadDoc.Database, "0", 7, -1, 0.0, "", True, True, 0)
                        Dim Base As Point3d
                        Dim Offset As Vector3d

                        'SignaturLine zeichnen
                        For Each tmpLine As Line In SigLineCol
                            ' The first segment creates the block definition and its single
                            ' reference. All segments end up in that one block, so each rebuild
                            ' adds exactly one ID to pSigLines.
                            If KoteBlockDef Is Nothing Then
                                'Block-Definition erzeugen ('Unique')
                                KoteBlockDef = createBlockDef(TrAct, AcadDoc.Database, CreateBlockName("HMapTreppe", Hex(BorderObj1.Handle.Value), 0.0), AcadDoc.Database.Insunits, Nothing, True)
                                'Einzufügenden Block festlegen
                                Base = tmpLine.StartPoint
                                ' The first segment's start serves as both insertion point and
                                ' offset. Shifting every segment by -Offset puts that point at the
                                ' block origin, and the reference inserted at Base moves the
                                ' segments back to their world positions.
                                Offset = tmpLine.StartPoint.GetAsVector
                                'Einfügen
                                Dim BlocRef As BlockReference = New BlockReference(Base, KoteBlockDef.ObjectId)
                                If SigLineLayer.IsValid Then BlocRef.LayerId = SigLineLayer
                                pSigLines.Add(ModelSpace.AppendEntity(BlocRef))
                                TrAct.AddNewlyCreatedDBObject(BlocRef, True)
                            End If
                            ' The definition must be write-enabled before AppendEntity, so it is
                            ' upgraded when it is not.
                            If Not KoteBlockDef.IsWriteEnabled Then KoteBlockDef.UpgradeOpen()
                            tmpLine.TransformBy(Matrix3d.Displacement(Offset.Negate))
                            tmpLine.LayerId = HBeleg
                            KoteBlockDef.AppendEntity(tmpLine)
                            TrAct.AddNewlyCreatedDBObject(tmpLine, True)
                        Next
                        ' True only when a block with at least one segment was built; otherwise
                        ' saveCacheData reports that no lines could be generated.
                        createSigLines = True
                    End If
                    BorderObj1.Dispose()
                    BorderObj2.Dispose()
                    If My.Settings.HMapDebugOutput Then TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(" finished", True, False, True)
                End If
            End If
        End Function
        ''' <summary>
        ''' Stores this object's mode and spacing as user defaults for the next createSig. Returns
        ''' False only if writing the settings throws.
        ''' </summary>
        Public Function savePropertiesAsDefaults() As Boolean
            savePropertiesAsDefaults = True
            Try
                'Koordinatentyp
                My.Settings.HMapSig_TreppeType = pCalcType
                'Signaturabstand
                My.Settings.HMapSig_TreppeDist = pDist
                My.Settings.Save()
            Catch ex As Exception
                savePropertiesAsDefaults = False
            End Try
        End Function
        ''' <summary>
        ''' Shared variant doing the same for a given object. A Nothing argument throws inside the
        ''' Try and yields False.
        ''' </summary>
        Public Shared Function savePropertiesAsDefaults(ByRef TreppeObj As HMapSigTreppe) As Boolean
            savePropertiesAsDefaults = True
            Try
                'Koordinatentyp
                My.Settings.HMapSig_TreppeType = TreppeObj.pCalcType
                'Signaturabstand
                My.Settings.HMapSig_TreppeDist = TreppeObj.pDist
                My.Settings.Save()
            Catch ex As Exception
                savePropertiesAsDefaults = False
            End Try
        End Function
        Public Function getDefaults() As Boolean
            ' The values are taken as stored, with no range check.
            getDefaults = True 'Erstmal immer
            pCalcType = My.Settings.HMapSig_TreppeType
            pDist = My.Settings.HMapSig_TreppeDist
        End Function

    End Class

End Class
