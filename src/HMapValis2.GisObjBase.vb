' Links GIS database records to drawing entities through extended entity data (XData). An
' HMapValis_GisObjBase pairs one HMapValis_DbData record with the ObjectId of the entity that
' represents it. The save methods stamp that entity, display-representation entities and change
' markers with XData under registered application names, and the matching Shared readers decode
' the same value positions. The lookup methods go the other way: they collect entities from a
' given id list or by application name, read the stamped values back, and rebuild point, line or
' label objects from them. Every method works inside a Transaction that the caller owns and must
' commit.
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOGisConn
Imports TORTERIO.TORTERIODkmTools
Imports TORTERIO.HMap.HMapValis2
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput


Partial Public Class HMapValis2

#Region "HMapValis_GisObjBase"

    ''' <summary>
    ''' GISBase-Basiselementklasse, enthält die Liste der Attribute des GIS-Objektes
    ''' </summary>
    Partial Public Class HMapValis_GisObjBase

        ''' <summary>
        ''' Record that this object wraps. Every table-name, row and ID accessor reads through it,
        ''' so those accessors throw a null reference while it is Nothing.
        ''' </summary>
        Private pGisDbData As HMapValis_DbData = Nothing
        ''' <summary>
        ''' Entity-ID
        ''' </summary>
        Private pObjID As ObjectId = ObjectId.Null

        ''' <summary>
        ''' neue Instanz der Klasse
        ''' </summary>
        Public Sub New(ByRef GisDbData As HMapValis_DbData)
            ' There is no null check here, so a Nothing record is accepted and only fails later
            ' when a property reads through it.
            pGisDbData = GisDbData
        End Sub
        Public Sub New(ByRef GisDbData As HMapValis_DbData, ByVal ObjID As ObjectId)
            ' Chains to the one-argument constructor, so the record is set before the entity id.
            Me.New(GisDbData)
            pObjID = ObjID
        End Sub

        Public ReadOnly Property GisDbData As HMapValis_DbData
            Get
                Return pGisDbData
            End Get
        End Property
        Public ReadOnly Property GisDbDataRow As DataRow
            Get
                Return pGisDbData.DbDataRow
            End Get
        End Property
        Public ReadOnly Property GisDbDataTable As DataTable
            Get
                Return pGisDbData.DbDataTable
            End Get
        End Property
        ''' <summary>
        ''' Name der Datenbanktabelle in der Datenbank
        ''' </summary>
        Public ReadOnly Property GisDbTableName As String
            Get
                Return pGisDbData.DbDataTableName
            End Get
        End Property

        ''' <summary>
        ''' checks, if Datarow and ObjID were set correctly (not null)
        ''' </summary>
        Public ReadOnly Property isValid As Boolean
            Get
                ' Returns False for a missing row or a Null id. It throws instead of returning
                ' False when no record was given at all, because GisDbDataRow reads through
                ' pGisDbData.
                Return Me.GisDbDataRow IsNot Nothing AndAlso Me.pObjID.IsValid
            End Get
        End Property

        ''' <summary>
        ''' GIS-DB-ID
        ''' </summary>
        Public ReadOnly Property ID As Integer
            Get
                ' Reads the ID column of the row and converts it. A missing row, DBNull or a
                ' non-numeric value throws, so the XData writers, which all call this, need a row
                ' with a filled ID.
                Return Convert.ToInt32(Me.GisDbDataRow.Item("ID"))
            End Get
        End Property
        ''' <summary>
        ''' Entity-ID
        ''' </summary>
        Public Property ObjID As ObjectId
            Get
                Return pObjID
            End Get
            Set(value As ObjectId)
                ' Setting the id does not touch any XData. saveDispRepEED and
                ' saveObjectDataToEntity read it through Me.ObjID only when they run.
                pObjID = value
            End Set
        End Property

        ''' <summary>
        ''' Setzt neue Datenbankdaten
        ''' </summary>
        Friend Function setNewDbData(ByRef NewDbData As HMapValis_DbData) As Boolean
            ' Only the record is replaced. ObjID and any XData already on the entity keep the old
            ' table name and ID until the save methods run again.
            pGisDbData = NewDbData
            Return Nothing
        End Function

        ''' <summary>
        ''' Speichert Grunddaten zu Gis-Objekten an die Entity. Der Entitäten-Typ wird abgelegt und die GIS-Datenbank-ID, sowie als Verknüpfung die ObjektID im Acad-Zeichnungscontext
        ''' </summary>
        Friend Function saveGisBaseEED(ByRef TrAct As Transaction, ByRef DestEnt As Entity, ByVal ClassType As Type) As Boolean
            ' Both registration branches end with RetBool True, so the two XData writes below run
            ' unless an exception is thrown. On an exception the error is logged and False is
            ' returned, while names already registered stay in the transaction.
            Dim RetBool As Boolean = False

            Try
                ' The table is opened for read first and upgraded only when a name has to be
                ' added. An application name must be registered in this table before XData under
                ' it can be attached to an entity.
                Dim rAppTabl As RegAppTable = TrAct.GetObject(DestEnt.Database.RegAppTableId, OpenMode.ForRead, False)

                If Not rAppTabl.Has("ValisGisBaseData") Then
                    rAppTabl.UpgradeOpen()
                    Dim newrec As New RegAppTableRecord
                    newrec.Name = "ValisGisBaseData"
                    rAppTabl.Add(newrec)
                    TrAct.TransactionManager.AddNewlyCreatedDBObject(newrec, True)
                    RetBool = True
                Else
                    RetBool = True
                End If
                ' This is the second, table-specific application name, for example
                ' ValisGisBaseData_Strassen for table Strassen. findGisObjectsByTable and
                ' findGisObj select entities by exactly this name. The write check avoids a second
                ' upgrade when the first block has already opened the table for write.
                If Not rAppTabl.Has("ValisGisBaseData_" & Me.GisDbTableName) Then
                    If Not rAppTabl.IsWriteEnabled Then rAppTabl.UpgradeOpen()
                    Dim newrec As New RegAppTableRecord
                    newrec.Name = "ValisGisBaseData_" & Me.GisDbTableName
                    rAppTabl.Add(newrec)
                    TrAct.TransactionManager.AddNewlyCreatedDBObject(newrec, True)
                    RetBool = True
                Else
                    RetBool = True
                End If

                If RetBool = True Then
                    'EED-Daten auf das Element schreiben
                    Dim EED_rb As ResultBuffer = Nothing
                    EED_rb = New ResultBuffer
                    ' getGisBaseEED reads this layout back by position: index 0 is the application
                    ' name, 1 the class name, 2 the table name, 3 the ID and 4 the handle. For a
                    ' line with ID 42 on an entity with handle 2A3F, the buffer holds
                    ' "HMapValis_GisLine", the table name, 42 and "2A3F".
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "ValisGisBaseData"))
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, ClassType.Name)) 'Klassentyp
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, Me.GisDbTableName)) 'Gis-Database-Table
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataInteger32, Me.ID)) 'Gis-BaseID
                    ' The handle is stored as its hex string. The readers compare it with the
                    ' entity's current handle to tell the original from a copy, because a copy
                    ' carries the same XData under a new handle.
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, DestEnt.Handle.ToString)) 'Handle-ID der Element-Entity
                    If Not DestEnt.IsWriteEnabled Then DestEnt.UpgradeOpen()
                    DestEnt.XData = EED_rb
                End If
                If RetBool = True Then
                    'EED-Daten auf das Element schreiben
                    Dim EED_rb As ResultBuffer = Nothing
                    EED_rb = New ResultBuffer
                    ' These are the same five values under the table-specific name. XData is
                    ' replaced per application name, so this assignment leaves the data written
                    ' under the general name just above in place.
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "ValisGisBaseData_" & Me.GisDbTableName))
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, ClassType.Name)) 'Klassentyp
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, Me.GisDbTableName)) 'Gis-Database-Table
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataInteger32, Me.ID)) 'Gis-BaseID
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, DestEnt.Handle.ToString)) 'Handle-ID der Element-Entity
                    If Not DestEnt.IsWriteEnabled Then DestEnt.UpgradeOpen()
                    DestEnt.XData = EED_rb
                End If

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler bei Zuweisung der Gis-Base-EED-Daten an Gis-Basiselement", ex)
                RetBool = False
            End Try

            Return RetBool
        End Function
        ''' <summary>
        ''' liest die Gis-Basisdaten aus den EED-Daten aus.
        ''' </summary>
        Friend Shared Function getGisBaseEED(ByRef TrAct As Transaction, ByRef Ent As Entity, ByRef RetClassTypeName As String, ByRef RetTableName As String, ByRef RetID As Integer, ByRef RetHandleHexStr As String) As Boolean
            Dim RetBool As Boolean = False

            ' Reads only the general application name. The ByRef outputs keep the caller's values
            ' when it is absent, which is why callers preset them, for example ID -1. The indexes
            ' assume the layout from saveGisBaseEED, and a shorter buffer throws
            ' IndexOutOfRangeException, which is not caught here.
            Dim EED_RB As ResultBuffer = Ent.GetXDataForApplication("ValisGisBaseData")
            If EED_RB IsNot Nothing Then
                Dim eed_arr() As TypedValue = EED_RB.AsArray()
                RetClassTypeName = eed_arr(1).Value.ToString 'Klassentypname
                RetTableName = eed_arr(2).Value.ToString 'Name der Gis-DB-Tabelle
                RetID = CInt(eed_arr(3).Value) 'Gis-Base-ID
                RetHandleHexStr = eed_arr(4).Value.ToString 'Handle-ID des Elementes
                RetBool = True
            End If

            Return RetBool
        End Function
        ''' <summary>
        ''' löscht EED-Inhalt für eine spezielle EED-Anwendung, bei Bedarf
        ''' </summary>
        Friend Shared Function clearGisBaseEED(ByRef TrAct As Transaction, ByRef DestEnt As Entity) As Boolean
            Dim RetBool As Boolean = True
            ' Assigning a buffer that holds only the application name removes that application's
            ' data and leaves other applications' data in place. Entities without any XData are
            ' not touched. No upgrade is done, so DestEnt must already be open for write.
            If DestEnt.XData IsNot Nothing Then DestEnt.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, "ValisGisBaseData"))
            Return RetBool
        End Function

        ''' <summary>
        ''' Stamps a display-representation entity with a six-value layout that points back to the
        ''' GIS object: class name, table, ID, the handle of this object's own entity and the handle
        ''' of DestEnt itself. getDispRepEED reads this layout back. The application name is
        ''' registered first, as in saveGisBaseEED.
        ''' </summary>
        Friend Function saveDispRepEED(ByRef TrAct As Transaction, ByRef DestEnt As Entity, ByVal ClassType As Type) As Boolean
            Dim RetBool As Boolean = False

            Try
                Dim rAppTabl As RegAppTable = TrAct.GetObject(DestEnt.Database.RegAppTableId, OpenMode.ForRead, False)

                If Not rAppTabl.Has("ValisDispRep") Then
                    rAppTabl.UpgradeOpen()
                    Dim newrec As New RegAppTableRecord
                    newrec.Name = "ValisDispRep"
                    rAppTabl.Add(newrec)
                    TrAct.TransactionManager.AddNewlyCreatedDBObject(newrec, True)
                    RetBool = True
                Else
                    RetBool = True
                End If
                If RetBool = True Then
                    'EED-Daten auf das Element schreiben
                    Dim EED_rb As ResultBuffer = Nothing
                    EED_rb = New ResultBuffer
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "ValisDispRep"))
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, ClassType.Name)) 'Klassentyp
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, Me.GisDbTableName)) 'Gis-Database-Table
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataInteger32, Me.ID)) 'Gis-BaseID
                    ' ObjID must point at the base entity before this call, otherwise the
                    ' back-link stored here does not lead to it.
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, Me.ObjID.Handle.ToString)) 'Handle-ID der Gis-Basiselement-Entity
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, DestEnt.Handle.ToString)) 'Handle-ID der Element-Entity
                    If Not DestEnt.IsWriteEnabled Then DestEnt.UpgradeOpen()
                    DestEnt.XData = EED_rb
                End If

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler bei Zuweisung der Disp-Rep-EED-Daten an Gis-Basiselement", ex)
                RetBool = False
            End Try

            Return RetBool
        End Function
        ''' <summary>
        ''' liest EED-Daten zur Disp-Rep aus
        ''' </summary>
        Friend Shared Function getDispRepEED(ByRef TrAct As Transaction, ByRef Ent As Entity, ByRef RetClassTypeName As String, ByRef RetGisTableName As String, ByRef RetGisID As Integer, ByRef RetHandleHexStrGisBaseEnt As String, ByRef RetHandleHexStrDispRepEnt As String) As Boolean
            Dim RetBool As Boolean = False

            ' Reads by position like getGisBaseEED, with one extra slot. Index 4 is the base
            ' entity handle and index 5 the display entity's own handle, both as hex strings.
            Dim EED_RB As ResultBuffer = Ent.GetXDataForApplication("ValisDispRep")
            If EED_RB IsNot Nothing Then
                Dim eed_arr() As TypedValue = EED_RB.AsArray()
                RetClassTypeName = eed_arr(1).Value.ToString 'Klassentypname
                RetGisTableName = eed_arr(2).Value.ToString 'Gis-DB Tabelle
                RetGisID = CInt(eed_arr(3).Value) 'ID
                RetHandleHexStrGisBaseEnt = eed_arr(4).Value.ToString 'Handle-Gis-Base
                RetHandleHexStrDispRepEnt = eed_arr(5).Value.ToString 'Handle-Disprep-Object

                RetBool = True
            End If

            Return RetBool
        End Function

        ''' <summary>
        ''' Markiert ein Element als geändert
        ''' </summary>
        Friend Function setEED_changedFlag(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef DestEnt As Entity) As Boolean
            ' Unlike the save methods, this opens the registry table for write at once, and
            ' DestEnt is not upgraded, so the caller must pass it open for write. RetBool is reset
            ' to False just before the write. An exception while writing therefore returns False,
            ' whereas one during registration leaves the initial True.
            Dim RetBool As Boolean = True
            Try
                Dim rAppTabl As RegAppTable = TrAct.GetObject(AcadDocDB.RegAppTableId, OpenMode.ForWrite, False)
                If Not rAppTabl.Has("ValisGisBaseChangedFlag") Then
                    Dim newrec As New RegAppTableRecord
                    newrec.Name = "ValisGisBaseChangedFlag"
                    rAppTabl.Add(newrec)
                    TrAct.TransactionManager.AddNewlyCreatedDBObject(newrec, True)
                    RetBool = True
                Else
                    RetBool = True
                End If

                If RetBool = True Then
                    RetBool = False
                    'EED-Daten auf das Element schreiben
                    Dim EED_rb As New ResultBuffer
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "ValisGisBaseChangedFlag"))
                    ' A single string value marks the entity. setEED_changedFlag_CLEAR writes the
                    ' same application name without it.
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, "modified")) 'Flag-Wert
                    DestEnt.XData = EED_rb
                    RetBool = True
                End If

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Error setting changed flag", ex)
            End Try

            Return RetBool
        End Function
        ''' <summary>
        ''' löscht geändertes Flag
        ''' </summary>
        Friend Function setEED_changedFlag_CLEAR(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef DestEnt As Entity) As Boolean
            Dim RetBool As Boolean = True
            Try
                ' The name is registered exactly as when setting the flag, so clearing also works
                ' on a drawing where the flag was never set.
                Dim rAppTabl As RegAppTable = TrAct.GetObject(AcadDocDB.RegAppTableId, OpenMode.ForWrite, False)
                If Not rAppTabl.Has("ValisGisBaseChangedFlag") Then
                    Dim newrec As New RegAppTableRecord
                    newrec.Name = "ValisGisBaseChangedFlag"
                    rAppTabl.Add(newrec)
                    TrAct.TransactionManager.AddNewlyCreatedDBObject(newrec, True)
                    RetBool = True
                Else
                    RetBool = True
                End If

                If RetBool = True Then
                    RetBool = False
                    'EED-Daten auf das Element schreiben
                    Dim EED_rb As New ResultBuffer
                    EED_rb.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, "ValisGisBaseChangedFlag"))
                    ' A buffer holding only the application name removes the changed marker from
                    ' the entity rather than storing an empty one. The entity's other XData stay.
                    DestEnt.XData = EED_rb
                    RetBool = True
                End If

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Error setting changed flag", ex)
            End Try

            Return RetBool
        End Function


        Friend Function saveGisDataToEntity(ByRef TrAct As Transaction, ByRef Ent As Entity) As Boolean
            ' Delegates to the record, so the data land on whatever entity is passed, not
            ' necessarily the one ObjID points at.
            Return GisDbData.saveDataToEntity(TrAct, Ent)
        End Function
        ''' <summary>
        ''' Writes a given record, which can differ from this object's own, onto the entity at
        ''' ObjID, opened for write in the caller's transaction. If GetObject or the write throws,
        ''' the error is logged and False is returned.
        ''' </summary>
        Friend Function saveObjectDataToEntity(ByRef TrAct As Transaction, ByRef DbData As HMapValis_DbData) As Boolean
            Dim Ent As Entity
            Dim RetBool As Boolean = True
            Try
                Ent = TrAct.GetObject(Me.ObjID, OpenMode.ForWrite)
                RetBool = DbData.saveDataToEntity(TrAct, Ent)
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler beim Speichern von Objektdaten an Element", ex)
                RetBool = False
            End Try
            Return RetBool
        End Function
        Friend Function getObjectDataFromEntity(ByRef TrAct As Transaction) As Dictionary(Of String, HMapValis_DbData)
            ' Delegates the whole read to HMapValis_DbData, passing this object as the source.
            Return HMapValis_DbData.getObjectDataFromEntity(TrAct, Me)
        End Function
        ''' <summary>
        ''' Rebuilds GIS objects from any id list, for example a user selection, and keeps the order
        ''' of ObjIDs. Entities without base data are skipped silently and copies are reported and
        ''' skipped. For the rest, the class name picks which table the record is read from.
        ''' </summary>
        Friend Shared Function getValisObjectDataRecordsFromGeometry(ByRef TrAct As Transaction, ByRef ObjIDs() As ObjectId) As List(Of HMapValis_GisObjBase)
            Dim val_base_objs As New List(Of HMapValis_GisObjBase)
            For Each objid As ObjectId In ObjIDs
                Dim sourceEnt As Entity = TrAct.GetObject(objid, OpenMode.ForRead)
                Dim eed_ClassType As String = ""
                Dim eed_TableName As String = ""
                Dim eed_ID As Integer = -1
                Dim eed_HandleIDStr As String = ""
                If HMapValis_GisObjBase.getGisBaseEED(TrAct, sourceEnt, eed_ClassType, eed_TableName, eed_ID, eed_HandleIDStr) Then
                    ' A copied entity keeps its source's XData, including the stored handle, but
                    ' gets a new handle of its own. Only the entity that was actually stamped
                    ' passes this test.
                    If sourceEnt.Handle.ToString = eed_HandleIDStr Then 'stimmen mit dem Ziel überein
                        'erneut auslesen der kopierten Daten
                        Select Case eed_ClassType
                            Case GetType(HMapValis_GisPoint).Name
                                Dim dbData As HMapValis_DbData = HMapValis_DbData.getGisDataFromEntity(TrAct, sourceEnt, HMapValis_GisPoint.getGisTableName)
                                Dim valObjClass As HMapValis_GisPoint = New HMapValis_GisPoint(dbData, objid)
                                If valObjClass IsNot Nothing Then val_base_objs.Add(valObjClass)
                            Case GetType(ValisDoc.ValisPunkt).Name
                                ' Derselbe GIS-Punkt, wie ihn die Abfrage zeichnet: am Element hängt das ValisPunkt-Objekt
                                ' statt der Zeile, die Zeile kommt daher aus der Punktliste (nur Punkte aus der Datenbank).
                                Dim pntRow As DataRow = ValisApp.getValisDocCurrent(False).getValisPunktList.addRowsFromIDs(eed_ID.ToString).Rows.Find(eed_ID)
                                ' Find returns Nothing when the point list has no row with that
                                ' key, and the entity is then skipped without a message. Otherwise
                                ' it becomes a plain HMapValis_GisPoint, indistinguishable for the
                                ' caller from a stamped GIS point.
                                If pntRow IsNot Nothing Then val_base_objs.Add(New HMapValis_GisPoint(New HMapValis_DbData(pntRow), objid))
                            Case GetType(HMapValis_GisLine).Name
                                Dim dbData As HMapValis_DbData = HMapValis_DbData.getGisDataFromEntity(TrAct, sourceEnt, HMapValis_GisLine.getGisTableName)
                                Dim valObjClass As HMapValis_GisLine = New HMapValis_GisLine(dbData, objid)
                                If valObjClass IsNot Nothing Then val_base_objs.Add(valObjClass)
                            Case GetType(HMapValis_GisBeschriftung).Name
                                Dim dbData As HMapValis_DbData = HMapValis_DbData.getGisDataFromEntity(TrAct, sourceEnt, HMapValis_GisBeschriftung.getGisTableName)
                                Dim valObjClass As HMapValis_GisBeschriftung = New HMapValis_GisBeschriftung(dbData, objid)
                                If valObjClass IsNot Nothing Then val_base_objs.Add(valObjClass)

                            Case Else
                                ' Unsupported class names are reported and left out, so the
                                ' returned list can be shorter than ObjIDs without an exception.
                                TORTERIOMessaging.MessageAdd2("Aktuell nicht unterstützter Datentyp, Typ: " & eed_ClassType)
                        End Select

                    Else 'stimmt nicht überein (Kopiertes Objekt)
                        TORTERIOMessaging.MessageAdd2("Kopiertes Element, stimmt nicht mit internen Daten zusammen, Typ: " & eed_ClassType)
                    End If

                End If
            Next

            Return val_base_objs
        End Function


        ''' <summary>
        ''' Overridable. This base version draws nothing, reports a message and returns Nothing,
        ''' which is False for a Boolean.
        ''' </summary>
        Public Overridable Function drawDispRepObj(ByRef TrAct As Transaction, ByRef DestSpace As BlockTableRecord, DwgScale As Double) As Boolean
            TORTERIOMessaging.MessageAdd2("Funktion nicht ausführbar in seiner Klasse")
            Return Nothing
        End Function


        ''' <summary>
        ''' Collects the original entities of one table, keyed by record ID. Selection uses the
        ''' table-specific application name, while the values are read from the general one. Erased
        ''' ids and copies are skipped without a message.
        ''' </summary>
        Public Shared Function findGisObjectsByTable(ByRef AcadDoc As Document, ByRef TrAct As Transaction, GisTableName As String) As Dictionary(Of Integer, HMapValis_GisObjBase)
            Dim foundObjs_byGisTableName As New Dictionary(Of Integer, HMapValis_GisObjBase) 'enthält die gefundenen GIS-Objekte der Tabelle je GIS-DB-ID
            Dim gis_slct_sset As SelectionSet
            ' A Nothing result from the selection helper yields an empty dictionary.
            gis_slct_sset = TORTERIOAcTools.getSelectionSet_ByEEDAppName(AcadDoc.Editor, "ValisGisBaseData_" & GisTableName)

            If gis_slct_sset IsNot Nothing Then
                For Each objID As ObjectId In gis_slct_sset.GetObjectIds()
                    If objID.IsValid AndAlso Not objID.IsErased Then
                        Dim sourceEnt As Entity = TrAct.GetObject(objID, OpenMode.ForRead)
                        Dim eed_ClassType As String = ""
                        Dim eed_TableName As String = ""
                        Dim eed_ID As Integer = -1
                        Dim eed_HandleIDStr As String = ""
                        If HMapValis_GisObjBase.getGisBaseEED(TrAct, sourceEnt, eed_ClassType, eed_TableName, eed_ID, eed_HandleIDStr) Then
                            If sourceEnt.Handle.ToString = eed_HandleIDStr Then 'stimmen mit dem Ziel überein
                                Dim dbData As HMapValis_DbData
                                If eed_ClassType = GetType(ValisDoc.ValisPunkt).Name Then
                                    ' A point as the query draws it: its row comes from the point list, as above.
                                    Dim pntRow As DataRow = ValisApp.getValisDocCurrent(False).getValisPunktList.addRowsFromIDs(eed_ID.ToString).Rows.Find(eed_ID)
                                    If pntRow Is Nothing Then Continue For
                                    dbData = New HMapValis_DbData(pntRow)
                                    ' Renamed so the Select below treats the point as an
                                    ' HMapValis_GisPoint. Its key is the DbID of the row taken
                                    ' from the point list.
                                    eed_ClassType = GetType(HMapValis_GisPoint).Name
                                Else
                                    ' Other entities read their record with the table name passed
                                    ' in, not with the one stored in the XData.
                                    dbData = HMapValis_DbData.getGisDataFromEntity(TrAct, sourceEnt, GisTableName)
                                End If

                                ' On a duplicate ID the first entity in the selection set wins,
                                ' and later ones are dropped silently. For example, of two
                                ' originals both stamped with ID 42, only the first is kept.
                                If Not foundObjs_byGisTableName.ContainsKey(dbData.DbID) Then
                                    ' Only point and line classes are accepted here. Other class
                                    ' names, labels included, are reported and left out.
                                    Select Case eed_ClassType
                                        Case GetType(HMapValis_GisPoint).Name
                                            Dim valObjClass As HMapValis_GisPoint = New HMapValis_GisPoint(dbData, objID)
                                            If valObjClass IsNot Nothing Then foundObjs_byGisTableName.Add(dbData.DbID, valObjClass)
                                        Case GetType(HMapValis_GisLine).Name
                                            Dim valObjClass As HMapValis_GisLine = New HMapValis_GisLine(dbData, objID)
                                            If valObjClass IsNot Nothing Then foundObjs_byGisTableName.Add(dbData.DbID, valObjClass)
                                        Case Else
                                            TORTERIOMessaging.MessageAdd2("Aktuell nicht unterstützter Datentyp, Typ: " & eed_ClassType)
                                    End Select
                                Else
                                    'Fehler: gleiche ID im bereits vorhandenen Dictionary
                                End If
                            Else  'stimmt nicht überein (Kopiertes Objekt)
                            End If
                        End If
                    End If
                Next
            End If

            Return foundObjs_byGisTableName
        End Function
        ''' <summary>
        ''' Returns the first entity in the selection set whose base data carry GisObjID, or
        ''' Nothing. Matching is by ID alone, with no handle comparison, so a copied entity can be
        ''' returned if it comes first. The record is read with the table name stored in the XData.
        ''' </summary>
        Public Shared Function findGisObj(ByRef AcadDoc As Document, ByRef TrAct As Transaction, GisTableName As String, GisObjID As Integer) As HMapValis_GisObjBase
            Dim foundObj As HMapValis_GisObjBase = Nothing 'enthält das gefundene GIS-Objekt
            Dim gis_slct_sset As SelectionSet
            gis_slct_sset = TORTERIOAcTools.getSelectionSet_ByEEDAppName(AcadDoc.Editor, "ValisGisBaseData_" & GisTableName)

            If gis_slct_sset IsNot Nothing Then
                For Each objID As ObjectId In gis_slct_sset.GetObjectIds()
                    If objID.IsValid AndAlso Not objID.IsErased Then
                        Dim sourceEnt As Entity = TrAct.GetObject(objID, OpenMode.ForRead)
                        Dim eed_ClassType As String = ""
                        Dim eed_TableName As String = ""
                        Dim eed_ID As Integer = -1
                        Dim eed_HandleIDStr As String = ""
                        If HMapValis_GisObjBase.getGisBaseEED(TrAct, sourceEnt, eed_ClassType, eed_TableName, eed_ID, eed_HandleIDStr) Then
                            If GisObjID = eed_ID Then 'stimmen mit dem Ziel überein
                                Dim dbData As HMapValis_DbData = HMapValis_DbData.getGisDataFromEntity(TrAct, sourceEnt, eed_TableName)
                                Select Case eed_ClassType
                                    Case GetType(HMapValis_GisPoint).Name
                                        Dim valObjClass As HMapValis_GisPoint = New HMapValis_GisPoint(dbData, objID)
                                        If valObjClass IsNot Nothing Then foundObj = valObjClass
                                    Case GetType(HMapValis_GisLine).Name
                                        Dim valObjClass As HMapValis_GisLine = New HMapValis_GisLine(dbData, objID)
                                        If valObjClass IsNot Nothing Then foundObj = valObjClass
                                    Case GetType(HMapValis_GisBeschriftung).Name
                                        Dim valObjClass As HMapValis_GisBeschriftung = New HMapValis_GisBeschriftung(dbData, objID)
                                        If valObjClass IsNot Nothing Then foundObj = valObjClass
                                    Case Else
                                        TORTERIOMessaging.MessageAdd2("Aktuell nicht unterstützter Datentyp, Typ: " & eed_ClassType)
                                End Select
                            End If
                        End If

                        ' Stops the scan once an object has been built. A matching entity with an
                        ' unsupported class leaves foundObj Nothing, so the scan continues.
                        If foundObj IsNot Nothing Then Exit For
                    End If
                Next
            End If

            Return foundObj
        End Function

    End Class

#End Region

End Class
