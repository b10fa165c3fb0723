' Links drawing entities to rows of GIS tables and back. Entities are collected by their extended
' entity data under the application name "ValisDispRep_" plus a table name, and getGisBaseEED
' reads their stored table, ID and control handle. A point or line object is built from an
' entity's data when that control handle equals the entity's own handle. For points, a shared
' cache keyed by ID is refilled whenever the drawing file name or ValisCommandID changes, and
' addPntItem goes through that cache. updateGisObj erases and redraws a point from a new data row,
' updateDatabaseRow writes changed columns back to the Oracle table by ID, newGisDbRow prepares
' rows with negative IDs for objects not yet stored, and selectItemInModelspace resolves a picked
' block to a point object.
Imports Teigha.DatabaseServices
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Teigha.Runtime
Imports System.Runtime.InteropServices
Imports Teigha.Colors
Imports Teigha.Geometry
Imports TORTERIOTools = TORTERIO.TORTERIOTools
Imports TORTERIOAcConn = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIOAcTools = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIOAcMaster = TORTERIO.TORTERIOAcadConn.TORTERIOAcMaster
Imports GeoTools = TORTERIO.TORTERIOGisConn.TORTERIOGisGeoDB_oo
Imports ClipperDLL = HMapDGM._Classes.ClipperDLL
Imports TORTERIOStrConv = TORTERIO.TORTERIOTools.TORTERIOStrConv
Imports System.Math


Partial Public Class HMapValis2
    Partial Public Class HMapValis_GisObjBase

        ''' <summary>
        ''' Scans every entity registered under "ValisDispRep_" &amp; TableName and returns a new
        ''' point or line object for the one whose stored ID equals ID and whose stored control
        ''' handle is its own handle. The loop does not stop at a hit, so if several entities match,
        ''' the last one wins. Nothing comes back when none matches or the stored type is
        ''' unsupported.
        ''' </summary>
        Public Shared Function findDispRepObject(ByRef AcadDoc As Document, ByRef TrAct As Transaction, TableName As String, ID As Integer) As HMapValis_GisObjBase
            'sucht Datensatz, wenn vorhanden, Instanz erzeugen und zurückliefern, sonst Nothing
            Dim AcResItems As SelectionSet = Nothing

            findDispRepObject = Nothing
            ' A Nothing selection set means no entity carries this application name; the function
            ' then returns the Nothing set above.
            AcResItems = TORTERIOAcTools.getSelectionSet_ByEEDAppName(AcadDoc.Editor, "ValisDispRep_" & TableName, False, "")
            If AcResItems Is Nothing Then Exit Function


            For Each Acres_Obj As ObjectId In AcResItems.GetObjectIds
                '09.11.21: bei neuen/geänderten Punkten einer Verlängerung kam es zu einem Fehler im Editor beim Abfragen des Ziels:
                '09.11.21: EP6072: Element nicht gefunden in Datei ... Entities.xml
                If Acres_Obj.IsValid AndAlso Not Acres_Obj.IsErased Then
                    Dim tmpPntRef As Entity = TrAct.GetObject(Acres_Obj, OpenMode.ForRead)
                    Dim tmpTableName As String = ""
                    Dim tmpGisTableName As String = ""
                    Dim tmpID As Integer = -1
                    Dim tmp_ID_Ctrl As String = ""

                    ' getGisBaseEED fills the four locals from the entity's extended data and
                    ' returns False when they cannot be read; such entities are skipped.
                    If getGisBaseEED(TrAct, tmpPntRef, tmpTableName, tmpGisTableName, tmpID, tmp_ID_Ctrl) Then
                        Dim tmpHandle As String = tmpPntRef.Handle.ToString

                        '***************************************
                        If tmpHandle = tmp_ID_Ctrl AndAlso tmpID = ID Then
                            ' This runs only when the stored control handle equals the entity's
                            ' own handle and the stored ID equals ID, so an entity copied from
                            ' another one, which keeps the source's data but gets a new handle, is
                            ' not taken.
                            Dim tmpDbData As HMapValis_DbData = HMapValis_DbData.getGisDataFromEntity(TrAct, tmpPntRef, TableName)
                            ' The branch is chosen by the class name stored in the data, e.g.
                            ' "HMapValis_GisPoint" builds a point; any other name is only reported
                            ' and leaves the result unchanged.
                            Select Case tmpTableName
                                Case GetType(HMapValis_GisPoint).Name
                                    findDispRepObject = New HMapValis_GisPoint(tmpDbData, Acres_Obj)
                                Case GetType(HMapValis_GisLine).Name
                                    findDispRepObject = New HMapValis_GisLine(tmpDbData, Acres_Obj)
                                Case Else
                                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Aktuell nicht unterstützter Datentyp, Typ: " & tmpTableName)
                            End Select

                        Else
                            'Fehler
                        End If
                        '***************************************
                    Else
                        'Fehler
                    End If

                Else
                End If
            Next

            Return findDispRepObject

        End Function


        ''' <summary>
        ''' Same scan as findDispRepObject, but for all IDs of one table: every entity whose stored
        ''' control handle is its own handle becomes a point or line object, keyed by the DbID of
        ''' the data read from it.
        ''' </summary>
        Public Shared Function findDispRepObjectsByTable(ByRef AcadDoc As Document, ByRef TrAct As Transaction,
                                                         GisTableName As String) As Dictionary(Of Integer, HMapValis_GisObjBase)

            Dim rslt As New Dictionary(Of Integer, HMapValis_GisObjBase)

            Dim AcResItems As SelectionSet = Nothing


            AcResItems = TORTERIOAcTools.getSelectionSet_ByEEDAppName(
                                        AcadDoc.Editor, "ValisDispRep_" & GisTableName, False, "")
            ' No entity with this application name gives an empty dictionary, not Nothing, so
            ' callers can iterate the result without a check.
            If AcResItems Is Nothing Then Return rslt

            For Each Acres_Obj As ObjectId In AcResItems.GetObjectIds
                If Acres_Obj.IsValid AndAlso Not Acres_Obj.IsErased Then
                    Dim tmpItem As Entity = TrAct.GetObject(Acres_Obj, OpenMode.ForRead)
                    Dim tmpTableName As String = ""
                    Dim tmpGisTableName As String = ""
                    Dim tmpID As Integer = -1
                    Dim tmp_ID_Ctrl As String = ""

                    If getGisBaseEED(TrAct, tmpItem, tmpTableName, tmpGisTableName, tmpID, tmp_ID_Ctrl) Then
                        Dim tmpHandle As String = tmpItem.Handle.ToString
                        If tmpHandle = tmp_ID_Ctrl Then
                            ' Data are read with GisTableName from the argument, not with the
                            ' table name stored in the entity.
                            Dim tmpDbData As HMapValis_DbData = HMapValis_DbData.getGisDataFromEntity(TrAct, tmpItem, GisTableName)
                            Select Case tmpTableName
                                Case GetType(HMapValis_GisPoint).Name
                                    Dim tmpGisItem As New HMapValis_GisPoint(tmpDbData, Acres_Obj)
                                    ' Dictionary.Add raises an exception if two entities yield the
                                    ' same DbID; nothing in this function catches it, so it
                                    ' reaches the caller.
                                    If tmpGisItem IsNot Nothing Then rslt.Add(tmpDbData.DbID, tmpGisItem)
                                Case GetType(HMapValis_GisLine).Name
                                    Dim tmpGisItem As New HMapValis_GisLine(tmpDbData, Acres_Obj)
                                    If tmpGisItem IsNot Nothing Then rslt.Add(tmpDbData.DbID, tmpGisItem)
                                Case Else
                                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Aktuell nicht unterstützter Datentyp, Typ: " & tmpTableName)
                            End Select

                        Else
                            'Fehler
                        End If
                    Else
                        'Fehler
                    End If
                Else
                End If
            Next

            Return rslt

        End Function

        ''' <summary>
        ''' Neue Zeile eines GIS-Objekts, das noch nicht in der Datenbank ist: ID ist die kleinste ID der
        ''' Tabelle - 1 (immer negativ), die Grunddaten wie bei updateDatabase der Punkte (PLAN 3 wird im
        ''' Modellbereich dargestellt). Die Zeile wird noch nicht in TB eingefügt.
        ''' </summary>
        Friend Shared Function newGisDbRow(ByRef TB As DataTable, ByVal LayerID As Integer) As DataRow
            ' Compute runs over the rows currently held in TB only, not over the database table.
            Dim MinID As Object = TB.Compute("MIN(ID)", "")
            Dim NewRow As DataRow = TB.NewRow
            ' Gives an ID below every existing one and below zero. An empty table yields DBNull,
            ' so ID -1; a minimum of 17 gives Min(0, 17) - 1 = -1; a minimum of -5 gives -6.
            ' Repeated calls without adding the row to TB return the same ID.
            NewRow("ID") = If(IsDBNull(MinID), 0, Min(0, Convert.ToInt32(MinID))) - 1
            NewRow("LAYER") = LayerID
            NewRow("PROJEKTION") = 3
            NewRow("VERSION") = 4
            NewRow("PLAN") = 3
            ' User, reference and status columns start at 0, and all four date columns start at
            ' the current local time.
            For Each ColName As String In {"USER", "LAST_USER", "PUBL_USER1", "PUBL_USER2", "OBJ_REF", "REF", "DEL_STATUS"}
                NewRow(ColName) = 0
            Next
            For Each ColName As String In {"DATE", "LAST_UPDATE", "PUBL_DATE1", "PUBL_DATE2"}
                NewRow(ColName) = Now
            Next
            ' The row is still detached; the caller must add it to TB itself.
            Return NewRow
        End Function

        ''' <summary>
        ''' Schreibt die Zeile des geänderten Objekts per UPDATE seiner ID in die GIS-Tabelle, alle Werte
        ''' als Parameter: die Spalten, deren Wert vom gespeicherten abweicht (ohne ID, SDO und VARRAYs und
        ''' ohne Spalten, die die Zeile in anderem Typ führt). Bei Punkten kommen X/Y und SDO aus der Lage
        ''' des Punktblocks (verschobene Punkte).
        ''' </summary>
        Public Function updateDatabaseRow(ByRef TrAct As Transaction, ByRef Ent As Entity, ResetConnection As Boolean, outputErrMsg As Boolean) As Boolean
            Dim retValue As Boolean = False

            Try
                ' DbRow is the object's own row, so writing X and Y below changes the object's
                ' data as well as the values compared against the database.
                Dim DbRow As DataRow = GisDbDataRow
                ' Only point objects take their coordinates from the block reference; for any
                ' other type or a non-block Ent, PointObj stays Nothing and X, Y and SDO are left
                ' alone.
                Dim PointObj As BlockReference = If(TypeOf Me Is HMapValis_GisPoint, TryCast(Ent, BlockReference), Nothing)
                If PointObj IsNot Nothing Then
                    DbRow("X") = PointObj.Position.X
                    DbRow("Y") = PointObj.Position.Y
                End If

                ' The WHERE 1 = 0 query returns no rows, only the table's column list and types,
                ' which drive the column loop below.
                Dim TabCols As DataTable = ValisDbConnect.getData("SELECT * FROM " & GisDbTableName & " WHERE 1 = 0", False, False, GisDbTableName, ResetConnection, False, outputErrMsg)
                Dim OraConn As Oracle.DataAccess.Client.OracleConnection = ValisDbConnect.getDbConn(ResetConnection, False, outputErrMsg).OraConn
                ' The connection is opened here if needed and is closed in the Finally block
                ' whatever happens inside.
                If OraConn.State <> ConnectionState.Open Then OraConn.Open()
                Try
                    Using OraCmd As New Oracle.DataAccess.Client.OracleCommand("", OraConn), SelCmd As New Oracle.DataAccess.Client.OracleCommand("SELECT * FROM " & GisDbTableName & " WHERE ID = :PARAM_ID", OraConn)
                        ' Binding by name lets PARAM_ID, added last, still match its placeholder
                        ' at the end of the statement.
                        OraCmd.BindByName = True
                        Dim SqlSet As New List(Of String)
                        ' The current database row is read with the same ID so that only columns
                        ' whose value really differs are written.
                        SelCmd.Parameters.Add(New Oracle.DataAccess.Client.OracleParameter("PARAM_ID", ID))
                        Using DbRdr As Oracle.DataAccess.Client.OracleDataReader = SelCmd.ExecuteReader()
                            ' If no row with this ID exists, no column is compared. For a point
                            ' the UPDATE then hits no row and the result is False; for other types
                            ' nothing is sent and the result is True.
                            If DbRdr.Read() Then
                                For Each TabCol As DataColumn In TabCols.Columns
                                    Dim ColName As String = TabCol.ColumnName.ToUpper
                                    ' ID is the key, SDO is set separately for points, array
                                    ' (VARRAY) columns are not written, and columns missing from
                                    ' the in-memory row have no value to send.
                                    If ColName = "ID" OrElse ColName = "SDO" OrElse TabCol.DataType.IsArray OrElse Not DbRow.Table.Columns.Contains(ColName) Then Continue For
                                    ' Columns whose in-memory type differs from the database type
                                    ' are left out, as are values equal to the stored ones;
                                    ' Object.Equals treats two DBNull values as equal.
                                    If DbRow.Table.Columns(ColName).DataType IsNot TabCol.DataType OrElse Object.Equals(DbRdr(TabCol.ColumnName), DbRow(ColName)) Then Continue For
                                    ' SqlSet.Count is read before SqlSet.Add in both lines, so
                                    ' parameter and placeholder share the index: the first changed
                                    ' column gets PARAM_0, the second PARAM_1. Column names are
                                    ' upper-cased and quoted.
                                    OraCmd.Parameters.Add(New Oracle.DataAccess.Client.OracleParameter("PARAM_" & SqlSet.Count.ToString, DbRow(ColName)))
                                    SqlSet.Add("""" & ColName & """ = :PARAM_" & SqlSet.Count.ToString)
                                Next
                            End If
                        End Using
                        ' A point's SDO geometry is rewritten from the block position even when X
                        ' and Y did not change, so every point with an ObjectId-backed block
                        ' issues an UPDATE.
                        If PointObj IsNot Nothing Then
                            Dim SdoParam As Oracle.DataAccess.Client.OracleParameter = OraCmd.Parameters.Add("PARAM_SDO", Oracle.DataAccess.Client.OracleDbType.Object)
                            SdoParam.UdtTypeName = "MDSYS.SDO_GEOMETRY"
                            SdoParam.Value = HMapValisDbConnector.TORTERIOOraDefs.SdoGeometry.fromSpatialGeom(HMapValis2_GeomToOracle.convertPntToOraObj(PointObj.Position.X, PointObj.Position.Y))
                            SqlSet.Add("SDO = :PARAM_SDO")
                        End If
                        ' With nothing to change, the call counts as successful without touching
                        ' the database.
                        If SqlSet.Count > 0 Then
                            OraCmd.Parameters.Add(New Oracle.DataAccess.Client.OracleParameter("PARAM_ID", ID))
                            OraCmd.CommandText = "UPDATE " & GisDbTableName & " SET " & String.Join(", ", SqlSet) & " WHERE ID = :PARAM_ID"
                            ' Success means at least one row matched the ID.
                            retValue = OraCmd.ExecuteNonQuery() > 0
                        Else
                            retValue = True
                        End If
                    End Using
                Finally
                    OraConn.Close()
                End Try

            Catch ex As System.Exception
                ' Any failure, including while opening the connection, is reported and the
                ' function returns False.
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error saving back to database", ex)
            End Try

            Return retValue
        End Function

    End Class


    Partial Public Class HMapValis_GisPoint
        Inherits HMapValis_GisObjBase

        Public Const GisTableNamePrefix As String = "PUNKT"
        Public Const ObjectTypeDisplayName As String = "Valis-PUNKT"

        ''' <summary>
        ''' Shared cache of point objects by ID for the drawing and command recorded in the three
        ''' fields below. It is replaced, not cleared, when refilled, so dictionaries handed out
        ''' earlier keep their old contents.
        ''' </summary>
        Private Shared pPntItems As New Dictionary(Of Integer, HMapValis_GisPoint)       'key = ID
        Private Shared pPntItemsCached_DwgName As String = ""
        ''' <summary>
        ''' The cache counts as current only while this flag is set and the stored drawing file name
        ''' and ValisCommandID match the current ones; the initial False makes the first call fill
        ''' it.
        ''' </summary>
        Private Shared pPntItemsCached_isValid As Boolean = False
        Private Shared pPntItemsCached_CommandID As Integer = -1


        Public Sub New(ByRef DbData As HMapValis_DbData)
            MyBase.New(DbData)

        End Sub


        Public Sub New(ByRef DbData As HMapValis_DbData, ByVal ObjID As ObjectId)
            MyBase.New(DbData, ObjID)

        End Sub


        ''' <summary>
        ''' Returns the shared point cache for the document, refilling it from findGisObjectsByTable
        ''' when it is stale. The result is the cache dictionary itself, so additions to it, as in
        ''' addPntItem, change the cache.
        ''' </summary>
        Friend Shared Function getItems(ByRef AcadDoc As Document, ByRef TrAct As Transaction) As Dictionary(Of Integer, HMapValis_GisPoint)
            Dim doFillItems As Boolean = True
            Dim tmpItems As Dictionary(Of Integer, HMapValis_GisObjBase)

            getItems = pPntItems    'leerer Rückgabeitem

            If pPntItemsCached_isValid AndAlso pPntItems IsNot Nothing AndAlso
                                pPntItemsCached_DwgName = AcadDoc.Database.Filename AndAlso
                                pPntItemsCached_CommandID = ValisCommandID Then
                'CommandID muss auch gleich sein, bei Abbruch durch einen Fehler verliert sie ihre Gültigkeit
                'nach Dwg-Name unterscheiden, damit New_Project die Daten in der neuen Dwg-Datei abruft
                doFillItems = False
            End If

            If doFillItems Then
                pPntItems = New Dictionary(Of Integer, HMapValis_GisPoint)
                tmpItems = findGisObjectsByTable(AcadDoc, TrAct, getGisTableName)
                If tmpItems Is Nothing OrElse tmpItems.Count = 0 Then
                Else
                    For Each tmpItem In tmpItems.Values
                        pPntItems.Add(tmpItem.ID, tmpItem)
                    Next
                End If
                ' The drawing name, flag and command ID are recorded only after a complete fill,
                ' so a fill that fails leaves the cache marked for refilling on the next call.
                pPntItemsCached_DwgName = AcadDoc.Database.Filename
                pPntItemsCached_isValid = True
                pPntItemsCached_CommandID = ValisCommandID
            End If

            Return pPntItems
        End Function


        Friend Shared Function getItems(ByRef AcadDocDB As Database, ByRef TrAct As Transaction) As Dictionary(Of Integer, HMapValis_GisPoint)
            Dim tmpAcadDoc As Document = Nothing

            ' Resolves the open document that owns the database so the document-based overload can
            ' run its selection and cache checks.
            tmpAcadDoc = Core.Application.DocumentManager.GetDocument(AcadDocDB)

            Return getItems(tmpAcadDoc, TrAct)

        End Function


        ''' <summary>
        ''' Adds a point to the cache unless its ID is already present, in which case the cached
        ''' object is kept. getItems first makes sure the cache belongs to the current drawing and
        ''' command, and tmpItems is that same dictionary. Always returns True.
        ''' </summary>
        Friend Shared Function addPntItem(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef PntItem As HMapValis_GisPoint) As Boolean
            Dim tmpItems As Dictionary(Of Integer, HMapValis_GisPoint) = getItems(AcadDocDB, TrAct)

            If Not tmpItems.ContainsKey(PntItem.ID) Then
                pPntItems.Add(PntItem.ID, PntItem)
            End If

            Return True
        End Function


        Public Shadows ReadOnly Property isValid() As Boolean
            Get
                Return MyBase.isValid
            End Get
        End Property


        Private ReadOnly Property Mode() As Integer
            Get
                ' A DBNull MODE makes Convert.ToInt32 throw, unlike the coordinate properties
                ' below, which fall back to 0.
                Return Convert.ToInt32(GisDbDataRow("MODE"))
            End Get
        End Property


        Private Shadows ReadOnly Property XN() As Double
            Get
                ' A DBNull XN reads as 0; the same rule holds for YN, RN, XH, YH and RH.
                If IsDBNull(GisDbDataRow("XN")) Then
                    Return 0
                Else
                    Return Convert.ToDouble(GisDbDataRow("XN"))
                End If
            End Get
        End Property


        Private Shadows ReadOnly Property YN() As Double
            Get
                If IsDBNull(GisDbDataRow("YN")) Then
                    Return 0
                Else
                    Return Convert.ToDouble(GisDbDataRow("YN"))
                End If
            End Get
        End Property


        Private Shadows ReadOnly Property RN() As Double
            Get
                If IsDBNull(GisDbDataRow("RN")) Then
                    Return 0
                Else
                    Return Convert.ToDouble(GisDbDataRow("RN"))
                End If
            End Get
        End Property


        Private Shadows ReadOnly Property XH() As Double
            Get
                If IsDBNull(GisDbDataRow("XH")) Then
                    Return 0
                Else
                    Return Convert.ToDouble(GisDbDataRow("XH"))
                End If
            End Get
        End Property


        Private Shadows ReadOnly Property YH() As Double
            Get
                If IsDBNull(GisDbDataRow("YH")) Then
                    Return 0
                Else
                    Return Convert.ToDouble(GisDbDataRow("YH"))
                End If
            End Get
        End Property


        Private Shadows ReadOnly Property RH() As Double
            Get
                If IsDBNull(GisDbDataRow("RH")) Then
                    Return 0
                Else
                    Return Convert.ToDouble(GisDbDataRow("RH"))
                End If
            End Get
        End Property


        ''' <summary>
        ''' Replaces the drawing representation of this point: every display entity tied to the
        ''' table and ID of NewDbRow and the point's own entity are erased, the object takes its
        ''' data from NewDbRow, and drawDispRepObj redraws it in model space at DwgScale. The return
        ''' value is that of drawDispRepObj.
        ''' </summary>
        Public Function updateGisObj(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef NewDbRow As DataRow, DwgScale As Double) As Boolean

            updateGisObj = True

            'Anzeigeelement(e) die einen Bezug zum Item haben löschen
            Dim AcRes_DispRepObjs = findDispRepObjs(AcadDoc, TrAct, NewDbRow.Table.TableName, Convert.ToInt32(NewDbRow("ID")), OpenMode.ForWrite)
            ' findDispRepObjs may return Nothing when no display entity exists; then only the
            ' point entity is replaced.
            If AcRes_DispRepObjs IsNot Nothing Then
                For Each tmpObj As DBObject In AcRes_DispRepObjs    'Verlängerungselemente löschen
                    ' Objects may come back open for read; they are upgraded because Erase needs
                    ' write access.
                    If Not tmpObj.IsWriteEnabled Then tmpObj.UpgradeOpen()
                    tmpObj.Erase()
                Next
            End If

            If ObjID.IsValid AndAlso Not ObjID.IsErased Then
                Dim tmpItem As Entity = TrAct.GetObject(ObjID, OpenMode.ForWrite)
                tmpItem.Erase()
                ' Clearing ObjID records that no entity belongs to the object until it is drawn
                ' again.
                ObjID = ObjectId.Null
            End If

            Dim tmpModSp As BlockTableRecord = Nothing
            If updateGisObj Then 'Neue Daten speichern
                Dim tmpDbData As New HMapValis_DbData(NewDbRow)
                Me.setNewDbData(tmpDbData)
                'Objekt in Modelspace erzeugen, falls nicht vorhanden
                tmpModSp = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
            End If

            If updateGisObj Then updateGisObj = drawDispRepObj(TrAct, tmpModSp, DwgScale)


        End Function

        ''' <summary>
        ''' Looks up the point by the table name and ID of NewDbRow and passes the row to
        ''' updateGisObj. Returns False, and reports the ID if sendErrMsg is set, when no point is
        ''' found.
        ''' </summary>
        Public Shared Function updateGisObjProperties(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef NewDbRow As DataRow, DwgScale As Double, sendErrMsg As Boolean) As Boolean
            updateGisObjProperties = False
            'Zeichnungselement update
            Dim tmpPnt As HMapValis_GisPoint = findGisObj(AcadDoc, TrAct, NewDbRow.Table.TableName, Convert.ToInt32(NewDbRow("ID")))
            If tmpPnt IsNot Nothing Then
                updateGisObjProperties = tmpPnt.updateGisObj(AcadDoc, TrAct, NewDbRow, DwgScale)
            Else
                If sendErrMsg Then
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Kein Punkt mit ID = " & NewDbRow("ID").ToString & "' gefunden.")
                End If
            End If

        End Function

        ''' <summary>
        ''' Asks the user to pick a block and returns the point behind it. The result is Nothing on
        ''' cancel, on a pick that resolves to no valid point, or on any error. The pick may be the
        ''' GIS entity itself or a display entity that refers to it.
        ''' </summary>
        Public Shared Function selectItemInModelspace(ByRef AcadDoc As Document, ByRef TrAct As Transaction) As HMapValis_GisPoint
            '16.11.2017

            selectItemInModelspace = Nothing

            Try
                Dim AcRes_Entity As PromptEntityResult
                Dim PromptEntOpts As New PromptEntityOptions(String.Concat(vbCrLf, "Valis-PUNKT wählen: "))
                PromptEntOpts.SetRejectMessage("Gewähltes Objekt ist keine Blockeinfügung (Valis-PUNKT)")
                ' True makes the filter exact: only BlockReference itself is accepted, not derived
                ' classes.
                PromptEntOpts.AddAllowedClass(GetType(BlockReference), True)

                TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
                AcRes_Entity = AcadDoc.Editor.GetEntity(PromptEntOpts)
                If AcRes_Entity Is Nothing Then Exit Function
                ' Escape or any other non-OK status leaves the result Nothing.
                If AcRes_Entity.Status <> PromptStatus.OK Then Exit Function

                Dim AcObjID As ObjectId = AcRes_Entity.ObjectId
                Dim tmpBlkRef As BlockReference = TrAct.GetObject(AcObjID, OpenMode.ForRead)


                Dim tmpTableName As String = ""
                Dim tmpGisTableName As String = ""
                Dim tmpID As Integer = -1
                Dim tmp_ID_Ctrl As String = ""
                Dim tmpDispRep_Handle As String = ""


                ' Base data are checked first; an entity carrying them is never looked at as a
                ' display entity, even when its handle test fails.
                If getGisBaseEED(TrAct, tmpBlkRef, tmpTableName, tmpGisTableName, tmpID, tmp_ID_Ctrl) Then
                    'erste Möglichkeit: das Element hat die "Gis-Daten", kommt in der Theorie aber nicht vor,
                    'nur wenn ins Dwg kopiert wird
                    If tmp_ID_Ctrl = tmpBlkRef.Handle.ToString AndAlso
                                    tmpTableName = GetType(HMapValis_GisPoint).Name Then
                        Dim tmpDbData As HMapValis_DbData = HMapValis_DbData.getGisDataFromEntity(TrAct, tmpBlkRef, tmpGisTableName)
                        Dim GisItem As New HMapValis_GisPoint(tmpDbData, tmpBlkRef.ObjectId)
                        If GisItem IsNot Nothing AndAlso GisItem.isValid Then
                            selectItemInModelspace = GisItem
                        Else
                            TORTERIOAcConn.AcSendMessage("Kein gültiges Element gewählt, nicht ident zu Valis-PUNKT")
                        End If
                    Else
                        TORTERIOAcConn.AcSendMessage("Kopiertes Element, stimmt nicht mit internen Daten zusammen, Typ: Valis-PUNKT")
                    End If
                ElseIf getDispRepEED(TrAct, tmpBlkRef, tmpTableName, tmpGisTableName, tmpID, tmp_ID_Ctrl, tmpDispRep_Handle) Then
                    ' For a display entity the stored display handle must be its own, and
                    ' tmp_ID_Ctrl then holds the handle of the GIS entity it belongs to. If either
                    ' test fails, Nothing is returned without a message.
                    If tmpDispRep_Handle = tmpBlkRef.Handle.ToString AndAlso
                         tmpTableName = GetType(HMapValis_GisPoint).Name Then
                        ' The handle is stored as hexadecimal text, as Handle.ToString writes it;
                        ' prefixing &h lets CType read it as a hex number, e.g. "1A3" becomes 419.
                        Dim tmpAcHndl As New Handle(CType("&h" & tmp_ID_Ctrl, Long))
                        ' False asks for an existing object only, without creating one for an
                        ' unknown handle.
                        Dim tmpGisObjID As ObjectId = AcadDoc.Database.GetObjectId(False, tmpAcHndl, 0)

                        ' Data are then read from the GIS entity, not from the picked display
                        ' entity, so the returned point refers to the GIS entity's ObjectId.
                        If tmpGisObjID.IsValid AndAlso Not tmpGisObjID.IsErased Then
                            Dim tmpGisBlkRef As BlockReference = TrAct.GetObject(tmpGisObjID, OpenMode.ForRead)
                            Dim tmpDbData As HMapValis_DbData = HMapValis_DbData.getGisDataFromEntity(TrAct, tmpGisBlkRef, tmpGisTableName)
                            Dim GisItem As New HMapValis_GisPoint(tmpDbData, tmpGisBlkRef.ObjectId)
                            If GisItem IsNot Nothing AndAlso GisItem.isValid Then
                                selectItemInModelspace = GisItem
                            Else
                                TORTERIOAcConn.AcSendMessage("Kein gültiges Element gewählt, nicht ident zu Valis-PUNKT")
                            End If

                        Else
                            TORTERIOAcConn.AcSendMessage("Gis-Element nicht vorhanden oder kein gültiges Element gewählt, Typ: Valis-PUNKT")
                        End If
                    End If
                Else
                    TORTERIOAcConn.AcSendMessage("Kein gültiger Block gewählt, nicht ident zu Valis-PUNKT")
                End If
            Catch ex As Exception
                ' Any failure during picking or reading is reported, and the result is Nothing.
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler während Selektion/Auswertung", ex)
                selectItemInModelspace = Nothing
            End Try

        End Function

    End Class

End Class
