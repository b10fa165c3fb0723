' Builds the Treppe signature between two border curves, and stores and loads its calculation type
' and spacing as user defaults. createSigLines flattens both borders onto pPlaneXY and picks a
' baseline. It steps along that baseline at pDist and extends a short perpendicular at each step
' until it meets both borders. The resulting segments are packed into one block definition,
' inserted once in model space, whose reference id becomes the sole entry in pSigLines.
' savePropertiesAsDefaults and getDefaults move pCalcType and pDist between the object and
' My.Settings, so values saved once can be loaded into later objects.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.HMap.HMapObjects.HMapSigBase
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools

Partial Public Class HMapObjects

    Partial Class HMapSigTreppe
        Inherits HMapSigBase

        '************************************************************************************************************************************************
#Region " Members "
        '************************************************************************************************************************************************

        '************************************************************************************************************************************************
#End Region
#Region " Properties "
        '************************************************************************************************************************************************


        '************************************************************************************************************************************************
#End Region
#Region " Constructor, Destructor "
        '************************************************************************************************************************************************


        '************************************************************************************************************************************************
#End Region
#Region " Methods "
        '************************************************************************************************************************************************


        Private Function createSigLines(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean
            ' Stays False unless both border ids are valid, deleteSigLines succeeds and at least
            ' one segment reaches both borders.
            createSigLines = False
            If pBorderObjID1.IsValid AndAlso pBorderObjID2.IsValid AndAlso deleteSigLines(TrAct, AcadDoc) Then
                If My.Settings.HMapDebugOutput Then TORTERIOAcConn.AcSendMessage(vbCr & "Regen HMapObj: " & Key, False, False, True)
                ' The previous id collection is disposed and replaced, so after this call
                ' pSigLines holds only ids created below.
                If pSigLines IsNot Nothing Then pSigLines.Dispose() : pSigLines = Nothing
                pSigLines = New ObjectIdCollection

                '-----evaluate points--------------------------------------
                Dim Curve1 As Autodesk.AutoCAD.DatabaseServices.Curve
                Dim Curve2 As Autodesk.AutoCAD.DatabaseServices.Curve
                Dim BorderP1Start As New Autodesk.AutoCAD.Geometry.Point3d
                Dim BorderP1End As New Autodesk.AutoCAD.Geometry.Point3d
                Dim BorderP2Start As New Autodesk.AutoCAD.Geometry.Point3d
                Dim BorderP2End As New Autodesk.AutoCAD.Geometry.Point3d
                Dim BorderPMidStart As New Autodesk.AutoCAD.Geometry.Point3d
                Dim BorderPMidEnd As New Autodesk.AutoCAD.Geometry.Point3d
                Dim BorderPStart As New Autodesk.AutoCAD.Geometry.Point3d
                Dim BorderPEnd As New Autodesk.AutoCAD.Geometry.Point3d

                Dim SigLines As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection
                Dim DistBorderP1 As Double
                Dim DistStartEnd As Double
                Dim SigSegCount As Double
                Dim BorderAngle As Double
                Dim SigLineMin As Double
                Dim SigLineStartP As New Autodesk.AutoCAD.Geometry.Point3d
                Dim SigLineEndP As Autodesk.AutoCAD.Geometry.Point3d
                Dim SigLine As Autodesk.AutoCAD.DatabaseServices.Line
                Dim SigBlockRef As Autodesk.AutoCAD.DatabaseServices.BlockReference
                Dim SigBlockDef As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = Nothing
                Dim SigBlockDefOffsetVector As Autodesk.AutoCAD.Geometry.Vector3d
                Dim CollInters As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection

                ' Both borders are projected onto pPlaneXY as new in-memory curves, so every
                ' distance, angle and intersection below is planar; these copies are disposed at
                ' the end.
                Curve1 = CType(TrAct.GetObject(Me.pBorderObjID1, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Curve).GetOrthoProjectedCurve(pPlaneXY)
                Curve2 = CType(TrAct.GetObject(Me.pBorderObjID2, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Curve).GetOrthoProjectedCurve(pPlaneXY)
                BorderP1Start = Curve1.StartPoint
                BorderP1End = Curve1.EndPoint
                BorderP2Start = Curve2.StartPoint
                BorderP2End = Curve2.EndPoint
                ' Curve2 is turned to run the same way as Curve1: if its start lies farther from
                ' Curve1's start than its end does, the ends are swapped, so start pairs with
                ' start in the midline.
                If BorderP1Start.DistanceTo(BorderP2Start) > BorderP1Start.DistanceTo(BorderP2End) Then BorderP2Start = Curve2.EndPoint : BorderP2End = Curve2.StartPoint

                'Mittellinie berechnen
                BorderPMidStart = New Autodesk.AutoCAD.Geometry.Point3d((BorderP1Start.X + BorderP2Start.X) / 2, (BorderP1Start.Y + BorderP2Start.Y) / 2, 0)
                ' Each midline end is the average of a paired end of both borders with Z forced to
                ' 0, so it relies on the orientation step above.
                BorderPMidEnd = New Autodesk.AutoCAD.Geometry.Point3d((BorderP1End.X + BorderP2End.X) / 2, (BorderP1End.Y + BorderP2End.Y) / 2, 0)

                ' pCalcType chooses the baseline the steps are measured along: 0 the first border,
                ' 1 the second, 2 the midline; any other value leaves both points at the origin.
                Select Case pCalcType
                    Case 0 : BorderPStart = BorderP1Start : BorderPEnd = BorderP1End
                    Case 1 : BorderPStart = BorderP2Start : BorderPEnd = BorderP2End
                    Case 2 : BorderPStart = BorderPMidStart : BorderPEnd = BorderPMidEnd
                End Select

                '-----create sigLines ------------------------------------------------------------------------------
                SigLines = New DBObjectCollection
                DistBorderP1 = pDist
                DistStartEnd = BorderPStart.DistanceTo(BorderPEnd)
                ' SigSegCount holds the remainder of the baseline length over the spacing, and
                ' half of it becomes the first offset so the leftover is split evenly between both
                ' ends. Example: length 10 and pDist 3 give remainder 1 and steps at 0.5, 3.5, 6.5
                ' and 9.5, leaving 0.5 at each end.
                SigSegCount = DistStartEnd Mod DistBorderP1
                ' Baseline direction in pPlaneXY; steps go along it and each tick is turned a
                ' quarter turn from it.
                BorderAngle = BorderPStart.GetVectorTo(BorderPEnd).AngleOnPlane(pPlaneXY)
                SigLineMin = SigSegCount / 2
                For SigLineStartSeg As Double = SigLineMin To DistStartEnd Step pDist
                    SigLineStartP = getPolarPoint(BorderPStart, SigLineStartSeg, BorderAngle)
                    ' The tick is only 0.1 long because its length does not matter: the
                    ' intersection below extends it to full width.
                    SigLineEndP = getPolarPoint(SigLineStartP, 0.1, BorderAngle + Math.PI / 2)
                    SigLine = New Line(SigLineStartP, SigLineEndP)
                    SigLines.Add(SigLine)
                Next
                CollInters = New DBObjectCollection
                If SigLines.Count > 0 Then
                    For Each SigLine In SigLines
                        Dim InterSecPts1 As Point3dCollection = New Point3dCollection()
                        ' Intersect.ExtendThis treats the short tick as an unbounded line, so it
                        ' finds where that line crosses each border even far from the tick itself.
                        SigLine.IntersectWith(Curve1, Intersect.ExtendThis, InterSecPts1, IntPtr.Zero, IntPtr.Zero)
                        Dim InterSecPts2 As Point3dCollection = New Point3dCollection()
                        SigLine.IntersectWith(Curve2, Intersect.ExtendThis, InterSecPts2, IntPtr.Zero, IntPtr.Zero)
                        ' Ticks whose line misses either border are dropped, so fewer segments
                        ' than steps can result.
                        If InterSecPts1.Count > 0 AndAlso InterSecPts2.Count > 0 Then
                            Dim maxDistP1 As Point3d = InterSecPts1(0)
                            Dim maxDistP2 As Point3d = InterSecPts2(0)
                            ' With several crossings, the point on the first border farthest from
                            ' the first crossing on the second border is kept, then the point on
                            ' the second border farthest from that point, giving the longest span
                            ' across.
                            For i As Integer = 1 To InterSecPts1.Count - 1
                                If maxDistP2.DistanceTo(maxDistP1) < maxDistP2.DistanceTo(InterSecPts1(i)) Then
                                    maxDistP1 = InterSecPts1(i)
                                End If
                            Next
                            For i As Integer = 1 To InterSecPts2.Count - 1
                                If maxDistP1.DistanceTo(maxDistP2) < maxDistP1.DistanceTo(InterSecPts2(i)) Then
                                    maxDistP2 = InterSecPts2(i)
                                End If
                            Next
                            CollInters.Add(New Line(maxDistP1, maxDistP2))
                        End If
                        ' The temporary tick was never added to the database, so it is disposed
                        ' here.
                        SigLine.Dispose()
                    Next
                End If
                If CollInters.Count > 0 Then
                    Dim MS As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                    ' The signature layer and its colour come from settings; layer 0 is used for
                    ' the entities inside the block, so they display with the layer of the block
                    ' reference.
                    Dim SigLineLayer As ObjectId = createLayer(TrAct, AcadDoc.Database, My.Settings.HMapSig_TreppeSigLineLayer, My.Settings.HMapSig_TreppeSigLineLayerColor, -1, 0.0, "", True, True, 0)
                    Dim DefaultLayer As ObjectId = createLayer(TrAct, AcadDoc.Database, "0", 7, -1, 0.0, "", True, True, 0)
                    For Each tmpsiglineelem As Line In CollInters
                        ' On the first segment a block definition named from Curve1's handle is
                        ' created and one reference is inserted at that segment's start on the
                        ' signature layer; its id is the only one stored in pSigLines.
                        If SigBlockDef Is Nothing Then
                            SigBlockDef = createBlockDef(TrAct, AcadDoc.Database, CreateBlockName("HMapTreppe", Hex(Curve1.Handle.Value), 0.0), AcadDoc.Database.Insunits, Nothing, True)
                            SigLineStartP = tmpsiglineelem.StartPoint
                            ' The first start point becomes the block's origin; every segment is
                            ' moved by its negative below, so the reference placed there shows
                            ' them at their world positions. Example: with first start (100,50), a
                            ' segment (103,50)-(103,60) is stored as (3,0)-(3,10).
                            SigBlockDefOffsetVector = tmpsiglineelem.StartPoint.GetAsVector()
                            SigBlockRef = New BlockReference(SigLineStartP, SigBlockDef.ObjectId)
                            If SigLineLayer.IsValid Then SigBlockRef.LayerId = SigLineLayer
                            pSigLines.Add(MS.AppendEntity(SigBlockRef))
                            TrAct.AddNewlyCreatedDBObject(SigBlockRef, True)
                        End If
                        ' The definition may come back open for read, and appending entities to it
                        ' needs write access.
                        If Not SigBlockDef.IsWriteEnabled Then SigBlockDef.UpgradeOpen()

                        tmpsiglineelem.TransformBy(Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(SigBlockDefOffsetVector.Negate))
                        tmpsiglineelem.LayerId = DefaultLayer
                        SigBlockDef.AppendEntity(tmpsiglineelem)
                        TrAct.AddNewlyCreatedDBObject(tmpsiglineelem, True)
                    Next
                    ' Reached only when at least one segment went into the block.
                    createSigLines = True
                End If
                ' The projected copies are not database-resident, so they are released here.
                Curve1.Dispose()
                Curve2.Dispose()
                If My.Settings.HMapDebugOutput Then TORTERIOAcConn.AcSendMessage(" finished", True, False, True)
            End If

        End Function

        ''' <summary>
        ''' Writes pCalcType and pDist to the user settings and persists them; an exception while
        ''' saving returns False instead of propagating.
        ''' </summary>
        Public Function savePropertiesAsDefaults() As Boolean

            savePropertiesAsDefaults = True
            Try
                My.Settings.HMapSig_TreppeType = Me.pCalcType
                My.Settings.HMapSig_TreppeDist = Me.pDist
                My.Settings.Save()
            Catch ex As Exception
                savePropertiesAsDefaults = False
            End Try

        End Function

        ''' <summary>
        ''' Shared form of the method above for a given object, with the same settings written and
        ''' the same False on exception.
        ''' </summary>
        Public Shared Function savePropertiesAsDefaults(ByRef TreppeObj As HMapSigTreppe) As Boolean

            savePropertiesAsDefaults = True
            Try
                My.Settings.HMapSig_TreppeType = TreppeObj.pCalcType
                My.Settings.HMapSig_TreppeDist = TreppeObj.pDist
                My.Settings.Save()
            Catch ex As Exception
                savePropertiesAsDefaults = False
            End Try

        End Function

        ''' <summary>
        ''' Loads pCalcType and pDist from the settings without any range check and always returns
        ''' True.
        ''' </summary>
        Public Function getDefaults() As Boolean

            Me.pCalcType = My.Settings.HMapSig_TreppeType
            Me.pDist = My.Settings.HMapSig_TreppeDist
            getDefaults = True

        End Function

        '************************************************************************************************************************************************
#End Region
    End Class

End Class
