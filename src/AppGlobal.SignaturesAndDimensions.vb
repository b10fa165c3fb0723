' Provides the drawing commands that create, update and explode the "HMapSig" Sig objects (Mauer,
' Zaun, Treppe), and that draw Sperrmaß aligned dimensions between picked points or along a curve.
' Each command follows the same pattern. It takes the active document from AcadDocHandler, locks
' it, starts a transaction and hands that transaction to HMapObjects, HMapSelection or
' createBemSperrmassSingle. It commits only when that work reports success. In Finally it disposes
' the transaction before releasing the lock, so any uncommitted work is rolled back. The update
' and explode commands switch AcadDocHandler events off for the whole edit. The two dimension
' commands show only the messages that were added while they ran.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.DatabaseServices.TransactionManager

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn

Partial Public Class AppGlobal

#Region "Macro Sig-Erstellung"
    ''' <summary>
    ''' Builds one Mauer Sig through HMapSigMauer.createSig and forwards twoK unchanged. Unlike the
    ''' Zaun and Treppe commands, it reports failures through MessageAdd instead of ignoring them.
    ''' </summary>
    Private Shared Sub createSigMauer(ByVal twoK As Boolean)
        Dim doc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing
        Try
            doc = AcadDocHandler.AcadDoc
            docLock = doc.LockDocument
            trans = doc.Database.TransactionManager.StartTransaction

            Dim HMSig As HMapObjects.HMapSigBase = HMapObjects.HMapSigMauer.createSig(trans, doc, twoK)

            ' A Nothing result leaves the transaction uncommitted, so the Dispose in Finally
            ' discards anything createSig may already have written.
            If HMSig IsNot Nothing Then
                trans.Commit()
            End If

        Catch ex As System.Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Mauererstellung", "TORTERIO.HMap.AppGlobal.createSigMauer", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)

        Finally
            ' This nested Try keeps an exception during cleanup from escaping the command. Such an
            ' exception is reported under the separate "(2)" message, so it can be told apart from
            ' a creation failure.
            Try
                ' The transaction is disposed while the document lock is still held, which is the
                ' reverse of the order in which they were acquired.
                If trans IsNot Nothing Then
                    trans.Dispose()
                    trans = Nothing
                End If

                If docLock IsNot Nothing Then
                    docLock.Dispose()
                    docLock = Nothing
                End If

                ' This only clears the local reference; the document itself stays open and
                ' untouched.
                If doc IsNot Nothing Then
                    doc = Nothing
                End If

            Catch ex As System.Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Mauererstellung (2)", "TORTERIO.HMap.AppGlobal.createSigMauer", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)

            End Try

        End Try

    End Sub
    ''' <summary>
    ''' These five parameterless wrappers fix CalcType to 0 through 4, so each variant can be bound
    ''' to its own command without prompting for a number.
    ''' </summary>
    Public Shared Sub createSigZaun0()
        createSigZaun(0)
    End Sub
    Public Shared Sub createSigZaun1()
        createSigZaun(1)
    End Sub
    Public Shared Sub createSigZaun2()
        createSigZaun(2)
    End Sub
    Public Shared Sub createSigZaun3()
        createSigZaun(3)
    End Sub
    Public Shared Sub createSigZaun4()
        createSigZaun(4)
    End Sub
    ''' <summary>
    ''' Uses the same lock, transaction and conditional-commit flow as createSigMauer, but the empty
    ''' Catch swallows every exception. A failure therefore leaves the drawing unchanged and
    ''' produces no message.
    ''' </summary>
    Private Shared Sub createSigZaun(ByVal CalcType As Integer)

        Dim doc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            doc = AcadDocHandler.AcadDoc
            docLock = doc.LockDocument
            trans = doc.Database.TransactionManager.StartTransaction

            ' CalcType is passed through as is; its meaning is decided inside
            ' HMapSigZaun.createSig.
            Dim HMSig As HMapObjects.HMapSigBase = HMapObjects.HMapSigZaun.createSig(trans, doc, CalcType)

            If HMSig IsNot Nothing Then
                trans.Commit()
            End If

        Catch ex As System.Exception

        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If

            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If

            If doc IsNot Nothing Then
                doc = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Creates a Treppe Sig with the third argument to HMapSigTreppe.createSig fixed to True.
    ''' Exceptions are swallowed the same way as in createSigZaun.
    ''' </summary>
    Public Shared Sub createSigTreppe()

        Dim doc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            doc = AcadDocHandler.AcadDoc
            docLock = doc.LockDocument
            trans = doc.Database.TransactionManager.StartTransaction

            Dim HMSig As HMapObjects.HMapSigBase = HMapObjects.HMapSigTreppe.createSig(trans, doc, True)

            If HMSig IsNot Nothing Then
                trans.Commit()
            End If

        Catch ex As System.Exception

        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If

            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If

            If doc IsNot Nothing Then
                doc = Nothing
            End If
        End Try

    End Sub
    ''' <summary>
    ''' updateSig1 and updateSig2 differ only in the SelectManual flag they pass on to the selection
    ''' helper.
    ''' </summary>
    Public Shared Sub updateSig1()
        updateSig(True)
    End Sub
    Public Shared Sub updateSig2()
        updateSig(False)
    End Sub

    ''' <summary>
    ''' Gathers entities carrying "HMapSig" extended data, collects them into one HMapSelection and
    ''' regenerates their geometry in a single transaction. That transaction is committed only if at
    ''' least one entry was collected.
    ''' </summary>
    Private Shared Sub updateSig(ByVal SelectManual As Boolean)

        Dim doc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            doc = AcadDocHandler.AcadDoc
            docLock = doc.LockDocument
            trans = doc.Database.TransactionManager.StartTransaction

            ' Events stay disabled for the whole edit. The matching re-enable sits in Finally, so
            ' it runs even when selection or update throws.
            With AcadDocHandler
                .EnableEvents = False
            End With

            ' SelectManual is passed straight through to getSelectionSet_ByEEDAppName, together
            ' with the app name filter and the prompt.
            Dim Selset As SelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByEEDAppName(doc.Editor, "HMapSig", SelectManual, vbCr & "Signaturen für Update auswählen: ")

            If Selset IsNot Nothing Then
                If Selset.GetObjectIds.Length > 0 Then
                    Dim HMapSel As New HMapSelection
                    ' Each selected entity is opened ForRead, and getHMapSelFromDBObj adds
                    ' whatever it finds to the one shared HMapSel. Several picked entities can
                    ' therefore feed the same selection.
                    For Each ObjId As SelectedObject In Selset
                        Dim acadObj As DBObject = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(trans, ObjId.ObjectId, OpenMode.ForRead)
                        HMapObjects.getHMapSelFromDBObj(trans, doc, acadObj, HMapSel)
                    Next
                    ' Count("") is used as the total-entries test. With zero entries nothing is
                    ' committed, and the transaction is discarded in Finally.
                    If HMapSel.Count("") > 0 Then
                        HMapSelection.updateSigGeoms(trans, doc, HMapSel)

                        trans.Commit()
                    End If
                End If
            End If

        Catch ex As System.Exception

        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If

            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If

            If doc IsNot Nothing Then
                doc = Nothing
            End If

            With AcadDocHandler
                .EnableEvents = True
            End With
        End Try
    End Sub

    ''' <summary>
    ''' explodeSig1 keeps the Sig lines (EraseSigLines False), while explodeSig2 and explodeBM1 both
    ''' erase them and are otherwise identical.
    ''' </summary>
    Public Shared Sub explodeSig1()
        explodeSig("HMapSig", False)
    End Sub
    Public Shared Sub explodeSig2()
        explodeSig("HMapSig", True)
    End Sub
    Public Shared Sub explodeBM1()
        explodeSig("HMapSig", True)
    End Sub
    ''' <summary>
    ''' Follows the same flow as updateSig but always selects manually with the 'Ursprung' prompt
    ''' and calls explodeSigGeoms. EraseSigLines is forwarded to explodeSigGeoms.
    ''' </summary>
    Private Shared Sub explodeSig(ByVal XDataAppName As String, ByVal EraseSigLines As Boolean)

        Dim doc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            doc = AcadDocHandler.AcadDoc
            docLock = doc.LockDocument
            trans = doc.Database.TransactionManager.StartTransaction

            With AcadDocHandler
                .EnableEvents = False
            End With

            Dim Selset As SelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByEEDAppName(doc.Editor, XDataAppName, True, vbCr & "Elemente für 'Ursprung' auswählen: ")

            If Selset IsNot Nothing Then
                If Selset.GetObjectIds.Length > 0 Then
                    Dim HMapSel As New HMapSelection
                    For Each ObjId As SelectedObject In Selset
                        Dim acadObj As DBObject = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(trans, ObjId.ObjectId, OpenMode.ForRead)
                        HMapObjects.getHMapSelFromDBObj(trans, doc, acadObj, HMapSel)
                    Next
                    If HMapSel.Count("") > 0 Then
                        HMapSelection.explodeSigGeoms(trans, doc, HMapSel, EraseSigLines)

                        trans.Commit()
                    End If
                End If
            End If

        Catch ex As System.Exception

        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If

            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If

            If doc IsNot Nothing Then
                doc = Nothing
            End If

            With AcadDocHandler
                .EnableEvents = True
            End With
        End Try
    End Sub

    Public Shared Sub createBemSperrmass()

        ' The current last message id is stored so that the Finally block can show only the
        ' messages this command adds.
        Dim msgIdLast As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

        Dim doc As Document = Nothing
        Dim acaddoc As BricscadApp.IAcadDocument = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Dim cpt As Point3d
        Dim LayerID As ObjectId

        ' The outer Catch covers document and lock setup. The inner Catch covers style lookup and
        ' the point loop, so the two failure kinds get different messages.
        Try
            doc = AcadDocHandler.AcadDoc
            acaddoc = TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(doc, False)
            docLock = doc.LockDocument

            Dim acadDimStyle As BricscadDb.AcadDimStyle = Nothing
            Try
                TORTERIOAcConn.AcSetFocus()
                trans = doc.Database.TransactionManager.StartTransaction
                Dim dimstylId As ObjectId
                Dim dimstyltable As DimStyleTable = DirectCast(
                    getObjectByObjectID(trans, doc.Database.DimStyleTableId, OpenMode.ForRead), DimStyleTable)
                ' If the configured Sperrmaß dimension style is missing, a message is logged and
                ' no point is requested.
                If dimstyltable.Has(My.Settings.HMapDim_StyleNameSperrmass) Then
                    dimstylId = dimstyltable(My.Settings.HMapDim_StyleNameSperrmass)

                    ' This read-only transaction is closed before any prompt, so no transaction
                    ' stays open while the editor waits for input. Each segment later gets its own
                    ' short transaction.
                    trans.Dispose()
                    trans = Nothing

                    Dim prPtRes As PromptPointResult =
                        doc.Editor.GetPoint(
                            vbCr & "Erster Punkt des Sperrmaßes: ")
                    If prPtRes.Status = PromptStatus.OK Then
                        ' Picked points arrive in UCS and are converted to WCS with Z forced to 0.
                        ' The base point is converted back to UCS so the rubber-band line starts
                        ' at the previous point.
                        cpt = TORTERIOAcTools.getWcsPoint(doc, prPtRes.Value)
                        Dim Pnt1 As New Point3d(cpt.X, cpt.Y, 0)
                        Do
                            Dim Options As New PromptPointOptions(vbCrLf & "Nächster Punkt: ")
                            Options.UseBasePoint = True
                            Options.UseDashedLine = True
                            Options.BasePoint = TORTERIOAcTools.getUcsPoint(doc, Pnt1)
                            ' AllowNone lets Enter finish the command. Any status other than OK,
                            ' including Escape, leaves the loop, while segments already committed
                            ' stay in the drawing.
                            Options.AllowNone = True

                            Dim Res As PromptPointResult = doc.Editor.GetPoint(Options)

                            If Res.Status = PromptStatus.OK Then
                                cpt = TORTERIOAcTools.getWcsPoint(doc, Res.Value)
                                Dim Pnt2 As New Point3d(cpt.X, cpt.Y, 0)
                                Dim tr As Transaction = doc.Database.TransactionManager.StartTransaction
                                Try
                                    ' The layer is resolved only once, in the first segment's
                                    ' transaction. It is the current layer when
                                    ' HMapDim_OnActiveLayer is set or the layer name is blank, and
                                    ' otherwise the layer returned by createLayer. Later segments
                                    ' reuse that id.
                                    If Not LayerID.IsValid Then
                                        If My.Settings.HMapDim_OnActiveLayer OrElse
                                           String.IsNullOrWhiteSpace(My.Settings.HMapDim_Layer) Then
                                            LayerID = doc.Database.Clayer  'current layer
                                        Else
                                            LayerID = TORTERIOAcTools.createLayer(tr, doc.Database,
                                                My.Settings.HMapDim_Layer, My.Settings.HMapDim_LayerColor,
                                                -1, 0, "", True, True, 0)
                                        End If
                                    End If
                                    Dim btr As BlockTableRecord = TORTERIOAcTools.getModelSpace(tr, doc.Database, OpenMode.ForWrite)
                                    ' Each segment is committed on its own. If
                                    ' createBemSperrmassSingle returns False, the loop ends and
                                    ' this segment's transaction is disposed uncommitted.
                                    If createBemSperrmassSingle(tr, btr, Pnt1, Pnt2, dimstylId, LayerID) Then
                                        tr.Commit()
                                    Else
                                        Exit Do
                                    End If
                                Catch ex As System.Exception
                                    TORTERIOMessaging.MessageAdd("Unknown error creating a dimension",
                                                            "TORTERIO.HMap.AppGlobal.createBemSperrmass", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                Finally
                                    If tr IsNot Nothing Then
                                        tr.Dispose()
                                        tr = Nothing
                                    End If
                                End Try
                                ' Chains the dimensions: picking A, B, C, then Enter yields two
                                ' dimensions, A–B and B–C.
                                Pnt1 = Pnt2
                            Else
                                Exit Do
                            End If
                        Loop
                    End If
                Else
                    TORTERIOMessaging.MessageAdd(
                        "Bemassungsstil '" & My.Settings.HMapDim_StyleNameSperrmass & "' nicht definiert",
                        "TORTERIO.HMap.AppGlobal.createBemSperrmass", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If

            Catch ex As System.Exception
                TORTERIOMessaging.MessageAdd("Fehler bei Bemassungserstellung", "TORTERIO.HMap.AppGlobal.createBemSperrmass", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try

        Catch ex As System.Exception
            TORTERIOMessaging.MessageAdd("Fehler bei Bemassungsvoreinstellungen",
                                    "TORTERIO.HMap.AppGlobal.createBemSperrmass", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If
            If doc IsNot Nothing Then
                doc = Nothing
            End If

            ' The message window opens only if at least one message was added after msgIdLast, and
            ' it starts from that id.
            If TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) > msgIdLast Then
                TORTERIOMessaging.MessagesShow(msgIdLast, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Dimensions a picked curve segment by segment inside one transaction, so all dimensions are
    ''' committed together at the end. The layer is created up front unless HMapDim_OnActiveLayer is
    ''' set.
    ''' </summary>
    Public Shared Sub createBemSperrmassOnCurve()

        Dim msgIdLast As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        Dim doc As Document = Nothing
        Dim acaddoc As BricscadApp.IAcadDocument = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Dim cpt As Point3d
        Dim LayerID As ObjectId

        Try
            doc = AcadDocHandler.AcadDoc
            acaddoc = TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(doc, False)
            docLock = doc.LockDocument

            trans = doc.Database.TransactionManager.StartTransaction
            Dim acadDimStyle As BricscadDb.AcadDimStyle = Nothing

            ' Get the ModelSpace
            Dim ModSp As BlockTableRecord = TORTERIOAcTools.getModelSpace(trans, doc.Database, OpenMode.ForWrite)

            ' When HMapDim_OnActiveLayer is set, LayerID keeps its default, invalid value, and
            ' createBemSperrmassSingle then leaves the dimension's layer untouched.
            If Not My.Settings.HMapDim_OnActiveLayer Then
                LayerID = TORTERIOAcTools.createLayer(trans, doc.Database, My.Settings.HMapDim_Layer,
                    My.Settings.HMapDim_LayerColor, -1, 0, "", True, True, 0)
            End If

            Try
                TORTERIOAcConn.AcSetFocus()
                Dim dimstylId As ObjectId
                Dim dimstyltable As DimStyleTable = DirectCast(
                    getObjectByObjectID(trans, doc.Database.DimStyleTableId, OpenMode.ForRead), DimStyleTable)
                If dimstyltable.Has(My.Settings.HMapDim_StyleNameSperrmass) Then
                    dimstylId = dimstyltable(My.Settings.HMapDim_StyleNameSperrmass)

                    Dim acadpc As Curve = selectSingleCurve(trans, doc,
                        vbCr & "zu bemassende Polylinie wählen: ", OpenMode.ForRead, False)

                    If acadpc IsNot Nothing Then
                        Dim c3dc As New Point3dCollection
                        ' The curve's stretch points serve as its vertex list. For example, points
                        ' P0..P3 give three dimensions (P0–P1, P1–P2, P2–P3), plus P3–P0 if the
                        ' curve is closed.
                        acadpc.GetStretchPoints(c3dc)
                        If c3dc IsNot Nothing Then
                            If c3dc.Count > 0 Then
                                ' The upper bound Count-2 keeps i+1 inside the collection. A
                                ' single point produces no loop pass.
                                For i As Integer = 0 To c3dc.Count - 2
                                    Dim Pnt1 As New Point3d(c3dc(i).X, c3dc(i).Y, 0)
                                    Dim Pnt2 As New Point3d(c3dc(i + 1).X, c3dc(i + 1).Y, 0)

                                    If Not createBemSperrmassSingle(trans, ModSp, Pnt1, Pnt2, dimstylId, LayerID) Then
                                        ' The loop stops at the first failed segment, but the
                                        ' closing segment below is still attempted.
                                        Exit For
                                    End If
                                Next
                                If acadpc.Closed Then
                                    Dim Pnt1 As New Point3d(c3dc(c3dc.Count - 1).X, c3dc(c3dc.Count - 1).Y, 0)
                                    Dim Pnt2 As New Point3d(c3dc(0).X, c3dc(0).Y, 0)
                                    createBemSperrmassSingle(trans, ModSp, Pnt1, Pnt2, dimstylId, LayerID)
                                End If
                            End If
                        End If
                    End If
                    ' The commit also runs when no curve was picked, in which case nothing has
                    ' been added.
                    trans.Commit()
                Else
                    TORTERIOMessaging.MessageAdd(
                        "Bemassungsstil '" & My.Settings.HMapDim_StyleNameSperrmass & "' nicht definiert",
                        "TORTERIO.HMap.AppGlobal.createBemSperrmassOnCurve", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If

            Catch ex As System.Exception
                TORTERIOMessaging.MessageAdd("Fehler bei Bemassungserstellung",
                                        "TORTERIO.HMap.AppGlobal.createBemSperrmassOnCurve", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try

        Catch ex As System.Exception
            TORTERIOMessaging.MessageAdd("Fehler bei Bemassungsvoreinstellungen",
                                    "TORTERIO.HMap.AppGlobal.createBemSperrmassOnCurve", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If

            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If

            If doc IsNot Nothing Then
                doc = Nothing
            End If
            If TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) > msgIdLast Then
                TORTERIOMessaging.MessagesShow(msgIdLast, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Creates one aligned dimension from Pnt1 to Pnt2, appends it to ModSp and registers it with
    ''' TrAct. It returns True on success and False after logging an exception. The caller decides
    ''' whether to commit.
    ''' </summary>
    Private Shared Function createBemSperrmassSingle(ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByVal Pnt1 As Point3d, ByVal Pnt2 As Point3d, ByVal DimStyleID As ObjectId,
                                                     ByVal LayID As ObjectId) As Boolean
        Dim returnValue As Boolean = False
        Try
            Dim lnMiddle As Point3d
            ' Adding Pnt2 as a vector and halving gives the midpoint: (0,0,0) and (10,4,0) give
            ' (5,2,0). The dimension line therefore lies on the measured segment itself.
            lnMiddle = (Pnt1 + Pnt2.GetAsVector) / 2         'Mittelpunkt Bemassungslinie
            Dim dimension As New AlignedDimension(Pnt1, Pnt2,
                lnMiddle, "", DimStyleID)
            If dimension IsNot Nothing Then
                ' A layer id is applied only when HMapDim_OnActiveLayer is off and the id is
                ' valid.
                If Not My.Settings.HMapDim_OnActiveLayer AndAlso LayID.IsValid Then
                    dimension.LayerId = LayID
                End If
                ' The dimension scale is derived from HMapDWGMassstab divided by 1000, so a value
                ' of 500 gives a Dimscale of 0.5.
                dimension.Dimscale = HMapDWGMassstab / 1000
                ModSp.AppendEntity(dimension)

                ' The entity must be registered with the transaction after being appended, so that
                ' it is committed or rolled back together with TrAct.
                TrAct.AddNewlyCreatedDBObject(dimension, True)

                'update the screen
                Dim acDoc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                ' Queued graphics are flushed and the screen is updated so that each dimension
                ' becomes visible at once, which the interactive point loop relies on for
                ' feedback.
                acDoc.TransactionManager.QueueForGraphicsFlush()
                acDoc.Editor.UpdateScreen()
                ' The annotative-scale update runs inside the same transaction as the new
                ' dimension. An exception here is caught below and makes the function return
                ' False.
                F_HMapScaleListEdit.updateDimensionsAnnoScalable_Single(TrAct, dimension, Nothing)
                returnValue = True
            End If

        Catch ex As System.Exception
            TORTERIOMessaging.MessageAdd(
                "Fehler bei Bemassungserstellung", "TORTERIO.HMap.AppGlobal.createBemSperrmassSingle", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try
        ' returnValue becomes True only after every step above has completed.
        Return returnValue
    End Function

#End Region

End Class
