' Saves the Boesch signature settings as user defaults, loads them back, and builds the signature
' geometry between two border curves. createSigLines samples the first border at the signature
' spacing for each active scale. It works out on which side the second border lies, then draws
' lines from the samples toward it using one of three calculation types. Lines that reach the
' second border are trimmed or flipped by the length type and alternate between long and short.
' They are gathered into one block definition per scale, and the single model-space reference to
' each definition is recorded in pSigLines.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports BricscadDb

Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn

Partial Public Class HMapObjects
    Partial Public Class HMapSigBoesch
        Inherits HMapSigBase

        ''' <summary>
        ''' Writes the current property values to the application settings and persists them; any
        ''' exception from an assignment or from Save yields False instead of propagating.
        ''' </summary>
        Public Function savePropertiesAsDefaults() As Boolean
            savePropertiesAsDefaults = True
            Try
                My.Settings.HMapSig_BoeschCalcType = CalcType
                My.Settings.HMapSig_BoeschDist = SigDist
                My.Settings.HMapSig_BoeschDistLong = SigLenLong
                My.Settings.HMapSig_BoeschDistShort = SigLenShort
                My.Settings.HMapSig_BoeschStep = SigStep
                My.Settings.HMapSig_BoeschLenType = SigLenType
                My.Settings.Save()
            Catch ex As Exception
                savePropertiesAsDefaults = False
            End Try
        End Function

        ''' <summary>
        ''' Shared variant that reads the given object's backing fields directly rather than its
        ''' properties, so the stored values are the fields exactly as they stand.
        ''' </summary>
        Public Shared Function savePropertiesAsDefaults(ByRef BoeschObj As HMapSigBoesch) As Boolean
            savePropertiesAsDefaults = True
            Try
                My.Settings.HMapSig_BoeschCalcType = BoeschObj.pCalcType
                My.Settings.HMapSig_BoeschDist = BoeschObj.pSigDist
                My.Settings.HMapSig_BoeschDistLong = BoeschObj.pSigLenLong
                My.Settings.HMapSig_BoeschDistShort = BoeschObj.pSigLenShort
                My.Settings.HMapSig_BoeschStep = BoeschObj.pStep
                My.Settings.HMapSig_BoeschLenType = BoeschObj.pLenType
                My.Settings.Save()
            Catch ex As Exception
                savePropertiesAsDefaults = False
            End Try
        End Function

        ''' <summary>
        ''' Loads the saved defaults straight into the backing fields, bypassing any checks in the
        ''' property setters; it always reports True.
        ''' </summary>
        Public Function getDefaults() As Boolean
            Me.pSigDist = My.Settings.HMapSig_BoeschDist
            Me.pSigLenLong = My.Settings.HMapSig_BoeschDistLong
            Me.pSigLenShort = My.Settings.HMapSig_BoeschDistShort
            Me.pCalcType = My.Settings.HMapSig_BoeschCalcType
            Me.pStep = My.Settings.HMapSig_BoeschStep
            Me.pLenType = My.Settings.HMapSig_BoeschLenType
            Return True
        End Function

        ''' <summary>
        ''' Rebuilds the signature: returns False when either border id is invalid or the old lines
        ''' cannot be deleted, otherwise True once any scale pass has added a block reference to
        ''' pSigLines.
        ''' </summary>
        Private Function createSigLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            createSigLines = False
            Dim BtrAct_HMapSignature As BlockTableRecord
            Dim Pt_SigBase As Point3d
            Dim V3D_BaseOffset As Vector3d
            If Not pBorderObjID1.IsValid OrElse Not pBorderObjID2.IsValid Then Exit Function
            If Not deleteSigLines(TrAct, AcadDoc) Then Exit Function
            If My.Settings.HMapDebugOutput Then AcSendMessage(vbCr & "Regen HMapObj: " & Key, False, False, True)
            ' The old collection is disposed and replaced so that pSigLines holds only the
            ' references created in this call, accumulated over all scale passes.
            If Not pSigLines Is Nothing Then
                pSigLines.Dispose()
                pSigLines = Nothing
            End If
            pSigLines = New ObjectIdCollection

            Dim SigLine As Line
            BtrAct_HMapSignature = Nothing

            Dim ScaleAnno As Double()
            ' Without annotative scaling a single pass runs at the drawing scale divided by 1000;
            ' with it, one pass runs for each annotation scale of the database.
            ScaleAnno = {AppGlobal.HMapDWGMassstab / 1000.0}
            If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                ScaleAnno = F_HMapScaleListEdit.getAnnoScales_asValueArray(AcadDoc.Database).ToArray
            End If
            For Each AnnoScale As Double In ScaleAnno
                ' create the group symbol
                Dim PointCol As Point3dCollection = CurveToPoints(TrAct, pBorderObjID1, pSigDist * AnnoScale, True, False)
                Dim PointColOffset As Point3dCollection = Nothing
                ' A scale pass needs at least two sample points on border 1; otherwise it jumps to
                ' NextScale, draws nothing for that scale and leaves the return value as earlier
                ' passes set it.
                If PointCol Is Nothing OrElse PointCol.Count < 2 Then GoTo NextScale
                Dim btrAct_Model As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                Dim CurveBorder1 As Curve = CType(getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForRead), Curve)
                Dim CurveBorder2 As Curve = CType(getObjectByObjectID(TrAct, pBorderObjID2, OpenMode.ForRead), Curve)
                Dim layID_1 As ObjectId = createLayer(TrAct, AcadDoc.Database, My.Settings.HMapSig_BoeschSigLineLayer, My.Settings.HMapSig_BoeschSigLineLayerColor, -1, 0.0, "", True, True, 0)
                Dim layIDDef As ObjectId = createLayer(TrAct, AcadDoc.Database, "0", 7, -1, 0.0, "", True, True, 0)

                Dim SigLineAngle As Double = 0F
                ' Side test: the middle sample (a count of 7 gives index Int(3.5) = 3) is offset
                ' by a tenth of the spacing straight up and straight down, and whichever offset
                ' point is nearer the closest point on border 2 fixes SigLineAngle at 90 or 270
                ' degrees.
                Dim CurvePt As Point3d = PointCol.Item(CInt(Int(PointCol.Count / 2.0)))
                Dim ClosedCurvePt As Point3d = CurveBorder2.GetClosestPointTo(CurvePt, True)
                Dim CurvePt90 As Point3d = getPolarPoint(CurvePt, pSigDist / 10F, Math.PI / 2F)
                Dim CurvePt270 As Point3d = getPolarPoint(CurvePt, pSigDist / 10F, 3F * Math.PI / 2F)
                If ClosedCurvePt.DistanceTo(CurvePt90) < ClosedCurvePt.DistanceTo(CurvePt270) Then
                    SigLineAngle = Math.PI / 2F
                Else
                    SigLineAngle = 3F * Math.PI / 2F
                End If

                Dim Angle1 As Double = 0F
                Dim Angle2 As Double = 0F
                Dim SigLineStep As Double = 0F

                ' bei der Berechnung nach Methode "Winkel" werden die Punkte der zweiten Linie gesucht
                If pCalcType = 1 Then
                    ' create Array of Points for border line 2
                    PointColOffset = CurveToPoints(TrAct, pBorderObjID2, PointCol.Count - 1)

                    ' Pairs the border ends: if border 1's first point is nearer border 2's first
                    ' point than border 1's last point is, first pairs with first and last with
                    ' last, otherwise the ends are crossed; Angle1 and Angle2 are the directions
                    ' across at each end.
                    If PointCol.Item(0).DistanceTo(PointColOffset.Item(0)) < PointCol.Item(PointCol.Count - 1).DistanceTo(PointColOffset.Item(0)) Then
                        Angle1 = getAngle(PointCol.Item(0), PointColOffset.Item(0))
                        Angle2 = getAngle(PointCol.Item(PointCol.Count - 1), PointColOffset.Item(PointColOffset.Count - 1))
                    Else
                        Angle1 = getAngle(PointCol.Item(0), PointColOffset.Item(PointColOffset.Count - 1))
                        Angle2 = getAngle(PointCol.Item(PointCol.Count - 1), PointColOffset.Item(0))
                    End If
                    ' Angle1 is brought into 0..2π and Angle2 is raised until it is not below
                    ' Angle1, so their difference is a non-negative sweep.
                    While Angle1 > 2F * Math.PI
                        Angle1 -= 2F * Math.PI
                    End While
                    While Angle1 < 0F
                        Angle1 += 2F * Math.PI
                    End While
                    While Angle2 > 2F * Math.PI
                        Angle2 -= 2F * Math.PI
                    End While
                    While Angle2 < Angle1
                        Angle2 += 2F * Math.PI
                    End While
                    SigLineStep = Angle2 - Angle1
                    ' A sweep above π is taken the other way round: Angle1 = 10° and Angle2 = 350°
                    ' give 340°, which becomes −20°, while 350° and 10° give 370° − 350° = 20°.
                    ' The sweep is then split over Count − 1 intervals, so the last sample gets
                    ' Angle2.
                    If SigLineStep > Math.PI Then SigLineStep -= 2F * Math.PI
                    SigLineStep = SigLineStep / (PointCol.Count - 1)
                ElseIf pCalcType = 4 Then ' Quer-Winkel
                    PointColOffset = CurveToPoints(TrAct, pBorderObjID2, PointCol.Count - 1)
                    If PointCol.Item(0).DistanceTo(PointColOffset.Item(0)) > PointCol.Item(0).DistanceTo(PointColOffset.Item(PointColOffset.Count - 1)) Then
                        Dim PointColOP As New Point3dCollection
                        For I As Integer = PointColOffset.Count - 1 To 0 Step -1
                            PointColOP.Add(PointColOffset.Item(I))
                        Next
                        PointColOffset = PointColOP
                    End If
                End If

                ' Create Signature subdivision lines  
                Dim FirstHalfFlag As Boolean = True
                ' Drawing runs in groups of three samples. With pStep = 1, samples 0–2 are drawn
                ' and 3–5 are skipped (Step_Count 1). At Step_Count 2 = pStep + 1 the counter
                ' resets to 0, so samples 6–8 are drawn again; pStep = 0 draws every sample.
                Dim Step_Count As Integer = 0
                Dim Line_Count As Integer = 0
                For I As Integer = 0 To PointCol.Count - 1
                    SigLine = Nothing
                    If Step_Count = 0 OrElse pStep = 0 Then
                        ' Create Line using selected Subdivision Method
                        Select Case pCalcType
                            ' The line leaves the sample at the long length, in the direction
                            ' CurvePointAngle gives for border 1 at that point plus SigLineAngle.
                            Case 0 ' Winkel Rechts
                                '----------------------
                                SigLine = New Line(PointCol.Item(I), getPolarPoint(PointCol.Item(I), pSigLenLong * AnnoScale, CurvePointAngle(CurveBorder1, PointCol.Item(I)) + SigLineAngle))

                            Case 1 ' Winkel
                                '--------------
                                SigLine = New Line(PointCol.Item(I), getPolarPoint(PointCol.Item(I), pSigLenLong * AnnoScale, Angle1 + SigLineStep * I))

                            ' Aims at the facing border 2 sample, then sets the line to the long
                            ' length; calc types other than 0, 1 and 4 create no line at all.
                            Case 4 ' Winkel-2
                                '----------
                                SigLine = New Line(PointCol.Item(I), PointColOffset.Item(I))
                                LineSetLength(SigLine, pSigLenLong * AnnoScale)
                        End Select
                    End If
                    Dim PointColView As Point3dCollection = Nothing
                    If Not SigLine Is Nothing Then
                        Dim IsWithin As Boolean
                        ' IsWithin is False only when the maximum Z of both borders' extents is 0,
                        ' and only then is the overload without a Plane used; in both cases only
                        ' the signature line is extended.
                        If CurveBorder1.GeometricExtents.MaxPoint.Z = 0 Then
                            ' flach anpassen
                            IsWithin = CurveBorder2.GeometricExtents.MaxPoint.Z <> 0
                        Else
                            IsWithin = True
                        End If
                        If IsWithin Then
                            PointColView = getIntersectPoints(SigLine, CurveBorder2, Intersect.ExtendThis, New Plane)
                        Else
                            PointColView = getIntersectPoints(SigLine, CurveBorder2, Intersect.ExtendThis)
                        End If
                        If Not PointColView Is Nothing AndAlso PointColView.Count > 0 Then
                            ' is a Intersect Point is found
                            Dim NearestPoint As Point3d
                            ' Of all crossings with border 2, the one closest to the line's start
                            ' is used.
                            NearestPoint = getNearestPointInCollection(SigLine.StartPoint, PointColView)

                            ' The end snaps to the crossing when pLenType is 1 or the crossing is
                            ' nearer than the long length. Otherwise, with pLenType 0, a line
                            ' whose crossing lies in the opposite direction (difference over
                            ' 0.0001 rad) is turned 180° about its start, keeping its length;
                            ' other length types keep the line as computed.
                            If Not (pLenType <> 1 AndAlso SigLine.StartPoint.DistanceTo(NearestPoint) >= pSigLenLong * AnnoScale) Then
                                SigLine.EndPoint = NearestPoint
                            ElseIf pLenType = 0 Then
                                If (Math.Abs(getAngle(SigLine.StartPoint, SigLine.EndPoint) - getAngle(SigLine.StartPoint, NearestPoint))) > 0.0001 Then
                                    SigLine.TransformBy(Matrix3d.Rotation(Math.PI, New Vector3d(0, 0, 1), SigLine.StartPoint))
                                End If
                            End If
                            ' Lines that reached border 2 alternate long and short: every second
                            ' one has its end scaled about the start by pSigLenShort /
                            ' pSigLenLong, so 2 / 4 halves a 4-unit line to 2. The flag restarts
                            ' at long each time the step counter wraps back to 0.
                            If FirstHalfFlag Then
                                FirstHalfFlag = False
                            Else
                                SigLine.EndPoint = SigLine.EndPoint.ScaleBy(pSigLenShort / pSigLenLong, SigLine.StartPoint)
                                FirstHalfFlag = True
                            End If

                        Else
                            ' Lines that never meet border 2 are discarded.
                            SigLine.Dispose()
                            SigLine = Nothing
                        End If
                    End If

                    If Not SigLine Is Nothing Then
                        ' The first kept line of each pass creates that pass's block definition,
                        ' named from border 1's handle and the scale, plus one reference to it at
                        ' that line's start on the signature layer; only this reference id goes
                        ' into pSigLines.
                        If BtrAct_HMapSignature Is Nothing Then
                            ' create block ref
                            BtrAct_HMapSignature = createBlockDef(TrAct, AcadDoc.Database, CreateBlockName("HMapBoesch", Hex(CurveBorder1.Handle.Value), AnnoScale), AcadDoc.Database.Insunits, Nothing, True)

                            Pt_SigBase = SigLine.StartPoint
                            V3D_BaseOffset = SigLine.StartPoint.GetAsVector
                            Dim IBRef As New BlockReference(Pt_SigBase, BtrAct_HMapSignature.ObjectId)
                            If layID_1.IsValid = True Then
                                IBRef.LayerId = layID_1
                            End If
                            pSigLines.Add(btrAct_Model.AppendEntity(IBRef))
                            TrAct.AddNewlyCreatedDBObject(IBRef, True)
                            If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                                F_HMapScaleListEdit.updateSymbAnnoScalable_Single(TrAct, IBRef, AnnoScale)
                            End If
                        End If
                        ' Lines are stored relative to the insertion point, so the reference
                        ' placed at Pt_SigBase puts them back in place.
                        SigLine.TransformBy(Matrix3d.Displacement(V3D_BaseOffset.Negate)) ' Koordinaten nach Origin transformieren

                        If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                            ' With annotative scaling the block content is stored at 1/AnnoScale:
                            ' a long length of 4 drawn at scale 0.5 as 2 units is stored in the
                            ' block as 4 units.
                            SigLine.TransformBy(Matrix3d.Scaling(1F / AnnoScale, Point3d.Origin)) ' reverseAnnoScale
                        End If
                        ' The content goes on layer 0 (colour 7), while the reference itself
                        ' carries the signature layer.
                        SigLine.LayerId = layIDDef
                        ' The block record may be open only for read, so it is upgraded before
                        ' appending.
                        If Not BtrAct_HMapSignature.IsWriteEnabled Then
                            BtrAct_HMapSignature.UpgradeOpen()
                        End If
                        BtrAct_HMapSignature.AppendEntity(SigLine)
                        TrAct.AddNewlyCreatedDBObject(SigLine, True)
                    End If
                    Line_Count += 1
                    If Line_Count = 3 Then
                        If pStep > 0 Then
                            Step_Count += 1
                            If Step_Count Mod (pStep + 1) = 0 Then
                                FirstHalfFlag = True
                                Step_Count = 0
                            End If
                        End If
                        Line_Count = 0
                    End If
                Next

                ' Set after each completed pass; since pSigLines accumulates across passes, the
                ' result is True once any pass has inserted a reference.
                createSigLines = Not pSigLines Is Nothing AndAlso pSigLines.Count > 0
NextScale:
                ' Clearing the block record makes the next scale pass create its own definition.
                BtrAct_HMapSignature = Nothing
            Next

            If My.Settings.HMapDebugOutput Then AcSendMessage(" finished", True, False, True)
        End Function

    End Class
End Class
