' Keeps shared handles to whichever drawing is active in the host CAD application: the Document,
' its database and editor, COM wrappers and the TORTERIO editor and database event relays.
' Assigning the document collection, a document becoming current, or a document beginning to close
' all go through setAcadDocToCurrent, which rebuilds these references and re-attaches the close
' handler, after which AcadDocChanged is raised when the bound drawing changed. Selection and
' modification events from the relays become an HMapSelection of model-space objects that is
' handed to AppGlobal. EnableEvents is lowered around each handler's own database work and raised
' again afterwards. COM command and file-drop events handle DROPGEOM inserts and file drops, and
' further methods read and write drawing-level settings as XData on the model space record and
' register the XData application names they use.
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.HMap.HMapObjects
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

''' <summary>
''' All state and most members are Shared, so every instance works on the same document; an instance
''' only adds the constructor, myFinalize, AcadIsQuiescent and the drawing-property accessors.
''' </summary>
Public Class AcadDocHandler

    ' *** api and data structures for object identification at insertion point
    Private Declare Function GetWindowRect Lib "user32" (ByVal HWnd As Integer, ByRef lpRect As myApiRECT) As Integer
    ''' <summary>
    ''' ChildWindowFromPoint returns the child window containing a point given relative to the
    ''' parent, the parent itself when the point lies on no child, or zero when the point is outside
    ''' the parent.
    ''' </summary>
    Private Declare Function ChildWindowFromPoint Lib "user32" (ByVal HWnd As Integer, ByVal xPoint As Integer, ByVal yPoint As Integer) As Integer
    Public Structure myApiPOINT
        Dim X As Integer
        Dim Y As Integer
    End Structure
    ''' <summary>
    ''' Filled by GetWindowRect with screen coordinates of the window's outer edges.
    ''' </summary>
    Public Structure myApiRECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure
    ' *** end api and data structures for object identification for insertion point
    Public Sub New(ByRef AcadDocMan As Document.DocumentCollection)
        ' Assigning through the shared property rather than the field runs setAcadDocToCurrent at
        ' once, so the handler is bound to the active document as soon as it is constructed.
        AcadDocHandler.AcadDocMan = AcadDocMan
    End Sub
    Public Sub myFinalize()
        ' The editor relay is shut down first; clearing the collection afterwards detaches the
        ' WithEvents handlers and, through the setter, runs setAcadDocToCurrent with no
        ' collection, which also exits the database relay and drops the document and COM
        ' references.
        TORTERIO.TORTERIOAcadConn.TORTERIOAcDocED.SharedExit()
        AcadDocHandler.AcadDocMan = Nothing
        Return
    End Sub

    ''' <summary>
    ''' Raised only when setAcadDocToCurrent returned True after DocumentBecameCurrent or
    ''' BeginDocumentClose.
    ''' </summary>
    Public Shared Event AcadDocChanged()
    Public Shared Event HMapSelectionChanged(ModelSpaceObjectsSelected As HMapSelection)


#Region "AcadDocMan-Property"
    ''' <summary>
    ''' Declared WithEvents, so assigning a collection attaches pAcad_DocumentBecameCurrent and
    ''' assigning Nothing detaches it.
    ''' </summary>
    Private Shared WithEvents pAcadDocMan As Document.DocumentCollection
    Public Shared Property AcadDocMan As Document.DocumentCollection
        Get
            Return pAcadDocMan
        End Get
        Set(value As Document.DocumentCollection)
            Try
                pAcadDocMan = value
            Catch ex As Exception
            End Try
            ' Rebinding runs on every assignment, including Nothing, which unbinds everything.
            setAcadDocToCurrent()
        End Set
    End Property
#End Region
#Region "AcadDoc-Properties"
    Private Shared ppAcadDoc As Document
    ''' <summary>
    ''' True while ppAcadDoc carries the BeginDocumentClose handler, so the pAcadDoc setter removes
    ''' it exactly once before switching documents.
    ''' </summary>
    Private Shared ppAcadDocEventsInitialized As Boolean = False
    Private Shared pHMapDGMIsAccessable As Boolean = False
    ''' <summary>
    ''' AcadDoc, Zugriff auf zeichenrelevante Daten
    ''' </summary>
    ''' <returns>Bricscad.Document </returns>
    Private Shared Property pAcadDoc As Document
        Get
            Return ppAcadDoc
        End Get
        Set(ByVal value As Document)

            'Events deinitialisieren:
            If ppAcadDocEventsInitialized Then
                ' The handler is removed only from a document that is still alive; the flag is
                ' cleared in Finally even if removal throws, so a failed removal never stops the
                ' next document from being attached.
                Try
                    If Not ppAcadDoc.IsDisposed Then
                        Debug.WriteLine("RemoveHandler-BeginDocumentClose: " & ppAcadDoc.Name)
                        RemoveHandler ppAcadDoc.BeginDocumentClose, AddressOf pAcad_BeginDocumentClose
                    End If
                Catch ex As Exception
                Finally
                    ppAcadDocEventsInitialized = False
                End Try
            End If

            If ppAcadDoc IsNot Nothing Then ppAcadDoc = Nothing
            ' Assigning Nothing leaves the field empty; any other value replaces the old document.
            If value IsNot Nothing Then ppAcadDoc = value
            'Events initialisieren:
            If ppAcadDoc IsNot Nothing AndAlso Not ppAcadDoc.IsDisposed Then
                ' A handler is attached only to a live document, so after this setter the flag is
                ' True exactly when the held document has the close handler.
                Try
                    Debug.WriteLine("AddHandler-BeginDocumentClose: " & ppAcadDoc.Name)
                    AddHandler ppAcadDoc.BeginDocumentClose, AddressOf pAcad_BeginDocumentClose
                    ppAcadDocEventsInitialized = True
                Catch ex As Exception
                End Try
            End If

        End Set
    End Property
    ''' <summary>
    ''' AcadDoc, Zugriff auf zeichenrelevante Daten
    ''' </summary>
    ''' <returns>Bricscad.Document </returns>
    Public Shared ReadOnly Property AcadDoc As Document
        Get
            ' Binds lazily when nothing is held yet but the collection already has an active
            ' document, for example before any DocumentBecameCurrent has arrived.
            If ppAcadDoc Is Nothing AndAlso pAcadDocMan IsNot Nothing AndAlso pAcadDocMan.MdiActiveDocument IsNot Nothing Then
                setAcadDocToCurrent()
            End If
            If ppAcadDoc IsNot Nothing Then Return ppAcadDoc
            Return Nothing
        End Get
    End Property
    Public Shared ReadOnly Property AcadDocDB As Database
        Get
            ' Returns Nothing instead of throwing while no document is bound; callers must check
            ' the result.
            If ppAcadDoc IsNot Nothing Then Return ppAcadDoc.Database
            Return Nothing
        End Get
    End Property
    Public Shared ReadOnly Property AcadDocED As Editor
        Get
            If ppAcadDoc IsNot Nothing Then Return ppAcadDoc.Editor
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property AcadIsQuiescent As Boolean
        Get
            ' Without a bound document the editor is reported as idle.
            If ppAcadDoc IsNot Nothing Then Return ppAcadDoc.Editor.IsQuiescent
            Return True
        End Get
    End Property
    Public Shared ReadOnly Property AcadDocCOM As BricscadApp.IAcadDocument
        Get
            ' The COM document is built through AcadVersionSpecific on every read, not cached.
            If pAcadDoc IsNot Nothing Then Return AcadVersionSpecific.getAcadDocCOM(pAcadDoc, False)
            Return Nothing
        End Get
    End Property
    Public Shared ReadOnly Property AcadAppCOM As BricscadApp.AcadApplication
        Get
            ' AcadDocCOM is read twice here, so the COM document is obtained twice per call.
            If AcadDocCOM IsNot Nothing Then Return AcadDocCOM.Application
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Pickfirst selection translated into HMap objects; it is finalized and replaced by selection
    ''' changes and by document switches, and is Nothing while nothing applicable is selected.
    ''' </summary>
    Private Shared pHMapSelectedObjects As HMapSelection
    Public Shared ReadOnly Property HMapSelectedObjects() As HMapSelection
        Get
            Return pHMapSelectedObjects
        End Get
    End Property


#End Region

#Region "AcadDocMan-Eventhandling"
    ''' <summary>
    ''' Assigning these WithEvents fields in setAcadDocToCurrent attaches the COM command and
    ''' file-drop handlers and the relay handlers for selection, modification, appending and system
    ''' variables.
    ''' </summary>
    Private Shared WithEvents pAcadAppCOM As BricscadApp.AcadApplication
    Private Shared WithEvents pAcadDocED_TORTERIO As TORTERIOAcadConn.TORTERIOAcDocED
    Private Shared WithEvents pAcadDocDB_TORTERIO As TORTERIOAcadConn.TORTERIOAcDocDB
    ''' <summary>
    ''' Rebinds every shared reference to the collection's active document and returns True when the
    ''' bound document's name changed. DocumentClosing is the document raising BeginDocumentClose;
    ''' when it has the same name as the document bound until now, nothing is rebound, pAcadDoc
    ''' stays Nothing and False is returned.
    ''' </summary>
    Private Shared Function setAcadDocToCurrent(Optional DocumentClosing As Document = Nothing) As Boolean
        setAcadDocToCurrent = True
        ' Events stay suppressed during the switch and are re-enabled at the end only if a
        ' document ended up bound, so with no document EnableEvents remains False.
        EnableEvents = False

        ' The old selection belongs to the old drawing, so it is finalized and AppGlobal is told
        ' the selection is now empty.
        If pHMapSelectedObjects IsNot Nothing Then
            pHMapSelectedObjects.myFinalize()
            pHMapSelectedObjects = Nothing
            AppGlobal.AcadSelectionChanged(Nothing)
        End If

        ' No collection or no active document: both relays are shut down and the document and COM
        ' references dropped.
        If pAcadDocMan Is Nothing OrElse pAcadDocMan.MdiActiveDocument Is Nothing Then
            TORTERIOAcadConn.TORTERIOAcDocED.SharedExit()
            TORTERIOAcadConn.TORTERIOAcDocDB.SharedExit()
            Try
                If pAcadDoc IsNot Nothing Then pAcadDoc = Nothing
            Catch ex As Exception
            End Try
            Try
                pAcadAppCOM = Nothing
            Catch ex As Exception
            End Try
        Else
            Try
                ' The name is read inside its own Try since the old document may already be
                ' disposed; an empty name is compared instead.
                Dim AcDocNameOld As String = ""
                If pAcadDoc IsNot Nothing Then
                    Try
                        AcDocNameOld = pAcadDoc.Name
                    Catch ex As Exception
                    End Try
                End If
                ' Clearing first runs the setter, which detaches the close handler from the old
                ' document before a new one is attached.
                pAcadDoc = Nothing

                ' Examples: bound A and A is closing gives False with nothing bound; bound A and B
                ' became current binds B and returns True; bound A and A is current again rebinds
                ' A and returns False.
                If DocumentClosing Is Nothing OrElse DocumentClosing.Name <> AcDocNameOld Then
                    pAcadDoc = pAcadDocMan.MdiActiveDocument
                    pAcadAppCOM = TORTERIOAcConn.AcadAppCOM
                    ' Both relays are re-initialised for the new document; the WithEvents
                    ' assignments move the relay handlers onto the new instances.
                    pAcadDocED_TORTERIO = TORTERIOAcDocED.SharedInit(pAcadDoc)
                    pAcadDocDB_TORTERIO = TORTERIOAcDocDB.SharedInit(pAcadDoc)
                    AppGlobal.setVlxSettings(0)
                    setAcadDocToCurrent = pAcadDoc.Name <> AcDocNameOld
                Else
                    'unveränderter zustand
                    setAcadDocToCurrent = False
                End If
            Catch ex As System.Exception
                ' On any failure nothing stays bound; the result keeps its initial True, so
                ' callers still raise AcadDocChanged.
                Try
                    pAcadDoc = Nothing
                    pAcadAppCOM = Nothing
                Catch ex2 As Exception
                End Try
            End Try
        End If
        If pAcadDoc IsNot Nothing Then EnableEvents = True
    End Function
    Private Shared pEnableEvents As Boolean = True
    ''' <summary>
    ''' Setting the flag also pushes it to the running editor and database relay instances, so their
    ''' own event evaluation follows this value.
    ''' </summary>
    Public Shared Property EnableEvents As Boolean
        Get
            Return pEnableEvents
        End Get
        Set(value As Boolean)
            If TORTERIOAcDocED.RunningInstance IsNot Nothing Then TORTERIOAcDocED.RunningInstance.EnableEvents = value
            If TORTERIOAcDocDB.RunningInstance IsNot Nothing Then TORTERIOAcDocDB.RunningInstance.EnableEvents = value
            pEnableEvents = value
        End Set
    End Property
    Private Shared Sub pAcad_DocumentBecameCurrent(sender As Object, e As Bricscad.ApplicationServices.DocumentCollectionEventArgs) Handles pAcadDocMan.DocumentBecameCurrent
        ' Only reacts when the event's document matches, by name, the document TORTERIOAcConn
        ' reports as current.
        If e.Document IsNot Nothing AndAlso TORTERIOAcConn.AcadDocument_Current IsNot Nothing AndAlso e.Document.Name = TORTERIOAcConn.AcadDocument_Current.Name Then
            ' On a real switch the XData application names are registered in the newly bound
            ' drawing, using its own lock and transaction, before listeners are notified.
            If setAcadDocToCurrent() Then
                RegEEDAppNames(Nothing)
                RaiseEvent AcadDocChanged()
            End If
        End If
    End Sub
    Private Shared Sub pAcad_BeginDocumentClose(ByVal sender As Object, ByVal e As Bricscad.ApplicationServices.DocumentBeginCloseEventArgs)
        ' Debug output only; it names the file of the document bound before the switch.
        Debug.WriteLine("AcadDocHandler-BeginDocumentClose: " & IIf(AcadDocDB IsNot Nothing, AcadDocDB.Filename, "no active doc").ToString)
        ' The sender is the closing document and is passed on so that setAcadDocToCurrent does not
        ' rebind it.
        If setAcadDocToCurrent(TryCast(sender, Bricscad.ApplicationServices.Document)) Then
            RaiseEvent AcadDocChanged()
        End If
    End Sub
    Private Shared Sub pAcad_CloseWillStart(ByVal sender As Object, ByVal e As System.EventArgs)
        pAcadDoc = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds pHMapSelectedObjects from the editor's pickfirst set. The previous selection is
    ''' finalized first, even when events are off, so no selection from before the change survives.
    ''' </summary>
    Friend Shared Sub pAcad_SelectionChanged() Handles pAcadDocED_TORTERIO.SelectionChanged
        If pHMapSelectedObjects IsNot Nothing Then
            pHMapSelectedObjects.myFinalize()
            pHMapSelectedObjects = Nothing
        End If
        ' EnableEvents is lowered for the whole evaluation so that the relay events raised by this
        ' work are not evaluated by this or the other handlers.
        If EnableEvents AndAlso AcadDocCOM IsNot Nothing Then
            EnableEvents = False
            Dim selobjs As SelectionSet = Nothing
            Try
                Dim selresult As PromptSelectionResult = pAcadDocED_TORTERIO.AcadDocED.SelectImplied()
                ' An empty or failed prompt leaves selobjs Nothing, in which case the Finally
                ' block below does nothing and AppGlobal is not called.
                If selresult.Status = PromptStatus.OK AndAlso selresult.Value.GetObjectIds.Length > 0 Then selobjs = selresult.Value
            Catch ex As System.Exception
                ' Errors are logged, announced on the command line, and the command prompt is
                ' shown again.
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error getting pickfirst-selectionset", "TORTERIO.HMap.AcadDocHandler.pAcadDocED_TORTERIO.SelectionChanged", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                pAcadDocED_TORTERIO.AcadDocED.WriteMessage(vbCrLf & "Fehler bei Objektauswertung" & vbCrLf)
                If pHMapSelectedObjects IsNot Nothing Then pHMapSelectedObjects.myFinalize()
                pHMapSelectedObjects = Nothing
                TORTERIOAcConn.AcSendCommandPrompt()
            Finally
                ' This Finally also runs after the Catch; selobjs is then still Nothing because
                ' SelectImplied threw before it was set.
                If selobjs IsNot Nothing Then
                    Dim acTrans As Transaction = Nothing
                    Try
                        acTrans = AcadDocDB.TransactionManager.StartTransaction()
                        ' Only entities whose owner is model space are translated; entities in
                        ' paper space or in block definitions are skipped.
                        Dim ModelSpaceID As ObjectId = TORTERIOAcTools.getModelSpaceID(AcadDoc.Database)

                        pHMapSelectedObjects = New HMapSelection
                        For Each acID As ObjectId In selobjs.GetObjectIds()
                            ' Ids that are invalid or already erased are skipped without opening
                            ' them.
                            If acID.IsValid AndAlso Not acID.IsErased Then
                                Dim acObj As DBObject = TORTERIOAcTools.getObjectByObjectID(acTrans, acID, OpenMode.ForRead)
                                If acObj.OwnerId = ModelSpaceID Then
                                    ' getHMapSelFromDBObj adds what it recognises to
                                    ' pHMapSelectedObjects in place.
                                    HMapObjects.getHMapSelFromDBObj(acTrans, AcadDoc, acObj, pHMapSelectedObjects)
                                End If
                            End If
                        Next
                        acTrans.Commit()
                        HMapObjects.ProfileInactiveWarning_SendNow()
                    Catch ex As System.Exception
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Auswertung PickFirstSelectionSet", "TORTERIO.HMap.AcadDocHandler.pAcad_SelectionChanged", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.ErrorLog, False, Nothing)
                        If pHMapSelectedObjects IsNot Nothing Then pHMapSelectedObjects.myFinalize()
                        pHMapSelectedObjects = Nothing
                    Finally
                        If acTrans IsNot Nothing Then
                            acTrans.Dispose()
                            acTrans = Nothing
                        End If
                        ' AppGlobal always hears the outcome of an evaluation, getting Nothing
                        ' when the evaluation failed.
                        AppGlobal.AcadSelectionChanged(pHMapSelectedObjects)
                    End Try
                End If
            End Try
            EnableEvents = True
        End If
    End Sub

    ''' <summary>
    ''' Receives the ids collected by the database relay, translates those of model-space entities
    ''' into a temporary HMapSelection and, if any HMap object was found, updates the geometry of
    ''' the selection with updateObjectGeoms. The document is locked for the duration of the
    ''' transaction.
    ''' </summary>
    Private Shared Sub pAcad_ObjectModified(ByRef ObjIDs As System.Collections.ICollection) Handles pAcadDocDB_TORTERIO.ObjectModified
        If EnableEvents Then
            EnableEvents = False
            If ObjIDs IsNot Nothing AndAlso ObjIDs.Count > 0 Then
                Dim ModObjsID As ObjectIdCollection = DirectCast(ObjIDs, ObjectIdCollection)
                '================================================================================
                Dim AcDocLock As DocumentLock = Nothing
                Dim acTrans As Transaction = Nothing
                Try
                    'locking
                    AcDocLock = AcadDoc.LockDocument
                    acTrans = AcadDocDB.TransactionManager.StartTransaction()
                    Dim ModelSpaceID As ObjectId = TORTERIOAcTools.getModelSpaceID(AcadDoc.Database)

                    If ModelSpaceID.IsValid Then
                        Dim hasChanged As Boolean = False
                        Dim newSel As New HMapSelection
                        ' Same filtering as the selection handler: valid, not erased, owned by
                        ' model space.
                        For lCount = 0 To ModObjsID.Count - 1
                            Dim acId As ObjectId = ModObjsID(lCount)
                            If acId.IsValid AndAlso Not acId.IsErased Then
                                Dim acObj As DBObject = TORTERIOAcTools.getObjectByObjectID(acTrans, acId, OpenMode.ForRead)
                                If acObj.OwnerId = ModelSpaceID Then
                                    HMapObjects.getHMapSelFromDBObj(acTrans, AcadDoc, acObj, newSel)
                                End If
                            End If
                        Next
                        ' Commit happens only when the selection holds objects; otherwise the
                        ' transaction is disposed uncommitted in Finally, which discards it.
                        If newSel IsNot Nothing AndAlso newSel.Count("") > 0 Then
                            HMapObjects.ProfileInactiveWarning_SendNow()
                            HMapSelection.updateObjectGeoms(acTrans, AcadDoc, newSel, ModObjsID)
                            acTrans.Commit()
                        End If
                        ' cleanObjColl runs after every evaluation with a valid model space,
                        ' whether or not anything was committed.
                        If TORTERIOAcDocDB.RunningInstance IsNot Nothing Then TORTERIOAcDocDB.RunningInstance.cleanObjColl()
                    End If

                Catch ex As System.Exception
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Auswertung von ModifiedObjects", "TORTERIO.HMap.AcadDocHandler.pAcad_ObjectModified", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.ErrorLog, False, Nothing)
                Finally
                    If acTrans IsNot Nothing Then
                        acTrans.Dispose()
                        acTrans = Nothing
                    End If
                    If AcDocLock IsNot Nothing Then
                        AcDocLock.Dispose()
                        AcDocLock = Nothing
                    End If
                End Try
                '================================================================================
            End If
            EnableEvents = True
        Else
            ' With events off the collected modifications are cleaned instead of evaluated, so
            ' changes made while suppressed are not evaluated later.
            If TORTERIOAcDocDB.RunningInstance IsNot Nothing Then TORTERIOAcDocDB.RunningInstance.cleanObjColl()
        End If
    End Sub

    ''' <summary>
    ''' Upper-cased name of the running command, set by CommandBegin and cleared by CommandEnd; UNDO
    ''' is ignored at both ends, so an UNDO inside a command keeps the outer name.
    ''' </summary>
    Private Shared pActiveCommand As String = ""
    Private Shared Sub pAcad_ObjectAppended(ByRef DBObj As DBObject) Handles pAcadDocDB_TORTERIO.ObjectAppended
        ' XData is stripped only while a command is running whose name does not start with HMAP,
        ' and only for objects whose exact type is not BlockReference; types derived from
        ' BlockReference are still stripped. Example: an HMap-tagged polyline created by COPY
        ' loses its HMap XData.
        If EnableEvents AndAlso pActiveCommand.Length > 0 AndAlso Not DBObj.GetType.Equals(GetType(BlockReference)) AndAlso Not pActiveCommand.StartsWith("HMAP") Then
            pAcadDoc_ObjectAppended_RemoveXData(DBObj)
        End If
    End Sub
#End Region

#Region "EnableEvents"

    ''' <summary>
    ''' Remembers that the USERS5 marker switched evaluation off, so only a change away from the
    ''' marker turns it back on.
    ''' </summary>
    Private Shared pTORTERIO_DkmInActive As Boolean = False

    ''' <summary>
    ''' When USERS5 holds the text TORTERIO_DkmInActive, the handler stops evaluating events until
    ''' USERS5 is set to any other value. Setting it back resumes evaluation and drops the
    ''' modifications collected meanwhile. The flag is changed through pEnableEvents, not through
    ''' EnableEvents, so the running ED and DB instances keep their own EnableEvents value.
    ''' </summary>
    Private Shared Sub pAcad_SysvarChanged(ByRef SysvarName As String) Handles pAcadDocDB_TORTERIO.SysVarChanged
        If pEnableEvents Then
            ' CANNOSCALE and CVPORT changes are forwarded to AppGlobal only while evaluation is
            ' on.
            Select Case SysvarName.ToUpper()
                Case "CANNOSCALE"
                    AppGlobal.AcadSysvarChanged_CANNOSCALE()
                Case "CVPORT"
                    AppGlobal.AcadSysvarChanged_CVPORT()
            End Select
        End If
        ' This check runs regardless of the event flag, so the marker can switch evaluation back
        ' on while it is off; the name comparison here is case-sensitive, unlike the Select above.
        If SysvarName = "USERS5" Then
            If Bricscad.ApplicationServices.Application.GetSystemVariable("USERS5").ToString = "TORTERIO_DkmInActive" Then
                pTORTERIO_DkmInActive = True
                pEnableEvents = False
            ElseIf pTORTERIO_DkmInActive Then
                pEnableEvents = True
                pTORTERIO_DkmInActive = False
                pAcadDocDB_TORTERIO.cleanObjColl()
            End If
        End If
    End Sub

#End Region


#Region "AcadAppCOM"
    ''' <summary>
    ''' ATTREQ value read when DROPGEOM begins and written back when it ends.
    ''' </summary>
    Private Shared pAttReq As Integer

    ''' <summary>
    ''' Walks down the child windows under the cursor, starting at the drawing window, until no
    ''' deeper child is found. If the cursor lies in the last child found, the drop is handed to
    ''' AppGlobal.AcadInsertSimulate and its result decides Cancel; otherwise the host handles the
    ''' drop itself.
    ''' </summary>
    Private Shared Sub pAcadAppCOM_BeginFileDrop(FileName As String, ByRef Cancel As Boolean) Handles pAcadAppCOM.BeginFileDrop
        Try
            '==>Prüfen, ob der Dateieinfüge-Insert auf einem Blockreferenz-Objekt abgesetzt wurde.
            Dim p As Drawing.Point = Windows.Forms.Cursor.Position
            Dim WHnd_Ebene2 As Integer = AcadVersionSpecific.getDocumentWindowHandle(pAcadAppCOM)
            Dim ObjRect_VorCrs As myApiRECT
            GetWindowRect(WHnd_Ebene2, ObjRect_VorCrs)

            Dim WHnd_Ebene3 As Integer, ObjRect_Acad As myApiRECT
            '===>Welches Fensterobjekt der Ebene 3 wurde angeklickt? 
            'Ebene3-Objekte kommen wahrscheinlich aus ProgressBar-Geschichten, Drag-Bilder, ...
            While True
                ' Converts the screen point to coordinates relative to the current window's
                ' top-left corner; for example cursor 500,400 with window left 100 and top 80
                ' gives 400,320.
                Dim myApiPoint_HitPoint As New System.Drawing.Point(p.X - ObjRect_VorCrs.Left, p.Y - ObjRect_VorCrs.Top)
                WHnd_Ebene3 = ChildWindowFromPoint(WHnd_Ebene2, myApiPoint_HitPoint.X, myApiPoint_HitPoint.Y)
                ' The walk stops when no window is hit or the hit is the parent itself, meaning
                ' the deepest window under the cursor has been reached.
                If WHnd_Ebene3 <= 0 Then
                    GoTo AnklickenObjFehlgeschlagen
                ElseIf WHnd_Ebene2 = WHnd_Ebene3 Then
                    GoTo AnklickenObjFehlgeschlagen
                End If

                ' Descends one level: the child becomes the parent for the next probe and its
                ' rectangle the new origin.
                GetWindowRect(WHnd_Ebene3, ObjRect_Acad)
                WHnd_Ebene2 = WHnd_Ebene3
                ObjRect_VorCrs = ObjRect_Acad
            End While

AnklickenObjFehlgeschlagen:
            ' ObjRect_Acad holds the rectangle of the last child found; if the first probe already
            ' failed it still has its default value.
            If p.X >= ObjRect_Acad.Left AndAlso p.Y >= ObjRect_Acad.Top AndAlso p.X <= ObjRect_Acad.Right AndAlso p.Y <= ObjRect_Acad.Bottom Then
                Cancel = AppGlobal.AcadInsertSimulate(FileName, False, Nothing, True, "")
            Else
                Cancel = False
            End If
        Catch ex As Exception
            ' Any error lets the host handle the drop normally.
            Cancel = False
        End Try

    End Sub

    ''' <summary>
    ''' Model space entity count taken when DROPGEOM begins; -1 until then.
    ''' </summary>
    Private Shared pModSpaceCount As Integer = -1
    Private Shared pDropGeomIsActive As Boolean = False
    Private Shared Sub pAcadAppCOM_CommandBegin(CommandName As String) Handles pAcadAppCOM.CommandBegin
        ' The command name is compared exactly here, while UNDO below is compared upper-cased.
        If CommandName = "DROPGEOM" Then
            pModSpaceCount = CType(pAcadAppCOM.ActiveDocument, BricscadApp.IAcadDocument).ModelSpace.Count
            pDropGeomIsActive = True
            pAttReq = CInt(CType(pAcadAppCOM.ActiveDocument, BricscadApp.IAcadDocument).GetVariable("ATTREQ"))
        End If
        If Not CommandName.ToUpper = "UNDO" Then
            pActiveCommand = CommandName.ToUpper
        End If
    End Sub

    Private Shared Sub pAcadAppCOM_CommandEnd(CommandName As String) Handles pAcadAppCOM.CommandEnd
        ' A larger count at the end means DROPGEOM added entities, and the last model space item
        ' is taken as the inserted one; for example 120 before and 121 after checks item 120.
        If CommandName = "DROPGEOM" AndAlso pDropGeomIsActive AndAlso CType(pAcadAppCOM.ActiveDocument, BricscadApp.IAcadDocument).ModelSpace.Count > pModSpaceCount Then
            Dim EntityobjAcad As BricscadDb.AcadEntity = CType(pAcadAppCOM.ActiveDocument, BricscadApp.IAcadDocument).ModelSpace.Item(CType(pAcadAppCOM.ActiveDocument, BricscadApp.IAcadDocument).ModelSpace.Count - 1)
            If TypeOf EntityobjAcad Is BricscadDb.AcadBlockReference Then
                Dim BlkRefobjAcad As BricscadDb.AcadBlockReference = DirectCast(EntityobjAcad, BricscadDb.AcadBlockReference)
                ' Only blocks known to HMapSymbols are handed to the insert simulation.
                If HMapSymbols.torteRioMapKnownBlock(BlkRefobjAcad.Name, False, False) Then
                    AppGlobal.AcadInsertSimulate(BlkRefobjAcad)
                End If
            End If
        End If
        ' ATTREQ is restored at the first CommandEnd after DROPGEOM began, even when nothing was
        ' inserted.
        If pDropGeomIsActive Then
            pDropGeomIsActive = False
            CType(pAcadAppCOM.ActiveDocument, BricscadApp.IAcadDocument).SetVariable("ATTREQ", pAttReq)
        End If
        If Not CommandName.ToUpper = "UNDO" Then
            pActiveCommand = ""
        End If
    End Sub
#End Region

#Region "AcadDB"
    ''' <summary>
    ''' Removes from a newly appended object every XData application whose name starts with HMAP,
    ''' compared upper-cased, by assigning through COM an XData list that holds only that
    ''' application name. The previous EnableEvents value is saved and restored so this work is not
    ''' evaluated by the event handlers.
    ''' </summary>
    Private Shared Sub pAcadDoc_ObjectAppended_RemoveXData(ByRef DBObj As DBObject)
        If DBObj.XData IsNot Nothing Then
            Dim EnableEventsOld As Boolean = EnableEvents
            EnableEvents = False
            Dim xdatahmapArr() As Teigha.DatabaseServices.TypedValue = DBObj.XData.AsArray()
            ' Nothing is removed unless some application name contains HMAP anywhere; then only
            ' names starting with HMAP are removed. Example: applications HMapPoint and XHMAP give
            ' a match, and only HMapPoint is cleared.
            If xdatahmapArr IsNot Nothing AndAlso Not xdatahmapArr.GetUpperBound(0) < 0 Then
                Dim hmapEntityFound As Boolean = False
                For Each xdata In xdatahmapArr
                    If xdata.TypeCode = 1001 AndAlso xdata.Value.ToString.ToUpper Like "*HMAP*" Then
                        hmapEntityFound = True
                        Exit For
                    End If
                Next
                If hmapEntityFound Then

                    Dim xdataRegAppName As New ArrayList
                    For Each xdata In xdatahmapArr
                        If xdata.TypeCode = 1001 AndAlso xdata.Value.ToString.ToUpper Like "HMAP*" Then
                            xdataRegAppName.Add(xdata.Value.ToString)
                        End If
                    Next

                    Dim acTrans As Transaction = DBObj.Database.TransactionManager.StartTransaction()
                    Try
                    Dim TypeValueCode_Out(0) As Short
                    Dim TypeValueValue_Out(0) As Object
                    ' The object is opened for write in this transaction before its COM wrapper is
                    ' used to change XData.
                    Dim acEntObj As DBObject = TORTERIOAcTools.getObjectByObjectID(acTrans, DBObj.ObjectId, OpenMode.ForWrite)
                    Dim acEnt As BricscadDb.AcadEntity = acEntObj.AcadObject
                    For Each str As String In xdataRegAppName
                        TypeValueCode_Out(0) = 1001
                        TypeValueValue_Out(0) = str
                        Try
                            acEnt.SetXData(TypeValueCode_Out, TypeValueValue_Out) 'leere XData zuweisen löscht die entsprechenden AppData
                        Catch ex As Exception
                            Debug.Print(ex.Message)
                        End Try
                    Next
                    ' After Commit and Dispose the variable is Nothing, so the Finally block does
                    ' not dispose it a second time.
                    If acTrans IsNot Nothing Then acTrans.Commit() : acTrans.Dispose() : acTrans = Nothing
                    Finally
                        If acTrans IsNot Nothing Then acTrans.Dispose() : acTrans = Nothing
                        EnableEvents = EnableEventsOld
                    End Try
                End If
            End If
            EnableEvents = EnableEventsOld
        End If
    End Sub
    ''' <summary>
    ''' Reads the HMapDWG XData on the model space record in the layout setDwgHMapProperties writes:
    ''' index 0 application name, 1 scale, 2 user, 3 active annotation scale names, 4 enabled flag.
    ''' </summary>
    Public Sub getDwgHMapProperties(ByRef HMapScale As Double, _
                              ByRef HMapUser As String, _
                              ByRef HMapAnnoScaleNamesActive() As String, _
                              ByRef HMapAnnoScaleNamesEnabled As Boolean)
        Dim tmpHMapScale As Double = 0
        Dim tmpHMapUser As String = ""

        ' Without a document the scale is still returned as 0 and the user as empty, while the
        ' annotation outputs are left untouched.
        If AcadDoc IsNot Nothing Then
            Dim acTrans As Transaction = Nothing
            Try
                acTrans = AcadDoc.Database.TransactionManager.StartTransaction()
                Dim acMSBlkRec As BlockTableRecord = TORTERIOAcTools.getModelSpace(acTrans, AcadDoc.Database, OpenMode.ForRead)

                If acMSBlkRec IsNot Nothing AndAlso acMSBlkRec.XData IsNot Nothing Then
                    Dim typedvalues As ResultBuffer = acMSBlkRec.GetXDataForApplication("HMapDWG")
                    Dim typedvaluesArray() As TypedValue = Nothing
                    If typedvalues IsNot Nothing Then typedvaluesArray = typedvalues.AsArray
                    If typedvaluesArray IsNot Nothing AndAlso typedvaluesArray.Length > 0 Then
                        tmpHMapScale = CDbl(typedvaluesArray(1).Value)
                        tmpHMapUser = typedvaluesArray(2).Value.ToString

                        ' A record with only application name, scale and user leaves annotation
                        ' scaling disabled with an empty name list.
                        If Not typedvaluesArray.Length < 4 Then
                            HMapAnnoScaleNamesActive = F_HMapScaleListEdit.ScaleNamesToArr(typedvaluesArray(3).Value.ToString)
                            HMapAnnoScaleNamesEnabled = CInt(typedvaluesArray(4).Value) = 1
                        Else
                            'Not MsIsAnnotive => no AnnoScale-activation
                            ReDim HMapAnnoScaleNamesActive(-1)
                            HMapAnnoScaleNamesEnabled = False
                        End If
                    End If
                Else
                    'Not MsIsAnnotive => no AnnoScale-activation
                    ReDim HMapAnnoScaleNamesActive(-1)
                    HMapAnnoScaleNamesEnabled = False
                End If
            Catch ex As Exception
                ' Any read error also disables annotation scaling with an empty name list.
                ReDim HMapAnnoScaleNamesActive(-1)
                HMapAnnoScaleNamesEnabled = False
            Finally
                ' Done in Finally, so a missing or zero scale becomes 1000.0 even after an error.
                If tmpHMapScale = 0 Then tmpHMapScale = 1000.0
                If acTrans IsNot Nothing Then
                    acTrans.Dispose()
                    acTrans = Nothing
                End If
            End Try
        End If
        HMapScale = tmpHMapScale
        HMapUser = tmpHMapUser

    End Sub
    ''' <summary>
    ''' Writes the five-value HMapDWG record that getDwgHMapProperties reads back, replacing the
    ''' HMapDWG data on the model space record; the ByRef arguments are only read, apart from a null
    ''' name array becoming empty.
    ''' </summary>
    Public Sub setDwgHMapProperties(ByRef HMapScale As Double, _
                              ByRef HMapUser As String, _
                              ByRef HMapAnnoScaleNamesActive() As String, _
                              ByRef HMapAnnoScaleNamesEnabled As Boolean)
        ' A null array is replaced by an empty one so ScaleNamesToString always gets an array.
        If HMapAnnoScaleNamesActive Is Nothing Then ReDim HMapAnnoScaleNamesActive(-1)

        If AcadDoc IsNot Nothing Then

            Dim AcDocLock As DocumentLock = Nothing
            Dim acTrans As Transaction = Nothing
            Try
                'locking
                AcDocLock = AcadDoc.LockDocument
                acTrans = AcadDocDB.TransactionManager.StartTransaction()
                Dim acMSBlkRec As BlockTableRecord = TORTERIOAcTools.getModelSpace(acTrans, AcadDocDB, OpenMode.ForWrite)

                If acMSBlkRec IsNot Nothing Then
                    Dim rb As ResultBuffer = _
                    New ResultBuffer(New TypedValue() {New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), _
                                                  "HMapDWG"), _
                                       New TypedValue(CInt(DxfCode.ExtendedDataReal), _
                                                  HMapScale), _
                                       New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), _
                                                  HMapUser), _
                                       New TypedValue(CInt(DxfCode.ExtendedDataAsciiString), _
                                                   F_HMapScaleListEdit.ScaleNamesToString(HMapAnnoScaleNamesActive)), _
                                        New TypedValue(CInt(DxfCode.ExtendedDataInteger32), _
                                                   CInt(IIf(HMapAnnoScaleNamesEnabled, 1, 0)))})
                    Try
                        ' The application name is registered in the same transaction before XData
                        ' that uses it is assigned.
                        RegEEDAppNames(acTrans)
                        acMSBlkRec.XData = rb
                    Catch ex As Exception
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Setzen der Zeichnungseigenschaften", "TORTERIO.HMap.AcadDocHandler.setDwgHMapProperties", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    End Try
                    ' Commit runs even when the XData assignment failed, so the registrations made
                    ' before it are kept.
                    acTrans.Commit()
                End If
            Catch ex As Exception
            Finally
                If acTrans IsNot Nothing Then
                    acTrans.Dispose()
                    acTrans = Nothing
                End If
                If AcDocLock IsNot Nothing Then
                    AcDocLock.Dispose()
                    AcDocLock = Nothing
                End If
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Ensures the drawing's RegApp table contains every HMap XData application name plus the Valis
    ''' settings name. With TrAct Nothing it locks the document and runs and commits its own
    ''' transaction; given a transaction it works inside it and leaves commit and disposal to the
    ''' caller.
    ''' </summary>
    Public Shared Sub RegEEDAppNames(ByRef TrAct As Transaction)
        If AcadDoc Is Nothing Then Return

        Dim AcDocLock As DocumentLock = Nothing
        Dim acTrans As Transaction = Nothing
        Try
            'locking
            If TrAct Is Nothing Then
                AcDocLock = AcadDoc.LockDocument
                acTrans = AcadDocDB.TransactionManager.StartTransaction()
            Else
                acTrans = TrAct
            End If

            Dim acRegAppTbl As RegAppTable = acTrans.GetObject(AcadDocDB.RegAppTableId, OpenMode.ForWrite, False)

            ' Each name is added only when missing, so repeated calls leave the table unchanged.
            If Not acRegAppTbl.Has("HMapDWG") Then
                Dim acRegAppTblRec As RegAppTableRecord = New RegAppTableRecord
                acRegAppTblRec.Name = "HMapDWG"
                acRegAppTbl.Add(acRegAppTblRec)
                acTrans.TransactionManager.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If
            If Not acRegAppTbl.Has("HMapPoint") Then
                Dim acRegAppTblRec As RegAppTableRecord = New RegAppTableRecord
                acRegAppTblRec.Name = "HMapPoint"
                acRegAppTbl.Add(acRegAppTblRec)
                acTrans.TransactionManager.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If
            If Not acRegAppTbl.Has("HMapProf") Then
                Dim acRegAppTblRec As RegAppTableRecord = New RegAppTableRecord
                acRegAppTblRec.Name = "HMapProf"
                acRegAppTbl.Add(acRegAppTblRec)
                acTrans.TransactionManager.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If
            If Not acRegAppTbl.Has("HMapSig") Then
                Dim acRegAppTblRec As RegAppTableRecord = New RegAppTableRecord
                acRegAppTblRec.Name = "HMapSig"
                acRegAppTbl.Add(acRegAppTblRec)
                acTrans.TransactionManager.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If
            If Not acRegAppTbl.Has("HMapAchsStat") Then
                Dim acRegAppTblRec As RegAppTableRecord = New RegAppTableRecord
                acRegAppTblRec.Name = "HMapAchsStat"
                acRegAppTbl.Add(acRegAppTblRec)
                acTrans.TransactionManager.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If
            If Not acRegAppTbl.Has("HMap_BodenMarkierung_DBInterface") Then
                Dim acRegAppTblRec As RegAppTableRecord = New RegAppTableRecord
                acRegAppTblRec.Name = "HMap_BodenMarkierung_DBInterface"
                acRegAppTbl.Add(acRegAppTblRec)
                acTrans.TransactionManager.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If
            If Not acRegAppTbl.Has("HMapAchsStat") Then
                Dim acRegAppTblRec As RegAppTableRecord = New RegAppTableRecord
                acRegAppTblRec.Name = "HMapAchsStat"
                acRegAppTbl.Add(acRegAppTblRec)
                acTrans.TransactionManager.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If

            ' The Valis name is added inside the same transaction, so one commit covers all
            ' registrations.
            RegEEDAppNames_ValisData(AcadDocDB, acTrans)

            If TrAct Is Nothing Then acTrans.Commit()


        Catch ex As Exception
            ' Failures are only reported; callers continue without the registration.
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Could not register EED-AppName in Drawing", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Finally
            If TrAct Is Nothing Then
                If acTrans IsNot Nothing Then
                    acTrans.Dispose()
                    acTrans = Nothing
                End If
                If AcDocLock IsNot Nothing Then
                    AcDocLock.Dispose()
                    AcDocLock = Nothing
                End If
            End If
        End Try

    End Sub
    Public Shared Sub RegEEDAppNames_ValisData(ByRef AcadDocDB As Database, ByRef TrAct As Transaction)
        ' ValisDoc.saveValisInfoToEED writes its XData under this name after calling here.
        Dim acRegAppTbl As RegAppTable = TrAct.GetObject(AcadDocDB.RegAppTableId, OpenMode.ForRead, False)
        ' The table is opened for read and upgraded to write only when the name is missing, so an
        ' existing registration needs no write access.
        If Not acRegAppTbl.Has(AppConstants.ValisDwgSettings_EEDAppName) Then
            acRegAppTbl.UpgradeOpen()
            Dim acRegAppTblRec As RegAppTableRecord = New RegAppTableRecord
            acRegAppTblRec.Name = AppConstants.ValisDwgSettings_EEDAppName
            acRegAppTbl.Add(acRegAppTblRec)
            TrAct.TransactionManager.AddNewlyCreatedDBObject(acRegAppTblRec, True)
        End If
    End Sub
#End Region


End Class
