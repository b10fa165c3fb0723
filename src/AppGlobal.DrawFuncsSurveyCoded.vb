' Runs BricsCAD drawing actions for survey points and for parcel split labels, and commits drawing
' changes only when every step reports success. The toolbox entry locks the drawing, opens a
' transaction and passes it to UC_HMapDrawUI.HMapDrawExecute. The three survey-coded routines each
' load the code definitions named in the main UI's combo box, collect the point blocks keyed by
' point number, and pass both lists to HMapSurveyCoding's point and/or line drawing under their
' own lock and transaction. Each routine uses its own Boolean return value as a running status
' flag, so a failed stage skips every later stage. DrawFunc_TrennstueckBlock works inside a
' transaction handed in by its caller: it collects a boundary curve, four reference blocks, a
' dialog result and a point from the user, then inserts and labels the last dropped block and
' advances the shared pLastTeilungNr counter.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.Runtime
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Partial Public Class AppGlobal

#Region "Globale Variablen"

#End Region

    ''' <summary>
    ''' Grafikzeichenfunktion, die durch Doppelklick in der Toolbox ausgeführt wird (und zurückrufen soll)
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub HMapDrawFuncDropped()
        '********************************************************************
        ' Abfragetemplate Autocad-Verbindung und Transaction
        '********************************************************************
        Dim AcadDoc As Document = Nothing
        ' Entry point for a toolbox double-click. It opens the active drawing, lets
        ' HMapDrawExecute do the work inside one transaction, and commits only if that call
        ' returns True. Every other outcome, including an exception, leaves the transaction
        ' uncommitted, so its changes are discarded when it is disposed in Finally.
        Dim AcadDocLock As DocumentLock = Nothing
        Dim TrMyTransaction As Transaction = Nothing
        ' Stays False unless HMapDrawExecute finishes. Finally reads it to choose between a regen
        ' and a return to the command prompt.
        Dim DrawOK As Boolean = False
        Try
            '------------------------------------------------------------------------
            'Aktuelle Autocad-Zeichnung festlegen und Transaction beginnen
            '------------------------------------------------------------------------
            AcadDoc = AcadDocHandler.AcadDoc
            ' The lock is taken before the transaction is started. Writing to the database from a
            ' palette or toolbox, rather than from a registered command, needs an explicit
            ' document lock.
            AcadDocLock = AcadDoc.LockDocument()
            TrMyTransaction = AcadDoc.Database.TransactionManager.StartTransaction

            ' The document and transaction are handed over, so HMapDrawExecute and whatever it
            ' calls write into this transaction, which only this method commits.
            DrawOK = UC_HMapDrawUI.HMapDrawExecute(AcadDoc, TrMyTransaction)

            ' Commit is skipped if the transaction was already disposed during HMapDrawExecute.
            ' Calling Commit on a disposed transaction would throw and land in the Catch branch.
            If DrawOK AndAlso Not TrMyTransaction.IsDisposed Then
                'Nur bei kompletter Ausführung Transation committen (Achtung: sonst nur Abbruch und Analyse durchführen!)
                TrMyTransaction.Commit()
            End If
        Catch ex As System.Exception
            ' The exception is only logged here, not rethrown. DrawOK stays False, so Finally
            ' still cleans up and returns the prompt.
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.AppGlobal.HMapDrawFuncDropped", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
        Finally
            ' Each resource gets its own Try, so a failure while disposing the transaction cannot
            ' stop the document lock from being released.
            Try
                ' Disposing a transaction that was not committed rolls back all of its changes.
                ' This is the abort path whenever DrawOK is False.
                If (TrMyTransaction IsNot Nothing) Then
                    'Wenn noch nicht committiert (oder Disposiert): automatischer Rollback
                    If Not TrMyTransaction.IsDisposed Then TrMyTransaction.Dispose()
                    TrMyTransaction = Nothing
                End If
            Catch ex As System.Exception
            End Try
            ' The lock is released only after the transaction is closed, reversing the order in
            ' which they were acquired.
            Try
                If (AcadDocLock IsNot Nothing) Then
                    AcadDocLock.Dispose()
                    AcadDocLock = Nothing
                End If
            Catch ex As System.Exception
            End Try
            ' Regen runs only after a committed draw and after the lock is released. When DrawOK
            ' is True, AcadDoc was assigned, so the call cannot hit a Nothing reference.
            If DrawOK Then AcadDoc.Editor.Regen()
            If (AcadDoc IsNot Nothing) Then AcadDoc = Nothing

            'BricsCAD Vordergrund
            TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
            ' After a failed or cancelled draw, the user gets the command prompt back instead of
            ' being left in a half-finished state.
            If Not DrawOK Then TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()
        End Try
    End Sub

#Region "DrawFuncs"
    ''' <summary>
    ''' Erzeugt für HMap-Punkte kodierte Punktsymbole anstatt normaler Block (mit Nummer+Code) (wenn kodierte Aufnahme)
    ''' </summary>
    ''' <returns>True bei Erfolg, sonst False</returns>
    ''' <remarks></remarks>
    Public Shared Function drawPointsSurveyCoded() As Boolean
        ' The function name doubles as a status flag. Each stage below runs only while it is still
        ' True, and the first failing stage both logs a message and sets the return value to
        ' False.
        drawPointsSurveyCoded = True
        '------------------------------------------
        'Festlegungen (Codierung für Zeichnungsdarstellung/Beschriftung)
        '------------------------------------------
        Dim LocalCodeDefs As SortedList(Of String, HMapSurveyCoding.CodeDefItem) = Nothing
        If drawPointsSurveyCoded = True Then
            ' The code definitions are read from the file named in the main UI's survey-coding
            ' combo box. A Nothing or empty result is treated the same way, as a missing
            ' configuration.
            LocalCodeDefs = HMapSurveyCoding.getConfigItems(HMapLoad.HMapMainUI.COMB_SurveyCodingFileName.Text, False, False)
            If LocalCodeDefs Is Nothing OrElse LocalCodeDefs.Count = 0 Then
                'Bemerkung: Configdatei vermutlich nicht vorhanden
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Konfiguration für kodierte Aufnahmen konnte nicht eingelesen werden", "TORTERIO.HMap.AppGlobal.drawPointsSurveyCoded", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                drawPointsSurveyCoded = False
            End If
        End If

        '------------------------------------------
        'Punkte einlesen (Koordinaten = Status "Z")
        '------------------------------------------
        Dim LocalPktsSurveyCoded As SortedList(Of String, HMapObjects.HMapBlock) = Nothing
        ' The list is keyed by point number ("PUNKTNR"). An empty drawing, or one whose blocks
        ' lack that attribute, stops the routine before any transaction is opened.
        If drawPointsSurveyCoded = True Then
            'Besorge alle HMapPoints (Schlüssel "PUNKTNR")
            LocalPktsSurveyCoded = getHMapPointsAsList(True)

            ' An empty point list counts as an error, not as "nothing to draw", so the caller gets
            ' False.
            If LocalPktsSurveyCoded Is Nothing OrElse LocalPktsSurveyCoded.Count = 0 Then
                ' Keine TORTERIO-Blöcke mit Punktnummer in Zeichnung... Abbruch
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine HMapPunkte (mit Punktnummernattribut) in Zeichnung gefunden", "TORTERIO.HMap.AppGlobal.drawPointsSurveyCoded", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                drawPointsSurveyCoded = False
            End If
        End If
        '------------------------------------------------------------------------
        'Punktsurveycoding (sind Paperspace bzw. blocklokale Punktkoordinaten!)
        '------------------------------------------------------------------------
        If drawPointsSurveyCoded = True Then
            ' Lock and transaction are created only after both inputs are available, so no
            ' document lock is held during the configuration read or the point scan.
            Dim AcadDoc As Document = Nothing
            Dim AcadDocLock As DocumentLock = Nothing
            Dim TrMyTransaction As Transaction = Nothing
            Try
                '------------------------------------------------------------------------
                'Aktuelle Autocad-Zeichnung festlegen und Transaction beginnen
                '------------------------------------------------------------------------
                AcadDoc = AcadDocHandler.AcadDoc
                ' The same lock-then-transaction order as in HMapDrawFuncDropped. doPointDraw
                ' receives the Database together with this transaction, so all of its writes are
                ' undone if Commit is never reached.
                AcadDocLock = AcadDoc.LockDocument()
                TrMyTransaction = AcadDoc.TransactionManager.StartTransaction

                '------------------------------------------------------------------------
                'Punkte zeichnen (alle Punkte mit Attribut PUNKTNR und mit Koordinaten)
                '------------------------------------------------------------------------
                If HMapSurveyCoding.doPointDraw(AcadDoc.Database, TrMyTransaction, LocalCodeDefs, LocalPktsSurveyCoded) Then
                    ' The only commit path. If doPointDraw returns False, nothing it wrote
                    ' survives.
                    TrMyTransaction.Commit()
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Darstellung der Punkte aufgetreten", "TORTERIO.HMap.AppGlobal.drawPointsSurveyCoded", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                    drawPointsSurveyCoded = False
                End If
            Catch ex As System.Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.AppGlobal.drawPointsSurveyCoded", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                ' Exceptions are logged and turned into False, so callers only ever see a Boolean
                ' result.
                drawPointsSurveyCoded = False
            Finally
                ' Runs on success and on failure. After Commit, Dispose only ends the transaction;
                ' without Commit it rolls back the point symbols.
                If (TrMyTransaction IsNot Nothing) Then
                    TrMyTransaction.Dispose()
                    TrMyTransaction = Nothing
                End If
                If (AcadDocLock IsNot Nothing) Then
                    AcadDocLock.Dispose()
                    AcadDocLock = Nothing
                End If
            End Try
        End If
    End Function

    ''' <summary>
    ''' Erzeugt für HMap-Punkte kodierte Liniensymbole (wenn kodierte Aufnahme)
    ''' </summary>
    ''' <returns>True bei Erfolg, sonst False</returns>
    ''' <remarks></remarks>
    Public Shared Function drawLinesSurveyCoded() As Boolean
        ' Same staged pattern as drawPointsSurveyCoded, but the collected points feed doLineDraw,
        ' so linework is built from the same PUNKTNR-keyed point list.
        drawLinesSurveyCoded = True
        '------------------------------------------
        'Festlegungen (Codierung für Zeichnungsdarstellung/Beschriftung)
        '------------------------------------------
        Dim LocalCodeDefs As SortedList(Of String, HMapSurveyCoding.CodeDefItem) = Nothing
        If drawLinesSurveyCoded = True Then
            ' The configuration is read again on every call instead of being shared with the point
            ' routine. Changing the combo box between calls therefore changes which codes apply.
            LocalCodeDefs = HMapSurveyCoding.getConfigItems(HMapLoad.HMapMainUI.COMB_SurveyCodingFileName.Text, False, False)
            If LocalCodeDefs Is Nothing OrElse LocalCodeDefs.Count = 0 Then
                'Bemerkung: Configdatei vermutlich nicht vorhanden
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Konfiguration für kodierte Aufnahmen konnte nicht eingelesen werden", "TORTERIO.HMap.AppGlobal.drawLinesSurveyCoded", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                drawLinesSurveyCoded = False
            End If
        End If

        '------------------------------------------
        'Punkte (für Liniencodierung) einlesen (Koordinaten = Status "Z")
        '------------------------------------------
        Dim LocalPktsSurveyCoded As SortedList(Of String, HMapObjects.HMapBlock) = Nothing
        ' An empty list ends the routine here, so doLineDraw is never called without points.
        If drawLinesSurveyCoded = True Then
            'Besorge alle HMapPoints (Schlüssel "PUNKTNR")
            LocalPktsSurveyCoded = getHMapPointsAsList(True)

            If LocalPktsSurveyCoded Is Nothing OrElse LocalPktsSurveyCoded.Count = 0 Then
                ' Keine TORTERIO-Blöcke mit Punktnummer in Zeichnung... Abbruch
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine HMapPunkte (mit Punktnummernattribut) in Zeichnung gefunden", "TORTERIO.HMap.AppGlobal.drawLinesSurveyCoded", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                drawLinesSurveyCoded = False
            End If
        End If
        '------------------------------------------------------------------------
        'Linien-Surveycoding
        '------------------------------------------------------------------------
        If drawLinesSurveyCoded = True Then
            Dim AcadDoc As Document = Nothing
            Dim AcadDocLock As DocumentLock = Nothing
            Dim TrMyTransaction As Transaction = Nothing
            ' A separate lock and transaction from the point routine. Lines can therefore be drawn
            ' or rolled back on their own.
            Try
                '------------------------------------------------------------------------
                'Aktuelle Autocad-Zeichnung festlegen und Transaction beginnen
                '------------------------------------------------------------------------
                AcadDoc = AcadDocHandler.AcadDoc
                AcadDocLock = AcadDoc.LockDocument()
                TrMyTransaction = AcadDoc.TransactionManager.StartTransaction

                '------------------------------------------------------------------------
                'Linien zeichnen
                '------------------------------------------------------------------------
                If HMapSurveyCoding.doLineDraw(AcadDoc.Database, TrMyTransaction, LocalCodeDefs, LocalPktsSurveyCoded) Then
                    ' The line changes persist only when doLineDraw reports success.
                    TrMyTransaction.Commit()
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Darstellung der Linien aufgetreten", "TORTERIO.HMap.AppGlobal.drawLinesSurveyCoded", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                    drawLinesSurveyCoded = False
                End If
            Catch ex As System.Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.AppGlobal.drawLinesSurveyCoded", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                drawLinesSurveyCoded = False
            Finally
                ' Disposing without a prior Commit discards any partial linework from doLineDraw.
                If (TrMyTransaction IsNot Nothing) Then
                    TrMyTransaction.Dispose()
                    TrMyTransaction = Nothing
                End If
                If (AcadDocLock IsNot Nothing) Then
                    AcadDocLock.Dispose()
                    AcadDocLock = Nothing
                End If
            End Try
        End If
    End Function

    ''' <summary>
    ''' Erzeugt für HMap-Punkte kodierte Punktsymbole anstatt normaler Block (mit Nummer+Code) (wenn kodierte Aufnahme)
    ''' </summary>
    ''' <returns>True bei Erfolg, sonst False</returns>
    ''' <remarks></remarks>
    Public Shared Function drawPointsAndLinesSurveyCoded() As Boolean
        ' Combined variant: one configuration read, one point scan and one transaction cover both
        ' the point symbols and the lines.
        drawPointsAndLinesSurveyCoded = True
        '------------------------------------------
        'Festlegungen (Codierung für Zeichnungsdarstellung/Beschriftung)
        '------------------------------------------
        Dim LocalCodeDefs As SortedList(Of String, HMapSurveyCoding.CodeDefItem) = Nothing
        ' A missing configuration stops both drawing steps, because neither can run without code
        ' definitions.
        If drawPointsAndLinesSurveyCoded = True Then
            LocalCodeDefs = HMapSurveyCoding.getConfigItems(HMapLoad.HMapMainUI.COMB_SurveyCodingFileName.Text, False, False)
            If LocalCodeDefs Is Nothing OrElse LocalCodeDefs.Count = 0 Then
                'Bemerkung: Configdatei vermutlich nicht vorhanden
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Konfiguration für kodierte Aufnahmen konnte nicht eingelesen werden", "TORTERIO.HMap.AppGlobal.drawPointsAndLinesSurveyCoded", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                drawPointsAndLinesSurveyCoded = False
            End If
        End If

        '------------------------------------------
        'Punkte einlesen (Koordinaten = Status "Z")
        '------------------------------------------
        Dim LocalPktsSurveyCoded As SortedList(Of String, HMapObjects.HMapBlock) = Nothing
        If drawPointsAndLinesSurveyCoded = True Then
            'Besorge alle HMapPoints (Schlüssel "PUNKTNR")
            LocalPktsSurveyCoded = getHMapPointsAsList(True)

            ' No points means neither symbols nor lines are attempted.
            If LocalPktsSurveyCoded Is Nothing OrElse LocalPktsSurveyCoded.Count = 0 Then
                ' Keine TORTERIO-Blöcke mit Punktnummer in Zeichnung... Abbruch
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine HMapPunkte (mit Punktnummernattribut) in Zeichnung gefunden", "TORTERIO.HMap.AppGlobal.drawPointsAndLinesSurveyCoded", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                drawPointsAndLinesSurveyCoded = False
            End If
        End If
        '------------------------------------------------------------------------
        'Punktsurveycoding (sind Paperspace bzw. blocklokale Punktkoordinaten!)
        '------------------------------------------------------------------------
        If drawPointsAndLinesSurveyCoded = True Then
            Dim AcadDoc As Document = Nothing
            Dim AcadDocLock As DocumentLock = Nothing
            Dim TrMyTransaction As Transaction = Nothing
            ' Points and lines share this single transaction, so the two results are committed
            ' together or not at all.
            Try
                '------------------------------------------------------------------------
                'Aktuelle Autocad-Zeichnung festlegen und Transaction beginnen
                '------------------------------------------------------------------------
                AcadDoc = AcadDocHandler.AcadDoc
                AcadDocLock = AcadDoc.LockDocument()
                TrMyTransaction = AcadDoc.TransactionManager.StartTransaction

                '------------------------------------------------------------------------
                'Punkte zeichnen (alle Punkte mit Attribut PUNKTNR und mit Koordinaten)
                '------------------------------------------------------------------------
                If HMapSurveyCoding.doPointDraw(AcadDoc.Database, TrMyTransaction, LocalCodeDefs, LocalPktsSurveyCoded) Then
                    '------------------------------------------------------------------------
                    'Linien zeichnen
                    '------------------------------------------------------------------------
                    If HMapSurveyCoding.doLineDraw(AcadDoc.Database, TrMyTransaction, LocalCodeDefs, LocalPktsSurveyCoded) Then
                        ' Commit happens only after both doPointDraw and doLineDraw succeed. If
                        ' the lines fail, the point symbols already written in this transaction
                        ' are rolled back as well.
                        TrMyTransaction.Commit()
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Darstellung der Linien aufgetreten", "TORTERIO.HMap.AppGlobal.drawPointsAndLinesSurveyCoded", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                        ' The line failure is reported separately from the point failure at the
                        ' Else below, so the log shows which stage stopped the run.
                        drawPointsAndLinesSurveyCoded = False
                    End If
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Darstellung der Punkte aufgetreten", "TORTERIO.HMap.AppGlobal.drawPointsAndLinesSurveyCoded", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                    ' doLineDraw is skipped entirely when the point stage fails.
                    drawPointsAndLinesSurveyCoded = False
                End If
            Catch ex As System.Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.AppGlobal.drawPointsAndLinesSurveyCoded", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                drawPointsAndLinesSurveyCoded = False
            Finally
                ' Runs in every outcome; without a commit it discards the points and lines
                ' together.
                If (TrMyTransaction IsNot Nothing) Then
                    TrMyTransaction.Dispose()
                    TrMyTransaction = Nothing
                End If
                If (AcadDocLock IsNot Nothing) Then
                    AcadDocLock.Dispose()
                    AcadDocLock = Nothing
                End If
            End Try
        End If
    End Function


    ''' <summary>
    ''' Sub-Funktion: für Trennstückblock (eingefügt als Grundstücksteilungsblock)
    ''' </summary>
    ''' <param name="UCControlObj">zurückgerufenes Steuerungs-UserControl</param>
    ''' <param name="AcadDoc">aktuelle Autocad-Zeichnung</param>
    ''' <param name="TrAct">aktuelle Autocad-Transaktion</param>
    ''' <param name="DrawFuncObj">Kopie des hier abgeworfenen Drawing-Funktionsobjekts</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DrawFunc_TrennstueckBlock(ByRef UCControlObj As UC_HMapDrawUI, _
                                    ByRef AcadDoc As Document, _
                                    ByRef TrAct As Transaction, _
                                    ByRef DrawFuncObj As UC_HMapDrawUI.HMapDrawFunc) _
                                    As Boolean
        'Funktionsübergabewert: True bei Erfolg, False bei Fehler
        DrawFunc_TrennstueckBlock = True

        '----------------------
        'Festehaltenes Trennstück besorgen
        '----------------------
        Dim selPline As Curve = Nothing
        ' Interactive sequence that runs in the caller's transaction TrAct and never commits it.
        ' Each prompt runs only while the flag is still True, so cancelling or making an invalid
        ' pick at any step skips all later prompts and the insertion. Required order: boundary
        ' curve, parcel-number block AUS, usage symbol AUS, parcel-number block ZU, usage symbol
        ' ZU, dialog, label point.
        If DrawFunc_TrennstueckBlock = True Then
            ' The selected curve supplies two values later: its Area for the FLAECHE attribute and
            ' area formulas, and its Handle for PLINE_HANDLE.
            selPline = TORTERIOAcadConn.TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, _
                                              "Teilgrundstück-Umrandung wählen: ", OpenMode.ForRead, True)
            If selPline Is Nothing Then
                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Keine (gültige) Teilgrundstücksumgrenzung selektiert", True, False, True)
                DrawFunc_TrennstueckBlock = False
            End If
        End If

        '----------------------
        'Block für Grundstücksnummer (nur H-Linie zeichnen: Standardblock)  --> wird als Grundstücksnummer-AUS gewertet
        '----------------------
        Dim selKgnr As HMapObjects.HMapBlock = Nothing
        ' The pick is accepted only if it is one of the GNR block names, its cached data loads,
        ' CacheValuesOK is True and includes_GNR holds. Any other pick leaves selKgnr as Nothing
        ' and ends the sequence.
        If DrawFunc_TrennstueckBlock = True Then
            Dim selBlRef As BlockReference = Nothing
            selBlRef = TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byBlockNames(TrAct, AcadDoc, HMapSymbols.BlockNames_GNR, _
                                           "Block wählen (für Grundstücksnummer-AUS): ", OpenMode.ForRead)
            If selBlRef IsNot Nothing Then
                Dim selObjectID As ObjectId = selBlRef.ObjectId
                Dim selDrawingHMapBasis As New HMapObjects.HMapBlock(selObjectID)
                ' getCacheData is evaluated first; AndAlso then stops before the later checks if
                ' it fails.
                If selDrawingHMapBasis.getCacheData(TrAct) = True AndAlso selDrawingHMapBasis.CacheValuesOK = True AndAlso selDrawingHMapBasis.includes_GNR Then
                    selKgnr = selDrawingHMapBasis
                End If
            End If
            If selKgnr Is Nothing Then
                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein (gültiger) Block für Grundstücksnummer selektiert", True, False, True)
                DrawFunc_TrennstueckBlock = False
            End If
        End If

        '----------------------
        'Block für Nutzung AUS (Nutzungssymbol)  --> wird als Nutzungsart-AUS gewertet
        '----------------------
        Dim selNutzungAus As HMapObjects.HMapBlock = Nothing
        ' The usage symbol may come from any name in BlockNames_ALL, but it must report
        ' isDkmNutzung to count as the usage AUS.
        If DrawFunc_TrennstueckBlock = True Then
            'DKMSymbArten_ALL: ALLE nur keine Hinweis-Blöcke
            Dim selBlRef As BlockReference = Nothing
            selBlRef = TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byBlockNames(TrAct, AcadDoc, HMapSymbols.BlockNames_ALL, _
                                           "Nutzungssymbol wählen (für Nutzungsbereich-AUS): ", OpenMode.ForRead)
            If selBlRef IsNot Nothing Then
                Dim selObjectID As ObjectId = selBlRef.ObjectId
                Dim selDrawingHMapBasis As New HMapObjects.HMapBlock(selObjectID)
                If selDrawingHMapBasis.getCacheData(TrAct) = True AndAlso selDrawingHMapBasis.CacheValuesOK = True AndAlso selDrawingHMapBasis.isDkmNutzung = True Then
                    selNutzungAus = selDrawingHMapBasis
                End If
            End If
            If selNutzungAus Is Nothing Then
                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein (gültiger) Block für Nutzungssymbol selektiert", True, False, True)
                DrawFunc_TrennstueckBlock = False
            End If
        End If
        '----------------------
        'Block für Grundstücksnummer (nur H-Linie zeichnen: Standardblock)  --> wird als Grundstücksnummer-ZU gewertet 
        '----------------------
        Dim selKgnrZU As HMapObjects.HMapBlock = Nothing
        ' Same validation as the AUS parcel block. The same block may be picked again when source
        ' and target parcel are the same.
        If DrawFunc_TrennstueckBlock = True Then
            Dim selBlRef As BlockReference = Nothing
            selBlRef = TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byBlockNames(TrAct, AcadDoc, HMapSymbols.BlockNames_GNR, _
                                           "Block wählen (für Grundstücksnummer-ZU): ", OpenMode.ForRead)
            If selBlRef IsNot Nothing Then
                Dim selObjectID As ObjectId = selBlRef.ObjectId
                Dim selDrawingHMapBasis As New HMapObjects.HMapBlock(selObjectID)
                If selDrawingHMapBasis.getCacheData(TrAct) = True AndAlso selDrawingHMapBasis.CacheValuesOK = True AndAlso selDrawingHMapBasis.includes_GNR Then
                    selKgnrZU = selDrawingHMapBasis
                End If
            End If
            If selKgnrZU Is Nothing Then
                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein (gültiger) Block für Grundstücksnummer selektiert", True, False, True)
                DrawFunc_TrennstueckBlock = False
            End If
        End If

        '----------------------
        'Block für Nutzung ZU (Nutzungssymbol)  --> wird als Nutzungsart-ZU gewertet
        '----------------------
        Dim selNutzungZu As HMapObjects.HMapBlock = Nothing
        ' Same validation as the AUS usage symbol, applied to the ZU pick.
        If DrawFunc_TrennstueckBlock = True Then
            'DKMSymbArten_ALL: ALLE nur keine Hinweis-Blöcke
            Dim selBlRef As BlockReference = Nothing
            selBlRef = TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byBlockNames(TrAct, AcadDoc, HMapSymbols.BlockNames_ALL, _
                                           "Nutzungssymbol wählen (für Nutzungsbereich-ZU): ", OpenMode.ForRead)
            If selBlRef IsNot Nothing Then
                Dim selObjectID As ObjectId = selBlRef.ObjectId
                Dim selDrawingHMapBasis As New HMapObjects.HMapBlock(selObjectID)
                If selDrawingHMapBasis.getCacheData(TrAct) = True AndAlso selDrawingHMapBasis.CacheValuesOK = True AndAlso selDrawingHMapBasis.isDkmNutzung = True Then
                    selNutzungZu = selDrawingHMapBasis
                End If
            End If
            If selNutzungZu Is Nothing Then
                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein (gültiger) Block für Nutzungssymbol selektiert", True, False, True)
                DrawFunc_TrennstueckBlock = False
            End If
        End If

        '----------------------
        'Besorgen der Symboldefinitionsdaten (aus globaler Bibliothek)
        '----------------------
        Dim AUSName As String = If(selNutzungAus IsNot Nothing, selNutzungAus.BlockName, Nothing)
        ' Until the dialog returns OK, AUSName and ZuName hold the usage symbols' block names.
        ' They serve only as presets for the dialog and are then replaced by the dialog's GDB
        ' codes.
        Dim ZuName As String = If(selNutzungZu IsNot Nothing, selNutzungZu.BlockName, Nothing)
        Dim aktTeilungNr As Integer = 0
        If DrawFunc_TrennstueckBlock = True Then
            ' The dialog is positioned against the BricsCAD main window and preset with both
            ' symbols and the running split number.
            Dim frmNutzung As New F_BenuetzungsArten
            frmNutzung.setLocation(Bricscad.ApplicationServices.Application.MainWindow)
            frmNutzung.DKMSymbAUS = AUSName
            frmNutzung.DKMSymbZU = ZuName
            ' The shared counter is passed as text and read back after OK, so the user may change
            ' the number.
            frmNutzung.TeilungNr = pLastTeilungNr.ToString     'Teilungsnummer übergeben

            Dim frmResult As DialogResult
            frmResult = frmNutzung.ShowDialog()

            ' Any result other than OK, for example closing or cancelling the dialog, ends the
            ' sequence before a point is asked for.
            If frmResult = Windows.Forms.DialogResult.OK Then
                AUSName = frmNutzung.GDBCodeAUS
                ZuName = frmNutzung.GDBCodeZU
                ' Val reads the leading numeric part, so "12a" becomes 12 and an empty or
                ' non-numeric entry becomes 0.
                aktTeilungNr = CInt(Val(frmNutzung.TeilungNr))
            Else
                DrawFunc_TrennstueckBlock = False
            End If
            ' The dialog is closed and disposed here whichever way it was left.
            If frmNutzung.Visible Then frmNutzung.Close()
            If Not frmNutzung.Disposing Then frmNutzung.Dispose()
            frmNutzung = Nothing
        End If

        '-----------------------
        'Einzelpunkt besorgen (in Teilgrundstücksfläche zeigen)
        '-----------------------
        Dim p1 As New Point3d       ' Festlegen der Einfüge-Koordinaten
        If DrawFunc_TrennstueckBlock = True Then
            ' The status flag itself is handed to getPoint and tested right after the call, so a
            ' cancelled pick is expected to come back as False.
            TORTERIOAcadConn.TORTERIOAcTools.getPoint(AcadDoc.Editor, _
                                            "Punkt in Fläche (für Beschriftungsblock) zeigen: ", _
                                            p1, _
                                            DrawFunc_TrennstueckBlock, _
                                            0, _
                                            False)
            If DrawFunc_TrennstueckBlock = False Then
                ' Kein Punkt in Zeichnung gezeigt
            End If
        End If

        '----------------------
        'Einfügen des Trennstücks (als Block) in Zeichnung (Simulation der Drawing-Userfunktion auf Aufruf der letzten Blockfunktion)
        '(p1 speziell ist wichtig für die Festlegung der Einfügeposition)
        '----------------------
        Dim selDrawingHMapBasisKopie As HMapObjects.HMapBlock = Nothing
        '' Einfügen HMAP-Block für Grundstücksblock
        Dim selBlckRefKGNR As BlockReference = Nothing
        ' Insertion uses the block of the draw function dropped last
        ' (UC_HMapDrawUI.pLastDroppedDrawFunc). Its name, upper-cased and prefixed with
        ' "TORTERIOKey_", is looked up in HMapBlockInfos.
        If DrawFunc_TrennstueckBlock = True Then
            'Abbildungsweg vom Drawing-Funktionsobjekt auf Blockdefinition
            Dim localDKMDrawBlock As String = "TORTERIOKey_" & UC_HMapDrawUI.pLastDroppedDrawFunc.BlockName.ToUpper
            ' If the key is not found, no insertion happens and the check below reports a
            ' positioning error.
            If HMapSymbols.HMapBlockInfos.Contains(localDKMDrawBlock) Then
                Dim blockdefinition As Type2Block = CType(HMapSymbols.HMapBlockInfos.Item(localDKMDrawBlock), HMap.Type2Block)
                ' The block is inserted through the same simulated insert used for normal drawing
                ' functions. The new reference is then found through SelectLast instead of a
                ' return value.
                AcadInsertSimulate(blockdefinition.BlockFullName, True, Nothing, False, "")

                'Neu eingefügtes Objekt
                Dim selSet As PromptSelectionResult = AcadDoc.Editor.SelectLast()    'Nur das letzte Element
                ' Exactly one last object must come back. Any other count, or a failed selection,
                ' counts as a failed insertion.
                If (selSet IsNot Nothing) AndAlso _
                    selSet.Status = PromptStatus.OK AndAlso _
                    selSet.Value.GetObjectIds.Length = 1 Then
                    ' Opened only for reading here; write access to attributes is left to
                    ' BlockRefSetAttValue and the formula loop.
                    Dim ResultObjekt As DBObject = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, selSet.Value.GetObjectIds(0), OpenMode.ForRead)
                    ' This is an exact type comparison, so classes derived from BlockReference do
                    ' not pass.
                    If ResultObjekt.GetType.Equals(GetType(BlockReference)) Then
                        'Anstelle der Transformation wird der Block ermittelt (durch Schreibzugriff von Transformation)
                        selDrawingHMapBasisKopie = New HMapObjects.HMapBlock(ResultObjekt.ObjectId)
                        ' The last object is accepted only if its cached block name matches the
                        ' dropped function's block name, ignoring case. This guards against
                        ' SelectLast returning some unrelated entity.
                        If selDrawingHMapBasisKopie IsNot Nothing AndAlso selDrawingHMapBasisKopie.getCacheData(TrAct) = True AndAlso selDrawingHMapBasisKopie.BlockName.ToUpper = UC_HMapDrawUI.pLastDroppedDrawFunc.BlockName.ToUpper Then
                            selBlckRefKGNR = CType(ResultObjekt, BlockReference)
                        End If
                    End If
                End If
            End If
            ' Both the cached wrapper and the raw reference are needed below: the reference for
            ' writing attributes, the wrapper for the PntX/PntY of the helper line.
            If selDrawingHMapBasisKopie Is Nothing OrElse selBlckRefKGNR Is Nothing Then
                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Fehler beim Positionieren des Grundstück-Teilungsblocks", True, False, True)
                DrawFunc_TrennstueckBlock = False
            End If
        End If

        '----------------------
        'Attribute modifizieren
        '----------------------
        If DrawFunc_TrennstueckBlock = True Then
            'Attribute modifizieren gem. hier vorliegender Anforderung
            'Grundstücksnummer AUS (=GNR) einsetzen
            TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(TrAct, selBlckRefKGNR.AttributeCollection, "KGNR", selKgnr("KGNR").ToString, False, False)

            'Grundstücksnummer ZU (=GNR_ZU) einsetzen (kann (wie im Beispiel) same as AUS sein!)
            Dim sGNR As String
            ' The ZU attribute is made of GNR plus an optional sub-number. For example, GNR "123"
            ' with GNRUNR " 4 " gives "123/4", while a blank GNRUNR gives just "123".
            sGNR = selKgnrZU("GNR").ToString
            'Tolerante Attributzuweisung:
            Try
                ' If reading GNRUNR throws, the Catch still writes the plain GNR, so GNR_ZU is
                ' always filled once sGNR is read.
                Dim sGNRUNR As String = selKgnrZU("GNRUNR").ToString
                If sGNRUNR.Trim.Length > 0 Then
                    'Das Attribut GNR_ZU wird gebildet aus GNR+GNRUNR (allerdings ergänzt um das Trennzeichen "/")
                    TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(TrAct, selBlckRefKGNR.AttributeCollection, "GNR_ZU", sGNR & "/" & sGNRUNR.Trim, False, False)
                Else
                    TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(TrAct, selBlckRefKGNR.AttributeCollection, "GNR_ZU", sGNR, False, False)
                End If
            Catch ex As System.Exception
                TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(TrAct, selBlckRefKGNR.AttributeCollection, "GNR_ZU", sGNR, False, False)
            End Try

            'Grundstücksnummer AUS (=GNR_AUS) einsetzen (kann (wie im Beispiel oder aktuell auch) same as AUS sein!)
            Dim sGNRAUS As String
            ' The AUS value uses the same GNR/GNRUNR rule, but takes it from the AUS parcel block
            ' picked first.
            sGNRAUS = selKgnr("GNR").ToString
            Try
                Dim sGNRUNR As String = selKgnr("GNRUNR").ToString
                If sGNRUNR.Trim.Length > 0 Then
                    'Das Attribut GNR_AUS wird gebildet aus GNR+GNRUNR (allerdings ergänzt um das Trennzeichen "/")
                    TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(TrAct, selBlckRefKGNR.AttributeCollection, "GNR_AUS", sGNRAUS & "/" & sGNRUNR.Trim, False, False)
                Else
                    TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(TrAct, selBlckRefKGNR.AttributeCollection, "GNR_AUS", sGNRAUS, False, False)
                End If
            Catch ex As System.Exception
                ' Fallback without a sub-number, matching the GNR_ZU handling above.
                TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(TrAct, selBlckRefKGNR.AttributeCollection, "GNR_AUS", sGNRAUS, False, False)
            End Try

            'Teilungsnutzung ZU (=NUTZ) einsetzen
            TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(TrAct, selBlckRefKGNR.AttributeCollection, "NUTZ_ZU", ZuName, False, False)
            'Teilungsnutzung AUS (=NUTZ_AUS) einsetzen (kann (wie im Beispiel oder aktuell auch) same as AUS sein!)
            TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(TrAct, selBlckRefKGNR.AttributeCollection, "NUTZ_AUS", AUSName, False, False)

            'Flächenattribut berechnen
            TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(TrAct, selBlckRefKGNR.AttributeCollection, "FLAECHE", selPline.Area.ToString, False, False)

            'Handle-Attribut einsetzen (die Hex-Nummer der Umgrenzung)
            TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(TrAct, selBlckRefKGNR.AttributeCollection, "PLINE_HANDLE", Hex(selPline.Handle.Value), False, False)
            'Nummerierungsattribut schreiben
            TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(TrAct, selBlckRefKGNR.AttributeCollection, "NR", aktTeilungNr.ToString, False, False)
            ' The next call offers the following number as its preset. If the user confirms 7, the
            ' next dialog shows 8.
            pLastTeilungNr = aktTeilungNr + 1

            'In den Attributtexten alle mit <<...>> gekennzeichneten Flächenformeln durch ihre Werte ersetzen
            For Each FldID As ObjectId In selBlckRefKGNR.AttributeCollection
                ' Invalid or erased attribute ids are skipped before any attempt is made to open
                ' them.
                If FldID.IsValid AndAlso FldID.IsErased = False Then 'checken, ob gelöschtes Feld übergeben wird
                    Dim FldObj As AttributeReference = CType(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, FldID, OpenMode.ForRead), AttributeReference)
                    ' Only attribute texts containing both markers are examined, and of those only
                    ' the "<<FLAECHE;" formula is evaluated. Other <<...>> placeholders are left
                    ' as they are.
                    If FldObj.TextString.Contains("<<") AndAlso FldObj.TextString.Contains(">>") Then
                        If FldObj.TextString.Contains("<<FLAECHE;") Then
                            Dim SuchString As String = "<<FLAECHE;"
                            Try
                                ' The text between "<<FLAECHE;" and the next ">>" is taken as a
                                ' number format. For "Area <<FLAECHE;0,00>> m2", the marker starts
                                ' at index 5, ">>" is at index 19, and Mid (1-based) starts at
                                ' 5+10+1=16 with length (19-5)-10=4, which yields "0,00".
                                Dim FormelStartpos As Integer = FldObj.TextString.IndexOf(SuchString)
                                Dim FormelEndpos As Integer = FldObj.TextString.IndexOf(">>", FormelStartpos)
                                Dim FlaecheFormatiert As String = Mid(FldObj.TextString, FormelStartpos + SuchString.Length + 1, (FormelEndpos - FormelStartpos) - SuchString.Length)
                                ' Commas in the format are turned into dots, so "0,00" becomes the
                                ' pattern "0.00". An area of 123.456 is then formatted to two
                                ' decimals, using the current culture's decimal separator in the
                                ' output.
                                Dim FlaecheOutput As String = Format(selPline.Area, FlaecheFormatiert.Replace(",", "."))
                                'Text in Block ersetzen (als Schreibzugriff)
                                FldObj = CType(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, FldID, OpenMode.ForWrite), AttributeReference)
                                ' The attribute is reopened for write before it is changed.
                                ' Replace substitutes every identical occurrence of the whole
                                ' formula, markers included, with the formatted area.
                                FldObj.TextString = FldObj.TextString.Replace(SuchString & FlaecheFormatiert & ">>", FlaecheOutput)
                            Catch ex As System.Exception
                                ' A malformed formula, for example one without a closing ">>"
                                ' after the marker, is logged with its text. The loop then
                                ' continues with the next attribute.
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei der Flächenauswertung aus der Formel '" & FldObj.TextString & "'", "TORTERIO.HMap.AppGlobal.DrawFunc_TrennstueckBlock", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                            End Try
                        End If
                    End If
                End If
            Next
            '' Hilfslinie zwischen BSP- U. SCHR-Punkt einzeichnen
            If p1.DistanceTo(selBlckRefKGNR.Position) > 2.4 * selBlckRefKGNR.ScaleFactors.X Then
                ' A leader line is drawn only if the picked point lies farther from the block's
                ' insertion point than 2.4 times its X scale. At scale 1 the limit is 2.4 drawing
                ' units; at scale 500 it is 1200. The line runs from p1 to the block's cached
                ' PntX/PntY at Z 0.
                Dim HLin As New Line(p1, New Point3d(selDrawingHMapBasisKopie.PntX, selDrawingHMapBasisKopie.PntY, 0))
                ' Model space is opened for write so the line can be appended.
                ' AddNewlyCreatedDBObject hands the line to TrAct, so it persists only if that
                ' transaction is committed by its owner.
                Dim MSpace As BlockTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                MSpace.AppendEntity(HLin)
                TrAct.AddNewlyCreatedDBObject(HLin, True)
            End If

            'Bei ACAD20 funktioniert Daraufzoomen nicht --> work around 
            Dim AcadDocCOM As BricscadApp.IAcadDocument = TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(AcadDoc, False)
            ' When the application version value equals 20.1, the selection is posted
            ' asynchronously; every other version sends it with SendCommand. In both cases the
            ' LISP builds a selection set from the block's hex handle and makes it the active
            ' pickfirst selection.
            If TORTERIOAcadConn.TORTERIOAcConn.AcadApp_VersionDouble = 20.1 Then
                'mit Pick-Set, Postcommand das Objekt ansteuern
                CObj(AcadDocCOM).PostCommand("(setq pickset (ssadd (handent """ & Hex(selBlckRefKGNR.Handle.Value) & """)))" & vbCr)
                CObj(AcadDocCOM).PostCommand("(sssetfirst pickset pickset)" & vbCr)
            Else
                'sonst mit normalem Sendcommand dieses ansteuern
                AcadDocCOM.SendCommand("(setq pickset (ssadd (handent """ & Hex(selBlckRefKGNR.Handle.Value) & """)))" & vbCr)
                ' Run right after the pickset is built, so the newly labelled block appears
                ' selected in the drawing.
                AcadDocCOM.SendCommand("(sssetfirst pickset pickset)" & vbCr)
            End If
        End If
    End Function
#End Region

End Class
