' Provides the editor commands that renumber survey point blocks and that set or derive block
' heights in the active drawing. Renumbering takes a start number, optionally followed by '@' and
' a second number, from the application settings. renumPointsDetail writes that number into one
' block and stores the incremented number back into the settings, so repeated calls from
' renumPoints' single-pick, multi-select and along-curve modes give consecutive numbers. The
' height commands move height blocks to the Z of their HOEHE attribute or back to zero, lift any
' block to the value of a user-named attribute, or interpolate a HOEHE value for picked target
' blocks from a set of base points. The commands lock the document and do their edits inside
' transactions that are disposed in Finally blocks. Problems are reported through
' TORTERIOMessaging or the command line.
Imports HMapVerkDB
Imports HMapVerkDB.VerkDBDesc
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Imports TORTERIO.TORTERIOTools
Imports TORTERIO.HMapObjects
Imports TORTERIO.TORTERIOAcadConn

Imports WinApp = System.Windows.Forms.Application
Imports System.Windows.Forms


Partial Public Class AppGlobal

#Region "Renumber"

            ''' <summary>
            ''' Interactive renumbering command. It asks how the points are to be chosen and then
            ''' calls renumPointsDetail once per block. The order of these calls decides which block
            ''' gets which number, because each call takes the next number from the settings.
            ''' </summary>
            Public Shared Sub renumPoints()

                Dim doc As Document = AcadDocHandler.AcadDoc
                Dim selRes As PromptResult
                Dim promptKeys As PromptKeywordOptions

                Try

                ' The text box is only checked for being non-empty here. The number actually
                ' written comes from My.Settings.AppForm_Point_VorgabePNR, which renumPointsDetail
                ' reads.
                If Not (HMapMainUI.TXT_Point_VorgabePNr.Text Is Nothing) AndAlso HMapMainUI.TXT_Point_VorgabePNr.Text.Trim.Length > 0 Then

                    ' AllowArbitraryInput is False, so the user can only answer with one of the
                    ' listed keywords or cancel. A cancel leaves Status other than OK, and then
                    ' nothing happens.
                    promptKeys = New Bricscad.EditorInput.PromptKeywordOptions("Selektion")

                    promptKeys.Keywords.Add("Einzel")
                    promptKeys.Keywords.Add("Mehrfach")
                    promptKeys.Keywords.Add("Polylinie entlang")
                    promptKeys.AllowArbitraryInput = False
                    promptKeys.AppendKeywordsToMessage = True

                    selRes = doc.Editor.GetKeywords(promptKeys)

                    If selRes.Status = PromptStatus.OK Then
                        ' The keyword string returned by GetKeywords picks the branch. A value
                        ' that matches none of the Case labels falls through without any action or
                        ' message.
                        Select Case selRes.StringResult
                            Case "Einzel"
                                Dim DwgLock As DocumentLock = Nothing
                                Dim TrActPoint As Transaction = Nothing
                                Dim selResP As PromptEntityResult
                                Try
                                    ' One lock covers the whole pick loop, so the drawing stays
                                    ' locked until the user ends the picking.
                                    DwgLock = doc.LockDocument()
                                    ' The user keeps picking blocks one at a time. Any pick that
                                    ' does not return OK, such as Enter or Escape, leaves the
                                    ' loop.
                                    While True
                                        selResP = doc.Editor.GetEntity(vbCrLf + "Block wählen: ")
                                        If selResP.Status = PromptStatus.OK Then
                                            Try
                                                ' Each pick gets its own transaction and commit. A
                                                ' failure on one block only rolls back that block,
                                                ' and blocks renumbered before it stay changed.
                                                TrActPoint = doc.Database.TransactionManager.StartTransaction()
                                                Dim DBObj As Teigha.DatabaseServices.DBObject = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrActPoint, selResP.ObjectId, OpenMode.ForRead)
                                                ' This is an exact type comparison, so an object
                                                ' whose runtime type is a subclass of BlockReference
                                                ' is reported as "kein Block".
                                                If DBObj.GetType.Equals(GetType(Teigha.DatabaseServices.BlockReference)) Then
                                                    Dim blkName As String = TORTERIOAcadConn.TORTERIOAcTools.getBlockName(TrActPoint, DirectCast(DBObj, Teigha.DatabaseServices.BlockReference), True)
                                                    ' BlockNames_PNR is searched for the name wrapped in
                                                    ' commas and upper-cased. The list must therefore
                                                    ' hold upper-case names with a comma on each side;
                                                    ' for example, ",P1,P2," matches "p2" but not "P".
                                                    If Not (HMapSymbols.BlockNames_PNR.IndexOf("," + blkName.ToUpper + ",") < 0) Then
                                                        If Not (renumPointsDetail(TrActPoint, DBObj.ObjectId)) Then
                                                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Punkt umnumerieren",
                                                                                             "TORTERIO.HMap.AppGlobal.renumPoints")
                                                        End If
                                                    Else
                                                        TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCr & "gezeigter Block ist kein HMap-Symbol ('" & blkName & "')")
                                                    End If
                                                Else
                                                    TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCr & "gezeigtes Element war kein Block")
                                                End If
                                                ' The commit also runs when the picked object was
                                                ' rejected. In that case nothing was opened for
                                                ' write, so it changes nothing.
                                                TrActPoint.Commit()
                                            Catch ex As Exception
                                                ' NOP
                                            Finally
                                                ' An exception in this pick is swallowed, and the
                                                ' transaction is disposed here without a commit, so
                                                ' the loop moves on to the next pick.
                                                If TrActPoint IsNot Nothing Then
                                                    TrActPoint.Dispose()
                                                    TrActPoint = Nothing
                                                End If
                                            End Try
                                        Else
                                            Exit While
                                        End If
                                    End While
                                Catch ex As Exception
                                    ' NOP
                                Finally
                                    ' Guards the case where an exception left the loop before the
                                    ' inner Finally could release the transaction.
                                    If TrActPoint IsNot Nothing Then
                                        TrActPoint.Dispose()
                                        TrActPoint = Nothing
                                    End If

                                    If DwgLock IsNot Nothing Then
                                        DwgLock.Dispose()
                                        DwgLock = Nothing
                                    End If
                                End Try

                            ' Multi-select mode. The selection helper is given the PNR block name
                            ' list, which restricts the selection to point symbols, and it is
                            ' given the prompt text to show.
                            Case "Mehrfach"
                                Dim selSet As SelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(doc.Editor,
                                                                                                              HMapSymbols.BlockNames_PNR,
                                                                                                              Nothing, True, True,
                                                                                                              vbCr & "Blöcke wählen: ")

                                If Not selSet Is Nothing AndAlso selSet.GetObjectIds.Length > 0 Then

                                    Dim DwgLock As DocumentLock = Nothing
                                    Dim TrActPoint As Transaction = Nothing

                                    Try
                                        DwgLock = doc.LockDocument
                                        ' All selected blocks share one transaction. An exception
                                        ' that escapes the loop skips the commit, so no
                                        ' renumbering from this run is kept in the drawing. The
                                        ' settings counter has already been advanced by
                                        ' renumPointsDetail for every block it saved.
                                        TrActPoint = doc.Database.TransactionManager.StartTransaction

                                        ' Numbers are handed out in the order the selection set
                                        ' yields its objects, not by position in the drawing.
                                        For Each oid As SelectedObject In selSet
                                            If Not (renumPointsDetail(TrActPoint, oid.ObjectId)) Then
                                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Punkt umnumerieren",
                                                                                 "TORTERIO.HMap.AppGlobal.renumPoints")
                                            End If
                                        Next
                                        ' A block for which renumPointsDetail returns False is
                                        ' only logged. The remaining blocks are still renumbered
                                        ' and committed.
                                        TrActPoint.Commit()

                                    Catch ex As Exception
                                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Punkt-Neunumerierung",
                                                                          ex,
                                                                          TORTERIOTools.TORTERIOMessaging.MsgTypes.MsgUserError)
                                    Finally
                                        If TrActPoint IsNot Nothing Then
                                            TrActPoint.Dispose()
                                            TrActPoint = Nothing
                                        End If

                                        If DwgLock IsNot Nothing Then
                                            DwgLock.Dispose()
                                            DwgLock = Nothing
                                        End If
                                    End Try

                                End If
                            ' Along-curve mode. Point blocks are numbered in the order in which
                            ' they lie along a picked curve, so the numbering follows a survey
                            ' line.
                            Case "Polylinie"
                                ' The PNR blocks are selected here with an empty prompt. The curve
                                ' and the distance are asked for only afterwards.
                                Dim selSet As SelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(doc.Editor,
                                                                                                              HMapSymbols.BlockNames_PNR,
                                                                                                              Nothing, True, False, "")

                                If Not selSet Is Nothing AndAlso selSet.GetObjectIds.Length > 0 Then

                                    Dim DwgLock As DocumentLock = Nothing
                                    Dim TrActPoint As Transaction = Nothing

                                    Try
                                        DwgLock = doc.LockDocument
                                        TrActPoint = doc.Database.TransactionManager.StartTransaction

                                        ' The curve is picked inside the same transaction that
                                        ' later renumbers the blocks. If the user cancels,
                                        ' curveSel is Nothing and the run only commits an
                                        ' unchanged transaction.
                                        Dim curveSel As Teigha.DatabaseServices.Curve = TORTERIOAcadConn.TORTERIOAcTools.selectSingleCurve(TrActPoint, doc, "Polylinie wählen: ")

                                        If Not (curveSel Is Nothing) Then
                                            ' The curve is projected onto the XY plane (a default
                                            ' Plane) along Z, so heights of the curve and of the
                                            ' blocks do not affect distance or order.
                                            Dim curveProj As Curve = curveSel.GetProjectedCurve(New Plane, New Vector3d(0, 0, 1))

                                            Dim pdo As New Bricscad.EditorInput.PromptDistanceOptions("Max. Abstand zu Polylinie: ")
                                            pdo.AllowNegative = False
                                            pdo.AllowZero = True
                                            ' The last used maximum distance is offered as the
                                            ' default. AllowZero lets the user demand blocks lying
                                            ' exactly on the curve.
                                            pdo.DefaultValue = My.Settings.HMapPnt_Renumber_MaxDistToPoly

                                            Dim dstRes As Bricscad.EditorInput.PromptDoubleResult = doc.Editor.GetDistance(pdo)

                                            If Not dstRes Is Nothing AndAlso dstRes.Status = Bricscad.EditorInput.PromptStatus.OK Then
                                                If dstRes.Value >= 0 Then

                                                    Dim maxDistPoints As Double = dstRes.Value

                                                    ' nachschlagetabelle für abstände erzeugen
                                                    Dim listDistPnr As New SortedList(Of Double, Teigha.DatabaseServices.ObjectId)

                                                    ' A SortedList keyed by the curve parameter of each
                                                    ' block's foot point orders the blocks from the
                                                    ' start of the curve to its end.
                                                    For Each oid2 As SelectedObject In selSet

                                                        Dim bref As BlockReference = TryCast(TrActPoint.GetObject(oid2.ObjectId, OpenMode.ForRead), BlockReference)

                                                        If Not bref Is Nothing Then
                                                            ' The block position is flattened to Z=0 to match
                                                            ' the projected curve.
                                                            Dim bPoint As New Teigha.Geometry.Point3d(bref.Position.X, bref.Position.Y, 0)
                                                            ' The False argument means the curve is not
                                                            ' extended, so a block beyond an end is measured to
                                                            ' that end point.
                                                            Dim dist2Poly As Double = curveProj.GetClosestPointTo(bPoint, False).DistanceTo(bPoint)

                                                            If dist2Poly <= maxDistPoints Then
                                                                ' The parameter at the closest point grows along the
                                                                ' curve; for a polyline it lies between vertex
                                                                ' indices, e.g. 2.5 halfway along the third segment.
                                                                Dim pntVal As Double = curveProj.GetParameterAtPoint(curveProj.GetClosestPointTo(bPoint, False))

                                                                ' SortedList rejects duplicate keys, so equal
                                                                ' parameters are nudged by 0.0001 until free. Two
                                                                ' blocks at 2.5 get the keys 2.5 and 2.5001, and the
                                                                ' block added later sorts after the earlier one.
                                                                While listDistPnr.ContainsKey(pntVal)
                                                                    pntVal += 0.0001
                                                                End While

                                                                listDistPnr.Add(pntVal, bref.ObjectId)
                                                            End If
                                                        End If
                                                    Next

                                                    ' Pnr nach abständen erzeugen
                                                    For Each entDist As Teigha.DatabaseServices.ObjectId In listDistPnr.Values
                                                        ' The Values come back in ascending key order, so
                                                        ' the first number goes to the block nearest the
                                                        ' start of the curve.
                                                        If Not renumPointsDetail(TrActPoint, entDist) Then
                                                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Punkt umnumerieren",,
                                                                                             TORTERIOTools.TORTERIOMessaging.MsgTypes.MsgUserError)
                                                        End If
                                                    Next

                                                    ' The distance is written back to the settings only
                                                    ' when it differs from the stored one, which avoids
                                                    ' an unnecessary Save.
                                                    If Not (My.Settings.HMapPnt_Renumber_MaxDistToPoly = maxDistPoints) Then
                                                        My.Settings.HMapPnt_Renumber_MaxDistToPoly = maxDistPoints
                                                        My.Settings.Save()
                                                    End If

                                                End If
                                            End If

                                        End If

                                        ' The commit runs whether or not a curve and distance were
                                        ' given. Without them, nothing was opened for write.
                                        TrActPoint.Commit()

                                    Catch ex As Exception
                                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Punkt-Neunumerierung",
                                                                          ex,
                                                                          TORTERIOTools.TORTERIOMessaging.MsgTypes.MsgUserError)
                                    Finally
                                        If TrActPoint IsNot Nothing Then
                                            TrActPoint.Dispose()
                                            TrActPoint = Nothing
                                        End If

                                        If DwgLock IsNot Nothing Then
                                            DwgLock.Dispose()
                                            DwgLock = Nothing
                                        End If
                                    End Try

                                Else
                                    ' This is reached when the PNR selection was cancelled or
                                    ' found no blocks.
                                    TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Keine Vermessungpunkte gefunden")

                                End If
                        End Select
                    End If
                Else
                    ' Without a start number in the window, no prompt is shown and only this
                    ' message is logged.
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine (Start-)Punktnummer in HMap-Fenster angegeben",
                                                     "TORTERIO.HMap.AppGlobal.renumPoints")
                End If

                Catch ex As Exception
                    ' Any exception outside the per-mode handlers, such as one from the keyword
                    ' prompt, ends up here.
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Punkt-Neunumerierung",
                                                     "TORTERIO.HMap.AppGlobal.renumPoints",
                                                     ex)
                End Try
            End Sub

            ''' <summary>
            ''' Writes the current start number into one point block and advances the stored number.
            ''' Both parameters are ByRef but are not reassigned here. Changes to the block belong
            ''' to the caller's transaction and appear only when the caller commits. The settings
            ''' value is changed immediately.
            ''' </summary>
            Friend Shared Function renumPointsDetail(ByRef TrAct As Transaction, ByRef ObjID As ObjectId) As Boolean

                ' The function returns True on every path that does not throw, including when the
                ' block data cannot be read.
                renumPointsDetail = True

                Try
                    ' The setting is expected as "number" or "number@second". For example,
                    ' "105@1234" yields pnr "105" and kgnr "1234", while "105" yields kgnr "".
                    Dim vorgabePNr As String = My.Settings.AppForm_Point_VorgabePNR

                    Dim vorgabePNr_pnr As String = TORTERIOString.TORTERIO_StringPart(vorgabePNr,
                                                                            0, "@")
                    ' TORTERIO_StringPart with index -1 takes the last '@'-separated part. It is
                    ' used only when an '@' exists, so a plain number never gets a second part.
                    Dim vorgabePNr_kgnr As String = IIf(vorgabePNr.IndexOf("@") >= 0,
                                                        TORTERIOString.TORTERIO_StringPart(vorgabePNr,
                                                                                 -1, "@"),
                                                        "")
                    ' With the checkbox off, kgnr is dropped both from the block and from the
                    ' setting that is written back below.
                    If Not AppGlobal.HMapMainUI.CHK_Point_KGNrUsed.Checked Then
                        vorgabePNr_kgnr = ""
                    End If

                    ' HMapBlock wraps the block's attribute data. getCacheData must succeed before
                    ' its items can be set, and saveCacheData writes them back through the same
                    ' transaction.
                    Dim Point_DB As New HMapObjects.HMapBlock(ObjID)

                    ' If the block's data cannot be read, the block is skipped without an error
                    ' and the number is not advanced.
                    If Point_DB.getCacheData(TrAct) Then

                        ' PNR is always overwritten. KGNR is written only when the checkbox is on,
                        ' so an existing KGNR stays as it is otherwise.
                        Point_DB("PNR") = vorgabePNr_pnr
                        If AppGlobal.HMapMainUI.CHK_Point_KGNrUsed.Checked Then
                            Point_DB("KGNR") = vorgabePNr_kgnr
                        End If

                        ' The number is advanced only after a successful save. A failed save
                        ' leaves the same number for the next block.
                        If Not Point_DB.saveCacheData(TrAct) Then
                        Else
                            ' getNextPNr derives the following number. The next call of this
                            ' function picks it up from the settings, which chains the numbering
                            ' across blocks.
                            vorgabePNr_pnr = HMapSymbols.getNextPNr(vorgabePNr_pnr)
                            ' The '@' suffix is kept only when a kgnr was present and the checkbox
                            ' is on, e.g. "106@1234" after "105@1234".
                            If vorgabePNr_kgnr.Length > 0 Then
                                My.Settings.AppForm_Point_VorgabePNR = vorgabePNr_pnr & "@" & vorgabePNr_kgnr
                            Else
                                My.Settings.AppForm_Point_VorgabePNR = vorgabePNr_pnr
                            End If
                        End If
                    End If
                    renumPointsDetail = True

                Catch ex As Exception
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Punkt umnumerieren",
                                                     "TORTERIO.HMap.AppGlobal.renumPointsDetail",
                                                     ex)
                    ' Only an exception makes the callers log their own extra failure message.
                    renumPointsDetail = False
                End Try
            End Function

        ''' <summary>
        ''' Moves the selected height blocks in Z. With ZFromElev True, each block goes to the
        ''' height stored in its HOEHE attribute; with False, each block is put back to Z=0. X and Y
        ''' are taken from the block's cached data.
        ''' </summary>
        Public Shared Sub setPointsZtoHeight(Optional ZFromElev As Boolean = True)
            Dim selSet As SelectionSet

            ' The HOEHE name list carries delimiters, so a length of 2 or less is treated as no
            ' height block names being defined, and the command does nothing.
            If HMapSymbols.BlockNames_HOEHE.Length > 2 Then
                Dim doc As Document = AcadDocHandler.AcadDoc
                ' punktblöcke auswählen
                selSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(doc.Editor,
                                                                                             HMapSymbols.BlockNames_HOEHE,
                                                                                             Nothing, True, False, Nothing)
                ' The selection is filtered to height blocks and uses no custom prompt text. A
                ' cancelled or empty selection ends the command silently.
                If Not selSet Is Nothing Then
                    ' alles umkatapultieren
                    If selSet.GetObjectIds.Length > 0 Then

                        Dim DwgLock As DocumentLock = Nothing
                        Dim TrActPoint As Transaction = Nothing
                        ' hasDocChanged is set only after a successful commit, so the screen is
                        ' redrawn only when edits were kept.
                        Dim hasDocChanged As Boolean = False
                        Dim changeCounter As Integer = 0
                        Try
                            DwgLock = doc.LockDocument
                            TrActPoint = doc.Database.TransactionManager.StartTransaction

                            ' All blocks are handled in one transaction. An error in one block is
                            ' logged and the next block is still processed.
                            For Each Pnt_objId As ObjectId In selSet.GetObjectIds
                                Dim Pnt_block As New HMapObjects.HMapBlock(Pnt_objId)
                                If Not (Pnt_block Is Nothing) Then
                                    ' Blocks whose data cannot be read are skipped without a
                                    ' message.
                                    If Pnt_block.getCacheData(TrActPoint) Then
                                        Try
                                            Dim pntX As Double = Pnt_block.PntX
                                            Dim pntY As Double = Pnt_block.PntY

                                            If ZFromElev Then
                                                ' Val reads only the leading numeric part of the
                                                ' attribute. A comma decimal such as "312,45" gives
                                                ' 312, and text that does not start with a number
                                                ' gives 0.
                                                Dim pntZ As Double = Val(Pnt_block.Item("HOEHE"))
                                                ' A height of 0 is treated as "no height", so such
                                                ' blocks keep their current Z and are not counted.
                                                If Not (pntZ = 0) Then
                                                    Dim pntZposition = New Teigha.Geometry.Point3d(pntX, pntY, pntZ)

                                                    Dim bRef As Teigha.DatabaseServices.BlockReference =
                                                        TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrActPoint,
                                                                                                   Pnt_objId,
                                                                                                   OpenMode.ForWrite)
                                                    ' BlockRefMove is given the full target point, so X
                                                    ' and Y are reset to the cached PntX and PntY as
                                                    ' well.
                                                    TORTERIOAcadConn.TORTERIOAcTools.BlockRefMove(TrActPoint,
                                                                                        bRef,
                                                                                        pntZposition)
                                                    changeCounter += 1
                                                End If
                                            Else
                                                Dim bRef As Teigha.DatabaseServices.BlockReference =
                                                    TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrActPoint,
                                                                                               Pnt_objId,
                                                                                               OpenMode.ForWrite)
                                                ' Blocks already at Z=0 are left alone, so the
                                                ' counter reports only the blocks that actually
                                                ' moved.
                                                If Not (bRef.Position.Z = 0) Then
                                                    Dim pntZposition = New Teigha.Geometry.Point3d(pntX, pntY, 0)
                                                    TORTERIOAcadConn.TORTERIOAcTools.BlockRefMove(TrActPoint,
                                                                                        bRef,
                                                                                        pntZposition)
                                                    changeCounter += 1
                                                End If
                                            End If

                                        Catch ex As Exception
                                            ' Per-block failures are logged as user errors. The
                                            ' loop continues, and the blocks handled before stay
                                            ' in the transaction.
                                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Verschieben eines Höhenblocks",
                                                                              ex,
                                                                              TORTERIOTools.TORTERIOMessaging.MsgTypes.MsgUserError)
                                        End Try

                                    End If
                                End If
                            Next

                            ' An exception outside the per-block handler skips the commit and is
                            ' swallowed by the empty Catch. The count message below is still
                            ' printed.
                            TrActPoint.Commit()
                            hasDocChanged = True

                        Catch ex As Exception

                        Finally
                            If TrActPoint IsNot Nothing Then
                                TrActPoint.Dispose()
                                TrActPoint = Nothing
                            End If

                            If DwgLock IsNot Nothing Then
                                DwgLock.Dispose()
                                DwgLock = Nothing
                            End If

                            ' The redraw and the summary run in Finally, after the lock has been
                            ' released. changeCounter counts the moves made, even when they were
                            ' not committed.
                            If hasDocChanged Then
                                doc.Editor.UpdateScreen()
                            End If
                            TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Punkte auf Z=H verschoben: " & changeCounter.ToString)

                        End Try

                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Lifts any selected block to the Z given by one of its attributes. The user names the
        ''' attribute tags, and for each block the first attribute whose tag matches supplies the
        ''' height.
        ''' </summary>
        Public Shared Sub setPointsZtoHeight2()
            Dim doc As Document = AcadDocHandler.AcadDoc

            ' Attributname fuer Hoehe einlesen
            Dim attNameRes As PromptResult = doc.Editor.GetString(vbCrLf & "Attributsbezeichnungen fuer Hoehenattribut: ")
            ' An empty or cancelled answer ends the command before the document is locked.
            If attNameRes.Status = PromptStatus.OK AndAlso attNameRes.StringResult.Trim.Length > 0 Then

                ' Eingabe vorverarbeiten, keine Leerzeichen, , und ; als Trennzeichen zulassen
                Dim attNames() As String = Split(attNameRes.StringResult.Trim.Replace(",", ";"), ";")
                Dim attNameRef As String = ""
                For Each s As String In attNames
                    If s.Trim.Length > 0 Then
                        attNameRef &= ";" & s.Trim
                    End If
                Next
                ' The names are joined as ";A;B;", so a later lookup of ";TAG;" matches only whole
                ' tags. For example, "hoehe, z" becomes "hoehe; z" after the comma replacement,
                ' splits into "hoehe" and " z", and ends as ";HOEHE;Z;".
                attNameRef = attNameRef.ToUpper & ";"

                ' Auswahl der Bloecke
                Dim DwgLock As DocumentLock = doc.LockDocument
                Dim TrActPoint As Transaction = Nothing
                Dim pntCounter As Integer = 0

                ' The lock was taken above, before this selection, and is released at the end of
                ' the method. The "*" filter offers blocks of any name.
                Dim selSet As SelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(doc.Editor, "*", Nothing, True, True,
                                                                                                 vbCr & "Blöcke zum Anheben wählen: ")

                If Not (selSet Is Nothing) AndAlso selSet.GetObjectIds.Length > 0 Then

                    Try
                        ' One transaction covers all blocks. An exception in any block skips the
                        ' commit, so none of the moves from this run are kept.
                        TrActPoint = AcadDocHandler.AcadDocDB.TransactionManager.StartTransaction

                        For Each pntOID In selSet.GetObjectIds

                            Dim bRef As Teigha.DatabaseServices.BlockReference =
                                                                TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrActPoint,
                                                                                               pntOID,
                                                                                               OpenMode.ForRead)

                            ' Blocks without attributes cannot supply a height and are skipped.
                            If Not bRef.AttributeCollection Is Nothing AndAlso bRef.AttributeCollection.Count > 0 Then

                                For Each attRef As Teigha.DatabaseServices.ObjectId In bRef.AttributeCollection

                                    Dim attDef As Teigha.DatabaseServices.AttributeReference =
                                                                    TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrActPoint,
                                                                                                attRef,
                                                                                                OpenMode.ForRead)
                                    ' The comparison is case-insensitive because both the tag and
                                    ' the reference list are upper-cased.
                                    If attNameRef.Contains(";" & attDef.Tag.ToUpper & ";") Then
                                        ' Commas are replaced with dots before Val, so "312,45" is
                                        ' read as 312.45. Text that does not start with a number
                                        ' yields 0.
                                        Dim zVal As Double = Val(CType(attDef, Teigha.DatabaseServices.DBText).TextString.Trim.Replace(",", "."))

                                        ' A value of 0 is treated as "no height", and a block
                                        ' already at that Z is not moved. Neither case is counted.
                                        If Not (zVal = 0) AndAlso Not (bRef.Position.Z = zVal) Then
                                            Dim zPos As New Teigha.Geometry.Point3d(bRef.Position.X, bRef.Position.Y, zVal)

                                            ' The block is opened for read first and upgraded to
                                            ' write only when it really has to move.
                                            If Not bRef.IsWriteEnabled Then
                                                bRef = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrActPoint,
                                                                                               pntOID,
                                                                                               OpenMode.ForWrite)
                                            End If

                                            TORTERIOAcadConn.TORTERIOAcTools.BlockRefMove(TrActPoint,
                                                                                bRef,
                                                                                zPos)
                                            pntCounter += 1
                                        End If
                                        ' Only the first matching attribute is used, even when its
                                        ' value was 0, so later matching tags on the same block
                                        ' are ignored.
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        TrActPoint.Commit()

                    Catch ex As Exception
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error moving Block to Att-Z", ex)

                    Finally
                        If TrActPoint IsNot Nothing Then
                            TrActPoint.Dispose()
                            TrActPoint = Nothing
                        End If
                    End Try

                    ' pntCounter counts only the blocks that were moved, not all the blocks that
                    ' were examined.
                    TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Blöcke bearbeitet: " & pntCounter.ToString)
                Else

                    TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("keine Blöcke gewählt/verfügbar, Abbruch")
                End If

                ' The transaction has already been released in Finally when this branch ran. The
                ' lock is released here on both the selected and the empty path.
                If TrActPoint IsNot Nothing Then
                    TrActPoint.Dispose()
                    TrActPoint = Nothing
                End If

                If DwgLock IsNot Nothing Then
                    DwgLock.Dispose()
                    DwgLock = Nothing
                End If

            End If
        End Sub


        ''' <summary>
        ''' Interpolates a height for picked target blocks from a set of base height blocks. The
        ''' base coordinates are read once. The user can then pick targets repeatedly, and each
        ''' target's HOEHE attribute gets a height from a plane through exactly 3 base points or,
        ''' for any other count, an inverse-distance weighted mean.
        ''' </summary>
        Public Shared Sub interpolatePoints()
            Dim doc As Document
            Dim selSet As SelectionSet

            Try
                doc = AcadDocHandler.AcadDoc
                selSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(doc.Editor,
                                                                             HMapSymbols.BlockNames_HOEHE, Nothing, True,
                                                                             True, vbCr & "BasisPunkte für Interpolation zeigen: ")
                ' A cancelled or empty base selection ends the command without a message.
                If Not selSet Is Nothing AndAlso selSet.GetObjectIds.Length > 0 Then
                    Dim DwgLock As DocumentLock = Nothing
                    Dim TrActPoint As Transaction = Nothing

                    Try
                        DwgLock = doc.LockDocument
                        doc.Editor.SetImpliedSelection(New ObjectId() {}) ' wird zwar in 5.4 in GetSelection() angeboten
                        ' funktioniert aber nicht richtig, d.h. vorher leere Empty selectionSet uebergeben

                        Dim selectedPoint As BlockReference = Nothing
                        Dim selectedZ As Double = 0
                        ' At least two base points are needed. With fewer, only the message in the
                        ' Else branch is logged.
                        If selSet.GetObjectIds.Length >= 2 Then
                            TrActPoint = doc.Database.TransactionManager.StartTransaction
                            Dim coordList As New Teigha.Geometry.Point3dCollection

                            For Each s As Bricscad.EditorInput.SelectedObject In selSet
                                ' The base coordinates, including Z, are copied into coordList so
                                ' that later transactions do not need the base blocks.
                                coordList.Add(HMapObjects.HMapBlock.getHMapBlockCoords(TrActPoint, doc, s.ObjectId))
                            Next

                            ' This read-only transaction is disposed without a commit because
                            ' nothing was changed.
                            If TrActPoint IsNot Nothing Then
                                TrActPoint.Dispose()
                                TrActPoint = Nothing
                            End If

                            ' Each pass picks one target. The loop ends only when
                            ' selectSingle_byGeomName returns Nothing, such as when the user
                            ' cancels.
                            Do
                                ' A fresh transaction per target means each target's height is
                                ' committed or discarded on its own.
                                TrActPoint = doc.Database.TransactionManager.StartTransaction
                                selectedPoint = TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byGeomName(TrActPoint, doc, "Zielpunkt für Höheneintrag", "AcDbBlockReference")

                                If selectedPoint Is Nothing Then
                                    Exit Do
                                Else
                                    ' blk ist ungleich null, aber hat kein Hoehenblock
                                    If HMapSymbols.torteRioMapKnownBlock(TORTERIOAcadConn.TORTERIOAcTools.getBlockName(TrActPoint,
                                                                                                        selectedPoint,
                                                                                                        True), False, True) Then
                                        ' NOP, kann bauen
                                    Else
                                        ' Targets that are not a known HMap block type with a
                                        ' height are rejected. The loop then asks for the next
                                        ' target.
                                        TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("gezeigtem ZielBlock kann keine Höhe zugewiesen werden (ist kein Block mit Höhenattribut)")
                                        selectedPoint = Nothing
                                    End If

                                    Dim hasSuccess As Boolean = False


                                    If Not selectedPoint Is Nothing Then


                                        Dim ptrVal As Point3d = selectedPoint.Position
                                        ' The user-error message ID is noted before the
                                        ' calculation. Any user error logged after it, whether
                                        ' from the calculation or from saving, stops or flags the
                                        ' write below.
                                        Dim ErrCountBeforeAction As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.MsgUserError)

                                        Try
                                            ' The branch depends on the number of base points.
                                            ' With exactly 3, a plane is used; with 2 or with 4 or
                                            ' more, the inverse-distance mean is used.
                                            Select Case selSet.GetObjectIds.Length
                                                Case Is <= 1
                                                    ' NOP
                                                Case 3
                                                    ' The Z of the plane through the three base points
                                                    ' is taken at the target's XY. The target's own Z
                                                    ' does not matter.
                                                    selectedZ = TORTERIOAcadConn.TORTERIOAcTools.TORTERIOMath_ZfromPlane(coordList(0), coordList(1), coordList(2), ptrVal)
                                                    hasSuccess = True
                                                ' The weighted mean is z = Σ(zi/di) / Σ(1/di), with
                                                ' di the 2D distance to the target. For example,
                                                ' base points at distance 1 with Z 10 and at
                                                ' distance 3 with Z 20 give (10 + 20/3) / (1 + 1/3)
                                                ' = 12.5.
                                                Case Else
                                                    Dim size As Double = 0
                                                    Dim dist As Double = 0
                                                    For i As Integer = 0 To coordList.Count - 1
                                                        ' Convert2d onto a default Plane drops Z, so
                                                        ' distances are measured in plan only.
                                                        Dim dist2 As Double = coordList(i).Convert2d(New Plane).GetDistanceTo(ptrVal.Convert2d(New Plane))
                                                        ' Distances are clamped to 1e-7 to avoid division by
                                                        ' zero. A target lying on a base point therefore
                                                        ' gets practically that point's height.
                                                        If dist2 < 1E-07 Then
                                                            dist2 = 0.0000001
                                                        End If
                                                        dist += 1 / dist2
                                                        size += coordList(i).Z / dist2
                                                    Next

                                                    selectedZ = size / dist
                                                    hasSuccess = True
                                            End Select

                                            If hasSuccess Then
                                                ' A user error logged since the snapshot blocks the
                                                ' write, and the transaction is then disposed
                                                ' without a commit.
                                                If TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.MsgUserError) = ErrCountBeforeAction Then

                                                    Dim HMapBlockDB = New HMapObjects.HMapBlock(selectedPoint.ObjectId)

                                                    If Not (HMapBlockDB Is Nothing) AndAlso HMapBlockDB.getCacheData(TrActPoint) Then
                                                        ' The computed Z is written only into the HOEHE
                                                        ' attribute. The block itself is not moved.
                                                        HMapBlockDB("HOEHE") = selectedZ
                                                        HMapBlockDB.saveCacheData(TrActPoint)
                                                        ' The commit happens only on this path, so a target
                                                        ' whose data cannot be read keeps its previous
                                                        ' height.
                                                        TrActPoint.Commit()
                                                    Else
                                                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Zielblock-Eigenschaften können nicht abgefragt werden",
                                                                                         "TORTERIO.HMap.AppGlobal.interpolatePoints")
                                                    End If

                                                    ' A user error logged during saveCacheData adds a
                                                    ' second, more specific message. The commit above
                                                    ' has already run at this point.
                                                    If TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.MsgUserError) > ErrCountBeforeAction Then
                                                        ' assume error is thrown
                                                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Höhe kann dem Zielblock nicht zugewiesen werden",
                                                                                         "TORTERIO.HMap.AppGlobal.interpolatePoints")
                                                    End If
                                                End If
                                            End If
                                        Catch ex As Exception
                                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Höhe kann dem Zielblock nicht zugewiesen werden",
                                                                             "TORTERIO.HMap.AppGlobal.interpolatePoints",
                                                                             ex)
                                        End Try
                                    End If
                                End If

                                ' The per-target transaction is released whether or not it was
                                ' committed. An uncommitted transaction is rolled back here.
                                If TrActPoint IsNot Nothing Then
                                    TrActPoint.Dispose()
                                    TrActPoint = Nothing
                                End If
                            Loop
                        Else
                            ' This check comes before any picking, so the user is not asked for
                            ' targets when there are too few base points.
                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Es müssen zumindest 2 Punkte angegeben sein",
                                                             "TORTERIO.HMap.AppGlobal.interpolatePoints")
                        End If

                    Catch ex As Exception

                    Finally
                        ' An exception anywhere in the pick loop is swallowed by the empty Catch
                        ' above, which ends the command. The transaction and the lock are still
                        ' released here.
                        If TrActPoint IsNot Nothing Then
                            TrActPoint.Dispose()
                            TrActPoint = Nothing
                        End If

                        If DwgLock IsNot Nothing Then
                            DwgLock.Dispose()
                            DwgLock = Nothing
                        End If
                    End Try

                End If

            Catch ex As Exception
                ' This is reached only for errors outside the locked section, such as during the
                ' base point selection.
                TORTERIOTools.TORTERIOMessaging.MessageAdd("allgemeiner Fehler aufgetreten",
                                                 "TORTERIO.HMap.AppGlobal.interpolatePoints",
                                                 ex)
            End Try
        End Sub

            ''' <summary>
            ''' Command entry that calls setPointsHeightVisible with True. The Visible variant below
            ''' passes False, so the two commands differ only in that flag.
            ''' </summary>
            Public Shared Sub setPointsHeightZeroInvisible()
                setPointsHeightVisible(True)
            End Sub

            ''' <summary>
            ''' Counterpart of setPointsHeightZeroInvisible. It passes False to the same routine.
            ''' </summary>
            Public Shared Sub setPointsHeightZeroVisible()
                setPointsHeightVisible(False)
            End Sub
#End Region ' Renumber

    End Class

#Region "AppGlobal"
#End Region ' AppGlobal
