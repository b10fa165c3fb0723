' Manages the drawing entities that belong to one height profile, which are found through extended
' entity data (XData) whose registered application name equals Key. getAllSlaveGeom and
' getAllBaseGeom read the drawing into the shared fields pAchseObjID, pProfileLineObjID,
' pSlaveObjectIDs, pStations and pGeomInsideProfileObjIDs. createSlaveObjects draws the diagram
' from those fields, so it needs pStations filled and pAchseObjID valid first. deleteSlaveObjects
' erases the ids held in pSlaveObjectIDs, and explodeProfile strips the key tags from every
' related entity. All database access runs inside the transaction the caller passes in.
Option Explicit On
Imports System.Collections.Generic
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports Teigha.Runtime
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.HMap.HMapObjects.HMapProfile
Imports TORTERIO.HMap.HMapObjects.HMapProfile.HMapProfilePoint

Partial Public Class HMapObjects
#Region "Bemaßungs-Profil"
    Partial Class HMapProfile
        Inherits HMapObjectBase

#Region "Private Methods"


#End Region 'Private Methods

#Region "Public Methods"

        ''' <summary>
        ''' Strips this profile's XData from the axis, the profile line, each station source entity
        ''' and each slave entity, so they remain as ordinary drawing objects. Returns False and
        ''' logs a message if any access fails; entities handled before the failure keep their
        ''' changed XData.
        ''' </summary>
        Public Function explodeProfile(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            Dim res As Boolean = True
            Try 'explode alle Erstellten Objekte
                'remove XData-Values
                Dim XD_RegAppName() As Short = {1001} 'TORTERIO_ADS-RegAppName (1001)
                ' Group code 1001 marks a registered application name; an XData list holding only
                ' that entry with the key carries no values for it, which is how the values are
                ' removed.
                Dim XD_RegAppValue() As Object = {Me.Key}
                Dim XD_KeyName() As Short = {1001} 'TORTERIO_Beziehung zu einer Achse 
                Dim XD_KeyValue() As Object = {"HMapProf"}

                If Me.pAchseObjID.IsValid Then
                    ' Ids that are no longer valid are skipped, so a profile whose axis was
                    ' deleted can still be exploded.
                    CType(getObjectByObjectID(TrAct, Me.pAchseObjID, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(XD_RegAppName, XD_RegAppValue)
                End If

                If Me.pProfileLineObjID.IsValid Then
                    CType(getObjectByObjectID(TrAct, Me.pProfileLineObjID, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(XD_RegAppName, XD_RegAppValue)
                    ' The profile line gets a second call for the "HMapProf" application, so the
                    ' value list tied to that name is cleared as well.
                    CType(getObjectByObjectID(TrAct, Me.pProfileLineObjID, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(XD_KeyName, XD_KeyValue)
                End If

                If Not Me.pStations Is Nothing Then
                    Dim objID As ObjectId
                    ' The source entity depends on the point type: Dgm points use DgmObjID and
                    ' Punkt points use BlockObjID. Any other type leaves objID unchanged from the
                    ' previous pass.
                    For Each kvp As HMapProfile.HMapProfilePoint In Me.pStations.Values
                        Select Case kvp.PntType
                            Case HMapProfile.ProfEntityType.Dgm
                                objID = kvp.DgmObjID
                            Case HMapProfile.ProfEntityType.Punkt
                                objID = kvp.BlockObjID
                        End Select
                        If objID.IsValid Then
                            CType(getObjectByObjectID(TrAct, objID, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(XD_RegAppName, XD_RegAppValue)
                        End If
                    Next
                End If

                ' Slave entities are the generated diagram parts that getAllSlaveGeom or
                ' createSlaveObjects collected.
                If Not Me.pSlaveObjectIDs Is Nothing Then
                    For Each slaveID As ObjectId In Me.pSlaveObjectIDs
                        If slaveID.IsValid Then
                            CType(getObjectByObjectID(TrAct, slaveID, OpenMode.ForWrite).AcadObject, BricscadDb.AcadEntity).SetXData(XD_RegAppName, XD_RegAppValue)
                        End If
                    Next
                End If
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Fehler bei Entfernung der Profil-Objektinformationen", _
                                 "TORTERIO.HMap.HMapObjects.HMapProfile.explodeProfile", ex, TORTERIOMessaging.MsgTypes.Exception)
                res = False
            End Try
            Return res
        End Function

        ''' <summary>
        ''' Builds the whole profile diagram in model space. It needs a non-empty station list, a
        ''' valid axis and write access to model space; otherwise it logs why and returns False. The
        ''' diagram parts are created in a fixed order, and each step runs only while all earlier
        ''' steps returned True.
        ''' </summary>
        Public Function createSlaveObjects(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal AllExtents() As Double) As Boolean
            Dim res As Boolean = True
            Try
                'Erkennung, ob vernünftige Daten zur Achse vorhanden
                If Me.pStations IsNot Nothing AndAlso Me.pStations.Count > 0 Then
                    'Erkennung, ob Achse vorhanden
                    If Me.pAchseObjID.IsValid Then
                        ' Model space is opened for write once here and passed to every drawing
                        ' step below.
                        Dim ModelSpace As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                        If Not ModelSpace Is Nothing Then 'Schreiberlaubnis für Model erhalten
                            If My.Settings.HMapDebugOutput Then AcSendMessage(vbCr & "Regen HMapObj: " & Me.Key, False, False, True)
                            'Profillinie zeichnen (durchverbinden der Stationierungspunkte)
                            If Me.BaseHeight = -999 Then Me.BaseHeight = getBaseHeightAuto()
                            ' A base height of -999 is treated as unset and is replaced by
                            ' getBaseHeightAuto before the profile polyline is drawn, because
                            ' later steps draw relative to it. The polyline result gates all later
                            ' drawing steps, but the geometry collection below runs regardless.
                            res = createProfilePlineFromStationColl(TrAct, AcadDoc, ModelSpace)
                            'jetzt die Geometries projizieren, welche außerhalb des Profils liegen
                            Dim geomPnts As Dictionary(Of Integer, HMapProfile.projectedGeomPoints) = Nothing
                            ' Only entities that getAllSlaveGeom found inside the profile extents
                            ' are projected; without any, geomPnts stays Nothing for the steps
                            ' below.
                            If Not Me.pGeomInsideProfileObjIDs Is Nothing AndAlso Me.pGeomInsideProfileObjIDs.Count > 0 Then
                                Dim orderCrit() As String
                                Dim ordered() As projectedGeomPoints
                                Dim cnt As Integer = 0
                                'Ermittlung LayerName und Sortierung
                                ReDim orderCrit(Me.pGeomInsideProfileObjIDs.Count - 1)
                                ReDim ordered(Me.pGeomInsideProfileObjIDs.Count - 1)
                                ' Erased or invalid ids are dropped, so cnt can end up lower than
                                ' the collection count. The arrays are then trimmed to cnt entries
                                ' before sorting.
                                For Each objID As ObjectId In Me.pGeomInsideProfileObjIDs
                                    If objID.IsValid AndAlso Not objID.IsErased Then
                                        Dim tmp As New projectedGeomPoints(TrAct, objID, Me)
                                        orderCrit(cnt) = tmp.LayerName
                                        ordered(cnt) = tmp
                                        cnt = cnt + 1
                                    End If
                                Next
                                If cnt > 0 Then
                                    ReDim Preserve orderCrit(cnt - 1)
                                    ReDim Preserve ordered(cnt - 1)
                                    ' Sorts both arrays by layer name, keeping each projected
                                    ' geometry beside its name. For example, layers "B","A","C"
                                    ' come out as A, B, C.
                                    Array.Sort(orderCrit, ordered)
                                    ' The dictionary keys run from 1 upward in layer-name order;
                                    ' in the example above, A gets 1, B gets 2 and C gets 3.
                                    geomPnts = New Dictionary(Of Integer, projectedGeomPoints)
                                    For i As Integer = ordered.GetLowerBound(0) To ordered.GetUpperBound(0)
                                        geomPnts.Add(i + 1, ordered(i))
                                    Next
                                Else
                                    geomPnts = Nothing
                                End If
                            End If
                            'restliche Slaveobjekte erzeugen
                            If Not Me.pSlaveObjectIDs Is Nothing Then
                                ' The old slave collection is disposed and replaced, so ids of
                                ' earlier diagram parts are no longer tracked here. The create
                                ' steps below append to the new collection.
                                Me.pSlaveObjectIDs.Dispose()
                                Me.pSlaveObjectIDs = Nothing
                            End If
                            Me.pSlaveObjectIDs = New ObjectIdCollection
                            'SlaveobjekteZeichnen
                            If res AndAlso Me.GetType.Equals(GetType(HMapProfile)) Then res = createAxisLines(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs, AllExtents)
                            ' Point lines, station blocks and polyline blocks receive geomPnts,
                            ' which may be Nothing when there is no projected geometry.
                            If res Then res = createPntLines(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs, geomPnts)
                            If res AndAlso Me.GetType.Equals(GetType(HMapProfile)) Then res = createTics(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs, AllExtents)
                            If res AndAlso Me.GetType.Equals(GetType(HMapProfile)) Then res = createRasterLines(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs, AllExtents)
                            If res Then res = createStationBlocks(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs, geomPnts)
                            If res Then res = createPLineBlocks(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs, geomPnts)
                            If res Then res = createBaseBlock(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs)
                            ' Symbols and the extra draw functions are produced only when
                            ' pPntSymbDraw is set.
                            If res AndAlso Me.pPntSymbDraw Then res = createPLineSymbs(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs)
                            If res AndAlso Me.pPntSymbDraw Then res = execDrawFunctions(TrAct, AcadDoc, ModelSpace, Me.pSlaveObjectIDs)
                            ' Rescaling of the projected geometry runs after all blocks exist.
                            If res Then res = rescaleGeomProjected(TrAct, AcadDoc, ModelSpace)

                            ' Cross-section points run last and also get the axis id.
                            If res Then res = createCrossSectionPoints(TrAct, AcadDoc, ModelSpace, Me.pAchseObjID, Me.pSlaveObjectIDs, AllExtents, geomPnts)
                            If My.Settings.HMapDebugOutput Then AcSendMessage(" finished", True, False, True)
                        Else
                            TORTERIOMessaging.MessageAdd("Modellbereich kann nicht zum Schreiben geöffnet werden", _
                                             "TORTERIO.HMap.HMapObjects.HMapProfile.createNew")
                            res = False
                        End If
                    Else
                        TORTERIOMessaging.MessageAdd("keine Achse definiert", _
                                         "TORTERIO.HMap.HMapObjects.HMapProfile.createNew")
                        res = False
                    End If
                Else
                    TORTERIOMessaging.MessageAdd("keine Basiselemente zur Höhenermittlung vorhanden (Dgm bzw. Vermessungspunkte)", _
                                     "TORTERIO.HMap.HMapObjects.HMapProfile.createNew")
                    res = False
                End If
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Fehler beim Erstellen von ProfilDiagramm-Teilen", _
                                 "TORTERIO.HMap.HMapObjects.HMapProfile.createSlaveObjects", ex, TORTERIOMessaging.MsgTypes.Exception)
                res = False
            End Try
            Return res
        End Function


        ''' <summary>
        ''' Rebuilds the axis id, the profile line id and the slave ids from entities tagged with
        ''' Key. With getExtGeomsInsideExtents, it also gathers other drawing entities lying within
        ''' the combined extents of the profile line and the slaves. An empty key returns False.
        ''' </summary>
        Public Function getAllSlaveGeom(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean, ByVal getExtGeomsInsideExtents As Boolean) As Boolean
            Dim res As Boolean = False
            Dim ExtRect As Extents3d
            Dim ExtInit As Boolean = False
            If Not String.IsNullOrEmpty(Me.Key) AndAlso Me.Key.Length > 0 Then
                Try
                    ' Cached state is kept when ReInit is False and both key ids are still valid;
                    ' no search is made.
                    If Not ReInit AndAlso Me.pAchseObjID.IsValid AndAlso Me.pProfileLineObjID.IsValid Then
                        res = True
                    Else
                        If Not Me.pSlaveObjectIDs Is Nothing Then
                            Me.pSlaveObjectIDs.Dispose()
                            Me.pSlaveObjectIDs = Nothing
                        End If
                        ' The station list is replaced with an empty one here; getAllBaseGeom is
                        ' what fills it again.
                        Me.pStations = New SortedList(Of Double, HMapProfilePoint)
                        Me.pSlaveObjectIDs = New ObjectIdCollection
                        ' Finds every entity whose XData contains the application name Key.
                        Dim selSetRef As SelectionSet = TORTERIOAcTools.getSelectionSet_ByEEDAppName(AcadDoc.Editor, Me.Key)
                        If Not selSetRef Is Nothing AndAlso selSetRef.GetObjectIds.Length > 0 Then
                            Dim tmpEnt As Entity
                            For Each selObj As SelectedObject In selSetRef
                                tmpEnt = TrAct.GetObject(selObj.ObjectId, OpenMode.ForRead)
                                Dim typedVals() As TypedValue = tmpEnt.XData.AsArray
                                ' Each 1001 entry equal to the key is followed by the entry
                                ' holding the geometry type, which decides the role of the entity.
                                For n As Integer = 0 To typedVals.GetUpperBound(0)
                                    If typedVals(n).TypeCode = 1001 AndAlso typedVals(n).Value.ToString = Me.Key Then
                                        ' Profile line, Charakteristisch and all unlisted types
                                        ' widen the extent rectangle. Charakteristisch and
                                        ' unlisted types are also stored as slaves, while the axis
                                        ' only sets its id.
                                        Select Case CInt(typedVals(n + 1).Value)
                                            Case XData.GeomType.Achse
                                                Me.pAchseObjID = selObj.ObjectId
                                            Case XData.GeomType.Achsprofil
                                                Me.pProfileLineObjID = selObj.ObjectId
                                                widenExtRect(ExtRect, ExtInit, tmpEnt.GeometricExtents)
                                            Case XData.GeomType.Charakteristisch
                                                Me.pSlaveObjectIDs.Add(selObj.ObjectId)
                                                widenExtRect(ExtRect, ExtInit, tmpEnt.GeometricExtents)
                                            ' Station, own-definition and HMap_AECH_Pnt entities
                                            ' are neither slaves nor part of the extents here;
                                            ' getAllBaseGeom evaluates them.
                                            Case XData.GeomType.HMapStationierung
                                            Case XData.GeomType.EigeneDefinition
                                            Case XData.GeomType.HMap_AECH_Pnt
                                            Case Else
                                                Me.pSlaveObjectIDs.Add(selObj.ObjectId)
                                                widenExtRect(ExtRect, ExtInit, tmpEnt.GeometricExtents)
                                        End Select
                                    End If
                                Next
                            Next
                        End If
                        ' The collection is rebuilt on every such call, so only entities found in
                        ' this pass are projected later.
                        If getExtGeomsInsideExtents Then
                            Me.pGeomInsideProfileObjIDs = New ObjectIdCollection
                            Dim LayFilter As String = My.Settings.HMapPro_ProjGeom_LayerFilter
                            ' An empty layer filter setting is replaced by "*", which matches
                            ' every layer.
                            If String.IsNullOrWhiteSpace(LayFilter) Then LayFilter = "*"
                            ' The wildcards select block references, every entity type whose name
                            ' contains LINE or TEXT, and points.
                            Dim fltrString As String = "INSERT,*LINE*,*TEXT*,POINT"
                            Dim selSetGeom As SelectionSet = TORTERIOAcTools.getSelectionSet_ByObjectType(AcadDoc.Editor, fltrString, LayFilter)
                            If Not selSetGeom Is Nothing AndAlso selSetGeom.Count > 0 Then
                                For Each objID As ObjectId In selSetGeom.GetObjectIds
                                    If objID.IsValid AndAlso Not objID.IsErased Then
                                        Dim tmpEnt As Entity = TrAct.GetObject(objID, OpenMode.ForRead)
                                        Try
                                            Dim curExt As Extents3d = tmpEnt.GeometricExtents
                                            ' An entity counts only when its extents lie
                                            ' completely inside the rectangle in X and Y; Z is
                                            ' ignored. For example, with a rectangle from (0,0) to
                                            ' (100,50), an entity from (10,10) to (120,20) is left
                                            ' out.
                                            If ExtRect.MinPoint.X <= curExt.MinPoint.X AndAlso ExtRect.MinPoint.Y <= curExt.MinPoint.Y Then
                                                If ExtRect.MaxPoint.X >= curExt.MaxPoint.X AndAlso ExtRect.MaxPoint.Y >= curExt.MaxPoint.Y Then
                                                    Me.pGeomInsideProfileObjIDs.Add(objID)
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ' A failure for one entity is logged with its handle
                                            ' in hex, and the loop goes on with the next entity.
                                            TORTERIOMessaging.MessageAdd2("Error evaluating GeomExtents for Profile (Handle: &h" & Hex(objID.Handle.Value) & ")", ex, TORTERIOMessaging.MsgTypes.Error)
                                        End Try
                                    End If
                                Next
                            End If
                        End If
                    End If
                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd("Fehler beim Ermitteln der Profil-Objekte", _
                                     "TORTERIO.HMap.HMapObjects.HMapProfile.getAllSlaveGeom", ex, TORTERIOMessaging.MsgTypes.Exception)
                    Return False
                End Try
                ' An error above returns False. Otherwise the result depends only on whether both
                ' the axis and the profile line are known, and a cached call with ReInit False
                ' ends here too.
                If Me.pAchseObjID.IsValid AndAlso Me.pProfileLineObjID.IsValid Then
                    res = True
                End If
            Else
                res = False
            End If
            Return res
        End Function


        ''' <summary>
        ''' Fills pStations from the entities tagged with Key and measured along the axis. Returns
        ''' True only when at least two stations exist, or when a non-empty list is already cached
        ''' and ReInit is False. Without a valid axis it logs a message and returns False.
        ''' </summary>
        Public Function getAllBaseGeom(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean
            Dim res As Boolean = False
            If Not String.IsNullOrEmpty(Me.Key) AndAlso Me.Key.Length > 0 Then
                If Me.pAchseObjID.IsValid Then 'keine Station ohne Achse
                    Try
                        ' A cached list is reused without checking whether the drawing has
                        ' changed.
                        If Not ReInit AndAlso Not Me.pStations Is Nothing AndAlso Me.pStations.Count > 0 Then
                            res = True
                        Else
                            ' The axis curve is needed as the length reference for station points.
                            Dim Achse As Curve = TrAct.GetObject(Me.pAchseObjID, OpenMode.ForRead)
                            If Not Achse Is Nothing Then
                                ' Distances are measured on the axis projected onto the XY plane,
                                ' and the Using block disposes that projected copy afterwards.
                                Using AchseGerade As Curve = Achse.GetOrthoProjectedCurve(New Plane)
                                'Achse und ReInit vorhanden -> also Stationen füllen
                                If Not Me.pStations Is Nothing Then
                                    Me.pStations.Clear()
                                    Me.pStations = Nothing
                                End If
                                Me.pStations = New SortedList(Of Double, HMapProfilePoint)
                                'alle Stationen in der Achse ermitteln
                                Dim selSetRef As SelectionSet = TORTERIOAcTools.getSelectionSet_ByEEDAppName(AcadDoc.Editor, Me.Key)
                                ' Only station and own-definition entities add points; the axis,
                                ' the profile line and Charakteristisch entities are skipped.
                                If Not selSetRef Is Nothing AndAlso selSetRef.GetObjectIds.Length > 0 Then
                                    For Each selObj As SelectedObject In selSetRef
                                        Dim typedVals() As TypedValue = getObjectByObjectID(TrAct, selObj.ObjectId, OpenMode.ForRead).XData.AsArray
                                        For n As Integer = 0 To typedVals.GetUpperBound(0)
                                            If typedVals(n).TypeCode = 1001 AndAlso typedVals(n).Value.ToString = Me.Key Then
                                                Select Case CInt(typedVals(n + 1).Value)
                                                    Case XData.GeomType.Achse
                                                        'Achse überspringen 
                                                    Case XData.GeomType.Achsprofil
                                                        'Profil zur Achse überspringen 
                                                    Case XData.GeomType.Charakteristisch
                                                        'überspringen 
                                                    Case XData.GeomType.HMapStationierung
                                                        'Stationierung    
                                                        Dim tmp As New HMapProfilePoint(TrAct, AcadDoc, selObj.ObjectId, Achse)
                                                        ' Stations are keyed by Dist0, so a second point at
                                                        ' the same distance is dropped and the first one
                                                        ' kept.
                                                        If Not tmp Is Nothing AndAlso tmp.isValid AndAlso Not pStations.ContainsKey(tmp.Dist0) Then
                                                            pStations.Add(tmp.Dist0, tmp)
                                                        End If
                                                    Case XData.GeomType.EigeneDefinition
                                                        'eigene Definition    
                                                        If selObj.ObjectId.IsValid AndAlso Not selObj.ObjectId.IsErased Then
                                                            Dim tmpEnt As Curve = TrAct.GetObject(selObj.ObjectId, OpenMode.ForRead)
                                                            ' A curve with its own definition can cross the axis
                                                            ' several times, and each crossing becomes a
                                                            ' station.
                                                            Dim ip As Point3dCollection = getProjectedIntersectionPoints(AchseGerade, tmpEnt)
                                                            If Not ip Is Nothing AndAlso ip.Count > 0 Then
                                                                For Each tmpPnt As Point3d In ip
                                                                    ' The distance comes from the crossing with Z set to
                                                                    ' 0 on the flat axis, while the height comes from
                                                                    ' the crossing's Z on the cutting curve. For
                                                                    ' example, a crossing at (4,0,14) gives the distance
                                                                    ' of (4,0,0) along the axis and height 14.
                                                                    Dim d As Double = AchseGerade.GetDistAtPoint _
                                                                        (New Point3d(CType(tmpPnt, Point3d).X, CType(tmpPnt, Point3d).Y, 0))
                                                                    Dim tmp As New HMapProfilePoint(TrAct, AcadDoc, selObj.ObjectId, d, CType(tmpPnt, Point3d).Z)
                                                                    If Not tmp Is Nothing AndAlso tmp.isValid AndAlso Not pStations.ContainsKey(tmp.Dist0) Then
                                                                        pStations.Add(tmp.Dist0, tmp)
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                    ' This type only logs a warning and adds no station.
                                                    Case XData.GeomType.HMap_AECH_Pnt
                                                        TORTERIOMessaging.MessageAdd2("Function not supported in this CAD-application 'HMapProfile.getAllBaseGeom' for 'Case ProfEntityType.Dgm'.", Nothing, TORTERIOMessaging.MsgTypes.Warning)
                                                End Select
                                            End If
                                        Next
                                    Next
                                End If
                                ' A single station is not enough for a profile line, so Count must
                                ' exceed 1.
                                If Not Me.pStations Is Nothing AndAlso Me.pStations.Count > 1 Then
                                    res = True
                                End If
                                End Using
                            Else
                                TORTERIOMessaging.MessageAdd("auf Achse kann nicht zugegriffen werden", _
                                                "TORTERIO.HMap.HMapObjects.HMapProfile.getAllBaseGeom")
                                res = False
                            End If
                        End If
                    Catch ex As Exception
                        TORTERIOMessaging.MessageAdd("Fehler bei der Auswertung der Höhen aus der Achse", _
                                         "TORTERIO.HMap.HMapObjects.HMapProfile.getAllBaseGeom", ex, TORTERIOMessaging.MsgTypes.Exception)
                        res = False
                    End Try
                Else
                    TORTERIOMessaging.MessageAdd("Achse nicht vorhanden", _
                                     "TORTERIO.HMap.HMapObjects.HMapProfile.getAllBaseGeom")
                    res = False
                End If
            Else
                res = False
            End If
            Return res
        End Function

        ''' <summary>
        ''' Erases every slave entity and then disposes and clears pSlaveObjectIDs. It returns False
        ''' only when the outer block throws.
        ''' </summary>
        Public Function deleteSlaveObjects(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            'alle Slaveobjekte entfernen
            Dim res As Boolean = True
            Try
                If Not Me.pSlaveObjectIDs Is Nothing AndAlso Me.pSlaveObjectIDs.Count > 0 Then
                    ' The loop walks from the last index down to 0.
                    For ip As Integer = Me.pSlaveObjectIDs.Count - 1 To 0 Step -1
                        ' An error on one entity is ignored, so the remaining slaves are still
                        ' erased.
                        Try
                            Dim objID As ObjectId = Me.pSlaveObjectIDs(ip)
                            If objID.IsValid AndAlso Not objID.IsErased Then
                                Dim tmpObj As DBObject = TrAct.GetObject(objID, OpenMode.ForWrite)
                                If Not tmpObj Is Nothing Then
                                    tmpObj.Erase(True)
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If
                ' The collection is disposed only when not already disposed and is then set to
                ' Nothing, so a later create starts from a fresh collection.
                If Not Me.pSlaveObjectIDs Is Nothing Then
                    If Not Me.pSlaveObjectIDs.IsDisposed Then
                        Me.pSlaveObjectIDs.Dispose()
                    End If
                    Me.pSlaveObjectIDs = Nothing
                End If
            Catch ex As Exception
                res = False
            End Try
            Return res
        End Function


        ''' <summary>
        ''' Returns True as soon as the given ids contain the axis, the profile line, or the source
        ''' entity of a Punkt or Dgm station. Checks stop at the first match.
        ''' </summary>
        Public Function isBaseEntIncluded(ByRef ObjIDs As ObjectIdCollection) As Boolean
            Dim res As Boolean = False
            If ObjIDs.Contains(Me.pAchseObjID) Then
                res = True
            End If
            If Not res AndAlso ObjIDs.Contains(Me.pProfileLineObjID) Then
                res = True
            End If
            If Not res Then
                If Not Me.pStations Is Nothing AndAlso Me.pStations.Count > 0 Then
                    For Each kvp As HMapProfilePoint In Me.pStations.Values
                        ' Station types other than Punkt and Dgm are never matched.
                        Select Case kvp.PntType
                            Case ProfEntityType.Punkt
                                If ObjIDs.Contains(kvp.BlockObjID) Then
                                    res = True
                                    Exit For
                                End If
                            Case ProfEntityType.Dgm
                                If ObjIDs.Contains(kvp.DgmObjID) Then
                                    res = True
                                    Exit For
                                End If

                        End Select
                    Next
                End If
            End If
            Return res
        End Function


#End Region 'Public Methods

#Region "Private Methods"
        ''' <summary>
        ''' Intersects two curves in plan view and returns the crossings as points on CuttingCurve,
        ''' so their Z is the cutting curve's height. Returns Nothing instead of an empty collection
        ''' when there is no crossing.
        ''' </summary>
        Private Shared Function getProjectedIntersectionPoints(ByRef AignmentCurve As Curve, ByRef CuttingCurve As Curve) As Point3dCollection
            Dim res As New Point3dCollection
            Dim _c1 As Curve = AignmentCurve
            ' A curve is flattened onto the XY plane when it is not planar or either end lies off
            ' Z = 0; otherwise it is used as it is.
            If Not _c1.IsPlanar OrElse _c1.StartPoint.Z <> 0 OrElse _c1.EndPoint.Z <> 0 Then
                _c1 = AignmentCurve.GetOrthoProjectedCurve(New Plane)
            End If
            Dim _c2 As Curve = CuttingCurve
            If Not _c2.IsPlanar OrElse _c2.StartPoint.Z <> 0 OrElse _c2.EndPoint.Z <> 0 Then
                _c2 = CuttingCurve.GetOrthoProjectedCurve(New Plane)
            End If
            ' OnBothOperands keeps only crossings that lie within both curves, not on their
            ' extensions.
            Dim pi As Point3dCollection = getIntersectPoints(_c1, _c2, Intersect.OnBothOperands)
            If Not pi Is Nothing AndAlso pi.Count > 0 Then
                For Each tmpPnt As Point3d In pi
                    ' Each flat crossing is moved along the Z direction onto the cutting curve to
                    ' recover its height. For example, a line from (0,0,10) to (10,0,20) crossed
                    ' at x=4 yields (4,0,14).
                    res.Add(CuttingCurve.GetClosestPointTo(tmpPnt, New Vector3d(0, 0, 1), False))
                Next
            End If
            ' Callers test for Nothing as well as for Count, so an empty result is turned into
            ' Nothing.
            If Not res Is Nothing AndAlso res.Count = 0 Then res = Nothing
            Return res
        End Function

        ''' <summary>
        ''' Widens ExtRect by Ext; the first call takes Ext as it is.
        ''' </summary>
        Private Shared Sub widenExtRect(ByRef ExtRect As Extents3d, ByRef ExtInit As Boolean, ByVal Ext As Extents3d)
            ' ExtInit tells whether ExtRect already holds real extents; the caller's default
            ' Extents3d is never merged.
            If ExtInit Then
                ExtRect.AddExtents(Ext)
            Else
                ExtRect = Ext
                ExtInit = True
            End If
        End Sub
#End Region 'Private Methods


    End Class
#End Region
End Class
