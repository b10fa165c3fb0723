' Stores database rows on drawing entities as XML inside Xrecords of each entity's extension
' dictionary, and reads them back. An instance wraps a one-row DataTable without its SDO column;
' saveDataToEntity serializes it and writes an Xrecord keyed by table name and ID, holding three
' strings prefixed TABLENAME:, ID: and SERIALIZED:. The readers find records by key prefix or walk
' the whole dictionary, strip those prefixes by position and deserialize with a serializer from a
' shared per-table cache. saveObjectDataToEntities queries each table with a SEGMENT_TYPE column
' and passes the point and line segments found in its rows to the point and line handlers.
#If AcadVersion >= 20 Then
Imports Teigha.Runtime
#Else
Imports BricscadApp
Imports BricscadDb
#End If

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging


Partial Public Class HMapValis2
    '----------------------------------------------------------
  Partial Public Class HMapValis_DbData

#Region "Klassendefinition incl. Properties"

    ''' <summary>
    ''' Holds one row after construction; DbDataRow and DbID fall back to Nothing and -1 when the
    ''' row count differs from one.
    ''' </summary>
    Private pDbDataTable As DataTable = Nothing
    ''' <summary>
    ''' Set only by the three-argument constructor.
    ''' </summary>
    Private pGisBaseObj As HMapValis_GisObjBase = Nothing
    ''' <summary>
    ''' Shared by all instances and keyed by table name; filled lazily by both getSerializer
    ''' overloads, so an entry created by one is reused by the other for the same name.
    ''' </summary>
    Private Shared pSerializerList As New Dictionary(Of String, Xml.Serialization.XmlSerializer)

#End Region

    ''' <summary>
    ''' Copies the row's values into a fresh clone of its table's schema, so the instance owns an
    ''' independent one-row table and the source table keeps its SDO column.
    ''' </summary>
    Public Sub New(ByRef DbDataRow As DataRow)
      pDbDataTable = DbDataRow.Table.Clone
      pDbDataTable.Rows.Add(DbDataRow.ItemArray)
      If pDbDataTable.Columns.Contains("SDO") Then pDbDataTable.Columns.Remove("SDO")
    End Sub

    ''' <summary>
    ''' Keeps the caller's table itself rather than a copy, so removing SDO here changes that table
    ''' too; throws unless it holds exactly one row.
    ''' </summary>
    Public Sub New(ByRef DbDataTable As DataTable)
      pDbDataTable = DbDataTable
      If Not pDbDataTable.Rows.Count = 1 Then
        Throw New Exception("DataTable mit <> 1 Datensätzen, ungültig für Klasseninstanz 'HMapValis_DbData'.")
      End If
      If pDbDataTable.Columns.Contains("SDO") Then pDbDataTable.Columns.Remove("SDO")
    End Sub

    Public Sub New(ByRef DbDataTable As DataTable, ByRef GisBaseObj As HMapValis_GisObjBase)
      Me.New(DbDataTable)
      pGisBaseObj = GisBaseObj
    End Sub

    Public ReadOnly Property DbDataTable() As DataTable
      Get
        Return pDbDataTable
      End Get
    End Property

    Public ReadOnly Property DbDataTableName() As String
      Get
        Dim retVal As String = ""
        If Not (pDbDataTable Is Nothing) Then
          retVal = pDbDataTable.TableName
        End If
        Return retVal
      End Get
    End Property

    Public ReadOnly Property DbDataRow() As DataRow
      Get
        Dim retVal As DataRow = Nothing
        If Not (pDbDataTable Is Nothing) Then
          If pDbDataTable.Rows.Count = 1 Then
            retVal = pDbDataTable.Rows(0)
          End If
        End If
        Return retVal
      End Get
    End Property

    ''' <summary>
    ''' Returns -1 without a single row; otherwise converts the ID column, which throws if the
    ''' column is missing or holds DBNull.
    ''' </summary>
    Public ReadOnly Property DbID() As Integer
      Get
        Dim retVal As Integer = -1
        If Not (DbDataRow Is Nothing) Then
          retVal = Convert.ToInt32(DbDataRow.Item("ID"))
        End If
        Return retVal
      End Get
    End Property

#Region "Private/Friend functions"

    ''' <summary>
    ''' Serializes the wrapped table to XML and stores it on the entity in a new Xrecord, replacing
    ''' any record with the same table and ID key. Returns False after a message if serialization
    ''' fails or yields blank text, or if writing to the dictionary fails. Must run inside TrAct,
    ''' which takes ownership of the new Xrecord.
    ''' </summary>
    Friend Function saveDataToEntity(ByRef TrAct As Transaction, ByRef DestGisBaseEnt As Entity) As Boolean
      Dim RetOk As Boolean = True

      '--- Build the information to save to db ---
      '- Create XML Writer for DataTable (serializing DataTable into XML)
      Dim XmlStr As String = ""

      If RetOk Then
        Dim XmlSerializer As Xml.Serialization.XmlSerializer
        Dim pUsingSdoSerializer As Boolean
        Dim XmlSerializerSDO As Xml.Serialization.XmlSerializer
        ' With no table, XmlStr stays empty and the blank-text check below reports the failure.
        If Not (DbDataTable Is Nothing) Then
          Try
            ' getSerializer returns Nothing without a single row, and the Serialize call then
            ' fails into the Catch.
            XmlSerializer = getSerializer()
            Using XmlWriter As New System.IO.StringWriter
              XmlSerializer.Serialize(XmlWriter, DbDataTable)
              XmlStr = XmlWriter.ToString
            End Using ' oTextWriter
            pUsingSdoSerializer = False
          Catch ex As Exception
            MessageAdd2("Fehler beim Speichern von Objektdaten an Element", ex)
            RetOk = False
          End Try
        End If
      End If

      If RetOk AndAlso String.IsNullOrWhiteSpace(XmlStr) Then
        MessageAdd2("Fehler beim Speichern von Objektdaten an Element (deserializing DataRow failed).")
        RetOk = False
      End If

      If RetOk Then
        Try
          ' The entity must be open for write before an extension dictionary can be created on it;
          ' the dictionary is created only if it is missing.
          If Not DestGisBaseEnt.IsWriteEnabled Then DestGisBaseEnt.UpgradeOpen()
          If Not DestGisBaseEnt.ExtensionDictionary.IsValid Then DestGisBaseEnt.CreateExtensionDictionary()
          Dim oDict As DBDictionary = TrAct.GetObject(DestGisBaseEnt.ExtensionDictionary, OpenMode.ForWrite)
          Dim XRecKey As String = getXRecKey()
          ' Removing first makes each save replace the earlier record for this table and ID, so
          ' the check below passes and a new Xrecord is written.
          If oDict.Contains(XRecKey) Then oDict.Remove(XRecKey)
          If Not oDict.Contains(XRecKey) Then
            Dim oXrec As New Xrecord()
            ' Readers rely on this order, taking items 0, 1 and 2 and cutting the prefixes by
            ' length; table T with ID 42 gives TABLENAME:T, ID:42 and SERIALIZED: followed by the
            ' XML.
            oXrec.Data = New ResultBuffer( _
                                New TypedValue() {
                                  New TypedValue(DxfCode.XTextString, "TABLENAME:" & DbDataTableName),
                                    New TypedValue(DxfCode.XTextString, "ID:" & DbID),
                                    New TypedValue(DxfCode.XTextString, "SERIALIZED:" & XmlStr)} _
                                )
            oDict.SetAt(XRecKey, oXrec)
            ' Registers the new Xrecord with the transaction so it is committed or discarded
            ' together with the other changes.
            TrAct.AddNewlyCreatedDBObject(oXrec, True)
            ' Keeps the XML just written in the outer class's shared field.
            pLastXmlStr = XmlStr
          End If
        Catch ex As Exception
          MessageAdd2("Fehler bei Speichern von DbData an Objekt", ex)
          RetOk = False
        End Try
      End If

      Return RetOk
    End Function

    ''' <summary>
    ''' Rebuilds an instance from the first extension-dictionary entry whose key carries the table's
    ''' prefix, whatever its ID. Returns Nothing when the entity has no extension dictionary or no
    ''' entry matches, and throws when the XML cannot be turned into exactly one row.
    ''' </summary>
    Friend Shared Function getGisDataFromEntity(ByRef TrAct As Transaction, ByRef Ent As Entity, ByVal TableName As String) As HMapValis_DbData
      Dim RetObj As HMapValis_DbData = Nothing

      If Ent.ExtensionDictionary.IsValid Then
        Dim ExtDict As DBDictionary = TrAct.GetObject(Ent.ExtensionDictionary, OpenMode.ForRead)
        'Iterate over dictionary entries
        Dim DictIterator As DbDictionaryEnumerator = ExtDict.GetEnumerator
        While DictIterator.MoveNext
          ' VB Like treats characters such as # and [ as pattern characters, so a table name
          ' containing them matches as a pattern rather than literally.
          If DictIterator.Key Like (getXRecKeyPrefix(TableName) & "*") Then
            'XRec found...
            Dim oDictEntry As DBDictionaryEntry = DictIterator.Current
            Dim xRecord As Xrecord = TrAct.GetObject(oDictEntry.Value, OpenMode.ForRead)
            ' Mid is 1-based, so starting at the prefix length plus one drops exactly the 11
            ' characters of SERIALIZED: and keeps the XML text.
            Dim ObjDataBase64Str As String = Mid(xRecord.Data.AsArray()(2).Value.ToString, "SERIALIZED:".Length + 1)
            Using pDataReader = New IO.StringReader(ObjDataBase64Str)
              ' The serializer is looked up by the requested table name; on first use for that
              ' name it is built from a database query.
              Dim XmlSer As Xml.Serialization.XmlSerializer = getSerializer(TableName)
              Dim TmpTable As DataTable = Nothing
              Try
                TmpTable = XmlSer.Deserialize(pDataReader)
              Catch ex As Exception
                ' A deserialization error is reported together with the XML text and then treated
                ' like invalid data, which leads to the exception below.
                MessageAdd2("Fehler in XML-Deserialisierung" & vbCrLf & ObjDataBase64Str, ex)
                TmpTable = Nothing
              End Try
              If Not (TmpTable Is Nothing) AndAlso TmpTable.Rows.Count = 1 Then
                RetObj = New HMapValis_DbData(TmpTable)
              Else
                Throw New Exception("Ungültige Daten an Element (Handle: &h" & Hex(Ent.ObjectId.Handle.Value) & ") für Tabelle: '" & TableName & "'.")
              End If 'TmpTable.Rows.Count = 1
            End Using 'pDataReader
            ' Only the first matching entry is used; other records for the same table with
            ' different IDs are ignored.
            Exit While 'Exit the while loop as the element has been found
          End If
        End While
      End If

      Return RetObj
    End Function

    ''' <summary>
    ''' Collects the given object's own data plus the data of every other Xrecord in its extension
    ''' dictionary, keyed as table:id. The object's own entry comes from GisEnt.GisDbData, and its
    ''' Xrecord is skipped by key comparison. The object must already have an extension dictionary
    ''' holding only Xrecords in the three-string layout written by saveDataToEntity.
    ''' </summary>
    Friend Shared Function getObjectDataFromEntity( _
                    ByRef TrAct As Transaction,
                    ByRef GisEnt As HMapValis_GisObjBase) As Dictionary(Of String, HMapValis_DbData)

      Dim RetSet As New Dictionary(Of String, HMapValis_DbData)
      Dim ObjKey As String = GisEnt.GisDbTableName & ":" & GisEnt.ID.ToString
      RetSet.Add(ObjKey, GisEnt.GisDbData)

      '--- Get everything from AutoCAD object ...
      Dim GisObj As DBObject = TrAct.GetObject(GisEnt.ObjID, OpenMode.ForRead)
      Dim ExtDict As DBDictionary = TrAct.GetObject(GisObj.ExtensionDictionary, OpenMode.ForRead)
      'Iterate over dictionary entries
      Dim DictIterator As DbDictionaryEnumerator = ExtDict.GetEnumerator
      While DictIterator.MoveNext
        'XRec found...
        Dim xRecord As Xrecord = TrAct.GetObject( _
                                        DictIterator.Current.Value, OpenMode.ForRead)
        Dim oArr As TypedValue() = xRecord.Data.AsArray
        Dim ValTableName As String = Mid(oArr(0).Value.ToString, "TABLENAME:".Length + 1)
        Dim ValTableID As String = Mid(oArr(1).Value.ToString, "ID:".Length + 1)
        Dim ObjKeyTmp As String = ValTableName & ":" & ValTableID
        ' Example: table T with ID 7 gives key T:7; an Xrecord with TABLENAME:T and ID:7 produces
        ' the same key and is skipped because that entry already exists.
        If Not (ObjKey = ObjKeyTmp) Then
          '--- get data for current table for this AutoCAD object ...
          Dim ObjDataBase64Str As String = Mid(oArr(2).Value.ToString, "SERIALIZED:".Length + 1)
          Dim XmlSer As Xml.Serialization.XmlSerializer = getSerializer(ValTableName)
          Dim TmpTable As DataTable = Nothing
          Using pDataReader = New IO.StringReader(ObjDataBase64Str)
            TmpTable = XmlSer.Deserialize( _
                                    pDataReader)
          End Using 'pDataReader
          If Not (TmpTable Is Nothing) Then
            ' Only the first row of the deserialized table is wrapped; the row constructor copies
            ' it and drops SDO.
            Dim DbData As New HMapValis_DbData(TmpTable.Rows(0))
            RetSet.Add(ValTableName & ":" & ValTableID, DbData)
          Else
            MessageAdd2("Fehler beim Lesen von Objektdata aus Element")
          End If
        End If

      End While 'DictIterator.MoveNext


      Return RetSet
    End Function

    ''' <summary>
    ''' Resolves a picked entity to its GIS base object and returns that object's data plus all
    ''' other Xrecord data on the base object. The entity is accepted either as the base object
    ''' itself, whose handle must equal the one in its extended data so a copied entity is rejected,
    ''' or as a display representation whose stored handle points to the base curve. The result is
    ''' empty when no base data is found.
    ''' </summary>
    Friend Shared Function getObjectDataFromEntity( _
                    ByRef TrAct As Transaction,
                     ByRef Ent As Entity) As Dictionary(Of String, HMapValis_DbData)
      Dim RetVal As New Dictionary(Of String, HMapValis_DbData)
      Dim GisObj As HMapValis_DbData = Nothing

      '--- get DbData from Gis-Element ---
      Dim GisTableName As String = ""
      Dim GisKey As String = ""
      Dim GisKeyID As Integer = -1
      Dim GisHandle As String = ""
      Dim DispRepHandle As String = ""

      If HMapValis_GisObjBase.getGisBaseEED(TrAct, Ent, GisTableName, GisKey, GisKeyID, GisHandle) Then
        ' Handle.ToString gives hex text, which is compared with the handle text stored in the
        ' extended data.
        If Ent.Handle.ToString = GisHandle Then
          Dim LoadedObj As HMapValis_DbData = getGisDataFromEntity(TrAct, Ent, GisKey)
          If Not (LoadedObj Is Nothing) Then
            GisObj = LoadedObj
          Else
            MessageAdd2("Kein gültiges Element gewählt (keine Valis-Daten an Element).")
          End If
        Else
          MessageAdd2("Kopiertes Element, stimmt nicht mit internen Daten zusammen.")
        End If
      ElseIf HMapValis_GisObjBase.getDispRepEED( _
                TrAct, Ent, GisTableName, GisKey, GisKeyID, GisHandle, DispRepHandle) Then
        If Ent.Handle.ToString = DispRepHandle Then
          ' The stored handle is hex text, and prefixing &h lets CLng parse it: 2A becomes 42.
          ' GetObjectId with False looks up the existing object and does not create one.
          Dim GisObjID As Handle = New Handle(CLng("&h" & GisHandle))
          Dim GisOjId2 As ObjectId = Ent.Database.GetObjectId(False, GisObjID, 0)
          If GisOjId2.IsValid AndAlso Not GisOjId2.IsErased Then
            ' The base object referenced by a display representation is expected to be a Curve.
            Dim Ent2 As Curve = TrAct.GetObject(GisOjId2, OpenMode.ForRead)
            Dim LoadedObj As HMapValis_DbData = getGisDataFromEntity(TrAct, Ent2, GisKey)
            If Not (LoadedObj Is Nothing) Then
              GisObj = LoadedObj
            Else
              MessageAdd2("Kein gültiges Element gewählt (keine Valis-Daten an Element).")
            End If
          Else
            AcSendMessage("Gis-Element nicht vorhanden oder kein gültiges Element gewählt.", True, False, True)
          End If
        End If
      Else
        MessageAdd2("Kein gültiges Element gewählt (keine Valis-Daten an Element).")
      End If 'getGisBaseEED(...)

      ' The loaded data only confirms that the entity is valid; the returned entries are read
      ' again from the base object found by table key and ID in the current document.
      If Not (GisObj Is Nothing) Then
        '--- Get everything from AutoCAD object ...
        Dim oDocao As Document = AcadDocument_Current
        Dim ThisGisBaseObj As HMapValis_GisObjBase = HMapValis_GisObjBase.findGisObj(oDocao, TrAct, GisKey, GisKeyID)
        Dim ObjKey As String = ThisGisBaseObj.GisDbTableName & ":" & ThisGisBaseObj.ID.ToString
        RetVal.Add(ObjKey, ThisGisBaseObj.GisDbData)

        Dim DestGisBaseEnt As Entity = TrAct.GetObject(ThisGisBaseObj.ObjID, OpenMode.ForRead)
        Dim ExtDict As DBDictionary = TrAct.GetObject(DestGisBaseEnt.ExtensionDictionary, OpenMode.ForRead)
        'Iterate over dictionary entries
        Dim DictIterator As DbDictionaryEnumerator = ExtDict.GetEnumerator
        While DictIterator.MoveNext
          'XRec found...
          Dim xRecord As Xrecord = TrAct.GetObject( _
                                          DictIterator.Current.Value, OpenMode.ForRead)
          Dim oArr As TypedValue() = xRecord.Data.AsArray
          Dim ValTableName As String = Mid(oArr(0).Value.ToString, "TABLENAME:".Length + 1)
          Dim ValTableID As String = Mid(oArr(1).Value.ToString, "ID:".Length + 1)
          Dim ObjKeyTmp As String = ValTableName & ":" & ValTableID
          '--- get data for current table for this AutoCAD object ...
          Dim ObjDataBase64Str As String = Mid(oArr(2).Value.ToString, "SERIALIZED:".Length + 1)
          Dim XmlSer As Xml.Serialization.XmlSerializer = getSerializer(ValTableName)
          Dim TmpTable As DataTable = Nothing
          Using pDataReader = New IO.StringReader(ObjDataBase64Str)
            TmpTable = XmlSer.Deserialize(pDataReader)
          End Using 'pDataReader
          ' Unlike the other overload, the base object's own Xrecord is not skipped by key; the
          ' ContainsKey check keeps the entry added above and ignores repeated keys.
          If Not (TmpTable Is Nothing) Then
            Dim DbData As New HMapValis_DbData(TmpTable.Rows(0))
            If Not RetVal.ContainsKey(ValTableName & ":" & ValTableID) Then _
              RetVal.Add(ValTableName & ":" & ValTableID, DbData)
          Else
            MessageAdd2("Fehler beim Lesen von Objektdata aus Element")
          End If
        End While 'DictIterator.MoveNext
      End If 'Not (GisObj Is Nothing)

      Return RetVal
    End Function

#Region "Serialize into new Xrecord"

    ''' <summary>
    ''' For each table that has column names, is not a geometry display table and has a SEGMENT_TYPE
    ''' column, selects its rows joined with the matching object-type view, optionally limited to a
    ''' window. Each row's SEGMENT_ID and SEGMENT_TYPE lists are split pairwise; point and line
    ''' segments whose IDs exist in the database go to the point or line handler, and other types
    ''' only raise messages when OutputErrMsg is set.
    ''' </summary>
    Public Shared Function saveObjectDataToEntities( _
                                    ByRef AcadDocDB As Database,
                                    ByRef TrAct As Transaction,
                                    ByRef TableNames As Dictionary(Of String, HMapValis2_AdminTables.ValisAdmin_TableNameItem),
                                    ByVal WindowCoords As Double(),
                                    ByVal OutputErrMsg As Boolean) As Boolean

      Dim RetOk As Boolean = True

      Dim tsBegin As Date = Microsoft.VisualBasic.Now
      Dim RowCount As Integer = 0

      Dim PrintDebugMessage As Boolean = True

      For Each TableInfo As HMapValis2_AdminTables.ValisAdmin_TableNameItem In TableNames.Values
        If Not (TableInfo.getColumnNames Is Nothing) AndAlso Not TableInfo.isGeomDisplayTable AndAlso
            TableInfo.getColumnNames.Contains("SEGMENT_TYPE") Then
          Dim ValisDbCommand As String = ""
          RowCount = 0

          ValisDbCommand = "SELECT" & " " &
                 "<TABLENAME>.*, " &
                 "<TABLENAME_OBJEKTTYP>.LAGE as OBJ_LAGE, " &
                 "<TABLENAME_OBJEKTTYP>.NAME as OBJ_NAME" & " " &
                 "FROM <TABLENAME> " &
                 "JOIN <TABLENAME_OBJEKTTYP> " &
                 "on (<TABLENAME>.OBJ_TYPE = <TABLENAME_OBJEKTTYP>.ID)"

          If Not (WindowCoords Is Nothing) Then _
            ValisDbCommand &= " WHERE " & ValisDbConnect.getSdoFilterSql(TableInfo.TableName, WindowCoords)

          ' The placeholders are filled after the window filter is appended; table ABC with ID 12
          ' gives FROM ABC JOIN V_12_OBJEKTTYP on (ABC.OBJ_TYPE = V_12_OBJEKTTYP.ID). The ID is
          ' replaced last because the object-type replacement introduces its placeholder.
          ValisDbCommand = ValisDbCommand.Replace("<TABLENAME>", TableInfo.TableName)
          ValisDbCommand = ValisDbCommand.Replace("<TABLENAME_OBJEKTTYP>", "V_<ID>_OBJEKTTYP")
          ValisDbCommand = ValisDbCommand.Replace("<ID>", TableInfo.TableID)

          Dim dt As DataTable = ValisDbConnect.getData(ValisDbCommand, False, True, _
                                                               TableInfo.TableName, False, _
                                                               False, True)
          If (Not (dt Is Nothing)) Then
            If dt.Rows.Count > 0 Then
              If PrintDebugMessage Then _
                AcSendMessage(dt.TableName & " - Abfrage 3: " & dt.Rows.Count.ToString, True, False, True)

              ' SDO is dropped once on the query result, so none of the row copies made below
              ' carries it.
              If dt.Columns.Contains("SDO") Then dt.Columns.Remove("SDO")
              For Each dr As DataRow In dt.Rows
                If Not IsDBNull(dr.Item("SEGMENT_TYPE")) Then  '' Checks if the field is DBNull
                  ' SEGMENT_ID and SEGMENT_TYPE are parallel comma lists: 101,102 with 0,4 sends
                  ' ID 101 to the point handler and 102 to the line handler. A non-numeric item
                  ' throws, as does a type list shorter than the ID list.
                  Dim SegmentIdsSplit As List(Of Integer) = dr.Item("SEGMENT_ID").ToString.Split(","c).Select(Function(str As String) Convert.ToInt32(str)).ToList
                  Dim SegmentTypesSplit As List(Of Integer) = dr.Item("SEGMENT_TYPE").ToString.Split(","c).Select(Function(str As String) Convert.ToInt32(str)).ToList
                  For idx As Integer = 0 To SegmentIdsSplit.Count - 1
                    Dim pointID As Integer = SegmentIdsSplit(idx)
                    Dim segmentType As Integer = SegmentTypesSplit(idx)
                    Select Case segmentType
                      Case 0 'PUNKT
                        ' A point ID missing from the database is skipped without a message;
                        ' Continue For moves on to the next segment of the same row.
                        If Not ValisDbConnect.existsIDinPUNKT(pointID) Then
                          Continue For
                        End If

                        ' A new copy of the row is made for each segment handed on.
                        Dim ValObj As New HMapValis_DbData(dr)
                        HMapValis_GisPoint.saveObjectDataToEntities(AcadDocDB, TrAct, ValObj, pointID, segmentType, OutputErrMsg)

                      Case 1 'BESCHRIFTUNG
                        If OutputErrMsg Then MessageAdd2("SEGMENT_TYPE 'BESCHRIFTUNG' noch nicht unterstützt in Tabelle '" & TableInfo.TableName & "'")
                      Case 2 'MARKER
                        If OutputErrMsg Then MessageAdd2("SEGMENT_TYPE 'MARKER' noch nicht unterstützt in Tabelle '" & TableInfo.TableName & "'")
                      Case 3 'HEKTARMARKEN
                        If OutputErrMsg Then MessageAdd2("SEGMENT_TYPE 'HEKTARMARKEN' noch nicht unterstützt in Tabelle '" & TableInfo.TableName & "'")
                      Case 4 'LINIE
                        ' Line segments are checked against the graphics data instead of the point
                        ' data before being handed on.
                        If Not ValisDbConnect.existsIDinGRAFIK(pointID) Then
                          Continue For
                        End If

                        Dim ValObj As New HMapValis_DbData(dr)
                        HMapValis_GisLine.saveObjectDataToEntities(AcadDocDB, TrAct, ValObj, pointID, segmentType, OutputErrMsg)

                      Case 5 'BEMASSUNG
                        If OutputErrMsg Then MessageAdd2("SEGMENT_TYPE 'BEMASSUNG' noch nicht unterstützt in Tabelle '" & TableInfo.TableName & "'")
                      Case 6 'FLAECHE
                        If OutputErrMsg Then MessageAdd2("SEGMENT_TYPE 'FLAECHE' noch nicht unterstützt in Tabelle '" & TableInfo.TableName & "'")
                      Case 8 'RASTER
                        If OutputErrMsg Then MessageAdd2("SEGMENT_TYPE 'RASTER' noch nicht unterstützt in Tabelle '" & TableInfo.TableName & "'")
                      Case Else
                        If OutputErrMsg Then MessageAdd2("SEGMENT_TYPE unbekannt (" & segmentType.ToString & ") in Tabelle '" & TableInfo.TableName & "'")
                    End Select
                  Next
                End If
                ' Counts every row, including those with a null SEGMENT_TYPE; progress is printed
                ' every 1000 rows.
                RowCount += 1
                If RowCount Mod 1000 = 0 Then Debug.Print("Table / Rows handled: " & TableInfo.TableName & " / " & RowCount.ToString)
              Next ' For Each dr As DataRow In dt.Rows
            End If ' If dt.Rows.Count > 0 Then
          Else
            If dt Is Nothing Then _
              MessageAdd2("Unknwon error occured accessing table columns, table '" & TableInfo.TableName & "'.")
          End If ' Not (dt Is Nothing) Then
          Debug.Print("Table / Rows handled (all): " & TableInfo.TableName & " / " & RowCount.ToString)
        End If 'TableInfo.getColumnNames.Contains("SEGMENT_TYPE")
      Next 'TableInfo
      Debug.Print("Time used: " & (Microsoft.VisualBasic.Now - tsBegin).TotalSeconds)

      Return RetOk
    End Function

    ''' <summary>
    ''' Instance overload: builds or reuses the cached serializer for this table's name. Returns
    ''' Nothing with a message when there is no single row; the first call for a name fixes the
    ''' cached entry for later calls of both overloads.
    ''' </summary>
    Private Function getSerializer() As Xml.Serialization.XmlSerializer
      Dim RetVal As Xml.Serialization.XmlSerializer = Nothing
      If Not (DbDataRow Is Nothing) Then
        If Not pSerializerList.ContainsKey(DbDataTableName) Then
          If DbDataTable.Columns.Contains("SDO") Then
            Dim tb2 As DataTable = DbDataTable.Clone
            tb2.Columns.Remove("SDO")
            RetVal = New Xml.Serialization.XmlSerializer(tb2.GetType)
          Else
            RetVal = New Xml.Serialization.XmlSerializer(DbDataTable.GetType)
          End If
          pSerializerList.Add(DbDataTableName, RetVal)
        Else
          RetVal = pSerializerList(DbDataTableName)
        End If
      Else
        MessageAdd2("DbDataRow is ungültig, Fehler bei Erstellung XML-Serializer.")
        RetVal = Nothing
      End If
      Return RetVal
    End Function

    ''' <summary>
    ''' Shared overload: on first use of a name it checks the name and fetches one row to build the
    ''' serializer, so the database must be reachable then; later calls are served from the cache.
    ''' </summary>
    Friend Shared Function getSerializer(ByVal TableName As String) As Xml.Serialization.XmlSerializer
      Dim RetVal As Xml.Serialization.XmlSerializer = Nothing
      If pSerializerList Is Nothing Then pSerializerList = New Dictionary(Of String, Xml.Serialization.XmlSerializer)
      If Not pSerializerList.ContainsKey(TableName) Then
        ' The name is checked before it is joined into the SQL text, which limits it to an
        ' identifier or a schema-qualified identifier.
        If Not isTableIdentifier(TableName) Then
          Throw New ArgumentException("Ungültiger Tabellenname: '" & TableName & "'.", "TableName")
        End If
        Dim dt As DataTable = ValisDbConnect.getData("SELECT * FROM " & TableName & " WHERE ROWNUM=1", False, True, TableName, False, False, True)
        If dt.Columns.Contains("SDO") Then
          dt.Columns.Remove("SDO")
          RetVal = New Xml.Serialization.XmlSerializer(dt.GetType)
        Else
          RetVal = New Xml.Serialization.XmlSerializer(dt.GetType)
        End If
        pSerializerList.Add(TableName, RetVal)
      Else
        RetVal = pSerializerList(TableName)
      End If
      Return RetVal
    End Function

    Private Shared Function isTableIdentifier(ByVal TableName As String) As Boolean
      If String.IsNullOrEmpty(TableName) Then Return False
      ' Accepts names such as ABC_1 or SCHEMA.TAB$ and rejects names that start with a digit,
      ' contain spaces or have more than one dot.
      Return System.Text.RegularExpressions.Regex.IsMatch(TableName,
               "^[A-Za-z][A-Za-z0-9_$#]*(\.[A-Za-z][A-Za-z0-9_$#]*)?$")
    End Function

    Public Function getXRecKey() As String
      Return getXRecKey(DbDataTableName, DbID)
    End Function

    ''' <summary>
    ''' All records of one table share this prefix, so getGisDataFromEntity can match any ID with a
    ''' trailing wildcard; table T with ID 5 gives the key HMapDB$$T$$5.
    ''' </summary>
    Public Shared Function getXRecKeyPrefix(ByVal TableName As String) As String
      Return "HMapDB$$" & TableName & "$$"
    End Function

    Public Shared Function getXRecKey(ByVal TableName As String, ByVal ID As Integer) As String
      Return getXRecKeyPrefix(TableName) & ID.ToString
    End Function

#End Region

#End Region

  End Class
  '----------------------------------------------------------
End Class
'----------------------------------------------------------
