' Routines on AppGlobal that change the active drawing in place: they rescale symbol blocks and
' dimensions to the drawing scale, load template definitions, raster geometry, turn height symbols
' into 3D points, move wipeout symbols in the draw order and run the text-readability tool. Most
' of them get the document from AcadDocHandler, lock it, do their work in one or more transactions
' and dispose the transaction and lock in Finally. Errors are written to TORTERIOMessaging instead
' of being raised. Several routines switch AcadDocHandler.EnableEvents off while they edit, so
' event handlers do not react to every single change.
Imports TORTERIO.HMap.Konstanten
Imports Bricscad.EditorInput
Imports Teigha.CommandLine
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.HMapObjects
Imports TORTERIO.HMap.HMapVerkDB2
Imports TORTERIO.TORTERIOStringLib

Partial Public Class AppGlobal

    ''' <summary>
    ''' Applies AppGlobal.HMapDWGMassstab in three passes, each in its own transaction: auto-scale
    ''' symbol blocks, HMAP dimension styles, then every dimension entity. The block pass runs only
    ''' if the selection is not empty; the two dimension passes run anyway.
    ''' </summary>
    Public Shared Sub rescalePointsAndDiv()
        Dim actDoc As Bricscad.ApplicationServices.Document
        Dim actDocLock1 As Bricscad.ApplicationServices.DocumentLock
        Dim actTrans1 As Transaction

        Try
            ' EnableEvents is set back to True in Finally, whatever its value was before the call.
            AcadDocHandler.EnableEvents = False
            actDocLock1 = Nothing
            actTrans1 = Nothing
            actDoc = AcadDocHandler.AcadDoc
            actDocLock1 = actDoc.LockDocument()
            ' Only references to blocks listed in HMapSymbols.BlockNames_AUTOSCALE are selected
            ' and opened for write.
            Dim mSelSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(actDoc.Editor, HMapSymbols.BlockNames_AUTOSCALE, Nothing, True, False, Nothing)
            If Not mSelSet Is Nothing AndAlso mSelSet.GetObjectIds.Length > 0 Then
                actTrans1 = actDoc.Database.TransactionManager.StartTransaction()
                For Each mObj As SelectedObject In mSelSet
                    Dim mBlock As BlockReference = TORTERIOAcTools.getObjectByObjectID(actTrans1, mObj.ObjectId, OpenMode.ForWrite)
                    Dim mDoAutoScale As Boolean = True
                    ' With the scale-from-Massstab setting off, traffic blocks keep their scale.
                    ' Program version 1 recognises them by name pattern and version 2 through
                    ' VerkehrObjFunctions.isVerkehrBlock. Any other version value leaves every
                    ' block auto-scaled.
                    If My.Settings.HMapVerk_VZScaleFromMassstab = False Then
                        Dim mBlockName As String = TORTERIOAcTools.getBlockName(actTrans1, mBlock, False).ToUpper
                        If My.Settings.HMapVerk_UseProgVersion = 1 Then
                            If (mBlockName Like "AL_AL_MAST*" OrElse mBlockName Like "VT_VZ_MASTSICHT") _
                                OrElse (mBlockName Like "VT_VZ_*") Then mDoAutoScale = False
                        ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
                            If VerkehrObjFunctions.isVerkehrBlock(mBlockName) Then mDoAutoScale = False
                        End If
                    End If
                    If mDoAutoScale Then
                        Dim mActScale As Double = 1.0
                        ' The block's own symbol factor is used only if its cached data can be
                        ' read; otherwise the factor stays 1.0.
                        Dim mTempVZPnt As New HMapObjects.HMapBlock(mBlock.ObjectId)
                        If Not mTempVZPnt Is Nothing Then
                            If mTempVZPnt.getCacheData(actTrans1) Then
                                mActScale = mTempVZPnt.PntSymbScale
                            End If
                        End If
                        ' Final scale = symbol factor × Massstab / 1000. For example, factor 1.0
                        ' at Massstab 500 gives 0.5, and factor 2.0 at Massstab 1000 gives 2.0.
                        TORTERIOAcTools.BlockRefScale(actTrans1, mBlock, mActScale * AppGlobal.HMapDWGMassstab / 1000.0)
                    End If
                Next
                ' Committing here keeps the block changes even if a later dimension pass fails.
                actTrans1.Commit()
                actTrans1.Dispose() : actTrans1 = Nothing
            End If

            'DimScales anpassen-------------------------------------------
            actTrans1 = actDoc.Database.TransactionManager.StartTransaction()
            ' The dimension style table is opened for read. Each record in it is opened for write
            ' on its own, so only the records that pass the checks are changed.
            Dim mDimStyleTable As DimStyleTable = TORTERIOAcTools.getObjectByObjectID(actTrans1, actDoc.Database.DimStyleTableId, OpenMode.ForRead)
            For Each mDimStyleTableID As ObjectId In mDimStyleTable
                If mDimStyleTableID.IsValid AndAlso Not mDimStyleTableID.IsErased Then
                    Dim mDimStyleTableRec As DimStyleTableRecord = TORTERIOAcTools.getObjectByObjectID(actTrans1, mDimStyleTableID, OpenMode.ForWrite)
                    ' The name test is case-insensitive because of ToUpper, so "hmap_text" and
                    ' "HMAP_TEXT" both match.
                    If Not mDimStyleTableRec Is Nothing AndAlso mDimStyleTableRec.Name.ToUpper Like "HMAP*" Then
                        mDimStyleTableRec.Dimscale = AppGlobal.HMapDWGMassstab / 1000.0
                    End If
                End If
            Next
            actTrans1.Commit()
            actTrans1.Dispose() : actTrans1 = Nothing

            ' Dimensions are selected by an object-type wildcard, so every dimension kind in the
            ' selection is covered. Each one gets its own Dimscale set, even if its style has
            ' already been changed above.
            Dim mSelSetDim As SelectionSet = TORTERIOAcTools.getSelectionSet_ByObjectType(actDoc.Editor, "*Dim*", Nothing, True, False, "")
            If Not mSelSetDim Is Nothing AndAlso mSelSetDim.Count > 0 Then
                actTrans1 = actDoc.Database.TransactionManager.StartTransaction()
                For Each mObj As SelectedObject In mSelSetDim
                    ' TryCast filters out any selected object that is not a Dimension, instead of
                    ' raising an error.
                    Dim mDimension As Dimension = TryCast(TORTERIOAcTools.getObjectByObjectID(actTrans1, mObj.ObjectId, OpenMode.ForWrite), Dimension)
                    If Not mDimension Is Nothing Then
                        mDimension.Dimscale = AppGlobal.HMapDWGMassstab / 1000.0
                    End If
                Next
                actTrans1.Commit()
                actTrans1.Dispose()
            End If

        Catch ex As Exception
            ' Any failure in any pass ends up here. Passes committed before the failure keep their
            ' changes.
            TORTERIOMessaging.MessageAdd("Neuskalierung der Punkte wegen Fehler abgebrochen", _
                                    "TORTERIO.HMap.AppGlobal.rescalePoints", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)

        Finally
            ' A transaction is still set only if an exception came before its commit and dispose;
            ' disposing it then discards its uncommitted changes.
            If Not actTrans1 Is Nothing Then
                actTrans1.Dispose() : actTrans1 = Nothing
            End If
            If Not actDocLock1 Is Nothing Then
                actDocLock1.Dispose()
                actDocLock1 = Nothing
            End If
            AcadDocHandler.EnableEvents = True
        End Try

    End Sub

    ''' <summary>
    ''' Merges the configured template drawing into the model space: it is inserted as a block
    ''' reference and the reference is erased at once. Annotation settings are refreshed before the
    ''' commit.
    ''' </summary>
    Public Shared Sub insertTemplate()
        Dim mActDoc As Bricscad.ApplicationServices.Document = Nothing
        Dim mActDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim mActTrans As Transaction = Nothing
        Dim mActSpace As BlockTableRecord = Nothing
        ' The earlier event state is saved so that Finally can restore it, instead of forcing it
        ' to True.
        Dim mActDocEnableEvents As Boolean = AcadDocHandler.EnableEvents

        Try
            ' The placeholder "<TORTERIOAcadAppsPath>" in the configured path is replaced with the
            ' apps path setting.
            Dim mTemplatePath As String = Replace(My.Settings.HMapTemplateFile, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)

            ' A missing or empty path, or a file that does not exist, only produces a message.
            ' Nothing is locked or changed in that case.
            If (Not mTemplatePath Is Nothing AndAlso mTemplatePath.Length > 0) AndAlso _
                My.Computer.FileSystem.FileExists(mTemplatePath) Then
                If AcadDocHandler.EnableEvents = True Then AcadDocHandler.EnableEvents = False
                'Richtiges Document holen
                mActDoc = AcadDocHandler.AcadDoc
                'DB sperren und in die DB Transaktion starten
                mActDocLock = mActDoc.LockDocument()
                mActTrans = mActDoc.Database.TransactionManager.StartTransaction()
                mActSpace = TORTERIOAcTools.getModelSpace(mActTrans, mActDoc.Database, OpenMode.ForWrite)
                ' Inserts at the origin with scale 1.0 and rotation 0.0; the returned id is the
                ' new block reference.
                Dim mActSpaceID As ObjectId = _
                    TORTERIOAcTools.BlockRefInsert(mActTrans, mActDoc, mActSpace, mTemplatePath, _
                                          New Point3d(0.0, 0.0, 0.0), ObjectId.Null, 1.0, 0.0, True, TORTERIOMessaging.MsgTypes.All)
                If mActSpaceID.IsValid Then
                    ' Erasing the reference removes it from the drawing again. Whatever the
                    ' insertion added to the database's tables stays in place.
                    TORTERIOAcTools.getObjectByObjectID(mActTrans, mActSpaceID, OpenMode.ForWrite).Erase(True)

                    ' Runs inside the open transaction, before the commit, so it sees the
                    ' definitions just inserted.
                    F_HMapScaleListEdit.updateAnnoSettings()

                    mActTrans.Commit()
                Else
                    TORTERIOMessaging.MessageAdd("Fehler beim Einlesen der Vorlagendefinitionen ('" & mTemplatePath & "')", _
                                            "TORTERIO.HMap.AppGlobal.insertTemplate", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If
            Else
                TORTERIOMessaging.MessageAdd("Vorlagendatei in HMap-Einstellungen nicht angegeben oder ungültig ('" & mTemplatePath & "')", _
                                                  "TORTERIO.HMap.AppGlobal.insertTemplate", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Einfügen der Vorlage wegen Fehler abgebrochen", _
                                    "TORTERIO.HMap.AppGlobal.insertTemplate", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Finally
            If Not mActTrans Is Nothing Then
                mActTrans.Dispose() : mActTrans = Nothing
            End If
            If Not mActDocLock Is Nothing Then
                mActDocLock.Dispose()
                mActDocLock = Nothing
            End If
            If Not mActDoc Is Nothing Then
                mActDoc = Nothing
            End If
            ' EnableEvents is only written back if it differs from the saved value.
            If Not AcadDocHandler.EnableEvents = mActDocEnableEvents Then AcadDocHandler.EnableEvents = mActDocEnableEvents
        End Try

    End Sub

    ''' <summary>
    ''' Rasters geometry through HMapFunctionsOLD.rasterGeom, then refreshes the HMap selection data
    ''' of the objects it returned, all in one transaction.
    ''' </summary>
    Public Shared Sub rasterGeom()
        Dim mActDoc As Bricscad.ApplicationServices.Document = Nothing
        Dim mActDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim mActTrans As Transaction = Nothing
        Dim mActSpace As BlockTableRecord = Nothing

        Try
            'Richtiges Document holen
            mActDoc = AcadDocHandler.AcadDoc
            'DB sperren und in die DB Transaktion starten
            mActDocLock = mActDoc.LockDocument()
            mActTrans = mActDoc.Database.TransactionManager.StartTransaction()
            ' Events are switched off only after the lock and transaction exist; Finally still
            ' sets them back to True.
            AcadDocHandler.EnableEvents = False

            ' The returned collection holds ObjectIds of the objects created or changed. Nothing
            ' or an empty collection skips the update step below.
            Dim mNewIDS As Collection = HMapFunctionsOLD.rasterGeom(mActTrans, mActDoc, 0.0)

            If Not mNewIDS Is Nothing AndAlso mNewIDS.Count > 0 Then
                Dim mSelObjs As New HMapSelection()
                For Each mTempID As ObjectId In mNewIDS
                    Dim mTempObj As DBObject = TORTERIOAcTools.getObjectByObjectID(mActTrans, mTempID, OpenMode.ForRead)
                    HMapObjects.getHMapSelFromDBObj(mActTrans, mActDoc, mTempObj, mSelObjs)
                Next
                ' Each id is mapped to HMap objects in mSelObjs; updateSigGeoms is called only if
                ' at least one was recognised.
                If mSelObjs.Count("") > 0 Then
                    'Signikanz etc upgedatet .....
                    HMapSelection.updateSigGeoms(mActTrans, mActDoc, mSelObjs)
                End If
            End If

            ' The commit also happens when raster returned nothing.
            mActTrans.Commit()

        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Rastern der Geometrien wegen Fehler abgebrochen", _
                                    "TORTERIO.HMap.AppGlobal.rasterGeom", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Finally
            If Not mActTrans Is Nothing Then
                mActTrans.Dispose() : mActTrans = Nothing
            End If
            If Not mActDocLock Is Nothing Then
                mActDocLock.Dispose()
                mActDocLock = Nothing
            End If
            If Not mActDoc Is Nothing Then
                mActDoc = Nothing
            End If
            AcadDocHandler.EnableEvents = True
        End Try

    End Sub

    ''' <summary>
    ''' Places a DBPoint in model space at the X/Y of each height symbol, with its HOEHE attribute
    ''' as Z. The guard on the name list length skips the whole routine when fewer than three
    ''' characters of block names are configured.
    ''' </summary>
    Public Shared Sub createPointsFromHMapSymbols()
        If HMapSymbols.BlockNames_HOEHE.Length > 2 Then
            Dim mActDoc As Bricscad.ApplicationServices.Document = AcadDocHandler.AcadDoc
            Dim mSelSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(mActDoc.Editor, HMapSymbols.BlockNames_HOEHE, Nothing, True, False, Nothing)
            If Not mSelSet Is Nothing AndAlso mSelSet.GetObjectIds.Length > 0 Then

                Dim mActDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
                Dim mActTrans As Transaction = Nothing
                Dim mActPnt As BlockTableRecord = Nothing
                Dim mDoRefresh As Boolean = False

                Try
                    'Actual document holen und transaktion starten
                    mActDocLock = mActDoc.LockDocument()
                    mActTrans = mActDoc.Database.TransactionManager.StartTransaction()
                    mActPnt = TORTERIOAcTools.getModelSpace(mActTrans, mActDoc.Database, OpenMode.ForWrite)

                    ' The selection is read before the document is locked; the symbols are opened
                    ' again through HMapBlock inside the transaction.
                    For Each mTempID As ObjectId In mSelSet.GetObjectIds
                        Dim mTempPnt As New HMapObjects.HMapBlock(mTempID)
                        If Not mTempPnt Is Nothing Then
                            If mTempPnt.getCacheData(mActTrans) Then
                                ' The inner Try skips a symbol whose HOEHE cannot be converted by
                                ' CDbl, so one bad value does not stop the loop.
                                Try
                                    Dim mPntX As Double = mTempPnt.PntX
                                    Dim mPntY As Double = mTempPnt.PntY
                                    Dim mPntZ As Double = CDbl(mTempPnt("HOEHE"))
                                    ' A height of exactly 0.0 creates no point, so a symbol with
                                    ' HOEHE "0" produces nothing.
                                    If Not mPntZ = 0.0 Then
                                        Dim mActPntObj As New DBPoint(New Point3d(mPntX, mPntY, mPntZ))
                                        mActPnt.AppendEntity(mActPntObj)
                                        mActTrans.AddNewlyCreatedDBObject(mActPntObj, True)
                                        mActPntObj = Nothing
                                    End If
                                Catch exi As Exception
                                End Try
                            End If
                        End If
                    Next
                    mActTrans.Commit()
                    ' The screen is refreshed only after a successful commit.
                    mDoRefresh = True

                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd("Erzeugen der Punkte aus HMap-Symbolen wegen Fehler abgebrochen", _
                                            "TORTERIO.HMap.AppGlobal.createPointsFromHMapSymbols", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                Finally
                    If Not mActTrans Is Nothing Then
                        mActTrans.Dispose() : mActTrans = Nothing
                    End If
                    If Not mActDocLock Is Nothing Then
                        mActDocLock.Dispose()
                        mActDocLock = Nothing
                    End If
                    If mDoRefresh Then
                        mActDoc.Editor.UpdateScreen()
                    End If
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves the configured wipeout symbol blocks in model space to a new place in the draw order.
    ''' No document lock or transaction is taken here; that is left to setObjectDrawOrder.
    ''' </summary>
    Public Shared Sub setHMapSymbDrawOrder()
        If HMapSymbols.BlockNames_WIPEOUT.Length > 2 Then
            Dim mAcadApp As BricscadApp.IAcadApplication = AcadDocHandler.AcadAppCOM
            Dim mBlockNames As String() = {HMapSymbols.BlockNames_WIPEOUT}
            ' A name list longer than 1900 characters is split into two comma-separated lists,
            ' each used in its own selection filter.
            If HMapSymbols.BlockNames_WIPEOUT.Length > 1900 Then
                Dim mBlockName_tmp() As String = HMapSymbols.BlockNames_WIPEOUT.Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                ' Assigning the Double quotient to Integer rounds it, so 7 names give 3.5 and
                ' therefore 4.
                Dim mCount As Integer = mBlockName_tmp.GetLength(0) / 2
                ReDim mBlockNames(1)
                For ind_name As Integer = 0 To mCount
                    mBlockNames(0) &= mBlockName_tmp(ind_name) & ","
                Next
                For ind_name As Integer = mCount To mBlockName_tmp.GetUpperBound(0)
                    mBlockNames(1) &= mBlockName_tmp(ind_name) & ","
                Next
            End If
            ' Each list runs in its own Try, so a failure with the first list still lets the
            ' second one run.
            For Each mBlockNames_temp As String In mBlockNames
                Try
                    ' Only block references on the Model layout whose block name matches the list
                    ' are selected.
                    Dim mSelFilter_wipeout As New SelectionFilter(New TypedValue() {New TypedValue(DxfCode.LayoutName, "Model"), _
                                                           New TypedValue(DxfCode.BlockName, mBlockNames_temp)})
                    Dim mSelRes_wipeout As PromptSelectionResult = _
                        AcadDocHandler.AcadDocED.SelectAll(mSelFilter_wipeout)
                    If Not mSelRes_wipeout Is Nothing AndAlso Not mSelRes_wipeout.Value Is Nothing AndAlso
                        mSelRes_wipeout.Value.GetObjectIds.Length > 0 Then
                        Dim mActIDs_wipeout As New ObjectIdCollection
                        For Each mActID_wipeout As ObjectId In mSelRes_wipeout.Value.GetObjectIds
                            mActIDs_wipeout.Add(mActID_wipeout)
                        Next
                        ' The selected ids are copied into an ObjectIdCollection because
                        ' setObjectDrawOrder takes one, with the model space id as the owner.
                        TORTERIOAcTools.setObjectDrawOrder(AcadDocHandler.AcadDoc, TORTERIOAcTools.getModelSpaceID(AcadDocHandler.AcadDocDB), mActIDs_wipeout, False, True)
                    End If
                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd("Unkown error while modifying draworder", "TORTERIO.HMap.AppGlobal.setHMapSymbDrawOrder", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs the text-readability tool with the configured file path and then shows only the
    ''' messages that the run produced.
    ''' </summary>
    Public Shared Sub setTextLesbar()
        ' The current last message id marks the start point, so messages from earlier runs are not
        ' shown again.
        Dim mFirstID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
        Try
            Dim mTextLesbarFile As String = Replace(My.Settings.HMapConfigFile_Textlesbar, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)
            TORTERIOAcadTextLesbar.TextLesbar(mTextLesbarFile, False, False)
        Catch ex As Exception
        Finally
            ' Exceptions are swallowed above, but any messages logged during the run are still
            ' displayed here.
            If TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) > mFirstID Then
                TORTERIOMessaging.MessagesShow(mFirstID, TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
            End If
        End Try
    End Sub

End Class
