' Provides two interactive drawing commands, each of which locks the active document and opens a
' transaction, and releases both in Finally blocks whatever the outcome. The first asks for a base
' point and a direction point. It turns the user coordinate system so that its Y axis runs along
' that direction from the base, then keeps asking for points and adds one ordinate dimension per
' point to model space, with text giving the distance along the direction. The second hands its
' work to a projectPolyTo3D overload and then shows any messages queued while it ran.
Imports Bricscad.Runtime
Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports TORTERIO.TORTERIOAcadConn

Partial Public Class AppGlobal
#Region "Global Definitions"

#End Region
#Region "Bemaßung"

    Public Shared Sub createBemLaufmassKAPUTT()
        ' Passed as the source name with every message this method queues.
        Const cFncNme As String = "TORTERIO.HMap.AppGlobal.createBemLaufmass" 'Funktionsname
        Dim AcadDoc As Bricscad.ApplicationServices.Document = Nothing
        Dim AcadDocCOM As BricscadApp.IAcadDocument = Nothing
        Dim AcadDocLock As DocumentLock = Nothing
        Dim Trans As Transaction = Nothing
        Dim oBTR As BlockTableRecord
        ' Reused for every pick: it holds the WCS conversion of the latest point, flattened to
        ' Z=0.
        Dim SourcePt As Point3d : SourcePt = New Point3d
        Dim curDim As BricscadDb.AcadDimStyle
        Dim tmpDimOrd As OrdinateDimension
        Dim dimLayer As ObjectId
        Dim LaufMassStyleID As ObjectId
        Dim pPtRes As PromptPointResult
        Dim pPtOpt As PromptPointOptions
        Dim TargetPt3D As Point3d
        Dim RefPt3D As Point3d
        Dim DirectionAngle As Double
        ' True only for the first loop pass, so the direction point itself becomes the first
        ' dimension without a further prompt.
        Dim LastPointWasRef As Boolean
        ' Drives the loop; it turns False when the user ends input or the dimension could not be
        ' built.
        Dim DimCreated As Boolean
        Dim laufMassBlockName As String

        Try
            'Acad-Variablen
            AcadDoc = AcadDocHandler.AcadDoc 'AcadDoc.Editor.CurrentUserCoordinateSystem, wird öfter bei Transformationen benötigt

            AcadDocCOM = AcadVersionSpecific.getAcadDocCOM(AcadDoc, False)

            'Dokument Sperren
            AcadDocLock = AcadDoc.LockDocument()

            'Transaktion einschalten
            Trans = AcadDoc.Database.TransactionManager.StartTransaction 'Transaktion starten
            curDim = Nothing

            'Get EntryPoint
            oBTR = TORTERIOAcTools.getModelSpace(Trans, AcadDoc.Database, OpenMode.ForWrite)

            'Basis-Koordinatenstem
            Dim oldUcs = AcadDoc.Editor.CurrentUserCoordinateSystem

            'laufenden Layer als Layer setzen
            If My.Settings.HMapDim_OnActiveLayer = False Then
                ' Only runs when dimensions go on their own layer; otherwise dimLayer keeps its
                ' default value and the dimensions stay on the current layer.
                dimLayer = TORTERIOAcTools.createLayer(Trans, AcadDoc.Database, My.Settings.HMapDim_Layer, My.Settings.HMapDim_LayerColor, -1, 0.0, "", True, True, 0)
            End If

            Try
                'Bemasstyp checken
                Dim oDimStyTab As DimStyleTable = TORTERIOAcTools.getObjectByObjectID(Trans, AcadDoc.Database.DimStyleTableId, OpenMode.ForRead)
                ' Without the named style there are no prompts and no commit, only a queued
                ' message.
                If oDimStyTab.Has(My.Settings.HMapDim_StyleNameLaufmass) Then
                    LaufMassStyleID = oDimStyTab.Item(My.Settings.HMapDim_StyleNameLaufmass)

                    pPtRes = AcadDoc.Editor.GetPoint(vbCr & "Basis des Laufmaß: ")
                    If pPtRes.Status = PromptStatus.OK Then
                        ' Picks arrive in UCS coordinates and are converted to WCS; the next line
                        ' drops Z so all geometry lies in the Z=0 plane.
                        SourcePt = TORTERIOAcTools.getWcsPoint(AcadDoc, pPtRes.Value)
                        TargetPt3D = New Point3d(SourcePt.X, SourcePt.Y, 0)
                        pPtOpt = New PromptPointOptions(vbCrLf & "Richtung des Laufmaß: ")
                        pPtOpt.UseBasePoint = True
                        pPtOpt.UseDashedLine = True
                        ' BasePoint expects UCS coordinates, so the WCS base is converted back for
                        ' the rubber-band line.
                        pPtOpt.BasePoint = TORTERIOAcTools.getUcsPoint(AcadDoc, TargetPt3D)
                        pPtOpt.AllowNone = False
                        pPtRes = AcadDoc.Editor.GetPoint(pPtOpt)
                        If pPtRes.Status = PromptStatus.OK Then
                            SourcePt = TORTERIOAcTools.getWcsPoint(AcadDoc, pPtRes.Value)
                            RefPt3D = New Point3d(SourcePt.X, SourcePt.Y, 0)

                            DirectionAngle = TORTERIOAcTools.getAngle(TargetPt3D, RefPt3D)

                            Dim trans1 As Matrix3d
                            ' Rotating by the angle minus 90° aligns the UCS Y axis with the
                            ' direction. Example: a direction of 0 gives -90°, so UCS Y points
                            ' along WCS X.
                            trans1 = Matrix3d.Rotation(DirectionAngle - Math.PI / 2, New Vector3d(0, 0, 1), New Point3d(0, 0, 0))
                            Dim trans2 As Matrix3d
                            trans2 = Matrix3d.Displacement(TargetPt3D.GetAsVector())
                            Dim transMatrix As Matrix3d
                            ' The product applies the rotation first and then the shift, so the
                            ' UCS origin lands on the base point.
                            transMatrix = trans2 * trans1

                            ' The ordinate dimensions below measure in this rotated frame; the
                            ' inner Finally restores the previous UCS.
                            AcadDoc.Editor.CurrentUserCoordinateSystem = transMatrix

                            ' Sets the drawing-wide dimension scale from the map scale, e.g. 500
                            ' gives 0.5. This value is not reset afterwards.
                            AcadDoc.Database.Dimscale = HMapDWGMassstab / 1000

                            LastPointWasRef = True
                            DimCreated = True
                            pPtOpt = New PromptPointOptions(vbCrLf & "Nächster Punkt: ")
                            pPtOpt.UseBasePoint = True
                            pPtOpt.UseDashedLine = True
                            ' The base point stays the chain origin for every prompt, so the
                            ' dashed line always starts there.
                            pPtOpt.BasePoint = TORTERIOAcTools.getUcsPoint(AcadDoc, TargetPt3D)
                            ' Lets Enter end the chain, since a non-OK status stops the loop.
                            pPtOpt.AllowNone = True
                            Do While DimCreated
                                If LastPointWasRef Then
                                    SourcePt = RefPt3D
                                Else
                                    pPtOpt.Message = vbCrLf & "Nächster Punkt: "
                                    pPtRes = AcadDoc.Editor.GetPoint(pPtOpt)

                                    If pPtRes.Status = PromptStatus.OK Then
                                        SourcePt = TORTERIOAcTools.getWcsPoint(AcadDoc, pPtRes.Value)
                                        SourcePt = New Point3d(SourcePt.X, SourcePt.Y, 0)
                                    Else
                                        DimCreated = False
                                    End If
                                End If

                                If DimCreated Then
                                    ' False selects a Y-axis ordinate. The points pass through the
                                    ' inverse matrix, and the whole entity is transformed back on
                                    ' the next lines, so it ends at SourcePt with its Y axis along
                                    ' the chosen direction.
                                    tmpDimOrd = New OrdinateDimension(False, SourcePt.TransformBy(transMatrix.Inverse()), SourcePt.TransformBy(transMatrix.Inverse()), "", LaufMassStyleID)

                                    If tmpDimOrd IsNot Nothing Then
                                        tmpDimOrd.TransformBy(transMatrix)
                                        If Not My.Settings.HMapDim_OnActiveLayer Then
                                            If dimLayer.IsValid Then
                                                tmpDimOrd.LayerId = dimLayer
                                            End If
                                        End If

                                        tmpDimOrd.Dimscale = HMapDWGMassstab / 1000

                                        ' Ordinates are measured from the base point.
                                        tmpDimOrd.Origin = TargetPt3D

                                        ' Dist·sin(DeltaAng) is the offset from the line and
                                        ' Dist·cos(DeltaAng) the distance along it. Example: base
                                        ' (0,0), direction 0, point (3,4): Dist 5, sin 0.8 gives
                                        ' offset 4, cos 0.6 gives "3.00".
                                        Dim Dist As Double = TargetPt3D.DistanceTo(SourcePt)
                                        Dim DeltaAng As Double = Math.Abs(DirectionAngle - TORTERIOAcTools.getAngle(TargetPt3D, SourcePt))

                                        ' Anything beyond 0.01 drawing units off the line only
                                        ' triggers a warning box; the dimension is still created.
                                        If Math.Abs(Dist * Math.Sin(DeltaAng)) > 0.01 Then
                                            MsgBox("Punkt um " & Math.Abs(Dist * Math.Sin(DeltaAng)).ToString & " aus der Geraden", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                                        End If

                                        ' Overrides the measured text. A point behind the base
                                        ' gives a cosine near -1 and so a negative value.
                                        tmpDimOrd.DimensionText = Format(Dist * Math.Cos(DeltaAng), "#0.00")
                                        ' Counts the digits of the integer part, e.g. Dist 123.4
                                        ' gives 3, so the text sits (3·1.4+1.5)=5.7 scale units to
                                        ' the side and longer numbers move further out.
                                        Dim c0 As Integer = Int(Dist).ToString.Length

                                        ' Text runs across the measuring direction, matching the
                                        ' offset used for its position.
                                        tmpDimOrd.TextRotation = DirectionAngle - Math.PI / 2
                                        tmpDimOrd.TextPosition = TORTERIOAcTools.getPolarPoint(SourcePt, (c0 * 1.4 + 1.5) * HMapDWGMassstab / 1000, DirectionAngle - Math.PI / 2)

                                        oBTR.AppendEntity(tmpDimOrd)
                                        ' Must follow AppendEntity so the transaction commits or
                                        ' rolls back the new dimension together with everything
                                        ' else.
                                        Trans.AddNewlyCreatedDBObject(tmpDimOrd, True)

                                        'Refresh Display
                                        tmpDimOrd.Draw()

                                        ' The two symbol blocks are inserted only once per chain,
                                        ' on the pass for the direction point.
                                        If LastPointWasRef Then
                                            ' The block is looked up in the preferred symbol
                                            ' folder and then the general one, with the path
                                            ' placeholder replaced; the preferred path is
                                            ' upper-cased first, so its placeholder is matched in
                                            ' upper case. An empty result means it was not found.
                                            Dim lkUnten As String = TORTERIOAcTools.BlockNameToFullName(Trans, AcadDoc, "GD_PF1neu", _
                                                                       New String() {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), _
                                                                                        Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, _
                                                                        True)
                                            If lkUnten.Length > 0 Then
                                                ' Placed at the base point, turned to the direction
                                                ' and scaled like the dimensions.
                                                Dim LaufMassBlockID As ObjectId = TORTERIOAcTools.BlockRefInsert(Trans, AcadDoc, oBTR, lkUnten, TargetPt3D, dimLayer, HMapDWGMassstab / 1000, DirectionAngle, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.Ask)
                                                If LaufMassBlockID.IsValid Then
                                                    Dim lkBlockRef As BlockReference = TORTERIOAcTools.getObjectByObjectID(Trans, LaufMassBlockID, OpenMode.ForRead)
                                                    lkBlockRef.Draw()
                                                End If
                                            Else
                                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Block 'GD_PF1neu' kann nicht gefunden werden", _
                                                                                                cFncNme, Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Ask, False, Nothing)
                                            End If

                                            laufMassBlockName = TORTERIOAcTools.BlockNameToFullName(Trans, AcadDoc, "GD_L2Eneu", _
                                                                           New String() {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), _
                                                                                           Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, _
                                                                           True)
                                            If laufMassBlockName.Length > 0 Then
                                                ' Placed 0.95 scale units behind the dimension text,
                                                ' opposite the direction, and turned across it like
                                                ' the text.
                                                Dim LaufMassBlockID As ObjectId = TORTERIOAcTools.BlockRefInsert(Trans, AcadDoc, oBTR, laufMassBlockName, TORTERIOAcTools.getPolarPoint(tmpDimOrd.TextPosition, 0.95 * HMapDWGMassstab / 1000, DirectionAngle + Math.PI), dimLayer, HMapDWGMassstab / 1000, DirectionAngle - Math.PI / 2, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.Ask)
                                                If LaufMassBlockID.IsValid Then
                                                    Dim lkBlockRef As BlockReference = TORTERIOAcTools.getObjectByObjectID(Trans, LaufMassBlockID, OpenMode.ForRead)
                                                    lkBlockRef.Draw()
                                                End If
                                            Else
                                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Block 'GD_L2Eneu' kann nicht gefunden werden", _
                                                                                                cFncNme, Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Ask, False, Nothing)
                                            End If
                                        End If

                                    Else
                                        DimCreated = False
                                    End If
                                End If

                                ' From here on every point is prompted.
                                LastPointWasRef = False
                            Loop
                        End If ' Zweitens Point erfasst
                    End If  'Erstens Point erfasst

                    ' Also commits when the user cancels the first prompts; in that case no
                    ' entities were added.
                    If Trans IsNot Nothing Then Trans.Commit() 'Alles ausführen: Transaktion
                Else
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Bemassungsstil '" & My.Settings.HMapDim_StyleNameLaufmass & "' nicht definiert", _
                                                                    cFncNme, _
                                                                    Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Ask, False, Nothing)

                End If

            Catch ex As System.Exception
                'Fehler während der HMap Erstellung
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Bemassungserstellung", _
                                                                cFncNme, _
                                                                ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Ask, False, Nothing)
            Finally
                'Alten Basis KoordinatenSytem setzen
                AcadDoc.Editor.CurrentUserCoordinateSystem = oldUcs
            End Try
        Catch ex As System.Exception
            'Fehler bei den Vorbereitungen
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Bemassungsvoreinstellungen", _
                                                            cFncNme, _
                                                            ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Ask, False, Nothing)

        Finally

            'Transaktionsende
            If Trans IsNot Nothing Then
                ' Disposing a transaction that was not committed rolls back every entity added,
                ' for example after an exception in the loop.
                Trans.Dispose()
                Trans = Nothing
            End If

            'Dokument wieder Sperren aufheben
            If AcadDocLock IsNot Nothing Then
                ' Released only after the transaction has ended.
                AcadDocLock.Dispose()
                AcadDocLock = Nothing
            End If
            If AcadDoc IsNot Nothing Then
                AcadDoc = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Projiziert die selektierten Entities auf die Z=0 Ebene. Falls 3D Polylinien größeren 3D Polylinien anhängen
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub projectPolyTo3D()
        ' Records the last message ID so that only messages queued during this command are shown
        ' at the end.
        Dim MessageIDAlt As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Ask)
        Dim AcadDoc As Bricscad.ApplicationServices.Document = Nothing 'Aktuelles Dokument
        Dim AcadDocLock As DocumentLock = Nothing
        Dim Trans As Transaction = Nothing
        Dim oBTR As BlockTableRecord = Nothing

        Try
            AcadDoc = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current

            'Dokument Sperren
            AcadDocLock = AcadDoc.LockDocument

            'Transaktion einschalten
            Trans = AcadDoc.TransactionManager.StartTransaction

            ' Commits only when the overload reports success; otherwise disposal in Finally
            ' discards its changes.
            If projectPolyTo3D(AcadDoc, Trans, False, False, -1, -1) Then Trans.Commit() 'Alles ausführen: Transaktion


        Catch ex As System.Exception
            ' The exception is queued as a message and not rethrown, so the summary below still
            ' runs.
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Ask, False, Nothing)
        Finally
            'Transaktionsende
            If Trans IsNot Nothing Then
                Trans.Dispose()
                Trans = Nothing
            End If
            'Dokument Sperre aufheben
            If AcadDocLock IsNot Nothing Then
                AcadDocLock.Dispose()
                AcadDocLock = Nothing
            End If
        End Try

        ' Shows messages only when new ones were added after MessageIDAlt.
        If TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Ask) > MessageIDAlt Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(MessageIDAlt, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Ask, Nothing, False, False)
        End If
    End Sub



#End Region


End Class
