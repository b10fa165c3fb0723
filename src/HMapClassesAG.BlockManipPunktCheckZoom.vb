' Backs four property-grid commands for point and block symbols in a BricsCAD drawing: bulk
' editing of elevation and point number on chosen block references, a check for duplicate point
' numbers that can then select or renumber them, zooming to a point by its number, and an
' info-only draw-order command. The first three classes load their defaults from My.Settings in
' both constructors, show them as grid properties, and write them back through saveAsDefaults.
' Each startCommand notes the last message ID first and, at the end, shows only the messages added
' during the run. Drawing edits run under one document lock and one transaction that is committed
' once and disposed together with the lock in Finally.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.HMap.HMapObjects
Imports TORTERIO.HMap.HMapSymbols
Imports System.Math
Imports System.Windows.Forms
Imports System.ComponentModel
Imports TORTERIO.HMap.HMapDgm

Partial Public Class HMapClassesAG

#Region "AGBlockManip"

    Partial Public Class AGBlockManip
        Inherits HMapClassesAG.HMapClassBaseAG

        ''' <summary>
        ''' Loads the persisted settings into the backing fields so the grid opens with the values
        ''' of the last run; PntNrNew reads AppForm_Point_VorgabePNR, the same setting AGPunktCheck
        ''' uses as its renumber start.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, "AG_POINTSMANIPULATE")
            'Default values must be read from corresponding commands
            pElevChange = My.Settings.HMapAG_BlockManipulate_ElevChange
            pElevNew = My.Settings.HMapAG_BlockManipulate_ElevValue
            pElevNewIsRelative = My.Settings.HMapAG_BlockManipulate_ElevValueIsRelative
            pPntNrChange = My.Settings.HMapAG_BlockManipulate_PnrChange
            pPntNrNew = My.Settings.AppForm_Point_VorgabePNR
        End Sub
        ''' <summary>
        ''' Same loading as the other constructor; only the extra calledFrom value is passed on to
        ''' the base class.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As HMapClassesAG.ValueSource)
            MyBase.New(PG, TxtBox, "AG_POINTSMANIPULATE", calledFrom)
            'Default values must be read from corresponding commands
            pElevChange = My.Settings.HMapAG_BlockManipulate_ElevChange
            pElevNew = My.Settings.HMapAG_BlockManipulate_ElevValue
            pElevNewIsRelative = My.Settings.HMapAG_BlockManipulate_ElevValueIsRelative
            pPntNrChange = My.Settings.HMapAG_BlockManipulate_PnrChange
            pPntNrNew = My.Settings.AppForm_Point_VorgabePNR
        End Sub

#Region "Class Properties"

#Region "HÖHE"

        ''' <summary>
        ''' Together with PntNrChange this gates startCommand: if both are False, nothing is
        ''' selected or changed and only a message is logged.
        ''' </summary>
        <Description("Höhenwert ändern JA/NEIN")>
        <Category("Punkt-/Block-Manipulieren - HÖHE")>
        <DisplayName("Höhe ändern")>
        Public Property ElevChange As Boolean
            Set(value As Boolean)
                pElevChange = value
            End Set
            Get
                Return pElevChange
            End Get
        End Property
        ''' <summary>
        ''' Used as an offset or an absolute value depending on ElevNewIsRelative, e.g. PntZ 12.5
        ''' with ElevNew 0.3 gives 12.8 when relative and 0.3 when absolute.
        ''' </summary>
        <Description("Höhenwert neu")>
        <Category("Punkt-/Block-Manipulieren - HÖHE")>
        <DisplayName("Höhe")>
        Public Property ElevNew As Double
            Set(value As Double)
                pElevNew = value
            End Set
            Get
                Return pElevNew
            End Get
        End Property
        <Description("Höhenwert ist 'relativ' zu aktueller Höhe (Addition zu bestehender Höhe) oder 'absolut' ... Punkt bekommt diesen Höhenwert zugewiesen.")>
        <Category("Punkt-/Block-Manipulieren - HÖHE")>
        <DisplayName("Höhenangabe ist Relativangabe")>
        Public Property ElevNewIsRelative As Boolean
            Set(value As Boolean)
                pElevNewIsRelative = value
            End Set
            Get
                Return pElevNewIsRelative
            End Get
        End Property

#End Region

#Region "PUNKTNUMMER"

        ''' <summary>
        ''' Renumbering is applied only inside the includes_HOEHE branch of startCommand, so a block
        ''' with PNR but no HOEHE is never renumbered.
        ''' </summary>
        <Description("Punktnummer ändern JA/NEIN")>
        <Category("Punkt-/Block-Manipulieren - PUNKTNUMMER")>
        <DisplayName("Punktnummer ändern")>
        Public Property PntNrChange As Boolean
            Set(value As Boolean)
                pPntNrChange = value
            End Set
            Get
                Return pPntNrChange
            End Get
        End Property
        ''' <summary>
        ''' Stored as AppForm_Point_VorgabePNR; after a successful run startCommand reloads it from
        ''' that setting before saving, so the grid shows whatever value the setting holds at that
        ''' point.
        ''' </summary>
        <Description("Punktnummer Startwert für neue Nummern")>
        <Category("Punkt-/Block-Manipulieren - PUNKTNUMMER")>
        <DisplayName("Punktnummer Startwert")>
        Public Property PntNrNew As String
            Set(value As String)
                pPntNrNew = value
            End Set
            Get
                Return pPntNrNew
            End Get
        End Property

#End Region

#End Region

#Region "Class Functions"
        ''' <summary>
        ''' Uses the preselection when it holds block references and otherwise prompts for them;
        ''' each known HMap block is then edited in one transaction. Messages raised along the way
        ''' are shown together at the end.
        ''' </summary>
        Public Function startCommand() As Boolean
            ' The ID taken here marks where this run's messages begin, so the check at the end
            ' shows only messages added during this call.
            Dim lastMsg_msgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

            'only if at least one option is activated!
            If pPntNrChange = True OrElse
                pElevChange = True Then

                ' Saving before any selection keeps the chosen options even if the user cancels
                ' the prompt or the edit fails.
                saveAsDefaults()


                Dim doc As Document = Nothing
                Dim doclock As DocumentLock = Nothing
                Dim trans As Transaction = Nothing
                Dim allPntObjIDs As ObjectIdCollection          '--> list pf all points found
                Dim allPntSelRes As PromptSelectionResult       '--> result of preselection
                Dim allPntSelSet As SelectionSet                '--> list pf all points selected
                Try
                    doc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                    ' Exit Try goes straight to Finally, where the transaction and lock are still
                    ' Nothing and nothing is disposed.
                    If doc.Database Is Nothing Then Exit Try

                    '--> first try to use preselected objects (implies selection)
                    allPntObjIDs = New ObjectIdCollection
                    '--> get a selectionSet of selected objects (as objects)
                    allPntSelRes = doc.Editor.SelectImplied
                    ' From the preselection, only valid, non-erased entities whose DXF class is
                    ' INSERT (block references) are kept; anything else that was picked is
                    ' ignored.
                    If Not allPntSelRes Is Nothing AndAlso allPntSelRes.Value IsNot Nothing AndAlso allPntSelRes.Value.GetObjectIds.Count > 0 Then
                        For Each ObjID As ObjectId In allPntSelRes.Value.GetObjectIds
                            If ObjID.IsValid = True AndAlso ObjID.IsErased = False Then
                                If ObjID.ObjectClass.DxfName = "INSERT" Then allPntObjIDs.Add(ObjID)
                            End If
                        Next
                    End If

                    ' The prompt is reached only when the preselection gave no usable block; its
                    ' result is filtered again by the same validity and INSERT checks.
                    If allPntObjIDs.Count = 0 Then
                        '--> else select some
                        '--> nothing preselected, ask user to select points
                        '--> reset focus to Acad
                        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
                        '--> call common function to get selectionSet
                        allPntSelSet = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByObjectType(doc.Editor, "INSERT", "*", True, True, "Punkte für Änderung wählen: ")

                        If Not allPntSelSet Is Nothing AndAlso allPntSelSet.GetObjectIds.Count > 0 Then
                            '--> then add all selected links
                            For Each ObjID As ObjectId In allPntSelSet.GetObjectIds
                                If ObjID.IsValid = True AndAlso ObjID.IsErased = False Then
                                    If ObjID.ObjectClass.DxfName = "INSERT" Then allPntObjIDs.Add(ObjID)
                                End If
                            Next
                        End If
                    End If

                    '--> if still nothing: return False !!!
                    If allPntObjIDs.Count > 0 Then
                        ' The document is locked and a single transaction is started only once at
                        ' least one block was collected, so an empty selection leaves the drawing
                        ' untouched.
                        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
                        doclock = doc.LockDocument
                        trans = doc.Database.TransactionManager.StartTransaction
                        ' The loop variable is typed Object, so each entry is cast back to
                        ' ObjectId before use.
                        For Each tmpObj As Object In allPntObjIDs
                            Dim tmpID As ObjectId = CType(tmpObj, ObjectId)
                            ' Opened for write because elevation and numbers are written back; the
                            ' cast to BlockReference holds since only INSERT IDs were collected.
                            Dim tmpBlk As BlockReference = CType(trans.GetObject(tmpID, OpenMode.ForWrite), BlockReference)
                            ' Blocks not recognised by torteRioMapKnownBlock are skipped without a
                            ' message.
                            If HMapSymbols.torteRioMapKnownBlock(tmpBlk.Name, False, False) = True Then
                                Dim hPnt As HMapBlock = New HMapBlock(tmpBlk.ObjectId)
                                ' If reading the cached attribute data fails, the block is skipped
                                ' and the loop moves on.
                                If Not hPnt Is Nothing AndAlso hPnt.getCacheData(trans) = True Then
                                    If hPnt.includes_HOEHE = True Then
                                        'Höhen bearbeiten
                                        If pElevChange = True AndAlso hPnt.includes_HOEHE = True Then
                                            ' Relative mode adds to the current PntZ, e.g. 100.00
                                            ' plus -0.25 gives 99.75; absolute mode sets every
                                            ' block to the same value.
                                            If pElevNewIsRelative = True Then
                                                hPnt("HOEHE") = hPnt.PntZ + pElevNew
                                            Else
                                                hPnt("HOEHE") = pElevNew
                                            End If
                                            ' The write goes into the open transaction and only
                                            ' becomes permanent with the Commit after the loop.
                                            hPnt.saveCacheData(trans, False)
                                        End If

                                        ' A failed renumbering logs the block handle in hex and
                                        ' the loop continues; the message is shown when the
                                        ' command ends.
                                        If pPntNrChange = True AndAlso hPnt.includes_PNR = True Then
                                            '--> PNRs neu numerieren
                                            If Not renumPointsDetail(trans, (CType(tmpBlk, DBObject)).ObjectId) = True Then
                                                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Modifikation Punktnummer neu numerieren fehlgeschlagen (Handle: &h" & Hex((CType(tmpBlk, DBObject)).ObjectId.Handle) & "')", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                'nop
                            End If
                        Next
                        ' One commit for all blocks; if an exception is thrown earlier, the
                        ' transaction is disposed in Finally without a commit and all edits of
                        ' this run are discarded.
                        trans.Commit()
                        doc.Editor.UpdateScreen()
                        ' After the run the start number is reloaded from the setting, saved with
                        ' the rest, and the grid is reassigned so it shows the current values.
                        pPntNrNew = My.Settings.AppForm_Point_VorgabePNR
                        saveAsDefaults()
                        pPG.SelectedObject = Me

                    End If
                Catch ex As Exception
                    ' Logged and not rethrown; the check at the end of the method shows it.
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                Finally
                    '--> dispose transactions (AutoCAD recommendation)
                    If Not trans Is Nothing Then
                        ' The transaction is disposed before the document lock is released.
                        trans.Dispose()
                        trans = Nothing
                    End If
                    If Not doclock Is Nothing Then
                        doclock.Dispose()
                        doclock = Nothing
                    End If
                End Try

            Else
                ' Reached when both ElevChange and PntNrChange are False.
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine Modifikation aktiviert, 'Höhe ändern' und 'Punktnummer ändern' sind deaktiviert", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End If

            ' Only messages newer than the ID taken at the start are shown.
            If TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All) > lastMsg_msgID Then
                TORTERIOTools.TORTERIOMessaging.MessagesShow(lastMsg_msgID, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
            End If

        End Function

        ''' <summary>
        ''' Copies all five fields into My.Settings and saves them; a failure is logged but not
        ''' rethrown, so callers continue.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean
            Dim hasError As Boolean = False

            Try

                My.Settings.HMapAG_BlockManipulate_ElevChange = pElevChange
                My.Settings.HMapAG_BlockManipulate_ElevValue = pElevNew
                My.Settings.HMapAG_BlockManipulate_ElevValueIsRelative = pElevNewIsRelative
                My.Settings.HMapAG_BlockManipulate_PnrChange = pPntNrChange
                My.Settings.AppForm_Point_VorgabePNR = pPntNrNew
                My.Settings.Save()
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
        End Function


        ''' <summary>
        ''' With updateCommandNameOnly False this object is put into the grid; setCommandName runs
        ''' in both cases.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean _
                                                          , Optional ByVal NewBlockName As String = "") As Boolean

            If updateCommandNameOnly = False Then pPG.SelectedObject = Me
            setCommandName()
        End Function


#End Region

    End Class

#End Region

#Region "AGPunktCheck"

    ''' <summary>
    ''' Finds blocks with duplicate point numbers, lists them, and after confirmation selects or
    ''' renumbers them according to ActionType.
    ''' </summary>
    Public Class AGPunktCheck
        Inherits HMapClassesAG.HMapClassBaseAG

        Private Const thisCommandName = "AG_POINTSCHECK"

        ''' <summary>
        ''' Holds the internal value chosen through ActionTypeConverter ("Select", "Renumber" or
        ''' "Delete"); a value loaded from settings that matches no Case below changes nothing,
        ''' though the transaction is still committed.
        ''' </summary>
        Private pActionType As String
        ''' <summary>
        ''' Shares the setting AppForm_Point_VorgabePNR with AGBlockManip and the main form textbox,
        ''' and moves to the last number assigned after a renumber.
        ''' </summary>
        Private pRenumberPnrStart As String

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
            'Default values must be read from corresponding commands
            pActionType = My.Settings.HMapAG_PunktPruefen_ActionType
            pRenumberPnrStart = My.Settings.AppForm_Point_VorgabePNR
        End Sub
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As HMapClassesAG.ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            'Default values must be read from corresponding commands
            pActionType = My.Settings.HMapAG_PunktPruefen_ActionType
            pRenumberPnrStart = My.Settings.AppForm_Point_VorgabePNR
        End Sub

#Region "Class Properties"

        <Description("Aktion bei gefundenen doppelten PNR (selektieren, neu numerieren, löschen)")>
        <Category("Punkt-/Block-Prüfen")>
        <DisplayName("Aktion bei mehrfachen PNR")>
        <TypeConverter(GetType(ActionTypeConverter))>
        Public Property ActionType As String
            Set(value As String)
                pActionType = value
            End Set
            Get
                Return pActionType
            End Get
        End Property
        <Description("Neu numerieren der Punktnummer startet bei diesem Wert")>
        <Category("Punkt-/Block-Prüfen")>
        <DisplayName("Numerieren nächste PNr")>
        Public Property RenumberPnrStart As String
            Set(value As String)
                pRenumberPnrStart = value
            End Set
            Get
                Return pRenumberPnrStart
            End Get
        End Property

#End Region

#Region "Class Functions"
        ''' <summary>
        ''' Searches for duplicates inside a locked transaction, reports them, and on OK applies the
        ''' chosen action before committing. Settings are saved only when the run added no messages.
        ''' </summary>
        Public Function startCommand() As Boolean
            Dim lastMsg_msgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

            Dim doc As Document = Nothing
            Dim doclock As DocumentLock = Nothing
            Dim trans As Transaction = Nothing
            Try
                doc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                If doc.Database Is Nothing Then Exit Try

                Dim yesNo As Boolean = False
                ' The lock and transaction are opened before the search because the list is read
                ' through trans and renumbering later writes in the same transaction.
                doclock = doc.LockDocument
                trans = doc.Database.TransactionManager.StartTransaction
                ' Every block in the returned list is counted, selected or renumbered below, in
                ' the order returned.
                Dim hPntsDoubles As List(Of HMapObjects.HMapBlock) = getHMapPointsAsList_PnrDoubles(trans)

                If Not hPntsDoubles Is Nothing AndAlso hPntsDoubles.Count > 0 Then
                    ' Keys are upper-cased, so "a1" and "A1" count as one number; e.g. blocks A1,
                    ' a1 and B2 give the entries A1 / 2 and B2 / 1, sorted by the default string
                    ' comparer.
                    Dim tmpPnrDoubles As SortedList(Of String, Integer) = New SortedList(Of String, Integer)

                    For Each tmpPnt As HMapObjects.HMapBlock In hPntsDoubles
                        Dim tmpPnr As String = tmpPnt.PNrFull
                        If tmpPnrDoubles.ContainsKey(tmpPnr.ToUpper) = True Then
                            tmpPnrDoubles.Item(tmpPnr.ToUpper) += 1
                        Else
                            tmpPnrDoubles.Add(tmpPnr.ToUpper, 1)
                        End If
                    Next

                    Dim pnrDoublesText As String = "Doppelte Punktnummern gefunden ... Nr/Anzahl:"
                    Dim pnrDoublesCount As Integer = 0

                    For Each tmpEntry As KeyValuePair(Of String, Integer) In tmpPnrDoubles
                        pnrDoublesText &= vbCrLf & tmpEntry.Key & " / " & tmpEntry.Value.ToString
                        pnrDoublesCount += 1
                        ' The count rises before this test, so the message lists at most 11
                        ' numbers, followed by the marker line when more numbers remain.
                        If pnrDoublesCount > 10 AndAlso pnrDoublesCount < tmpPnrDoubles.Count Then
                            pnrDoublesText &= vbCrLf & "...und weitere..."
                            Exit For
                        End If
                    Next

                    ' Cancel leaves yesNo False, so there is no commit and the transaction is
                    ' disposed unchanged.
                    yesNo = MsgBox(pnrDoublesText, MsgBoxStyle.OkCancel) = MsgBoxResult.Ok

                Else
                    ' With no duplicates there is nothing to act on; the transaction is disposed
                    ' without a commit.
                    MsgBox("Keine doppelten Punktnummern gefunden")
                    yesNo = False
                End If

                If yesNo = True Then
                    Select Case pActionType
                        Case "Select"
                            ' Making the blocks the implied selection lets a following command,
                            ' such as AGBlockManip.startCommand with its SelectImplied call, pick
                            ' them up directly.
                            Dim selIDs As ObjectIdCollection = New ObjectIdCollection
                            For Each tmpPnt As HMapObjects.HMapBlock In hPntsDoubles
                                selIDs.Add(tmpPnt.ObjID)
                            Next
                            ' A VB array bound is the upper index, so Count - 1 gives exactly
                            ' Count elements; the list is not empty here because yesNo can only be
                            ' True when duplicates were found.
                            Dim idsToSel(selIDs.Count - 1) As ObjectId
                            selIDs.CopyTo(idsToSel, 0)
                            doc.Editor.SetImpliedSelection(idsToSel)
                        Case "Renumber"


                            ' Each block gets getNextPNr of the previous number, so the first
                            ' block receives the number after the start value, not the start value
                            ' itself; every block in the list is renumbered, including one block
                            ' from each duplicate group.
                            Dim nextPnr As String = pRenumberPnrStart
                            ' A blank start value aborts renumbering, but the commit below still
                            ' runs, with no changes.
                            If String.IsNullOrWhiteSpace(nextPnr) = True Then
                                MsgBox("Keine Punktnummer für numerieren angegeben...Funktion abgebrochen")
                            Else
                                For Each tmpPnt As HMapObjects.HMapBlock In hPntsDoubles
                                    nextPnr = getNextPNr(nextPnr)
                                    tmpPnt("PNR") = nextPnr
                                    tmpPnt.saveCacheData(trans, False)
                                    ' Tracking the last number assigned lets the next run continue
                                    ' after it once saveAsDefaults stores it.
                                    pRenumberPnrStart = nextPnr
                                Next
                            End If
                        Case "Delete"
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Löschen mehrfach nicht implementiert (aktuell)", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    End Select

                    ' Committed for every action once the user confirmed.
                    trans.Commit()
                    doc.Editor.UpdateScreen()

                End If


            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            Finally
                '--> dispose transactions (AutoCAD recommendation)
                If Not trans Is Nothing Then
                    trans.Dispose()
                    trans = Nothing
                End If
                If Not doclock Is Nothing Then
                    doclock.Dispose()
                    doclock = Nothing
                End If
            End Try

            ' When messages were added they are shown and the settings are not saved, although the
            ' renumber start in memory may already have moved.
            If TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All) > lastMsg_msgID Then
                TORTERIOTools.TORTERIOMessaging.MessagesShow(lastMsg_msgID, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
            Else
                '--> no error occurred: save settings as defaults
                saveAsDefaults()
            End If

        End Function

        ''' <summary>
        ''' Saves the action and start number, mirrors the start number into the main form textbox,
        ''' and reassigns the grid so it refreshes; an exception after Save leaves the settings
        ''' already stored.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean
            Dim hasError As Boolean = False

            Try

                My.Settings.HMapAG_PunktPruefen_ActionType = pActionType
                My.Settings.AppForm_Point_VorgabePNR = pRenumberPnrStart
                My.Settings.Save()
                'Update Textbox on Mainform
                HMapLoad.HMapMainUI.TXT_Point_VorgabePNr.Text = pRenumberPnrStart

                pPG.SelectedObject = Me
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
        End Function
        ''' <summary>
        ''' With updateCommandNameOnly False this object is put into the grid; setCommandName runs
        ''' in both cases.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean _
                                                          , Optional ByVal NewBlockName As String = "") As Boolean


            If updateCommandNameOnly = False Then pPG.SelectedObject = Me
            setCommandName()
        End Function


#End Region

        ''' <summary>
        ''' Lets the grid show German labels while the property stores the internal values; both
        ''' arrays are parallel, so index i in one matches index i in the other.
        ''' </summary>
        Public Class ActionTypeConverter
            Inherits StringConverter
            Private pValuesToUse() As String = {"Select", "Renumber", "Delete"}
            Private pValuesToShow() As String = {"Selektieren", "neu numerieren", "löschen"}
            Private pColl As Collection
            Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As _
                    Boolean
                Return True
            End Function
            ''' <summary>
            ''' Exclusive values mean the grid offers only a dropdown and no free text entry.
            ''' </summary>
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
                Return True
            End Function
            ''' <summary>
            ''' The standard values are the internal values; the grid shows each one through
            ''' ConvertTo.
            ''' </summary>
            Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As _
                    StandardValuesCollection
                GetStandardValues = New StandardValuesCollection(pValuesToUse)
            End Function

            ''' <summary>
            ''' Maps a shown label back to its internal value by index, e.g. "neu numerieren" is
            ''' index 1 and gives "Renumber"; text that matches no label gives "Select".
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture _
                                                   As Globalization.CultureInfo, ByVal value As Object) As Object
                Dim retVal As String = "Select"
                Dim valueFoundRight As Boolean = False
                For i As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToShow(i) = CStr(value) Then '---> wichtig !!!! value=wert aus dropdown
                        retVal = pValuesToUse(i).ToString
                        valueFoundRight = True
                        Exit For
                    End If
                Next
                ConvertFrom = retVal
            End Function

            ''' <summary>
            ''' Maps an internal value to its label, e.g. "Delete" gives "löschen"; a value not in
            ''' the list gives an empty string.
            ''' </summary>
            Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture _
                                                           As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                Dim convertToShow As String = "" 'valuesToUse
                Dim valueFoundRight As Boolean = False
                For i As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    '--> übergebener wert gleich wert aus Liste welche benutzt wird? --> angezeigter string
                    If pValuesToUse(i) = value Then
                        convertToShow = pValuesToShow(i)
                        valueFoundRight = True
                        Exit For
                    End If
                Next

                ConvertTo = convertToShow
            End Function

        End Class

    End Class

#End Region

#Region "AGPunktZoom"


    ''' <summary>
    ''' Stores a point number and zoom factor and hands them to AppGlobal.zoomToPoint; it makes no
    ''' drawing edits of its own.
    ''' </summary>
    Public Class AGPunktZoom
        Inherits HMapClassesAG.HMapClassBaseAG

        Private Const thisCommandName = "AG_POINTSCHECK"

        Private pPnr As String
        Private pZoomFactor As Double

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
            'Default values must be read from corresponding commands
            pPnr = My.Settings.HMapAG_PunktZoom_Pnr
            pZoomFactor = My.Settings.HMapAG_PunktZoom_ZoomFactor
        End Sub
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As HMapClassesAG.ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            'Default values must be read from corresponding commands
            pPnr = My.Settings.HMapAG_PunktZoom_Pnr
            pZoomFactor = My.Settings.HMapAG_PunktZoom_ZoomFactor
        End Sub

#Region "Class Properties"

        <Description("Punktnummer für Suche/Zoom")>
        <Category("Punkt-/Block-Zoom")>
        <DisplayName("Punktnummer")>
        Public Property Pnr As String
            Set(value As String)
                pPnr = value
            End Set
            Get
                Return pPnr
            End Get
        End Property
        ''' <summary>
        ''' The setter rejects 0 and negative values with a message box and keeps the previous
        ''' factor, e.g. entering 0 while it is 2.5 leaves 2.5.
        ''' </summary>
        <Description("Zoomfaktor (je größer, umso kleiner das Symbol)")>
        <Category("Punkt-/Block-Zoom")>
        <DisplayName("ZoomFaktor")>
        Public Property ZoomFactor As Double
            Set(value As Double)
                If value <= 0 Then
                    MsgBox("Wert 'ZoomFaktor' muss > 0.0 sein")
                Else
                    pZoomFactor = value
                End If
            End Set
            Get
                Return pZoomFactor
            End Get
        End Property

#End Region

#Region "Class Functions"
        ''' <summary>
        ''' A blank number shows a message box and skips the zoom; since no log message is added,
        ''' saveAsDefaults still runs afterwards.
        ''' </summary>
        Public Function startCommand() As Boolean
            Dim lastMsg_msgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

            Dim doc As Document = Nothing
            Dim doclock As DocumentLock = Nothing
            Dim trans As Transaction = Nothing
            ' The transaction and lock are never set in this method, so Finally finds both
            ' Nothing.
            Try
                If String.IsNullOrWhiteSpace(pPnr) = True Then
                    MsgBox("Keine Punktnummer angegeben ... Funktion abgebrochen")
                Else
                    '--> call function to zoom to point
                    AppGlobal.zoomToPoint(pPnr, True, pZoomFactor)


                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            Finally
                '--> dispose transactions (AutoCAD recommendation)
                If Not trans Is Nothing Then
                    trans.Dispose()
                    trans = Nothing
                End If
                If Not doclock Is Nothing Then
                    doclock.Dispose()
                    doclock = Nothing
                End If
            End Try

            ' Settings are saved only when the zoom added no messages.
            If TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All) > lastMsg_msgID Then
                TORTERIOTools.TORTERIOMessaging.MessagesShow(lastMsg_msgID, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
            Else
                '--> no error occurred: save settings as defaults
                saveAsDefaults()
            End If

        End Function

        ''' <summary>
        ''' Stores the point number and zoom factor; a failure is logged and not rethrown.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean
            Dim hasError As Boolean = False

            Try

                My.Settings.HMapAG_PunktZoom_Pnr = pPnr
                My.Settings.HMapAG_PunktZoom_ZoomFactor = pZoomFactor

                My.Settings.Save()
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
        End Function

        ''' <summary>
        ''' With updateCommandNameOnly False this object is put into the grid; setCommandName runs
        ''' in both cases.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean _
                                                          , Optional ByVal NewBlockName As String = "") As Boolean

            If updateCommandNameOnly = False Then pPG.SelectedObject = Me
            setCommandName()
        End Function


#End Region

    End Class

#End Region

    Partial Public Class AGPunktDrawOrder
        Inherits HMapClassesAG.HMapClassBaseAG

        Private Const thisCommandName = "AG_DRAWORDER"

        ''' <summary>
        ''' Only passes the command name to the base class; this class loads and saves no settings.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As HMapClassesAG.ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

#Region "Class Properties"

        ''' <summary>
        ''' The only grid property is this fixed read-only hint telling the user to start the
        ''' command directly.
        ''' </summary>
        <Description("Keine Eigenschaften / Klick auf 'Start / OK'")>
        <Category("Info")>
        <DisplayName("Info")>
        Public ReadOnly Property Info As String
            Get
                Return "Keine Eigenschaften / Klick auf 'Start / OK'"
            End Get
        End Property

#End Region

    End Class

End Class
