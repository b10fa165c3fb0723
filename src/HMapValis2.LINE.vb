Imports Teigha.DatabaseServices
Imports Bricscad.ApplicationServices
Imports Teigha.Geometry
Imports Bricscad.EditorInput
Imports acApp = Bricscad.ApplicationServices.Application

Partial Public Class HMapValis2

    ' Klasse GIS-Linie =============================================
    ' die Feature-Table besteht aus punkt-ids ("165,12,17,21")
    ' zur Auswertung werden die Koordinaten der Punkte benötigt
    ' Verbindung zur GIS-Datenquelle >>> GIS_GRAFIK
    Partial Public Class HMapValis_GisLine
        Inherits HMapValis_GisObjBase
#Region "Shared Functions/Properties/etc for all Layers"
        ' Konstante für den KO-Namen der Basistabelle

        ' !!!!!!!!!!! Chaching Vars for getItems
        Private Shared pLineItems As New Generic.Dictionary(Of Integer, HMapValis_GisLine)
        Private Shared pLineItemsCached_DwgName As String = ""
        Private Shared pLineItemsCached_isValid As Boolean = False
        Private Shared pLineItemsCached_CommandID As Integer = -1

        ''' <summary>
        ''' Liste aller Linienobjekte im aktuellen Projekt holen (bei Änderung der Elementliste nach 'getItems_Changed' beachten)
        ''' </summary>
        ''' <param name="AcadDoc">A CAD-document object</param>
        ''' <param name="TrAct">Die akt. Transaction</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overloads Shared Function getItems(ByRef AcadDoc As Document, ByRef TrAct As Transaction) As Generic.Dictionary(Of Integer, HMapValis_GisLine)

            Dim TmpRetVal As Generic.Dictionary(Of Integer, HMapValis_GisLine) = pLineItems

            Dim reReadNeeded As Boolean = True
            ' The cache is reused only while it is still marked valid, belongs to the same drawing
            ' file and was filled during the same ValisCommandID. A new command id or a different
            ' drawing forces a fresh read from the drawing.
            If pLineItemsCached_isValid AndAlso pLineItems IsNot Nothing AndAlso pLineItemsCached_DwgName = AcadDoc.Database.Filename AndAlso pLineItemsCached_CommandID = ValisCommandID Then
                reReadNeeded = False
            Else
                reReadNeeded = True
            End If

            If reReadNeeded Then
                ' auslesen...

                TmpRetVal = New Generic.Dictionary(Of Integer, HMapValis_GisLine)

                ' Objekte auslesen
                Dim dbObjList = HMapValis_GisObjBase.findGisObjectsByTable(AcadDoc, TrAct, getGisTableName())
                If dbObjList Is Nothing OrElse dbObjList.Count = 0 Then
                Else
                    ' neue Objekte erstellen
                    For Each tmpObj In dbObjList.Values
                        ' Every object found for the GRAFIK table must be a HMapValis_GisLine, or
                        ' the cast throws. Two objects with the same ID make Add throw.
                        TmpRetVal.Add(tmpObj.ID, CType(tmpObj, HMapValis_GisLine))
                    Next
                End If

                ' The read result replaces the shared dictionary, and the same instance is
                ' returned. Callers that add to or remove from the returned dictionary therefore
                ' change the cache itself.
                pLineItems = TmpRetVal

                ' jetzt noch die Cache-Vars aktualisieren
                pLineItemsCached_DwgName = AcadDoc.Database.Filename
                pLineItemsCached_isValid = True
                pLineItemsCached_CommandID = ValisCommandID
            End If

            Return TmpRetVal

        End Function
        Friend Overloads Shared Function getItems(ByRef AcadDocDB As Database, ByRef TrAct As Transaction) As Generic.Dictionary(Of Integer, HMapValis_GisLine)

            ' das Document holen für die Überladung
            Dim AcadDoc As Document = Nothing
            ' The cache key is the document's file name, so the database is first resolved to its
            ' open document.
            AcadDoc = acApp.DocumentManager.GetDocument(AcadDocDB)
            Return getItems(AcadDoc, TrAct)

        End Function

        Friend Shared Function addLineItem(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef LineItem As HMapValis_GisLine) As Boolean

            Dim TmpOK As Boolean = True

            Dim TmpLineItems As Generic.Dictionary(Of Integer, HMapValis_GisLine) = getItems(AcadDocDB, TrAct)
            ' After getItems, pLineItems and TmpLineItems are the same dictionary, so the check
            ' and the Add act on the cached list. An ID that is already present is skipped
            ' silently, and the result is still True.
            If Not TmpLineItems.ContainsKey(LineItem.ID) Then
                pLineItems.Add(LineItem.ID, LineItem)
            End If

            Return TmpOK

        End Function


#End Region


        ' zusätzliche Daten der Geometrie

        ' Konstruktoren
        Public Sub New(ByRef DbData As HMapValis_DbData)

            MyBase.New(DbData)

        End Sub
        Public Sub New(ByRef DbData As HMapValis_DbData, ByVal ObjID As ObjectId)

            MyBase.New(DbData, ObjID)

        End Sub

        ReadOnly Property PunktListeStr As String
            Get
                Return GisDbDataRow("PUNKT_ID").ToString
            End Get

        End Property
        ReadOnly Property PunktListe As Generic.List(Of Integer)
            Get
                If pPunktListeCached Is Nothing Then
                    ' Initialisierung und bei Bedarf akt. der Namen
                    pPunktListeCached = PunktListeStr.Split(","c).Select(Function(x As String) Integer.Parse(x.Trim())).ToList()

                End If
                Return pPunktListeCached

            End Get

        End Property

        ReadOnly Property CODE As String
            Get
                Return GisDbDataRow("CODE").ToString
            End Get

        End Property

        ' Funktionen für die Darstellung
        ''' <summary>
        ''' Darstellung des Polylinenobjekts in der aktuellen Zeichnung
        ''' </summary>
        ''' <param name="TrAct">akt. Transaktion</param>
        ''' <param name="DestSpace">Ziel der Darstellung (BlockTableRecord...)</param>
        ''' <param name="LayID">Layer-ID, falls nicht vorhanden, wird der Standard-Layer erstellt</param>
        ''' <returns>Anzahl der Einträge in der ZD</returns>
        ''' <remarks>Die angegebene Polyline wird ins Ziel übertragen und mit den Daten aus der Datenbank bestückt.
        ''' Zusätzlich werden die GIS-Daten im erweiterten Datensatz eingetragen für die spätere Erkennung
        ''' der Gis-Objekt-Datenquelle.
        ''' ACHTUNG: die Objekte werden im 'changed-Status' eingetragen, um zu signalisieren, dass die Objekte neu erstellt wurden.
        '''          Bei einem Neuaufbau / Datensync aufgrund von Änderungen in der Quelltabelle wird dieses Flag gelöscht, damit die
        '''          Unterscheiung von Daten aus der Quelle oder von älteren Daten möglich ist</remarks>
        Public Overloads Function drawGisObjectInCAD(ByRef TrAct As Transaction, ByRef DestSpace As BlockTableRecord, Optional ByVal LayID As ObjectId = Nothing, Optional ByVal setChangedFlag As Boolean = False) As Integer

            Dim TmpRetVal As Integer = 0

            Try
                ' Layer
                Dim TmpSegLay As ObjectId = LayID
                ' The default LayID is ObjectId.Null, which is not valid. In that case the
                ' "ValisGisLine" layer with colour 254 is used or created.
                If TmpSegLay.IsValid = False Then
                    TmpSegLay = DwgConnect.createLayer(DestSpace.Database, TrAct, "ValisGisLine", 254, True, -1, True)
                End If


                Dim TmpPunktBlk As Polyline = Nothing
                Dim TmpRealValue As Boolean = True

                ' erstelle die Polyline
                TmpPunktBlk = New Polyline(PunktListe.Count)
                TmpPunktBlk.LayerId = TmpSegLay

                ' je Punkt-ID ein Scheitelpunkt, Koordinaten aus der Punktzeile (Punktliste des ValisDoc)
                Dim TmpPunktTB As System.Data.DataTable = ValisDbConnect.addRowsToPUNKTfromGRAFIK(GisDbDataTable)
                Dim TmpCounter As Integer = 0
                For Each pktID In PunktListe
                    Dim TmpPunktRow As System.Data.DataRow = TmpPunktTB.Rows.Find(pktID)
                    TmpPunktBlk.AddVertexAt(TmpCounter, New Point2d(Convert.ToDouble(TmpPunktRow("X")), Convert.ToDouble(TmpPunktRow("Y"))), 0, 0, 0)
                    TmpCounter += 1
                Next

                ' The polyline must be appended to the space and registered with the transaction
                ' before it has an ObjectId and can take extended data. Only after this step can
                ' ObjID and the EED be set.
                DestSpace.AppendEntity(TmpPunktBlk)
                TrAct.AddNewlyCreatedDBObject(TmpPunktBlk, True)

                Dim newEnt As Entity = TmpPunktBlk
                If newEnt IsNot Nothing Then
                    ' die Objekt-ID übertragen
                    Me.ObjID = newEnt.ObjectId

                    ' Eintrag der GIS-Daten im erweiterten Datensatz der Polyline
                    If saveGisDataToEntity(TrAct, newEnt) = False Then
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei GIS-Linien Datenzuordnung aus DB in DbEnt")
                    End If
                    If saveGisBaseEED(TrAct, newEnt, Me.GetType()) = False Then
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei GIS-Linien Datenzuordnung EED in DbEnt")
                    End If

                    ' Sonderbehandlung, wenn neu erstellt (kein ID vorhanden)
                    If (setChangedFlag OrElse Me.ID < 0) Then
                        If setEED_changedFlag(DestSpace.Database, TrAct, newEnt) = False Then
                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei GIS-PunktBlock Datenzuordnung des 'changedFlag'")
                        End If
                    End If

                    TmpRetVal = 1
                End If

            Catch ex As Exception
                ' Any failure is reported and counted as 0 drawn. Entities that were already
                ' appended stay in the transaction unless the caller aborts it.
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei GIS-PunktBlock einfügen", ex)
                TmpRetVal = 0
            End Try

            Return TmpRetVal

        End Function

        ''' <summary>
        ''' Darstellung ALLER Polylinien-Object in der aktuellen Zeichnung.
        ''' Die Tabelle der Punktblock-Daten selbst ausselektieren
        ''' </summary>
        ''' <param name="TrAct">Akt. Transaktion</param>
        ''' <param name="AcadDocDB">Datenbank-Objekt der Zeichnung</param>
        ''' <returns>Anzahl der gezeichneten Objekte</returns>
        ''' <remarks>Die Punkte werden in den Layer GIS-Punkte gelegt und nur die XY-Koord im Modellraum übernommen.</remarks>
        Public Shared Function drawGisObjectsInCAD(ByRef TrAct As Transaction, ByRef AcadDocDB As Database) As Integer

            Dim TmpRetVal As Integer = 0

            Dim AcadCommandPrefix As String = UC_ValisMain.SharedInstance.getVersionPrefix

            ' alle Objekte
            Dim GisObjTB As System.Data.DataTable

            ' für Versionsunterschiede oder Fällen, wo es tlw. keine Daten gibt wichtig 
            ' daher als Sicherungsmaßnahme die Liste der darzustellenden Objekte
            ' (die eine Mutterparzelle sind) abfragen
            GisObjTB = ValisDbConnect.getTableCached_GRAFIK(Nothing, True)

            If GisObjTB IsNot Nothing AndAlso GisObjTB.Rows.Count > 0 Then
                ' Tabellenname merken
                Dim TableName As String = GisObjTB.TableName
                ' jetzt filtern
                Dim FilteredRows() As System.Data.DataRow = GisObjTB.Select("(PLAN = 3) or (PLAN = 0)")
                If FilteredRows.Length > 0 Then GisObjTB = FilteredRows.CopyToDataTable Else GisObjTB = Nothing
                If GisObjTB IsNot Nothing AndAlso GisObjTB.Rows.Count > 0 Then
                    ' Tabelle kopiert auch den Tabellennamen, daher dort nur den Namen übertragen
                    GisObjTB.TableName = TableName

                    Dim thisSpace As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, AcadDocDB, OpenMode.ForWrite)

                    TmpRetVal = drawGisObjectsInCAD(TrAct, thisSpace, GisObjTB)
                Else
                    ' keine passenden Daten gefunden
                End If
            Else
                ' keine Daten oder Abfrage gefunden
            End If

            ' Ergebnis zurückliefern
            Return TmpRetVal

        End Function


        ''' <summary>
        ''' Darstellung ALLER Polylinien-Object in der aktuellen Zeichnung.
        ''' Die Tabelle der Punktblock-Daten wird übergeben (vorselektiert)
        ''' </summary>
        ''' <param name="TrAct">Akt. Transaktion</param>
        ''' <param name="DestSpace">Ziel der Darstellung: ModelSpace oder PaperSpace</param>
        ''' <param name="TB"></param>
        ''' <returns>Anzahl der gezeichneten Objekte</returns>
        ''' <remarks>Die Punkte werden in den Layer GIS-Punkte gelegt und nur die XY-Koord im Modellraum übernommen.</remarks>
        Public Shared Function drawGisObjectsInCAD(ByRef TrAct As Transaction, ByRef DestSpace As BlockTableRecord, ByRef TB As System.Data.DataTable) As Integer

            Dim TmpRetVal As Integer = 0
            Dim starttime As Date = Now
            Dim CreatCount As Integer = 0

            If TB IsNot Nothing AndAlso TB.Rows.Count > 0 Then
                ' Layer
                Dim SegLay As ObjectId = DwgConnect.createLayer(DestSpace.Database, TrAct, "ValisGisLine", 254, True, -1, True)

                For Each tmpRow As System.Data.DataRow In TB.Rows
                    ' den Gis-Punkt anlegen
                    Dim tmpData As HMapValis_DbData = New HMapValis_DbData(tmpRow)
                    Dim tmpGisObj As New HMapValis_GisLine(tmpData)
                    ' setChangedFlag is False because these rows come from the source. Lines with
                    ' an ID below zero are still flagged inside drawGisObjectInCAD.
                    TmpRetVal += tmpGisObj.drawGisObjectInCAD(TrAct, DestSpace, SegLay, False)
                    CreatCount += 1
                    ' This prints progress every 1000 rows. CreatCount counts the rows that were
                    ' attempted, while TmpRetVal counts only the lines that were drawn
                    ' successfully.
                    If (CreatCount Mod 1000) = 0 Then
                        Debug.Print("Lines created: " & CreatCount.ToString)
                    End If

                Next

            End If
            Debug.Print("Lines created (all): " & CreatCount.ToString)
            Debug.Print("Time used: " & (Now - starttime).TotalSeconds)

            ' Ergebnis zurückliefern
            Return TmpRetVal

        End Function

        ''' <summary>
        ''' Order matters here: erase the display objects, erase the old line, set the new data,
        ''' redraw the line, then rebuild the display objects.
        ''' </summary>
        Public Function updateGisObj(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef NewDbRow As DataRow,
                                 ByVal DwgScale As Double) As Boolean

            Dim TmpRetVal As Boolean = True

            ' die dazugehörigen Flächen holen
            Dim DispRepPoly = findDispRepObjs(AcadDoc, TrAct, NewDbRow.Table.TableName, Convert.ToInt32(NewDbRow("ID")), OpenMode.ForWrite)

            If DispRepPoly IsNot Nothing Then
                ' alle Darstellungen löschen
                For Each tmpObj As DBObject In DispRepPoly
                    If tmpObj.IsWriteEnabled = False Then tmpObj.UpgradeOpen()
                    tmpObj.Erase()
                Next
            End If

            ' das Objekt 'updaten', dafür: alte Linie im Modell erasen
            ' das Lineobjekt selbst übertragen
            If ObjID.IsValid AndAlso ObjID.IsErased = False Then
                ' The old line is erased and ObjID cleared before the redraw. Since the line is
                ' also recognised as a polyline object, a stale ObjID would interfere with finding
                ' the display objects.
                TrAct.GetObject(ObjID, OpenMode.ForWrite).Erase()

                ' aus dem Pool löschen, wird auch als "PolylineObject" erkannt, daher macht sonst
                ' das Löschen der DispRep über findDispRepItems Probleme
                ObjID = ObjectId.Null
            End If

            ' Linienzug neu Zeichnen
            Dim TmpModelSpace As BlockTableRecord = Nothing
            If TmpRetVal Then
                ' neue Punkt-Daten in das Item schreiben
                Dim DbData As New HMapValis_DbData(NewDbRow)
                ' The new row must be set before drawing, because the line takes its points and
                ' its CODE from the current data.
                setNewDbData(DbData)

                ' den Punktblock darstellen
                TmpModelSpace = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                ' The redrawn line always gets the changed flag. It counts as success only when
                ' exactly one line was drawn.
                TmpRetVal = (drawGisObjectInCAD(TrAct, TmpModelSpace, Nothing, True) = 1)
            End If

            ' die Darstellungs-Elemente updaten
            If TmpRetVal Then
                ' The display objects are rebuilt only if the line itself was drawn. They go into
                ' the same model space.
                TmpRetVal = drawDispRepObj(TrAct, TmpModelSpace, DwgScale)

            End If

            If TmpRetVal Then
                ' hier das Ergebnis der Transaktion signalisieren

            End If

            Return TmpRetVal

        End Function

        ''' <summary>
        ''' Sucht die Darstellungselemente zum gegeben Elementen und updated die (über altes löschen und neu erstellen)
        ''' </summary>
        ''' <param name="AcadDoc"></param>
        ''' <param name="TrAct"></param>
        ''' <param name="NewDbRow">die Daten aus der GisDB für das Element</param>
        ''' <param name="DwgScale">Massstab des Ziels</param>
        ''' <param name="sendErrMsg"></param>
        ''' <returns></returns>
        ''' <remarks>wenn keine Punkt gefunden wird, ist es kein Fehler, da das ein Element sein kann, 
        ''' das vorher nicht als Features in der Zeichnung geladen war, sondern erst über 
        ''' den Download neu dazu gekommen ist</remarks>
        Public Overloads Shared Function updateGisObjProperties(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef NewDbRow As DataRow, ByVal DwgScale As Double, ByVal sendErrMsg As Boolean) As Boolean

            Dim TmpRetVal As Boolean = False

            ' das Item suchen
            Dim Item As HMapValis_GisObjBase = findGisObj(AcadDoc, TrAct, NewDbRow.Table.TableName, Convert.ToInt32(NewDbRow("ID")))
            ' A missing item is not an error, because the row may only have arrived with a
            ' download. The result is then False, with a message only if sendErrMsg is set.
            If Item IsNot Nothing Then
                ' The found item must be a HMapValis_GisLine, or the cast throws.
                TmpRetVal = CType(Item, HMapValis_GisLine).updateGisObj(AcadDoc, TrAct, NewDbRow, DwgScale)
            Else
                If sendErrMsg Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Kein Punkt mit ID = " & NewDbRow("ID").ToString & "' gefunden.")
            End If

            Return TmpRetVal

        End Function
        ''' <summary>
        ''' Objekt in der aktuellen Datenbank auswählen und als GisPoint Objekt zurückliefern
        ''' (current selection im Modellraum)
        ''' </summary>
        ''' <param name="AcadDoc"></param>
        ''' <param name="TrAct">Akt. Transaktion</param>
        ''' <returns>Das Objekt wenn es im aktuellen Projekt erkannt und angewählt wurde</returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function selectItemInModelspace(ByRef AcadDoc As Document, ByRef TrAct As Transaction) As HMapValis_GisLine

            Dim TmpRetVal As HMapValis_GisLine = Nothing

            Try
                ' Alle Elemente holen
                Dim opts As New PromptEntityOptions(vbCrLf & "Valis-GRAFIK wählen: ")

                ' wenn ungültiger Objekttyp angewählt wird
                opts.SetRejectMessage("Gewähltes Objekt ist keine Polylinie (Valis-GRAFIK)")
                ' The True argument allows these exact classes only, not classes derived from
                ' them.
                opts.AddAllowedClass(GetType(Polyline), True)
                opts.AddAllowedClass(GetType(Polyline2d), True)
                opts.AddAllowedClass(GetType(Polyline3d), True)

                TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
                Dim selRes = AcadDoc.Editor.GetEntity(opts)

                ' If the user cancels or the pick fails, Nothing is returned without any message.
                If selRes IsNot Nothing Then
                    If selRes.Status = PromptStatus.OK Then
                        Dim selEnt = TrAct.GetObject(selRes.ObjectId, OpenMode.ForRead)
                        Dim selLine As Curve = TryCast(selEnt, Curve)
                        If selLine IsNot Nothing Then

                            ' feststellen, ob ein Punktblock gewählt wurde: EED-Daten prüfen, ob dieser Eintrag existierteParams = ""
                            Dim TmpAppName As String = ""
                            Dim TmpTypName As String = ""
                            Dim TmpID As Integer = -1
                            Dim TmpTableName As String = ""
                            Dim TmpBlockName As String = ""

                            ' Gis-Daten Objektdefinition
                            If getGisBaseEED(TrAct, selLine, TmpAppName, TmpTypName, TmpID, TmpTableName) Then
                                ' wenn alle Daten stimmen >>> Punkt zurückliefern
                                If selLine.Handle.ToString = TmpTableName AndAlso TmpTypName = GetType(HMapValis_GisLine).Name Then
                                    ' ok, passt

                                    Dim objData As HMapValis_DbData = HMapValis_DbData.getGisDataFromEntity(TrAct, selLine, TmpAppName)

                                    Dim objItem As New HMapValis_GisLine(objData, selLine.ObjectId)

                                    If objItem IsNot Nothing AndAlso objItem.isValid Then
                                        TmpRetVal = objItem
                                    Else
                                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Kein gültiges Element gewählt, nicht ident zu Valis-GRAFIK")
                                    End If
                                Else
                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Kopiertes Element, stimmt nicht mit internen Daten zusammen, Typ: Valis-GRAFIK")
                                End If
                            Else
                                ' prüfen, ob der darstellARC gewählt wurde durch Überprüfung auf
                                If getDispRepEED(TrAct, selLine, TmpAppName, TmpTypName, TmpID, TmpTableName, TmpBlockName) Then
                                    ' A display object stores its own handle in the field read
                                    ' into TmpBlockName, and the handle of its line in
                                    ' TmpTableName, as hex text. If this check fails, no message
                                    ' is given and Nothing is returned.
                                    If selLine.Handle.ToString = TmpBlockName AndAlso TmpTypName = GetType(HMapValis_GisLine).Name Then
                                        ' sicherstellen, dass es noch eine Parzelle gibt und nicht gerade -nachdem das Item markiert war-
                                        ' dieses gelöscht wurde
                                        Dim TmpHandle As New Handle(CLng("&h" & TmpTableName))
                                        ' Passing False means a missing handle is not created. The
                                        ' resulting id is then checked for validity and erasure.
                                        Dim TmpObjID As ObjectId = AcadDoc.Database.GetObjectId(False, TmpHandle, 0)
                                        If TmpObjID.IsValid AndAlso Not TmpObjID.IsErased Then
                                            ' ok, passt
                                            Dim selBlock As Curve = TrAct.GetObject(TmpObjID, OpenMode.ForRead)
                                            Dim objData As HMapValis_DbData = HMapValis_DbData.getGisDataFromEntity(TrAct, selBlock, TmpAppName)
                                            Dim objItem As New HMapValis_GisLine(objData, selBlock.ObjectId)
                                            If objItem IsNot Nothing AndAlso objItem.isValid Then
                                                TmpRetVal = objItem
                                            Else
                                                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein gültiges Element gewählt, nicht ident zu Valis-GRAFIK")
                                            End If
                                        Else
                                            TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Gis-Element nicht vorhanden oder kein gültiges Element gewählt, Typ: Valis-GRAFIK")
                                        End If
                                    End If
                                Else
                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Kein gültiges Element gewählt, nicht ident zu Valis-GRAFIK")
                                End If
                            End If
                        Else
                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Kein gültiges Element gewählt, nicht ident zu Valis-GRAFIK")
                        End If
                    End If
                End If

            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler während Selektion/Auswertung", ex)
                TmpRetVal = Nothing

            End Try

            Return TmpRetVal

        End Function

        ''' <summary>
        ''' 'echte' Darstellung der Objekte, die direkt aus der Grafikdatenbank erstellt werden =========================
        ''' </summary>
        ''' <param name="TrAct">die akt. Transaktion</param>
        ''' <param name="DestSpace">das Zeichnungsobjekt, in das gezeichnet werden soll</param>
        ''' <param name="DwgScale">der Massstab</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function drawDispRepObj(ByRef TrAct As Transaction, ByRef DestSpace As BlockTableRecord, ByVal DwgScale As Double) As Boolean

            Dim TmpRetVal As Boolean = True

            Try
                ' Without a data table nothing is drawn, and the result is still True.
                If GisDbDataTable IsNot Nothing Then
                    ' den Linienzug zeichnen =====================================================================
                    Dim TmpDrawItem As ValisEnvironmentContent.EnvSettingsFileItem_LINIENTAB.Item = ValisEnvironmentContent.getLINIENDEF(CODE, DwgScale.ToString)
                    If TmpDrawItem Is Nothing Then
                        ' An unknown line type is reported, but the result stays True.
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Ungültiger LINIENTYP '" & CODE & "'")
                    Else
                        ' Darstellen (gleich selbst anwählen...)
                        Dim tmpCadEnts = TmpDrawItem.createCadEnt(DestSpace.Database, TrAct, Me)
                        '  die Attribute eintragen
                        '  die Layer/Attribut-Zuordnung können z.B.für Abfragen aller Typ(1)-Elemente von Grenzpunkten verwendet werden
                        '   'Layer' um Layeranwendung zu sichern
                        '   'UIDREF' als Link zur Table, erstes Zeichen 'T': Tablename, unterscheidet auch die Type-Codierung
                        '   'ID' als Link zur Table, 
                        ' ACHTUNG: die ID wird in der Datenbank als Integer geführt wird in die Darstellung als STRING! eingetragen
                        '           Vorteil: später kann bei Verknüpfungen das Objekt direkt aus der DB-Tabelle erstellt werden,
                        '                    da die gleiche Struktur hergestellt wird
                        If tmpCadEnts IsNot Nothing AndAlso tmpCadEnts.Count > 0 Then

                            ' jetzt noch die DispRepEED pflegen
                            For Each tmpObjID As ObjectId In tmpCadEnts
                                Dim newEnt As Entity = CType(TrAct.GetObject(tmpObjID, OpenMode.ForWrite), Entity)
                                ' EED-Daten zuordnen
                                saveDispRepEED(TrAct, newEnt, Me.GetType)
                                ' Sonderbehandlung, wenn neu erstellt (kein ID vorhanden)
                                If Me.ID < 0 Then
                                    If setEED_changedFlag(DestSpace.Database, TrAct, newEnt) = False Then
                                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei GIS-Zuordnung des 'changedFlag'")
                                    End If
                                End If


                            Next

                        End If

                    End If
                End If

            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Erstellung der Darstellungselemente", ex)
                TmpRetVal = False
            End Try

            Return TmpRetVal

        End Function


        ''' <summary>
        ''' Collects the display objects linked to one GIS object.
        ''' </summary>
        Public Overloads Shared Function findDispRepObjs(ByRef AcadDoc As Document, ByRef TrAct As Transaction,
                                       ByVal GisTableName As String, ByVal GisObjID As Integer,
                                       ByVal OpenMode As OpenMode) As Teigha.DatabaseServices.DBObjectCollection
            ' die zu diesem Punkt gehörenden Darstellungsobjekte finden,
            ' die Auswahl erfolgt in dem Eintrag 
            '   UID="T..., ID="..."
            ' in der Variante als Table diese Felder prüfen

            Dim TmpRetVal As New DBObjectCollection

            ' evtl. alle DispRepObjekte durchlaufen
            Dim TmpSSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByEEDAppName(AcadDoc.Editor, "ValisDispRep")
            If TmpSSet IsNot Nothing Then
                Dim TmpObjIDs() As ObjectId = TmpSSet.GetObjectIds
                For tmpNr As Integer = 0 To TmpObjIDs.Length - 1
                    Dim TmpObjID As ObjectId = TmpObjIDs(tmpNr)
                    If TmpObjID.IsValid AndAlso TmpObjID.IsErased = False Then
                        Dim tmpObj As Teigha.DatabaseServices.Entity = CType(TrAct.GetObject(TmpObjID, Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.Entity)
                        Dim DispRepAppName As String = ""
                        Dim TmpDispRepGisTab As String = ""
                        Dim tmpGisObjID As Integer
                        Dim TmpDispRepObjID As String = ""
                        Dim VersionSpecAppType As String = ""
                        If getDispRepEED(TrAct, tmpObj, DispRepAppName, TmpDispRepGisTab, tmpGisObjID, TmpDispRepObjID, VersionSpecAppType) Then
                            ' An object matches only if both the table name and the GIS ID match.
                            ' One ID can occur in several tables.
                            If GisTableName = TmpDispRepGisTab AndAlso GisObjID = tmpGisObjID Then
                                If OpenMode = Teigha.DatabaseServices.OpenMode.ForWrite Then
                                    ' Objects are opened for read and upgraded only on request.
                                    ' Returned objects stay open in the caller's transaction.
                                    tmpObj.UpgradeOpen()
                                End If
                                TmpRetVal.Add(tmpObj)
                            End If
                        End If
                    End If
                Next

            End If

            ' When nothing matches, this is an empty collection, never Nothing.
            Return TmpRetVal

        End Function
        ''' <summary>
        ''' Globale Funktion zum Pflegen der Datenbank aus den gegebenen ObjectData (DB-Daten synchronisieren)
        ''' idealerweise vor dem Aufruf des Twinschronisaions solange die Daten ident sind
        ''' </summary>
        ''' <param name="AcadDocDB"></param>
        ''' <param name="TrAct">die akt. Transaktion</param>
        ''' <param name="DbData"></param>
        ''' <param name="SegID"></param>
        ''' <param name="SegType"></param>
        ''' <param name="OutputErrMsg"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Shared Function saveObjectDataToEntities(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef DbData As HMapValis_DbData, ByVal SegID As Integer, ByVal SegType As Integer, ByVal OutputErrMsg As Boolean) As Boolean

            Dim TmpOK As Boolean = True

            Dim dicItems As Generic.Dictionary(Of Integer, HMapValis_GisLine) = getItems(AcadDocDB, TrAct)

            ' The lookup uses the cached line list from getItems. An unknown SegID leaves the
            ' result True and only reports if OutputErrMsg is set.
            If dicItems.ContainsKey(SegID) Then


                Dim GisItem As HMapValis_GisLine = dicItems(SegID)
                ' Prüfen, ob es schon ein Objekt mit der Gis-id gibt in der DB-Tabelle
                TmpOK = TmpOK And GisItem.saveObjectDataToEntity(TrAct, DbData)
            Else
                ' wenn nicht gefunden, dann Fehler melden
                If OutputErrMsg Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("In den vorhandenen Linien kann ID=" & SegID.ToString & "' nicht gefunden werden, Element aus Tabelle '" & DbData.DbDataTableName & "' nicht zuordenbar")
            End If

            Return TmpOK

        End Function

        ''' <summary>
        ''' Name der GIS-Tabelle inkl. Versions-Prefix
        ''' </summary>
        Friend Shared Function getGisTableName() As String
            ' The version prefix goes in front of "GRAFIK". For example, the prefix "X" gives
            ' "XGRAFIK".
            Return UC_ValisMain.SharedInstance.getVersionPrefix & GisTableNamePrefix
        End Function

        ''' <summary>
        ''' Class für die startup-Eingaben zur Erstellung oder Updatens = Eingabedaten speichern
        ''' </summary>
        ''' <remarks></remarks>
        Partial Public Class creationProperties

            Private pCodeLine As String = ""
            Private pLayerID As Integer = 1
            Private pCreationType As Integer = 0
            Private pPointCreation As New HMapValis_GisPoint.creationProperties

            Public Sub New()

                ' default-werte aus MySettings setzen
                pCodeLine = My.Settings.VALIS_ObjCreateLastVal_LINE_CODE
                pLayerID = My.Settings.VALIS_ObjCreateLastVal_LINE_LAYERID
                pCreationType = My.Settings.VALIS_ObjCreateLastVal_LINE_CREATIONTYPE
            End Sub


            <System.ComponentModel.Browsable(True)>
            <System.ComponentModel.DisplayName("Code")>
            <System.ComponentModel.Description("Code für die Darstellung")>
            <System.ComponentModel.Category("GisProperties")>
            <System.ComponentModel.TypeConverter(GetType(ValisEnvironmentContent.EnvSettingsFileItem_LINIENTAB.LinienTypenStrListConverter))>
            Public Property CodeLine As String
                Get
                    Return pCodeLine
                End Get
                Set(value As String)
                    pCodeLine = value

                    ' MySettings speichern
                    My.Settings.VALIS_ObjCreateLastVal_LINE_CODE = value
                    ' Every change is saved straight away, so each edit in the grid persists even
                    ' if the dialog is cancelled later.
                    My.Settings.Save()
                End Set
            End Property

            <System.ComponentModel.Browsable(True)>
            <System.ComponentModel.DisplayName("Layer")>
            <System.ComponentModel.Description("Layername")>
            <System.ComponentModel.Category("GisProperties")>
            <System.ComponentModel.TypeConverter(GetType(ValisEnvironmentContent.EnvSettingsFileItem_LAYERTAB.LayerTabListConverter))>
            Public Property LayerID As Integer
                Get
                    Return pLayerID
                End Get
                Set(value As Integer)
                    pLayerID = value

                    ' MySettings speichern
                    My.Settings.VALIS_ObjCreateLastVal_LINE_LAYERID = value
                    ' The same applies here: the layer value is saved at once.
                    My.Settings.Save()
                End Set
            End Property

            <System.ComponentModel.Browsable(True)>
            <System.ComponentModel.DisplayName("Erstellung Linienzüge")>
            <System.ComponentModel.Description("Linienzüge aus bestehenden Objekten erstellen oder neue Liniezüge erstellen")>
            <System.ComponentModel.Category("GisProperties")>
            <System.ComponentModel.TypeConverter(GetType(CreationTypeStringConverter))>
            Public Property CreationType As Integer
                Get
                    Return pCreationType
                End Get
                Set(value As Integer)
                    pCreationType = value

                    ' MySettings speichern
                    My.Settings.VALIS_ObjCreateLastVal_LINE_CREATIONTYPE = value
                    ' The same applies here: the creation type is saved at once.
                    My.Settings.Save()
                End Set
            End Property


        End Class
    End Class

End Class
