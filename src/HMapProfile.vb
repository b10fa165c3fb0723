' Builds a profile object from interactive selections in the drawing, loads one back from an
' entity's extended data, and redraws a profile as a 2D polyline. createNew walks a fixed chain of
' prompts: an axis polyline, optionally a second axis and a set of cross-section curves, then a
' keyword choosing how station points are gathered, and finally a base point. Each step runs only
' while the shared flag bRes is still true. The collected HMapProfilePoint objects are kept in a
' SortedList keyed by distance along the axis, so station order is ascending. The list is stored
' in pStations before saveCacheData persists the profile. createProfilePlineFromStationColl later
' reads pStations in that order to emit polyline vertices.
Option Explicit On
Option Strict On

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports BricscadDb
Imports BricscadApp
Imports HMapVerkDB
Imports TORTERIO.TORTERIOTools

Partial Public Class HMapObjects

    Partial Class HMapProfile
        Inherits HMapObjectBase


#Region "factories"
        ''' <summary>
        ''' Returns the new profile only when every stage succeeds and saveCacheData reports
        ''' success; otherwise the function result is never assigned and stays Nothing.
        ''' </summary>
        Public Shared Function createNew(ByRef TrAct As Teigha.DatabaseServices.Transaction,
                                         ByRef AcadDoc As Bricscad.ApplicationServices.Document,
                                         withQP As Boolean) As HMapProfile


            ' Gate for the whole chain; any failed prompt or empty selection sets it False and
            ' every later block is skipped.
            Dim bRes As Boolean = True
            Dim tmpID As ObjectId
            Dim tmpPt3d As Teigha.Geometry.Point3d


            Dim tmp2DCurve As Teigha.DatabaseServices.Curve
            Dim profCurve As Teigha.DatabaseServices.Curve
            Dim tmpKey As String = ""

            ' Holds mixed entries: ObjectIds of picked height blocks and, for cross sections,
            ' Double arrays of intersection coordinates.
            Dim colPNr As New Microsoft.VisualBasic.Collection

            Dim tmpSortDict As System.Collections.Generic.SortedDictionary(Of Double, Double)
            tmpSortDict = New System.Collections.Generic.SortedDictionary(Of Double, Double)

            ' Station points keyed by distance along the axis; a SortedList rejects duplicate
            ' keys, so every later Add must avoid repeating a distance.
            Dim tmpPProfileS As System.Collections.Generic.SortedList(Of Double, HMapProfile.HMapProfilePoint)
            tmpPProfileS = New System.Collections.Generic.SortedList(Of Double, HMapProfile.HMapProfilePoint)

            'verweis auf ObjekT InDB (Document)
            Dim tmpProfObj As HMapProfile
            tmpProfObj = Nothing

            Dim tmpCrv As Teigha.DatabaseServices.Curve = Nothing
            ' Semicolon-separated list of hex handles of the chosen cross-section curves, built up
            ' one handle at a time.
            Dim queerProfiles As String = ""

            '####Warten auf Selektion Kurve zur Bestimmung des Profils
            profCurve = TORTERIOAcadConn.TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, Chr(13) & "Achse wählen: ", OpenMode.ForRead, False)

            ' The axis is accepted only if its entity name contains POLY, matched
            ' case-insensitively through ToUpper, so plain lines or arcs abort the command.
            If (Not profCurve Is Nothing) AndAlso
                ((CType(profCurve.AcadObject, BricscadDb.IAcadEntity).ObjectName).ToUpper Like "*POLY*") Then

                'projizierte kurve generieren
                tmp2DCurve = CType(profCurve.GetProjectedCurve(New Plane, New Vector3d(0, 0, 1)), Teigha.DatabaseServices.Curve)

                'Key generieren
                tmpKey = HMapProfile.CreateKeyPrim(Hex(profCurve.Handle.Value))

                ' The key embeds the axis handle plus a timestamp, and the profile is bound to the
                ' axis ObjectId.
                tmpProfObj = New HMapProfile(CType(profCurve.ObjectId, ObjectId), tmpKey)

                ' Only the end elevations are compared, with a tolerance of 0.0001. An axis rising
                ' from Z 0 to Z 2 triggers the warning, though creation still continues.
                If Math.Abs(profCurve.StartPoint.Z - profCurve.EndPoint.Z) > 0.0001 Then
                    TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(ControlChars.CrLf &
                                                    "Das Achselement sollte auf Z=0 gezeichnet sein, anderenfalls " &
                                                    "kommen ungültige Längen im Profil zustande",
                                                    True, False, True)
                End If

                bRes = True
            Else
                TORTERIOMessaging.MessageAdd("Kein od. kein gültiges Element für Achse gewählt, Funktion abgebrochen",
                                        "TORTERIO.HMap.HMapObjects.HMapProfile.createNew",
                                        Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                bRes = False

            End If


            ' Cross-section input is requested only when withQP is set and the axis was accepted.
            If bRes AndAlso withQP Then
                '####Warten auf IDs für  Stationspunkte

                tmpCrv = TORTERIOAcadConn.TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, Chr(13) & "Mittelachse wählen (Achse des BasisProfis): ", OpenMode.ForRead, False)

                ' The second axis must also be a polyline type and must not be the same entity as
                ' the main axis, compared by handle.
                If (Not tmpCrv Is Nothing) AndAlso
                    ((CType(tmpCrv.AcadObject, BricscadDb.IAcadEntity).ObjectName).ToUpper Like "*POLY*") AndAlso
                    (profCurve.Handle.Value <> tmpCrv.Handle.Value) Then

                    Dim tmpSelSet As Bricscad.EditorInput.SelectionSet
                    tmpSelSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet(AcadDoc.Editor, "*", True, True,
                                                                   Chr(13) & "Querprofil wählen (Enter für Ende" &
                                                                   " der Auswahl): ")

                    If (Not tmpSelSet Is Nothing) AndAlso (tmpSelSet.GetObjectIds.Length > 0) Then

                        ' Each picked id is filtered: invalid or erased ids, handles already
                        ' listed, and the two axes themselves are skipped silently.
                        For Each tmpID In tmpSelSet.GetObjectIds

                            Dim tmpKey2 As String = ""
                            ' The duplicate test wraps both the list and the handle in semicolons.
                            ' With queerProfiles ";1A", the string ";;1A;" contains ";1A;", so 1A
                            ' is not added twice and a handle like 11A cannot match it by
                            ' accident.
                            If (Not tmpID.IsValid) OrElse (tmpID.IsErased) Then
                                'Wird versehentlich gelöschte Objekte ignorieren
                            ElseIf ((";" & queerProfiles & ";").Contains(";" & Hex(tmpID.Handle.Value) & ";")) OrElse
                                    (profCurve.Handle.Value = tmpID.Handle.Value) OrElse
                                    (tmpCrv.Handle.Value = tmpID.Handle.Value) Then
                                'Dieser Punkt schon erfasst, Key ignorieren
                            Else
                                tmpKey2 = Hex(tmpID.Handle.Value)


                                Dim tmpQPEnt As Teigha.DatabaseServices.Curve
                                ' TryCast yields Nothing for non-curve entities such as blocks or
                                ' text, and those handles are dropped.
                                tmpQPEnt = TryCast(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, tmpID,
                                                                                OpenMode.ForRead),
                                                 Teigha.DatabaseServices.Curve)

                                '#### KEY für Profilattribute zusammentragen
                                If (Not tmpQPEnt Is Nothing) Then
                                    queerProfiles = queerProfiles & ";" & tmpKey2
                                End If


                            End If

                        Next

                        ' If every picked entity was filtered out, the list holds only separators
                        ' or nothing, and creation aborts.
                        If queerProfiles.Replace(";", "").Trim.Length <= 0 Then
                            TORTERIOMessaging.MessageAdd("Keine (gültigen) Querprofile gewählt, Funktion abgebrochen",
                                                    "TORTERIO.HMap.HMapObjects.HMapProfile.createNew",
                                                    Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                            bRes = False
                        Else

                            ' Normalises the list by collapsing doubled separators and stripping
                            ' leading and trailing ones, e.g. ";1A;;2B;" becomes "1A;2B".
                            Do Until queerProfiles.IndexOf(";;") < 0
                                queerProfiles = Replace(queerProfiles, ";;", ";")
                            Loop

                            Do Until Not (queerProfiles.StartsWith(";"))
                                queerProfiles = Mid(queerProfiles, 2)
                            Loop

                            Do While queerProfiles.EndsWith(";")
                                queerProfiles = Left(queerProfiles, queerProfiles.Length - 1)
                            Loop

                        End If

                    Else
                        TORTERIOMessaging.MessageAdd("Keine Querprofile gewählt, Funktion abgebrochen",
                                                "TORTERIO.HMap.HMapObjects.HMapProfile.createNew",
                                                Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                        bRes = False
                    End If
                Else
                    TORTERIOMessaging.MessageAdd("Kein od. kein gültiges Element für Mittelachse gewählt, Funktion abgebrochen",
                                            "TORTERIO.HMap.HMapObjects.HMapProfile.createNew",
                                            Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                    bRes = False
                End If

            End If


            ' Reached only with a valid profile object; the keyword chosen here decides how
            ' station points are collected.
            If (bRes) AndAlso (tmpProfObj IsNot Nothing) Then

                '####Keywords zum Setzen der Stationen anzeigen
                Dim PromptKeys As New Bricscad.EditorInput.PromptKeywordOptions((Chr(13) & "Punkte definieren über: "))

                PromptKeys.Keywords.Add("Zeigen")
                PromptKeys.Keywords.Add("Achse (abstand zu)")
                PromptKeys.Keywords.Add("Schnittpunkte (mit hoehenlinien)")
                ' The fourth option is offered only when the global DGM switch is on.
                If (AppGlobal.DGMFunctionsEnabled = True) Then
                    '# present Option
                    PromptKeys.Keywords.Add("Gelände (schnittpunkte mit triangulierung)")
                End If


                ' Restricting input to the listed keywords means any other response ends with a
                ' status other than OK, and no points are collected.
                PromptKeys.AllowArbitraryInput = False
                PromptKeys.AppendKeywordsToMessage = True

                Dim Status As Bricscad.EditorInput.PromptResult
                Status = AcadDoc.Editor.GetKeywords(PromptKeys)

                'Tastatureingabe werten
                If (Status.Status = PromptStatus.OK) Then


                    ' The returned keyword string selects the collection method; unmatched strings
                    ' fall to Case Else and abort.
                    Select Case CType(Status, PromptResult).StringResult

                        ' Direct pick: every valid, non-erased selected height block becomes a
                        ' candidate station via its ObjectId.
                        Case "Zeigen" 'Selektieren Vermessungspunkt

                            Dim tmpSelSet As Bricscad.EditorInput.SelectionSet
                            tmpSelSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(AcadDoc.Editor, HMapSymbols.BlockNames_HOEHE, Nothing, True, True,
                                                                                          Chr(13) & "Vermessungspunkt wählen: ")

                            If Not (tmpSelSet Is Nothing) AndAlso
                                    (tmpSelSet.Count > 0) Then

                                Dim obj As Bricscad.EditorInput.SelectedObject

                                For Each obj In tmpSelSet

                                    If (obj.ObjectId.IsValid AndAlso Not obj.ObjectId.IsErased) Then
                                        colPNr.Add(obj.ObjectId)
                                    End If

                                Next

                            End If
                            ' Success here simply means at least one block was picked.
                            bRes = (colPNr.Count > 0)

                        ' Distance mode: height blocks are kept only when their plan distance to
                        ' the axis is within the entered value.
                        Case "Achse" 'Abstand zu Achsen
                            Dim PromptDist As Bricscad.EditorInput.PromptDoubleResult
                            PromptDist = AcadDoc.Editor.GetDistance(Chr(13) & "Abstand zu Achse angeben: ")
                            ' The distance must be strictly positive. A cancelled prompt skips the
                            ' block entirely and leaves colPNr empty.
                            If (PromptDist.Status = PromptStatus.OK) AndAlso (PromptDist.Value > 0) Then
                                Dim distVal As Double = PromptDist.Value

                                Dim tmpSelSet As Bricscad.EditorInput.SelectionSet
                                tmpSelSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(AcadDoc.Editor, HMapSymbols.BlockNames_HOEHE, Nothing, True, False, "")

                                If Not (tmpSelSet Is Nothing) AndAlso
                                        (tmpSelSet.Count > 0) Then
                                    ' Walks the selection from last to first; the order has no
                                    ' effect here, because only ObjectIds are collected and they
                                    ' are sorted later by station.
                                    For iPt As Integer = tmpSelSet.Count - 1 To 0 Step -1

                                        'Ermitteln alle Punkte
                                        Dim tmpObjID As ObjectId
                                        tmpObjID = tmpSelSet(iPt).ObjectId

                                        If (tmpObjID.IsValid AndAlso Not tmpObjID.IsErased) Then

                                            Dim tmpBRef As Teigha.DatabaseServices.BlockReference
                                            tmpBRef = CType(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, tmpObjID,
                                                                                                   OpenMode.ForRead),
                                                            Teigha.DatabaseServices.BlockReference)

                                            If (tmpBRef IsNot Nothing) Then

                                                Dim blockPt3d As Point3d = tmpBRef.Position
                                                Dim tmpPt2 As Point3d
                                                ' With extend False, the closest point is taken on
                                                ' the axis itself and not on its prolongation, so
                                                ' blocks beyond the ends are measured to the end
                                                ' point.
                                                tmpPt2 = profCurve.GetClosestPointTo(blockPt3d,
                                                                                     New Vector3d(0, 0, 1), False)

                                                'zweidimensional machen
                                                Dim pt1 As Point3d = New Point3d(blockPt3d.X, blockPt3d.Y, 0)
                                                ' Both points are flattened to Z 0 before measuring.
                                                ' A block at (10,5,42) with closest axis point
                                                ' (10,0,3) is 5 apart, and with distVal 5 it is
                                                ' included because the test is <=.
                                                Dim pt2 As Point3d = New Point3d(tmpPt2.X, tmpPt2.Y, 0)
                                                If (pt1.DistanceTo(pt2) <= distVal) Then
                                                    colPNr.Add(tmpObjID)
                                                End If

                                            End If
                                        End If

                                    Next
                                Else
                                    TORTERIOMessaging.MessageAdd("Keine Vermessungspunkte innerhalb der Distanz gefunden",
                                                            "TORTERIO.HMap.HMapObjects.HMapProfile.createNew",
                                                            Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                                    bRes = False
                                End If
                            ElseIf PromptDist.Status = PromptStatus.OK Then
                                TORTERIOMessaging.MessageAdd("Abstand muß grösser 0.0 sein",
                                                        "TORTERIO.HMap.HMapObjects.HMapProfile.createNew",
                                                        Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                                bRes = False
                            End If
                            ' This overrides the False values set in the two error branches above,
                            ' so the outcome depends only on whether any block was collected.
                            bRes = (colPNr.Count > 0)



                        ' Choosing this option collects nothing here, so bRes stays True but the
                        ' station count check further down ends the command.
                        Case "Gelände"


                        ' Intersection mode: stations come from where other curves cross the axis
                        ' in plan, and they go straight into tmpPProfileS rather than colPNr.
                        Case "Schnittpunkte" 'Schnittpunkte mit Hoehenpunkten

                            Dim selColl As Teigha.DatabaseServices.ObjectIdCollection
                            selColl = TORTERIOAcadConn.TORTERIOAcTools.selectMultipleCurves(AcadDoc, "Geometrie für Schnittpunkte wählen: ",
                                                                                  "*", True, False, True, True, False, False)

                            If (Not selColl Is Nothing) AndAlso (selColl.Count > 0) Then

                                Dim tmpControlCrv As Teigha.DatabaseServices.Curve = Nothing
                                tmpControlCrv = CType(profCurve.GetProjectedCurve(New Teigha.Geometry.Plane(),
                                                                                  New Teigha.Geometry.Vector3d(0, 0, 1)),
                                                      Teigha.DatabaseServices.Curve)


                                ' The axis itself is excluded by handle so it is not intersected
                                ' with its own projection.
                                For Each ScObjID As Teigha.DatabaseServices.ObjectId In selColl

                                    If (ScObjID.IsValid) AndAlso (Not ScObjID.IsErased) AndAlso
                                        (profCurve.ObjectId.Handle.Value <> ScObjID.Handle.Value) Then

                                        Dim currEntity As Teigha.DatabaseServices.Curve
                                        currEntity = TryCast(TrAct.GetObject(ScObjID, OpenMode.ForRead),
                                                           Teigha.DatabaseServices.Curve)

                                        If (Not currEntity Is Nothing) Then

                                            Dim tmpPtColl As Teigha.Geometry.Point3dCollection
                                            ' Intersections are computed against the flattened
                                            ' axis tmp2DCurve, while the returned points carry an
                                            ' elevation in Z.
                                            tmpPtColl = HMapObjects.HMapProfile.getProjectedIntersectionPoints(tmp2DCurve, currEntity)

                                            If (Not tmpPtColl Is Nothing) AndAlso
                                                        (tmpPtColl.Count > 0) Then

                                                For Each tmpPt3d In tmpPtColl

                                                    ' Points with Z exactly 0 are treated as having no
                                                    ' height and are skipped.
                                                    If (tmpPt3d.Z <> 0) Then  'Aspekte mit 0 übergehen

                                                        Dim tmpPProf As Double
                                                        ' The station is the length along the flattened axis
                                                        ' up to the plan position of the crossing, so
                                                        ' elevation does not affect the distance.
                                                        tmpPProf = tmp2DCurve.GetDistAtPoint(New Teigha.Geometry.Point3d(tmpPt3d.X, tmpPt3d.Y, 0))

                                                        Dim tmpObj As HMapProfile.HMapProfilePoint
                                                        tmpObj = New HMapProfile.HMapProfilePoint(TrAct, AcadDoc, ScObjID,
                                                                                                  tmpPProf, tmpPt3d.Z)
                                                        ' Only the first point at a given station is kept; a
                                                        ' second curve crossing at the same distance is
                                                        ' ignored.
                                                        If (Not tmpObj Is Nothing) AndAlso (tmpObj.isValid) AndAlso
                                                                    (Not (tmpPProfileS.ContainsKey(tmpObj.Dist0))) Then
                                                            tmpPProfileS.Add(tmpObj.Dist0, tmpObj)
                                                        End If

                                                    End If

                                                Next
                                            End If
                                        End If
                                    End If
                                Next

                                If (Not tmpControlCrv Is Nothing) Then tmpControlCrv.Dispose()
                            End If

                        ' Any keyword string not matched above aborts creation.
                        Case Else
                            bRes = False

                    End Select
                End If
            Else
                ' Reached when an earlier stage failed or no profile object exists; this keeps
                ' bRes False for all later blocks.
                bRes = False
            End If

            'Zusaztinfo mit eingeben
            If (bRes) AndAlso (Not colPNr Is Nothing) AndAlso (colPNr.Count > 0) AndAlso (queerProfiles.Length > 0) Then


                ' Cross-section processing runs only when cross sections were chosen and colPNr
                ' already holds points. Each handle is split out of the normalised list.
                Dim queerArr() As String = CType(queerProfiles, String).Split(CType(";", Char))

                ' Planar projections of the main axis and the second axis, created once and
                ' disposed after the loop.
                Dim tmpMainAcs As Teigha.DatabaseServices.Curve
                Dim tmpQPCrv As Teigha.DatabaseServices.Curve
                Dim tmp2DCrv As Teigha.DatabaseServices.Curve

                'projizierte kurve generieren
                tmpMainAcs = TORTERIOAcadConn.TORTERIOAcTools.CurveProject(CType(profCurve, Entity))
                '#### wichtig übergabe ist Adresse
                tmpQPCrv = TORTERIOAcadConn.TORTERIOAcTools.CurveProject(CType(tmpCrv, Entity))

                For Each str As String In queerArr

                    ' Empty fragments from the split are skipped.
                    If str.Trim.Length <= 0 Then 'ignorieren bei leereingabe

                    Else 'ok - eintragen

                        ' Failures are caught per handle, so one unreadable cross section is
                        ' reported and the rest are still processed.
                        Try
                            tmp2DCrv = CType(TORTERIOAcadConn.TORTERIOAcTools.getObjectByHandle(TrAct, AcadDoc.Database, str.Trim, OpenMode.ForRead),
                                                  Teigha.DatabaseServices.Curve)

                            If (Not tmp2DCrv Is Nothing) Then
                                'als 2D projezieren
                                Dim tmpQPProj As Teigha.DatabaseServices.Curve = CType(TORTERIOAcadConn.TORTERIOAcTools.CurveProject(CType(tmp2DCrv, Entity)), Teigha.DatabaseServices.Curve)

                                'gucken, ob vorhanden und auch schneidet
                                Dim tmpSP As Teigha.Geometry.Point3dCollection
                                ' A cross section is used only if its projection crosses the main
                                ' axis exactly once; zero or several crossings make the position
                                ' ambiguous and it is skipped.
                                tmpSP = TORTERIOAcadConn.TORTERIOAcTools.getIntersectPoints(CType(tmpMainAcs, Entity), CType(tmpQPProj, Entity), Intersect.OnBothOperands)

                                If (Not tmpSP Is Nothing) AndAlso (tmpSP.Count = 1) Then
                                    Dim ptNr As Teigha.Geometry.Point3dCollection
                                    ' It must also cross the second axis exactly once before
                                    ' anything is recorded.
                                    ptNr = TORTERIOAcadConn.TORTERIOAcTools.getIntersectPoints(CType(tmpQPCrv, Entity), CType(tmpQPProj, Entity), Intersect.OnBothOperands)
                                    If (Not ptNr Is Nothing) AndAlso (ptNr.Count = 1) Then

                                        ' Stores both crossings as one six-value array: main axis
                                        ' x, y, 0, then second axis x, y, 0.
                                        colPNr.Add(New Double() {tmpSP(0).X, tmpSP(0).Y, 0.0, ptNr(0).X, ptNr(0).Y, 0.0})

                                    End If

                                End If

                                ' The projected copy is owned here and disposed right after use;
                                ' the database curve is only read.
                                If Not (tmpQPProj Is Nothing) Then
                                    tmpQPProj.Dispose()
                                End If

                            End If

                        Catch ex As Exception
                            TORTERIOMessaging.MessageAdd("Fehler bei Auswertung von Querprofil (Handle = &" & str & ")",
                                                    "TORTERIO.HMap.HMapObjects.HMapProfile.createNew",
                                                    Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                        End Try

                    End If

                Next str

                ' The projections are disposed once, after every handle has been handled.
                If (Not tmpMainAcs Is Nothing) Then tmpMainAcs.Dispose()
                If (Not tmpQPCrv Is Nothing) Then tmpQPCrv.Dispose()
            End If

            '#### Bearbeiten Punkte / erweitern Station
            If (bRes) Then

                ' Converts collected entries into profile points measured against the axis.
                If (Not colPNr Is Nothing) AndAlso (colPNr.Count > 0) Then

                    For Each kObj In colPNr

                        Try
                            ' Dispatches on the runtime type name; only ObjectId and Point3d
                            ' entries match a branch, and any other entry is passed over.
                            Dim lObj As String = kObj.GetType().ToString

                            If (lObj = GetType(Teigha.DatabaseServices.ObjectId).ToString()) Then
                                ' Height-block ids are turned into points located on profCurve.
                                Dim tmpobj As New HMapProfile.HMapProfilePoint(TrAct, AcadDoc, CType(kObj, ObjectId), profCurve)

                                If (Not tmpobj Is Nothing) AndAlso (tmpobj.isValid) Then
                                    ' No duplicate check is made here, so a second block at an
                                    ' existing station makes Add throw; the empty Catch below
                                    ' drops that block and the loop continues.
                                    tmpPProfileS.Add(tmpobj.Dist0, tmpobj)
                                End If

                            ElseIf (lObj = GetType(Teigha.Geometry.Point3d).ToString()) Then
                                Dim tmpobj As New HMapProfile.HMapProfilePoint(TrAct, AcadDoc, CType(kObj, Point3d),
                                                                               New ObjectId, profCurve)
                                ' Point3d entries are checked for an existing station before being
                                ' added.
                                If (Not tmpobj Is Nothing) AndAlso (tmpobj.isValid) AndAlso
                                    (Not tmpPProfileS.ContainsKey(tmpobj.Dist0)) Then
                                    tmpPProfileS.Add(tmpobj.Dist0, tmpobj)
                                End If

                            End If

                        Catch
                        End Try

                    Next

                End If
                ' From here on, success means at least one station exists, whatever the collection
                ' path.
                bRes = (tmpPProfileS.Count > 0)

            End If

            '##### Punkt Vergleich (löschen zu dichte punkte)

            'InputPunkt festlegen
            If bRes Then
                ' Reset so that only a confirmed base point lets creation continue.
                bRes = False

                Dim pt3d As New Point3d 'einziges Feld anzugeben
                ' Passed to getPoint and read back as the success flag of the point prompt.
                Dim tmpDummy As Boolean = False

                TORTERIOAcadConn.TORTERIOAcTools.getPoint(AcadDoc.Editor, Chr(13) & "Basispunkt des Profils: ", pt3d, tmpDummy, -1, False)

                ' On success the point is converted to world coordinates and forced to Z 0 before
                ' becoming the insertion point.
                If tmpDummy Then
                    'auf oberen punkt (normal
                    pt3d = TORTERIOAcadConn.TORTERIOAcTools.getWcsPoint(AcadDoc, pt3d)
                    pt3d = New Point3d(pt3d.X, pt3d.Y, 0)

                    'InsPkt übergeben
                    tmpProfObj.InsPnt = pt3d

                    ' Defaults are loaded only after the insertion point is set.
                    tmpProfObj.getDefaults()
                    bRes = True
                End If

            End If

            '##### Objekte in Datenbank übertragen
            If (bRes) Then
                ' The axis id and the station list are assigned before saving, so that they go to
                ' the cache with it.
                tmpProfObj.pAchseObjID = profCurve.ObjectId
                tmpProfObj.pStations = tmpPProfileS
                bRes = tmpProfObj.saveCacheData(TrAct, AcadDoc, False, True)
            End If


            'wird nur referenziert, nie gelöscht, daher keine Entsorgung!
            If bRes AndAlso (Not tmpProfObj Is Nothing) Then
                ' The profile object is returned to the caller as is.
                createNew = tmpProfObj
            End If


        End Function

        ''' <summary>
        ''' Rebuilds a profile from an entity that carries a profile key in its extended data, or
        ''' returns Nothing.
        ''' </summary>
        Public Shared Function getProfileFromEnt(ByRef TrAct As Teigha.DatabaseServices.Transaction,
                                                 AcadDoc As Bricscad.ApplicationServices.Document,
                                                 ByRef DBObj As Teigha.DatabaseServices.DBObject) As HMapProfile

            getProfileFromEnt = Nothing

            ' Entities without extended data return Nothing at once.
            If (Not DBObj Is Nothing) AndAlso (Not DBObj.XData Is Nothing) Then

                Dim tmpTypedVal() As Teigha.DatabaseServices.TypedValue
                tmpTypedVal = DBObj.XData.AsArray

                Dim tmpKey As String = ""

                ' Only the first application-name entry (group code 1001) matching the pattern is
                ' used.
                For i As Integer = 0 To tmpTypedVal.GetUpperBound(0)
                    ' In Like, $ is literal and * matches the rest, so keys from CreateKeyPrim
                    ' match, while keys beginning "HMapProS$" from CreateKeySec do not.
                    If (tmpTypedVal(i).TypeCode = 1001) AndAlso (tmpTypedVal(i).Value.ToString Like "HMapProf$*") Then
                        'Anzahl Das int ermitteln
                        tmpKey = tmpTypedVal(i).Value.ToString
                        Exit For
                    End If
                Next

                If (tmpKey.Length > 0) Then

                    Dim tmpObj As HMapProfile
                    ' The object is bound to the entity's own id and the found key.
                    tmpObj = New HMapProfile(DBObj.ObjectId, tmpKey)

                    ' The profile is returned only if its cached data loads.
                    If (tmpObj.getCacheData(TrAct, AcadDoc, True)) Then
                        getProfileFromEnt = tmpObj
                    End If

                End If
            End If

        End Function

#End Region

#Region "private helpers"

#Region "factory keys"
        ''' <summary>
        ''' Builds a key of "HMapProf$", the handle string, "$", and an 18-digit timestamp down to
        ''' ten-thousandths of a second. For handle "2A", the key is "HMapProf$2A$" followed by
        ''' those digits.
        ''' </summary>
        Public Shared Function CreateKeyPrim(ByVal HandleStr As String) As String
            CreateKeyPrim = "HMapProf$" & HandleStr & "$" & Format(Now(), "yyyyMMddHHmmssffff")
        End Function
        ''' <summary>
        ''' Same layout with the "HMapProS$" prefix; getProfileFromEnt's pattern does not match
        ''' these keys.
        ''' </summary>
        Public Shared Function CreateKeySec(ByVal HandleStr As String) As String
            CreateKeySec = "HMapProS$" & HandleStr & "$" & Format(Now(), "yyyyMMddHHmmssffff")
        End Function
#End Region

#Region "Geometrie Updates"

        ''' <summary>
        ''' Draws the visible stations as a new open 2D polyline in the model space passed in,
        ''' replaces any previous profile line, and returns True only when the new line was
        ''' appended.
        ''' </summary>
        Private Function createProfilePlineFromStationColl(ByRef TrAct As Teigha.DatabaseServices.Transaction,
                                           ByRef AcadDoc As Bricscad.ApplicationServices.Document,
                                           ByRef ModSp As Teigha.DatabaseServices.BlockTableRecord) As Boolean
            '#### Schreibt die StationspunktColl als Profilpolylinie
            '####
            createProfilePlineFromStationColl = False

            ' Needs at least two stations and a model space record; appending entities requires
            ' that record to be open for write.
            If (pStations IsNot Nothing) AndAlso (pStations.Count > 1) AndAlso (ModSp IsNot Nothing) Then
                'wir haben die Stationen und auch Den Modellbereich

                Dim idCollection As New Teigha.Geometry.Point3dCollection

                'zweidimensionale ID liste basteln
                Dim tmpObj As HMapProfile.HMapProfilePoint
                Dim tmpPt As Point3d

                ' Values come in ascending station order from the sorted list, so the vertices
                ' follow the profile left to right.
                For Each tmpObj In pStations.Values
                    'sichtbare punkte records aufnehmen

                    If (tmpObj.isValid AndAlso tmpObj.ShowInDiag) Then

                        'betreffenden punkt übergeben holen
                        If (tmpObj.getVertexCoord(Me, tmpPt)) Then
                            ' A station contributes a vertex only when it is valid, shown in the
                            ' diagram, and getVertexCoord succeeds.
                            idCollection.Add(tmpPt)
                        End If

                    End If

                Next

                ' Filtering can leave fewer than two vertices even when there were enough
                ' stations, and no line is drawn then.
                If (idCollection.Count > 1) Then
                    Try
                        '#### Polylinie erstellen und einfügen
                        Dim tmpLayerID As ObjectId
                        ' Built as a simple, open polyline with zero widths and no bulges.
                        Dim tmpProfPolyline As Polyline2d
                        Dim ProfilPoylId As ObjectId

                        'Layer vorbereieten
                        tmpLayerID = TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, pProfileLayer,
                                                                    My.Settings.HMapPro_ProfLineLayerColor,
                                                                    -1, 0.0, "", True, True, 0)

                        'Geometrie vorbereiten
                        tmpProfPolyline = New Polyline2d(Poly2dType.SimplePoly, idCollection,
                                                         0, False, 0, 0, Nothing)

                        'Layer setzen
                        If (tmpLayerID.IsValid AndAlso (Not tmpLayerID.IsErased)) Then tmpProfPolyline.LayerId = tmpLayerID

                        ' The polyline must be added to the transaction right after appending it,
                        ' so that it is committed with it.
                        ProfilPoylId = ModSp.AppendEntity(CType(tmpProfPolyline, Entity))
                        TrAct.AddNewlyCreatedDBObject(CType(tmpProfPolyline, DBObject), True)

                        ' The old line is erased only after the new one was appended, so a failure
                        ' leaves the previous drawing in place.
                        If (ProfilPoylId.IsValid) Then
                            ' altes Profil erasen
                            If pProfileLineObjID.IsValid Then
                                ' The stored id is replaced with the new line's id.
                                TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pProfileLineObjID, OpenMode.ForWrite).Erase(True)
                            End If
                            'Neues Objekt speichern
                            pProfileLineObjID = ProfilPoylId
                            createProfilePlineFromStationColl = True

                        Else
                            TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der ProfilPolylinie",
                                       "TORTERIO.HMap.HMapObjects.HMapProfile.createProfilePlineFromStationColl",
                                       Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                        End If

                    Catch ex As Exception
                        TORTERIOMessaging.MessageAdd("Fehler bei Erstellung der ProfilPolylinie",
                                   "TORTERIO.HMap.HMapObjects.HMapProfile.createProfilePlineFromStationColl",
                                   ex, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                    End Try
                Else
                    TORTERIOMessaging.MessageAdd("weniger als 2 Punkte in Profil",
                                            "TORTERIO.HMap.HMapObjects.HMapProfile.createProfilePlineFromStationColl",
                                            Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                End If
            Else
                ' The two failure causes of the entry check get separate messages.
                If (ModSp Is Nothing) Then
                    TORTERIOMessaging.MessageAdd("Modellbereich nicht zum Schreiben geöffnet",
                                            "TORTERIO.HMap.HMapObjects.HMapProfile.createProfilePlineFromStationColl",
                                            Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                Else
                    TORTERIOMessaging.MessageAdd("Keine oder zu wenige Stationspunkte für Profil",
                                            "TORTERIO.HMap.HMapObjects.HMapProfile.createProfilePlineFromStationColl",
                                            Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                End If
            End If


        End Function
#End Region


#End Region


    End Class
End Class
