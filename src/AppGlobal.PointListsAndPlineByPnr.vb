' Works on the height and point-number blocks of the active BricsCAD drawing. Each routine gets a
' selection for the configured block names, wraps every entity in an HMapObjects.HMapBlock and
' uses only those whose cached data loads inside a transaction. The shared lookup is a SortedList
' keyed "TORTERIOKey_" plus PNrSortStr, so walking it visits points in point-number order.
' Zooming, finding duplicates and polyline drawing all build on that list. Write paths lock the
' document, dispose the transaction before the lock, and keep changes only after a commit.
Imports System.Runtime.InteropServices
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTypeDescriptor
Imports TORTERIO.TORTERIOStringLib
Imports Bricscad.Runtime
Imports Teigha.Runtime

Partial Public Class AppGlobal

    ''' <summary>
    ''' Sets the HOEHE_Visible property on every height block whose HOEHE value is zero, so zero
    ''' heights can be hidden (True) or shown again (False).
    ''' </summary>
    Private Shared Sub setPointsHeightVisible(TurnOffZeroHeights As Boolean)
        ' A block-name string of two characters or fewer is treated as having no names configured,
        ' and nothing happens.
        If BlockNames_HOEHE.Length <= 2 Then Exit Sub
        Dim AcDoc As Bricscad.ApplicationServices.Document = AcadDocHandler.AcadDoc
        Dim hoeheSel As Bricscad.EditorInput.SelectionSet = Nothing
        ' Only the entity ids of this selection are used, and nothing more is done when it is
        ' Nothing or empty.
        hoeheSel = getSelectionSet_ByBlockNames(AcDoc.Editor, BlockNames_HOEHE, Nothing, True, False, Nothing)
        If hoeheSel Is Nothing Then Exit Sub
        If hoeheSel.GetObjectIds.Length < 1 Then Exit Sub
        Dim acDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim TrAct As Teigha.DatabaseServices.Transaction = Nothing
        Dim TrCommit As Boolean = False
        Try
            ' The document is locked before the transaction starts because block data is written
            ' back through this transaction.
            acDocLock = AcDoc.LockDocument
            TrAct = AcDoc.Database.TransactionManager.StartTransaction
            For Each ObjID As Teigha.DatabaseServices.ObjectId In hoeheSel.GetObjectIds
                Dim HMapBlk As New HMapObjects.HMapBlock(ObjID)
                ' Blocks whose cached data cannot be read inside the transaction are skipped.
                If HMapBlk IsNot Nothing AndAlso HMapBlk.getCacheData(TrAct) Then
                    Try
                        ' Val reads only the leading number of the attribute text, so text that
                        ' does not start with a number counts as 0. "0.0004" is changed, while
                        ' "0.002" is left alone.
                        If Math.Abs(Val(HMapBlk("HOEHE"))) < 0.001 Then
                            HMapBlk("HOEHE_Visible") = Not TurnOffZeroHeights
                            ' Errors on a single block are swallowed, so one faulty block does not
                            ' stop the others from being updated.
                            HMapBlk.saveCacheData(TrAct, False)
                        End If
                    Catch ex As Exception

                    End Try
                End If
            Next
            ' Changes are kept only if every block was processed without an outer exception.
            ' Otherwise disposing the uncommitted transaction discards them.
            TrAct.Commit()
            TrCommit = True
        Catch ex As Exception
        Finally
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If acDocLock IsNot Nothing Then
                acDocLock.Dispose()
                acDocLock = Nothing
            End If
            ' The screen is refreshed only after a successful commit, once the lock has been
            ' released.
            If TrCommit = True Then AcDoc.Editor.UpdateScreen()
        End Try
    End Sub
    ''' <summary>
    ''' Returns all point blocks with a point number, sorted by their sort string. It returns
    ''' Nothing when no names are configured or nothing is selected, and an empty list if no block
    ''' qualifies.
    ''' </summary>
    Friend Shared Function getHMapPointsAsList(SendErrMsgs As Boolean) As SortedList(Of String, HMapObjects.HMapBlock)
        getHMapPointsAsList = Nothing
        Dim acDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim TrAct As Teigha.DatabaseServices.Transaction = Nothing
        ' Early exits jump to exitFunc, so the function result stays Nothing.
        If BlockNames_PNR.Length <= 2 Then GoTo exitFunc
        Dim PntSel As Bricscad.EditorInput.SelectionSet = Nothing
        PntSel = getSelectionSet_ByBlockNames(AcadDocHandler.AcadDocED, BlockNames_PNR, Nothing, True, False, Nothing)
        If PntSel Is Nothing Then GoTo exitFunc
        If PntSel.GetObjectIds.Length < 1 Then GoTo exitFunc
        Dim retSortList As New SortedList(Of String, HMapObjects.HMapBlock)
        ' Collects the point numbers that occur at different positions. New numbers are put in
        ' front, so the list always ends with the starting comma.
        Dim doubelePnrList As String = ","
        ' Set when a selected block has no point number, and reported later as points without a
        ' number.
        Dim hasAnyPNR As Boolean = False
        Try
            ' This transaction only reads cached block data. It is never committed and is disposed
            ' in Finally.
            TrAct = AcadDocHandler.AcadDocDB.TransactionManager.StartTransaction
            For Each ObjID As Teigha.DatabaseServices.ObjectId In PntSel.GetObjectIds
                Dim HMapBlockObj As New HMapObjects.HMapBlock(ObjID)
                If HMapBlockObj IsNot Nothing AndAlso HMapBlockObj.getCacheData(TrAct) Then
                    If String.IsNullOrEmpty(HMapBlockObj.PNrFull) = False Then
                        ' Only the first block for each sort key goes into the list, and later
                        ' blocks with the same key are checked against it.
                        If retSortList.ContainsKey("TORTERIOKey_" & HMapBlockObj.PNrSortStr) Then
                            'Punktnummer bereits vorhanen
                            Dim PntV1 As HMapObjects.HMapBlock = retSortList.Item("TORTERIOKey_" & HMapBlockObj.PNrSortStr)
                            ' Two blocks count as the same point when X, Y and Z each differ by
                            ' less than 0.00001. Otherwise the number is recorded once. For
                            ' example, numbers 12 and then 15 give "15,12,,".
                            If Math.Abs(PntV1.PntX - HMapBlockObj.PntX) < 0.00001 AndAlso
                               Math.Abs(PntV1.PntY - HMapBlockObj.PntY) < 0.00001 AndAlso
                               Math.Abs(PntV1.PntZ - HMapBlockObj.PntZ) < 0.00001 Then
                                'Punkte stimmen überein
                            Else
                                'Punktnummer bereits vorhanen
                                If ("," & doubelePnrList).IndexOf("," & HMapBlockObj.PNrFull & ",") < 0 Then doubelePnrList = HMapBlockObj.PNrFull & "," & doubelePnrList
                            End If
                        Else
                            retSortList.Add("TORTERIOKey_" & HMapBlockObj.PNrSortStr, HMapBlockObj)
                        End If
                    Else
                        ' Blocks without a point number are left out of the list.
                        hasAnyPNR = True
                    End If
                Else
                    'Fehler kein CacheData
                End If
            Next
        Catch ex As Exception
        Finally
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
        End Try

        If SendErrMsgs = True Then
            ' After removing commas, any text left means at least one duplicate number was
            ' recorded.
            If doubelePnrList.Replace(",", "").Trim.Length > 0 Then
                ' Trailing commas are removed, so "15,12,," becomes "15,12" before it is shown.
                Do While doubelePnrList.EndsWith(",") = True
                    doubelePnrList = doubelePnrList.Substring(0, doubelePnrList.Length - 1)
                Loop
                MsgBox("Doppelte Punktnummern vorhanden" & vbCrLf & vbCrLf & doubelePnrList.Replace(",,", ","))
            End If
            If hasAnyPNR = True Then MsgBox("Punkte ohne Punktnummer existieren")
        End If
        ' The list is returned even when duplicates were found. The earliest block for a
        ' duplicated number stands for it.
        getHMapPointsAsList = retSortList

        ' On the normal path the jump skips exitFunc and goes to the release code in finally1.
        GoTo finally1
exitFunc:
        Exit Function
finally1:
        If TrAct IsNot Nothing Then
            TrAct.Dispose()
            TrAct = Nothing
        End If
        If acDocLock IsNot Nothing Then
            acDocLock.Dispose()
            acDocLock = Nothing
        End If
    End Function
    ''' <summary>
    ''' Returns every point block whose sort key occurs more than once, or Nothing when there are
    ''' none. It uses the caller's transaction and neither commits nor disposes it.
    ''' </summary>
    Friend Shared Function getHMapPointsAsList_PnrDoubles(ByRef TrAct As Teigha.DatabaseServices.Transaction) As List(Of HMapObjects.HMapBlock)
        Dim retList As New List(Of HMapObjects.HMapBlock)
        If BlockNames_PNR.Length <= 2 Then GoTo exitFunc
        Dim PntSel As Bricscad.EditorInput.SelectionSet = Nothing
        PntSel = getSelectionSet_ByBlockNames(AcadDocHandler.AcadDocED, BlockNames_PNR, "*", True, False, Nothing)
        If PntSel Is Nothing Then GoTo exitFunc
        If PntSel.GetObjectIds.Length < 1 Then GoTo exitFunc
        Dim pntList As New SortedList(Of String, HMapObjects.HMapBlock)
        Try

            For Each ObjID As Teigha.DatabaseServices.ObjectId In PntSel.GetObjectIds
                Dim HMapBlockObj As New HMapObjects.HMapBlock(ObjID)
                ' Blocks without loadable cached data or without a point number are ignored.
                If HMapBlockObj IsNot Nothing AndAlso HMapBlockObj.getCacheData(TrAct) Then
                    If String.IsNullOrEmpty(HMapBlockObj.PNrFull) = False Then
                        ' When a key repeats, both the repeating block and the first block stored
                        ' under that key are added. For points A, B, C all numbered 1, the result
                        ' is B, A, C.
                        If pntList.ContainsKey("TORTERIOKey_" & HMapBlockObj.PNrSortStr) Then
                            retList.Add(HMapBlockObj)
                            'Punktnummer bereits vorhanen
                            Dim PntV2 As HMapObjects.HMapBlock = pntList.Item("TORTERIOKey_" & HMapBlockObj.PNrSortStr)
                            ' The Contains check keeps the first block from being added again on
                            ' the third or later repeat.
                            If retList.Contains(PntV2) = False Then retList.Add(PntV2)
                        Else
                            pntList.Add("TORTERIOKey_" & HMapBlockObj.PNrSortStr, HMapBlockObj)
                        End If
                    Else
                    End If
                Else
                    'Fehler kein CacheData
                End If
            Next
        Catch ex As Exception
            ' Errors are sent to the messaging system instead of being thrown. Blocks collected so
            ' far are still returned.
            TORTERIOMessaging.MessageAdd2("Fehler bei Auswertung doppelte Punktnummern", ex, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
        End Try
exitFunc:
        ' An empty result becomes Nothing, so callers see Nothing both when there is no selection
        ' and when there are no duplicates.
        If retList IsNot Nothing AndAlso retList.Count = 0 Then retList = Nothing
        Return retList
    End Function

    ''' <summary>
    ''' Zooms to the point with the given number and highlights it or makes it the implied
    ''' selection. The function always returns True, and failures are reported by message boxes.
    ''' </summary>
    Friend Shared Function zoomToPoint(PntNrString As String, Optional setImplied As Boolean = False, Optional ZoomFactor As Double = 1) As Boolean
        zoomToPoint = True
        Dim PntList As SortedList(Of String, HMapObjects.HMapBlock) = getHMapPointsAsList(False)
        If PntList IsNot Nothing AndAlso PntList.Count > 0 Then
            ' The typed number goes through the same PnrToSortStr conversion as the list keys, so
            ' matching uses the normalized form.
            Dim SortStrg As String = HMapObjects.HMapBlock.PnrToSortStr(PntNrString)
            If PntList.ContainsKey("TORTERIOKey_" & SortStrg) Then
                Dim PntObject As HMapObjects.HMapBlock = PntList.Item("TORTERIOKey_" & SortStrg)
                Dim PntSel() As Double = {PntObject.PntX, PntObject.PntY, PntObject.PntZ}
                ' The window reaches ZoomFactor times 10 drawing units on each side. With factor 1
                ' at (100,200), it runs from (90,190) to (110,210).
                Dim DeltaPnt As Double = ZoomFactor * 10
                Dim ZoomPnt1() As Double = {PntObject.PntX - DeltaPnt, PntObject.PntY - DeltaPnt, 0}
                Dim ZoomPnt2() As Double = {PntObject.PntX + DeltaPnt, PntObject.PntY + DeltaPnt, 0}
                AcadDocHandler.AcadAppCOM.ZoomWindow(ZoomPnt1, ZoomPnt2)
                ' By default the entity is highlighted through its COM object, found by its handle
                ' in hex. With setImplied it becomes the editor's implied selection instead.
                If setImplied = False Then
                    'Punkt anwählen
                    AcadDocHandler.AcadDocCOM.HandleToObject(Hex(PntObject.ObjID.Handle.Value)).highlight(True)
                Else
                    'über SetImplied
                    AcadDocHandler.AcadDocED.SetImpliedSelection(New Teigha.DatabaseServices.ObjectId() {PntObject.ObjID})
                End If
            Else
                MsgBox("Punkt '" & PntNrString & "' in der Zeichnung nicht gefunden")
            End If
        Else
            MsgBox("Keine HMapPunkte (mit Punktnummernattribut) in Zeichnung gefunden")
        End If

    End Function

    ''' <summary>
    ''' Returns the point blocks that have no point number, using the same selection and early exits
    ''' as getHMapPointsAsList.
    ''' </summary>
    Friend Shared Function getHMapPointsWithoutPNR(SendErrMsgs As Boolean) As List(Of HMapObjects.HMapBlock)
        getHMapPointsWithoutPNR = Nothing
        Dim acDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim TrAct As Teigha.DatabaseServices.Transaction = Nothing
        If BlockNames_PNR.Length <= 2 Then GoTo exitFunc
        Dim PntSel As Bricscad.EditorInput.SelectionSet = Nothing
        PntSel = getSelectionSet_ByBlockNames(AcadDocHandler.AcadDocED, BlockNames_PNR, Nothing, True, False, Nothing)
        If PntSel Is Nothing Then GoTo exitFunc
        If PntSel.GetObjectIds.Length < 1 Then GoTo exitFunc
        Dim retList As New List(Of HMapObjects.HMapBlock)
        Try
            TrAct = AcadDocHandler.AcadDocDB.TransactionManager.StartTransaction
            For Each ObjID As Teigha.DatabaseServices.ObjectId In PntSel.GetObjectIds
                Dim HMapBlockObj As New HMapObjects.HMapBlock(ObjID)
                If HMapBlockObj IsNot Nothing AndAlso HMapBlockObj.getCacheData(TrAct) Then
                    ' Blocks whose cached data cannot be read are left out entirely, even if they
                    ' have no number.
                    If String.IsNullOrEmpty(HMapBlockObj.PNrFull) = True Then retList.Add(HMapBlockObj)
                End If
            Next
        Catch ex As Exception
        Finally
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
        End Try

        ' The message is shown only on request and only when the list is empty. The list itself is
        ' still returned.
        If SendErrMsgs = True Then
            If retList.Count = 0 Then MsgBox("Keine Punkte mit leeren Punktnummern vorhanden")
        End If
        getHMapPointsWithoutPNR = retList

        GoTo finally1
exitFunc:
        Exit Function
finally1:
        If TrAct IsNot Nothing Then
            TrAct.Dispose()
            TrAct = Nothing
        End If
        If acDocLock IsNot Nothing Then
            acDocLock.Dispose()
            acDocLock = Nothing
        End If
    End Function

    ''' <summary>
    ''' Zooms to the first point block without a number and highlights it. The function always
    ''' returns True.
    ''' </summary>
    Friend Shared Function zoomToPoint_NoPNR() As Boolean
        zoomToPoint_NoPNR = True
        Dim nopntList As List(Of HMapObjects.HMapBlock) = getHMapPointsWithoutPNR(False)
        If nopntList IsNot Nothing AndAlso nopntList.Count > 0 Then
            ' Only the first entry, in selection order, is shown, so repeated calls return to the
            ' same point until it gets a number.
            Dim PntObject As HMapObjects.HMapBlock = nopntList(0)
            Dim PntSel() As Double = {PntObject.PntX, PntObject.PntY, PntObject.PntZ}
            ' A fixed half-width of 15 drawing units is used. A point at (0,0) gives the window
            ' (-15,-15) to (15,15).
            Dim ZoomPnt1() As Double = {PntObject.PntX - 15, PntObject.PntY - 15, 0}
            Dim ZoomPnt2() As Double = {PntObject.PntX + 15, PntObject.PntY + 15, 0}
            AcadDocHandler.AcadAppCOM.ZoomWindow(ZoomPnt1, ZoomPnt2)
            AcadDocHandler.AcadDocCOM.HandleToObject(Hex(PntObject.ObjID.Handle.Value)).highlight(True)
        Else
            MsgBox("Keine Punkte mit leeren Punktnummern vorhanden")
        End If

    End Function

    ''' <summary>
    ''' The 2D and 3D commands differ only in the Draw3D flag passed to drawPlineByPNr.
    ''' </summary>
    Public Shared Sub drawPLineByPNr2D()
        drawPlineByPNr(AcadDocHandler.AcadDoc, False)
    End Sub
    Public Shared Sub drawPLineByPNr3D()
        drawPlineByPNr(AcadDocHandler.AcadDoc, True)
    End Sub
    ''' <summary>
    ''' Draws polylines either through point numbers entered at the prompt or, on an empty first
    ''' answer, through line codes. The sorted list from getHMapPointsAsList gives both positions
    ''' and order.
    ''' </summary>
    Private Shared Sub drawPlineByPNr(ByRef AcadDoc As Bricscad.ApplicationServices.Document, Draw3D As Boolean)
        Dim acDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim TrAct As Teigha.DatabaseServices.Transaction = Nothing
        ' Passing True shows the duplicate and missing-number warnings before drawing starts.
        Dim PntList As SortedList(Of String, HMapObjects.HMapBlock) = getHMapPointsAsList(True)
        If PntList Is Nothing OrElse PntList.Count <= 0 Then Exit Sub
        ' True means each entered number adds only that point. False means every point between the
        ' previous and the entered number is added.
        Dim FortlaufendeLinie As Boolean = True
        acDocLock = AcadDocHandler.AcadDoc.LockDocument
        Dim CoordArray2D() As Double = Nothing
        Dim Pline3DCOM As BricscadDb.Acad3DPolyline = Nothing
        Dim FromPntObj As HMapObjects.HMapBlock
        FromPntObj = Nothing
        Try
            'Prompten von Punktnummer
            Dim opts As New Bricscad.EditorInput.PromptStringOptions(vbCr & Space(79) & vbCr & "von Punktnummer (ENTER fuer Verbindung ueber LCode): ")
            Dim pr As Bricscad.EditorInput.PromptResult = AcadDocHandler.AcadDocED.GetString(opts)
            ' Cancel ends the command. An empty answer switches to line-code mode in the ElseIf
            ' branch.
            If pr.Status <> Bricscad.EditorInput.PromptStatus.Cancel AndAlso
               pr.StringResult IsNot Nothing AndAlso
               pr.StringResult.Trim.Length > 0 Then
                ' The loop runs until the user cancels or gives an empty answer at one of the
                ' keyword prompts.
                Do While pr.Status <> Bricscad.EditorInput.PromptStatus.Cancel AndAlso
                         pr.StringResult IsNot Nothing AndAlso
                         pr.StringResult.Trim.Length > 0
                    ' The keywords flip the mode and jump straight to the next prompt without
                    ' adding a point.
                    Select Case pr.StringResult
                        Case "Fortlaufend", "Einzelpunkt"
                            FortlaufendeLinie = Not FortlaufendeLinie
                            GoTo gotoPrompt
                    End Select
                    ' The number is trimmed before conversion, so surrounding spaces do not stop a
                    ' match.
                    Dim FromPnr As String = pr.StringResult.Trim
                    Dim FromPntSort As String = HMapObjects.HMapBlock.PnrToSortStr(FromPnr)
                    If PntList.ContainsKey("TORTERIOKey_" & FromPntSort) Then
                        Dim FromPntHMap As HMapObjects.HMapBlock = PntList.Item("TORTERIOKey_" & FromPntSort)
                        Dim FromPnt() As Double = {FromPntHMap.PntX, FromPntHMap.PntY, FromPntHMap.PntZ}
                        If FortlaufendeLinie = True Then
                            drawPlineByPNr_PLineAddVertex(AcadDocHandler.AcadDocCOM, Pline3DCOM, CoordArray2D, FromPnt)
                        Else
                            ' In range mode the first accepted number has no predecessor, so it is
                            ' added as a single point.
                            If FromPntObj Is Nothing Then
                                'erster Punkt --> 1. Punkt in Collection
                                drawPlineByPNr_PLineAddVertex(AcadDocHandler.AcadDocCOM, Pline3DCOM, CoordArray2D, FromPnt)
                            Else
                                ' The range starts one entry after the previous point and ends at
                                ' the entered point, both counted in sorted-list order.
                                Dim StartIdx As Integer = PntList.IndexOfKey("TORTERIOKey_" & FromPntObj.PNrSortStr) + 1
                                Dim EndIdx As Integer = PntList.IndexOfKey("TORTERIOKey_" & FromPntHMap.PNrSortStr)
                                ' If the entered number does not come after the previous one,
                                ' nothing is added, but the entered point still becomes the new
                                ' start.
                                If EndIdx >= StartIdx Then
                                    'ab hier inclusive Punkten in die Collection aufnehmen
                                    Dim CoordList(0 To ((EndIdx + 1) - StartIdx) * 3 - 1) As Double
                                    Dim idx As Integer = 0
                                    For Each kvp As KeyValuePair(Of String, HMapObjects.HMapBlock) In PntList
                                        Dim testPnt As HMapObjects.HMapBlock = kvp.Value
                                        ' The walk takes points whose sort string lies after the
                                        ' previous point and up to the entered point. After 5,
                                        ' entering 8 adds 6, 7 and 8 when they exist.
                                        If testPnt.PNrSortStr > FromPntObj.PNrSortStr AndAlso
                                           testPnt.PNrSortStr <= FromPntHMap.PNrSortStr Then
                                            'dazu
                                            CoordList(idx) = testPnt.PntX
                                            CoordList(idx + 1) = testPnt.PntY
                                            CoordList(idx + 2) = testPnt.PntZ
                                            idx += 3
                                        ElseIf testPnt.PNrSortStr > FromPntHMap.PNrSortStr Then
                                            ' The list is sorted, so the walk stops at the first
                                            ' point beyond the target.
                                            Exit For
                                        End If
                                    Next
                                    ' The whole range is added in one call, as consecutive X, Y, Z
                                    ' triples.
                                    drawPlineByPNr_PLineAddVertex(AcadDocHandler.AcadDocCOM, Pline3DCOM, CoordArray2D, CoordList)
                                End If
                            End If
                        End If
                        ' The accepted point becomes the start of the next range and switches the
                        ' prompts to the follow-up wording.
                        FromPntObj = FromPntHMap
                    Else
                        ' An unknown number is reported and leaves the previous start point
                        ' unchanged.
                        AcSendMessage("Punktnummer '" & FromPnr & "' nicht gültig", True, False, True)
                    End If
' Keyword toggles land here, so the prompt shown reflects the mode just chosen.
gotoPrompt:
                    Dim optsKey As Bricscad.EditorInput.PromptKeywordOptions = Nothing
                    ' A start point is set only after a valid number has been accepted, so this
                    ' prompt repeats until then.
                    If FromPntObj Is Nothing Then
                        'erster Durchlauf
                        optsKey = New Bricscad.EditorInput.PromptKeywordOptions(vbCr & Space(79) & vbCr & "von Punktnummer: ")
                        optsKey.AllowArbitraryInput = True
                    Else
                        If FortlaufendeLinie Then
                            optsKey = New Bricscad.EditorInput.PromptKeywordOptions(vbCr & Space(79) & vbCr & "Nächster EinzelPunkt: ")
                            optsKey.Keywords.Add("Fortlaufend")
                            optsKey.AllowArbitraryInput = True
                        Else
                            optsKey = New Bricscad.EditorInput.PromptKeywordOptions(vbCr & Space(79) & vbCr & "fortlaufend bis Punkt: ")
                            optsKey.Keywords.Add("Einzelpunkt")
                            optsKey.AllowArbitraryInput = True
                        End If
                    End If
                    ' With arbitrary input allowed, typed point numbers come back in StringResult
                    ' and are handled by the next loop pass.
                    pr = AcadDocHandler.AcadDocED.GetKeywords(optsKey)
                Loop
            ElseIf pr.Status <> Bricscad.EditorInput.PromptStatus.Cancel AndAlso
                   pr.StringResult IsNot Nothing AndAlso
                   pr.StringResult.Trim.Length = 0 Then
                'Pline bauen
                Dim PrevPnt As New Teigha.Geometry.Point3d
                ' Holds one Point3dCollection for each run of connected points.
                Dim LineColl As New Microsoft.VisualBasic.Collection
                Dim ActLine As Teigha.Geometry.Point3dCollection = Nothing
                ' Walks the points in number order and joins each point to the one before it when
                ' its own line code is "-".
                For Idx As Integer = 0 To PntList.Count - 1 Step 1
                    Dim pnt1 As HMapObjects.HMapBlock = PntList.Values(Idx)
                    Dim akt As New Teigha.Geometry.Point3d(pnt1.PntX, pnt1.PntY, pnt1.PntZ)
                    ' The first point has no predecessor, so its line code is never read.
                    If Idx >= 1 Then
                        Dim Lcode As String = ""
                        Try
                            ' A missing or empty LCODE attribute falls back to LCodeInternal, and
                            ' so does an exception. If that also fails, the code is empty and the
                            ' run ends.
                            If pnt1("LCODE") Is Nothing OrElse pnt1("LCODE").ToString = "" Then
                                Lcode = pnt1.LCodeInternal.ToString
                            ElseIf pnt1("LCODE") IsNot Nothing Then
                                Lcode = pnt1("LCODE").ToString
                            End If
                        Catch ex As Exception
                            Try
                                Lcode = pnt1.LCodeInternal.ToString
                            Catch ex1 As Exception
                                Lcode = ""
                            End Try
                        End Try
                        ' For codes x, -, -, x, - on points 1 to 5, the runs are [1,2,3] and
                        ' [4,5].
                        If Lcode = "-" Then
                            If ActLine Is Nothing Then ActLine = New Teigha.Geometry.Point3dCollection
                            ' Positions already in the run are not added twice, so the previous
                            ' point that linked the last pair is not repeated.
                            If ActLine.Contains(PrevPnt) = False Then ActLine.Add(PrevPnt)
                            If ActLine.Contains(akt) = False Then ActLine.Add(akt)
                        Else
                            ' Any other code closes the current run, and the next "-" starts a new
                            ' one.
                            If ActLine IsNot Nothing Then
                                LineColl.Add(ActLine)
                                ActLine = Nothing
                            End If
                        End If
                    End If
                    PrevPnt = akt
                Next
                ' A run still open after the last point is kept as well.
                If ActLine IsNot Nothing Then
                    LineColl.Add(ActLine)
                    ActLine = Nothing
                End If
                Try
                    If LineColl IsNot Nothing AndAlso LineColl.Count > 0 Then
                        'einzelne Linien zeichnen
                        TrAct = AcadDocHandler.AcadDocDB.TransactionManager.StartTransaction
                        ' Model space is opened for write once, and all runs are appended in the
                        ' same transaction.
                        Dim msR2 As Teigha.DatabaseServices.BlockTableRecord = getModelSpace(TrAct, AcadDocHandler.AcadDocDB, Teigha.DatabaseServices.OpenMode.ForWrite)
                        For Each CoorList As Teigha.Geometry.Point3dCollection In LineColl
                            Dim plEnt As Teigha.DatabaseServices.Entity = Nothing
                            ' In 3D mode each run becomes an open simple Polyline3d. Otherwise X
                            ' and Y go into a lightweight polyline with no bulge or width.
                            If Draw3D Then
                                plEnt = New Teigha.DatabaseServices.Polyline3d(Teigha.DatabaseServices.Poly3dType.SimplePoly, CoorList, False)
                            Else
                                Dim pline As New Teigha.DatabaseServices.Polyline
                                For Each pnt As Teigha.Geometry.Point3d In CoorList
                                    pline.AddVertexAt(pline.NumberOfVertices, New Teigha.Geometry.Point2d(pnt.X, pnt.Y), 0, 0, 0)
                                Next
                                plEnt = pline
                            End If
                            msR2.AppendEntity(plEnt)
                            TrAct.AddNewlyCreatedDBObject(plEnt, True)
                        Next
                        ' The commit covers all runs together. An exception in any of them
                        ' discards every new polyline.
                        TrAct.Commit()
                    Else
                        ' This is also reported when the list holds points but none has line code
                        ' "-".
                        AcSendMessage(vbCrLf & "Keine Punkte mit LinienCode '-' vorhanden", True, False, True)
                    End If
                Catch ex As Exception
                Finally
                    If TrAct IsNot Nothing Then
                        TrAct.Dispose()
                        TrAct = Nothing
                    End If
                End Try
            End If
        Catch ex As Exception
        Finally
            'Polyline löschen
            If Draw3D = False AndAlso Pline3DCOM IsNot Nothing Then
                ' Runs in Finally, so in 2D mode the preview is also converted after a cancel or
                ' an error.
                Try
                    TrAct = AcadDocHandler.AcadDocDB.TransactionManager.StartTransaction
                    Dim msR2 As Teigha.DatabaseServices.BlockTableRecord = getModelSpace(TrAct, AcadDocHandler.AcadDocDB, Teigha.DatabaseServices.OpenMode.ForWrite)
                    Dim plEnt As New Teigha.DatabaseServices.Polyline
                    ' Each X, Y, Z triple gives one vertex. Nine stored values give three
                    ' vertices, and Z is dropped.
                    For i As Integer = 0 To CInt((CoordArray2D.GetUpperBound(0) + 1) / 3) - 1 Step 1
                        plEnt.AddVertexAt(plEnt.NumberOfVertices, New Teigha.Geometry.Point2d(CoordArray2D(i * 3), CoordArray2D(i * 3 + 1)), 0, 0, 0)
                    Next
                    ' The 2D polyline is added before the COM 3D preview is erased, both in one
                    ' transaction. In 3D mode the preview stays as the result.
                    msR2.AppendEntity(plEnt)
                    TrAct.AddNewlyCreatedDBObject(plEnt, True)

                    'LineCOM löschen
                    getObjectByHandle(TrAct, AcadDocHandler.AcadDocDB, Pline3DCOM.Handle, Teigha.DatabaseServices.OpenMode.ForWrite).Erase(True)

                    TrAct.Commit()
                Catch ex As Exception
                Finally
                    If TrAct IsNot Nothing Then
                        TrAct.Dispose()
                        TrAct = Nothing
                    End If
                End Try
            End If
            ' The document lock taken at the start of the command is released only after all
            ' drawing transactions have finished.
            If acDocLock IsNot Nothing Then
                acDocLock.Dispose()
                acDocLock = Nothing
            End If

            ' Called last, even after errors, to end the command interaction.
            AcSendCommandPrompt()
        End Try
    End Sub

    ''' <summary>
    ''' Appends coordinates to the flat X, Y, Z array and keeps a COM 3D polyline in model space in
    ''' step with it as a live preview.
    ''' </summary>
    Private Shared Sub drawPlineByPNr_PLineAddVertex(ByRef AcadDocCOM As BricscadApp.IAcadDocument, ByRef Poly3DCOM As BricscadDb.Acad3DPolyline, ByRef PLineCoords() As Double, NextPnt() As Double)
        ' The first call adopts the caller's array, so the first point is stored without copying.
        If PLineCoords Is Nothing Then
            PLineCoords = NextPnt
        Else
            Dim n1 As Integer = PLineCoords.GetUpperBound(0) + 1
            ' The array grows by exactly the number of new values. Three stored values plus three
            ' new ones give upper bound 5, and the new values are copied in at index 3.
            ReDim Preserve PLineCoords(0 To PLineCoords.GetUpperBound(0) + NextPnt.GetUpperBound(0) + 1)
            NextPnt.CopyTo(PLineCoords, n1)
        End If
        ' The preview is created only once two points exist, meaning six values or an upper bound
        ' of at least 5, because a polyline needs two vertices.
        If Poly3DCOM Is Nothing And PLineCoords.GetUpperBound(0) >= 5 Then
            Poly3DCOM = AcadDocHandler.AcadDocCOM.ModelSpace.Add3DPoly(PLineCoords)
        ElseIf Poly3DCOM IsNot Nothing Then
            ' Later calls replace the whole coordinate list of the existing preview.
            Poly3DCOM.Coordinates = PLineCoords
        End If
        ' Update redraws the preview so each added point shows at once.
        If Poly3DCOM IsNot Nothing Then Poly3DCOM.Update()
    End Sub

    ''' <summary>
    ''' Runs HMapSigBoesch.createSig inside a locked document and its own transaction.
    ''' </summary>
    Public Shared Sub createSigBoesch()
        Dim AcadDoc As Bricscad.ApplicationServices.Document = Nothing
        Dim acDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim TrAct As Teigha.DatabaseServices.Transaction = Nothing
        Try
            AcadDoc = AcadDocHandler.AcadDoc
            acDocLock = AcadDoc.LockDocument
            TrAct = AcadDoc.Database.TransactionManager.StartTransaction
            Dim x As HMapObjects.HMapSigBoesch = HMapObjects.HMapSigBoesch.createSig(TrAct, AcadDoc)
            ' Changes are kept only when createSig returns an object. Otherwise disposing the
            ' transaction discards them.
            If x IsNot Nothing Then TrAct.Commit()
        Catch ex As Exception

        Finally
            ' The transaction is disposed before the lock is released, the same order used in the
            ' other routines.
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If acDocLock IsNot Nothing Then
                acDocLock.Dispose()
                acDocLock = Nothing
            End If
            If AcadDoc IsNot Nothing Then AcadDoc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The two public commands differ only in the Boolean passed to createSigMauer.
    ''' </summary>
    Public Shared Sub createSigMauer1K()
        createSigMauer(False)
    End Sub
    Public Shared Sub createSigMauer2K()
        createSigMauer(True)
    End Sub

End Class
