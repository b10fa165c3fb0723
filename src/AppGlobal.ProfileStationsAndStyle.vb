' Interactive drawing commands for map profiles: creating a derived profile, assigning station
' values to points on a profile's axis, toggling which survey blocks belong to a profile, copying
' one profile's style to others and refreshing profiles. Each public command gets the active
' document from AcadDocHandler, locks it, starts a transaction, mostly suspends AcadDocHandler
' events, prompts the user, and disposes transaction and lock again in Finally. Profile changes
' persist through HMapProfile.saveCacheData, and a transaction is committed only on the paths that
' reach Commit. Extra stations are kept as XData under the application name "HMapAchsStat" on the
' axis curve, as (distance along curve, station) real pairs. The private helpers read these pairs
' into a distance-sorted list, write them back and draw them as text labels.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Partial Public Class AppGlobal

#Region "Hilfsprofile anlegen"
    ''' <summary>
    ''' Asks HMapProfile.createNew (with True as third argument) for a new profile and commits only
    ''' when an object comes back; on Nothing or an exception the transaction is disposed
    ''' uncommitted, so its changes are rolled back.
    ''' </summary>
    Public Shared Sub createHMapProfileSecondary()
        Dim aDoc As Bricscad.ApplicationServices.Document = Nothing
        Dim aDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim aTransact As Transaction = Nothing
        Try
            ' Transaktion starten
            aDoc = AcadDocHandler.AcadDoc
            ' The document is locked before the transaction starts, and Finally releases the lock
            ' after the transaction is disposed, in reverse order.
            aDocLock = aDoc.LockDocument
            aTransact = aDoc.Database.TransactionManager.StartTransaction
            ' AcadDocHandler events stay off while the command edits the drawing; Finally turns
            ' them back on in every exit path, including exceptions.
            AcadDocHandler.EnableEvents = False
            Dim aMapProfile = HMapObjects.HMapProfile.createNew(aTransact, aDoc, True)
            If Not aMapProfile Is Nothing Then aTransact.Commit()
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Erstellung eines (abgeleiteten) Profils", "TORTERIO.HMap.AppGlobal.createHMapProfileSecondary", ex)
        Finally
            ' Disposing a transaction that was not committed aborts it, so every path that skipped
            ' Commit leaves the drawing unchanged.
            If Not aTransact Is Nothing Then
                aTransact.Dispose()
                aTransact = Nothing
            End If

            If Not aDocLock Is Nothing Then
                aDocLock.Dispose()
                aDocLock = Nothing
            End If

            ' Only the local reference is cleared; the document itself is not closed or changed
            ' here.
            If Not aDoc Is Nothing Then
                aDoc = Nothing
            End If
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub
#End Region

#Region "EDit Station"
    ''' <summary>
    ''' Einen STationsbasiswert für ein bestehendes Profil neu definieren
    ''' </summary>
    Public Shared Sub setProfileBaseStationOffset()
        ' Fixes the profile's station base so that a point the user picks on the axis gets the
        ' station value the user types; the result is the offset between that point's curve
        ' distance and the entered station.
        Dim aDoc As Bricscad.ApplicationServices.Document = Nothing
        Dim aDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim aTransact As Transaction = Nothing
        Try
            ' Transaktion starten
            aDoc = AcadDocHandler.AcadDoc
            aDocLock = aDoc.LockDocument
            aTransact = aDoc.Database.TransactionManager.StartTransaction
            AcadDocHandler.EnableEvents = False
            ' Starts True so that paths that never reach the save, such as messages or a cancelled
            ' prompt, still commit. It is set False once the save path is taken, so that commit
            ' then depends only on saveCacheData.
            Dim aDoCommit As Boolean = True


            ' Profil selektieren
            Dim aProfileEnt = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingleCurve(aTransact, aDoc, vbCr & "Profil wählen: ")
            ' Gives Nothing when the picked curve is not an updatable profile, which leads to the
            ' message branch.
            Dim aMapProfile = HMapObjects.HMapProfile.getProfileFromEnt(aTransact, aDoc, aProfileEnt)
            If Not aMapProfile Is Nothing Then
                ' Profil hat Achse
                Dim aAchse As Entity = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getEntityByObjectID(aTransact, aMapProfile.AchseObjID)
                If Not aAchse Is Nothing Then
                    ' The axis stays highlighted during both prompts, and the highlight is removed
                    ' after the inner Try whatever happened inside it.
                    TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.setObjectHighlight(aAchse)

                    ' Abfrage des Stationsbasiswertes
                    Try
                        Dim aPoint As Bricscad.EditorInput.PromptPointResult = aDoc.Editor.GetPoint(vbCr & "Punkt auf Achse zeigen, dem ein Stationswert zugewiesen werden soll")
                        Dim aAchseCv As Curve
                        If aPoint.Status = Bricscad.EditorInput.PromptStatus.OK Then
                            aAchseCv = CType(aAchse, Teigha.DatabaseServices.Curve)
                            ' The pick counts as on the axis only within 0.1 drawing units of its
                            ' closest point; False means the curve is not extended to find that
                            ' point.
                            If aAchseCv.GetClosestPointTo(aPoint.Value, False).DistanceTo(aPoint.Value) < 0.1 Then
                                Dim aStaRes As Bricscad.EditorInput.PromptDoubleResult = aDoc.Editor.GetDouble("Stationswert für diesen Punkt angeben: ")
                                If Not aStaRes Is Nothing AndAlso aStaRes.Status = Bricscad.EditorInput.PromptStatus.OK Then
                                    Dim aNearPnt As Point3d = aAchseCv.GetClosestPointTo(aPoint.Value, False)
                                    Dim aNearDist As Double = aAchseCv.GetDistAtPoint(aNearPnt)
                                    ' The offset is station minus distance along the axis.
                                    ' Example: the picked point lies 35.2 along the curve and the
                                    ' user enters 1200, so StationBaseOffset becomes 1164.8, and
                                    ' 35.2 + 1164.8 gives 1200 at that point.
                                    aMapProfile.StationBaseOffset = -aNearDist + aStaRes.Value
                                    aDoCommit = False
                                    ' jetzt das Profil neu zeichnen und speichern
                                    If aMapProfile.saveCacheData(aTransact, aDoc) Then
                                        aTransact.Commit()
                                    End If
                                Else
                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Kein gültiger Wert für Station angegeben.", Nothing)
                                End If
                            Else
                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("gezeigter Punkt liegt nicht auf der Achse", Nothing)
                            End If
                        End If
                    Catch ex As Exception
                        ' keine gültiger Wert
                    End Try

                    TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.setObjectHighlight(aAchse, HighlightParameters:=False)
                Else
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Achse steht für dieses Profil nicht mehr zur Verfügung", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset")
                End If
            Else
                ' kein updatebares Profil
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("gewähltes Objekt ist kein updatebares Profil", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset")
            End If
            ' Reached on the message paths and on cancelled prompts, and commits then; after the
            ' save path was taken this flag is False and nothing more is committed.
            If aDoCommit Then aTransact.Commit()
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Setzen des Stationsbasiswertes", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset", ex)

        Finally
            If Not aTransact Is Nothing Then
                aTransact.Dispose()
                aTransact = Nothing
            End If

            If Not aDocLock Is Nothing Then
                aDocLock.Dispose()
                aDocLock = Nothing
            End If

            If Not aDoc Is Nothing Then
                aDoc = Nothing
            End If
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Einen beliebigen Stationsoffsetwert für einen beliebigen Punkt auf dem Profil aktualisieren
    ''' (Die Achswerte werden als Distanzen in den XData gespeichert mit Kennzeichen "HMapAchsStat")
    ''' </summary>
    Public Shared Sub setProfileMultipleStations()
        Dim aDoc As Bricscad.ApplicationServices.Document = Nothing
        Dim aDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim aTransact As Transaction = Nothing
        ' Zooms to the axis, draws labels for the stations already stored, then loops: each valid
        ' pick plus station value is added to the list, written back to the axis XData and
        ' labelled at once. Enter or a non-OK prompt ends the loop.
        Try
            ' Transaktion starten
            aDoc = AcadDocHandler.AcadDoc
            aDocLock = aDoc.LockDocument
            aTransact = aDoc.Database.TransactionManager.StartTransaction
            AcadDocHandler.EnableEvents = False

            ' Profil selektieren
            Dim aProfileEnt = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingleCurve(aTransact, aDoc, vbCr & "Profil wählen: ")
            Dim aMapProfile = HMapObjects.HMapProfile.getProfileFromEnt(aTransact, aDoc, aProfileEnt)

            If Not aMapProfile Is Nothing Then

                ' Profil hat Achse
                Dim aAchse As Entity = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getEntityByObjectID(aTransact, aMapProfile.AchseObjID)
                If Not aAchse Is Nothing Then
                    TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.setObjectHighlight(aAchse)

                    Try

                        Dim aMin As New Point3d
                        Dim aMax As New Point3d
                        TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectExtents(aAchse, aMin, aMax)
                        ' Zooms through the COM application object to the axis extents, with both
                        ' corners placed at Z 0.
                        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadAppCOM.ZoomWindow(New Double() {aMin.X, aMin.Y, 0}, New Double() {aMax.X, aMax.Y, 0})

                        ' neue Markierpunkte anzeigen und mit aktuellen Distanzen öffnen
                        Dim aAchseCurve As Curve = CType(aAchse, Teigha.DatabaseServices.Curve)
                        ' Draws the labels for every stored station before the first prompt; the
                        ' stored pairs are then read again separately for editing.
                        setProfileMultipleStations_drawStationInfos(aTransact, aAchseCurve)

                        ' Markierungspunkte selektieren und ggfs. neue Distanzen ermitteln
                        Dim aStaInfos = setProfileMultipleStations_getStationInfosFromEED(aAchseCurve)

                        ' Neuen Punkt wählen und Stationierung manuell angeben
                        While True
                            Dim aPntOpt As New Bricscad.EditorInput.PromptPointOptions(vbCrLf & "Punkt auf Achse zeigen, der ein neuer Stationierungswert zugewiesen werden soll")
                            ' AllowNone lets Enter return a non-OK status, which ends the loop.
                            aPntOpt.AllowNone = True
                            Dim aPntRes As Bricscad.EditorInput.PromptPointResult = aDoc.Editor.GetPoint(aPntOpt)
                            If aPntRes.Status = Bricscad.EditorInput.PromptStatus.OK Then
                                If aAchseCurve.GetClosestPointTo(aPntRes.Value, False).DistanceTo(aPntRes.Value) < 0.1 Then
                                    ' The distance along the axis of the projected pick becomes
                                    ' the key under which the station is stored.
                                    Dim aNewPntDist As Double = aAchseCurve.GetDistAtPoint(aAchseCurve.GetClosestPointTo(aPntRes.Value, False))
                                    Dim aStaRes As Bricscad.EditorInput.PromptDoubleResult = aDoc.Editor.GetDouble(vbCrLf & "Stationierung: ")
                                    If aStaRes.Status = Bricscad.EditorInput.PromptStatus.OK Then
                                        Dim aStaVal As Double = aStaRes.Value
                                        Try
                                            ' Stationsinfos auslesen, Neuen Punkt einfügen
                                            If aStaInfos.ContainsKey(aNewPntDist) Then aStaInfos.Remove(aNewPntDist)
                                            aStaInfos.Add(aNewPntDist, New AchsStationInfo(aNewPntDist, aStaVal))
                                            ' Neue Stationsinformationen abspeichern  in FDB und in Distanz-Cachewert von Achse speichern
                                            setProfileMultipleStations_saveStationInfosToEED(aAchseCurve, aStaInfos)
                                            ' jeweiligen Punkt markieren und Stationierungsinfo am Punkt dazuschreiben
                                            Dim aNewPnt As Point3d = aAchseCurve.GetPointAtDist(aNewPntDist)
                                            ' Labels the new point with the station text, rotated
                                            ' from the curve angle at that point.
                                            setProfileMultipleStations_drawStationInfo(aTransact, TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(aTransact, aAchseCurve.Database, OpenMode.ForWrite), aNewPnt, TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.CurvePointAngle(aAchseCurve, aNewPnt), aStaVal.ToString)
                                        Catch ex As Exception
                                            ' The same message is shown for any exception in this
                                            ' block, and the loop then continues with the next
                                            ' pick.
                                            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Punkt besteht bereits")
                                        End Try
                                    Else
                                        ' Keine gültige Stationierung angegben => Abfrage abbrechen
                                        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Üngültige Angabe für Stationierung")
                                        ' A cancelled or invalid station value ends the whole
                                        ' loop, not only this pick.
                                        Exit While
                                    End If
                                Else
                                    ' An off-axis pick gives only a message; the loop asks again.
                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("gezeigter Punkt liegt nicht auf der Achse", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset")
                                End If

                            Else
                                ' kein gültiger Punkt gewählt: => Abfrage abbrechen?
                                Exit While
                            End If
                        End While

                    Catch ex As Exception

                    End Try
                    ' The highlight is removed even when the inner Try swallowed an exception.
                    TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.setObjectHighlight(aAchse, HighlightParameters:=False)
                Else
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Achse steht für dieses Profil nicht mehr zur Verfügung", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset")
                End If
            Else
                ' kein updatebares Profil
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("gewähltes Objekt ist kein updatebares Profil", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset")
            End If
            ' Commits unconditionally on every path that reaches here, and with it the labels
            ' drawn during the loop.
            aTransact.Commit()
        Catch ex As Exception

        Finally
            If Not aTransact Is Nothing Then
                aTransact.Dispose()
                aTransact = Nothing
            End If

            If Not aDocLock Is Nothing Then
                aDocLock.Dispose()
                aDocLock = Nothing
            End If

            If Not aDoc Is Nothing Then
                aDoc = Nothing
            End If
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Allfällige momentane Distanzen am Profil bestimmen und mit dazugehörigen Stationswerten am Modell einzeichnen
    ''' </summary>
    Private Shared Function setProfileMultipleStations_drawStationInfos(ByRef TrAct As Transaction, ByRef Achse As Curve) As Boolean
        ' Returns True after drawing whatever stations exist, an empty list included; False only
        ' when an exception occurs while drawing.
        Dim aRetVal As Boolean
        aRetVal = False
        Try
            ' Lesen aller relevanten XDaten in den EED
            Dim aStaInfos = setProfileMultipleStations_getStationInfosFromEED(Achse)

            ' Anzeigen der StationsinformationsPunkte gemäss zugehörigen Distanzen
            If Not aStaInfos Is Nothing AndAlso aStaInfos.Count > 0 Then
                ' Model space is opened for write only when there is at least one station to draw.
                Dim aModSp As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, Achse.Database, OpenMode.ForWrite)
                For Each aStaInfo As AchsStationInfo In aStaInfos.Values
                    ' The current curve length is recomputed for each entry, because stored
                    ' distances may exceed the axis length.
                    Dim aDist As Double = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.CurveLength(Achse)
                    ' Entries beyond the end of the curve are skipped instead of being passed to
                    ' GetPointAtDist, so stale stations get no label.
                    If aStaInfo.DistOnCurve <= aDist Then
                        Dim aPnt As Point3d = Achse.GetPointAtDist(aStaInfo.DistOnCurve)
                        Dim aAng As Double = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.CurvePointAngle(Achse, aPnt)
                        ' Markierpunkt einzeichnen
                        setProfileMultipleStations_drawStationInfo(TrAct, aModSp, aPnt, aAng, aStaInfo.Station.ToString)
                    End If
                Next
            End If
            aRetVal = True
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Einzeichnen der Stationierungsinformationen", "TORTERIO.HMap.AppGlobal.setProfileMultipleStations_drawStationInfos", ex)
        End Try
        Return aRetVal
    End Function
    Private Shared Function setProfileMultipleStations_drawStationInfo(ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByVal Pnt As Point3d, ByVal Ang As Double, ByVal Str As String) As Boolean
        Dim aRetVal As Boolean
        aRetVal = False
        Try
            ' Builds a single-line text centred both ways on the point, so the label sits across
            ' the marked position.
            Dim aDbTxt As New DBText
            aDbTxt.VerticalMode = TextVerticalMode.TextVerticalMid
            aDbTxt.HorizontalMode = TextHorizontalMode.TextCenter
            TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.setPositionPoint(aDbTxt, Pnt)
            ' A quarter turn is added to the angle from CurvePointAngle.
            aDbTxt.Rotation = Ang + Math.PI / 2
            ' Text height scales with the drawing scale. Example: HMapDWGMassstab of 500 gives 2 *
            ' 500 / 1000 = 1.0 drawing unit.
            aDbTxt.Height = 2 * HMapDWGMassstab / 1000
            aDbTxt.TextString = Str
            ModSp.AppendEntity(aDbTxt)
            ' After AppendEntity, registering the text with the transaction makes it follow that
            ' transaction: kept on commit, discarded on abort.
            TrAct.AddNewlyCreatedDBObject(aDbTxt, True)
            ' Draws the label immediately, so it shows while the command is still prompting.
            aDbTxt.Draw()
            aRetVal = True
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Einzeichnen der Stationierungsinformationen", "TORTERIO.HMap.AppGlobal.setProfileMultipleStations_drawStationInfo", ex)
        End Try
        Return aRetVal
    End Function

    ''' <summary>
    ''' Liefert aus der Achse alle definierten Distanzen mit Stationswerten aus den XDaten des (Cache-)Datenbankobjekts (Achse)
    ''' Die Achswerte werden als Distanzen in den XData gespeichert mit Kennzeichen "HMapAchsStat"
    ''' </summary>
    Private Shared Function setProfileMultipleStations_getStationInfosFromEED(ByRef Achse As Curve) As SortedList(Of Double, AchsStationInfo)
        ' SortedList keeps entries ordered by ascending distance, which is also the order in which
        ' the save helper writes them.
        Dim aRetval As New SortedList(Of Double, AchsStationInfo)

        Try
            If Not Achse Is Nothing AndAlso Not Achse.XData Is Nothing Then
                ' Only the XData block for "HMapAchsStat" is returned, and its first element is
                ' the 1001 application name entry.
                Dim aResBuf As ResultBuffer = Achse.GetXDataForApplication("HMapAchsStat")
                If Not aResBuf Is Nothing AndAlso aResBuf.AsArray.GetUpperBound(0) >= 0 Then
                    Dim aTVs As TypedValue() = aResBuf.AsArray
                    ' Reads pairs after the name entry. Example: [name, 12.5, 100, 40, 127.5] has
                    ' upper bound 4, so i runs 1 and 3, giving distance 12.5 with station 100 and
                    ' distance 40 with station 127.5.
                    For i As Integer = 1 To aTVs.GetUpperBound(0) Step 2
                        ' Add throws on a distance that is already a key; the catch then reports
                        ' it and the returned list holds only the pairs read before.
                        aRetval.Add(CDbl(aTVs(i).Value), New AchsStationInfo(CDbl(aTVs(i).Value), CDbl(aTVs(i + 1).Value)))
                    Next

                End If
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Abfrage der Stationierungsdistanzen", "TORTERIO.HMap.AppGlobal.setProfileMultipleStations_getStationInfosFromEED", ex)
        End Try

        Return aRetval
    End Function

    ''' <summary>
    ''' Die Achswerte werden als Distanzen in den XData gespeichert mit Kennzeichen "HMapAchsStat"
    ''' </summary>
    Private Shared Function setProfileMultipleStations_saveStationInfosToEED(ByRef Achse As Curve, ByRef StationInfos As SortedList(Of Double, AchsStationInfo)) As Boolean
        Dim aRetval As Boolean
        aRetval = False
        Dim aTransAct As Transaction = Nothing
        Try
            If Not Achse Is Nothing Then
                Dim aAchse As Curve = Achse
                ' When the caller's curve is not open for write, it is reopened for write in a new
                ' transaction on the same database, which is committed and disposed here.
                If Not aAchse.IsWriteEnabled Then
                    aTransAct = Achse.Database.TransactionManager.StartTransaction
                    aAchse = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(aTransAct, Achse.ObjectId, OpenMode.ForWrite)
                End If

                ' Altes Resultbuffer löschen
                Dim aResBuf As New ResultBuffer
                aResBuf.Add(New TypedValue(1001, "HMapAchsStat"))
                If Not StationInfos Is Nothing AndAlso StationInfos.Count > 0 Then
                    For Each aStaInf As AchsStationInfo In StationInfos.Values
                        ' Each entry is written as two 1040 reals, distance first and station
                        ' second, which matches the order the read helper expects.
                        aResBuf.Add(New TypedValue(1040, aStaInf.DistOnCurve))
                        aResBuf.Add(New TypedValue(1040, aStaInf.Station))
                    Next
                End If

                aAchse.XData = aResBuf
                If Not aTransAct Is Nothing Then aTransAct.Commit()

                aRetval = True
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Abfrage der Stationierungsdistanzen", "TORTERIO.HMap.AppGlobal.setProfileMultipleStations_getStationInfosFromEED", ex)
        Finally
            If Not aTransAct Is Nothing Then
                aTransAct.Dispose()
                aTransAct = Nothing
            End If
        End Try
        Return aRetval
    End Function
#End Region

#Region "Profilzuweisung aller Vermessungspunkte"
    ''' <summary>
    ''' Die Vermessungspunkte werden neu der zu einer Profillinie gehörenden Achse zugewiesen
    ''' für ein (updatebares) Profil wird zu Testzwecken die Achsengeometrie geändert, um zu sehen, ob
    ''' die zugewiesenen Vermessungsblöcke auch mitverschoben werden. Ein Update des Profils wird nicht ausgelöst
    ''' </summary>
    Public Shared Sub reselectProfileBaseBlocks()
        ' Unlike the other commands here, this one leaves AcadDocHandler events enabled
        ' throughout.
        Dim aDoc As Bricscad.ApplicationServices.Document = Nothing
        Dim aDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim aTransact As Transaction = Nothing
        Try
            ' Transaktion starten
            aDoc = AcadDocHandler.AcadDoc
            aDocLock = aDoc.LockDocument
            aTransact = aDoc.Database.TransactionManager.StartTransaction

            ' Profil selektieren
            Dim aProfileEnt = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingleCurve(aTransact, aDoc, vbCr & "Profil wählen: ")
            ' An empty selection skips everything, so the transaction is disposed uncommitted.
            If Not aProfileEnt Is Nothing Then
                Dim aMapProfile = HMapObjects.HMapProfile.getProfileFromEnt(aTransact, aDoc, aProfileEnt)
                If Not aMapProfile Is Nothing Then
                    ' Profil hat Achse
                    Dim aAchse As Entity = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getEntityByObjectID(aTransact, aMapProfile.AchseObjID)
                    If Not aAchse Is Nothing Then
                        ' Starts from the blocks currently assigned to the profile; Nothing is
                        ' treated as an empty collection so the toggle logic below still works.
                        Dim aOldObjIDColl As Teigha.DatabaseServices.ObjectIdCollection = aMapProfile.getStationBlockRefs
                        If aOldObjIDColl Is Nothing Then aOldObjIDColl = New Teigha.DatabaseServices.ObjectIdCollection
                        ' bereits vorhandene Punkte aufhellen
                        For Each aObjID In aOldObjIDColl
                            Dim aID As ObjectId = CType(aObjID, ObjectId)
                            ' Highlights every block already assigned, so the user sees what a
                            ' pick will remove.
                            TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.setObjectHighlight(aTransact, aID)
                        Next
                        ' Punkte selektieren und zu- oder abweisen
                        While True
                            ' Only block references can be picked; Nothing, as from a cancelled or
                            ' empty pick, ends the loop.
                            Dim aProfileMeasPnt = CType(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byGeomName(aTransact, aDoc, vbCr & "Vermessungsblock wählen: ", {"AcDbBlockReference"}), BlockReference)
                            If Not aProfileMeasPnt Is Nothing Then
                                ' Only blocks accepted by torteRioMapKnownBlock are toggled.
                                ' Others only produce a message.
                                If HMapSymbols.torteRioMapKnownBlock(aTransact, aProfileMeasPnt) Then
                                    ' Picking toggles membership: a block already assigned is
                                    ' removed and unhighlighted, any other known block is added
                                    ' and highlighted.
                                    If aOldObjIDColl.Contains(aProfileMeasPnt.ObjectId) Then
                                        aOldObjIDColl.Remove(aProfileMeasPnt.ObjectId)
                                        TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.setObjectHighlight(aProfileMeasPnt, HighlightParameters:=False)
                                        ' remove xdata
                                        Dim aResTypeNr(0) As Short
                                        Dim aResData(0) As Object
                                        aResTypeNr(0) = 1001
                                        aResData(0) = aMapProfile.Key
                                        ' Writes only the profile key as application name, with no
                                        ' values, through the COM SetXData call, whose two
                                        ' parallel arrays hold type codes and values.
                                        TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(aTransact, aProfileMeasPnt.ObjectId, OpenMode.ForWrite).AcadObject.SetXData(aResTypeNr, aResData)
                                    Else
                                        aOldObjIDColl.Add(aProfileMeasPnt.ObjectId)
                                        TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.setObjectHighlight(aProfileMeasPnt)
                                        ' set xdata
                                        Dim aResTypeNr(2) As Short
                                        Dim aResData(2) As Object
                                        aResTypeNr(0) = 1001
                                        aResData(0) = aMapProfile.Key
                                        aResTypeNr(1) = 1071
                                        aResData(1) = HMapObjects.HMapProfile.ProfEntityType.Punkt
                                        aResTypeNr(2) = 1070
                                        aResData(2) = 2
                                        ' Tags the block with the profile key,
                                        ' ProfEntityType.Punkt as a 1071 long and the integer 2 as
                                        ' a 1070 short.
                                        TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(aTransact, aProfileMeasPnt.ObjectId, OpenMode.ForWrite).AcadObject.SetXData(aResTypeNr, aResData)
                                    End If
                                Else
                                    TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein Vermessungspunkt mit Höhenangabe")
                                End If
                            Else
                                Exit While
                            End If
                        End While
                        ' Profilupdate auslösen
                        If aMapProfile.saveCacheData(aTransact, aDoc) Then aTransact.Commit()
                    Else
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Achse steht für dieses Profil nicht mehr zur Verfügung", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset")
                    End If
                Else
                    ' kein updatebares Profil
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("gewähltes Objekt ist kein updatebares Profil", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset")
                End If
                ' Commits whenever the transaction manager still counts an active transaction,
                ' which covers the message branches and a False result from saveCacheData.
                If Not aTransact Is Nothing AndAlso aTransact.TransactionManager.NumberOfActiveTransactions > 0 Then aTransact.Commit()
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Zuweisung der Vermessungspunkte", "TORTERIO.HMap.AppGlobal.reselectProfileBaseBlocks", ex)

        Finally
            If Not aTransact Is Nothing Then
                aTransact.Dispose()
                aTransact = Nothing
            End If

            If Not aDocLock Is Nothing Then
                aDocLock.Dispose()
                aDocLock = Nothing
            End If

            If Not aDoc Is Nothing Then
                aDoc = Nothing
            End If
        End Try
    End Sub
#End Region

#Region "Style-Übertragung"
    ''' <summary>
    ''' Picks a source profile once, then loops over target profiles, copying the source's
    ''' properties into each and saving it in its own transaction until the user picks nothing.
    ''' </summary>
    Public Shared Sub transferProfileStyle()
        Dim aDoc As Bricscad.ApplicationServices.Document = Nothing
        Dim aDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim aTransact As Transaction = Nothing
        Try
            ' Transaktion starten
            aDoc = AcadDocHandler.AcadDoc
            aDocLock = aDoc.LockDocument
            aTransact = aDoc.Database.TransactionManager.StartTransaction
            AcadDocHandler.EnableEvents = False
            ' Profil selektieren
            Dim aProfileEnt = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingleCurve(aTransact, aDoc, vbCr & "AusgangsProfil wählen: ")
            If Not aProfileEnt Is Nothing Then
                ' Normales updatebares Profil (updatebares Profil hat dazugehörig noch eine Achse)
                Dim aMapProfile = HMapObjects.HMapProfile.getProfileFromEnt(aTransact, aDoc, aProfileEnt)

                ' The transaction used to read the source is disposed uncommitted; aMapProfile is
                ' used after that as the source for every target.
                If Not aTransact Is Nothing Then
                    aTransact.Dispose()
                    aTransact = Nothing
                End If

                If Not aMapProfile Is Nothing Then
                    While True
                        Try
                            ' Each target gets its own transaction, so a failing target does not
                            ' undo targets already committed.
                            aTransact = aDoc.Database.TransactionManager.StartTransaction
                            ' Profil selektieren
                            aProfileEnt = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingleCurve(aTransact, aDoc, vbCr & "ZielProfil wählen: ")
                            If Not aProfileEnt Is Nothing Then
                                Dim aProfile = HMapObjects.HMapProfile.getProfileFromEnt(aTransact, aDoc, aProfileEnt)
                                If Not aProfile Is Nothing Then
                                    ' Übertragen
                                    If aProfile.getPropertiesFromProfile(aMapProfile, True) Then
                                        ' Speichern und zeichnen
                                        If aProfile.saveCacheData(aTransact, aDoc) Then
                                            aTransact.Commit()
                                        End If
                                    End If
                                Else
                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("gewähltes Objekt ist kein updatebares Profil", "TORTERIO.HMap.AppGlobal.transferProfileStyle")
                                End If
                            Else
                                ' An empty target pick is the only way out of the loop.
                                Exit While
                            End If
                        Catch ex As Exception

                        Finally
                            If Not aTransact Is Nothing Then
                                aTransact.Dispose()
                                aTransact = Nothing
                            End If
                        End Try
                    End While
                Else
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("gewähltes Objekt ist kein updatebares Profil", "TORTERIO.HMap.AppGlobal.transferProfileStyle")
                End If

            End If
        Catch ex As Exception

        Finally
            If Not aTransact Is Nothing Then
                aTransact.Dispose()
                aTransact = Nothing
            End If

            If Not aDocLock Is Nothing Then
                aDocLock.Dispose()
                aDocLock = Nothing
            End If

            If Not aDoc Is Nothing Then
                aDoc = Nothing
            End If
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

#End Region

#Region "Profil updaten"
    ''' <summary>
    ''' Repeatedly asks for a profile, reloads its cached data and saves it again, each pick in a
    ''' new transaction, until a pick returns no valid, non-erased object.
    ''' </summary>
    Public Shared Sub updateProfile()
        Dim aDoc As Bricscad.ApplicationServices.Document = Nothing
        Dim aDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim aTransact As Transaction = Nothing
        Try
            aDoc = AcadDocHandler.AcadDoc
            aDocLock = aDoc.LockDocument
            AcadDocHandler.EnableEvents = False
            ' Profil selektieren
            While True
                ' Disposes the previous pick's transaction, whether committed or not, before the
                ' next one starts.
                If Not aTransact Is Nothing Then aTransact.Dispose()
                aTransact = aDoc.Database.TransactionManager.StartTransaction
                Dim aProfileEntID = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingleCurve_asID(aTransact, aDoc, vbCr & "Profil wählen: ")

                ' A cancelled pick yields an invalid id, and an erased one also ends the loop.
                If aProfileEntID.IsValid AndAlso Not aProfileEntID.IsErased Then
                    Dim aProfileEnt = aTransact.GetObject(aProfileEntID, OpenMode.ForRead)
                    Dim aMapProfile = HMapObjects.HMapProfile.getProfileFromEnt(aTransact, aDoc, aProfileEnt)
                    If Not aMapProfile Is Nothing Then
                        ' Daten einladen, Geometrie und Speichern
                        If aMapProfile.getCacheData(aTransact, aDoc) AndAlso aMapProfile.saveCacheData(aTransact, aDoc, False, True) Then
                            aTransact.Commit()
                            ' Clears HMapSelection.PGSelectedObjects after each successful update.
                            HMapSelection.PGSelectedObjects = Nothing
                        Else
                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Profil konnte nicht upgedatet werden", "TORTERIO.HMap.AppGlobal.updateProfile")
                        End If
                    Else
                        ' kein updatebares Profil
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("gewähltes Objekt ist kein updatebares Profil", "TORTERIO.HMap.AppGlobal.updateProfile")
                    End If


                Else
                    Exit While
                End If

            End While

        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten", ex)
        Finally
            If Not aTransact Is Nothing Then
                aTransact.Dispose()
                aTransact = Nothing
            End If

            If Not aDocLock Is Nothing Then
                aDocLock.Dispose()
                aDocLock = Nothing
            End If

            If Not aDoc Is Nothing Then
                aDoc = Nothing
            End If
            ' Restores the command prompt after the loop, then re-enables events, in Finally on
            ' every exit path.
            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub
#End Region
End Class
