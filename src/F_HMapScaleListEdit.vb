' Lets the user choose which annotation scales are active and applies that choice to dimensions,
' symbol blocks and signature blocks. One shared form instance holds a grid bound to scale items,
' which a nested class reads from the drawing's annotation-scale collection and caches per drawing
' file. Most shared members read that form's checkbox and the shared active-name array, so the
' form must exist first. Closing after OK writes the grid back into the active names, stores them
' and runs one transaction that adds or removes scale contexts. Another nested class snapshots a
' block under each active scale and later moves it in all of them.
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools
Imports System.Reflection
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Public Class F_HMapScaleListEdit

    ''' <summary>
    ''' The one shared form instance, created or replaced by initFormObj and dereferenced by most
    ''' shared members, so SharedFormObj or initFormObj has to run before them.
    ''' </summary>
    Private Shared pFormObj As F_HMapScaleListEdit = Nothing
    ''' <summary>
    ''' Active scale names, matched exactly against AnnotationScale.Name. An empty array means no
    ''' scale is active, which makes HMapAnnoScalingIsCurrentlyActive report False even when the
    ''' checkbox is ticked.
    ''' </summary>
    Private Shared pHMapAnnoScaleNamesActive() As String = {}
    ''' <summary>
    ''' Snapshot taken in showFormObj just before the form is displayed.
    ''' </summary>
    Private Shared pHMapAnnoScaleNamesActive_beforeShow() As String = {}
    Private Shared pHMapAnnoScaleEnabled_beforeShow As Boolean = False
    ''' <summary>
    ''' Set only by the OK button, then read and cleared by FormClosed, which uses it to choose
    ''' between storing and discarding the grid state.
    ''' </summary>
    Private pSaveClicked As Boolean = False

#Region "MyForm_SharedSubroutines"

    ''' <summary>
    ''' Creates the shared form when none is alive, or replaces it when resetIfAlive is True; errors
    ''' while disposing the old instance are ignored. Returns True also when a live form is kept,
    ''' and returns False only after logging when building the new one throws.
    ''' </summary>
    Friend Shared Function initFormObj(ByVal resetIfAlive As Boolean) As Boolean
        initFormObj = True
        If pFormObj Is Nothing OrElse pFormObj.IsDisposed OrElse resetIfAlive = True Then
            Try
                If Not pFormObj Is Nothing Then
                    If Not pFormObj.IsDisposed Then
                        Try
                            pFormObj.Dispose()
                        Catch ex As Exception
                        Finally
                            ' Cleared in Finally so that a failing Dispose still drops the old
                            ' reference before the new form is built.
                            pFormObj = Nothing
                        End Try
                    End If
                End If

                pFormObj = New F_HMapScaleListEdit()
                Dim DGV_Type As Type = pFormObj.DGV_HMapScales.GetType()
                ' DoubleBuffered is a non-public instance property of the grid, so it is reached
                ' through reflection; buffering reduces flicker while many rows repaint.
                Dim PI As PropertyInfo = DGV_Type.GetProperty("DoubleBuffered", BindingFlags.Instance Or BindingFlags.NonPublic)
                PI.SetValue(pFormObj.DGV_HMapScales, True, Nothing)

                ' Runs the checkbox handler once by hand so the grid and both bulk-check buttons
                ' start enabled or disabled to match the checkbox; the handler ignores its
                ' arguments, so Nothing is passed.
                Call pFormObj.CHK_HMapScalingActiv_CheckedChanged(Nothing, Nothing)

                initFormObj = True
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("FormInit failed.", "TORTERIO.HMap.F_HMapScaleListEdit.initFormObj", ex, TORTERIOMessaging.MsgTypes.Exclamation, False, Nothing)
                initFormObj = False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Disposes and clears the shared form, then drops the cached scale list; On Error Resume Next
    ''' lets the cache be cleared even if disposing the form throws.
    ''' </summary>
    Friend Shared Sub myFinalize()
        On Error Resume Next
        If Not pFormObj Is Nothing Then
            If Not pFormObj.IsDisposed Then pFormObj.Dispose()
            pFormObj = Nothing
        End If

        HMapScaleItemsList.myFinalize()
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Order matters here: SharedFormObj builds the form first because fillListFromCurrentDrawing
    ''' writes into its grid, and passing True discards the cached list so the grid shows the
    ''' drawing as it is now. Returns False after logging if any step throws.
    ''' </summary>
    Public Shared Function showFormObj(ByVal showModal As Boolean) As Boolean
        showFormObj = True
        Try
            Dim MyFormObj As F_HMapScaleListEdit = F_HMapScaleListEdit.SharedFormObj
            Call fillListFromCurrentDrawing(True)
            ' The active names and the enabled state are recorded before the user edits anything.
            pHMapAnnoScaleNamesActive_beforeShow = HMapAnnoScaleNamesActive
            pHMapAnnoScaleEnabled_beforeShow = HMapAnnoScalingIsCurrentlyActive
            If showModal = True Then
                Bricscad.ApplicationServices.Application.ShowModalDialog(MyFormObj)
            Else
                Bricscad.ApplicationServices.Application.ShowModelessDialog(MyFormObj)
            End If

            showFormObj = True
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("FormShow failed.", "TORTERIO.HMap.F_HMapScaleListEdit.showFormObj", ex, TORTERIOMessaging.MsgTypes.Exclamation, False, Nothing)
            showFormObj = False
        End Try
    End Function

    ''' <summary>
    ''' Closes the form only when it is visible. Because SharedFormObj builds a form when none is
    ''' alive, a call without a live form creates a hidden one and leaves it unshown.
    ''' </summary>
    Public Shared Function hideFormObj() As Boolean
        hideFormObj = True
        Try
            Dim MyFormObj As F_HMapScaleListEdit = F_HMapScaleListEdit.SharedFormObj
            If MyFormObj.Visible = True Then
                MyFormObj.Close()
            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("FormHide failed.", "TORTERIO.HMap.F_HMapScaleListEdit.hideFormObj", ex, TORTERIOMessaging.MsgTypes.Exclamation, False, Nothing)
            hideFormObj = False
        End Try
    End Function

    ''' <summary>
    ''' Returns the shared form and builds it with initFormObj(False) when it is missing or
    ''' disposed; it throws only when no instance exists afterwards.
    ''' </summary>
    Private Shared ReadOnly Property SharedFormObj() As F_HMapScaleListEdit
        Get
            If pFormObj Is Nothing OrElse pFormObj.IsDisposed = True Then
                Call F_HMapScaleListEdit.initFormObj(False)
            End If
            If pFormObj Is Nothing Then
                Throw New Exception("Error creating shared instance of F_HMapScaleListEdit")
            End If

            Return pFormObj
        End Get
    End Property

    ''' <summary>
    ''' Pushes the shared active names into the bound items. A row is checked when its DisplayName
    ''' appears exactly in the array and is unchecked otherwise, and only items whose state differs
    ''' are written. The 1:1000 item stays checked either way because its IsActive setter pins it.
    ''' </summary>
    Private Shared Sub ScaleNamesActiveToDGV()
        For Each tRow As DataGridViewRow In pFormObj.DGV_HMapScales.Rows
            Dim tItem As HMapScaleItem = tRow.DataBoundItem
            If pHMapAnnoScaleNamesActive.Contains(tItem.DisplayName) = True Then
                If tItem.IsActive <> CheckState.Checked Then
                    tItem.IsActive = CheckState.Checked
                End If
            Else
                If tItem.IsActive <> CheckState.Unchecked Then
                    tItem.IsActive = CheckState.Unchecked
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the grid back into the shared active names. Example: checked rows 1:500 and 1:1000
    ''' build ";1:500;1:1000", the leading separator is stripped, and the split yields
    ''' {"1:500","1:1000"}. With no checked row the string stays empty and the result is an empty
    ''' array.
    ''' </summary>
    Private Shared Sub ScaleNamesActiveFromDGV()
        Dim tScaleNamesActive As String = ""
        For Each tRow As DataGridViewRow In pFormObj.DGV_HMapScales.Rows
            Dim tItem As HMapScaleItem = tRow.DataBoundItem
            If tItem.IsActive = CheckState.Checked Then
                tScaleNamesActive = tScaleNamesActive & ";" & tItem.DisplayName
            End If
        Next
        If tScaleNamesActive.StartsWith(";") Then tScaleNamesActive = Mid(tScaleNamesActive, 2)
        pHMapAnnoScaleNamesActive = tScaleNamesActive.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
    End Sub

    ''' <summary>
    ''' Joins the names with ";", and a Nothing or empty array gives an empty string. The
    ''' HMapAnnoScaleNamesActive setter uses it to compare two arrays as text.
    ''' </summary>
    Friend Shared Function ScaleNamesToString(ByRef ScaleListNames() As String) As String
        ScaleNamesToString = ""
        If Not ScaleListNames Is Nothing AndAlso ScaleListNames.Length > 0 Then
            ScaleNamesToString = Join(ScaleListNames, ";")
        End If
    End Function

    ''' <summary>
    ''' Parses a ";"-separated list into trimmed, non-blank names. Example: " 1:500; ;1:1000 "
    ''' becomes {"1:500","1:1000"}. Nothing, "" or ";;" return an empty array because nothing is
    ''' left after removing separators and spaces.
    ''' </summary>
    Friend Shared Function ScaleNamesToArr(ByRef ScaleListNamesStr As String) As String()
        ScaleNamesToArr = {}
        If Not ScaleListNamesStr Is Nothing AndAlso ScaleListNamesStr.Replace(";", "").Trim.Length > 0 Then
            Dim tStrList() As String = ScaleListNamesStr.Trim.Split(New Char() {";"c})
            For Each tStr As String In tStrList
                If tStr.Trim.Length > 0 Then
                    ' Grows the result by one slot per kept name and writes into the new last
                    ' slot; starting from the empty array, the upper bound goes from -1 to 0 for
                    ' the first name.
                    ReDim Preserve ScaleNamesToArr(ScaleNamesToArr.GetUpperBound(0) + 1)
                    ScaleNamesToArr.SetValue(tStr.Trim, ScaleNamesToArr.GetUpperBound(0))
                End If
            Next
        End If
    End Function

#End Region

    ''' <summary>
    ''' Rebinds the grid to the drawing's scale items. The binding is dropped before Rows.Clear
    ''' because a bound grid does not allow its rows to be cleared, and AutoGenerateColumns False
    ''' keeps the designer's columns. With no open drawing or no scales, the grid stays empty.
    ''' </summary>
    Private Shared Sub fillListFromCurrentDrawing(ByVal ResetCurrentScaleList As Boolean)
        With pFormObj.DGV_HMapScales
            .SuspendLayout()
            .DataSource = Nothing
            .Rows.Clear()
            .AutoGenerateColumns = False
            Dim AcadDocDB As Teigha.DatabaseServices.Database = AcadDocHandler.AcadDocDB
            If Not AcadDocDB Is Nothing Then
                Dim tScaleDict As Dictionary(Of String, HMapScaleItem) = HMapScaleItemsList.getScaleListFromAutoCAD(AcadDocDB, ResetCurrentScaleList)
                If Not tScaleDict Is Nothing AndAlso tScaleDict.Count > 0 Then
                    ' Bound as a list sorted by HMapScale from largest to smallest; for example,
                    ' values 1, 2 and 0.5 appear as 2, 1, 0.5.
                    .DataSource = (From tItem As HMapScaleItem
                                   In tScaleDict.Values
                                   Select tItem
                                   Order By tItem.HMapScale Descending).ToList
                End If
            End If
            .ResumeLayout()
        End With
    End Sub

    ''' <summary>die Namen der Maßstäbe, in denen ein Projekt gezeichnet wird</summary>
    Friend Shared Property HMapAnnoScaleNamesActive() As String()
        Get
            Return pHMapAnnoScaleNamesActive
        End Get
        Set(ByVal value() As String)
            ' The arrays are compared as joined text that has been upper-cased and trimmed. The
            ' same names in the same order count as unchanged and nothing is pushed to the grid,
            ' while a different order counts as a change.
            If ScaleNamesToString(value).ToUpper.Trim <> ScaleNamesToString(pHMapAnnoScaleNamesActive).ToUpper.Trim Then
                pHMapAnnoScaleNamesActive = value
                Call ScaleNamesActiveToDGV()
            End If
        End Set
    End Property

    ''' <summary>Flag ob die Annotationsskalierung aktiv ist</summary>
    Friend Shared Property HMapAnnoScalingIsCurrentlyActive() As Boolean
        Get
            ' Needs the shared form. Scaling counts as active only when the checkbox is ticked and
            ' at least one scale name is active.
            Return pFormObj.CHK_HMapScalingActiv.Checked AndAlso HMapAnnoScaleNamesActive.Length > 0
        End Get
        Set(ByVal value As Boolean)
            ' Writes the checkbox only on a real change, which raises CheckedChanged and so
            ' updates the enabled state of the grid and the buttons.
            If value <> pFormObj.CHK_HMapScalingActiv.Checked Then
                pFormObj.CHK_HMapScalingActiv.Checked = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Moves the given block to newBlockPos under every active scale while annotation scaling is
    ''' on, and returns False without doing anything when it is off. Failures are logged and give
    ''' False, including the exception the annotation-info constructor throws when it finds no
    ''' per-scale data.
    ''' </summary>
    Friend Shared Function syncBlockPositions(ByRef TrAct As Transaction,
                                              ByRef BlRef As BlockReference,
                                              ByVal newBlockPos As Point3d) As Boolean
        syncBlockPositions = False
        Try
            If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True Then
                'muss alle Objekte mit den Verweis auf den Block in allen Maßstäben neu positionieren
                Dim tHMapObjAnnotationInfo As HMapObjAnnotationInfo = New HMapObjAnnotationInfo(TrAct, CType(BlRef, DBObject))
                If Not tHMapObjAnnotationInfo Is Nothing Then
                    syncBlockPositions = tHMapObjAnnotationInfo.syncBlockPos(TrAct, newBlockPos) 'funktioniert zumindest bei Durchgangsmerkmalen!!!
                End If
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Synchronisieren der BlockEinfügepunkte in verschiedenen Maßstäben", "TORTERIO.HMap.F_HMapScaleListEdit.syncBlockPositions", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Exclamation, False, Nothing)
        End Try
    End Function

#Region "Form Control Events"

    ''' <summary>
    ''' Only records the intent to save; FormClosed does the actual work.
    ''' </summary>
    Private Sub CMD_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_OK.Click
        pSaveClicked = True
    End Sub

    ''' <summary>
    ''' After OK, the grid's checks become the active names, which are stored for the drawing
    ''' together with the enabled flag and applied to all objects by updateAnnoSettings, and then
    ''' the main UI's scale combo is refilled. Otherwise the stored drawing setting is reloaded with
    ''' AppGlobal.getDwgScale, and every row is rewritten from the shared names, which replaces any
    ''' unsaved ticks.
    ''' </summary>
    Private Sub F_HMapScaleListEdit_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If pSaveClicked = True Then
            'Werte werden gespeichert
            Call F_HMapScaleListEdit.ScaleNamesActiveFromDGV()
            Call AppGlobal.setDwgScale(F_HMapScaleListEdit.HMapAnnoScaleNamesActive, F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive)
            Call updateAnnoSettings()
            With HMapLoad.HMapMainUI
                UC_HMapMainUI.setScaleComboContent(.COMB_DWGProperties_MassStab)
            End With
        Else
            'Werte werden NICHT gespeichert !!!
            Call AppGlobal.getDwgScale()

            Call F_HMapScaleListEdit.ScaleNamesActiveToDGV()
        End If
        ' Reset so that a later close without OK discards the changes.
        pSaveClicked = False
    End Sub

    ''' <summary>
    ''' Sets every bound item to checked. HMapScaleItem raises no change notifications, so Refresh
    ''' is needed for the grid to show the new state.
    ''' </summary>
    Private Sub CMD_CheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_CheckAll.Click
        DGV_HMapScales.SuspendLayout()
        For Each tRow As DataGridViewRow In DGV_HMapScales.Rows
            Dim tItem As HMapScaleItem = tRow.DataBoundItem
            tItem.IsActive = CheckState.Checked
        Next
        DGV_HMapScales.Refresh()
        DGV_HMapScales.ResumeLayout()
    End Sub

    Private Sub CMD_UncheckAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_UncheckAll.Click
        DGV_HMapScales.SuspendLayout()
        For Each tRow As DataGridViewRow In DGV_HMapScales.Rows
            ' The 1:1000 row is skipped here, and its IsActive setter would keep it checked
            ' anyway.
            If CType(tRow.DataBoundItem, HMapScaleItem).DisplayName <> "1:1000" Then
                CType(tRow.DataBoundItem, HMapScaleItem).IsActive = CheckState.Unchecked
            End If
        Next
        DGV_HMapScales.Refresh()
        DGV_HMapScales.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Enables the grid and both bulk-check buttons only while scaling is switched on.
    ''' </summary>
    Private Sub CHK_HMapScalingActiv_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_HMapScalingActiv.CheckedChanged
        If CHK_HMapScalingActiv.Checked = True Then
            DGV_HMapScales.Enabled = True
            CMD_CheckAll.Enabled = True
            CMD_UncheckAll.Enabled = True
        Else
            DGV_HMapScales.Enabled = False
            CMD_CheckAll.Enabled = False
            CMD_UncheckAll.Enabled = False
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Applies the current active names and enabled flag to symbols, dimensions and signatures in
    ''' one transaction under a document lock. An exception skips Commit, so disposing the
    ''' transaction discards the changes of all three passes, and that error is not logged here.
    ''' Afterwards, only the exclamation messages added since the start, found by comparing the last
    ''' message ID, are shown.
    ''' </summary>
    Friend Shared Sub updateAnnoSettings()
        Dim lastMsgID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Exclamation)
        Dim AcadDoc As Bricscad.ApplicationServices.Document = TORTERIOAcConn.AcadDocument_Current
        Dim DocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim TrAct As Transaction = Nothing
        ' The scale collection is fetched once and shared by all three passes.
        Dim Occ As Teigha.DatabaseServices.ObjectContextCollection = getAnnoScales(AcadDoc.Database)
        Try
            DocLock = AcadDoc.LockDocument
            TrAct = AcadDoc.Database.TransactionManager.StartTransaction()

            Call F_HMapScaleListEdit.updateSymbAnnoScalable(TrAct, AcadDoc, Occ)
            Call F_HMapScaleListEdit.updateDimensionsAnnoScalable(TrAct, AcadDoc, Occ)
            Call F_HMapScaleListEdit.updateSignaturesAnnoScaleable(TrAct, AcadDoc, Occ)

            ' Each pass catches its own errors, so a pass that stops early still lets the commit
            ' keep whatever it had changed before stopping.
            TrAct.Commit()
        Catch ex As Exception
        Finally
            If Not TrAct Is Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If Not DocLock Is Nothing Then
                DocLock.Dispose()
                DocLock = Nothing
            End If
        End Try
        ' A higher last ID than the one recorded at the start means this run added messages.
        If TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Exclamation) > lastMsgID Then
            TORTERIOMessaging.MessagesShow(lastMsgID, TORTERIOMessaging.MsgTypes.Exclamation, Nothing, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Passes every non-erased dimension found by the selection, opened for read, to
    ''' updateDimensionsAnnoScalable_Single, which upgrades it to write only when something has to
    ''' change.
    ''' </summary>
    Private Shared Sub updateDimensionsAnnoScalable(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef Occ As ObjectContextCollection)
        Try
            'Symbole aktualisieren
            Dim oSS As Bricscad.EditorInput.SelectionSet = getSelectionSet_ByObjectType(AcadDoc.Editor, "DIMENSION", "*", True, False, "") 'alle Dimensions
            If Not oSS Is Nothing AndAlso oSS.GetObjectIds.Length > 0 Then
                For Each oID As Teigha.DatabaseServices.ObjectId In oSS.GetObjectIds
                    If oID.IsValid = True AndAlso oID.IsErased = False Then
                        'falls Daten sich geändert haben...
                        Dim tDimension As Teigha.DatabaseServices.Dimension = getObjectByObjectID(TrAct, oID, OpenMode.ForRead)
                        Call updateDimensionsAnnoScalable_Single(TrAct, tDimension, Occ)
                    End If
                Next
            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei AnnoScaleZuweisung.", "TORTERIO.HMap.F_HMapScaleListEdit.updateSymbAnnoScalable", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Exclamation, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Aligns one dimension with the current settings in three steps: the annotative flag of its
    ''' dimension style, then its scale contexts, then its own annotative flag. When Occ is omitted,
    ''' the drawing's scale collection is fetched here.
    ''' </summary>
    Friend Shared Sub updateDimensionsAnnoScalable_Single(ByRef TrAct As Transaction, ByRef DimObj As Dimension, Optional ByRef Occ As ObjectContextCollection = Nothing)
        Try
            If Occ Is Nothing Then
                Occ = getAnnoScales(DimObj.Database)
            End If
            'nur wenn Dimension mit Maßstabssteuerung
            Dim tDimTabRec As DimStyleTableRecord = getObjectByObjectID(TrAct, DimObj.DimensionStyle, OpenMode.ForRead)
            ' The style's flag is set to the opposite of the scaling switch: with scaling on, an
            ' annotative style becomes non-annotative, and with scaling off, a non-annotative one
            ' becomes annotative. The record is upgraded to write only when a change is due.
            If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True AndAlso tDimTabRec.Annotative = AnnotativeStates.True Then
                'Anpassen wenn notwendig
                If tDimTabRec.IsWriteEnabled = False Then tDimTabRec.UpgradeOpen()
                tDimTabRec.Annotative = AnnotativeStates.False
            ElseIf F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = False AndAlso tDimTabRec.Annotative = AnnotativeStates.False Then
                'Anpassen wenn notwendig
                If tDimTabRec.IsWriteEnabled = False Then tDimTabRec.UpgradeOpen()
                tDimTabRec.Annotative = AnnotativeStates.True
            End If

            ' The 1:1000 scale (or, failing that, the first scale with value 1, per
            ' getAnnoScale1000) is handled before the loop. The loop visits it again, which
            ' changes nothing more because HasContext guards both adding and removing.
            Dim HMapAnnoScale1000 As AnnotationScale = Nothing 'vorhandene Maßstäbe sammeln
            If HMapAnnoScale1000 Is Nothing Then
                HMapAnnoScale1000 = getAnnoScale1000(DimObj.Database)
            End If
            Call setAnnoScaleContext(DimObj, HMapAnnoScale1000)
            For Each AnnoScale As AnnotationScale In Occ
                Call setAnnoScaleContext(DimObj, AnnoScale)
            Next

            ' The dimension's own flag follows the same opposite rule as its style.
            If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True AndAlso DimObj.Annotative = AnnotativeStates.True Then
                'Anpassen wenn notwendig
                If DimObj.IsWriteEnabled = False Then DimObj.UpgradeOpen()
                DimObj.Annotative = AnnotativeStates.False
            ElseIf F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = False AndAlso DimObj.Annotative = AnnotativeStates.False Then
                'Anpassen wenn notwendig
                If DimObj.IsWriteEnabled = False Then DimObj.UpgradeOpen()
                DimObj.Annotative = AnnotativeStates.True
            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei AnnoScaleZuweisung.", "TORTERIO.HMap.F_HMapScaleListEdit.updateDimensionsAnnoScalable_DimObj", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Exclamation, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Passes every non-erased reference to a block named in HMapSymbols.BlockNames_AUTOSCALE,
    ''' opened for read, to updateSymbAnnoScalable_Single.
    ''' </summary>
    Private Shared Sub updateSymbAnnoScalable(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef Occ As ObjectContextCollection)
        Try
            'Symbole aktualisieren
            Dim oSS As Bricscad.EditorInput.SelectionSet = getSelectionSet_ByBlockNames(AcadDoc.Editor, HMapSymbols.BlockNames_AUTOSCALE, Nothing, True, False, Nothing) 'alle Objekte
            If Not oSS Is Nothing AndAlso oSS.GetObjectIds.Length > 0 Then
                For Each oID As Teigha.DatabaseServices.ObjectId In oSS.GetObjectIds
                    If oID.IsValid = True AndAlso oID.IsErased = False Then
                        'falls Daten sich geändert haben...
                        Dim tBlockRef As Teigha.DatabaseServices.BlockReference = getObjectByObjectID(TrAct, oID, OpenMode.ForRead)
                        Call updateSymbAnnoScalable_Single(TrAct, tBlockRef, Occ)
                    End If
                Next
            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei AnnoScaleZuweisung.", "TORTERIO.HMap.F_HMapScaleListEdit.updateSymbAnnoScalable", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Exclamation, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes signature objects. Several references can point to the same underlying block, so
    ''' the references are grouped first and only one reference per group is resolved into HMap
    ''' objects. Each resolved HMapSigBoesch, HMapSigMauer or HMapSigZaun then rewrites its cached
    ''' data inside the same transaction.
    ''' </summary>
    Private Shared Sub updateSignaturesAnnoScaleable(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef Occ As ObjectContextCollection)
        Try
            Dim oSS As Bricscad.EditorInput.SelectionSet = getSelectionSet_ByBlockNames(AcadDoc.Editor, HMapObjects.HMapSigBase.getBlockNamesToSelect, Nothing, True, False, Nothing) 'alle Objekte
            If Not oSS Is Nothing AndAlso oSS.GetObjectIds.Length > 0 Then
                'BlockReference sammeln (es kann aufgrund von Verdrehungen dazu kommen, dass zwei BlockRefs auf ein und dasselbe block zeigen!!!)
                Dim BlRefList As New Microsoft.VisualBasic.Collection
                Dim BlRef2UpdateList As New Microsoft.VisualBasic.Collection
                For Each oID As Teigha.DatabaseServices.ObjectId In oSS.GetObjectIds
                    If oID.IsValid = True AndAlso oID.IsErased = False Then
                        'falls Daten sich geändert haben...
                        Dim tBlockRef As Teigha.DatabaseServices.BlockReference = getObjectByObjectID(TrAct, oID, OpenMode.ForRead)
                        ' Keeps the first reference per full block name; the Contains check is
                        ' there because adding a duplicate key makes Collection.Add throw.
                        If Not BlRefList.Contains(tBlockRef.Name.ToUpper) Then
                            BlRefList.Add(tBlockRef, tBlockRef.Name.ToUpper)
                        End If
                        ' The group key is the first two "$"-separated parts of the name, so
                        ' "A$B$C" and "A$B$D" both give "A$B". Collection keys are compared
                        ' without regard to case.
                        Dim tNewName As String = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(tBlockRef.Name, 0, "$") & "$" & TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(tBlockRef.Name, 1, "$")
                        If Not BlRef2UpdateList.Contains(tNewName) Then
                            BlRef2UpdateList.Add(tBlockRef, tNewName)
                        End If
                    End If
                Next

                'anhand BlockName erzeugen und einem Block eine eindeutige HMapSymbolBlockID zuweisen um zu schauen, welche Bl zusammen gehören
                Dim tSel As New HMapSelection
                For Each tBlRef As BlockReference In BlRef2UpdateList
                    ' Each group's representative adds its objects to the one shared selection
                    ' tSel.
                    Call HMapObjects.getHMapSelFromDBObj(TrAct, AcadDoc, CType(tBlRef, DBObject), tSel)
                Next

                If Not tSel Is Nothing AndAlso tSel.Count("") > 0 Then
                    For Each tObj As HMapObjects.HMapObjectBase In tSel.pSelectedAllObjs
                        ' Dispatch compares full type names, so only these three exact classes are
                        ' handled, and any other object in the selection is left untouched.
                        Select Case tObj.GetType.ToString
                            Case GetType(HMapObjects.HMapSigBoesch).ToString
                                Dim tHMapSigBoesch As HMapObjects.HMapSigBoesch = CType(tObj, HMapObjects.HMapSigBoesch)
                                tHMapSigBoesch.saveCacheData(TrAct, AcadDoc)

                            Case GetType(HMapObjects.HMapSigMauer).ToString
                                Dim tHMapSigMauer As HMapObjects.HMapSigMauer = CType(tObj, HMapObjects.HMapSigMauer)
                                tHMapSigMauer.saveCacheData(TrAct, AcadDoc)

                            Case GetType(HMapObjects.HMapSigZaun).ToString
                                Dim tHMapSigZaun As HMapObjects.HMapSigZaun = CType(tObj, HMapObjects.HMapSigZaun)
                                tHMapSigZaun.saveCacheData(TrAct, AcadDoc)

                        End Select
                    Next
                End If
            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei AnnoScaleZuweisung.", "TORTERIO.HMap.F_HMapScaleListEdit.updateSymbAnnoScalable", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Exclamation, False, Nothing)
        End Try
    End Sub

    '''<summary>entspricht der Annotierung des Symbols + aktueller BlockVariablen-Daten in der Zeichnung</summary>
    Friend Shared Sub updateSymbAnnoScalable_Single(ByRef TrAct As Transaction, ByRef BlRef As BlockReference, Optional ByRef Occ As ObjectContextCollection = Nothing)
        Try
            If Occ Is Nothing Then
                Occ = getAnnoScales(BlRef.Database)
            End If

            'nur wenn Dimension mit Maßstabssteuerung
            Dim tMyBlockTableRecord As BlockTableRecord = getObjectByObjectID(TrAct, BlRef.BlockTableRecord, OpenMode.ForRead)
            If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True AndAlso tMyBlockTableRecord.Annotative = AnnotativeStates.True Then
                'Anpassen wenn notwendig
                If tMyBlockTableRecord.IsWriteEnabled = False Then tMyBlockTableRecord.UpgradeOpen()
                tMyBlockTableRecord.Annotative = AnnotativeStates.False
            ElseIf F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = False AndAlso tMyBlockTableRecord.Annotative = AnnotativeStates.False Then
                'Anpassen wenn notwendig
                If tMyBlockTableRecord.IsWriteEnabled = False Then tMyBlockTableRecord.UpgradeOpen()
                tMyBlockTableRecord.Annotative = AnnotativeStates.True
            End If

            Dim HMapAnnoScale1000 As AnnotationScale = Nothing 'vorhandene Maßstäbe sammeln
            If HMapAnnoScale1000 Is Nothing Then
                HMapAnnoScale1000 = getAnnoScale1000(BlRef.Database)
            End If
            Call setAnnoScaleContext(BlRef, HMapAnnoScale1000)
            For Each AnnoScale As AnnotationScale In Occ
                Call setAnnoScaleContext(BlRef, AnnoScale)
            Next
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei AnnoScaleZuweisung.", "TORTERIO.HMap.F_HMapScaleListEdit.updateSymbAnnoScalable_Single", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Exclamation, False, Nothing)
        End Try
    End Sub

    '''<summary>entspricht der Annotierung des Symbols + aktueller BlockVariablen-Daten in der Zeichnung</summary>
    Friend Shared Sub updateSymbAnnoScalable_Single(ByRef TrAct As Transaction, ByRef BlRef As BlockReference, ByVal AnnoScaleValue As Double)
        Try
            Dim Occ As ObjectContextCollection = getAnnoScales(BlRef.Database) 'alle Maßstäbe
            'nur wenn Dimension mit Maßstabssteuerung
            Dim tMyBlockTableRecord As BlockTableRecord = getObjectByObjectID(TrAct, BlRef.BlockTableRecord, OpenMode.ForRead)
            If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True AndAlso tMyBlockTableRecord.Annotative = AnnotativeStates.True Then
                'Anpassen wenn notwendig
                If tMyBlockTableRecord.IsWriteEnabled = False Then tMyBlockTableRecord.UpgradeOpen()
                tMyBlockTableRecord.Annotative = AnnotativeStates.False
            ElseIf F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = False AndAlso tMyBlockTableRecord.Annotative = AnnotativeStates.False Then
                'Anpassen wenn notwendig
                If tMyBlockTableRecord.IsWriteEnabled = False Then tMyBlockTableRecord.UpgradeOpen()
                tMyBlockTableRecord.Annotative = AnnotativeStates.True
            End If

            For Each AnnoScale As AnnotationScale In Occ
                Call setAnnoScaleContext(BlRef, AnnoScale)
            Next
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei AnnoScaleZuweisung.", "TORTERIO.HMap.F_HMapScaleListEdit.updateSymbAnnoScalable_Single", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Exclamation, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Brings one scale context of a block reference in line with the settings. With scaling on, a
    ''' scale in the active list is added if missing and the scale factors are reset to 1,1,1, while
    ''' a scale not in the list is removed if present. With scaling off, the scale is removed.
    ''' Example: active {"1:500","1:1000"} with Occ holding 1:250, 1:500 and 1:1000 leaves the 1:500
    ''' and 1:1000 contexts. Errors go only to debug output.
    ''' </summary>
    Private Shared Sub setAnnoScaleContext(ByRef BlRef As BlockReference, ByRef AnnoScaleContext As AnnotationScale)
        Try
            If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True Then
                If F_HMapScaleListEdit.HMapAnnoScaleNamesActive.Contains(AnnoScaleContext.Name) = True Then
                    If BlRef.HasContext(AnnoScaleContext) = False Then
                        'Anpassen wenn notwendig
                        If BlRef.IsWriteEnabled = False Then BlRef.UpgradeOpen()
                        BlRef.AddContext(AnnoScaleContext)
                    End If
                    ' Only the X factor is tested, so a reference with X equal to 1 keeps its
                    ' other factors.
                    If BlRef.ScaleFactors.X <> 1 Then
                        'Anpassen wenn notwendig
                        If BlRef.IsWriteEnabled = False Then BlRef.UpgradeOpen()
                        BlRef.ScaleFactors = New Scale3d(1, 1, 1)
                    End If
                Else
                    If BlRef.HasContext(AnnoScaleContext) = True Then
                        'Anpassen wenn notwendig
                        If BlRef.IsWriteEnabled = False Then BlRef.UpgradeOpen()
                        BlRef.RemoveContext(AnnoScaleContext)
                    End If
                End If
            Else
                If BlRef.HasContext(AnnoScaleContext) = True Then
                    'Anpassen wenn notwendig
                    If BlRef.IsWriteEnabled = False Then BlRef.UpgradeOpen()
                    BlRef.RemoveContext(AnnoScaleContext)
                End If
            End If
        Catch ex As Exception
            Debug.Print("Fehler bei Zuweisung eines Maßstabs zu einem BlockRef-Objekt")
        End Try
    End Sub

    ''' <summary>
    ''' Dimension counterpart of the block-reference overload, with the same add and remove rule but
    ''' without touching any scale factors.
    ''' </summary>
    Private Shared Sub setAnnoScaleContext(ByRef DimObj As Dimension, ByRef AnnoScaleContext As AnnotationScale)
        Try
            If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True Then
                If F_HMapScaleListEdit.HMapAnnoScaleNamesActive.Contains(AnnoScaleContext.Name) = True Then
                    If DimObj.HasContext(AnnoScaleContext) = False Then
                        'Anpassen wenn notwendig
                        If DimObj.IsWriteEnabled = False Then DimObj.UpgradeOpen()
                        DimObj.AddContext(AnnoScaleContext)
                    End If
                Else
                    If DimObj.HasContext(AnnoScaleContext) = True Then
                        'Anpassen wenn notwendig
                        If DimObj.IsWriteEnabled = False Then DimObj.UpgradeOpen()
                        DimObj.RemoveContext(AnnoScaleContext)
                    End If
                End If
            Else
                If DimObj.HasContext(AnnoScaleContext) = True Then
                    'Anpassen wenn notwendig
                    If DimObj.IsWriteEnabled = False Then DimObj.UpgradeOpen()
                    DimObj.RemoveContext(AnnoScaleContext)
                End If
            End If
        Catch ex As Exception
            Debug.Print("Fehler bei Zuweisung eines Maßstabs zu einem Dimension-Objekt")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the drawing's ACDB_ANNOTATIONSCALES context collection, or Nothing when it cannot be
    ''' obtained; errors go only to debug output. Callers that loop over a Nothing result end up in
    ''' their own Catch blocks.
    ''' </summary>
    Private Shared Function getAnnoScales(ByRef AcadDocDB As Teigha.DatabaseServices.Database) As Teigha.DatabaseServices.ObjectContextCollection
        getAnnoScales = Nothing
        Try
            Dim oOCM As Teigha.DatabaseServices.ObjectContextManager = AcadDocDB.ObjectContextManager
            Dim oOCCAnnoScales As Teigha.DatabaseServices.ObjectContextCollection = oOCM.GetContextCollection("ACDB_ANNOTATIONSCALES")
            If Not oOCCAnnoScales Is Nothing Then
                getAnnoScales = oOCCAnnoScales
            End If
        Catch ex As Exception
            Debug.Print("Fehler beim Abrufen der AnnoScales")
        End Try
    End Function

    ''' <summary>
    ''' Lists the reciprocal of each active scale's Scale value, in collection order and without
    ''' duplicates. Example: Scale 0.5 gives 2 and 0.002 gives 500, and two active scales with the
    ''' same value appear once. Returns an empty list when nothing matches or the collection is
    ''' unavailable.
    ''' </summary>
    Friend Shared Function getAnnoScales_asValueArray(ByRef AcadDocDB As Teigha.DatabaseServices.Database) As List(Of Double)
        getAnnoScales_asValueArray = New List(Of Double)
        Try
            Dim tAnnoColl As Teigha.DatabaseServices.ObjectContextCollection = getAnnoScales(AcadDocDB)
            If Not tAnnoColl Is Nothing Then
                For Each tAnnoScale As AnnotationScale In tAnnoColl
                    If F_HMapScaleListEdit.HMapAnnoScaleNamesActive.Contains(tAnnoScale.Name) = True Then
                        If getAnnoScales_asValueArray.Contains(1 / tAnnoScale.Scale) = False Then
                            getAnnoScales_asValueArray.Add(1 / tAnnoScale.Scale)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Debug.Print("Fehler beim Abrufen der AnnoScales")
        End Try
    End Function

    ''' <summary>
    ''' Picks the first scale whose name ends with ":1000". If none does, it picks the first scale
    ''' whose Scale is exactly 1, and otherwise it returns Nothing. Any error, such as a missing
    ''' collection, also yields Nothing.
    ''' </summary>
    Friend Shared Function getAnnoScale1000(ByRef AcadDocDB As Teigha.DatabaseServices.Database) As Teigha.DatabaseServices.AnnotationScale
        getAnnoScale1000 = Nothing
        Try
            Dim tAnnoColl As Teigha.DatabaseServices.ObjectContextCollection = getAnnoScales(AcadDocDB)
            For Each oAnnoScale As Teigha.DatabaseServices.AnnotationScale In tAnnoColl
                If oAnnoScale.Name.EndsWith(":1000") = True Then
                    getAnnoScale1000 = oAnnoScale
                    Exit For
                End If
            Next
            If getAnnoScale1000 Is Nothing Then
                For Each oAnnoScale As Teigha.DatabaseServices.AnnotationScale In tAnnoColl
                    If oAnnoScale.Scale = 1 Then
                        getAnnoScale1000 = oAnnoScale
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Makes the first scale whose name ends with ":" plus ScaleNameShort the drawing's current
    ''' annotation scale. Because of the colon, "500" selects "1:500" but not "1:2500". With no
    ''' match, CANNOSCALE is left unchanged.
    ''' </summary>
    Friend Shared Sub setCurrentAnnoScale(ByRef AcadDocDB As Teigha.DatabaseServices.Database, ByVal ScaleNameShort As String)
        Try
            Dim tAnnoScales As ObjectContextCollection = AcadDocDB.ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES")
            For Each annotationScale As AnnotationScale In tAnnoScales
                If annotationScale.Name.EndsWith(":" & ScaleNameShort.ToString) = True Then
                    AcadDocDB.Cannoscale = annotationScale
                    Exit For
                End If
            Next
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Fehler beim setzen von CANNOSCALE to '" & ScaleNameShort & "')", "TORTERIO.HMap.F_HMapScaleListEdit.setCurrentAnnoScale", ex, TORTERIOMessaging.MsgTypes.Exclamation, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A click or double-click in the first column of the 1:1000 row is cancelled, so that row's
    ''' checkbox cannot be changed from the grid.
    ''' </summary>
    Private Sub DGV_HMapScales_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV_HMapScales.CellContentClick, DGV_HMapScales.CellContentDoubleClick
        If e.ColumnIndex = 0 Then
            Dim tItem As HMapScaleItem = Me.DGV_HMapScales.CurrentRow.DataBoundItem
            If tItem.DisplayName = "1:1000" Then
                Me.DGV_HMapScales.CancelEdit()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Caches the scale items of one drawing, keyed by its file name, so that reopening the form
    ''' does not rebuild them unless asked to.
    ''' </summary>
    Friend Class HMapScaleItemsList

        ''' <summary>
        ''' Items for the drawing named in pScaleListCachedDwgFullName; Nothing means the list has
        ''' to be rebuilt on the next request.
        ''' </summary>
        Private Shared pScaleListCached As Dictionary(Of String, HMapScaleItem) = Nothing
        Private Shared pScaleListCachedDwgFullName As String = ""

        ''' <summary>
        ''' Drops the cache so that the next request rebuilds it.
        ''' </summary>
        Friend Shared Sub myFinalize()
            If Not pScaleListCached Is Nothing Then
                pScaleListCached.Clear()
                pScaleListCached = Nothing
            End If
            pScaleListCachedDwgFullName = ""
        End Sub

        ''' <summary>
        ''' Returns the cached dictionary, rebuilding it when there is no drawing, the file name
        ''' differs from the cached one, or ResetCurrentScaleList is True; with no drawing, an empty
        ''' dictionary is returned. Keys are upper-cased, trimmed names, and a later scale whose key
        ''' repeats an earlier one is skipped.
        ''' </summary>
        Friend Shared Function getScaleListFromAutoCAD(ByRef AcadDocDB As Teigha.DatabaseServices.Database, ByVal ResetCurrentScaleList As Boolean) As Dictionary(Of String, HMapScaleItem)
            If AcadDocDB Is Nothing OrElse AcadDocDB.Filename <> pScaleListCachedDwgFullName OrElse ResetCurrentScaleList = True Then
                If Not pScaleListCached Is Nothing Then
                    pScaleListCached.Clear()
                    pScaleListCached = Nothing
                End If
            End If
            If pScaleListCached Is Nothing Then
                pScaleListCached = New Dictionary(Of String, HMapScaleItem)
                If Not AcadDocDB Is Nothing Then
                    ' The transaction is only read under and is disposed without a commit at the
                    ' end of the Using block.
                    Using TrAct As Transaction = AcadDocDB.TransactionManager.StartTransaction
                        Try
                            ' Runs before the items are built, because each item's initial check
                            ' state is taken from the shared active-name array.
                            Call AppGlobal.getDwgScale()
                            Dim ACDB_ANNOTATIONSCALES As ObjectContextCollection = AcadDocDB.ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES")
                            For Each annotationScale As AnnotationScale In ACDB_ANNOTATIONSCALES
                                Dim tScalevalue As Double = annotationScale.Scale
                                Dim tscaleNameShort As String = annotationScale.Name
                                Dim tHMapScaleDescr As HMapScaleItem = New HMapScaleItem(tScalevalue, tscaleNameShort, tscaleNameShort, F_HMapScaleListEdit.pHMapAnnoScaleNamesActive.Contains(tscaleNameShort))
                                If pScaleListCached.ContainsKey(tHMapScaleDescr.Key) = False Then
                                    pScaleListCached.Add(tHMapScaleDescr.Key, tHMapScaleDescr)
                                End If
                            Next
                            ' The file name is recorded only after a complete read; if reading
                            ' throws, the error is logged and the partly filled dictionary is
                            ' returned.
                            pScaleListCachedDwgFullName = AcadDocDB.Filename
                        Catch ex As Exception
                            TORTERIOMessaging.MessageAdd("Fehler beim Erstellen der Maßstabsliste", "TORTERIO.HMap.HMapAnnoScale.HMapScaleItemsList.getScaleListFromAutoCAD", ex, TORTERIOMessaging.MsgTypes.Exclamation, False, Nothing)
                        End Try
                    End Using
                End If
            End If
            Return pScaleListCached
        End Function

    End Class

    ''' <summary>
    ''' One grid row, holding a scale value, the name shown in the grid (also the source of the
    ''' dictionary key) and a check state. The 1:1000 scale is always checked, both at construction
    ''' and in the IsActive setter.
    ''' </summary>
    Friend Class HMapScaleItem
        Private pScaleValue As Double = 1.0
        Private pScaleNameHMap As String = "1:1000"
        Private pScaleNameAnno As String = "1:1000"
        Private pIsActive As CheckState = CheckState.Unchecked

        Friend Sub New(ByVal ScaleValue As Double,
                       ByVal ScaleNameHMap As String,
                       ByVal ScaleNameAnno As String,
                       ByVal IsActive As Boolean)
            With Me
                .pScaleValue = ScaleValue
                .pScaleNameHMap = ScaleNameHMap
                .pScaleNameAnno = ScaleNameAnno
                ' Any other name starts unchecked unless IsActive is True.
                If IsActive = True OrElse .pScaleNameAnno = "1:1000" Then
                    .pIsActive = CheckState.Checked
                End If
            End With
        End Sub

        ''' <summary>Key für Addressierung in einer Dictionary - Ursprünglich die AnnotationScale. Wird aber im DGV angezeigten DisplayName gewechselt</summary>
        Friend ReadOnly Property Key() As String
            Get
                ' Names that differ only in case or surrounding spaces give the same key and so
                ' collide in the dictionary.
                Return pScaleNameHMap.ToUpper.Trim
            End Get
        End Property

        Public ReadOnly Property DisplayName() As String
            Get
                Return pScaleNameHMap
            End Get
        End Property

        Public ReadOnly Property HMapScale() As Double
            Get
                Return pScaleValue
            End Get
        End Property

        ''' <summary>
        ''' For the 1:1000 item, any assigned value becomes Checked, so unchecking that row has no
        ''' effect.
        ''' </summary>
        Public Property IsActive() As CheckState
            Get
                Return pIsActive
            End Get
            Set(ByVal value As CheckState)
                If Me.pScaleNameAnno = "1:1000" Then
                    pIsActive = CheckState.Checked
                Else
                    pIsActive = value
                End If
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Records a block reference's insertion point, rotation and scale factors under each active
    ''' annotation scale, so the reference can later be changed under every scale separately.
    ''' Entries are keyed by upper-cased scale name.
    ''' </summary>
    Friend Class HMapObjAnnotationInfo

        Private pObjID As ObjectId = ObjectId.Null
        Private pDrawingScales As Dictionary(Of String, String) = Nothing
        Private pDrawingScalesValidFor_DrawingName As String = ""
        ''' <summary>
        ''' Per-scale snapshots keyed by upper-cased scale name; filled by getInfo.
        ''' </summary>
        Private pAnnoScaleInformations As New Dictionary(Of String, HMapObjAnnotationInfoSingle)

        ''' <summary>
        ''' Gathers the per-scale data. If none is found and the object references a block in
        ''' HMapSymbols.BlockNames_AUTOSCALE, the scale contexts are re-applied once and the
        ''' gathering is retried. If there is still no data, the constructor throws, and callers
        ''' such as syncBlockPositions catch that.
        ''' </summary>
        Friend Sub New(ByRef TrAct As Transaction, ByRef DbObj As DBObject)
            If getInfo(TrAct, DbObj) = False Then
                'Einmalig Block umannotieren, wenn möglich
                Dim tUpdateOk As Boolean = False
                ' Exact type test, so subclasses of BlockReference do not qualify.
                If DbObj.GetType.Equals(GetType(BlockReference)) Then
                    'Einmalig Block umannotieren, wenn möglich
                    Dim tBlRef As BlockReference = CType(DbObj, BlockReference)
                    Dim tBlName As String = getBlockName(TrAct, tBlRef, True)
                    'Falls gültiges Symbol, updateSymbAnnoScalable_Single
                    If HMapSymbols.BlockNames_AUTOSCALE.Contains("," & tBlName.ToUpper & ",") = True Then
                        Call updateSymbAnnoScalable_Single(TrAct, tBlRef)
                        tUpdateOk = getInfo(TrAct, DbObj)
                    End If
                End If
                If tUpdateOk = False Then
                    Throw New Exception("Error getting Annotative-Info from Object")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Opens the object by ID and gathers its per-scale data; any failure, including a failed
        ''' open, ends in the same exception.
        ''' </summary>
        Friend Sub New(ByRef TrAct As Transaction, ByVal ObjID As ObjectId)
            Dim tSuccess As Boolean = False
            Try
                Dim DbObj As DBObject = TrAct.GetObject(ObjID, OpenMode.ForRead)
                tSuccess = getInfo(TrAct, DbObj)
            Catch ex As Exception
            End Try
            If tSuccess = False Then
                Throw New Exception("Error getting Annotative-Info from Object")
            End If
        End Sub

        ''' <summary>
        ''' Fills pAnnoScaleInformations and returns True when at least one active scale was
        ''' recorded. Only objects with a valid extension dictionary whose Annotative property
        ''' reports False are examined. The property is read through reflection, so any DBObject
        ''' type that has it qualifies. A scale whose snapshot throws is skipped.
        ''' </summary>
        Private Function getInfo(ByRef TrAct As Transaction, ByRef DbObj As DBObject) As Boolean
            getInfo = False
            Try
                pObjID = DbObj.ObjectId
                If DbObj.ExtensionDictionary.IsValid = True Then
                    Dim tAnnotative As PropertyInfo = DbObj.GetType.GetProperty("Annotative")
                    If Not tAnnotative Is Nothing AndAlso CInt(tAnnotative.GetValue(DbObj, Nothing)) = AnnotativeStates.False Then
                        Dim tScaleOCC As ObjectContextCollection = getAnnoScales(DbObj.Database) 'alle Maßstäbe
                        For Each AnnoScale As AnnotationScale In tScaleOCC
                            If F_HMapScaleListEdit.pHMapAnnoScaleNamesActive.Contains(AnnoScale.Name) = True Then
                                Try
                                    Dim HMapObjInfoSingle As New HMapObjAnnotationInfoSingle(pObjID, TrAct, AnnoScale)
                                    pAnnoScaleInformations.Add(HMapObjInfoSingle.Key, HMapObjInfoSingle)
                                Catch ex As Exception
                                End Try
                            End If
                        Next
                        getInfo = (pAnnoScaleInformations.Count > 0)
                    Else
                        'nix
                    End If
                Else
                    'nix
                End If
            Catch ex As Exception
                getInfo = False
            End Try
        End Function

        ''' <summary>
        ''' Applies a new insertion point, scale and rotation under the named scale. The name is
        ''' upper-cased for the lookup, so it matches the key stored by the snapshot. Returns False
        ''' when that scale was not recorded.
        ''' </summary>
        Friend Function setInfoByScale(ByRef TrAct As Transaction,
                                       ByVal ScaleName As String,
                                       ByRef NewInsPnt As Point3d,
                                       ByRef NewScale As Scale3d,
                                       ByVal NewRot As Double,
                                       ByVal UpdateScreen As Boolean) As Boolean
            setInfoByScale = False
            If pAnnoScaleInformations.ContainsKey(ScaleName.ToUpper) = True Then
                Dim HMapObjAnnotationInfoSingle As HMapObjAnnotationInfoSingle = pAnnoScaleInformations.Item(ScaleName.ToUpper)
                setInfoByScale = HMapObjAnnotationInfoSingle.setNewValues(TrAct, NewInsPnt, True, NewScale, True, NewRot, True)
            Else
                'nix
            End If
        End Function

        ''' <summary>
        ''' Moves the object to Pnt under every recorded scale and leaves scale and rotation alone.
        ''' One failing scale sets the result to False, but the remaining scales are still
        ''' processed.
        ''' </summary>
        Friend Function syncBlockPos(ByRef TrAct As Transaction, ByVal Pnt As Point3d) As Boolean
            syncBlockPos = True
            Try
                For Each AnnoScale As HMapObjAnnotationInfoSingle In pAnnoScaleInformations.Values
                    If AnnoScale.setNewValues(TrAct, Pnt, True, Nothing, False, Nothing, False) = False Then
                        syncBlockPos = False
                    End If
                Next
            Catch ex As Exception
                syncBlockPos = False
            End Try
        End Function

        ''' <summary>
        ''' One scale's snapshot of a block reference, together with the routine that writes changes
        ''' back under that scale.
        ''' </summary>
        Private Class HMapObjAnnotationInfoSingle

            Private pAnnoScale As AnnotationScale = Nothing
            Private pObjID As ObjectId = ObjectId.Null
            Private pKey As String = ""
            Private pInsPnt As Point3d = New Point3d
            Private pRotation As Double
            Private pScale As Scale3d = New Scale3d

            ''' <summary>
            ''' Makes this scale the drawing's current annotation scale while the reference's
            ''' position, rotation and scale factors are read, then restores the previous current
            ''' scale. Only BlockReference objects, recognised by type name, are read; others keep
            ''' the default Point3d, rotation and Scale3d values.
            ''' </summary>
            Friend Sub New(ByRef ObjID As ObjectId, ByRef Tract As Transaction, ByRef AnnoScale As AnnotationScale)
                Me.pObjID = ObjID
                Me.pAnnoScale = AnnoScale
                pKey = pAnnoScale.Name.ToUpper
                Dim pDb As Database = ObjID.Database
                Dim currentAnnoScale As AnnotationScale = pDb.Cannoscale
                If pAnnoScale.Name <> pDb.Cannoscale.Name Then
                    pDb.Cannoscale = pAnnoScale
                End If
                Dim ACObj As DBObject = Tract.GetObject(ObjID, OpenMode.ForRead)
                Dim tObjDetail As String = ACObj.GetType.Name
                If tObjDetail = GetType(BlockReference).Name Then
                    Dim tBlRef As BlockReference = CType(ACObj, BlockReference)
                    pInsPnt = tBlRef.Position
                    pRotation = tBlRef.Rotation
                    pScale = tBlRef.ScaleFactors
                Else
                    'noch nicht programmiert
                End If
                If pDb.Cannoscale.Name <> currentAnnoScale.Name Then
                    pDb.Cannoscale = currentAnnoScale
                End If
            End Sub

            ''' <summary>
            ''' Switches the current annotation scale to this one, then opens the object for write
            ''' only if a requested value differs from the snapshot; positions within 0.0001 of each
            ''' other count as equal. The previous current scale is restored afterwards, and a
            ''' failed write returns False.
            ''' </summary>
            Friend Function setNewValues(ByRef Tract As Transaction, ByRef NewInsPnt As Point3d, _
                                         ByVal UseNewInsPnt As Boolean, _
                                         ByRef NewScale As Scale3d, _
                                         ByVal UseNewScale As Boolean, _
                                         ByVal NewRot As Double, _
                                         ByVal UseNewRot As Boolean) As Boolean
                setNewValues = True
                Dim pDb As Database = pObjID.Database
                Dim currentAnnoScale As AnnotationScale = pDb.Cannoscale
                pDb.Cannoscale = Me.pAnnoScale

                If (UseNewInsPnt AndAlso pInsPnt.DistanceTo(NewInsPnt) > 0.0001) OrElse _
                   (UseNewScale AndAlso pScale <> NewScale) OrElse _
                   (UseNewRot AndAlso pRotation <> NewRot) Then

                    Try
                        Dim ACObj As DBObject = Tract.GetObject(Me.pObjID, OpenMode.ForWrite)
                        Dim tObjDetail As String = ACObj.GetType.Name
                        If tObjDetail = GetType(BlockReference).Name Then
                            Dim tBlRef As BlockReference = CType(ACObj, BlockReference)

                            If UseNewInsPnt = True AndAlso pInsPnt.DistanceTo(NewInsPnt) > 0.0001 Then
                                ' The shift vector is taken from the old position before it is
                                ' overwritten, and each non-erased attribute moves by the same
                                ' vector. Example: moving from (10,0,0) to (12,3,0) gives (2,3,0),
                                ' so an attribute at (11,1,0) goes to (13,4,0).
                                Dim tVerschiebVector As Vector3d = tBlRef.Position.GetVectorTo(NewInsPnt)
                                tBlRef.Position = NewInsPnt
                                If Not tBlRef.AttributeCollection Is Nothing AndAlso tBlRef.AttributeCollection.Count > 0 Then
                                    For Each AttRefId As ObjectId In tBlRef.AttributeCollection
                                        If AttRefId.IsValid = True AndAlso AttRefId.IsErased = False Then
                                            Dim tAttr As AttributeReference = CType(Tract.GetObject(AttRefId, OpenMode.ForWrite), AttributeReference)
                                            Dim tAttrPos As Point3d = getTextPositionPoint(tAttr)
                                            setPositionPoint(tAttr, tAttrPos + tVerschiebVector)
                                        End If
                                    Next
                                End If
                            End If

                            If UseNewScale = True AndAlso pScale <> NewScale Then
                                tBlRef.ScaleFactors = NewScale
                            End If

                            If UseNewRot = True AndAlso pRotation <> NewRot Then
                                tBlRef.Rotation = NewRot
                            End If
                        Else
                            'noch nicht programmiert
                        End If
                    Catch ex As Exception
                        setNewValues = False
                    End Try
                End If

                If pDb.Cannoscale.Name <> currentAnnoScale.Name Then
                    pDb.Cannoscale = currentAnnoScale
                End If
            End Function

            ''' <summary>
            ''' Upper-cased, trimmed scale name, used as the dictionary key by the owning class.
            ''' </summary>
            Friend ReadOnly Property Key() As String
                Get
                    Return pKey.Trim.ToUpper
                End Get
            End Property
        End Class

    End Class

End Class
