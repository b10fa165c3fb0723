' Draws the fence signature along a border curve and stores or loads its default settings.
' createSigLines first removes the old signature through deleteSigLines. It then samples the
' border curve at a spacing of pSigDist, draws a short stroke of length pSigDist2 at each sample
' point, and packs the strokes into a block definition placed through one block reference in model
' space. It does this once per scale factor. The IDs of the references are collected in pSigLines.
' savePropertiesAsDefaults writes the calculation type and both distances to My.Settings, and
' getDefaults copies them back into the fields.
Imports TORTERIO.TORTERIOAcadConn
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Math

Partial Public Class HMapObjects

    Partial Public Class HMapSigZaun
        Inherits HMapSigBase


        ''' <summary>
        ''' Returns True only if at least one block reference was recorded in pSigLines. A missing
        ''' border curve or a failed deletion leaves the result False and draws nothing.
        ''' </summary>
        Private Function createSigLines(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean
            createSigLines = False
            If Not pBorderObjID1.IsValid Then Exit Function
            ' The old signature is removed before anything new is drawn, so a second call does not
            ' stack duplicate strokes.
            If Not deleteSigLines(TrAct, AcadDoc) Then Exit Function


            If My.Settings.HMapDebugOutput Then AcSendMessage(String.Concat(vbCr, "Regen HMapObj: ", Me.Key), False, False, True)

            ' The collection is recreated so that, after this call, it holds only the references
            ' made in this run.
            If pSigLines IsNot Nothing Then pSigLines.Dispose() : pSigLines = Nothing
            pSigLines = New ObjectIdCollection

            Dim aBlock As BlockTableRecord = Nothing
            Dim InsrtPnt As Point3d
            Dim SubVector As Vector3d = Nothing
            'Generate 2 Distances derived from Sig Style (X=1 and X=100) : the Distances as BlockDistances
            Dim SigScaling() As Double = {HMapDWGMassstab / 1000}
            ' Without annotative scaling there is one pass with the factor HMapDWGMassstab / 1000;
            ' for example, 500 gives 0.5. With annotative scaling there is one pass per scale from
            ' the list, and each pass makes its own block and reference.
            If Not F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                'no AnnoScale active: SigDist is set as Length-Scale (1:100) in HMapObjects.HMapAnnoLineScale.SynchToCurrentConfig()
                '==> no scaling of Distances necessary
            Else
                'is set as Model-Length: 
                '==>Distances have to be Scaled with each PSCALE-Factor from ScaleList
                SigScaling = F_HMapScaleListEdit.getAnnoScales_asValueArray(AcadDoc.Database).ToArray
            End If
            For Each aSigScale As Double In SigScaling
                'create curve
                Dim ZaunLine As Teigha.Geometry.Point3dCollection = TORTERIOAcTools.CurveToPoints(TrAct, pBorderObjID1, pSigDist * aSigScale, True, False)
                ' A curve that yields no points, or only one, has nothing to draw at this scale,
                ' so the pass is skipped.
                If ZaunLine Is Nothing Then Continue For
                If ZaunLine.Count < 2 Then Continue For
                Dim mSpace As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                Dim OrigCurve As Curve = TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForRead)
                'Layer für SigLines holen
                Dim ZaunLineLayerID As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapSig_ZaunSigLineLayer, My.Settings.HMapSig_ZaunSigLineLayerColor, -1, 0.0, "", True, True, 0)
                'Layer für SigLines Block (immer Layer 0 !!!!!)
                Dim ZaunBlockLayerID As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, "0", 7, -1, 0.0, "", True, True, 0)
                'Festlegung Winkel für Zaunlinien relativ zur Hauptlinie
                Dim ZaunLineAngle As Double = 0
                ' ±22.5 degrees in radians; calculation types 3 and 4 rotate two copies of each
                ' stroke by these angles, which puts the two strokes 45 degrees apart.
                Dim StrichLineAngleA As Double = 22.5 * (PI / 180)
                Dim StrichLineAngleB As Double = -22.5 * (PI / 180)
                ' Types 0 and 3 set the stroke at +90 degrees to the angle CurvePointAngle
                ' returns. All other types use 270 degrees, the opposite side.
                Select Case pCalcType
                    Case 0, 3
                        ZaunLineAngle = PI / 2
                    Case Else
                        ZaunLineAngle = PI / 2 * 3
                End Select
                For I = 0 To ZaunLine.Count - 1
                    Dim StationsLineAngle As Double = TORTERIOAcTools.CurvePointAngle(OrigCurve, ZaunLine(I)) + ZaunLineAngle
                    ' The stroke starts on the sample point and runs pSigDist2 × scale in the
                    ' computed direction; for example, 2 × 0.5 gives a 1-unit stroke.
                    Dim ZaunSigLine As Line = New Line(ZaunLine(I), TORTERIOAcTools.getPolarPoint(ZaunLine(I), pSigDist2 * aSigScale, StationsLineAngle))
                    If ZaunSigLine IsNot Nothing Then
                        'if RefBlock not created: create it an create reference
                        If aBlock Is Nothing Then
                            ' The block is made lazily on the first stroke of each pass. Its name
                            ' is built from the curve handle in hex and the current scale, so each
                            ' curve and scale gets its own definition.
                            Dim newZaunBlockName As String = HMapObjects.HMapSigBase.CreateBlockName("HMapZaun", Hex(OrigCurve.Handle.Value), aSigScale)
                            'create Block referenced by BlockRef
                            aBlock = HMapSigBase.createBlockDef(TrAct, AcadDoc.Database, newZaunBlockName, AcadDoc.Database.Insunits, Nothing, True) 'Blockdefinition holen/anlegen
                            'create Block-Reference mit neuer Blockdef
                            Dim ZaunSigRef As Teigha.DatabaseServices.BlockReference = Nothing
                            ' The first stroke's start point becomes the insertion point, and
                            ' SubVector later shifts every stroke into block-local coordinates
                            ' relative to it.
                            InsrtPnt = ZaunSigLine.StartPoint
                            SubVector = ZaunSigLine.StartPoint.GetAsVector
                            ZaunSigRef = New Teigha.DatabaseServices.BlockReference(InsrtPnt, aBlock.ObjectId)
                            If ZaunLineLayerID.IsValid Then ZaunSigRef.LayerId = ZaunLineLayerID
                            ' The reference is appended to model space before
                            ' AddNewlyCreatedDBObject, which is the order the transaction needs to
                            ' take ownership of a new object.
                            pSigLines.Add(mSpace.AppendEntity(ZaunSigRef))
                            TrAct.AddNewlyCreatedDBObject(ZaunSigRef, True)
                            'For AnnoScale: Add new BlockRef-ObjectID to ScaleList
                            If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then F_HMapScaleListEdit.updateSymbAnnoScalable_Single(TrAct, ZaunSigRef, aSigScale)
                        End If
                        'Add current Sig-Obj to BlockDef
                        ZaunSigLine.TransformBy(Matrix3d.Displacement(SubVector.Negate))
                        ' The shift to the origin happens first, so scaling about the origin here
                        ' scales about the insertion point. At a scale of 0.5, the factor 1 / 0.5
                        ' = 2 turns a 1-unit stroke into 2 units inside the block.
                        If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then ZaunSigLine.TransformBy(Matrix3d.Scaling(1 / aSigScale, Point3d.Origin))
                        ' Strokes inside the block sit on layer "0", so they are shown on the
                        ' layer of the reference, which is the sig line layer.
                        ZaunSigLine.LayerId = ZaunBlockLayerID
                        ' The block is upgraded to write mode once; on later strokes it is already
                        ' writable, so the upgrade is skipped.
                        If Not aBlock.IsWriteEnabled Then aBlock.UpgradeOpen()
                        ' Types 3 and 4 replace the single stroke with a pair that fans out from
                        ' the same start point: the clone is rotated -22.5 degrees and the
                        ' original +22.5 degrees.
                        If pCalcType = 3 Or pCalcType = 4 Then
                            Dim ZaunSigLine_cloned As Line = ZaunSigLine.Clone
                            ZaunSigLine_cloned.TransformBy(Matrix3d.Rotation(StrichLineAngleB, Vector3d.ZAxis, ZaunSigLine.StartPoint)) 'rotate second line
                            ZaunSigLine.TransformBy(Matrix3d.Rotation(StrichLineAngleA, Vector3d.ZAxis, ZaunSigLine.StartPoint)) 'rotate first line
                            aBlock.AppendEntity(ZaunSigLine)
                            TrAct.AddNewlyCreatedDBObject(ZaunSigLine, True)
                            aBlock.AppendEntity(ZaunSigLine_cloned)
                            TrAct.AddNewlyCreatedDBObject(ZaunSigLine_cloned, True)
                        Else
                            aBlock.AppendEntity(ZaunSigLine)
                            TrAct.AddNewlyCreatedDBObject(ZaunSigLine, True)
                        End If
                    End If
                    ' For type 2 the direction turns by 180 degrees after each point, so the
                    ' strokes alternate sides: 270°, then 90° (3π/2 + π ≡ π/2), then 270° again.
                    If pCalcType = 2 Then
                        'zwanzig_01 SA_Sigline auf Kante: perp-Linie wird erst aus nächstem grund. Achsen-Parameter in HMapObj-Prop  generatet, nicht aus Kurve, auf welcher die Line liegt
                        'lines are drawn in Modelspace, Curve can be in Paperspace in a scaled layoutvp
                        ZaunLineAngle = ZaunLineAngle + PI
                    End If
                Next
                ' pSigLines keeps growing across passes, so once a reference has been added, the
                ' result stays True.
                createSigLines = Not (pSigLines Is Nothing) AndAlso pSigLines.Count > 0
                ' Clearing the block makes the next scale pass create a new definition instead of
                ' appending to this one.
                aBlock = Nothing
            Next

            If My.Settings.HMapDebugOutput Then AcSendMessage(" finished", True, False, True)
        End Function

        Public Function savePropertiesAsDefaults() As Boolean
            ' Starts as True; any exception while the values are assigned or saved turns the
            ' result into False instead of being passed on.
            savePropertiesAsDefaults = True
            Try
                With My.Settings
                    .HMapSig_ZaunCalcType = pCalcType
                    .HMapSig_ZaunDist = pSigDist
                    .HMapSig_ZaunDist2 = pSigDist2
                    .Save()
                End With
            Catch ex As Exception
                savePropertiesAsDefaults = False
            End Try
        End Function
        ''' <summary>
        ''' Shared variant that saves the given object's fields. It can read the private fields
        ''' because it is declared inside the same class.
        ''' </summary>
        Public Shared Function savePropertiesAsDefaults(ByRef ZaunObj As HMapSigZaun) As Boolean
            savePropertiesAsDefaults = True
            Try
                With My.Settings
                    .HMapSig_ZaunCalcType = ZaunObj.pCalcType
                    .HMapSig_ZaunDist = ZaunObj.pSigDist
                    .HMapSig_ZaunDist2 = ZaunObj.pSigDist2
                    .Save()
                End With
            Catch ex As Exception
                savePropertiesAsDefaults = False
            End Try
        End Function

        ''' <summary>
        ''' Copies the saved calculation type and both distances into the fields without any range
        ''' check. The new values take effect the next time createSigLines runs.
        ''' </summary>
        Public Function getDefaults() As Boolean
            With My.Settings
                pCalcType = .HMapSig_ZaunCalcType
                pSigDist = .HMapSig_ZaunDist
                pSigDist2 = .HMapSig_ZaunDist2
            End With
            getDefaults = True
        End Function

    End Class
End Class
