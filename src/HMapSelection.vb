' Keeps a selection of HMap objects in one keyed collection holding every object, plus one keyed
' collection per object type, and exposes it to a property-grid UI. The Add methods fill the
' all-objects collection and the matching type collection together. Count, getObjectTypesList and
' getObjectProperties read these collections to build the combobox entries "Label (n)" and to turn
' a chosen entry back into a list of objects. Shared helpers take a selection or an object array
' and write each object's cached data back into the drawing inside a caller's or their own
' transaction, dispatching on the exact runtime type name. The last part drives the main
' PropertyGrid: it forwards value changes to a save call and controls which categories are
' expanded when the grid's selection changes.
Imports System.Windows.Forms
Imports TORTERIO.HMap.HMapObjects

Public Class HMapSelection

#Region "Vars"
    ''' <summary>
    ''' Holds every selected object keyed by its Key, whatever its type. It is Friend because the
    ''' shared update and explode helpers below iterate it directly on the selection they are given.
    ''' </summary>
    Friend pSelectedAllObjs As New Collection
    ''' <summary>
    ''' Each per-type collection holds the same object references as pSelectedAllObjs, under the
    ''' same keys, so a type's count is its share of the total.
    ''' </summary>
    Private pSelObjs_PointBlock As New Collection
    Private pSelObjs_SigBoesch As New Collection
    Private pSelObjs_SigMauer As New Collection
    Private pSelObjs_SigZaun As New Collection
    Private pSelObjs_SigTreppe As New Collection
    Private pSelObjs_Dgm As New Collection
    Private pSelObjs_Profile As New Collection
    Private pSelObjs_VerkFlaeche As New Collection
    Private pSelObjs_VerkLinie As New Collection
    Private pSelObjs_VerkParkplatzFlaeche As New Collection
    Private pSelObjs_CivilAlignment As New Collection
    Private pSelObjs_CivilProfile As New Collection
    Private pSelObjs_CivilProfileView As New Collection
    Private pSelObjs_CivilSampleLine As New Collection
    Private pSelObjs_CivilSectionLine As New Collection
    Private pSelObjs_CivilSectionView As New Collection
    Private pSelObjs_BCDGM As New Collection
    Private pSelObjs_RasterDgm As New Collection
#End Region 'Vars

    ''' <summary>
    ''' Empties each collection and sets it to Nothing. Afterwards only AllObjColl recreates a
    ''' collection on demand; the Add methods, Count and getObjectTypesList use the fields directly
    ''' and so expect them to still exist.
    ''' </summary>
    Public Sub myFinalize()
        If Not (pSelectedAllObjs Is Nothing) Then
            pSelectedAllObjs.Clear()
            pSelectedAllObjs = Nothing
        End If
        If Not (pSelObjs_PointBlock Is Nothing) Then
            pSelObjs_PointBlock.Clear()
            pSelObjs_PointBlock = Nothing
        End If
        If Not (pSelObjs_SigBoesch Is Nothing) Then
            pSelObjs_SigBoesch.Clear()
            pSelObjs_SigBoesch = Nothing
        End If
        If Not (pSelObjs_SigMauer Is Nothing) Then
            pSelObjs_SigMauer.Clear()
            pSelObjs_SigMauer = Nothing
        End If
        If Not (pSelObjs_SigZaun Is Nothing) Then
            pSelObjs_SigZaun.Clear()
            pSelObjs_SigZaun = Nothing
        End If
        If Not (pSelObjs_SigTreppe Is Nothing) Then
            pSelObjs_SigTreppe.Clear()
            pSelObjs_SigTreppe = Nothing
        End If
        If Not (pSelObjs_Dgm Is Nothing) Then
            pSelObjs_Dgm.Clear()
            pSelObjs_Dgm = Nothing
        End If
        If Not (pSelObjs_Profile Is Nothing) Then
            pSelObjs_Profile.Clear()
            pSelObjs_Profile = Nothing
        End If
        If Not (pSelObjs_VerkFlaeche Is Nothing) Then
            pSelObjs_VerkFlaeche.Clear()
            pSelObjs_VerkFlaeche = Nothing
        End If
        If Not (pSelObjs_VerkLinie Is Nothing) Then
            pSelObjs_VerkLinie.Clear()
            pSelObjs_VerkLinie = Nothing
        End If
        If Not (pSelObjs_VerkParkplatzFlaeche Is Nothing) Then
            pSelObjs_VerkParkplatzFlaeche.Clear()
            pSelObjs_VerkParkplatzFlaeche = Nothing
        End If
        If Not (pSelObjs_CivilAlignment Is Nothing) Then
            pSelObjs_CivilAlignment.Clear()
            pSelObjs_CivilAlignment = Nothing
        End If
        If Not (pSelObjs_CivilProfile Is Nothing) Then
            pSelObjs_CivilProfile.Clear()
            pSelObjs_CivilProfile = Nothing
        End If
        If Not (pSelObjs_CivilProfileView Is Nothing) Then
            pSelObjs_CivilProfileView.Clear()
            pSelObjs_CivilProfileView = Nothing
        End If
        If Not (pSelObjs_CivilSampleLine Is Nothing) Then
            pSelObjs_CivilSampleLine.Clear()
            pSelObjs_CivilSampleLine = Nothing
        End If
        If Not (pSelObjs_CivilSectionLine Is Nothing) Then
            pSelObjs_CivilSectionLine.Clear()
            pSelObjs_CivilSectionLine = Nothing
        End If
        If Not (pSelObjs_CivilSectionView Is Nothing) Then
            pSelObjs_CivilSectionView.Clear()
            pSelObjs_CivilSectionView = Nothing
        End If
        If Not (pSelObjs_BCDGM Is Nothing) Then
            pSelObjs_BCDGM.Clear()
            pSelObjs_BCDGM = Nothing
        End If
    End Sub

#Region "Properties"
    '*******************************************************************************

    'Function:    Public Property AllObjColl()

    'Description: All objects of the selection

    'Returns:     Collection

    '*******************************************************************************
    Public ReadOnly Property AllObjColl() As Collection
        Get
            ' Recreated lazily so callers get an empty collection rather than Nothing after
            ' myFinalize.
            If pSelectedAllObjs Is Nothing Then
                pSelectedAllObjs = New Collection()
            End If
            Return pSelectedAllObjs
        End Get
    End Property

    '*******************************************************************************

#End Region

#Region "Add HMapObjects"
    '*******************************************************************************

    'Function:    Private Sub AddAllObj(ByRef Obj As HMapObjects.HMapObjectBase)

    'Description: Add all objects to the selection

    'Parameter:   ByRef Obj As HMapObjectBase

    '*******************************************************************************
    Private Sub AddAllObj(ByRef Obj As HMapObjectBase)
        ' A VB Collection rejects a key already present, and its string keys are compared without
        ' regard to case, so adding the same object twice throws here.
        pSelectedAllObjs.Add(Obj, Obj.Key)
    End Sub
    ''' <summary>
    ''' The all-objects add runs first, so a duplicate key throws before the type collection is
    ''' touched and the two collections stay in step.
    ''' </summary>
    Public Sub AddPoint(ByRef Obj As HMapBlock)
        AddAllObj(Obj)
        pSelObjs_PointBlock.Add(Obj, Obj.Key)
    End Sub
    Public Sub AddSigBoesch(ByRef Obj As HMapSigBoesch)
        AddAllObj(Obj)
        pSelObjs_SigBoesch.Add(Obj, Obj.Key)
    End Sub
    Public Sub AddSigMauer(ByRef Obj As HMapSigMauer)
        AddAllObj(Obj)
        pSelObjs_SigMauer.Add(Obj, Obj.Key)
    End Sub
    Public Sub AddSigZaun(ByRef Obj As HMapSigZaun)
        AddAllObj(Obj)
        pSelObjs_SigZaun.Add(Obj, Obj.Key)
    End Sub
    Public Sub AddSigTreppe(ByRef Obj As HMapSigTreppe)
        AddAllObj(Obj)
        pSelObjs_SigTreppe.Add(Obj, Obj.Key)
    End Sub
    Public Sub AddDgm(ByRef Obj As HMapDGM)
        AddAllObj(Obj)
        pSelObjs_Dgm.Add(Obj, Obj.Key)
    End Sub
    Public Sub AddProfile(ByRef Obj As HMapProfile)
        AddAllObj(Obj)
        pSelObjs_Profile.Add(Obj, Obj.Key)
    End Sub
    Public Sub AddVerkFlaeche(ByRef Obj As HMapVerkFlaeche)
        AddAllObj(Obj)
        pSelObjs_VerkFlaeche.Add(Obj, Obj.Key)
    End Sub
    Public Sub AddVerkLinie(ByRef Obj As HMapVerkLinie)
        AddAllObj(Obj)
        pSelObjs_VerkLinie.Add(Obj, Obj.Key)
    End Sub
    Public Sub AddVerkParkplatzflaeche(ByRef Obj As HMapVerkParkplatzFlaeche)
        AddAllObj(Obj)
        pSelObjs_VerkParkplatzFlaeche.Add(Obj, Obj.Key)
    End Sub
#End Region 'Add HMapObjects

#Region "Functions"
    '*******************************************************************************

    'Function:    Public Function Count() As Integer

    'Description: Returns the count of the specified HMapobject type 

    'Parameter:   ByVal HMapObjTypeStr As String:Delimeter

    'Returns:     Integer:Coll

    '*******************************************************************************
    Public Function Count(Optional ByVal HMapObjTypeStr As String = "") As Integer
        ' Starts at 0 so that a type string matching no case, including the types with no Add
        ' method here, yields 0.
        Dim AddRes As Integer = 0
        ' An empty or omitted argument returns the total across all types; the shared helpers
        ' below call Count without an argument for that reason.
        If HMapObjTypeStr = "" Then
            AddRes = pSelectedAllObjs.Count
            Return AddRes
        End If
        ' The argument must equal the ToString of the exact type, e.g.
        ' Count(GetType(HMapDGM).ToString) returns pSelObjs_Dgm.Count; a base type's name never
        ' matches.
        Select Case HMapObjTypeStr
            Case GetType(HMapBlock).ToString
                AddRes = pSelObjs_PointBlock.Count
            Case GetType(HMapSigBoesch).ToString
                AddRes = pSelObjs_SigBoesch.Count
            Case GetType(HMapSigMauer).ToString
                AddRes = pSelObjs_SigMauer.Count
            Case GetType(HMapSigZaun).ToString
                AddRes = pSelObjs_SigZaun.Count
            Case GetType(HMapSigTreppe).ToString
                AddRes = pSelObjs_SigTreppe.Count
            Case GetType(HMapDGM).ToString
                AddRes = pSelObjs_Dgm.Count
            Case GetType(HMapProfile).ToString
                AddRes = pSelObjs_Profile.Count
            Case GetType(HMapVerkFlaeche).ToString
                AddRes = pSelObjs_VerkFlaeche.Count
            Case GetType(HMapVerkLinie).ToString
                AddRes = pSelObjs_VerkLinie.Count
            Case GetType(HMapVerkParkplatzFlaeche).ToString
                AddRes = pSelObjs_VerkParkplatzFlaeche.Count
        End Select
        Return AddRes
    End Function
    '*******************************************************************************

    'Function:    Public Function getObjectTypesList() As List(Of String)

    'Description: The selected object types will be returned for the Combobox. 

    'Returns:     List(Of String)

    '*******************************************************************************
    Public Function getObjectTypesList() As List(Of String)
        ' The label texts built here are matched again, word for word, in getObjectProperties;
        ' changing one side without the other makes the lookup fall through to its Case Else.
        Dim objListe As New List(Of String)
        ' An empty selection returns an empty list, so the combobox gets no entries at all.
        If Me.pSelectedAllObjs.Count > 0 Then
            objListe.Add("Alle HMap-ElementTypen (" & pSelectedAllObjs.Count.ToString & ")")
            If pSelObjs_PointBlock.Count > 0 Then
                objListe.Add("HMapBlöcke (" & pSelObjs_PointBlock.Count.ToString & ")")
            End If
            If pSelObjs_SigBoesch.Count > 0 Then
                objListe.Add("HMapSignatur-Böschungen (" & pSelObjs_SigBoesch.Count.ToString & ")")
            End If
            If pSelObjs_SigMauer.Count > 0 Then
                objListe.Add("HMapSignatur-Mauern (" & pSelObjs_SigMauer.Count.ToString & ")")
            End If
            If pSelObjs_SigZaun.Count > 0 Then
                objListe.Add("HMapSignatur-Zäune (" & pSelObjs_SigZaun.Count.ToString & ")")
            End If
            If pSelObjs_SigTreppe.Count > 0 Then
                objListe.Add("HMapSignatur-Treppe (" & pSelObjs_SigTreppe.Count.ToString & ")")
            End If
            If pSelObjs_Dgm.Count > 0 Then
                objListe.Add("HMapGelände (" & pSelObjs_Dgm.Count.ToString & ")")
            End If
            If pSelObjs_Profile.Count > 0 Then
                objListe.Add("HMapProfile (" & pSelObjs_Profile.Count.ToString & ")")
            End If
            If pSelObjs_VerkFlaeche.Count > 0 Then
                objListe.Add("HMapVerkehr-Flächen (" & pSelObjs_VerkFlaeche.Count.ToString & ")")
            End If
            If pSelObjs_VerkLinie.Count > 0 Then
                objListe.Add("HMapVerkehr-Linien (" & pSelObjs_VerkLinie.Count.ToString & ")")
            End If
            If pSelObjs_VerkParkplatzFlaeche.Count > 0 Then
                objListe.Add("HMapVerkehr-Parkplatz-Flächen (" & pSelObjs_VerkParkplatzFlaeche.Count.ToString & ")")
            End If
            ' If only one type is present the list holds the total entry plus that one type, and
            ' both show the same count. For example three blocks give "Alle HMap-ElementTypen (3)"
            ' and "HMapBlöcke (3)", and removing index 0 leaves just "HMapBlöcke (3)".
            If objListe.Count = 2 Then
                objListe.RemoveAt(0)
            End If
        End If
        Return objListe
    End Function
    ''' <summary>
    ''' Maps a combobox entry back to the objects of that type as a fresh ArrayList, suitable for
    ''' the grid's SelectedObjects.
    ''' </summary>
    Public Function getObjectProperties(ComboListText As String) As ArrayList
        Dim ObjeListe As ArrayList = Nothing
        ' Nothing or an empty string skips the lookup and returns Nothing, not an empty list.
        If (Not ComboListText Is Nothing) AndAlso (ComboListText.Length > 0) Then
            ' The text is cut at the "(" that precedes the count and trimmed, so "HMapGelände (4)"
            ' is matched as "HMapGelände".
            Select Case TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(ComboListText, 0, "(").Trim
                Case "HMapBlöcke"
                    ObjeListe = Coll2Arraylist(Me.pSelObjs_PointBlock)
                Case "HMapSignatur-Böschungen"
                    ObjeListe = Coll2Arraylist(Me.pSelObjs_SigBoesch)
                Case "HMapSignatur-Mauern"
                    ObjeListe = Coll2Arraylist(Me.pSelObjs_SigMauer)
                Case "HMapSignatur-Zäune"
                    ObjeListe = Coll2Arraylist(Me.pSelObjs_SigZaun)
                Case "HMapSignatur-Treppe"
                    ObjeListe = Coll2Arraylist(Me.pSelObjs_SigTreppe)
                Case "HMapGelände"
                    ObjeListe = Coll2Arraylist(Me.pSelObjs_Dgm)
                Case "HMapProfile"
                    ObjeListe = Coll2Arraylist(Me.pSelObjs_Profile)
                Case "HMapVerkehr-Flächen"
                    ObjeListe = Coll2Arraylist(Me.pSelObjs_VerkFlaeche)
                Case "HMapVerkehr-Linien"
                    ObjeListe = Coll2Arraylist(Me.pSelObjs_VerkLinie)
                Case "HMapVerkehr-Parkplatz-Flächen"
                    ObjeListe = Coll2Arraylist(Me.pSelObjs_VerkParkplatzFlaeche)
                ' Any other label, including the "Alle HMap-ElementTypen" total entry, returns an
                ' empty ArrayList rather than Nothing.
                Case Else
                    Return (New ArrayList)
            End Select
        End If
        Return ObjeListe
    End Function
#End Region 'Functions

#Region "helper functions"
    ''' <summary>
    ''' Copies the object references in the collection's order into a new ArrayList, so later
    ''' changes to the list do not alter the selection's collections.
    ''' </summary>
    Private Function Coll2Arraylist(ByRef Coll As Collection) As ArrayList
        Dim arrListe As New ArrayList()
        ' A missing or empty collection gives an empty list, never Nothing.
        If Not Coll Is Nothing AndAlso (Coll.Count > 0) Then
            For Each act As Object In Coll
                arrListe.Add(act)
            Next
        End If
        Return arrListe
    End Function
#End Region

    ''' <summary>
    ''' Writes the cached data of each HMap object in SelObjects into the drawing inside one
    ''' transaction under a document lock. The combobox text is only checked for being non-empty;
    ''' the work itself is driven by the objects' runtime types.
    ''' </summary>
    Public Shared Function saveObjectProperties(ByRef AcadDoc As Bricscad.ApplicationServices.Document, ComboListText As String, ByRef SelObjects() As Object) As Boolean
        saveObjectProperties = False
        If (Not ComboListText Is Nothing) AndAlso (ComboListText.Length > 0) Then
            Dim docLock As Bricscad.ApplicationServices.DocumentLock = Nothing
            Dim Tr As Teigha.DatabaseServices.Transaction = Nothing
            ' Both flags default to True, but each is only written back when the matching event
            ' handler instance exists.
            Dim DBCmdEvActivated As Boolean = True
            Dim DBodCmdEvActivated As Boolean = True
            ' The editor and database event handlers are switched off while this method writes to
            ' the drawing, so its own changes do not raise them. Their previous states are kept so
            ' they can be restored afterwards.
            If Not TORTERIO.TORTERIOAcadConn.TORTERIOAcDocED.RunningInstance Is Nothing Then
                DBCmdEvActivated = TORTERIO.TORTERIOAcadConn.TORTERIOAcDocED.RunningInstance.EnableEvents
                TORTERIO.TORTERIOAcadConn.TORTERIOAcDocED.RunningInstance.EnableEvents = False
            End If
            If Not TORTERIO.TORTERIOAcadConn.TORTERIOAcDocDB.RunningInstance Is Nothing Then
                DBodCmdEvActivated = TORTERIO.TORTERIOAcadConn.TORTERIOAcDocDB.RunningInstance.EnableEvents
                TORTERIO.TORTERIOAcadConn.TORTERIOAcDocDB.RunningInstance.EnableEvents = False
            End If
            ' Any exception is caught and dropped, so the caller sees no error. The uncommitted
            ' transaction is then disposed in Finally, which discards the writes made so far.
            Try
                docLock = AcadDoc.LockDocument
                ' The transaction comes from AcadDocHandler's database while the lock is taken on
                ' the AcadDoc passed in.
                Tr = AcadDocHandler.AcadDocDB.TransactionManager.StartTransaction()
                ' Items that are not HMapObjectBase are skipped. An SelObjects of Nothing throws
                ' in this loop and ends in the Catch above.
                For Each aObj As Object In SelObjects
                    Dim aHMapObj As HMapObjectBase = TryCast(aObj, HMapObjectBase)
                    If Not aHMapObj Is Nothing Then
                        ' The match is on the exact runtime type name, so a subclass of one of
                        ' these types falls through without being saved.
                        Select Case aHMapObj.GetType.ToString
                            Case GetType(HMapBlock).ToString
                                ' HMapBlock's saveCacheData is called with False as its second
                                ' argument, while every other type receives the document.
                                DirectCast(aHMapObj, HMapBlock).saveCacheData(Tr, False)
                            Case GetType(HMapSigBoesch).ToString
                                DirectCast(aHMapObj, HMapSigBoesch).saveCacheData(Tr, AcadDoc)
                            Case GetType(HMapSigMauer).ToString
                                DirectCast(aHMapObj, HMapSigMauer).saveCacheData(Tr, AcadDoc)
                            Case GetType(HMapSigZaun).ToString
                                DirectCast(aHMapObj, HMapSigZaun).saveCacheData(Tr, AcadDoc)
                            Case GetType(HMapSigTreppe).ToString
                                DirectCast(aHMapObj, HMapSigTreppe).saveCacheData(Tr, AcadDoc)
                            Case GetType(HMapDGM).ToString
                                DirectCast(aHMapObj, HMapDGM).saveCacheData(Tr, AcadDoc)
                            Case GetType(HMapProfile).ToString
                                DirectCast(aHMapObj, HMapProfile).saveCacheData(Tr, AcadDoc)
                            Case GetType(HMapVerkFlaeche).ToString
                                DirectCast(aHMapObj, HMapVerkFlaeche).saveCacheData(Tr, AcadDoc)
                            Case GetType(HMapVerkLinie).ToString
                                DirectCast(aHMapObj, HMapVerkLinie).saveCacheData(Tr, AcadDoc)
                            Case GetType(HMapVerkParkplatzFlaeche).ToString
                                DirectCast(aHMapObj, HMapVerkParkplatzFlaeche).saveCacheData(Tr, AcadDoc)
                        End Select
                    End If
                Next
                ' The commit comes only after every object has been written, so one failing object
                ' discards the whole batch.
                Tr.Commit()
                AcadDocHandler.AcadDocED.UpdateScreen()
            Catch ex As Exception
            Finally
                ' The transaction is disposed before the document lock is released.
                If Not (Tr Is Nothing) Then
                    Tr.Dispose()
                    Tr = Nothing
                End If
                If Not (docLock Is Nothing) Then
                    docLock.Dispose()
                    docLock = Nothing
                End If
            End Try
            ' Event states are restored after the Try block, so they are also restored when the
            ' save failed.
            If Not TORTERIO.TORTERIOAcadConn.TORTERIOAcDocED.RunningInstance Is Nothing Then
                TORTERIO.TORTERIOAcadConn.TORTERIOAcDocED.RunningInstance.EnableEvents = DBCmdEvActivated
            End If
            If Not TORTERIO.TORTERIOAcadConn.TORTERIOAcDocDB.RunningInstance Is Nothing Then
                TORTERIO.TORTERIOAcadConn.TORTERIOAcDocDB.RunningInstance.EnableEvents = DBodCmdEvActivated
            End If
        End If
        ' This call runs on every call of this method, even when the combobox text is empty and
        ' nothing was saved.
        If Not TORTERIO.TORTERIOAcadConn.TORTERIOAcDocDB.RunningInstance Is Nothing Then
            TORTERIO.TORTERIOAcadConn.TORTERIOAcDocDB.RunningInstance.cleanObjColl()
        End If
    End Function
    ''' <summary>
    ''' Updates Geoms of linked objects only, if there are still available
    ''' </summary>
    Public Shared Function updateObjectGeoms(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef HMapModifiedObjs As HMapSelection, ByRef ObjIDs As Teigha.DatabaseServices.ObjectIdCollection) As Boolean
        ' Returns True when there is nothing to do, and False only when an exception escaped the
        ' loop. Writes go into the caller's transaction, which this method neither commits nor
        ' disposes.
        updateObjectGeoms = True
        ' Needs a non-empty selection (Count with no argument gives the total) and at least one
        ' object id, or the method returns True at once.
        If (Not HMapModifiedObjs Is Nothing) AndAlso (HMapModifiedObjs.Count > 0) AndAlso (Not ObjIDs Is Nothing) AndAlso (ObjIDs.Count > 0) Then
            Try
                ' The undo mark groups all writes of this loop into one undo step; EndUndoMark in
                ' Finally closes it even after an exception.
                DirectCast(TORTERIO.TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(AcadDoc), BricscadApp.IAcadDocument).StartUndoMark()
                ' Iterating as HMapObjectBase throws for any other item in the collection, which
                ' ends the loop in the Catch. Objects already written stay in TrAct.
                For Each HMapEle As HMapObjects.HMapObjectBase In HMapModifiedObjs.pSelectedAllObjs
                    Select Case HMapEle.GetType.ToString
                        Case GetType(HMapObjects.HMapBlock).ToString
                            ' Blocks are rewritten only while annotation scaling is active, and
                            ' without the ObjIDs test the other types use.
                            If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True Then
                                Dim tmpHMapBlock As HMapObjects.HMapBlock = DirectCast(HMapEle, HMapObjects.HMapBlock)
                                tmpHMapBlock.saveCacheData(TrAct)
                            End If
                        Case GetType(HMapObjects.HMapSigBoesch).ToString
                            Dim tmpHMapSigBoesch As HMapObjects.HMapSigBoesch = DirectCast(HMapEle, HMapObjects.HMapSigBoesch)
                            ' Each signature type is rewritten only if one of the changed ids in
                            ' ObjIDs belongs to its border, so untouched signatures keep their
                            ' geometry.
                            If tmpHMapSigBoesch.isBorderIncluded(ObjIDs) = True Then
                                tmpHMapSigBoesch.saveCacheData(TrAct, AcadDoc)
                            End If
                        Case GetType(HMapObjects.HMapSigMauer).ToString
                            Dim tmpHMapSigMauer As HMapObjects.HMapSigMauer = DirectCast(HMapEle, HMapObjects.HMapSigMauer)
                            If tmpHMapSigMauer.isBorderIncluded(ObjIDs) = True Then
                                tmpHMapSigMauer.saveCacheData(TrAct, AcadDoc)
                            End If
                        Case GetType(HMapObjects.HMapSigZaun).ToString
                            Dim tmpHMapSigZaun As HMapObjects.HMapSigZaun = DirectCast(HMapEle, HMapObjects.HMapSigZaun)
                            If tmpHMapSigZaun.isBorderIncluded(ObjIDs) = True Then
                                tmpHMapSigZaun.saveCacheData(TrAct, AcadDoc)
                            End If
                        Case GetType(HMapObjects.HMapSigTreppe).ToString
                            Dim tmpHMapSigTreppe As HMapObjects.HMapSigTreppe = DirectCast(HMapEle, HMapObjects.HMapSigTreppe)
                            If tmpHMapSigTreppe.isBorderIncluded(ObjIDs) = True Then
                                tmpHMapSigTreppe.saveCacheData(TrAct, AcadDoc)
                            End If
                        ' Terrain objects are never updated here, whatever ObjIDs holds.
                        Case GetType(HMapObjects.HMapDGM).ToString
                            Continue For
                        Case GetType(HMapObjects.HMapProfile).ToString
                            Dim tmpHMapProfile As HMapObjects.HMapProfile = DirectCast(HMapEle, HMapObjects.HMapProfile)
                            ' Profiles and traffic objects are filtered by whether a changed id is
                            ' one of their base entities rather than a border.
                            If tmpHMapProfile.isBaseEntIncluded(ObjIDs) = True Then
                                tmpHMapProfile.saveCacheData(TrAct, AcadDoc)
                            End If
                        Case GetType(HMapObjects.HMapVerkFlaeche).ToString
                            Dim tmpHMapVerkFlaeche As HMapObjects.HMapVerkFlaeche = DirectCast(HMapEle, HMapObjects.HMapVerkFlaeche)
                            If tmpHMapVerkFlaeche.isBaseEntIncluded(ObjIDs) = True Then
                                tmpHMapVerkFlaeche.saveCacheData(TrAct, AcadDoc)
                            End If
                        Case GetType(HMapObjects.HMapVerkLinie).ToString
                            Dim tmpHMapVerkLinie As HMapObjects.HMapVerkLinie = DirectCast(HMapEle, HMapObjects.HMapVerkLinie)
                            If tmpHMapVerkLinie.isBaseEntIncluded(ObjIDs) = True Then
                                tmpHMapVerkLinie.saveCacheData(TrAct, AcadDoc)
                            End If
                        Case GetType(HMapObjects.HMapVerkParkplatzFlaeche).ToString
                            Dim tmpHMapVerkParkplatzFlaeche As HMapObjects.HMapVerkParkplatzFlaeche = DirectCast(HMapEle, HMapObjects.HMapVerkParkplatzFlaeche)
                            If tmpHMapVerkParkplatzFlaeche.isBaseEntIncluded(ObjIDs) = True Then
                                tmpHMapVerkParkplatzFlaeche.saveCacheData(TrAct, AcadDoc)
                            End If
                    End Select
                Next
            Catch ex As Exception
                ' Work done before the exception is not undone here; the caller's transaction
                ' decides whether it is kept.
                updateObjectGeoms = False
            Finally
                DirectCast(TORTERIO.TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(AcadDoc), BricscadApp.IAcadDocument).EndUndoMark()
            End Try
        End If
    End Function
    ''' <summary>
    ''' Update sig geoms only!
    ''' </summary>
    Public Shared Function updateSigGeoms(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef HMapModifiedObjs As HMapSelection) As Boolean
        ' Unlike updateObjectGeoms it does no id filtering and sets no undo mark. Only the four
        ' signature types and traffic areas are rewritten; blocks, terrain, profiles, traffic
        ' lines and parking areas are left alone.
        updateSigGeoms = True
        If (Not HMapModifiedObjs Is Nothing) AndAlso (HMapModifiedObjs.Count > 0) Then
            Try
                ' The first exception stops the loop and returns False, leaving later objects
                ' unprocessed and earlier writes in TrAct.
                For Each HMapEle As HMapObjects.HMapObjectBase In HMapModifiedObjs.pSelectedAllObjs
                    Select Case HMapEle.GetType.ToString
                        Case GetType(HMapObjects.HMapSigBoesch).ToString
                            Dim tmpHMapSigBoesch As HMapObjects.HMapSigBoesch = DirectCast(HMapEle, HMapObjects.HMapSigBoesch)
                            If Not tmpHMapSigBoesch Is Nothing Then
                                tmpHMapSigBoesch.saveCacheData(TrAct, AcadDoc)
                            End If
                        Case GetType(HMapObjects.HMapSigMauer).ToString
                            Dim tmpHMapSigMauer As HMapObjects.HMapSigMauer = DirectCast(HMapEle, HMapObjects.HMapSigMauer)
                            If Not tmpHMapSigMauer Is Nothing Then
                                tmpHMapSigMauer.saveCacheData(TrAct, AcadDoc)
                            End If
                        Case GetType(HMapObjects.HMapSigZaun).ToString
                            Dim tmpHMapSigZaun As HMapObjects.HMapSigZaun = DirectCast(HMapEle, HMapObjects.HMapSigZaun)
                            If Not tmpHMapSigZaun Is Nothing Then
                                tmpHMapSigZaun.saveCacheData(TrAct, AcadDoc)
                            End If
                        Case GetType(HMapObjects.HMapSigTreppe).ToString
                            Dim tmpHMapSigTreppe As HMapObjects.HMapSigTreppe = DirectCast(HMapEle, HMapObjects.HMapSigTreppe)
                            If Not tmpHMapSigTreppe Is Nothing Then
                                tmpHMapSigTreppe.saveCacheData(TrAct, AcadDoc)
                            End If
                        Case GetType(HMapObjects.HMapVerkFlaeche).ToString
                            Dim tmpHMapVerkFlaeche As HMapObjects.HMapVerkFlaeche = DirectCast(HMapEle, HMapObjects.HMapVerkFlaeche)
                            If Not tmpHMapVerkFlaeche Is Nothing Then
                                tmpHMapVerkFlaeche.saveCacheData(TrAct, AcadDoc)
                            End If
                    End Select
                Next
            Catch ex As Exception
                updateSigGeoms = False
            End Try
        End If
    End Function
    Public Shared Function explodeSigGeoms(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef HMapModifiedObjs As HMapSelection, EraseSigLines As Boolean) As Boolean
        ' Explodes the signature geometry of the four signature types and of traffic lines, areas
        ' and parking areas; blocks, terrain and profiles are skipped. EraseSigLines is passed to
        ' each explodeSig unchanged.
        explodeSigGeoms = True
        If (Not HMapModifiedObjs Is Nothing) AndAlso (HMapModifiedObjs.Count > 0) Then
            Try
                ' As in updateSigGeoms, an exception stops the loop, returns False and leaves the
                ' earlier results in the caller's transaction.
                For Each HMapEle As HMapObjects.HMapObjectBase In HMapModifiedObjs.pSelectedAllObjs
                    Select Case HMapEle.GetType.ToString
                        Case GetType(HMapObjects.HMapSigBoesch).ToString
                            Dim tmpHMapSigBoesch As HMapObjects.HMapSigBoesch = DirectCast(HMapEle, HMapObjects.HMapSigBoesch)
                            If Not tmpHMapSigBoesch Is Nothing Then
                                tmpHMapSigBoesch.explodeSig(TrAct, AcadDoc, EraseSigLines)
                            End If
                        Case GetType(HMapObjects.HMapSigMauer).ToString
                            Dim tmpHMapSigMauer As HMapObjects.HMapSigMauer = DirectCast(HMapEle, HMapObjects.HMapSigMauer)
                            If Not tmpHMapSigMauer Is Nothing Then
                                tmpHMapSigMauer.explodeSig(TrAct, AcadDoc, EraseSigLines)
                            End If
                        Case GetType(HMapObjects.HMapSigZaun).ToString
                            Dim tmpHMapSigZaun As HMapObjects.HMapSigZaun = DirectCast(HMapEle, HMapObjects.HMapSigZaun)
                            If Not tmpHMapSigZaun Is Nothing Then
                                tmpHMapSigZaun.explodeSig(TrAct, AcadDoc, EraseSigLines)
                            End If
                        Case GetType(HMapObjects.HMapSigTreppe).ToString
                            Dim tmpHMapSigTreppe As HMapObjects.HMapSigTreppe = DirectCast(HMapEle, HMapObjects.HMapSigTreppe)
                            If Not tmpHMapSigTreppe Is Nothing Then
                                tmpHMapSigTreppe.explodeSig(TrAct, AcadDoc, EraseSigLines)
                            End If
                        Case GetType(HMapObjects.HMapVerkLinie).ToString
                            Dim tmpHMapVerkLinie As HMapObjects.HMapVerkLinie = DirectCast(HMapEle, HMapObjects.HMapVerkLinie)
                            If Not tmpHMapVerkLinie Is Nothing Then
                                tmpHMapVerkLinie.explodeSig(TrAct, AcadDoc, EraseSigLines)
                            End If
                        Case GetType(HMapObjects.HMapVerkFlaeche).ToString
                            Dim tmpHMapVerkFlaeche As HMapObjects.HMapVerkFlaeche = DirectCast(HMapEle, HMapObjects.HMapVerkFlaeche)
                            If Not tmpHMapVerkFlaeche Is Nothing Then
                                tmpHMapVerkFlaeche.explodeSig(TrAct, AcadDoc, EraseSigLines)
                            End If
                        Case GetType(HMapObjects.HMapVerkParkplatzFlaeche).ToString
                            Dim tmpHMapVerkParkplatzFlaeche As HMapObjects.HMapVerkParkplatzFlaeche = DirectCast(HMapEle, HMapObjects.HMapVerkParkplatzFlaeche)
                            If Not tmpHMapVerkParkplatzFlaeche Is Nothing Then
                                tmpHMapVerkParkplatzFlaeche.explodeSig(TrAct, AcadDoc, EraseSigLines)
                            End If
                    End Select
                Next
            Catch ex As Exception
                explodeSigGeoms = False
            End Try
        End If
    End Function
#Region "Arraylist properties"
    ' Arraylist Properties  
    ' Arraylist bietet die Möglichkeit zweier Arbeitsweisen.
    '1. Die gesamte Auswahl über Liste und DataGrid anzuzeigen
    '2. Die Multiselect. Eigenschaften über PropertyGridControl im Zusammenhang
    ' mit der Kontextmenüeigenschaft von DataGrids zu bearbeiten.
    ' ACHTUNG:  A R R A Y - V E R S T Ï L L E R   D E L E T E  C U R R.  R O W
    '    Das Entfernen eines Elements aus einem Datagrid kann nur über die
    '    DG.UnSelect-Eigenschaften durchgeführt werden, DG entfernt alle freigestellten Items
    '    die noch in der PG-SelectedItem Arraylist existieren aus dem DG nur über
    '    über PG.CurrentRowChanged
    Public Shared Property PGSelectedObject() As Object
        Get
            ' Reads and writes go straight to the main form's PropertyGrid, so this class holds no
            ' copy of the grid's selection.
            Return AppGlobal.HMapMainUI.PG_HMapMain.SelectedObject
        End Get
        Set(ByVal Value As Object)
            AppGlobal.HMapMainUI.PG_HMapMain.SelectedObject = Value
        End Set
    End Property
    ''' <summary>
    ''' The multi-selection counterpart of PGSelectedObject, used when several objects are shown in
    ''' the grid at once.
    ''' </summary>
    Public Shared Property PGSelectedObjects() As Object()
        Get
            Return AppGlobal.HMapMainUI.PG_HMapMain.SelectedObjects
        End Get
        Set(ByVal Values() As Object)
            AppGlobal.HMapMainUI.PG_HMapMain.SelectedObjects = Values
        End Set
    End Property

    ''' <summary>
    ''' Only the main grid, identified by its Name, triggers a save, and only while it has a
    ''' selection. The type entry currently shown in the selected-objects combobox is passed along.
    ''' </summary>
    Public Shared Sub PGPropertyValueChanged(ByRef PGControl As PropertyGrid)
        If Not PGControl.SelectedObjects Is Nothing Then
            If PGControl.Name = AppGlobal.HMapMainUI.PG_HMapMain.Name Then
                AppGlobal.saveAcadSelectionPropertiesByType(AppGlobal.HMapMainUI.COMB_HMapProperties_SelectedObjects.Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' reduce Propgrid view to active object properties
    ''' </summary>
    ''' <param name="PG"></param>
    ' Mono's PropertyGrid.Refresh sets SelectedObjects again and so raises SelectedObjectsChanged,
    ' which calls back in here (the .NET Framework's Refresh does not): a nested call is skipped.
    Private Shared pPGSelectedObjectsChangedBusy As Boolean = False
    Public Shared Sub PGSelectedObjectsChanged(ByRef PG As PropertyGrid)
        ' The flag is Shared, so while one grid is being handled, a selection change on any grid
        ' is ignored too.
        If pPGSelectedObjectsChangedBusy Then Return
        pPGSelectedObjectsChangedBusy = True
        Try
        ' Branch one covers a single object of any type, or several objects whose first object is
        ' not exactly an HMapBlock. A subclass of HMapBlock also lands here, because Equals
        ' compares exact types.
        If Not PG.SelectedObject Is Nothing AndAlso _
            (PG.SelectedObjects.Length <= 1 OrElse _
            Not PG.SelectedObject.GetType.Equals(GetType(HMapBlock))) Then
            Try
                ' Refresh runs before layout is suspended so the grid items walked below reflect
                ' the new selection. Collapsing first means only the categories chosen here end up
                ' open.
                PG.Refresh()
                PG.SuspendLayout()
                PG.CollapseAllGridItems()
                ' Walks from the selected item up to the root so its children are the top-level
                ' categories. If the grid has no selected item, the loop throws and the empty
                ' Catch swallows it.
                Dim actGridItem As GridItem = PG.SelectedGridItem
                Do Until actGridItem.Parent Is Nothing
                    actGridItem = actGridItem.Parent
                Loop
                ' With several categories, all are opened except "Global", "Misc" and "Sonstiges".
                ' For example, root categories "Misc", A and B leave A and B expanded and "Misc"
                ' collapsed.
                If actGridItem.GridItems.Count > 1 Then
                    For Each gridChild As GridItem In actGridItem.GridItems
                        If Not gridChild.Label = "Global" AndAlso _
                                Not gridChild.Label = "Misc" AndAlso _
                                Not gridChild.Label = "Sonstiges" Then
                            gridChild.Expanded = True
                        End If
                    Next
                Else
                    ' A root with a single category opens that one even if it is named "Global" or
                    ' "Misc". A root with no children throws here and ends in the Catch.
                    actGridItem.GridItems(0).Expanded = True
                End If
            Catch ex As Exception

            Finally
                PG.ResumeLayout()
            End Try
        ElseIf PG.SelectedObjects.Length > 1 AndAlso PG.SelectedObject.GetType.Equals(GetType(HMapBlock)) Then
            Try
                PG.Refresh()
                PG.SuspendLayout()
                PG.CollapseAllGridItems()
                Dim actGridItem As GridItem = PG.SelectedGridItem
                Do Until actGridItem.Parent Is Nothing
                    actGridItem = actGridItem.Parent
                Loop
                For Each gridChild As GridItem In actGridItem.GridItems
                    gridChild.Expanded = True
                Next
            Catch ex As Exception
            Finally
                PG.ResumeLayout()
            End Try

        End If
        Finally
            ' Cleared in Finally so an exception in either branch cannot leave later selection
            ' changes blocked.
            pPGSelectedObjectsChangedBusy = False
        End Try
    End Sub
#End Region 'Arraylist properties
End Class
