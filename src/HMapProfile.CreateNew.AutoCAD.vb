' Builds height profiles (HMapProfile) interactively in AutoCAD and reads them back from drawing
' entities. createNew walks the user through a fixed prompt sequence. It asks for an axis
' polyline, optionally a center axis and cross-profile curves, a method for defining points, and a
' base point. It gathers the chosen objects or points, turns them into profile points keyed by
' station along the axis, and saves the result through saveCacheData.
' getProjectedIntersectionPoints supplies the contour-intersection method, and getProfileFromEnt
' finds the profile key that CreateKeyPrim writes into an entity's XData and reloads the profile
' through getCacheData.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports TORTERIO
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports HCad = Autodesk.AutoCAD.Interop.Common.AcadEntity
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools
Partial Public Class HMapObjects

#Region "HMapProfile"
    Partial Public Class HMapProfile
        Inherits HMapObjectBase

        ''' <summary>
        ''' Intersects two curves in plan view and returns the hits lifted back onto the cutting
        ''' curve, so each point carries the cutting curve's elevation. Returns Nothing instead of
        ''' an empty collection when the curves do not cross, so callers must test for Nothing.
        ''' </summary>
        Private Shared Function getProjectedIntersectionPoints(ByRef AignmentCurve As Curve, ByRef CuttingCurve As Curve) As Point3dCollection
            Dim IPts As New Point3dCollection
            'Achse
            Dim ACurve = AignmentCurve
            ' A curve is used as is only when it is planar and both ends lie at Z=0. Otherwise it
            ' is replaced by its orthographic projection onto the default Plane, the WCS XY plane
            ' through the origin, so the intersection below is purely two-dimensional.
            If ACurve.IsPlanar AndAlso (ACurve.StartPoint.Z = 0 AndAlso ACurve.EndPoint.Z = 0) Then
            Else
                ACurve = AignmentCurve.GetOrthoProjectedCurve(New Plane)
            End If
            'querprofil
            Dim SCurve = CuttingCurve
            If SCurve.IsPlanar AndAlso (SCurve.StartPoint.Z = 0 AndAlso SCurve.EndPoint.Z = 0) Then
            Else
                SCurve = CuttingCurve.GetOrthoProjectedCurve(New Plane)
            End If
            'Schnittpunkte ermitteln
            Dim IPts0 As Point3dCollection = TORTERIOAcTools.getIntersectPoints(ACurve, SCurve, Intersect.OnBothOperands)
            If IPts0 IsNot Nothing AndAlso IPts0.Count > 0 Then
                For Each IPt As Point3d In IPts0
                    ' Each 2D hit is mapped to the original, unprojected cutting curve by finding
                    ' its closest point along the Z axis. For a contour at elevation 312.5, a plan
                    ' hit at (10,4,0) becomes (10,4,312.5).
                    IPts.Add(CuttingCurve.GetClosestPointTo(IPt, Vector3d.ZAxis, False))
                Next
            End If
            If IPts IsNot Nothing AndAlso IPts.Count = 0 Then IPts = Nothing
            Return IPts
        End Function

        ''' <summary>
        ''' Returns the new profile, or Nothing when any step fails or is cancelled. In that case
        ''' the function ends without reaching a Return, so the default Nothing comes back. LSucc
        ''' carries success from one stage to the next, and each stage runs only while it is still
        ''' True.
        ''' </summary>
        Public Shared Function createNew(ByRef TrAct As Transaction, ByRef AcadDoc As Document,
                                      withQP As Boolean) As HMapProfile
            Dim myProf As HMapProfile = Nothing

            Dim LSucc As Boolean = True

            Dim Achse As Curve = Nothing
            Dim AchsePrimKey As String = ""
            Dim AchsePl As Curve = Nothing
            Dim DgmDb As ObjectId

            ' Mixes several entry types: ObjectIds of picked height blocks, Point3d values from
            ' the terrain, and six-value Double arrays from cross-profile intersections. The
            ' conversion loop below tells them apart by type.
            Dim Selection As New Collection 'Collection zum sammeln der Selektierten PunktObjekte, welche als Punkt geliefert werden

            'Punkt bei Schnittpunkte
            Dim Stations As New SortedDictionary(Of Double, Double)
            ' Keyed by station (distance along the axis), so the profile points stay ordered by
            ' station. A station can hold only one point.
            Dim StationPts As New SortedList(Of Double, HMapObjects.HMapProfile.HMapProfilePoint)

            Dim TQPProfil As HMapProfile = Nothing
            Dim TQPachse As Curve = Nothing
            ' Semicolon-separated hex handles of the chosen cross-profile curves; it is normalised
            ' to the form "2A5;3B1" once selection ends.
            Dim QPprofilsHdl As String = ""

            'Achsenelement wählen
            Achse = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Achse wählen: ", OpenMode.ForRead, False)
            ' Only entities whose object name contains POLY are accepted as the axis. Anything
            ' else, or a cancelled pick, aborts the command.
            If Achse IsNot Nothing _
                AndAlso CType(Achse.AcadObject, HCad).ObjectName.ToUpper Like "*POLY*" Then
                AchsePl = Achse.GetProjectedCurve(New Plane, Vector3d.ZAxis)
                ' The key has the form HMapProf$<hex handle>$<timestamp>. For handle value 677 it
                ' starts with "HMapProf$2A5$". getProfileFromEnt later searches XData for this
                ' prefix.
                AchsePrimKey = CreateKeyPrim(Hex(Achse.Handle.Value))
                myProf = New HMapProfile(Achse.ObjectId, AchsePrimKey)
                ' Differing end elevations only produce a warning and do not abort, because
                ' stations are later measured along the axis and a sloped axis would make them too
                ' long.
                If Math.Abs(Achse.StartPoint.Z - Achse.EndPoint.Z) > 0.0001 Then
                    TORTERIOAcConn.AcSendMessage(vbCrLf & _
                                                "Das Achselement sollte auf Z=0 gezeichnet sein, anderenfalls kommen ungültige Längen im Profil zustande", True, False, True)
                End If
                LSucc = True
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein od. kein gültiges Element für Achse gewählt, Funktion abgebrochen", _
                                    "TORTERIO.HMap.HMapObjects.HMapProfile.createNew")
                LSucc = False
            End If

            'Querprofil achse wählen
            If LSucc AndAlso withQP Then
                TQPachse = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Mittelachse wählen (Achse des BasisProfis): ", OpenMode.ForRead, False)
                ' The center axis must also be a polyline and must be a different entity from the
                ' main axis.
                If TQPachse IsNot Nothing _
                    AndAlso CType(TQPachse.AcadObject, HCad).ObjectName.ToUpper Like "*POLY*" _
                    AndAlso Achse.Handle.Value <> CType(TQPachse, Entity).Handle.Value Then
                    '' Querprofilen wählen
                    Dim selSet = TORTERIOAcTools.getSelectionSet(AcadDoc.Editor, "*", True, True, vbCr & "Querprofil wählen (Enter für Ende der Auswahl): ")
                    If selSet IsNot Nothing AndAlso selSet.GetObjectIds.Length > 0 Then
                        Dim Handle As String
                        For Each selObjId As ObjectId In selSet.GetObjectIds
                            If selObjId.IsValid AndAlso Not selObjId.IsErased Then
                                Handle = Hex(selObjId.Handle.Value)
                                ' Both the list and the candidate are wrapped in semicolons so
                                ' that a handle can only match a whole entry. For example, ";2A5"
                                ' becomes ";;2A5;", which contains ";2A5;" but not ";2A;". This
                                ' prevents duplicates, and the main axis and center axis are also
                                ' excluded.
                                If Not String.Concat(";", QPprofilsHdl, ";").Contains(String.Concat(";", Handle, ";")) _
                                    AndAlso selObjId.Handle.Value <> Achse.Handle.Value _
                                    AndAlso selObjId.Handle.Value <> CType(TQPachse, Entity).Handle.Value Then
                                    Dim Ent = TORTERIOAcTools.getObjectByObjectID(TrAct, selObjId, OpenMode.ForRead)
                                    ' Only Curve entities are kept as cross profiles; other
                                    ' selected objects are silently ignored.
                                    If Ent IsNot Nothing AndAlso TypeOf Ent Is Curve Then
                                        QPprofilsHdl = String.Concat(QPprofilsHdl, ";", Handle)
                                    End If
                                End If
                            End If
                        Next
                        ' Aborts when nothing but separators was collected, meaning no valid
                        ' cross-profile curve survived the filters.
                        If Not QPprofilsHdl.Replace(";", "").Trim.Length > 0 Then
                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine (gültigen) Querprofile gewählt, Funktion abgebrochen", _
                                    "TORTERIO.HMap.HMapObjects.HMapProfile.createNew")
                            LSucc = False
                        Else
                            ' Collapses doubled separators and strips leading and trailing ones.
                            ' Because every append adds ";" plus the handle, the raw string always
                            ' starts with ";", so ";2A5;3B1" ends up as "2A5;3B1".
                            Do Until (QPprofilsHdl.IndexOf(";;") < 0)
                                QPprofilsHdl = Replace(QPprofilsHdl, ";;", ";")
                            Loop
                            Do Until (Not QPprofilsHdl.StartsWith(";"))
                                QPprofilsHdl = Mid(QPprofilsHdl, 2)
                            Loop
                            Do Until (Not QPprofilsHdl.EndsWith(";"))
                                QPprofilsHdl = Left(QPprofilsHdl, QPprofilsHdl.Length - 1)
                            Loop
                        End If
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Querprofile gewählt, Funktion abgebrochen", _
                                "TORTERIO.HMap.HMapObjects.HMapProfile.createNew")
                        LSucc = False
                    End If
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein od. kein gültiges Element für Mittelachse gewählt, Funktion abgebrochen", _
                                 "TORTERIO.HMap.HMapObjects.HMapProfile.createNew")
                    LSucc = False
                End If
            End If
            'Auswahl methode wählen
            If LSucc AndAlso myProf IsNot Nothing Then
                Dim PKeyOpt As PromptKeywordOptions = New PromptKeywordOptions(vbCr & "Punkte definieren über: ")
                PKeyOpt.Keywords.Add("Zeigen")
                PKeyOpt.Keywords.Add("Achse (abstand zu)")
                PKeyOpt.Keywords.Add("Schnittpunkte (mit hoehenlinien)")
                ' The terrain option is offered only when DGM functions are enabled, so without
                ' them its case below can never be chosen.
                If AppGlobal.DGMFunctionsEnabled Then
                    PKeyOpt.Keywords.Add("Gelände (schnittpunkte mit triangulierung)")
                End If
                PKeyOpt.AllowArbitraryInput = False
                PKeyOpt.AppendKeywordsToMessage = True
                Dim sPtKey As PromptResult = AcadDoc.Editor.GetKeywords(PKeyOpt)
                If sPtKey.Status = PromptStatus.OK Then
                    ' Any result other than the four handled cases falls into Case Else and aborts
                    ' the command.
                    Select Case sPtKey.StringResult
                        Case "Zeigen"
                            ' Lets the user pick height-symbol blocks, identified by the block
                            ' names in HMapSymbols.BlockNames_HOEHE. Valid, non-erased ids go into
                            ' Selection, and the step succeeds only if at least one was picked.
                            Dim ps = getSelectionSet_ByBlockNames(AcadDoc.Editor, HMapSymbols.BlockNames_HOEHE, Nothing, True, True, vbCr & "Vermessungspunkt wählen: ")
                            If ps IsNot Nothing AndAlso ps.Count > 0 Then
                                For Each sObj As SelectedObject In ps
                                    If sObj.ObjectId.IsValid AndAlso Not sObj.ObjectId.IsErased Then
                                        Selection.Add(sObj.ObjectId)
                                    End If
                                Next
                            End If
                            LSucc = Selection.Count > 0
                        Case "Achse"
                            Dim RadiusRes As PromptDoubleResult
                            RadiusRes = AcadDoc.Editor.GetDistance(vbCr & "Abstand zu Achse angeben: ")
                            ' The distance must be positive; zero or a negative value produces a
                            ' message and no points.
                            If RadiusRes.Status = PromptStatus.OK AndAlso RadiusRes.Value > 0 Then
                                Dim Radius As Double = RadiusRes.Value
                                Dim ps = getSelectionSet_ByBlockNames(AcadDoc.Editor, HMapSymbols.BlockNames_HOEHE, Nothing, True, False, "")
                                If ps IsNot Nothing AndAlso ps.Count > 0 Then
                                    ' Each candidate block is kept when its plan distance to the
                                    ' axis is within the radius. The closest axis point is found
                                    ' along Z, and both points are flattened to Z=0 before
                                    ' measuring. A block at (10,5,312.4) with closest axis point
                                    ' (10,2,0) is 3 units away, so a radius of 5 keeps it.
                                    For I As Integer = ps.Count - 1 To 0 Step -1
                                        Dim ObjId As ObjectId = ps(I).ObjectId
                                        If ObjId.IsValid AndAlso Not ObjId.IsErased Then
                                            Dim Block As BlockReference = TORTERIOAcTools.getObjectByObjectID(TrAct, ObjId, OpenMode.ForRead)
                                            If Block IsNot Nothing Then
                                                Dim P0 As Point3d = Block.Position
                                                Dim Pa As Point3d = Achse.GetClosestPointTo(P0, Vector3d.ZAxis, False)
                                                Dim P0x As New Point3d(P0.X, P0.Y, 0)
                                                Dim Pax As New Point3d(Pa.X, Pa.Y, 0)
                                                If P0x.DistanceTo(Pax) <= Radius Then
                                                    Selection.Add(ObjId)
                                                End If
                                            End If
                                        End If
                                    Next
                                Else
                                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Vermessungspunkte innerhalb der Distanz gefunden",
                                               "TORTERIO.HMap.HMapObjects.HMapProfile.createNew")
                                    LSucc = False
                                End If
                            ElseIf RadiusRes.Status = PromptStatus.OK Then
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Abstand muß grösser 0.0 sein",
                                               "TORTERIO.HMap.HMapObjects.HMapProfile.createNew")
                                LSucc = False
                            End If
                            ' Success of this option is decided only by whether any block made it
                            ' into Selection.
                            LSucc = Selection.Count > 0
                        Case "Gelände"
                            ' DgmDb is remembered beyond this case because the Point3d profile
                            ' points built later need the same terrain.
                            DgmDb = TORTERIO.HMap.HMapDGM.selectDgm(TrAct, AcadDoc)
                            If DgmDb.IsValid AndAlso Not DgmDb.IsErased Then
                                'Schnittpunkte oder Gelände ermitteln
                                Dim PtCol As Point3dCollection = HMapDGM.getDGMPointsFromCurve(TrAct, AcadDoc, DgmDb, Achse, My.Settings.HMapArcSegmentation_DGM_ChordHeight)
                                If PtCol IsNot Nothing AndAlso PtCol.Count > 0 Then
                                    For Each Pt As Point3d In PtCol
                                        Selection.Add(Pt)
                                    Next
                                Else
                                    TORTERIOTools.TORTERIOMessaging.MessageAdd("keine Punkte von Achse auf Gelände projizierbar",
                                           "TORTERIO.HMap.HMapObjects.HMapProfile.createNew")
                                End If
                            Else
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("kein Gelände gewählt",
                                           "TORTERIO.HMap.HMapObjects.HMapProfile.createNew")
                            End If
                            LSucc = Selection.Count > 0
                        Case "Schnittpunkte"
                            Dim IPtAcOs As ObjectIdCollection = TORTERIOAcTools.selectMultipleCurves(AcadDoc, "Geometrie für Schnittpunkte wählen: ",
                                                                                                    "*", True, False, True, True, False, False)
                            If IPtAcOs IsNot Nothing AndAlso IPtAcOs.Count > 0 Then
                                ' The intersection below uses AchsePl, the axis projected to the
                                ' XY plane earlier; Achse0 is only created and disposed here.
                                Dim Achse0 As Curve = Achse.GetProjectedCurve(New Plane, Vector3d.ZAxis)
                                For Each CurveId As ObjectId In IPtAcOs
                                    ' Every curve except the axis itself is intersected with the
                                    ' flattened axis.
                                    If CurveId.IsValid AndAlso Not CurveId.IsErased AndAlso CurveId.Handle.Value <> Achse.ObjectId.Handle.Value Then
                                        Dim EnCur As Curve = TryCast(TrAct.GetObject(CurveId, OpenMode.ForRead), Curve)
                                        If EnCur IsNot Nothing Then
                                            Dim IntPts As Point3dCollection = getProjectedIntersectionPoints(AchsePl, EnCur)
                                            If IntPts IsNot Nothing AndAlso IntPts.Count > 0 Then
                                                For Each IntPt As Point3d In IntPts
                                                    ' Points at elevation exactly 0 are skipped, so
                                                    ' geometry drawn flat at Z=0 contributes nothing.
                                                    If IntPt.Z <> 0 Then
                                                        ' The station is the distance along the flattened
                                                        ' axis to the plan position of the hit. These points
                                                        ' go straight into StationPts, bypassing Selection,
                                                        ' and the first point found for a station wins.
                                                        Dim Dist0 As Double = AchsePl.GetDistAtPoint(New Point3d(IntPt.X, IntPt.Y, 0))
                                                        Dim profilPt As New HMapProfile.HMapProfilePoint(TrAct, AcadDoc, CurveId, Dist0, IntPt.Z)
                                                        If profilPt IsNot Nothing AndAlso profilPt.isValid Then
                                                            If Not StationPts.ContainsKey(profilPt.Dist0) Then
                                                                StationPts.Add(profilPt.Dist0, profilPt)
                                                            Else
                                                                '' definiertes Profils-Punkt ist bereits vorhanden
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                Next
                                If Achse0 IsNot Nothing Then Achse0.Dispose()
                            End If
                        Case Else
                            LSucc = False
                    End Select
                End If
            Else
                LSucc = False
            End If

            'Zwischenstand
            If LSucc AndAlso Selection.Count > 0 AndAlso QPprofilsHdl.Length > 0 Then
                Dim qdProfile() As String = QPprofilsHdl.Split(";"c)
                ' The main axis, the center axis and each cross profile all pass through
                ' CurveProject before intersecting. The temporary curves are disposed afterwards.
                Dim LAchsePl As Curve = TORTERIOAcTools.CurveProject(Achse)
                Dim TQPAchsePl As Curve = TORTERIOAcTools.CurveProject(TQPachse)
                For Each Hdl As String In qdProfile
                    If Hdl.Trim.Length > 0 Then
                        Try
                            Dim ProfilAchse As Curve = TORTERIOAcTools.getObjectByHandle(TrAct, AcadDoc.Database, Hdl.Trim, OpenMode.ForRead)
                            If ProfilAchse IsNot Nothing Then
                                Dim TAchse As Curve = TORTERIOAcTools.CurveProject(ProfilAchse)
                                Dim TIPts0 = TORTERIOAcTools.getIntersectPoints(LAchsePl, TAchse, Intersect.OnBothOperands)
                                ' A cross profile counts only if it crosses the main axis exactly
                                ' once and the center axis exactly once. Zero or multiple
                                ' crossings skip it without a message.
                                If TIPts0 IsNot Nothing AndAlso TIPts0.Count = 1 Then
                                    Dim TAIPts1 = TORTERIOAcTools.getIntersectPoints(TQPAchsePl, TAchse, Intersect.OnBothOperands)
                                    If TAIPts1 IsNot Nothing AndAlso TAIPts1.Count = 1 Then
                                        ' Stores the plan position on the main axis followed by
                                        ' the plan position on the center axis, both with Z forced
                                        ' to 0.
                                        Selection.Add({TIPts0(0).X, TIPts0(0).Y, 0,
                                                TAIPts1(0).X, TAIPts1(0).Y, 0})
                                    End If
                                End If
                                If TAchse IsNot Nothing Then TAchse.Dispose()
                            End If
                        Catch ex As Exception
                            TORTERIOTools.TORTERIOMessaging.MessageAdd(String.Concat("Fehler bei Auswertung von Querprofil (Handle = &", Hdl, ")"),
                                "TORTERIO.HMap.HMapObjects.HMapProfile.createNew")

                        End Try
                    End If
                Next
                If LAchsePl IsNot Nothing Then LAchsePl.Dispose()
                If TQPAchsePl IsNot Nothing Then TQPAchsePl.Dispose()
            End If
            If LSucc Then
                'Schnittpunkte/ Punkte H-Profil analysieren
                If Selection IsNot Nothing AndAlso Selection.Count > 0 Then
                    For Each PktObj As Object In Selection
                        Try
                            Dim TypeStr As String = PktObj.GetType.ToString
                            ' Types are compared by their full type-name strings. ObjectIds become
                            ' profile points measured against the axis, and Point3d values use the
                            ' selected terrain as well.
                            If TypeStr = GetType(ObjectId).ToString Then
                                Dim ProfilPt As New HMapProfile.HMapProfilePoint(TrAct, AcadDoc, CType(PktObj, ObjectId), Achse)
                                If ProfilPt IsNot Nothing AndAlso ProfilPt.isValid Then
                                    ' There is no ContainsKey check here, so a second block on an
                                    ' existing station makes Add throw. The empty Catch below
                                    ' swallows that and skips the point, as it does any other
                                    ' error for a single entry.
                                    StationPts.Add(ProfilPt.Dist0, ProfilPt)
                                End If
                            ElseIf TypeStr = GetType(Point3d).ToString Then
                                Dim ProfilPt As New HMapProfile.HMapProfilePoint(TrAct, AcadDoc, CType(PktObj, Point3d), DgmDb, Achse)
                                If ProfilPt IsNot Nothing AndAlso ProfilPt.isValid Then
                                    If Not StationPts.ContainsKey(ProfilPt.Dist0) Then
                                        StationPts.Add(ProfilPt.Dist0, ProfilPt)
                                    Else
                                        '' definiertes Profils-Punkt ist bereits vorhanden
                                    End If
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    Next
                End If
            End If
            'Zwischenstand
            If LSucc AndAlso StationPts.Count > 0 Then
                LSucc = True
            Else
                LSucc = False
            End If

            If LSucc Then
                'Basis punkt
                LSucc = False
                Dim Pkt As Point3d = Nothing
                Dim LOk As Boolean = False
                ' A cancelled point prompt leaves LOk False, and the command ends without a
                ' profile.
                TORTERIOAcTools.getPoint(AcadDoc.Editor, vbCr & "Basispunkt des Profils: ", Pkt, LOk, -1, False)
                If LOk Then
                    ' The picked point is converted from the current UCS to WCS and then flattened
                    ' to Z=0 before becoming the insertion point. getDefaults runs only after
                    ' InsPnt is set.
                    Pkt = TORTERIOAcTools.getWcsPoint(AcadDoc, Pkt)
                    Pkt = New Point3d(Pkt.X, Pkt.Y, 0)
                    myProf.InsPnt = Pkt
                    myProf.getDefaults()
                    LSucc = True
                End If
            End If

            If LSucc Then
                myProf.pAchseObjID = Achse.ObjectId
                myProf.pStations = StationPts
                ' Saving the cache data decides the final outcome. If it fails, the caller gets
                ' Nothing even though the profile object was built.
                LSucc = myProf.saveCacheData(TrAct, AcadDoc, False, True)
            End If

            If LSucc AndAlso myProf IsNot Nothing Then
                Return myProf
            End If
        End Function
        'Profil lesen
        Public Shared Function getProfileFromEnt(ByRef TrAct As Transaction,
                                                 AcadDoc As Document,
                                                 ByRef DBObj As DBObject) As HMapProfile
            Dim retProfil As HMapProfile = Nothing
            If DBObj IsNot Nothing AndAlso DBObj.XData IsNot Nothing Then
                Dim XData = DBObj.XData.AsArray
                'Key Lesen
                Dim PrimKey As String = ""
                For I = 0 To XData.GetUpperBound(0)
                    ' The first registered-application name matching HMapProf$* is taken as the
                    ' key; in VB Like the $ is literal and * matches the rest. Keys from
                    ' CreateKeySec start with HMapProS$ and never match.
                    If XData(I).TypeCode = DxfCode.ExtendedDataRegAppName _
                        AndAlso XData(I).Value.ToString Like "HMapProf$*" Then
                        PrimKey = XData(I).Value.ToString
                        Exit For
                    End If
                Next
                If PrimKey.Length > 0 Then
                    Dim oObj As New HMapProfile(DBObj.ObjectId, PrimKey)
                    ' Only a profile whose cached data loads successfully is returned; otherwise
                    ' the result stays Nothing.
                    If oObj.getCacheData(TrAct, AcadDoc, True) Then
                        retProfil = oObj
                    Else
                        '' Profil konnte nicht ausgewertet werden
                    End If
                Else
                    '' Objekt ist kein Profil
                End If
            Else
                'Keine XDaten vorhanden
            End If
            Return retProfil
        End Function

        ''' <summary>
        ''' The key joins the prefix, the hex handle and the current time down to ten-thousandths of
        ''' a second. Two calls for the same handle within that interval yield the same key.
        ''' </summary>
        Public Shared Function CreateKeyPrim(ByVal HandleStr As String) As String
            Return String.Concat("HMapProf$", HandleStr, "$", Format(Now, "yyyyMMddHHmmssffff"))
        End Function
        ''' <summary>
        ''' Same layout as CreateKeyPrim, but with the HMapProS$ prefix, so getProfileFromEnt never
        ''' treats these keys as primary profile keys.
        ''' </summary>
        Public Shared Function CreateKeySec(ByVal HandleStr As String) As String
            Return String.Concat("HMapProS$", HandleStr, "$", Format(Now, "yyyyMMddHHmmssffff"))
        End Function

    End Class
#End Region

End Class
