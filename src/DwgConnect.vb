' Reads rows from database tables through ValisDbConnect and draws them into a drawing as hidden
' base geometry plus optional visible display entities built from symbol, text or line definitions
' that are looked up by each row's CODE and a scale code. The Database overload of drawGeom drives
' one run inside a single transaction: it registers the XData application names, builds a
' ValisLayout for the project, turns each row into vGisGeomBase subclasses through
' createGisGeomBaseEntity, asks each of them for display entities, and finally freezes the
' base-geometry layers in the layout viewports. ValisLayout uses a row's PLAN value to decide
' whether an entity goes into model space or into the layout block, shifted so the title block
' sits at 0,0. Errors are collected as messages and shown at the end, and only messages added
' since the call started are listed.
Imports System.Runtime
Imports TORTERIO.TORTERIOAcadConn
Imports Bricscad
Imports Teigha
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices.DocumentExtension
Imports Microsoft.VisualBasic.DateAndTime

''' <summary>
''' Holds only shared members and nested types; the only state shared between runs is the pass
''' counter below, which every object of one run receives as geomRegenPass.
''' </summary>
Public Class DwgConnect

#Region "Draw/Change/Delete Valis Geom"
    ''' <summary>
    ''' Counts calls of the document-level drawGeom and is passed to every geometry created in that
    ''' call, so all objects of one run share one number; being Shared it keeps rising while the
    ''' assembly is loaded and is never reset here.
    ''' </summary>
    Private Shared pGeomRegenPassGLOBAL As Integer = 0

    ''' <summary>
    ''' Entry point for the active document: locks it, prepares the environment settings, then
    ''' delegates to the Database overload. Returns two counts, index 0 for base geometries and
    ''' index 1 for display entities; both stay 0 when no document is active or an exception occurs
    ''' before the overload returns. When outputErrMsg is set, messages from environment
    ''' initialisation are shown at once, and the remaining ones are shown after the lock has been
    ''' released.
    ''' </summary>
    Friend Shared Function drawGeom(ByVal ProjName As String,
                                    ByVal TableNames As Dictionary(Of String, HMapValis2_AdminTables.ValisAdmin_TableNameItem),
                                    ByVal ScaleCodeStr As String,
                                    ByVal createEEDfromRowData As Boolean,
                                    ByVal IDsStr As String,
                                    ByVal GisOnly As Boolean,
                                    ByVal outputErrMsg As Boolean) As Integer()
        ' An upper bound of 1 gives two slots, so callers can read index 0 and index 1 even on the
        ' error paths.
        Dim resCount(1) As Integer
        ' Message ids only grow, so keeping the last id here lets the final MessagesShow list just
        ' the messages this call added.
        Dim initMaxMsgId As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
        Dim AcadDocMdiActive As Bricscad.ApplicationServices.Document = Nothing
        Dim AcadDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Try
            AcadDocMdiActive = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            If AcadDocMdiActive IsNot Nothing AndAlso AcadDocMdiActive.Database IsNot Nothing Then
                ' Writing to the document needs the lock; the Finally block releases it even when
                ' drawing throws.
                AcadDocLock = AcadDocMdiActive.LockDocument()

                Dim currLastMsgId As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
                ValisEnvironmentContent.initEnvironment(False, False, False)
                ' Initialisation messages are shown on their own, and initMaxMsgId moves past them
                ' so the final display does not list them a second time.
                If outputErrMsg AndAlso currLastMsgId < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then
                    TORTERIOTools.TORTERIOMessaging.MessagesShow(currLastMsgId, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, True)
                    initMaxMsgId = TORTERIOTools.TORTERIOMessaging.MessagesLastID
                End If

                ' The increment comes before the call, so the first run passes 1 while the field
                ' itself starts at 0.
                pGeomRegenPassGLOBAL += 1
                Dim startTime As DateTime = Now
                resCount = drawGeom(AcadDocMdiActive.Database, ProjName, TableNames, ScaleCodeStr, createEEDfromRowData, IDsStr, GisOnly, pGeomRegenPassGLOBAL, outputErrMsg)
                ' Debug.Print writes only in debug builds, so this timing line costs nothing in
                ' release builds.
                Debug.Print((Now - startTime).TotalSeconds.ToString & "s used for drawGeom.")
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("No AutoCAD Drawing active")
            End If
        Catch ex As System.Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error accessing AutoCAD drawing document", ex)
        Finally
            ' The lock is released before the messages are shown below, so the drawing is no
            ' longer locked while they are on screen.
            If AcadDocLock IsNot Nothing Then AcadDocLock.Dispose() : AcadDocLock = Nothing
            TORTERIOAcConn.AcSendCommandPrompt()
        End Try

        ' Only messages with an id above initMaxMsgId are listed, which covers whatever the
        ' overload and the error handlers above added.
        If outputErrMsg AndAlso initMaxMsgId < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then TORTERIOTools.TORTERIOMessaging.MessagesShow(initMaxMsgId, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, True)
        Return resCount
    End Function
    ''' <summary>
    ''' Does the drawing work on the given database within one transaction. That transaction is
    ''' committed only when the app names were registered and the layout is valid; otherwise
    ''' disposing it in Finally discards everything written through it. The counts add up over all
    ''' tables: index 0 counts base geometry items and index 1 counts display entity ids. ByRef on
    ''' the database has no effect here because the parameter is never reassigned.
    ''' </summary>
    Friend Shared Function drawGeom(ByRef AcadDocDB As Database,
                                    ByVal ProjName As String,
                                    ByVal TableNames As Dictionary(Of String, HMapValis2_AdminTables.ValisAdmin_TableNameItem),
                                    ByVal ScaleCodeStr As String,
                                    ByVal createEEDfromRowData As Boolean,
                                    ByVal IDsStr As String,
                                    ByVal GisOnly As Boolean,
                                    ByVal geomRegenPass As Integer,
                                    ByVal outputErrMsg As Boolean) As Integer()
        Dim resCount(1) As Integer
        Dim initMaxMsgId As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
        Dim TrAct As Transaction = Nothing
        Dim SPBlTabRec As BlockTableRecord = Nothing
        Dim lay As ValisLayout = Nothing
        Dim res As Boolean = True

        Try
            TrAct = AcadDocDB.TransactionManager.StartTransaction
            SPBlTabRec = TORTERIOAcTools.getModelSpace(TrAct, AcadDocDB, OpenMode.ForWrite)
            ' XData can only be attached under registered application names, so registration has
            ' to happen before any geometry is tagged further down.
            res = registerEEDAppNames(AcadDocDB, TrAct)

            If res Then
                ' The layout must exist before the first row is drawn, because PLAN 2 entities are
                ' appended to its block and shifted by its title block position.
                lay = New ValisLayout(AcadDocDB, TrAct, ProjName)
                If lay Is Nothing OrElse lay.isValid = False Then TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error creating layout (Project: " & ProjName & "´).") : res = False
            End If
            If res = True Then
                ' Keys of the form TABLE:ID already handled in this run; a row that the join
                ' returns more than once, or a table listed twice in TableNames, is drawn only
                ' once.
                Dim TableNamesProcessed As New List(Of String)

                For Each tablenamesItem As HMapValis2_AdminTables.ValisAdmin_TableNameItem In TableNames.Values
                    ' A table item without column names is only reported as having 0 records; no
                    ' query is run for it.
                    If tablenamesItem.getColumnNames IsNot Nothing Then
                        Dim sql As String = ""
                        ' Display tables are read as they are; every other table is joined with
                        ' its object-type view to add the OBJ_LAGE and OBJ_NAME columns.
                        If tablenamesItem.isGeomDisplayTable Then
                            sql = "SELECT <TABLENAME>.* FROM <TABLENAME> "
                        Else
                            sql = "SELECT <TABLENAME>.*, <TABLENAME_OBJEKTTYP>.LAGE as OBJ_LAGE, <TABLENAME_OBJEKTTYP>.NAME as OBJ_NAME FROM <TABLENAME> JOIN <TABLENAME_OBJEKTTYP> on (<TABLENAME>.OBJ_TYPE = <TABLENAME_OBJEKTTYP>.ID)"
                            ' This placeholder is expanded first so that the later <ID>
                            ' replacement fills in the view name: for TableID 7 it becomes
                            ' V_7_OBJEKTTYP.
                            sql = sql.Replace("<TABLENAME_OBJEKTTYP>", "V_<ID>_OBJEKTTYP")
                        End If

                        If Not String.IsNullOrEmpty(sql) Then
                            ' The filter is appended before <TABLENAME> is replaced so its
                            ' placeholder gets substituted too; IDsStr "3, 5" yields WHERE
                            ' (<table>.ID in (3,5)).
                            If Not String.IsNullOrEmpty(IDsStr) Then sql &= " WHERE (<TABLENAME>.ID in (" & toSafeIdList(IDsStr) & "))"
                            sql = sql.Replace("<TABLENAME>", tablenamesItem.TableName)
                            sql = sql.Replace("<ID>", tablenamesItem.TableID)
                            Dim readTab As DataTable = ValisDbConnect.getData(sql,
                                                                          False, True,
                                                                          tablenamesItem.TableName, False, False, outputErrMsg)

                            ' An empty result passes silently; only a Nothing result produces a
                            ' message.
                            If readTab IsNot Nothing AndAlso readTab.Rows.Count > 0 Then
                                Dim recCount As Integer = 1
                                Dim geomCount1 As Integer = 0
                                Dim geomCount2 As Integer = 0
                                For Each RowData As DataRow In readTab.Rows
                                    ' Upper-casing makes the table part of the key
                                    ' case-insensitive: row 12 of table v_7_punkt gives the key
                                    ' V_7_PUNKT:12.
                                    Dim TableNameAndID As String = readTab.TableName.ToUpper & ":" & RowData.Item("ID").ToString
                                    If Not TableNamesProcessed.Contains(TableNameAndID) Then
                                        ' Returns Nothing when creation threw and an empty list
                                        ' when no supported or valid geometry was built; neither
                                        ' case adds to the counts.
                                        Dim geomList As List(Of vGisGeomBase) = vGisGeomBase.createGisGeomBaseEntity(AcadDocDB, TrAct, SPBlTabRec, lay, RowData, geomRegenPass)
                                        If geomList IsNot Nothing AndAlso geomList.Count > 0 Then
                                            resCount(0) += geomList.Count
                                            geomCount1 += geomList.Count

                                            ' With GisOnly only the hidden base geometry is
                                            ' created, and resCount(1) stays as it is.
                                            If Not GisOnly Then
                                                For Each geomItem As vGisGeomBase In geomList
                                                    ' A Nothing result means no display entity was
                                                    ' created for this item, so it counts as zero.
                                                    Dim dispRepObjIDs As Teigha.DatabaseServices.ObjectIdCollection = geomItem.createDispRepEnts(AcadDocDB, TrAct, lay, ScaleCodeStr, geomRegenPass)
                                                    If dispRepObjIDs IsNot Nothing Then
                                                        resCount(1) += dispRepObjIDs.Count
                                                        geomCount2 += dispRepObjIDs.Count
                                                    End If
                                                Next
                                            End If
                                        End If
                                        recCount += 1
                                        ' The key is recorded even when no geometry came out, so a
                                        ' failing row is not tried again within this run.
                                        TableNamesProcessed.Add(TableNameAndID)
                                    Else
                                        Debug.Print("Objects already handled")
                                    End If
                                Next
                                ' The per-table summary shows the base count and the display count
                                ' of this table only, not the running totals.
                                TORTERIOAcConn.AcSendMessage("Table '" & tablenamesItem.TableName & "' / items created (gis/disprep): " & geomCount1.ToString & "/" & geomCount2.ToString, True, True, True)
                            Else
                                If readTab Is Nothing Then TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unknwon error occured accessing table columns, table '" & tablenamesItem.TableName & "'.")
                            End If
                        End If
                    Else
                        TORTERIOAcConn.AcSendMessage("Table '" & tablenamesItem.TableName & "' 0 records", True, False, True)
                    End If
                Next
            End If
            ' Freezing runs after every row has been drawn and inside the same transaction, so the
            ' base layers created in this run are found and frozen too.
            If res AndAlso lay IsNot Nothing Then lay.freezeGisBaseLayers(TrAct)
            If res AndAlso TrAct IsNot Nothing Then TrAct.Commit()

            ' A new transaction is needed because the first one was committed above; the viewport
            ' id kept by the layout belongs to the database, so it can be opened again here.
            If lay IsNot Nothing Then
                'activate viewport once more (draw border one more time ;-))
                TrAct.Dispose() : TrAct = Nothing
                TrAct = AcadDocDB.TransactionManager.StartTransaction
                Dim Viewport As Viewport = TrAct.GetObject(lay.pDataBorderVPOObjID, OpenMode.ForWrite)
                Viewport.On = True
                TrAct.Commit()
            End If

        Catch ex As System.Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unknwon error occured ...", ex)
        Finally
            ' Disposing a transaction that was never committed aborts it, which is how a failed
            ' run leaves the drawing unchanged.
            If TrAct IsNot Nothing Then TrAct.Dispose() : TrAct = Nothing
        End Try
        If outputErrMsg AndAlso initMaxMsgId < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then TORTERIOTools.TORTERIOMessaging.MessagesShow(initMaxMsgId, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, True)
        Return resCount
    End Function
    ''' <summary>
    ''' Rebuilds the ID filter from the comma-separated tokens that parse as whole numbers and drops
    ''' everything else: " 12, x,7" gives "12,7". When no token parses it returns NULL, and ID in
    ''' (NULL) matches no row, so a filter that was given but has no usable ID reads nothing instead
    ''' of the whole table.
    ''' </summary>
    Private Shared Function toSafeIdList(ByVal IDsStr As String) As String
        Dim idList As New List(Of String)
        For Each idItem As String In IDsStr.Split(","c)
            Dim idValue As Long
            If Long.TryParse(idItem.Trim, idValue) Then idList.Add(idValue.ToString)
        Next
        If idList.Count = 0 Then Return "NULL"
        Return String.Join(",", idList)
    End Function
    ''' <summary>
    ''' Appends every id of SourceColl to DestColl. A Nothing source is ignored, so callers can pass
    ''' the result of createCadEnt directly; DestColl must not be Nothing.
    ''' </summary>
    Friend Shared Sub addToColl(ByRef DestColl As Teigha.DatabaseServices.ObjectIdCollection, ByRef SourceColl As Teigha.DatabaseServices.ObjectIdCollection)
        If SourceColl IsNot Nothing Then
            For Each ObjItem As Teigha.DatabaseServices.ObjectId In SourceColl
                DestColl.Add(ObjItem)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Creates a layer through the helper, under a name made valid by
    ''' AppConstants.convertToValidName. A ValisLayerNumber of 0 or more is written as text into the
    ''' layer Description; freezeGisBaseLayers reads it back later but only takes numeric
    ''' descriptions above 0. A negative number leaves the description untouched.
    ''' </summary>
    Friend Shared Function createLayer(ByRef AcadDocDB As Database,
                               ByRef TrAct As Transaction,
                               ByVal LayerName As String,
                               ByVal LayerColorIndex As Short,
                               ByVal Plotable As Boolean,
                               ByVal ValisLayerNumber As Integer,
                               ByVal ViewportFrozen As Boolean) As ObjectId

        Dim resObjID As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDocDB, AppConstants.convertToValidName(LayerName), LayerColorIndex,
                                                          -1, 0, "",
                                                          Plotable, True, 0S)

        ' Layer number 0 is still written here, although freezeGisBaseLayers ignores it when it
        ' reads descriptions back.
        If Not ValisLayerNumber < 0 Then
            'set ValisLayerNummer in Description
            Dim Layer As LayerTableRecord = TrAct.GetObject(resObjID, OpenMode.ForWrite)
            Layer.Description = ValisLayerNumber.ToString
        End If

        'set ViewportFrozen
        If ViewportFrozen Then
            Dim Layer As LayerTableRecord = TrAct.GetObject(resObjID, OpenMode.ForWrite)
            ' ViewportVisibilityDefault marks the layer as frozen by default in viewports created
            ' from now on; viewports that already exist are handled by freezeGisBaseLayers.
            Layer.ViewportVisibilityDefault = True
        End If

        Return resObjID
    End Function

    ''' <summary>
    ''' Makes sure the four application names used for XData exist in the RegApp table and adds only
    ''' the missing ones through TrAct, so they persist only if the caller commits. The result
    ''' becomes True as soon as the first name has been checked or added; False comes back only when
    ''' an exception is raised before that point.
    ''' </summary>
    Friend Shared Function registerEEDAppNames(ByRef AcadDocDB As Database, ByRef TrAct As Transaction) As Boolean
        Dim res As Boolean = False
        Try
            Dim RegAppRec As RegAppTableRecord
            Dim RegAppTab As RegAppTable = TrAct.GetObject(AcadDocDB.RegAppTableId, OpenMode.ForWrite, False)
            If Not RegAppTab.Has("ValisGisBaseGraphic") Then
                RegAppRec = New RegAppTableRecord
                RegAppRec.Name = "ValisGisBaseGraphic"
                RegAppTab.Add(RegAppRec)
                ' Registering the new record with the transaction makes it part of the commit or
                ' abort of TrAct, like every other object created in this run.
                TrAct.TransactionManager.AddNewlyCreatedDBObject(RegAppRec, True)
                res = True
            Else
                res = True
            End If
            If Not RegAppTab.Has("ValisGisBaseData") Then
                RegAppRec = New RegAppTableRecord
                RegAppRec.Name = "ValisGisBaseData"
                RegAppTab.Add(RegAppRec)
                TrAct.TransactionManager.AddNewlyCreatedDBObject(RegAppRec, True)
                res = True
            Else
                res = True
            End If
            If Not RegAppTab.Has("ValisDispRep") Then
                RegAppRec = New RegAppTableRecord
                RegAppRec.Name = "ValisDispRep"
                RegAppTab.Add(RegAppRec)
                TrAct.TransactionManager.AddNewlyCreatedDBObject(RegAppRec, True)
                res = True
            Else
                res = True
            End If
            If Not RegAppTab.Has("ValisView") Then
                RegAppRec = New RegAppTableRecord
                RegAppRec.Name = "ValisView"
                RegAppTab.Add(RegAppRec)
                TrAct.TransactionManager.AddNewlyCreatedDBObject(RegAppRec, True)
                res = True
            Else
                res = True
            End If
            If Not RegAppTab.IsDisposed Then RegAppTab.Dispose()
        Catch ex As System.Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error register EED Appname(s)")
        End Try
        Return res
    End Function
#End Region

#Region "VALIS Layout"
    ''' <summary>
    ''' Paper-space layout of one project, built from the project's PLA settings: a title block
    ''' border from the first view item and a data viewport from the second. It holds the layout
    ''' block id and the title block origin that addEntity and addBlockRef use to place PLAN 2
    ''' content, and freezeGisBaseLayers applies the data view's layer settings to its viewports.
    ''' </summary>
    Public Class ValisLayout
        Friend pPlaInfo As ValisEnvironmentContent.EnvSettings_PLA = Nothing
        ''' <summary>
        ''' Block record of the layout: PLAN 2 entities are appended here, and the viewports are
        ''' looked up here.
        ''' </summary>
        Friend pLayoutBlDefID As ObjectId = ObjectId.Null

        Friend pPlaInfoView_TitleblockBorder As ValisEnvironmentContent.EnvSettings_PLA.ViewItem = Nothing
        Friend pPlaInfoView_DataBorder As ValisEnvironmentContent.EnvSettings_PLA.ViewItem = Nothing

        ''' <summary>
        ''' Entity created for the Kopf view; apart from being appended, it matters only to isValid.
        ''' </summary>
        Friend pTitleBlockBorderObjID As ObjectId
        ''' <summary>
        ''' Viewport created for the Daten view; drawGeom opens it by this id and switches it on
        ''' again after the main commit.
        ''' </summary>
        Friend pDataBorderVPOObjID As ObjectId

        ''' <summary>
        ''' Needs exactly two view items in the PLA settings; with any other count no field is set
        ''' and isValid stays False. The layout is created with a fixed plotter configuration and
        ''' paper size and made current. Every viewport except the first one found in its block is
        ''' then erased, so afterwards only that one and the data viewport added below remain.
        ''' </summary>
        Public Sub New(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByVal ProjectName As String)
            Dim PLAinfo As New ValisEnvironmentContent.EnvSettings_PLA(ProjectName)
            If PLAinfo IsNot Nothing AndAlso PLAinfo.pViewItems.Count = 2 Then
                Me.pPlaInfo = PLAinfo
                Dim layOutName As String = ProjectName
                Dim layOutPlotterConfigName As String = ""
                Dim layOutPaperName As String = ""

                'Test with standard layout
                layOutPlotterConfigName = "DWG to PDF.pc3"
                layOutPaperName = "ISO full bleed A0 (841.00 x 1189.00 mm)"

                Dim LayOutId As ObjectId = TORTERIOAcLayout.createLayout(AcadDocDB, layOutName, layOutPlotterConfigName, layOutPaperName, False, True)
                If LayOutId.IsValid Then
                    Dim LayOutPS As Layout = TrAct.GetObject(LayOutId, OpenMode.ForRead)
                    Teigha.DatabaseServices.LayoutManager.Current.CurrentLayout = LayOutPS.LayoutName
                    Dim LayOutBlockR As BlockTableRecord = TrAct.GetObject(LayOutPS.BlockTableRecordId, OpenMode.ForWrite)
                    Me.pLayoutBlDefID = LayOutPS.BlockTableRecordId

                    'Remove additional Viewports other than the first one
                    Dim VPCount As Integer = 0
                    ' Iteration order decides which viewport survives: the first VIEWPORT that is
                    ' not erased is kept, and every later one is erased.
                    For Each BlObjID As ObjectId In LayOutBlockR
                        If BlObjID.IsValid AndAlso BlObjID.IsErased = False Then
                            If BlObjID.ObjectClass.DxfName = "VIEWPORT" Then
                                VPCount += 1
                                If VPCount > 1 Then
                                    Dim VPEnt As Entity = TrAct.GetObject(BlObjID, OpenMode.ForWrite)
                                    VPEnt.Erase()
                                End If
                            End If
                        End If
                    Next

                    Me.pPlaInfoView_TitleblockBorder = PLAinfo.pViewItems.Item(0)
                    ' The border is created only when the first view is named Kopf; otherwise
                    ' pTitleBlockBorderObjID keeps its default and isValid is False.
                    If Me.pPlaInfoView_TitleblockBorder.pAusschnittName = "Kopf" Then
                        Dim AbsPosMMBlock As Geometry.Point3d = New Geometry.Point3d(0, 0, 0)
                        Me.pTitleBlockBorderObjID = Me.pPlaInfoView_TitleblockBorder.createCadEntity(TrAct, LayOutBlockR, AbsPosMMBlock, False)
                    End If

                    Me.pPlaInfoView_DataBorder = PLAinfo.pViewItems.Item(1)
                    Dim DataBorderVmPoCreated As ObjectId = ObjectId.Null
                    ' Likewise, only a second view named Daten yields the viewport id that isValid
                    ' and drawGeom rely on.
                    If Me.pPlaInfoView_DataBorder.pAusschnittName = "Daten" Then
                        Dim AbsPosMMBlock As Geometry.Point3d = New Geometry.Point3d(0, 0, 0)
                        Me.pDataBorderVPOObjID = Me.pPlaInfoView_DataBorder.createCadEntity(TrAct, LayOutBlockR, AbsPosMMBlock, True)
                    End If
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unknwon error creating layout based on PLA-file (2)")
                End If
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unknwon error creating layout based on PLA-file (PLA file not found, not evaluated or does not hold 2 views (titleblock and data)")
            End If
        End Sub
        ''' <summary>
        ''' Every piece must be present: the PLA info, the layout block, the title block entity, the
        ''' data viewport and both view items. drawGeom stops the run without committing when this
        ''' is False.
        ''' </summary>
        Friend ReadOnly Property isValid As Boolean
            Get
                Return Me.pPlaInfo IsNot Nothing AndAlso
                    Me.pLayoutBlDefID.IsValid AndAlso
                    pTitleBlockBorderObjID.IsValid AndAlso pDataBorderVPOObjID.IsValid AndAlso
                    Me.pPlaInfoView_TitleblockBorder IsNot Nothing AndAlso
                    Me.pPlaInfoView_DataBorder IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Places an entity according to PLAN: 2 moves it by the negative title block position and
        ''' appends it to the layout block, 3 appends it unchanged to ModSP, and 0, 1 or any other
        ''' value only adds a message and returns ObjectId.Null with the entity left out of the
        ''' database. Example: with the title block at pX=1000, pY=500, an entity at (1200, 700)
        ''' ends up at (200, 200) in the layout.
        ''' </summary>
        Public Function addEntity(ByRef TrAct As Transaction,
                                  ByRef Ent As Entity,
                                  ByRef ModSP As BlockTableRecord,
                                  ByVal ValisValue_PLAN As Integer) As ObjectId
            Dim resObjID As ObjectId = ObjectId.Null
            Dim targetBlockDef As BlockTableRecord = ModSP

            Select Case ValisValue_PLAN
                Case 0
                    'What happens with VALIS Data when it is insert as original? As non plotting??
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis value for PLAN value = '" & ValisValue_PLAN.ToString & "' not supported (yet)")
                Case 1
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis value for PLAN value = '" & ValisValue_PLAN.ToString & "' not supported (yet)")
                Case 2
                    'Draw in LAYOUT BLOCK (first viewport)
                    'transform from original coords to viewport aware coords (Titleblock = 0,0)

                    Dim VectToCadOrig As New Teigha.Geometry.Vector3d(-Me.pPlaInfoView_TitleblockBorder.pX, -Me.pPlaInfoView_TitleblockBorder.pY, 0)
                    ' TransformBy changes Ent in place, so the caller's object is moved as well.
                    Ent.TransformBy(Geometry.Matrix3d.Displacement(VectToCadOrig))

                    targetBlockDef = TrAct.GetObject(Me.pLayoutBlDefID, OpenMode.ForWrite)
                    resObjID = targetBlockDef.AppendEntity(Ent)
                    ' The transaction has to know the new entity, or it would not be committed
                    ' with the rest of the run.
                    TrAct.AddNewlyCreatedDBObject(Ent, True)
                Case 3
                    'Draw in MODEL-SPACE BLOCk
                    resObjID = targetBlockDef.AppendEntity(Ent)
                    TrAct.AddNewlyCreatedDBObject(Ent, True)
                Case Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis value for PLAN has invalid value '" & ValisValue_PLAN.ToString & "'")
            End Select

            ' Compares the exact runtime type, so only a plain Hatch takes this branch.
            If Ent.GetType.Equals(GetType(Teigha.DatabaseServices.Hatch)) Then
                Dim Hatch As Teigha.DatabaseServices.Hatch = CType(Ent, Teigha.DatabaseServices.Hatch)
                ' Normalises the pattern name so *SOLID, _solid and SOLID all match: upper-cased,
                ' then asterisks and underscores removed.
                If Hatch.PatternName.ToUpper.Replace("*", "").Replace("_", "") = "SOLID" Then
                    'protect SOLID Hatches from hiding accidently
                    Dim BTDef As DrawOrderTable = TrAct.GetObject(targetBlockDef.DrawOrderTableId, OpenMode.ForWrite)
                    Dim objIDColl As New ObjectIdCollection(New ObjectId() {Hatch.ObjectId})
                    BTDef.MoveToBottom(objIDColl)
                End If
            End If

            Return resObjID
        End Function
        ''' <summary>
        ''' Inserts block BlockName on layer LayID and follows the same PLAN rules as addEntity.
        ''' PLAN 2 inserts into the layout block at Pnt shifted by the title block position, using
        ''' the scale as given. PLAN 3 inserts into ModSP at Pnt, with the scale converted by the
        ''' data view's pMaßstabsZahl. Returns ObjectId.Null when PLAN is not handled or the insert
        ''' helper returns an invalid id.
        ''' </summary>
        Public Function addBlockRef(ByRef TrAct As Transaction,
                                    ByRef ModSP As BlockTableRecord,
                                    ByVal ValisValue_PLAN As Integer,
                                    ByVal Pnt As Teigha.Geometry.Point3d,
                                    ByVal BlockName As String,
                                    ByVal Scale As Double,
                                    ByVal Rot As Double,
                                    ByVal LayID As ObjectId) As ObjectId
            Dim resObjID As ObjectId = ObjectId.Null

            Select Case ValisValue_PLAN
                Case 0
                    'What happens with VALIS Data when it is insert as original? As non plotting??
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis value for PLAN value = '" & ValisValue_PLAN.ToString & "' not supported (yet)")
                Case 1
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis value for PLAN value = '" & ValisValue_PLAN.ToString & "' not supported (yet)")
                Case 2
                    'Draw in LAYOUT BLOCK (first viewport)
                    'transform from original coords to viewport aware coords (Titleblock = 0,0)
                    Dim BTDef As BlockTableRecord = TrAct.GetObject(Me.pLayoutBlDefID, OpenMode.ForWrite)
                    ' Pnt (1200, 700, 35) with the title block at (1000, 500) gives (200, 200, 0);
                    ' the Z value is dropped because the layout is flat.
                    Dim InsPnt As New Teigha.Geometry.Point3d(Pnt.X - Me.pPlaInfoView_TitleblockBorder.pX,
                                                                        Pnt.Y - Me.pPlaInfoView_TitleblockBorder.pY,
                                                                        0)

                    Dim InsScale As New Teigha.Geometry.Scale3d(Scale)
                    Dim insObjID As ObjectId
                    insObjID = TORTERIOAcTools.BlockRefInsert(TrAct, BTDef, BlockName,
                                                         InsPnt,
                                                         LayID, InsScale, Rot, True)
                    If insObjID.IsValid Then resObjID = insObjID
                Case 3
                    'Draw in MODEL-SPACE BLOCk
                    Dim InsScale As New Teigha.Geometry.Scale3d(Scale * (1000 / Me.pPlaInfoView_DataBorder.pMaßstabsZahl))
                    Dim insObjID As ObjectId
                    insObjID = TORTERIOAcTools.BlockRefInsert(TrAct, ModSP, BlockName,
                                                         Pnt,
                                                         LayID, InsScale, Rot, True)
                    If insObjID.IsValid Then resObjID = insObjID

                Case Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Valis value for PLAN has invalid value '" & ValisValue_PLAN.ToString & "'")
            End Select
            Return resObjID
        End Function
        ''' <summary>
        ''' Works in three steps. It collects every layer whose name contains GisBaseGeom, maps each
        ''' numeric layer description above 0 to its layer, and decodes the data view's layer
        ''' settings through that map into a second collection. Every VIEWPORT in the layout block
        ''' then gets the GisBaseGeom layers frozen, and each viewport after the first also gets the
        ''' decoded layers frozen. Nothing is frozen when no GisBaseGeom layer exists, and the
        ''' result is always True.
        ''' </summary>
        Public Function freezeGisBaseLayers(ByRef TrAct As Transaction) As Boolean
            Dim res As Boolean = True
            Dim FrozenLayerIDs As New ObjectIdCollection
            'all GisBase Layers
            Dim lt As LayerTable = TrAct.GetObject(Me.pLayoutBlDefID.Database.LayerTableId, OpenMode.ForRead)
            Dim LayDataDict As New Dictionary(Of Long, LayerTableRecord)
            For Each layID As ObjectId In lt
                If layID.IsValid AndAlso layID.IsErased = False Then
                    Dim LTR As LayerTableRecord = TrAct.GetObject(layID, OpenMode.ForRead)
                    ' The substring test is case-sensitive and matches the names built by
                    ' createGisGeomBaseLayer; these layers never enter LayDataDict, even when
                    ' their description holds a number.
                    If LTR.Name.Contains("GisBaseGeom") Then
                        FrozenLayerIDs.Add(layID)
                    Else
                        If Not String.IsNullOrWhiteSpace(LTR.Description) AndAlso IsNumeric(LTR.Description) Then
                            ' IsNumeric also accepts decimals, which CType then rounds to the
                            ' nearest even integer: 12.5 becomes 12 and 13.5 becomes 14.
                            Dim ValisLayerNr As Integer = CType(LTR.Description, Integer)
                            If ValisLayerNr > 0 Then
                                ' When two layers carry the same number, the first one found wins
                                ' and later ones are ignored.
                                If Not LayDataDict.ContainsKey(ValisLayerNr) Then LayDataDict.Add(ValisLayerNr, LTR)
                            End If
                        End If
                    End If
                End If
            Next

            'other layers NOT to freeze
            Dim LaysNotToFreeze As New ObjectIdCollection
            'get DisabledLayers of viewport
            Dim DisabledLayersOfViewportCount As Integer = 0 'the search algorithmus for laysettings defined in valis finds also the disabledLyr and ThawLay layersettings
            For Each LayBit32 As Long In Me.pPlaInfoView_DataBorder.pLayerSettings
                ' Each Long covers 32 layer numbers, lowest bit first after the reversal: 5 is
                ' binary 101, padded and reversed to 1010…0, so bit 1 and bits 3 to 31 are zero.
                Dim LayerBits32 As String = StrReverse(Convert.ToString(LayBit32, 2).PadLeft(32, "0"c)) 'get's 32 chars as binary
                Dim BitCount As Integer = 0
                For Each LayerVisib As Char In LayerBits32.ToCharArray
                    If LayerVisib = "0" Then
                        ' The layer number is the bit position plus 32 for each earlier Long: bit
                        ' 3 of the second Long gives 35. Bit 0 of the first Long gives 0, which is
                        ' never in LayDataDict.
                        Dim ValisLayerNumber = DisabledLayersOfViewportCount + BitCount
                        If LayDataDict.ContainsKey(ValisLayerNumber) Then
                            LaysNotToFreeze.Add(LayDataDict(ValisLayerNumber).ObjectId)
                        End If
                    End If
                    BitCount += 1
                Next
                DisabledLayersOfViewportCount += 32 '1x Long = 1 x 32 bit
            Next

            'freeze gisbase layers for each viewport
            If FrozenLayerIDs.Count > 0 Then
                Dim ViewportCount As Integer = 0
                Dim LayOutBlockR As BlockTableRecord = TrAct.GetObject(Me.pLayoutBlDefID, OpenMode.ForRead)
                For Each BlObjID As ObjectId In LayOutBlockR
                    If BlObjID.IsValid AndAlso BlObjID.IsErased = False Then
                        If BlObjID.ObjectClass.DxfName = "VIEWPORT" Then
                            Dim VP As Viewport = TrAct.GetObject(BlObjID, OpenMode.ForWrite)
                            ' FreezeLayersInViewport takes an enumerator, so each call walks its
                            ' collection from the start.
                            VP.FreezeLayersInViewport(FrozenLayerIDs.GetEnumerator)
                            'Disabled Layer in Viewport
                            If ViewportCount > 0 Then
                                VP.FreezeLayersInViewport(LaysNotToFreeze.GetEnumerator)
                            End If
                            ViewportCount += 1
                        End If
                    End If
                Next
            End If

            Return res
        End Function
    End Class
#End Region

#Region "Class VGisBaseEntity"
    ''' <summary>
    ''' Base for one base geometry drawn from a data row. Subclasses create the hidden CAD entity
    ''' (createGisBaseEnt) and the visible display entities (createDispRepEnts). The base class
    ''' supplies the XData tagging, the defaults for display entities, and the factory
    ''' createGisGeomBaseEntity, which picks the subclass from the row. pRowData is the row read
    ''' from the table; pRowGraphic is the row that holds the geometry, which is either the data row
    ''' itself or one of its segment rows.
    ''' </summary>
    Public MustInherit Class vGisGeomBase
        ''' <summary>
        ''' A subclass sets this to True only after its entity was created; the factory keeps only
        ''' items that report valid.
        ''' </summary>
        Friend pIsValid As Boolean = False
        Friend pRowData As DataRow = Nothing
        Friend pRowGraphic As DataRow = Nothing
        ''' <summary>
        ''' Run number taken from drawGeom's counter; -1 until the constructor sets it.
        ''' </summary>
        Friend pGeomRegenPass As Integer = -1
        Friend pGeomType As geomValisType = geomValisType.unknown
        ''' <summary>
        ''' The handle of this id goes into the XData of the base entity and of every display
        ''' entity, which links them together.
        ''' </summary>
        Friend pGeomObjID As ObjectId = ObjectId.Null
        ''' <summary>
        ''' vGisPoint sets this to a zero-size box at its insertion point.
        ''' </summary>
        Friend pGeomExtents As Extents3d
        ''' <summary>
        ''' SEGMENT_TYPE strings are converted to this enum; 7 has no member, so a segment of type 7
        ''' falls into the Case Else branch of the factory.
        ''' </summary>
        Public Enum geomValisType
            unknown = -1
            Point = 0
            Label = 1
            Symbol = 2
            Netzmarke = 3
            Verbindung = 4
            Bemassung = 5
            Flaeche = 6
            Raster = 8
        End Enum

        Public MustOverride Function createGisBaseEnt(ByRef AcadDocDB As Teigha.DatabaseServices.Database,
                                                      ByRef TrAct As Teigha.DatabaseServices.Transaction,
                                                      ByRef ModSP As Teigha.DatabaseServices.BlockTableRecord,
                                                      ByRef Layout As ValisLayout,
                                                      ByRef RowData As System.Data.DataRow,
                                                      ByRef RowGraphic As System.Data.DataRow) As Teigha.DatabaseServices.ObjectId
        Public MustOverride Function createDispRepEnts(ByRef AcadDocDB As Teigha.DatabaseServices.Database,
                                                       ByRef TrAct As Teigha.DatabaseServices.Transaction,
                                                       ByRef Layout As ValisLayout,
                                                       ByVal ScaleCodeStr As String,
                                                       ByVal geomRegenPass As Integer) As Teigha.DatabaseServices.ObjectIdCollection

        ''' <summary>
        ''' Stores the row, the type and the run number; the item stays invalid until a subclass
        ''' succeeds.
        ''' </summary>
        Public Sub New(ByRef RowData As System.Data.DataRow,
                       ByVal geomType As geomValisType,
                       ByVal GeomRegenPass As Integer)
            pRowData = RowData
            pGeomType = geomType
            pGeomRegenPass = GeomRegenPass
        End Sub

        Public Overridable ReadOnly Property isValid As Boolean
            Get
                Return pIsValid
            End Get
        End Property
        Public Overridable ReadOnly Property myGeomValisType As geomValisType
            Get
                Return Me.pGeomType
            End Get
        End Property

        ''' <summary>
        ''' Writes two XData sets onto the base entity: ValisGisBaseGraphic from the graphic row and
        ''' ValisGisBaseData from the data row. Each set is a header (table name, row ID and, for
        ''' the graphic set, the entity's own handle) followed by a separator and one entry per
        ''' column.
        ''' </summary>
        Friend Function addGisGeomEED(ByRef TrAct As Teigha.DatabaseServices.Transaction) As Boolean
            Dim res As Boolean = False
            Dim RowD As DataRow = Me.pRowData
            Dim RowG As DataRow = Me.pRowGraphic
            ' When no separate graphic row exists and the data row has a LAYER column, the data
            ' row serves as graphic row, so both sets come from the same row.
            If RowG Is Nothing AndAlso RowD IsNot Nothing AndAlso RowD.Table.Columns.Contains("LAYER") Then RowG = RowD
            Try
                If RowG IsNot Nothing Then
                    Dim RB As New ResultBuffer
                    RB.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "ValisGisBaseGraphic"))
                    RB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, RowG.Table.TableName))
                    RB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, RowG.Item("ID").ToString))
                    RB.Add(New TypedValue(DxfCode.ExtendedDataHandle, Me.pGeomObjID.Handle))
                    ' The separator divides the fixed header from the column entries that
                    ' addEEDfromROW appends.
                    RB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "----------"))
                    If addEEDfromROW(RB, RowG) Then
                        Dim TrObj As DBObject = TrAct.GetObject(Me.pGeomObjID, OpenMode.ForWrite)
                        ' Assigning XData replaces only the data of the application names
                        ' contained in RB; the second block uses another name, so both sets end up
                        ' on the entity.
                        TrObj.XData = RB
                        RB = Nothing
                        res = True
                    End If
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("GeomBaseEED could not be saved to entity (no valid data 'RowGraphic')")
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("GeomBaseEED could not be saved to entity", ex)
                res = False
            End Try

            Try
                ' The result ends up True when either buffer was written and no later step failed;
                ' an exception in this block sets it False even if the first block succeeded.
                If RowD IsNot Nothing Then
                    Dim RB As New ResultBuffer
                    RB.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "ValisGisBaseData"))
                    RB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, RowD.Table.TableName))
                    RB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, RowD.Item("ID").ToString))
                    RB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "----------"))
                    If addEEDfromROW(RB, RowD) Then
                        Dim TrObj As DBObject = TrAct.GetObject(Me.pGeomObjID, OpenMode.ForWrite)
                        TrObj.XData = RB
                        RB = Nothing
                        res = True
                    End If
                ElseIf RowD Is Nothing Then
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("GeomBaseEED could not be saved to entity (no valid data 'RowData')")
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("GeomBaseEED could not be saved to entity", ex)
                res = False
            End Try

            Return res
        End Function
        ''' <summary>
        ''' Gives a display entity the same two XData sets as the base entity, with the handle in
        ''' the graphic set still pointing to the base entity pGeomObjID. It then moves the entity
        ''' to the layer that createDispRepLayer picks from the graphic row, or to layer 0 when that
        ''' id is invalid. The layer stays as it is when there is no graphic row. The result follows
        ''' the same rules as addGisGeomEED.
        ''' </summary>
        Friend Function setDispRepEnt_Defaults(ByRef TrAct As Teigha.DatabaseServices.Transaction,
                                               ByVal DispRepObjID As Teigha.DatabaseServices.ObjectId,
                                               ByRef RowData As DataRow,
                                               ByRef RowGraphic As DataRow) As Boolean
            Dim res As Boolean = False
            Dim DispRepEnt As Entity = TrAct.GetObject(DispRepObjID, OpenMode.ForWrite)
            Dim RowD As DataRow = RowData
            Dim RowG As DataRow = RowGraphic
            If RowG Is Nothing AndAlso RowD IsNot Nothing AndAlso RowD.Table.Columns.Contains("LAYER") Then RowG = RowD

            Try
                If RowG IsNot Nothing Then
                    Dim RB As New ResultBuffer
                    RB.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "ValisGisBaseGraphic"))
                    RB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, RowG.Table.TableName))
                    RB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, RowG.Item("ID").ToString))
                    RB.Add(New TypedValue(DxfCode.ExtendedDataHandle, Me.pGeomObjID.Handle))
                    RB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "----------"))
                    If addEEDfromROW(RB, RowG) Then
                        DispRepEnt.XData = RB
                        RB = Nothing
                        res = True
                    End If
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("GeomBaseEED could not be saved to entity (no valid data 'RowGraphic')")
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("GeomBaseEED could not be saved to entity", ex)
                res = False
            End Try

            Try
                If RowD IsNot Nothing Then
                    Dim RB As New ResultBuffer
                    RB.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "ValisGisBaseData"))
                    RB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, RowD.Table.TableName))
                    RB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, RowD.Item("ID").ToString))
                    RB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "----------"))
                    If addEEDfromROW(RB, RowD) Then
                        DispRepEnt.XData = RB
                        RB = Nothing
                        res = True
                    End If
                ElseIf RowD Is Nothing Then
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("GeomBaseEED could not be saved to entity (no valid data 'RowData')")
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("GeomBaseEED could not be saved to entity", ex)
                res = False
            End Try

            If RowG IsNot Nothing Then
                Dim layID As ObjectId = ValisEnvironmentContent.EnvSettingsFileItem_LAYERTAB.createDispRepLayer(DispRepEnt.Database, TrAct, RowG)
                If layID.IsValid Then DispRepEnt.LayerId = layID Else DispRepEnt.Layer = "0"
            End If

            Return res
        End Function
        Private Function addEEDfromROW(ByRef DestRB As ResultBuffer, ByRef Row As DataRow) As Boolean
            Dim res As Boolean = True
            Try
                For Each col As DataColumn In Row.Table.Columns
                    Dim dType As Type = col.DataType
                    If dType.Equals(GetType(String)) Then
                        DestRB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, col.ColumnName & "[C]:" & Row.Item(col.ColumnName).ToString))
                    ElseIf dType.Equals(GetType(Integer)) OrElse dType.Equals(GetType(Short)) OrElse dType.Equals(GetType(Long)) Then
                        DestRB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, col.ColumnName & "[I]:" & Row.Item(col.ColumnName).ToString))
                    ElseIf dType.Equals(GetType(Double)) OrElse dType.Equals(GetType(Decimal)) Then
                        DestRB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, col.ColumnName & "[D]:" & Row.Item(col.ColumnName).ToString))
                    ElseIf dType.Equals(GetType(DateTime)) Then
                        DestRB.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, col.ColumnName & "[T]:" & Row.Item(col.ColumnName).ToString))
                    ElseIf dType.Equals(GetType(HMapValisDbConnector.TORTERIOOraDefs.SdoGeometry)) Then
                        Continue For
                    Else
                        Debug.Print("")
                    End If
                Next
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error creating Resultbuffer from Datarow")
                res = False
            End Try
            Return res
        End Function

        ''' <summary>
        ''' Builds the base-geometry layer for the row's table: table V_7_PUNKT gives
        ''' VALIS_GisBaseGeom_V_7_PUNKT_ before convertToValidName. The layer uses color 254, does
        ''' not plot, and is frozen by default in new viewports. Its number comes from the data
        ''' row's LAYER column, or failing that from the graphic row's; without either it is -1, and
        ''' the description is left unset.
        ''' </summary>
        Friend Function createGisGeomBaseLayer(ByRef AcadDocDB As Teigha.DatabaseServices.Database,
                                               ByRef TrAct As Teigha.DatabaseServices.Transaction,
                                               ByRef RowData As System.Data.DataRow,
                                               ByRef RowGraphic As System.Data.DataRow) As Teigha.DatabaseServices.ObjectId
            Dim extPart As String = "_" & RowData.Table.TableName & "_"
            Dim ValisLayerNr As Integer = -1
            If RowData IsNot Nothing AndAlso RowData.Table.Columns.Contains("LAYER") Then
                ' A DBNull in LAYER cannot be converted to Integer and throws; the factory's Catch
                ' turns that into a Nothing result.
                ValisLayerNr = RowData("LAYER")
            ElseIf RowGraphic IsNot Nothing AndAlso RowGraphic.Table.Columns.Contains("LAYER") Then
                ValisLayerNr = RowGraphic("LAYER")
            End If
            Return DwgConnect.createLayer(AcadDocDB, TrAct, AppConstants.convertToValidName("VALIS_GisBaseGeom" & extPart & ""), 254, False, ValisLayerNr, True)
        End Function

        ''' <summary>
        ''' Turns one data row into base geometry items. Rows with a SEGMENT_ID column yield one
        ''' item per listed segment; all other rows yield at most one item, whose type is taken from
        ''' the last underscore-separated part of the table name. Items are added only when valid,
        ''' and each gets its XData right away. Any exception outside the per-segment handler
        ''' returns Nothing instead of a list.
        ''' </summary>
        Public Shared Function createGisGeomBaseEntity(ByRef AcadDocDB As Teigha.DatabaseServices.Database,
                                                       ByRef TrAct As Teigha.DatabaseServices.Transaction,
                                                       ByRef ModSP As BlockTableRecord,
                                                       ByRef Layout As ValisLayout,
                                                       ByRef RowData As DataRow,
                                                       ByVal geomRegenPass As Integer) As List(Of vGisGeomBase)
            Dim resObjList As New List(Of vGisGeomBase)
            Try
                Dim TabNamePrefix As String = ValisDbConnect.getTablePrefix(RowData)
                If RowData.Table.Columns.Contains("SEGMENT_ID") Then
                    Dim segIdStr As String = RowData.Item("SEGMENT_ID").ToString
                    ' SEGMENT_ID and SEGMENT_TYPE are parallel comma lists: IDs 11,12 with types
                    ' 0,4 give a Point for segment 11 at index 0 and a Verbindung for segment 12
                    ' at index 1.
                    Dim segIDs() As String = segIdStr.Split(","c)
                    ' The segment rows are fetched once per data row; vGisLine then picks
                    ' segRows(i) by index.
                    Dim segRows() As DataRow = ValisDbConnect.getSegments(segIdStr, TabNamePrefix)
                    Dim segTypeStr As String = RowData.Item("SEGMENT_TYPE").ToString
                    Dim segTypeList() As String = segTypeStr.Split(","c)
                    For i = 0 To segIDs.GetUpperBound(0)
                        Dim myGeomType As geomValisType = geomValisType.unknown
                        Try
                            ' A numeric string converts through its integer value, so 4 gives
                            ' Verbindung; text that is not a number throws and is reported in the
                            ' Catch below without stopping the remaining segments.
                            myGeomType = CType(segTypeList(i), geomValisType)
                            Dim curGeomItem As vGisGeomBase = Nothing
                            Select Case myGeomType
                                Case geomValisType.Point
                                    Dim PktItem As New vGisPoint(AcadDocDB, TrAct, ModSP, Layout, RowData, i, myGeomType, geomRegenPass)
                                    If PktItem IsNot Nothing AndAlso PktItem.isValid Then
                                        curGeomItem = PktItem
                                        resObjList.Add(PktItem)
                                    End If
                                Case geomValisType.Label
                                    Dim TxtItem As New vGisPoint(AcadDocDB, TrAct, ModSP, Layout, RowData, i, myGeomType, geomRegenPass)
                                    If TxtItem IsNot Nothing AndAlso TxtItem.isValid Then
                                        curGeomItem = TxtItem
                                        resObjList.Add(TxtItem)
                                    End If
                                Case geomValisType.Symbol
                                    Dim SymItem As New vGisPoint(AcadDocDB, TrAct, ModSP, Layout, RowData, i, myGeomType, geomRegenPass)
                                    If SymItem IsNot Nothing AndAlso SymItem.isValid Then
                                        curGeomItem = SymItem
                                        resObjList.Add(SymItem)
                                    End If
                                Case geomValisType.Verbindung
                                    Dim LineItem As New vGisLine(AcadDocDB, TrAct, ModSP, Layout, RowData, segRows, i, myGeomType, geomRegenPass)
                                    If LineItem IsNot Nothing AndAlso LineItem.isValid Then
                                        curGeomItem = LineItem
                                        resObjList.Add(LineItem)
                                    End If
                                Case Else
                                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Value for SEGMENT_TYPE = '" & segTypeList(i).ToString & "' invalid or not supported yet")
                            End Select
                            ' curGeomItem is set only for valid items, so only those get XData.
                            If curGeomItem IsNot Nothing Then curGeomItem.addGisGeomEED(TrAct)
                        Catch ex As Exception
                            myGeomType = geomValisType.unknown
                            ' The If operator guards the lookup for a SEGMENT_TYPE list shorter
                            ' than the SEGMENT_ID list, where the type is reported as empty.
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Invalid value for SEGMENT_TYPE='" & If(i <= segTypeList.GetUpperBound(0), segTypeList(i), "") & "' in table '" & RowData.Table.TableName & "'")
                        End Try
                    Next
                Else
                    ' The last part of the table name picks the type: V_7_HEKTAR gives HEKTAR,
                    ' which becomes Netzmarke and is built as vGisPoint with index -2.
                    Dim ComponentNames() As String = RowData.Table.TableName.ToUpper.Split("_".ToCharArray)
                    Dim TableName As String = ComponentNames(ComponentNames.GetUpperBound(0))
                    Dim myGeomType As geomValisType = geomValisType.unknown
                    Select Case TableName
                        Case "BESCH"
                            myGeomType = geomValisType.Label
                        Case "HEKTAR"
                            myGeomType = geomValisType.Netzmarke
                        Case "PUNKT"
                            myGeomType = geomValisType.Point
                        Case "SYMBOL"
                            myGeomType = geomValisType.Symbol
                        Case "GRAFIK"
                            myGeomType = geomValisType.Verbindung
                        Case "FLAECHE"
                            myGeomType = geomValisType.Flaeche
                        Case "BEMASS"
                            myGeomType = geomValisType.Bemassung
                        Case "RASTER"
                            myGeomType = geomValisType.Raster
                        Case Else
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Invalid TableType '" & TableName & "'")
                            myGeomType = geomValisType.unknown
                    End Select

                    Dim curGeomItem As vGisGeomBase = Nothing
                    Select Case myGeomType
                        Case geomValisType.Point
                            Dim PktItem As New vGisPoint(AcadDocDB, TrAct, ModSP, Layout, RowData, -1, myGeomType, geomRegenPass)
                            If PktItem IsNot Nothing AndAlso PktItem.isValid Then
                                curGeomItem = PktItem
                                resObjList.Add(PktItem)
                            End If
                        Case geomValisType.Label
                            Dim TxtItem As New vGisPoint(AcadDocDB, TrAct, ModSP, Layout, RowData, -1, myGeomType, geomRegenPass)
                            If TxtItem IsNot Nothing AndAlso TxtItem.isValid Then
                                curGeomItem = TxtItem
                                resObjList.Add(TxtItem)
                            End If
                        Case geomValisType.Symbol
                            Dim SymItem As New vGisPoint(AcadDocDB, TrAct, ModSP, Layout, RowData, -1, myGeomType, geomRegenPass)
                            If SymItem IsNot Nothing AndAlso SymItem.isValid Then
                                curGeomItem = SymItem
                                resObjList.Add(SymItem)
                            End If
                        Case geomValisType.Verbindung
                            ' With index -1 and no segment rows, vGisLine uses the data row itself
                            ' as its graphic row.
                            Dim LineItem As New vGisLine(AcadDocDB, TrAct, ModSP, Layout, RowData, Nothing, -1, myGeomType, geomRegenPass)
                            If LineItem IsNot Nothing AndAlso LineItem.isValid Then
                                curGeomItem = LineItem
                                resObjList.Add(LineItem)
                            End If
                        Case geomValisType.Netzmarke
                            Dim SymItem As New vGisPoint(AcadDocDB, TrAct, ModSP, Layout, RowData, -2, myGeomType, geomRegenPass)
                            If SymItem IsNot Nothing AndAlso SymItem.isValid Then
                                curGeomItem = SymItem
                                resObjList.Add(SymItem)
                            End If

                        Case geomValisType.Bemassung
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("GeomType 'Bemassung' invalid or not supported yet")
                        Case geomValisType.Flaeche
                            Dim PgonItem As New vGisPolygon(AcadDocDB, TrAct, ModSP, Layout, RowData, -1, myGeomType, geomRegenPass)
                            If PgonItem IsNot Nothing AndAlso PgonItem.isValid Then
                                curGeomItem = PgonItem
                                resObjList.Add(PgonItem)
                            End If
                        Case geomValisType.Raster
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("GeomType 'Raster' invalid or not supported yet")
                        Case Else
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("GeomType '" & myGeomType.ToString & "' unkown.")
                    End Select
                    If curGeomItem IsNot Nothing AndAlso curGeomItem.isValid Then curGeomItem.addGisGeomEED(TrAct)
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unknown error", ex)
                ' A partly filled list is discarded; entities created before the exception stay in
                ' the transaction and are committed with the rest of the run.
                resObjList = Nothing
            End Try
            Return resObjList
        End Function
    End Class
#End Region

#Region "GisBase Entities"
    ''' <summary>
    ''' Point-like base geometry, used for Point, Label, Symbol and Netzmarke rows. It is one block
    ''' reference at the graphic row's X/Y/Z, and its position, rotation and scale are exposed
    ''' read-only through Pnt, RotCAD and Scale.
    ''' </summary>
    Public Class vGisPoint : Inherits vGisGeomBase
        Private pPnt As Teigha.Geometry.Point3d
        Private pRotCAD As Double = 0
        Private pScale As Double = 1

        Public Sub New(ByRef AcadDocDB As Teigha.DatabaseServices.Database,
                       ByRef TrAct As Teigha.DatabaseServices.Transaction,
                       ByRef ModSp As Teigha.DatabaseServices.BlockTableRecord,
                       ByRef Layout As ValisLayout,
                       ByRef RowData As DataRow,
                       ByVal Index As Integer,
                       ByVal GeomType As geomValisType,
                       ByVal GeomRegenPass As Integer)
            MyBase.New(RowData, GeomType, GeomRegenPass)
        End Sub

        Public ReadOnly Property Pnt As Geometry.Point3d
            Get
                Return Me.pPnt
            End Get
        End Property
        Public ReadOnly Property RotCAD As Double
            Get
                Return Me.pRotCAD
            End Get
        End Property
        Public ReadOnly Property Scale As Double
            Get
                Return Me.pScale
            End Get
        End Property

        ''' <summary>
        ''' Reads position, rotation and PLAN from the rows, creates the base layer, and inserts the
        ''' point block through Layout.addBlockRef. Returns the new block reference id, or
        ''' ObjectId.Null when the block name setting is empty or the insertion returned an invalid
        ''' id.
        ''' </summary>
        Public Overrides Function createGisBaseEnt(ByRef AcadDocDB As Database,
                                                   ByRef TrAct As Transaction,
                                                   ByRef ModSP As BlockTableRecord,
                                                   ByRef Layout As ValisLayout,
                                                   ByRef RowData As DataRow,
                                                   ByRef RowGraphic As DataRow) As ObjectId
            Dim resObjID As ObjectId = ObjectId.Null
            Dim ValisGisPoint_BlockNameFile As String = AppConstants.getValisGisPoint_BlockNameFile
            If Not String.IsNullOrWhiteSpace(ValisGisPoint_BlockNameFile) Then
                ' Val reads the leading numeric part of the text, so 12.5m gives 12.5 and text
                ' without a leading number gives 0.
                Dim PktX As Double = Val(RowGraphic.Item("X"))
                Dim PktY As Double = Val(RowGraphic.Item("Y"))
                Dim PktZ As Double = 0
                If RowGraphic.Table.Columns.Contains("Z") Then
                    PktZ = Val(RowGraphic.Item("Z"))
                    ' A Z of -999 is treated as no height and placed at 0.
                    If PktZ = -999 Then PktZ = 0
                End If
                Me.pPnt = New Geometry.Point3d(PktX, PktY, PktZ)
                Me.pScale = 1
                Me.pRotCAD = 0

                ' When both rows have MARKER_ROT, the graphic row's value on the next line wins.
                ' The comma becomes a dot because Val only recognises the dot as decimal
                ' separator, so 12,5 is read as 12.5 rather than 12.
                If RowData.Table.Columns.Contains("MARKER_ROT") Then Me.pRotCAD = ValisEnvironmentContent.ValisRot_to_CadRotRad(Val(RowData.Item("MARKER_ROT").ToString.Replace(",", ".")))
                If RowGraphic.Table.Columns.Contains("MARKER_ROT") Then Me.pRotCAD = ValisEnvironmentContent.ValisRot_to_CadRotRad(Val(RowGraphic.Item("MARKER_ROT").ToString.Replace(",", ".")))

                Dim GisLayID As ObjectId = Me.createGisGeomBaseLayer(AcadDocDB, TrAct, RowData, RowGraphic)
                ' Without a PLAN column the value stays -1, which addBlockRef rejects, and the
                ' failure message below is added.
                Dim valisValue_Plan As Integer = -1
                If RowGraphic.Table.Columns.Contains("PLAN") Then
                    valisValue_Plan = CType(RowGraphic.Item("PLAN"), Integer)
                End If
                Dim insObjID As ObjectId = Layout.addBlockRef(TrAct, ModSP, valisValue_Plan,
                                                              Me.pPnt, ValisGisPoint_BlockNameFile, Me.pScale, Me.pRotCAD,
                                                              GisLayID)
                If insObjID.IsValid Then
                    Me.pGeomExtents = New Extents3d(pPnt, pPnt)
                    resObjID = insObjID
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("ValisGisPoint could not be created, block insertion failed (could be PLAN <> 2 and <> 3).")
                End If
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("ValisGisPoint could not be created, block definition not found.")
            End If
            Return resObjID
        End Function
        ''' <summary>
        ''' Builds the display entities from the definition that CODE selects for the current scale
        ''' code. Point rows get a point symbol, plus a second symbol when the data table ends in
        ''' _SYMBOL. Label rows get a text built from CODE and TEXT. Symbol rows try the
        ''' point-symbol table first and then the symbol table. Each entity created then gets XData
        ''' and a layer through setDispRepEnt_Defaults, and an empty result is returned as Nothing.
        ''' </summary>
        Public Overrides Function createDispRepEnts(ByRef AcadDocDB As Database,
                                                    ByRef TrAct As Transaction,
                                                    ByRef Layout As ValisLayout,
                                                    ByVal ScaleCodeStr As String,
                                                    ByVal geomRegenPass As Integer) As ObjectIdCollection
            Dim resColl As New ObjectIdCollection

            Try
                If Me.pGeomType = geomValisType.Point Then
                    'Zeichen auslesen
                    Dim thisCode As String = ""
                    If Me.pRowGraphic IsNot Nothing Then
                        thisCode = Me.pRowGraphic.Item("CODE").ToString
                    ElseIf Me.pRowData IsNot Nothing AndAlso Me.pRowData.Table.Columns.Contains("CODE") Then
                        thisCode = Me.pRowData.Item("CODE").ToString
                        ' From here on the data row also acts as graphic row, so
                        ' setDispRepEnt_Defaults below tags and layers the entities from it.
                        Me.pRowGraphic = Me.pRowData
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error creating DispRep for GeomType = 'Punkt', no Code found in data.")
                    End If

                    If Not String.IsNullOrWhiteSpace(thisCode) Then
                        Dim PNKsymbDEF As ValisEnvironmentContent.EnvSettingsFileItem_PUNKTSYMBOLTAB.Item = ValisEnvironmentContent.getPUNKTSYMBOL(thisCode, ScaleCodeStr)
                        If PNKsymbDEF IsNot Nothing Then
                            addToColl(resColl, PNKsymbDEF.createCadEnt(AcadDocDB, TrAct, Me, ScaleCodeStr))
                        Else
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error: not SymbolDef found for CODE = '" & thisCode & "'")
                        End If
                    End If

                    'special treatment for point/line/polygon + SYMBOL(SYMBOLNR)
                    If pRowData IsNot Nothing AndAlso pRowData.Table.TableName.ToUpper.EndsWith("_SYMBOL") Then
                        thisCode = pRowData.Item("CODE").ToString
                        If Not String.IsNullOrWhiteSpace(thisCode) Then
                            Dim PNKsymbDEF As ValisEnvironmentContent.EnvSettingsFileItem_PUNKTSYMBOLTAB.Item = ValisEnvironmentContent.getPUNKTSYMBOL(thisCode, ScaleCodeStr)
                            If PNKsymbDEF IsNot Nothing Then
                                addToColl(resColl, PNKsymbDEF.createCadEnt(AcadDocDB, TrAct, Me, ScaleCodeStr))
                            Else
                                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error: not SymbolDef found for CODE = '" & thisCode & "'")
                            End If
                        End If
                    End If
                ElseIf Me.pGeomType = geomValisType.Label Then
                    ' The Label branch reads CODE and TEXT from the graphic row and expects it to
                    ' be set.
                    Dim thisTextCode As String = Me.pRowGraphic.Item("CODE").ToString
                    Dim TextDEF As ValisEnvironmentContent.EnvSettingsFileItem_TEXTTAB.Item = ValisEnvironmentContent.getTEXTDEF(thisTextCode, ScaleCodeStr)
                    If TextDEF IsNot Nothing Then
                        Dim thisTextText As String = Me.pRowGraphic.Item("TEXT").ToString
                        addToColl(resColl, TextDEF.createCadEnt(AcadDocDB, TrAct, Me, Layout, thisTextText))
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error: not TextDef found for CODE = '" & thisTextCode & "'")
                    End If

                ElseIf Me.pGeomType = geomValisType.Symbol Then
                    Dim thisCode As String = Me.pRowGraphic.Item("CODE").ToString
                    ' The CODE of a row whose table ends in _SYMBOL replaces the graphic row's
                    ' CODE read above, the data row taking precedence over the graphic row.
                    If Me.pRowData IsNot Nothing AndAlso Me.pRowData.Table.TableName.EndsWith("_SYMBOL") Then
                        thisCode = Me.pRowData.Item("CODE").ToString
                    ElseIf Me.pRowGraphic IsNot Nothing AndAlso Me.pRowGraphic.Table.TableName.EndsWith("_SYMBOL") Then
                        thisCode = Me.pRowGraphic.Item("CODE").ToString
                    End If
                    ' The point-symbol table is tried first; the symbol table is consulted only
                    ' when no point symbol exists for this CODE and scale code.
                    Dim SymItem As ValisEnvironmentContent.EnvSettingsFileItem_PUNKTSYMBOLTAB.Item = ValisEnvironmentContent.getPUNKTSYMBOL(thisCode, ScaleCodeStr)
                    If SymItem IsNot Nothing Then
                        addToColl(resColl, SymItem.createCadEnt(AcadDocDB, TrAct, Me, ScaleCodeStr))
                    Else
                        Dim SymsymbDEF As ValisEnvironmentContent.EnvSettingsFileItem_SYMBOLTAB.Item = ValisEnvironmentContent.getSYMBOL(thisCode, ScaleCodeStr)
                        If SymsymbDEF IsNot Nothing Then
                            addToColl(resColl, SymsymbDEF.createCadEnt(AcadDocDB, TrAct, Me, ScaleCodeStr))
                        Else
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error: not SymbolDef found for CODE = '" & thisCode & "'")
                        End If
                    End If
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error creating DispRep for GeomType = '" & Me.pGeomType & "' ... unknown.")
                End If

                If resColl.Count > 0 Then
                    For Each DispObjID As ObjectId In resColl
                        Me.setDispRepEnt_Defaults(TrAct, DispObjID, pRowData, pRowGraphic)
                    Next
                End If

            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error creating DispRep Entity (table: '" & Me.pRowGraphic.Table.TableName & "' / ID=" & Me.pRowGraphic.Item("ID").ToString & ")")
            End Try
            ' An empty collection is disposed and replaced by Nothing, which drawGeom counts as
            ' zero display entities.
            If resColl IsNot Nothing AndAlso resColl.Count = 0 Then
                resColl.Dispose()
                resColl = Nothing
            End If
            Return resColl
        End Function
        ''' <summary>
        ''' Returns Nothing when there is no valid id; the implicit conversion throws if the id
        ''' refers to an entity that is not a block reference.
        ''' </summary>
        Public Function getGisBaseEnt(ByRef TrAct As Transaction, ByVal OpenMode As Teigha.DatabaseServices.OpenMode) As Teigha.DatabaseServices.BlockReference
            Dim Blockref As BlockReference = Nothing
            If Me.pGeomObjID.IsValid Then Blockref = TrAct.GetObject(Me.pGeomObjID, OpenMode)
            Return Blockref
        End Function

    End Class
    ''' <summary>
    ''' Line base geometry for Verbindung rows. The constructor picks the graphic row, which is the
    ''' row itself for index -1 and segRows(Index) otherwise, creates the entity through
    ''' createGisBaseEnt, and becomes valid only when a valid id comes back.
    ''' </summary>
    Public Class vGisLine : Inherits vGisGeomBase
        Public Sub New(ByRef AcadDocDB As Teigha.DatabaseServices.Database,
                       ByRef TrAct As Teigha.DatabaseServices.Transaction,
                       ByRef ModSp As Teigha.DatabaseServices.BlockTableRecord,
                       ByRef Layout As ValisLayout,
                       ByRef RowData As DataRow,
                       ByRef SegmentRows() As DataRow,
                       ByVal Index As Integer,
                       ByVal GeomType As geomValisType,
                       ByVal GeomRegenPass As Integer)
            MyBase.New(RowData, GeomType, GeomRegenPass)
            Dim SegmentRow As DataRow = Nothing
            If Index = -1 Then
                SegmentRow = RowData
            Else
                Dim TabNamePrefix As String = ValisDbConnect.getTablePrefix(RowData)
                Dim segIDStr As String = RowData.Item("SEGMENT_ID").ToString
                Dim segIDs() As String = segIDStr.Split(","c)
                ' Index i of SEGMENT_ID selects segRows(i), so getSegments has to return its rows
                ' in list order; Nothing segment rows with an index of 0 or more throw.
                SegmentRow = SegmentRows(Index)
            End If
            Dim resObjId As ObjectId = Me.createGisBaseEnt(AcadDocDB, TrAct, ModSp, Layout, RowData, SegmentRow)
            If resObjId.IsValid Then
                pGeomObjID = resObjId
                ' The graphic row is stored only on success, and createDispRepEnts reads CODE from
                ' it.
                Me.pRowGraphic = SegmentRow
                Me.pGeomType = GeomType
                Me.pIsValid = True
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error creating base geometry")
            End If

        End Sub
        Public Overrides Function createGisBaseEnt(ByRef AcadDocDB As Teigha.DatabaseServices.Database, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef ModSP As Teigha.DatabaseServices.BlockTableRecord, ByRef Layout As ValisLayout, ByRef RowData As System.Data.DataRow, ByRef RowGraphic As System.Data.DataRow) As Teigha.DatabaseServices.ObjectId
            Dim resObjId As ObjectId = ObjectId.Null
        End Function

        ''' <summary>
        ''' Looks up the line definition for the graphic row's CODE and scale code, creates its
        ''' entities, and gives each of them XData and a layer. An empty result is returned as
        ''' Nothing.
        ''' </summary>
        Public Overrides Function createDispRepEnts(ByRef AcadDocDB As Database,
                                                    ByRef TrAct As Transaction,
                                                    ByRef Layout As ValisLayout,
                                                    ByVal ScaleCodeStr As String,
                                                    ByVal geomRegenPass As Integer) As ObjectIdCollection
            Dim resColl As New ObjectIdCollection
            Dim thisCode As String = pRowGraphic.Item("CODE").ToString
            Dim VerbindungsLinieDEF As ValisEnvironmentContent.EnvSettingsFileItem_LINIENTAB.Item = ValisEnvironmentContent.getLINIENDEF(thisCode, ScaleCodeStr)
            If VerbindungsLinieDEF IsNot Nothing Then
                addToColl(resColl, VerbindungsLinieDEF.createCadEnt(AcadDocDB, TrAct, Me))
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error: not LineDef found for CODE = '" & thisCode & "'")
            End If

            If resColl.Count > 0 Then
                For Each DispObjID As ObjectId In resColl
                    setDispRepEnt_Defaults(TrAct, DispObjID, pRowData, pRowGraphic)
                Next
            End If

            If resColl IsNot Nothing AndAlso resColl.Count = 0 Then
                resColl.Dispose()
                resColl = Nothing
            End If
            Return resColl
        End Function
    End Class

    ''' <summary>
    ''' Area base geometry for Flaeche rows, built like vGisLine. For index -1 the row itself is the
    ''' graphic row; for any other index the graphic row stays Nothing.
    ''' </summary>
    Public Class vGisPolygon : Inherits vGisGeomBase
        Public Sub New(ByRef AcadDocDB As Teigha.DatabaseServices.Database,
                       ByRef TrAct As Teigha.DatabaseServices.Transaction,
                       ByRef ModSp As Teigha.DatabaseServices.BlockTableRecord,
                       ByRef Layout As ValisLayout,
                       ByRef RowData As DataRow,
                       ByVal Index As Integer,
                       ByVal GeomType As geomValisType,
                       ByVal GeomRegenPass As Integer)
            MyBase.New(RowData, GeomType, GeomRegenPass)
            Dim SegmentRow As DataRow = Nothing
            If Index = -1 Then
                SegmentRow = RowData
            Else
                Dim TablePrefix As String = ValisDbConnect.getTablePrefix(RowData)
                Dim verbIDStr As String = RowData.Item("VERB_ID").ToString
                Dim verbIDList() As String = verbIDStr.Split(","c)
            End If
            Dim resObjId As ObjectId = Me.createGisBaseEnt(AcadDocDB, TrAct, ModSp, Layout, RowData, SegmentRow)
            If resObjId.IsValid Then
                pGeomObjID = resObjId
                Me.pRowGraphic = SegmentRow
                Me.pGeomType = GeomType
                Me.pIsValid = True
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error creating base geometry")
            End If
        End Sub
        Public Overrides Function createGisBaseEnt(ByRef AcadDocDB As Teigha.DatabaseServices.Database, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef ModSP As Teigha.DatabaseServices.BlockTableRecord, ByRef Layout As ValisLayout, ByRef RowData As System.Data.DataRow, ByRef RowGraphic As System.Data.DataRow) As Teigha.DatabaseServices.ObjectId
            Dim resObjId As ObjectId = ObjectId.Null
        End Function

        Private Function getVertexCollectionFromVerbindung(ByRef VerbindungRows() As DataRow, ByVal TablePrefix As String) As Teigha.Geometry.Point2dCollection
        End Function

        ''' <summary>
        ''' Only reports that the type is not handled and returns Nothing, which drawGeom counts as
        ''' zero display entities.
        ''' </summary>
        Public Overrides Function createDispRepEnts(ByRef AcadDocDB As Database,
                                                    ByRef TrAct As Transaction,
                                                    ByRef Layout As ValisLayout,
                                                    ByVal ScaleCodeStr As String,
                                                    ByVal geomRegenPass As Integer) As ObjectIdCollection
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Create DispRepEnts for Valis Geometry Type FLAECHE not yet supported")
            Return Nothing
        End Function
    End Class
#End Region


End Class
