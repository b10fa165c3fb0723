' Inserts a symbol drawing, or a DXF file after optional conversion, into the current document by
' building LISP command strings and running them, then adjusts the inserted block reference.
' AcadInsertSimulate checks the file, takes scale and rotation from the symbol catalogue in
' HMapSymbols.HMapBlockInfos and from the current view, switches several system variables so the
' insert runs without dialogs or prompts, issues the command and then restores the variables. For
' a catalogued DWG it passes the newest model space entity to AcadInsertSimulatePostProcess. That
' method corrects rotation, scale and elevation and writes height, point number and code into the
' block's HMapObjects data, each step in its own document lock and transaction.
Imports BricscadDb
Imports BricscadApp
Imports BricscadGe
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcadLisp
Imports TORTERIO.TORTERIODkmTools.DkmTools
Imports Bricscad.EditorInput
Imports TORTERIO.TORTERIOKataster.ISHAFONameset
Imports TORTERIO.HMapSymbols

Partial Public Class AppGlobal
    ''' <summary>
    ''' Returns False for an empty name, an extension other than DWG or DXF, or a DXF conversion
    ''' that is declined or fails. True only means the command was issued: an insert that adds
    ''' nothing to model space leaves the result unchanged. LayerName, when not blank, is created if
    ''' needed and made current before the insert.
    ''' </summary>
    Public Shared Function AcadInsertSimulate(ByVal FileName As String, ByVal DropFromAppFormObj As Boolean, ByVal DropXY As Point3d, Optional ByVal ShowErr As Boolean = False, Optional ByVal LayerName As String = "") As Boolean
        'erfolgreich ausgeführt
        Dim ret As Boolean = True
        ' Holds the DWG file name without folder and extension; it serves as the catalogue key
        ' here and again for torteRioMapKnownBlock after the insert.
        Dim versionstr As String = ""
        'eingelesen
        Dim scale As Double = 1.0
        Dim postrot As Double = 0.0
        'veränderte Sys-Variablen zwischenspeichern
        Dim InsUnitsOld As Integer
        Dim ClayerOld As String
        Dim AttDiaOld As Integer
        Dim AunitsOld As Integer
        Dim AttReqOld As Integer
        Dim LightingUnitsOld As Integer
        Dim FileDiaOld As Integer

        ' Snapshot of the last message ID, so only messages raised during this call are shown at
        ' the end when ShowErr is set.
        Dim MsgIDStart As Long = MessagesLastID(TORTERIOMessaging.MsgTypes.All)
        Dim myCurrentDoc As Bricscad.ApplicationServices.Document = AcadDocHandler.AcadDoc
        ' The lock is held for the whole method and released near the end on both the success and
        ' the failure path.
        Dim mydoclock As Bricscad.ApplicationServices.DocumentLock = myCurrentDoc.LockDocument
        Dim myCurrentDoccom As BricscadApp.IAcadDocument = TORTERIO.TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(myCurrentDoc, False)

        If (Not (FileName) Is Nothing) AndAlso FileName.Length > 0 Then
            If FileName.ToUpper.EndsWith(".DWG") Then
                'DWG-Datei
                versionstr = FileName.Substring(FileName.LastIndexOf("\") + 1)
                If versionstr.ToUpper.EndsWith(".DWG") Then versionstr = versionstr.Substring(0, versionstr.Length - 4)
                'hier entspricht versionstr dem Filenamen, z.B. 'Typ10' für 'Typ10.dwg'
                If HMapSymbols.HMapBlockInfos.Contains("TORTERIOKey_" + versionstr.ToUpper) Then
                    Dim HMapblk2Info As Type2Block = CType(HMapSymbols.HMapBlockInfos("TORTERIOKey_" + versionstr.ToUpper), Type2Block)
                    ' Plan-scale symbols are sized by the drawing scale divided by 1000, e.g.
                    ' HMapDWGMassstab 500 gives 0.5; this is skipped while annotative scaling is
                    ' active, because annotative scales then handle the size.
                    If HMapblk2Info.ScaleToPlanscale > 0 AndAlso Not F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                        scale = HMapDWGMassstab / 1000.0
                    End If
                    ' Program version 1 overrides the scale only for blocks whose full path
                    ' contains a \CARLO\ folder; VT_VZ_MASTSICHT is tested before the VT_VZ_*
                    ' wildcard, which would otherwise catch it.
                    If My.Settings.HMapVerk_UseProgVersion = 1 Then
                        'debug HMapVerk - keine zentrale Festlegung verfügbar
                        If Not My.MySettings.Default.HMapVerk_VZScaleFromMassstab AndAlso HMapblk2Info.BlockFullName.ToUpper Like "*\CARLO\*" Then
                            If HMapblk2Info.BlockName.ToUpper Like "AL_AL_MAST*" Then
                                scale = HMapVerkDB.HMapVerkConfig.ScaleBef * HMapDWGMassstab / 1000.0
                            ElseIf HMapblk2Info.BlockName.ToUpper Like "VT_VZ_MASTSICHT" Then
                                scale = HMapVerkDB.HMapVerkConfig.ScaleBetr * HMapDWGMassstab / 1000.0
                            ElseIf HMapblk2Info.BlockName.ToUpper Like "VT_VZ_*" Then
                                scale = HMapVerkDB.HMapVerkConfig.ScaleVZ * HMapDWGMassstab / 1000.0
                            End If
                        End If
                    ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
                        ' Version 2 uses ScaleVZ as is, without the plan-scale factor, and applies
                        ' it even when annotative scaling is active.
                        If HMapVerkDB2.VerkehrObjFunctions.isVerkehrBlock(HMapblk2Info.BlockName) Then
                            scale = HMapVerkDB2.VerkehrConfig.ScaleVZ
                        End If
                    End If
                    ' Counter-rotates by the view twist and the UCS X direction so the symbol
                    ' appears upright on screen; e.g. VIEWTWIST 0.3 in the world UCS gives -0.3.
                    ' With ANGDIR 1 (clockwise angles) the sign is flipped.
                    If My.MySettings.Default.AppForm_Point_RotateToView Then
                        postrot = -1 * CDbl(myCurrentDoccom.GetVariable("VIEWTWIST")) _
                                  - myCurrentDoccom.Utility.AngleFromXAxis(New Double(2) {0, 0, 0}, myCurrentDoccom.GetVariable("UCSXDIR"))
                        If CInt(myCurrentDoccom.GetVariable("ANGDIR")) = 1 Then postrot = -postrot
                    End If
                Else
                    'Weitere Verarbeitung denkbar, identifiziert über Filenamen
                End If
            ElseIf FileName.ToUpper.EndsWith(".DXF") Then
                ' Answering No aborts the whole insert with False; nothing is read in.
                If MsgBox("Soll DXF-Datei vor Einlesen konvertiert werden (DKM-interne Aufbereitung)?", MsgBoxStyle.YesNo, "HMap-Frage") = MsgBoxResult.Yes Then
                    Dim FileNameNew As String = reduceToEntities(FileName, My.Settings.HMapDkmImport_AutoReplace)
                    ' An empty name from reduceToEntities counts as a failed conversion.
                    If FileNameNew.Length > 0 Then
                        FileName = FileNameNew
                    Else
                        ret = False
                    End If
                Else
                    ret = False
                End If
            Else
                ret = False
            End If
        Else
            ret = False
        End If

        If ret Then
            ' Each variable is read before it is changed and written back after the command;
            ' CLAYER must be restored because the -LAYER _MAKE step makes the new layer current.
            ClayerOld = myCurrentDoccom.GetVariable("CLAYER").ToString
            AttDiaOld = CInt(myCurrentDoccom.GetVariable("ATTDIA"))
            myCurrentDoccom.SetVariable("ATTDIA", 0)
            AunitsOld = CInt(myCurrentDoccom.GetVariable("AUNITS"))
            ' AUNITS 3 makes the command line read angles in radians, matching the radian value in
            ' postrot.
            myCurrentDoccom.SetVariable("AUNITS", 3)
            AttReqOld = CInt(myCurrentDoccom.GetVariable("ATTREQ"))
            ' With ATTDIA and ATTREQ at 0, attribute dialogs and prompts are suppressed and
            ' default values are used, so the scripted command does not stop for input.
            myCurrentDoccom.SetVariable("ATTREQ", 0)
            InsUnitsOld = CInt(myCurrentDoccom.GetVariable("INSUNITS"))
            ' INSUNITS 6 sets the drawing units to meters.
            myCurrentDoccom.SetVariable("INSUNITS", 6)
            LightingUnitsOld = CInt(myCurrentDoccom.GetVariable("LIGHTINGUNITS"))
            myCurrentDoccom.SetVariable("LIGHTINGUNITS", 2)
            FileDiaOld = CInt(myCurrentDoccom.GetVariable("FILEDIA"))
            ' FILEDIA 0 keeps the commands on the command line instead of opening file dialogs.
            myCurrentDoccom.SetVariable("FILEDIA", 0)

            Dim AddSel As String = ""
            If FileName.ToUpper.EndsWith(".DXF") Then
                ' Backslashes are turned into forward slashes because a backslash starts an escape
                ' sequence inside a LISP string.
                Dim cmd As String = "(command " & Chr(34) & "_dxfin" & Chr(34) _
                        & " " & Chr(34) & Replace(FileName, "\", "/") & Chr(34) _
                        & ")"
                ' While annotative scaling is active, the DXF is read with CANNOSCALE temporarily
                ' set to the 1:1000 annotation scale; annotation settings are then refreshed and
                ' the previous scale is restored.
                If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                    Dim oldCANNOSCALE As String = myCurrentDoccom.GetVariable("CANNOSCALE").ToString
                    myCurrentDoccom.SetVariable("CANNOSCALE", F_HMapScaleListEdit.getAnnoScale1000(myCurrentDoc.Database).Name)
                    myCurrentDoccom.SendCommand(cmd & ControlChars.Cr)
                    F_HMapScaleListEdit.updateAnnoSettings()
                    myCurrentDoccom.SetVariable("CANNOSCALE", oldCANNOSCALE)
                Else
                    myCurrentDoccom.SendCommand(cmd & ControlChars.Cr)
                End If
                ' Undo recording is switched back on after the DXF import.
                myCurrentDoc.Database.DisableUndoRecording(False)
            ElseIf FileName.ToUpper.EndsWith(".DWG") Then
                ' Numbers are forced to a dot decimal separator for the command line; under a
                ' culture with a decimal comma, 0.5 prints as "0,5" and becomes "0.5".
                Dim scaleStr As String = scale.ToString.Replace(",", ".")
                Dim postrotStr As String = postrot.ToString.Replace(",", ".")
                ' The model space count before the insert is the only test for whether the insert
                ' added an entity.
                Dim PreInsertCount As Integer = myCurrentDoccom.ModelSpace.Count
                Dim cmd As String = ""
                If Not String.IsNullOrWhiteSpace(LayerName) Then
                    ' -LAYER _MAKE creates the layer if needed and makes it current; the trailing
                    ' "" ends the LAYER command so the following insert lands on that layer.
                    cmd &= "(command " & Chr(34) & "_-LAYER" & Chr(34) _
                        & " " & Chr(34) & "_MAKE" & Chr(34) _
                        & " " & Chr(34) & LayerName & Chr(34) _
                        & " " & Chr(34) & Chr(34) _
                        & ")"
                End If
                ' A drop point exactly at the origin means none was given, so "pause" lets the
                ' user pick the insertion point interactively; a real drop at 0,0,0 is treated the
                ' same way.
                If DropXY.DistanceTo(Point3d.Origin) <= 0 Then
                    cmd &= "(command " & Chr(34) & "_-INSERT" & Chr(34) _
                        & " " & Chr(34) & FileName.Replace("\", "/") & Chr(34) _
                        & " " & Chr(34) & "_S" & Chr(34) & " " & scaleStr _
                        & " " & Chr(34) & "_R" & Chr(34) & " " & postrotStr _
                        & " pause )"
                Else
                    cmd &= "(command " & Chr(34) & "_-INSERT" & Chr(34) _
                        & " " & Chr(34) & FileName.Replace("\", "/") & Chr(34) _
                        & " " & Chr(34) & "_S" & Chr(34) & " " & scaleStr _
                        & " " & Chr(34) & "_R" & Chr(34) & " " & postrotStr
                    ' The command line reads points in the current UCS, so the world drop point is
                    ' converted with the inverse UCS matrix.
                    Dim DropPt As Point3d = DropXY.TransformBy(myCurrentDoc.Editor.CurrentUserCoordinateSystem.Inverse)
                    ' "_NONE" turns off object snaps for this one point so the symbol lands
                    ' exactly on the computed coordinates, written as "x,y,z".
                    cmd &= " " & Chr(34) & "_NONE" & Chr(34) _
                        & " " & Chr(34) & DropPt.X.ToString.Replace(",", ".") & "," & DropPt.Y.ToString.Replace(",", ".") & "," & DropPt.Z.ToString.Replace(",", ".") & Chr(34)
                    cmd &= ")"
                End If
                ' The layer and insert commands, when both are present, are run together in a
                ' single LISP evaluation.
                Call TORTERIO.TORTERIOAcadConn.TORTERIOAcadLisp2.LispEval(cmd, "")

                ' The COM document is fetched again after the LISP call; the system variables are
                ' restored through this new reference.
                Dim myCurrentDoccom2 As IAcadDocument = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocCOM
                myCurrentDoccom = CType(myCurrentDoccom2, BricscadApp.AcadDocument)
                ' If the count grew, the last model space item is taken as the new block
                ' reference, and its handle is kept for the selection step.
                If myCurrentDoccom.ModelSpace.Count > PreInsertCount Then
                    'hier noch ohne Id-Angabe arbeiten
                    AddSel = CType(myCurrentDoccom.ModelSpace.Item(myCurrentDoccom.ModelSpace.Count - 1), BricscadDb.IAcadEntity).Handle
                    'Änderungen/Ergänzungen auf Basis HMapSymbole berücksichtigen
                    If HMapSymbols.torteRioMapKnownBlock(versionstr, False, False) AndAlso HMapSymbols.HMapBlockInfos.Contains("TORTERIOKey_" + versionstr.ToUpper) Then
                        Dim itemCOM As BricscadDb.AcadBlockReference = CType(myCurrentDoccom.ModelSpace.Item(myCurrentDoccom.ModelSpace.Count - 1), BricscadDb.AcadBlockReference)
                        'berücksichtigt - Auto-Rotate
                        Dim HMapblk2Info As Type2Block = CType(HMapSymbols.HMapBlockInfos("TORTERIOKey_" + versionstr.ToUpper), Type2Block)
                        If HMapblk2Info IsNot Nothing Then
                            ' Double.MinValue as NewZ means no explicit height, so the
                            ' post-process keeps the block's own Z in its data.
                            Call AcadInsertSimulatePostProcess(AcadDocHandler.AcadDoc, itemCOM, HMapblk2Info, Double.MinValue, "")
                        End If
                    End If
                End If
                If AddSel.Length > 0 Then
                    ' The hex handle string is parsed as a Long; e.g. "2A3F" gives &h2A3F = 10815,
                    ' which is then resolved to an ObjectId.
                    Dim rentityid As Teigha.DatabaseServices.ObjectId = myCurrentDoc.Database.GetObjectId(False, New Teigha.DatabaseServices.Handle(CLng("&h" & AddSel)), 0)
                    ' The new block becomes the pick-first selection, and the selection-changed
                    ' handler is called so dependent UI updates.
                    myCurrentDoc.Editor.SetImpliedSelection(New Teigha.DatabaseServices.ObjectId() {rentityid})
                    AcadDocHandler.pAcad_SelectionChanged()
                End If
            End If

            'Alte System-Variable setzen
            myCurrentDoccom.SetVariable("CLAYER", ClayerOld)
            myCurrentDoccom.SetVariable("ATTDIA", AttDiaOld)
            myCurrentDoccom.SetVariable("AUNITS", AunitsOld)
            myCurrentDoccom.SetVariable("ATTREQ", AttReqOld)
            myCurrentDoccom.SetVariable("INSUNITS", InsUnitsOld)
            myCurrentDoccom.SetVariable("LIGHTINGUNITS", LightingUnitsOld)
            myCurrentDoccom.SetVariable("FILEDIA", FileDiaOld)
        End If

        ' Errors while releasing the lock are swallowed so that message display and the return
        ' still happen.
        If mydoclock IsNot Nothing Then
            Try
                mydoclock.Dispose()
            Catch ex As Exception
            Finally
                mydoclock = Nothing
            End Try
        End If

        If ShowErr Then
            ' The message window opens only if new messages were logged since MsgIDStart.
            If MsgIDStart < MessagesLastID(TORTERIOMessaging.MsgTypes.All) Then MessagesShow(MsgIDStart, TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Adjusts one inserted block reference according to its catalogue entry BlDef, in this order:
    ''' rotation by AutoRotate mode, scale, optional flattening of Z, then the HOEHE, PNR, KGNR and
    ''' LCODE values of its HMapObjects data. NewZ at Double.MinValue means the insertion Z is used
    ''' as the height. Failures inside each locked transaction are swallowed, so a later step still
    ''' runs when an earlier one fails.
    ''' </summary>
    Public Shared Function AcadInsertSimulatePostProcess(ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef BlRef As BricscadDb.AcadBlockReference, _
                                                         ByRef BlDef As Type2Block, Optional ByVal NewZ As Double = Double.MinValue, _
                                                         Optional ByVal CodeStr As String = "") As Boolean
        'nur, wenn nicht HMap-Annotative Scaling aktiv ist:
        'Skalierung anpassen
        Dim myCurrentDoccom As BricscadApp.IAcadDocument = TORTERIO.TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(AcadDoc, False)
        ' The insertion point is read once; it is the search point for local rotation, and its Z
        ' becomes oldHOEHE before any flattening.
        Dim insertionPoint As Double() = CType(BlRef.InsertionPoint, Double())
        Dim newAngle As Double = 0.0
        ' Normal leaves the rotation as inserted.
        Select Case BlDef.AutoRotate
            Case HMapAutoRotates.Normal
            Case HMapAutoRotates.Null
                Dim mydoclock1 As Bricscad.ApplicationServices.DocumentLock = Nothing
                Dim myTrans1 As Teigha.DatabaseServices.Transaction = Nothing
                Try
                    mydoclock1 = AcadDoc.LockDocument
                    myTrans1 = AcadDoc.Database.TransactionManager.StartTransaction
                    BlRef.Rotation = 0.0
                    myTrans1.Commit()
                Catch ex As Exception
                Finally
                    If myTrans1 IsNot Nothing Then
                        myTrans1.Dispose()
                        myTrans1 = Nothing
                    End If
                    If mydoclock1 IsNot Nothing Then
                        mydoclock1.Dispose()
                        mydoclock1 = Nothing
                    End If
                End Try
            Case HMapAutoRotates.Global
                Dim mydoclock1 As Bricscad.ApplicationServices.DocumentLock = Nothing
                Dim myTrans1 As Teigha.DatabaseServices.Transaction = Nothing
                Try
                    mydoclock1 = AcadDoc.LockDocument
                    myTrans1 = AcadDoc.Database.TransactionManager.StartTransaction
                    ' Same view-based formula as in AcadInsertSimulate, but without the ANGDIR
                    ' sign flip.
                    BlRef.Rotation = -1 * CDbl(myCurrentDoccom.GetVariable("VIEWTWIST")) _
                                              - myCurrentDoccom.Utility.AngleFromXAxis(New Double(2) {0, 0, 0}, myCurrentDoccom.GetVariable("UCSXDIR"))
                    myTrans1.Commit()
                Catch ex As Exception
                Finally
                    If myTrans1 IsNot Nothing Then
                        myTrans1.Dispose()
                        myTrans1 = Nothing
                    End If
                    If mydoclock1 IsNot Nothing Then
                        mydoclock1.Dispose()
                        mydoclock1 = Nothing
                    End If
                End Try
            Case HMapAutoRotates.LocalBlock, HMapAutoRotates.LocalBlock_CLine
                'Autorotate - hier mit Local-Line und Local-Block (ohne CLine)
                Dim mytoleranceDouble As Double = 0.01
                Dim mypt1 As New Point3d(insertionPoint(0), insertionPoint(1), insertionPoint(2))
                Dim costrackSSet As ObjectIdCollection = getSelectionSet_atPoint(AcadDoc.Editor, mypt1, mytoleranceDouble)
                If costrackSSet IsNot Nothing AndAlso costrackSSet.Count > 0 Then
                    Dim mydoclock1 As Bricscad.ApplicationServices.DocumentLock = Nothing
                    Dim myTrans1 As Teigha.DatabaseServices.Transaction = Nothing
                    Try
                        mydoclock1 = AcadDoc.LockDocument
                        myTrans1 = AcadDoc.Database.TransactionManager.StartTransaction
                        For i As Integer = 0 To costrackSSet.Count - 1
                            Dim tmpEnt As Teigha.DatabaseServices.DBObject = getObjectByObjectID(myTrans1, costrackSSet.Item(i), OpenMode.ForRead)
                            ' Handles are compared as hex strings so the block does not align to
                            ' itself.
                            If Not CType(Hex(tmpEnt.Handle.Value), String) = CType(BlRef, BricscadDb.IAcadBlockReference).Handle Then 'nicht eigenes Element
                                Dim tmpEntType As String = tmpEnt.GetType.ToString
                                ' The type names are compared exactly, so only these five classes
                                ' count; other curves such as arcs or circles, and any subclass,
                                ' are not matched.
                                If tmpEntType = GetType(Teigha.DatabaseServices.Line).ToString _
                                        OrElse tmpEntType = GetType(Teigha.DatabaseServices.Polyline).ToString _
                                        OrElse tmpEntType = GetType(Teigha.DatabaseServices.Polyline2d).ToString _
                                        OrElse tmpEntType = GetType(Teigha.DatabaseServices.Polyline3d).ToString _
                                        OrElse tmpEntType = GetType(Teigha.DatabaseServices.Spline).ToString Then
                                    If BlDef.AutoRotate = HMapAutoRotates.LocalBlock Then
                                        Try
                                            Dim tmpEnt2 As Teigha.DatabaseServices.Curve = CType(tmpEnt, Teigha.DatabaseServices.Curve)
                                            ' The direction at the curve is estimated from points
                                            ' 0.01 before and after the closest point; e.g. on a
                                            ' line from (0,0) to (10,0) with insertion at (5,0)
                                            ' these are (4.99,0) and (5.01,0), giving angle 0.
                                            Dim mypt0 As Point3d = tmpEnt2.GetClosestPointTo(mypt1, False)
                                            Dim mypt0dist As Double = tmpEnt2.GetDistAtPoint(mypt0)
                                            Dim mypt0m, mypt0p As Point3d
                                            Try
                                                mypt0m = tmpEnt2.GetPointAtDist(mypt0dist - mytoleranceDouble)
                                            Catch ex As Exception
                                                ' At a curve end the distance leaves the valid range
                                                ' and GetPointAtDist throws, so the insertion point
                                                ' stands in for the missing neighbour point.
                                                mypt0m = mypt1
                                            End Try
                                            Try
                                                mypt0p = tmpEnt2.GetPointAtDist(mypt0dist + mytoleranceDouble)
                                            Catch ex As Exception
                                                mypt0p = mypt1
                                            End Try
                                            ' The default Plane is the XY plane, so the angle is
                                            ' measured in plan view, in radians.
                                            Dim mywinkelP1P2 As Double = mypt0m.GetVectorTo(mypt0p).AngleOnPlane(New Plane)
                                            newAngle = mywinkelP1P2
                                            ' The first matching curve in selection-set order
                                            ' wins; a failure on one curve falls through to the
                                            ' next entity.
                                            Exit For
                                        Catch ex As Exception
                                        End Try
                                    End If
                                Else
                                    If tmpEntType = GetType(Teigha.DatabaseServices.BlockReference).ToString Then
                                        If BlDef.AutoRotate = HMapAutoRotates.LocalBlock_CLine Then
                                            ' In LocalBlock_CLine mode the rotation is copied from
                                            ' the first other block reference found at the point.
                                            newAngle = CType(tmpEnt, Teigha.DatabaseServices.BlockReference).Rotation
                                            Exit For
                                        End If
                                    End If
                                End If

                            End If
                        Next
                        ' The block is reopened for write by handle and turned to the found angle
                        ' plus the catalogue offset; e.g. a curve at π/2 with an offset of π gives
                        ' 3π/2. If nothing matched, the offset alone is used.
                        Dim tmpEnt3 As Teigha.DatabaseServices.BlockReference = CType(getObjectByHandle(myTrans1, AcadDoc.Database, CStr(CType(BlRef, BricscadDb.IAcadBlockReference).Handle), OpenMode.ForWrite), Teigha.DatabaseServices.BlockReference)
                        BlockRefRotation(myTrans1, tmpEnt3, newAngle + BlDef.AutoRotateAngleRad)
                        myTrans1.Commit()
                    Catch ex As Exception
                    Finally
                        If myTrans1 IsNot Nothing Then
                            myTrans1.Dispose()
                            myTrans1 = Nothing
                        End If
                        If mydoclock1 IsNot Nothing Then
                            mydoclock1.Dispose()
                            mydoclock1 = Nothing
                        End If
                    End Try
                End If
        End Select

        ' The current X scale is kept unless the catalogue marks the symbol as plan-scaled.
        Dim scale As Double = CType(BlRef, BricscadDb.IAcadBlockReference).XScaleFactor
        If BlDef.ScaleToPlanscale > 0 Then
            scale = HMapDWGMassstab / 1000.0
            ' With annotative scaling active, the block's annotation contexts are updated instead,
            ' and the geometric rescale below is skipped.
            If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                Dim mydoclock1 As Bricscad.ApplicationServices.DocumentLock = Nothing
                Dim myTrans1 As Teigha.DatabaseServices.Transaction = Nothing
                Try
                    mydoclock1 = AcadDoc.LockDocument
                    myTrans1 = AcadDoc.Database.TransactionManager.StartTransaction
                    Dim myBlRef As Teigha.DatabaseServices.BlockReference = CType(getObjectByHandle(myTrans1, AcadDoc.Database, CLng("&h" & CType(BlRef, BricscadDb.IAcadBlockReference).Handle), OpenMode.ForRead), Teigha.DatabaseServices.BlockReference)
                    Dim Context1 As Teigha.DatabaseServices.ObjectContextCollection = Nothing
                    Call F_HMapScaleListEdit.updateSymbAnnoScalable_Single(myTrans1, myBlRef, Context1)
                    myTrans1.Commit()
                Catch ex As Exception
                Finally
                    If myTrans1 IsNot Nothing Then
                        myTrans1.Dispose()
                        myTrans1 = Nothing
                    End If
                    If mydoclock1 IsNot Nothing Then
                        mydoclock1.Dispose()
                        mydoclock1 = Nothing
                    End If
                End Try
            End If
            'debug HMapVerk - keine zentrale Festlegung verfügbar
            If My.MySettings.Default.HMapVerk_UseProgVersion = 1 Then
                If Not My.MySettings.Default.HMapVerk_VZScaleFromMassstab AndAlso BlDef.BlockFullName.ToUpper Like "*\CARLO\*" Then
                    If BlDef.BlockName.ToUpper Like "AL_AL_MAST*" Then
                        scale = HMapVerkDB.HMapVerkConfig.ScaleBef * HMapDWGMassstab / 1000.0
                    ElseIf BlDef.BlockName.ToUpper Like "VT_VZ_MASTSICHT" Then
                        scale = HMapVerkDB.HMapVerkConfig.ScaleBetr * HMapDWGMassstab / 1000.0
                    ElseIf BlDef.BlockName.ToUpper Like "VT_VZ_*" Then
                        scale = HMapVerkDB.HMapVerkConfig.ScaleVZ * HMapDWGMassstab / 1000.0
                    End If
                End If
            ElseIf My.MySettings.Default.HMapVerk_UseProgVersion = 2 Then
                If HMapVerkDB2.VerkehrObjFunctions.isVerkehrBlock(BlDef.BlockName) Then
                    scale = HMapVerkDB2.VerkehrConfig.ScaleVZ
                End If
            End If
        End If
        ' Scaling is relative, so the factor is target over current; e.g. current 0.5 and target
        ' 1.0 scale by 2 about the insertion point.
        If Not F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive AndAlso Not (CType(BlRef, BricscadDb.IAcadBlockReference).XScaleFactor = scale) Then
            CType(BlRef, BricscadDb.IAcadBlockReference).ScaleEntity(CType(BlRef, BricscadDb.IAcadBlockReference).InsertionPoint, scale / CType(BlRef, BricscadDb.IAcadBlockReference).XScaleFactor)
        End If
        Dim oldHOEHE As Double = insertionPoint(2)
        ' When the setting is on, the geometry is moved to Z 0, while oldHOEHE still holds the
        ' original height.
        If My.Settings.AppForm_Point_Zto0 Then
            'Einfügehöhe = 0
            If Not oldHOEHE = 0 Then
                Try
                    insertionPoint(2) = 0
                    CType(BlRef, BricscadDb.IAcadBlockReference).InsertionPoint = insertionPoint
                Catch ex As Exception
                End Try
            End If
        End If

        ' changeHOEHE is constant True, so the height block always runs.
        Dim changeHOEHE As Boolean = True
        If (NewZ > Double.MinValue) OrElse changeHOEHE Then
            'Zcoord -> HOEHE in HMapObjects-Blockdaten überschreiben
            If NewZ <= Double.MinValue Then NewZ = oldHOEHE
            Dim mydoclock1 As Bricscad.ApplicationServices.DocumentLock = Nothing
            Dim myTrans1 As Teigha.DatabaseServices.Transaction = Nothing
            Try
                mydoclock1 = AcadDoc.LockDocument
                myTrans1 = AcadDoc.Database.TransactionManager.StartTransaction
                Dim tmpBl As HMapObjects.HMapBlock = New HMapObjects.HMapBlock(getObjectIDByHandle(AcadDoc.Database, CType(BlRef, BricscadDb.IAcadBlockReference).Handle))
                If tmpBl IsNot Nothing Then
                    ' HOEHE is written only if the block's data loads and already contains that
                    ' field.
                    If tmpBl.getCacheData(myTrans1) Then
                        If tmpBl.includes_HOEHE Then
                            Try
                                tmpBl.Item("HOEHE") = NewZ
                            Catch ex As Exception
                            Finally
                                ' Saving in Finally stores the loaded data even if setting the
                                ' item fails.
                                tmpBl.saveCacheData(myTrans1, False)
                            End Try
                        End If
                    End If
                End If
                myTrans1.Commit()
            Catch ex As Exception
            Finally
                If myTrans1 IsNot Nothing Then
                    myTrans1.Dispose()
                    myTrans1 = Nothing
                End If
                If mydoclock1 IsNot Nothing Then
                    mydoclock1.Dispose()
                    mydoclock1 = Nothing
                End If
            End Try
        End If

        ' A non-empty preset point number means each insert is numbered: the block gets the
        ' current preset, and the setting advances to the next number.
        If My.MySettings.Default.AppForm_Point_VorgabePNR.Length > 0 Then
            Dim mydoclock1 As Bricscad.ApplicationServices.DocumentLock = Nothing
            Dim myTrans1 As Teigha.DatabaseServices.Transaction = Nothing
            Try
                mydoclock1 = AcadDoc.LockDocument
                myTrans1 = AcadDoc.Database.TransactionManager.StartTransaction
                Dim tmpBl As New HMapObjects.HMapBlock(getObjectIDByHandle(AcadDoc.Database, CType(BlRef, BricscadDb.IAcadBlockReference).Handle))
                If tmpBl IsNot Nothing Then
                    If tmpBl.getCacheData(myTrans1) Then
                        Dim tmpPNR As String = ""
                        Dim tmpKGNR As String = ""
                        Dim SetVorgabePNR As String
                        ' A preset containing "@" is split into point number and KG number with
                        ' TORTERIO_StringPart at indices 0 and -1; the next number is derived from
                        ' the point part only.
                        If Not My.MySettings.Default.AppForm_Point_VorgabePNR.IndexOf("@") < 0 Then
                            tmpPNR = TORTERIO_StringPart(My.MySettings.Default.AppForm_Point_VorgabePNR, 0, "@")
                            tmpKGNR = TORTERIO_StringPart(My.MySettings.Default.AppForm_Point_VorgabePNR, -1, "@")
                            SetVorgabePNR = HMapSymbols.getNextPNr(tmpPNR)
                        Else
                            tmpPNR = My.MySettings.Default.AppForm_Point_VorgabePNR
                            SetVorgabePNR = HMapSymbols.getNextPNr(tmpPNR)
                        End If
                        ' The KG number is appended back only when the KG option is on and a KG
                        ' part exists; otherwise the stored preset is reduced to the bare number.
                        If My.MySettings.Default.AppForm_Point_KGNrUsed AndAlso tmpKGNR.Length > 0 Then
                            My.MySettings.Default.AppForm_Point_VorgabePNR = SetVorgabePNR & "@" & tmpKGNR
                            ' The preset text box is kept in step with the stored setting.
                            pHMapMainUI.TXT_Point_VorgabePNr.Text = SetVorgabePNR & "@" & tmpKGNR
                        Else
                            My.MySettings.Default.AppForm_Point_VorgabePNR = SetVorgabePNR
                            pHMapMainUI.TXT_Point_VorgabePNr.Text = SetVorgabePNR
                        End If
                        Try
                            tmpBl.Item("PNR") = tmpPNR
                            tmpBl.Item("KGNR") = tmpKGNR
                            ' LCODE is written only when a code was passed, so an empty CodeStr
                            ' leaves any existing code untouched.
                            If Not String.IsNullOrEmpty(CodeStr) Then tmpBl.Item("LCODE") = CodeStr
                        Catch ex As Exception
                        Finally
                            tmpBl.saveCacheData(myTrans1, False)
                        End Try
                    End If
                End If
                myTrans1.Commit()
            Catch ex As Exception
            Finally
                If myTrans1 IsNot Nothing Then
                    myTrans1.Dispose()
                    myTrans1 = Nothing
                End If
                If mydoclock1 IsNot Nothing Then
                    mydoclock1.Dispose()
                    mydoclock1 = Nothing
                End If
            End Try
        End If

    End Function

End Class
