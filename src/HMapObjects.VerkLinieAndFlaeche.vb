' Wraps drawing entities as traffic marking objects: a line marking is tied to one picked curve,
' and an area marking is tied to a boundary curve plus a picked direction-arrow block reference.
' When an object is created, getDefaults maps the type combo box text to a type ID through
' parallel name and ID arrays. The Type setter accepts that ID only if getTypeDef can resolve it,
' and saveCacheData then stores the object. On regeneration, createDispElements first clears old
' display entities through deleteDispLines, then rebuilds them into pDispLines, and reports
' success only when that collection is non-empty. The resolved type definition is cached in
' pVerkTypeDef and shared by Type, Name, Description and the display code.
Imports System.ComponentModel
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn

Partial Public Class HMapObjects


#Region "Verkehr"
    Partial Public MustInherit Class HMapVerkBase
        Inherits HMapObjectBase

        ''' <summary>
        ''' Cached lookup of the type definition. With ID -1 it returns the cached definition, or,
        ''' if nothing is cached, loads the one for pVerkTypeID. With an explicit ID that differs
        ''' from the cached one, it loads that ID and replaces the cache. If the key is not in
        ''' HMapVerkTypeDefs it returns Nothing and leaves pVerkTypeDef untouched. Example: the
        ''' cache holds ID 3 and getTypeDef(5) is called; if 5 exists the cache becomes 5, otherwise
        ''' the result is Nothing while the cache still holds 3.
        ''' </summary>
        Public Overloads Function getTypeDef(Optional ByVal ID As Integer = -1) As HMapVerkTypeDef
            getTypeDef = Nothing
            If pVerkTypeDef Is Nothing OrElse (ID <> -1 AndAlso pVerkTypeDef.ID <> ID) Then
                Dim i_ID As Integer = ID
                ' -1 means "use the stored type ID", so a plain getTypeDef call reloads the
                ' object's own type.
                If i_ID = -1 Then i_ID = pVerkTypeID
                ' The Contains check comes before indexing, so an unknown ID gives Nothing instead
                ' of an exception.
                If HMapVerkTypes.HMapVerkTypeDefs.Contains(HMapVerkTypeDef.IDtoKey(i_ID)) Then
                    pVerkTypeDef = HMapVerkTypes.HMapVerkTypeDefs(HMapVerkTypeDef.IDtoKey(i_ID))
                    getTypeDef = pVerkTypeDef
                End If
            Else
                getTypeDef = pVerkTypeDef
            End If
        End Function

        ''' <summary>
        ''' Hidden from the property grid; only Description and Type are shown there.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        <System.ComponentModel.DefaultValue(0)> _
        <System.ComponentModel.DisplayName("Markierungstyp")> _
        <System.ComponentModel.Description("Typ der Bodenmarkierung")> _
        <System.ComponentModel.Category("HMapSig-Verkehr")> _
        Public ReadOnly Property Name As String
            Get
                ' When getTypeDef returns Nothing, reading .Name throws, and the Catch turns that
                ' into an empty string for an unknown type.
                Try
                    Return getTypeDef.Name
                Catch ex As Exception
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Shown in the property grid as the read-only long description of the current type.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.DefaultValue(0)> _
        <System.ComponentModel.DisplayName("Markierungstyp Beschreibung")> _
        <System.ComponentModel.Description("Langbezeichnung Typ der Bodenmarkierung")> _
        <System.ComponentModel.Category("HMapSig-Verkehr")> _
        Public ReadOnly Property Description As String
            Get
                ' Same pattern as Name: an unresolved type shows an empty string instead of an
                ' error.
                Try
                    Return getTypeDef.Desc
                Catch ex As Exception
                    Return ""
                End Try
            End Get
        End Property

    End Class
    ''' <summary>Klasse, für Verkehr</summary>
    Partial Public Class HMapVerkLinie
        Inherits HMapVerkBase

        ''' <summary>
        ''' Overloads rather than Overrides, so this runs only when called through this type; it
        ''' just passes cleanup to the base class.
        ''' </summary>
        Public Overloads Sub myFinalize()
            MyBase.myFinalize()
        End Sub

        ''' <summary>
        ''' Every failure returns Nothing. Exceptions are logged, and callers only see the
        ''' missing result.
        ''' </summary>
        Public Shared Function createObj(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As HMapVerkLinie
            ' Defaults to Nothing so that every early exit and the Catch path leave the result
            ' unset.
            createObj = Nothing
            Dim LineObj As Curve = Nothing
            Try
                Dim ModelSpace As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForRead)
                LineObj = selectSingleCurve(TrAct, AcadDoc, ControlChars.Cr & "Polylinie wählen: ", OpenMode.ForRead, False)
                ' Only curves owned directly by model space are accepted; a cancelled pick or an
                ' entity elsewhere gets a user message and no object.
                If Not LineObj Is Nothing AndAlso LineObj.OwnerId = ModelSpace.ObjectId Then
                    ' The key is built from a fixed prefix plus the curve handle in hex, so the
                    ' same curve always produces the same key.
                    Dim myHMapObj As New HMapVerkLinie(LineObj.ObjectId, HMapSigBase.CreateSigKey("HMapVerkehrLinie", Hex(LineObj.Handle.Value)))
                    ' getDefaults fails when the combo box text matches no known line type; then
                    ' nothing is stored.
                    If Not myHMapObj Is Nothing AndAlso myHMapObj.getDefaults Then
                        myHMapObj.pLineObjID = LineObj.ObjectId
                        ' The object is returned only after saveCacheData reports success; on
                        ' failure the result stays Nothing.
                        If myHMapObj.saveCacheData(TrAct, AcadDoc) Then
                            createObj = myHMapObj
                        End If
                    Else
                        MessageAdd("Kein Verkehrslinientyp ausgewählt", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", Nothing, MsgTypes.MsgUserError, False, Nothing)
                    End If
                Else
                    MessageAdd("Kein Element gezeigt oder Element nicht im Modellbereich", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", Nothing, MsgTypes.MsgUserError, False, Nothing)
                End If
            Catch ex As Exception
                MessageAdd("Fehler beim Erzeugen der Verkehrslinie", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", ex, MsgTypes.All, False, Nothing)
            End Try
        End Function

        ''' <summary>
        ''' Converts a multiple selection of curves in one pass. Returns False when the selection is
        ''' empty or cancelled, when any save fails, or on an exception. Curves whose type cannot be
        ''' resolved are reported and skipped, but the result can still be True. A failed save stops
        ''' the loop at once, and curves already saved by earlier iterations are not undone here.
        ''' </summary>
        Public Shared Function createObjMultiple(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean
            createObjMultiple = True
            Try

                Dim ModelSpace As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForRead)
                Dim LineObjects As ObjectIdCollection = selectMultipleCurves(TrAct, AcadDoc, "", "*", True, OpenMode.ForRead, False, True, True, False)
                If Not LineObjects Is Nothing AndAlso LineObjects.Count > 0 Then
                    For Each LineObjID As ObjectId In LineObjects
                        ' Each selected ID is reopened as a Curve so that its handle can build the
                        ' object key.
                        Dim LineObj As Curve = getObjectByObjectID(TrAct, LineObjID, OpenMode.ForRead)
                        Dim myHMapObj As New HMapVerkLinie(LineObj.ObjectId, HMapSigBase.CreateSigKey("HMapVerkehrLinie", Hex(LineObj.Handle.Value)))
                        ' getDefaults reads the same combo box text on every iteration, so all
                        ' curves in one run get the same type.
                        If Not myHMapObj Is Nothing AndAlso myHMapObj.getDefaults Then
                            myHMapObj.pLineObjID = LineObj.ObjectId
                            If Not myHMapObj.saveCacheData(TrAct, AcadDoc) Then
                                MessageAdd("Fehler bei Umwandlung zu Verkehrsobjekt, Handle &h" & Hex(LineObj.Handle.Value) & "." & vbCrLf & "Gesamter Vorgang abgebrochen.", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", Nothing, MsgTypes.MsgUserError, False, Nothing)
                                Return False
                            End If
                        Else
                            MessageAdd("Kein Verkehrslinientyp ausgewählt", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", Nothing, MsgTypes.MsgUserError, False, Nothing)
                        End If
                    Next
                Else
                    Return False
                End If

            Catch ex As Exception
                MessageAdd("Feher ", "TORTERIO.HMap.HMapObjects.HMapVerkLinie.createObj", ex, MsgTypes.All, False, Nothing)
                createObjMultiple = False
            End Try
        End Function

        ''' <summary>
        ''' Finds the combo box text in pVerkTypeDefNamesL; the ID at the same index of
        ''' pVerkTypeDefIDsL is the type. The first match wins. Example: names {"A","B"} with IDs
        ''' {10,20} and text "B" give Type = 20 and True. No match returns False and leaves Type
        ''' unchanged. True is returned once a name matches, whether or not the Type setter accepted
        ''' the ID.
        ''' </summary>
        Public Overrides Function getDefaults() As Boolean
            getDefaults = False
            Dim sTypeDefMeaning As String = AppGlobal.HMapMainUI.COMB_Verkehr_BodenMarkierungen_Linien_Typ.Text
            For jj As Integer = 0 To HMapVerktypes.pVerkTypeDefNamesL.GetUpperBound(0)
                If HMapVerktypes.pVerkTypeDefNamesL(jj) = sTypeDefMeaning Then
                    Me.Type = HMapVerktypes.pVerkTypeDefIDsL(jj)
                    Return True
                End If
            Next
        End Function

        ''' <summary>
        ''' Rebuilds the display entities for a line marking. This needs a valid source curve, and
        ''' deleteDispLines must succeed first so that old entities are gone before new ones are
        ''' made.
        ''' </summary>
        Public Overrides Function createDispElements(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean
            'prüfen ob Erzeugung zulässig
            createDispElements = False
            If pLineObjID.IsValid AndAlso deleteDispLines(TrAct, AcadDoc) Then
                Dim VerkTypeDef As HMapVerkTypeDef = getTypeDef
                If Not VerkTypeDef Is Nothing Then
                    If My.Settings.HMapDebugOutput Then AcSendMessage(ControlChars.Cr & "Regen HMapObj: " & Key, False, False, True)

                    'Variablen intialisieren und freigeben
                    If pDispLines Is Nothing = False Then
                        ' The old collection is disposed and replaced, so IDs from an earlier
                        ' build never count toward this build's result.
                        pDispLines.Dispose()
                        pDispLines = Nothing
                    End If
                    pDispLines = New ObjectIdCollection()
                    'LineObjs erzeugen
                    createLineObjs(AcadDoc, TrAct, pLineObjID, VerkTypeDef, pDispLines)

                    'Return erneut prüfen
                    createDispElements = Not pDispLines Is Nothing AndAlso pDispLines.Count > 0


                End If

                ' The debug trailer is written whenever deletion succeeded, even if the type
                ' definition could not be resolved.
                If My.Settings.HMapDebugOutput Then AcSendMessage(" finished", True, False, True)
            End If
        End Function

        ''' <summary>
        ''' The setter clears the cache, then lets getTypeDef(value) fill it, and updates
        ''' pVerkTypeID only if that worked. Clearing first matters because a failed lookup leaves
        ''' the cache untouched, and a stale definition would otherwise make an unknown value look
        ''' valid. Example: Type = 7 with 7 unknown leaves pVerkTypeID as it was and the cache
        ''' empty, so the next getTypeDef() reloads the old type.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
        <DefaultValueAttribute(0)> _
        <DisplayName("Markierungstyp")> _
        <Description("Typ der Bodenmarkierung")> _
        <Category("HMapSig-Verkehr")> _
        Public Property Type As Integer
            Get
                Return pVerkTypeID
            End Get
            Set(ByVal value As Integer)
                pVerkTypeDef = Nothing
                getTypeDef(value)
                If Not pVerkTypeDef Is Nothing Then
                    pVerkTypeID = value
                End If
            End Set
        End Property


    End Class


    ''' <summary>Klasse, für Verkehr</summary>
    Partial Public Class HMapVerkFlaeche
        Inherits HMapVerkBase

        Public Overloads Sub myFinalize()
            MyBase.myFinalize()
        End Sub

        ''' <summary>
        ''' Creates an area marking from two picks: the boundary curve, then a block reference used
        ''' as the direction arrow. Only the boundary is checked for model-space ownership. Both IDs
        ''' are stored before saveCacheData, because createDispElements needs both of them.
        ''' </summary>
        Public Shared Function createObj(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As HMapVerkFlaeche
            createObj = Nothing
            Dim LineObj As Curve = Nothing
            Dim BlPfeilObj As BlockReference = Nothing
            Dim BlObj As BlockReference = Nothing
            Try
                Dim ModelSpace As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForRead)
                LineObj = selectSingleCurve(TrAct, AcadDoc, ControlChars.Cr & "Flächengrenze wählen: ", OpenMode.ForRead, True)
                If Not LineObj Is Nothing AndAlso LineObj.OwnerId = ModelSpace.ObjectId Then
                    BlPfeilObj = selectSingle_byGeomName(TrAct, AcadDoc, ControlChars.Cr & "Richtungspfeil wählen: ", GetType(BlockReference).ToString, OpenMode.ForRead, False)
                    If Not BlPfeilObj Is Nothing Then
                        Dim myHMapObj As New HMapVerkFlaeche(LineObj.ObjectId, HMapSigBase.CreateSigKey("HMapVerkehrFlaeche", Hex(LineObj.Handle.Value)))
                        If Not myHMapObj Is Nothing AndAlso myHMapObj.getDefaults Then
                            myHMapObj.pLineObjID = LineObj.ObjectId
                            myHMapObj.pBlRefObjID = BlPfeilObj.ObjectId
                            If myHMapObj.saveCacheData(TrAct, AcadDoc) Then
                                createObj = myHMapObj
                            End If
                        Else
                            MessageAdd("Kein Verkehrslinientyp ausgewählt", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj", Nothing, MsgTypes.MsgUserError, False, Nothing)
                        End If
                    Else
                        MessageAdd("Kein Richtungspfeil gezeigt", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj", Nothing, MsgTypes.MsgUserError, False, Nothing)
                    End If
                Else
                    MessageAdd("Kein Element gezeigt oder Element nicht im Modellbereich", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj", Nothing, MsgTypes.MsgUserError, False, Nothing)
                End If
            Catch ex As Exception
                MessageAdd("Fehler bei Erstellung Verkehrsfläche", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj", ex, MsgTypes.All, False, Nothing)
            End Try
        End Function


        ''' <summary>
        ''' Same lookup as the line version, but against the area lists pVerkTypeDefNamesF and
        ''' pVerkTypeDefIDsF.
        ''' </summary>
        Public Overrides Function getDefaults() As Boolean
            getDefaults = False
            Dim sTypeDefMeaning As String = AppGlobal.HMapMainUI.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.Text
            For jj As Integer = 0 To HMapVerktypes.pVerkTypeDefNamesF.GetUpperBound(0)
                If HMapVerktypes.pVerkTypeDefNamesF(jj) = sTypeDefMeaning Then
                    Me.Type = HMapVerktypes.pVerkTypeDefIDsF(jj)
                    Return True
                End If
            Next
        End Function

        ''' <summary>
        ''' Builds the fill for an area: a fill block inserted at the arrow's position and rotation,
        ''' then clipped to the boundary. This needs both source IDs to be valid and the old display
        ''' entities to be deleted first.
        ''' </summary>
        Public Overrides Function createDispElements(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean
            'prüfen ob Erzeugung zulässig
            createDispElements = False
            If pLineObjID.IsValid AndAlso pBlRefObjID.IsValid AndAlso deleteDispLines(TrAct, AcadDoc) Then
                Dim VerkTypeDef As HMapVerkTypeDef = getTypeDef
                If Not VerkTypeDef Is Nothing Then
                    If My.Settings.HMapDebugOutput Then AcSendMessage(ControlChars.Cr & "Regen HMapObj: " & Key, False, False, True)

                    'Variablen intialisieren und freigeben
                    If pDispLines Is Nothing = False Then
                        pDispLines.Dispose()
                        pDispLines = Nothing
                    End If
                    pDispLines = New ObjectIdCollection()
                    'LineObjs erzeugen
                    Dim ModelSpace As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                    Dim RLineObj As Curve = getObjectByObjectID(TrAct, pLineObjID, OpenMode.ForRead)
                    Dim BlRefObj As BlockReference = getObjectByObjectID(TrAct, pBlRefObjID, OpenMode.ForRead)
                    ' An erased or missing boundary or arrow creates nothing, and the method
                    ' returns False.
                    If Not RLineObj Is Nothing AndAlso RLineObj.IsErased = False AndAlso Not BlRefObj Is Nothing AndAlso BlRefObj.IsErased = False Then
                        ' The boundary is turned into a point list, with arc segments split at the
                        ' configured spacing, so it can serve as a clip outline.
                        Dim BorderPoints_Lang As Point3dCollection = CurveToPoints_SegArcsOnly(RLineObj, My.Settings.HMapVerk_BoundarySegDist)
                        If Not BorderPoints_Lang Is Nothing Then
                            ' The fill block name is resolved against two symbol directories,
                            ' preferred first, with the apps-path placeholder replaced in each.
                            ' The preferred path is uppercased before the replace, so its
                            ' placeholder matches regardless of case.
                            Dim BlockFullName As String = BlockNameToFullName(TrAct, AcadDoc, _
                                                                  VerkTypeDef.FBlockName_Fill, _
                                                                  {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), _
                                                                   Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
                            If Not BlockFullName Is Nothing AndAlso BlockFullName.Length > 0 Then
                                ' The fill goes on the type's second layer with that layer's
                                ' colour.
                                Dim LineLayer As ObjectId = createLayer(TrAct, AcadDoc.Database, VerkTypeDef.ALayerName2, VerkTypeDef.ALayerColor2, -1, 0, "", True, True, 0)

                                ' Using the arrow's position and rotation with unit scale makes
                                ' the fill pattern follow the arrow's direction.
                                Dim blRefObjID As ObjectId = BlockRefInsert(TrAct, AcadDoc, ModelSpace, BlockFullName, BlRefObj.Position, LineLayer, New Scale3d(1, 1, 1), BlRefObj.Rotation, True, MsgTypes.All)

                                If blRefObjID.IsValid Then
                                    Dim BlRef As BlockReference = getObjectByObjectID(TrAct, blRefObjID, OpenMode.ForWrite)
                                    ' Points closer than 0.0001 are merged before clipping, so
                                    ' near-duplicate vertices from segmentation do not reach the
                                    ' clip outline.
                                    Dim newPoints As Point3dCollection = cleanDuplicatePoints(BorderPoints_Lang, 0.0001, True)
                                    ' If clipping fails the inserted block is erased at once, so
                                    ' an unclipped fill never stays in the drawing.
                                    If Not BlockRefClip(BlRef, newPoints) Then
                                        'Clip fehlgeschlagen
                                        BlRef.Erase(True)
                                    Else
                                        'Clip erfolgreich
                                        pBlRefID = BlRef.ObjectId
                                        ' The clipped block is both remembered in pBlRefID and
                                        ' added to pDispLines, so it counts toward the result.
                                        pDispLines.Add(BlRef.ObjectId)
                                        createDispElements = True
                                    End If


                                Else
                                    MessageAdd("Fehler Erstellung Verkehrsfläche, Block nicht eingesetzt ('" & VerkTypeDef.FBlockName_Fill & "')", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createDispElements", Nothing, MsgTypes.All, False, Nothing)
                                End If
                            Else
                                MessageAdd("Fehler Erstellung Verkehrsfläche, Block nicht gefunden ('" & VerkTypeDef.FBlockName_Fill & "')", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createDispElements", Nothing, MsgTypes.All, False, Nothing)
                            End If

                        Else
                            MessageAdd("Fehler bei Segmentierung des Grenzelements", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createDispElements", Nothing, MsgTypes.All, False, Nothing)
                        End If
                    End If

                    'Return erneut prüfen
                    createDispElements = Not pDispLines Is Nothing AndAlso pDispLines.Count > 0

                End If
                ' Written even when the type definition could not be resolved, as long as deletion
                ' succeeded.
                If My.Settings.HMapDebugOutput Then AcSendMessage(" finished", True, False, True)
            End If
        End Function

        ''' <summary>
        ''' Places a direction-arrow block for the area type currently chosen in the combo box, at a
        ''' picked point and rotation, on the type's third layer. Returns True only if the block was
        ''' inserted. A cancelled point pick, or a type without a direction block name, returns
        ''' False without a message.
        ''' </summary>
        Public Shared Function createObj_Richtungspfeil(ByRef TrAct As Transaction, ByRef AcadDoc As Bricscad.ApplicationServices.Document) As Boolean
            createObj_Richtungspfeil = False
            Dim InsertPoint As Point3d
            Try
                Dim sRChtungBlTypeDefMeaning As String = AppGlobal.HMapMainUI.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.Text
                Dim iVerkFTypeID As Integer = -1
                For jj As Integer = 0 To HMapVerktypes.pVerkTypeDefNamesF.GetUpperBound(0)
                    If HMapVerktypes.pVerkTypeDefNamesF(jj) = sRChtungBlTypeDefMeaning Then
                        iVerkFTypeID = HMapVerktypes.pVerkTypeDefIDsF(jj)
                        Exit For
                    End If
                Next

                ' -1 is the "no matching name" value from the loop above and leads to the "Kein
                ' Flächentyp gewählt" message.
                If iVerkFTypeID >= 0 Then
                    Dim myEditor As Editor = AcadDoc.Editor
                    If getPoint(myEditor, ControlChars.CrLf & "Einfügepunkt Richtungsblock zeigen: ", InsertPoint) Then

                        ' The picked point is converted to WCS for the insertion, while
                        ' getRotAngle below is given the unconverted point as its base.
                        Dim acInsPtWCS As Point3d = getWcsPoint(AcadDoc, InsertPoint)

                        myEditor = AcadDoc.Editor
                        Dim RotAngle As Double = getRotAngle(myEditor, ControlChars.CrLf & "Drehung: ", InsertPoint, True, -1)

                        Dim VerkHMapTypeDef As HMapVerkTypeDef = Nothing
                        If iVerkFTypeID >= 0 AndAlso HMapVerkTypes.HMapVerkTypeDefs.Contains(HMapVerkTypeDef.IDtoKey(iVerkFTypeID)) Then
                            VerkHMapTypeDef = HMapVerkTypes.HMapVerkTypeDefs(HMapVerkTypeDef.IDtoKey(iVerkFTypeID))
                            ' A type without a direction block name skips insertion and leaves the
                            ' result False.
                            If Not VerkHMapTypeDef.FBlockName_Direction Is Nothing AndAlso VerkHMapTypeDef.FBlockName_Direction.Length > 0 Then

                                Dim ModelSpace As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)

                                Dim BlockFullName As String = BlockNameToFullName(TrAct, AcadDoc, _
                                                                    VerkHMapTypeDef.FBlockName_Direction, _
                                                                    {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), _
                                                                     Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
                                ' Layer three of the type definition holds the arrow; the fill
                                ' uses layer two.
                                Dim LineLayer As ObjectId = createLayer(TrAct, AcadDoc.Database, VerkHMapTypeDef.ALayerName3, VerkHMapTypeDef.ALayerColor3, -1, 0, "", False, True, 0)
                                Dim FScale As Scale3d = New Scale3d(1, 1, 1)
                                Dim blRefObjID As ObjectId = BlockRefInsert(TrAct, AcadDoc, ModelSpace, BlockFullName, acInsPtWCS, LineLayer, FScale, RotAngle, True, MsgTypes.All)
                                If blRefObjID.IsValid Then

                                    createObj_Richtungspfeil = True
                                Else
                                    MessageAdd("Fehler bei Blockeinfügung", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj_Richtungspfeil", Nothing, MsgTypes.All, False, Nothing)
                                End If

                            End If
                        End If
                    End If
                Else
                    MessageAdd("Kein Flächentyp gewählt", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj_Richtungspfeil", Nothing, MsgTypes.All, False, Nothing)
                End If

            Catch ex As Exception
                MessageAdd("Fehler bei Blockeinfügung", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj_Richtungspfeil", ex, MsgTypes.All, False, Nothing)
            End Try
        End Function

        ''' <summary>
        ''' Same validation as HMapVerkLinie.Type: an unknown ID is ignored and the previous type
        ''' stays in force.
        ''' </summary>
        <System.ComponentModel.Browsable(True)> _
        <DefaultValueAttribute(0)> _
        <DisplayName("Markierungstyp")> _
        <Description("Typ der Bodenmarkierung")> _
        <Category("HMapSig-Verkehr")> _
        Public Property Type As Integer
            Get
                Return pVerkTypeID
            End Get
            Set(ByVal value As Integer)
                pVerkTypeDef = Nothing
                getTypeDef(value)
                If Not pVerkTypeDef Is Nothing Then
                    pVerkTypeID = value
                End If
            End Set
        End Property

    End Class

    ''' <summary>Klasse, für Verkehr</summary>
    Partial Public Class HMapVerkParkplatzFlaeche
        Inherits HMapVerkBase

        ''' <summary>
        ''' This part of the class only passes cleanup on to the base class.
        ''' </summary>
        Public Overloads Sub myFinalize()
            MyBase.myFinalize()
        End Sub

    End Class


#End Region


End Class
