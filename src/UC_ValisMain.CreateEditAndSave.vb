' Drives the create, edit and save buttons and the property grid of this panel for GIS objects in
' a BricsCAD drawing. Create buttons hand a GIS object type to F_ValisObjectCreate, and edit
' buttons pick an entity in model space and load its data into COMB_02_SelectedObjects and
' PG_02_ObjectProperties. The combo's Tag is shared state: a two-element array read by the
' selection and property handlers, so it must be set before an index is selected. Grid edits are
' written back in a locked transaction, and the save buttons find entities by the EED application
' ValisGisBaseChangedFlag.
Imports TORTERIO.TORTERIOAcadConn.Core.TORTERIOAcConn
Imports Teigha.Runtime
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Internal
Imports TORTERIO.TORTERIOTools


Partial Public Class UC_ValisMain
    Inherits System.Windows.Forms.UserControl


    Private Sub CMD_EditAndCreate_LineCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_LineCreate.Click
        ' Remembers the last message ID before any work. If anything adds messages, including the
        ' catch below, only the messages after this ID are shown at the end, so older messages are
        ' not shown again.
        Dim MsgsCountAtStart = TORTERIOMessaging.MessagesLastID()
        Try
            ' The create form receives only the type to build, here HMapValis_GisLine. The sibling
            ' handlers below pass the other GIS object types in the same way.
            F_ValisObjectCreate.showForm(GetType(HMapValis2.HMapValis_GisLine))
        Catch ex As Exception
            ' An exception from the form becomes a message instead of reaching the WinForms event
            ' loop.
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        End Try
        ' Example: ID 40 at the start and 42 now shows the messages from 40 on. With no new
        ' message, nothing is shown.
        If MsgsCountAtStart < TORTERIOMessaging.MessagesLastID() Then TORTERIOMessaging.MessagesShow(Start:=MsgsCountAtStart)
    End Sub

    Private Sub CMD_EditAndCreate_PolygonCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_PolygonCreate.Click
        Dim MsgsCountAtStart = TORTERIOMessaging.MessagesLastID()

        Try
            ' Same pattern as the line button, with the polygon type.
            F_ValisObjectCreate.showForm(GetType(HMapValis2.HMapValis_GisPolygon))
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        End Try
        If MsgsCountAtStart < TORTERIOMessaging.MessagesLastID() Then TORTERIOMessaging.MessagesShow(Start:=MsgsCountAtStart)
    End Sub


    Private Sub CMD_EditAndCreate_BemassungCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_BemassungCreate.Click
        Dim MsgsCountAtStart = TORTERIOMessaging.MessagesLastID()
        Try
            ' Same pattern, with the Bemassung type.
            F_ValisObjectCreate.showForm(GetType(HMapValis2.HMapValis_GisBemassung))

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

        End Try
        If MsgsCountAtStart < TORTERIOMessaging.MessagesLastID() Then TORTERIOMessaging.MessagesShow(Start:=MsgsCountAtStart)
    End Sub

    Private Sub CMD_EditAndCreate_BeschriftungCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_BeschriftungCreate.Click
        Dim MsgsCountAtStart = TORTERIOMessaging.MessagesLastID()
        Try
            F_ValisObjectCreate.showForm(GetType(HMapValis2.HMapValis_GisBeschriftung))
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

        End Try
        If MsgsCountAtStart < TORTERIOMessaging.MessagesLastID() Then TORTERIOMessaging.MessagesShow(Start:=MsgsCountAtStart)
    End Sub

    Private Sub CMD_EditAndCreate_HektarCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_HektarCreate.Click
        Dim MsgsCountAtStart = TORTERIOMessaging.MessagesLastID()
        Try
            ' Same pattern, with the Hektarmarken type.
            F_ValisObjectCreate.showForm(GetType(HMapValis2.HMapValis_GisHektarmarken))

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

        End Try
        If MsgsCountAtStart < TORTERIOMessaging.MessagesLastID() Then TORTERIOMessaging.MessagesShow(Start:=MsgsCountAtStart)

    End Sub

    Private Sub CMD_EditAndCreateRasterCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_RasterCreate.Click
        Dim MsgsCountAtStart = TORTERIOMessaging.MessagesLastID()
        Try
            F_ValisObjectCreate.showForm(GetType(HMapValis2.HMapValis_GisRaster))

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

        End Try
        If MsgsCountAtStart < TORTERIOMessaging.MessagesLastID() Then TORTERIOMessaging.MessagesShow(Start:=MsgsCountAtStart)

    End Sub

    Private Sub CMD_EditAndCreate_SymbolCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_SymbolCreate.Click
        Dim MsgsCountAtStart = TORTERIOMessaging.MessagesLastID()
        Try
            ' Same pattern, with the symbol type.
            F_ValisObjectCreate.showForm(GetType(HMapValis2.HMapValis_GisSymbol))

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

        End Try
        If MsgsCountAtStart < TORTERIOMessaging.MessagesLastID() Then TORTERIOMessaging.MessagesShow(Start:=MsgsCountAtStart)

    End Sub


    Private Sub CMD_02_NewFile_Create_Click_1(sender As Object, e As EventArgs) Handles CMD_02_NewFile_Create.Click


        Dim MsgsCountAtStart = TORTERIOMessaging.MessagesLastID()

        ' The folder comes from the VALIS_TemplateFolder setting passed through
        ' AppGlobal.HMapDirName. The file name is whatever text is in COMB_02_NewTemplateFile, so
        ' a typed name that does not exist ends in the not-found message below.
        Dim templateFolder = AppGlobal.HMapDirName(My.Settings.VALIS_TemplateFolder)
        Dim templateFilePath = My.Computer.FileSystem.CombinePath(templateFolder, COMB_02_NewTemplateFile.Text)

        If My.Computer.FileSystem.FileExists(templateFilePath) = True Then
            Try
                Dim TempFileName As String
                ' GetTempFileName creates an empty, uniquely named .tmp file. Its last four
                ' characters are cut and .dwg is appended, so tmpA1.tmp becomes tmpA1.dwg, and the
                ' template is copied under that new name.
                TempFileName = My.Computer.FileSystem.GetTempFileName()
                TempFileName = Strings.Left(TempFileName, TempFileName.Length - 4) & ".dwg"
                My.Computer.FileSystem.CopyFile(templateFilePath, TempFileName)
                ' The copy is opened, not the template, so saving the new drawing does not write
                ' over the template file.
                Dim actDoc = Bricscad.ApplicationServices.DocumentCollectionExtension.Open(Bricscad.ApplicationServices.Application.DocumentManager, TempFileName)
                ' The opened document may not be in front. Setting MdiActiveDocument brings it
                ' forward.
                If actDoc.IsActive = False Then
                    Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument = actDoc
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Laden der Datei", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
            End Try

        Else
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Laden der Datei (Datei nicht gefunden: " & templateFilePath & ")", ,
                                              TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        End If


        ' closeInfoWindow:=False is passed here and in the edit and save handlers, unlike in the
        ' create handlers.
        If MsgsCountAtStart < TORTERIOMessaging.MessagesLastID() Then TORTERIOMessaging.MessagesShow(Start:=MsgsCountAtStart, closeInfoWindow:=False)

    End Sub

    '####################################################################################################
    '   VALIS Baseele: Punkt
    Private Sub CMD_EditAndCreate_PointEdit_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_PointEdit.Click
        Dim MsgsCountAtStart = TORTERIOMessaging.MessagesLastID()
        ' A new command ID is requested before each selection, as in the other edit and save
        ' handlers.
        HMapValis2.createValisCommandID()
        ' Clears the grid, the combo and Tag first, so a cancelled or failed pick leaves nothing
        ' of the previous object on screen.
        clearSelectedObject()

        Dim aDoc = TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
        Dim tr As Transaction = Nothing
        If aDoc IsNot Nothing AndAlso aDoc.Database IsNot Nothing Then
            COMB_02_SelectedObjects.Items.Clear()
            Try
                ' The transaction is only read from. Finally disposes it without Commit, so the
                ' pick changes nothing in the drawing.
                tr = aDoc.Database.TransactionManager.StartTransaction()
                ' The user picks in model space. Nothing means no VALIS point was chosen, and the
                ' panel stays empty.
                Dim ValisPointObj = valisdoc.ValisPunkt.SelectItemInModelSpace(AcadDoc:=aDoc, TrAct:=tr)
                If ValisPointObj IsNot Nothing Then
                    setSelectedObject(ValisPointObj)
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error selecting ValisPUNKT", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                ' The grid is emptied on error so it shows nothing half loaded.
                PG_02_ObjectProperties.SelectedObject = Nothing
            Finally
                If tr IsNot Nothing Then
                    tr.Dispose()
                    tr = Nothing
                End If
                ' The command prompt is restored on every path once a document exists, after the
                ' transaction is gone.
                TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()
            End Try
        End If

        If MsgsCountAtStart < TORTERIOMessaging.MessagesLastID() Then TORTERIOMessaging.MessagesShow(Start:=MsgsCountAtStart, closeInfoWindow:=False)

    End Sub

    ''' <summary>
    ''' Moves a picked VALIS point block to a new location and marks it as changed.
    ''' </summary>
    Private Sub CMD_EditAndCreate_PointMove_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_PointMove.Click
        Dim MsgsCountAtStart = TORTERIOMessaging.MessagesLastID()
        Dim aDoc = TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
        Dim tr As Transaction = Nothing
        Dim dLock As DocumentLock = Nothing
        If aDoc IsNot Nothing AndAlso aDoc.Database IsNot Nothing Then

            Try
                ' The document is locked because this panel event writes to the database outside a
                ' command. Finally disposes the transaction before the lock.
                dLock = aDoc.LockDocument()
                tr = aDoc.Database.TransactionManager.StartTransaction()

                ' Valis-PUNKT wählen (wie beim Bearbeiten), die neue Lage fragen, den Punktblock
                ' dorthin verschieben und mit dem 'changedFlag' markieren
                Dim ValisPointObj = valisdoc.ValisPunkt.SelectItemInModelSpace(AcadDoc:=aDoc, TrAct:=tr)
                If ValisPointObj IsNot Nothing Then
                    ' The block reference is opened for write up front because it is moved below.
                    Dim PntBlkRef As BlockReference = tr.GetObject(ValisPointObj.GisBlRefID, OpenMode.ForWrite)
                    Dim PP_PromptOption As New Bricscad.EditorInput.PromptPointOptions(vbCrLf & "Neue Lage zeigen: ")
                    ' With the block position as base point, the editor draws a rubber band from
                    ' the current location to the cursor.
                    PP_PromptOption.BasePoint = PntBlkRef.Position
                    PP_PromptOption.UseBasePoint = True
                    Dim PP_PromptResult = aDoc.Editor.GetPoint(PP_PromptOption)
                    If PP_PromptResult.Status = Bricscad.EditorInput.PromptStatus.OK Then
                        ' Only X and Y are shifted and Z is kept. Example: a block at (100,200,5)
                        ' and a pick at (103,196,0) give the vector (3,-4,0) and the new position
                        ' (103,196,5).
                        PntBlkRef.TransformBy(Teigha.Geometry.Matrix3d.Displacement(New Teigha.Geometry.Vector3d(PP_PromptResult.Value.X - PntBlkRef.Position.X, PP_PromptResult.Value.Y - PntBlkRef.Position.Y, 0)))
                        ' Commit runs only when the changed flag was written. Otherwise the
                        ' transaction is disposed uncommitted and the move is rolled back, so an
                        ' unflagged move never reaches the drawing.
                        If ValisApp.getValisDocCurrent(False).setEED_changedFlag(aDoc.Database, tr, PntBlkRef) Then tr.Commit()
                    End If
                End If

            Catch ex As Exception
                ' A failure before Commit lands here, and the uncommitted transaction is then
                ' discarded along with the move.
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error selecting ValisPUNKT", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)


            Finally
                If tr IsNot Nothing Then
                    tr.Dispose()
                    tr = Nothing
                End If

                If dLock IsNot Nothing Then
                    dLock.Dispose()
                    dLock = Nothing
                End If


                TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()
            End Try
        End If

        If MsgsCountAtStart < TORTERIOMessaging.MessagesLastID() Then TORTERIOMessaging.MessagesShow(Start:=MsgsCountAtStart, closeInfoWindow:=False)

    End Sub



    '####################################################################################################
    '   VALIS Baseele: Line


    Private Sub CMD_EditAndCreate_LineEdit_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_LineEdit.Click
        Dim MsgsCountAtStart = TORTERIOMessaging.MessagesLastID()
        HMapValis2.createValisCommandID()
        clearSelectedObject()

        Dim aDoc = TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
        Dim tr As Transaction = Nothing
        If aDoc IsNot Nothing AndAlso aDoc.Database IsNot Nothing Then
            Try
                tr = aDoc.Database.TransactionManager.StartTransaction()
                ' Same flow as the point edit, but the picked line object's data records are read
                ' as a dictionary and passed to setSelectedObject together with the object.
                Dim ValisGRAFIKObj = HMapValis2.HMapValis_GisLine.selectItemInModelspace(AcadDoc:=aDoc, TrAct:=tr)
                If ValisGRAFIKObj IsNot Nothing Then
                    ' getObjectDataFromEntity uses the open transaction, so it must run before
                    ' Finally disposes tr.
                    Dim sysData = ValisGRAFIKObj.getObjectDataFromEntity(TrAct:=tr)
                    setSelectedObject(sysData, ValisGRAFIKObj)
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error selecting ValisGRAFIK", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                PG_02_ObjectProperties.SelectedObject = Nothing
            Finally
                If tr IsNot Nothing Then
                    tr.Dispose()
                    tr = Nothing
                End If
                TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()
            End Try
        End If

        If MsgsCountAtStart < TORTERIOMessaging.MessagesLastID() Then TORTERIOMessaging.MessagesShow(Start:=MsgsCountAtStart, closeInfoWindow:=False)

    End Sub

    '####################################################################################################
    '   VALIS Baseele: Beschriftung
    Private Sub CMD_EditAndCreate_BeschriftungEdit_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_BeschriftungEdit.Click
        Dim MsgsCountAtStart = TORTERIOMessaging.MessagesLastID()
        HMapValis2.createValisCommandID()
        clearSelectedObject()

        Dim aDoc = TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
        Dim tr As Transaction = Nothing
        If aDoc IsNot Nothing AndAlso aDoc.Database IsNot Nothing Then
            Try
                tr = aDoc.Database.TransactionManager.StartTransaction()
                ' Beschriftung objects take the same dictionary path as lines; only the selection
                ' class differs.
                Dim ValisBeschriftungObj = HMapValis2.HMapValis_GisBeschriftung.selectItemInModelspace(AcadDoc:=aDoc, TrAct:=tr)
                If ValisBeschriftungObj IsNot Nothing Then
                    Dim sysData = ValisBeschriftungObj.getObjectDataFromEntity(TrAct:=tr)
                    setSelectedObject(sysData, ValisBeschriftungObj)
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error selecting ValisBESCHriftung", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                PG_02_ObjectProperties.SelectedObject = Nothing
            Finally
                If tr IsNot Nothing Then
                    tr.Dispose()
                    tr = Nothing
                End If
                TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()
            End Try
        End If

        If MsgsCountAtStart < TORTERIOMessaging.MessagesLastID() Then TORTERIOMessaging.MessagesShow(Start:=MsgsCountAtStart, closeInfoWindow:=False)

    End Sub


    ''' <summary>
    ''' Resets the grid, the combo entries and Tag together. Every edit handler and both
    ''' setSelectedObject overloads start with it, so no entry of a previous object survives.
    ''' </summary>
    Private Sub clearSelectedObject()
        PG_02_ObjectProperties.SelectedObject = Nothing
        COMB_02_SelectedObjects.Items.Clear()
        COMB_02_SelectedObjects.Tag = Nothing
    End Sub


    ''' <summary>
    ''' Lists each dictionary key as a combo entry and stores the dictionary with the GIS object in
    ''' Tag. If the dictionary is Nothing, the panel stays empty.
    ''' </summary>
    Private Sub setSelectedObject(ByRef DataOnObject As Dictionary(Of String, HMapValis2.HMapValis_DbData), ByVal ValisObject As HMapValis2.HMapValis_GisObjBase)
        clearSelectedObject()
        If DataOnObject IsNot Nothing Then
            For Each item In DataOnObject
                COMB_02_SelectedObjects.Items.Add(item.Key)
            Next
            ' Tag must be assigned before SelectedIndex = 0, because that assignment raises
            ' SelectedIndexChanged, which reads Tag(0). The dictionary needs at least one entry
            ' for index 0 to exist.
            COMB_02_SelectedObjects.Tag = New Object() {DataOnObject, ValisObject}
            COMB_02_SelectedObjects.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' The point overload adds one fixed entry. The marker string "ValisPunkt" in Tag(0) tells the
    ''' selection handler to show the point object itself rather than a data row.
    ''' </summary>
    Private Sub setSelectedObject(ByVal ValisPunkt As valisdoc.ValisPunkt)
        clearSelectedObject()

        COMB_02_SelectedObjects.Items.Add("ValisPunkt")
        COMB_02_SelectedObjects.Tag = New Object() {"ValisPunkt", ValisPunkt}
        COMB_02_SelectedObjects.SelectedIndex = 0
    End Sub

    Private Sub COMB_02_SelectedObjects_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_02_SelectedObjects.SelectedIndexChanged
        PG_02_ObjectProperties.SelectedObject = Nothing
        ' TryCast yields Nothing when Tag(0) holds the "ValisPunkt" string, which leads to the
        ' ElseIf branch.
        Dim dict = TryCast(COMB_02_SelectedObjects.Tag(0), Dictionary(Of String, HMapValis2.HMapValis_DbData))
        If dict IsNot Nothing Then
            ' The combo text is the dictionary key, so the chosen entry maps straight to its data
            ' record. The grid then gets a wrapper around its DbDataRow.
            Dim sysData = dict(COMB_02_SelectedObjects.Text)
            If sysData IsNot Nothing Then
                DataRowWrapper.setPGSelectedObject(PG_02_ObjectProperties, sysData.DbDataRow)
            End If
        ElseIf COMB_02_SelectedObjects.Tag(0) = "ValisPunkt" Then
            ' For a point, the grid edits the point object directly. Since it is not a
            ' DataRowWrapper, the property-changed handler writes nothing for it.
            PG_02_ObjectProperties.SelectedObject = COMB_02_SelectedObjects.Tag(1)

        End If
    End Sub

    ''' <summary>
    ''' Writes a grid edit back to the drawing. The branch depends on whether the row's table is a
    ''' geometry display table.
    ''' </summary>
    Private Sub PG_02_ObjectProperties_PropertyValueChanged(sender As Object, e As EventArgs) Handles PG_02_ObjectProperties.PropertyValueChanged
        Dim MsgsCountAtStart = TORTERIOMessaging.MessagesLastID()

        Dim aDoc = TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
        Dim dLock As DocumentLock = Nothing
        Dim tr As Transaction = Nothing

        Try
            ' Only DataRowWrapper selections are written back. Any other grid object leaves
            ' without locking or starting a transaction.
            Dim pgClassType = PG_02_ObjectProperties.SelectedObject.GetType()
            If pgClassType = GetType(DataRowWrapper) Then
                dLock = aDoc.LockDocument()
                tr = aDoc.Database.TransactionManager.StartTransaction()
                Dim drw As DataRowWrapper = CType(PG_02_ObjectProperties.SelectedObject, DataRowWrapper)
                Dim sysData = drw.DbRow
                If sysData IsNot Nothing Then
                    Dim e1 As PropertyValueChangedEventArgs = CType(e, PropertyValueChangedEventArgs)
                    ' The grid label is used as the column name, so each label must match a column
                    ' of the row's table. The new value is in the DataRow before either branch
                    ' runs.
                    sysData(e1.ChangedItem.Label) = e1.ChangedItem.Value
                    If HMapValis2_AdminTables.ValisAdmin_TableNameItem.isGeomDisplayTable(sysData.Table) = False Then
                        '#############   Change Non-Geometry Data !!     ######################################
                        '   -> Update DB-Table
                        '   -> Update selected Entity
                        '   -> Update Entity Text/Symbols
                        Dim ValObj As HMapValis2.HMapValis_GisObjBase = CType(COMB_02_SelectedObjects.Tag(1), HMapValis2.HMapValis_GisObjBase)

                        ' The GIS object comes from Tag(1), which the dictionary overload of
                        ' setSelectedObject filled. The row is wrapped in a new HMapValis_DbData
                        ' and saved onto the entity.
                        If ValObj.saveObjectDataToEntity(TrAct:=tr, DbData:=New HMapValis2.HMapValis_DbData(sysData)) = False Then
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Objektdaten an das Element", ,
                                         TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

                        Else
                            ' Labels are refreshed only after the data was saved. They are keyed
                            ' by the GIS table and ID, and by the data table and its ID column.
                            If HMapValis2.HMapValis_GisBeschriftung.updateText(AcadDoc:=aDoc, TrAct:=tr,
                                             GisEntTableName:=ValObj.gisDbTableName, GisEntID:=ValObj.ID,
                                             ObjDataTableName:=sysData.Table.TableName,
                                             ObjDataID:=sysData.Item("ID")) = False Then
                                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Update der Beschriftungen der Objektdaten", ,
                                             TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                            End If
                        End If

                    Else
                        '#############   Change Geometry Data !!     ##################################
                        '   -> update Geometry of selected Entity
                        '   -> Update Geometry-Table
                        '   -> Update all entities of dataset
                        '   -> Update Entity Text/Symbols

                        If sysData.Table.TableName.EndsWith("_PUNKT") Then
                            ' The table name suffix picks the class, for example a table ending in
                            ' _GRAFIK goes to HMapValis_GisLine. Each branch passes the drawing
                            ' scale from AppGlobal.getDwgScale.
                            Dim dwgScale = AppGlobal.getDwgScale
                            HMapValis2.HMapValis_GisPoint.updateGisObjProperties(aDoc, tr, NewDbRow:=sysData, dwgscale:=dwgScale, sendErrMsg:=True)
                        ElseIf sysData.Table.TableName.EndsWith("_GRAFIK") Then
                            Dim dwgScale = AppGlobal.getDwgScale
                            HMapValis2.HMapValis_GisLine.updateGisObjProperties(aDoc, tr, NewDbRow:=sysData, dwgscale:=dwgScale, sendErrMsg:=True)
                        ElseIf sysData.Table.TableName.EndsWith("_BESCH") Then
                            Dim dwgScale = AppGlobal.getDwgScale
                            HMapValis2.HMapValis_GisBeschriftung.updateGisObjProperties(aDoc, tr, NewDbRow:=sysData, dwgscale:=dwgScale, sendErrMsg:=True)
                        Else
                            ' Tables with any other suffix only produce a message. The value
                            ' written into the DataRow above stays there.
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Tabelle '" & sysData.Table.TableName & "' noch nicht unterstützt (Eigenschaftenänderung)", ,
                                           TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                        End If
                    End If
                End If

                ' Commit runs after either branch, even when a message was added, so entity
                ' changes that succeeded are kept. UpdateScreen then redraws them.
                tr.Commit()
                aDoc.Editor.UpdateScreen()

            End If

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unknown error changing properties", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

        Finally
            If tr IsNot Nothing Then
                tr.Dispose()
                tr = Nothing
            End If
            If dLock IsNot Nothing Then
                dLock.Dispose()
                dLock = Nothing
            End If
        End Try


        If MsgsCountAtStart < TORTERIOMessaging.MessagesLastID() Then TORTERIOMessaging.MessagesShow(Start:=MsgsCountAtStart)
    End Sub


    ' Select all entities carrying the EED application "ValisGisBaseChangedFlag"
    Private Sub CMD_Save_SelectChangedItems_Click(sender As Object, e As EventArgs) Handles CMD_Save_SelectChangedItems.Click
        Dim MsgsCountAtStart = TORTERIOMessaging.MessagesLastID()
        HMapValis2.createValisCommandID()

        Dim aDoc = TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
        Dim dLock As DocumentLock = Nothing
        Dim tr As Transaction = Nothing

        Try
            ' Returns the IDs of entities carrying that EED application. Nothing and an empty
            ' collection both count as no modified objects.
            Dim objIdCol = TORTERIOAcadConn.TORTERIOAcTools.getSelectionObjIDs_ByEEDAppName(aDoc.Editor, "ValisGisBaseChangedFlag")
            If objIdCol IsNot Nothing AndAlso objIdCol.Count > 0 Then
                ' VB array bounds are upper indices: a Count of 3 gives indices 0 to 2, exactly
                ' the room CopyTo needs.
                Dim objIDs(objIdCol.Count - 1) As ObjectId
                objIdCol.CopyTo(objIDs, 0)
                ' SetImpliedSelection makes these entities the pickfirst selection, so they appear
                ' selected and a following command can use them.
                aDoc.Editor.SetImpliedSelection(objIDs)


            Else
                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("No objects modified")
            End If


        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unknown error highlighting changed entities", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

        Finally
            If tr IsNot Nothing Then
                tr.Dispose()
                tr = Nothing
            End If
            If dLock IsNot Nothing Then
                dLock.Dispose()
                dLock = Nothing
            End If
        End Try

        If MsgsCountAtStart < TORTERIOMessaging.MessagesLastID() Then TORTERIOMessaging.MessagesShow(Start:=MsgsCountAtStart, closeInfoWindow:=False)
    End Sub

    ''' <summary>
    ''' Writes every entity flagged with ValisGisBaseChangedFlag back to its table and clears the
    ''' flag of each one saved.
    ''' </summary>
    Private Sub CMD_Save_SaveChangedItems_Click(sender As Object, e As EventArgs) Handles CMD_Save_SaveChangedItems.Click
        Dim MsgsCountAtStart = TORTERIOMessaging.MessagesLastID()
        Dim i As Integer = 0
        HMapValis2.createValisCommandID()

        Dim aDoc = TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
        Dim dLock As DocumentLock = Nothing
        Dim tr As Transaction = Nothing
        Dim isTransactionOK As Boolean = True
        Try
            Dim objIdCol = TORTERIOAcadConn.TORTERIOAcTools.getSelectionObjIDs_ByEEDAppName(aDoc.Editor, "ValisGisBaseChangedFlag")
            If objIdCol IsNot Nothing AndAlso objIdCol.Count > 0 Then
                ' One lock and one transaction cover all objects, so the cleared flags are kept
                ' only if the loop finishes and Commit runs.
                dLock = aDoc.LockDocument()
                tr = aDoc.Database.TransactionManager.StartTransaction()
                ' Jedes markierte GIS-Objekt in seine Tabelle schreiben: neue Punkte (negative ID) über
                ' updateDatabase, geänderte Zeilen über ein UPDATE ihrer ID; gespeicherte verlieren das
                ' 'changedFlag'
                Dim objIDs(objIdCol.Count - 1) As ObjectId
                objIdCol.CopyTo(objIDs, 0)
                ' Turns the flagged entity IDs into GIS objects inside the transaction. Each
                ' entity is then opened for write so its flag can be cleared.
                For Each ValObj As HMapValis2.HMapValis_GisObjBase In HMapValis2.HMapValis_GisObjBase.getValisObjectDataRecordsFromGeometry(tr, objIDs)
                    Dim ValEnt As Entity = tr.GetObject(ValObj.ObjID, OpenMode.ForWrite)
                    Dim isSaved As Boolean = False
                    ' The save path is chosen by ID. A negative ID on a point is saved through
                    ' updateDatabase, and a positive ID updates the existing row. Example: a line
                    ' with ID -3, or any object with ID 0, only gets the cannot-be-saved message.
                    If ValObj.ID < 0 AndAlso TypeOf ValObj Is HMapValis2.HMapValis_GisPoint Then
                        isSaved = CType(ValObj, HMapValis2.HMapValis_GisPoint).updateDatabase(tr, ValEnt, True, False, False, True)
                    ElseIf ValObj.ID > 0 Then
                        isSaved = ValObj.updateDatabaseRow(tr, ValEnt, False, True)
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Neues Objekt in '" & ValObj.GisDbTableName & "' kann noch nicht gespeichert werden", , TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                    End If
                    ' Only saved objects lose their changed flag and are counted, so unsaved ones
                    ' are still found by the select and save buttons next time.
                    If isSaved Then
                        ValObj.setEED_changedFlag_CLEAR(aDoc.Database, tr, ValEnt)
                        i += 1
                    End If
                Next
                ' The count covers saved objects only: with 5 flagged and 1 refused, the prompt
                ' shows 4.
                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(i.ToString & " Objekte gespeichert")
                If isTransactionOK = True Then
                    tr.Commit()
                End If

            Else
                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("No objects modified")
            End If


        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unknown error highlighting changed entities", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

        Finally
            If tr IsNot Nothing Then
                tr.Dispose()
                tr = Nothing
            End If
            If dLock IsNot Nothing Then
                dLock.Dispose()
                dLock = Nothing
            End If
        End Try

        If MsgsCountAtStart < TORTERIOMessaging.MessagesLastID() Then TORTERIOMessaging.MessagesShow(Start:=MsgsCountAtStart, closeInfoWindow:=False)
    End Sub


End Class
