' Maps the version-specific Oracle tables of the Valis data model into cached admin objects, and
' declares a raster GIS type whose table name is the version prefix plus RASTER. getTables reads
' every LAYER or OBJ_TYPE column row from all_tab_columns once per connection IP, filters those
' rows to one version ID and builds one item per table name. Each table item looks up its object
' type in the OBJEKTTYP cache, and each object type, when it is built, pulls its fields from the
' OBJEKTTYPFELD cache. So building tables loads the types, and building the types loads the
' fields. resetValisAdminALL clears the type and field caches together, while the column cache is
' replaced only when the connection IP changes.
Imports TORTERIO.Oracle
Imports System.Data.OleDb
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools2
Imports TORTERIO.TORTERIOTools.WinApi

Imports TORTERIO.Interfaces

Partial Public Class HMapValis2

    '###################################################################################################
    '##### HMapValis2[Teilklasse] ALLE 'sonstigen' GIS-Objekttypen... Netze, Wasser, Gas etc... ########
    '###################################################################################################
  
    Public Class HMapValis_GisRaster
        Inherits HMapValis_GisObjBase_notSupported

        Public Const GisTableNamePrefix As String = "RASTER"
        Public Const ObjectTypeDisplayName As String = "Valis-RASTER" & " (x)"
        ''' <summary>
        ''' Reads the prefix again on every call and adds no separator, so the result follows
        ''' whichever version is active at call time.
        ''' </summary>
        Friend Shared Function getTableName() As String
            Return UC_ValisMain.SharedInstance.getVersionPrefix() & GisTableNamePrefix
        End Function

        Public Sub New()
            MyBase.New()

        End Sub

    End Class

End Class


''' <summary>
''' Shared entry points and nested caches for the Valis administration tables; every lookup here
''' gets the active version through getVID at call time.
''' </summary>
Public Class HMapValis2_AdminTables

    ''' <summary>
    ''' Current version number from the shared main control; the caches below compare its string
    ''' form with the VID they were filled for.
    ''' </summary>
    Public Shared Function getVID() As Integer
        Return UC_ValisMain.SharedInstance.getVersionNumber
    End Function

    Public Shared Function getProjName() As String
        Return UC_ValisMain.SharedInstance.getProjName
    End Function

    ''' <summary>
    ''' Drops the object-type and field caches so that the next getItems calls query both again for
    ''' the current version. The column cache in ValisAdmin_TableNameItem is not touched here; it
    ''' refreshes itself when the connection IP changes.
    ''' </summary>
    Public Shared Sub resetValisAdminALL()
        '##########################################################################
        '########## nach ValisDBConnect.setConn() muss alles
        ValisAdmin_ObjektTypItem.reset()
        ValisAdmin_ObjektTypFeldItem.reset()
    End Sub


    '###########################################################################################
    Public Class ValisAdmin_TableNameItem
        ''' <summary>
        ''' Full Oracle table name as read from all_tab_columns, also used as the dictionary key in
        ''' getTables.
        ''' </summary>
        Private pTableName As String
        ''' <summary>
        ''' Version ID text between the first and second underscore of the table name.
        ''' </summary>
        Private pTableID As String
        ''' <summary>
        ''' Filled lazily by getColumnNames; stays Nothing until a query returns a table.
        ''' </summary>
        Private pColumnNames As List(Of String) = Nothing
        ''' <summary>
        ''' Decides the split between GIS tables and object-data tables in getTables_GisOnly and
        ''' getTables_ObjectsOnly.
        ''' </summary>
        Private pHasColumnLAYER As Boolean = False
        Private pHasColumnOBJTYPE As Boolean = False
        Private pTableNameWithoutVersion As String
        ''' <summary>
        ''' Matching OBJEKTTYP entry found by the name without version, or Nothing when the type
        ''' list is missing or has no such name.
        ''' </summary>
        Private pObjektTyp As ValisAdmin_ObjektTypItem = Nothing

        Private Const pValisTableNames_SqlStr As String = "SELECT table_name,column_name from all_tab_columns WHERE ((column_name = 'LAYER') or (column_name = 'OBJ_TYPE')) and (table_name like 'V\_<ID>\_%' escape '\')"
        Private Const pAllTableNames_SqlStr As String = "SELECT table_name,column_name from all_tab_columns WHERE ((column_name = 'LAYER') or (column_name = 'OBJ_TYPE')) and (table_name like 'V\_%' escape '\')"
        ''' <summary>
        ''' Rows for the tables of all versions, shared by every instance; valid only together with
        ''' pAllTables_CachedIP.
        ''' </summary>
        Private Shared pAllTables_Chached As System.Data.DataTable = Nothing
        ''' <summary>
        ''' IP of the connection the cache was filled from; an empty string marks the cache as
        ''' unset.
        ''' </summary>
        Private Shared pAllTables_CachedIP As String = ""

        ''' <summary>
        ''' Expects a row with TABLE_NAME and COLUMN_NAME, as returned by the all_tab_columns query.
        ''' </summary>
        Public Sub New(ByRef Row As System.Data.DataRow)
            pTableName = Row("TABLE_NAME").ToString
            ' Each all_tab_columns row carries only one column name, so only one of the two flags
            ' is set per item. A table with both LAYER and OBJ_TYPE gives two rows with the same
            ' TABLE_NAME, and getTables then merges their flags into one item.
            pHasColumnLAYER = (Row("COLUMN_NAME").ToString.ToUpper = "LAYER") 'wenn nicht vorhanden, dann muss es eine Objekttabelle sein
            pHasColumnOBJTYPE = (Row("COLUMN_NAME").ToString.ToUpper = "OBJ_TYPE") 'wenn nicht vorhanden, dann muss es eine Objekttabelle sein
            ' For V_12_LEITUNG, Split gives V, 12 and LEITUNG, so the ID is 12. The 1-based Mid
            ' below then starts at 2 + 4 = 6, just past V_12_, which gives LEITUNG. Names reaching
            ' this point match V_<VID>_%, so index 1 exists.
            pTableID = TableName.Split("_")(1) 'Alle Tabellen haben das Präfix "V_<TABLE_ID>_"
            'pTableNameWithoutVersion: 'Hierin kommt der eigentlich Tabellenname ohne Versionskennung vor
            'aus "V_<TABLE_ID>_<TABLECLASS>" wird "<TABLECLASS>"
            pTableNameWithoutVersion = Mid(pTableName, pTableID.Length + 4)
            'pObjektTyp: Eintrag in der Tabelle "OBJEKTTYP" zu dieser Version (damit der Objekttyp auch innerhalb einer Version wechseln kann)
            Dim objTypen As Dictionary(Of String, ValisAdmin_ObjektTypItem) = ValisAdmin_ObjektTypItem.getItems
            ' getItems may run the OBJEKTTYP query for the first table item after a reset; later
            ' items reuse its cache.
            If (Not objTypen Is Nothing) AndAlso objTypen.ContainsKey(pTableNameWithoutVersion) Then
                pObjektTyp = objTypen(pTableNameWithoutVersion)
            End If
        End Sub

        Public ReadOnly Property TableName() As String
            Get
                Return pTableName
            End Get
        End Property
        Public ReadOnly Property TableID() As String
            Get
                Return pTableID
            End Get
        End Property
        Public ReadOnly Property ObjektTyp() As ValisAdmin_ObjektTypItem
            Get
                Return pObjektTyp
            End Get
        End Property

        ''' <summary>
        ''' Loads the column names once per item from USER_TAB_COLUMNS and keeps them. If the query
        ''' returns no table, Nothing is returned and the next call tries again.
        ''' </summary>
        Public Function getColumnNames() As List(Of String)
            If pColumnNames Is Nothing Then
                ' Doubling single quotes keeps a name containing an apostrophe inside the SQL
                ' literal.
                Dim sqlstr As String = "SELECT column_name FROM USER_TAB_COLUMNS WHERE table_name = '" & pTableName.Replace("'", "''") & "'"
                Dim tb As System.Data.DataTable = ValisDbConnect.getData(sqlstr, False, False, "COLUMNS", False, False, True)
                If Not tb Is Nothing Then
                    pColumnNames = New List(Of String)
                    For Each Row As System.Data.DataRow In tb.Rows
                        pColumnNames.Add(Row("column_name").ToString)
                    Next
                End If
            End If
            Return pColumnNames
        End Function

        ''' <summary>
        ''' A table with both LAYER and OBJ_TYPE counts as a GIS table here, because only the LAYER
        ''' flag is checked.
        ''' </summary>
        Public Function isGeomDisplayTable() As Boolean
            Return pHasColumnLAYER
        End Function

        ''' <summary>
        ''' Returns the tables of version VID keyed by full table name, reusing the column cache for
        ''' all versions while the connection IP is unchanged. The result is never Nothing: on
        ''' failure it is empty or partial and a message is logged, shown as a message box only when
        ''' outputErrMsg is True.
        ''' </summary>
        Public Shared Function getTables(ByVal VID As Integer, Optional ByVal resetConnection As Boolean = False, Optional ByVal outputMsgBox As Boolean = False, Optional ByVal outputErrMsg As Boolean = False) As Dictionary(Of String, ValisAdmin_TableNameItem)
            Dim neueListe As New Dictionary(Of String, ValisAdmin_TableNameItem) 'es wird über das Prefix "V_<TABLE_ID>_" eingelesen
            '
            '########## nach ValisDBConnect.setConn() muss alles
            Dim actConn As ValisDbConnect = ValisDbConnect.getDbConn(resetConnection, outputMsgBox, outputErrMsg)
            ' The cache counts as a hit only when it exists, a connection exists and that
            ' connection's IP equals the one stored at fill time; every other case reloads.
            If (Not pAllTables_Chached Is Nothing) AndAlso (Not actConn Is Nothing) AndAlso (pAllTables_CachedIP = actConn.DBConnIP) Then
                'Name und IP der Datenbank passt noch
            Else
                ' The inner Try swallows errors from Clear and Dispose, and the Finally resets
                ' both cache fields anyway, so a reload always starts from an unset cache.
                Try
                    Try
                        'bei wechsel der Datenbank neue Felder hinzu laden:
                        If Not pAllTables_Chached Is Nothing Then
                            pAllTables_Chached.Clear()
                            pAllTables_Chached.Dispose()
                            pAllTables_Chached = Nothing
                            pAllTables_CachedIP = ""
                        End If

                    Catch ex As Exception
                        'nop;
                    End Try
                Finally
                    pAllTables_Chached = Nothing
                    pAllTables_CachedIP = ""
                End Try
                Try
                    ' The query covers every V_ table of every version, so one load serves any VID
                    ' until the IP changes.
                    Dim tb As System.Data.DataTable = ValisDbConnect.getData(pAllTableNames_SqlStr, False, False, "V_xx_TABLENAMES_TEMP", resetConnection, outputMsgBox, outputErrMsg) 'resetConnection: wenn TRUE, dann wird die DB-Connection neu generiert
                    ' An empty result is not cached, so the next call queries again.
                    If (Not tb Is Nothing) AndAlso (tb.Rows.Count > 0) Then
                        pAllTables_Chached = tb
                        pAllTables_CachedIP = actConn.DBConnIP
                    Else
                        If outputErrMsg Then
                            TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen", Nothing, TORTERIOMessaging.MsgTypes.Err Or TORTERIOMessaging.MsgTypes.MsgBox, False, Nothing)
                        Else
                            TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                        End If
                    End If
                Catch ex As Exception
                    If outputErrMsg Then
                        TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen (2)", ex, TORTERIOMessaging.MsgTypes.Err Or TORTERIOMessaging.MsgTypes.MsgBox, False, Nothing)
                    Else
                        TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen (2)", ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                    End If
                End Try
            End If
            If (Not pAllTables_Chached Is Nothing) AndAlso (Not actConn Is Nothing) AndAlso (pAllTables_CachedIP = actConn.DBConnIP) Then
                ' In DataTable.Select only % and * act as LIKE wildcards, so the underscores match
                ' literally: for VID 1 the filter V_1_% takes V_1_ROHR but not V_12_ROHR.
                Dim StrIntro As String = "TABLE_NAME like 'V_" & VID & "_%'"
                Dim rowsSelected() As System.Data.DataRow = pAllTables_Chached.Select(StrIntro)
                If (Not rowsSelected Is Nothing) AndAlso (rowsSelected.Length > 0) Then
                    For Each r As System.Data.DataRow In rowsSelected
                        Dim neueTabelle As New ValisAdmin_TableNameItem(r)
                        ' The first item is kept and only its flags are widened, so the second
                        ' item's object-type lookup is discarded.
                        If neueListe.ContainsKey(neueTabelle.pTableName) Then
                            Dim vorhanden As ValisAdmin_TableNameItem = neueListe(neueTabelle.pTableName)
                            vorhanden.pHasColumnLAYER = vorhanden.pHasColumnLAYER OrElse neueTabelle.pHasColumnLAYER
                            vorhanden.pHasColumnOBJTYPE = vorhanden.pHasColumnOBJTYPE OrElse neueTabelle.pHasColumnOBJTYPE
                        Else
                            neueListe.Add(neueTabelle.pTableName, neueTabelle)
                        End If
                    Next
                Else
                    ' Reached when the version has no table with a LAYER or OBJ_TYPE column, for
                    ' example an unknown VID.
                    If outputErrMsg Then
                        TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen (4) für ID: " & VID, Nothing, TORTERIOMessaging.MsgTypes.Err Or TORTERIOMessaging.MsgTypes.MsgBox, False, Nothing)
                    Else
                        TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen (4) für ID: " & VID, Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                    End If
                End If
            Else
                ' Reached when no cache could be filled, or when the connection is missing or has
                ' a different IP from the one stored with the cache.
                If outputErrMsg Then
                    TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen (3)", Nothing, TORTERIOMessaging.MsgTypes.Err Or TORTERIOMessaging.MsgTypes.MsgBox, False, Nothing)
                Else
                    TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen (3)", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End If
            End If
            Return neueListe
        End Function

        ''' <summary>
        ''' Tables of the current version whose LAYER flag is False; because the query only returns
        ''' tables with LAYER or OBJ_TYPE, these are the tables with OBJ_TYPE only. Each call runs
        ''' getTables, which may hit the database.
        ''' </summary>
        Public Shared Function getTables_ObjectsOnly() As Dictionary(Of String, ValisAdmin_TableNameItem)
            Dim tbDict As New Dictionary(Of String, ValisAdmin_TableNameItem)
            For Each Item As ValisAdmin_TableNameItem In getTables(getVID).Values
                If Item.isGeomDisplayTable Then
                Else
                    tbDict.Add(Item.TableName, Item)
                End If
            Next
            Return tbDict
        End Function
        ''' <summary>
        ''' Tables of the current version that have a LAYER column, including those that also have
        ''' OBJ_TYPE.
        ''' </summary>
        Public Shared Function getTables_GisOnly() As Dictionary(Of String, ValisAdmin_TableNameItem)
            Dim tbDict As New Dictionary(Of String, ValisAdmin_TableNameItem)
            For Each Item As ValisAdmin_TableNameItem In getTables(getVID).Values
                If Item.isGeomDisplayTable Then
                    tbDict.Add(Item.TableName, Item)
                Else
                End If
            Next
            Return tbDict
        End Function

        ''' <summary>
        ''' Classifies a DataTable that is already loaded by its columns, with LAYER taking
        ''' precedence over OBJ_TYPE. With neither column it always shows an error message box and
        ''' returns False, so callers cannot tell that case from an object table by the result
        ''' alone.
        ''' </summary>
        Public Shared Function isGeomDisplayTable(ByRef Tb As System.Data.DataTable) As Boolean
            'Ist es eine Geometree-Anzeige-Tabell-.. 
            '   bzw. nicht eine Objektdaten-Tabelle
            '   wenn weder "LAYER" noch "OBJEKT_TYPE" vorhanden, dann War-Tabelle unbrauchbar
            '   wenn "LAYER" vorhanden ist, dann muss es eine GIS-Tabelle sein
            '   wenn "OBJ_TYPE" vorhanden ist, dann muss es eine .. NICHT-GIS-Tabelle sein
            Dim myResult As Boolean = False
            If Tb.Columns.Contains("LAYER") Then
                myResult = True
            ElseIf Tb.Columns.Contains("OBJ_TYPE") Then
                myResult = False
            Else
                TORTERIOMessaging.MessageAdd2("Fehler bei Auswertung des Tabellentyps (GIS oder Objektdaten)", Nothing, TORTERIOMessaging.MsgTypes.Err Or TORTERIOMessaging.MsgTypes.MsgBox, False, Nothing)
            End If
            Return myResult
        End Function
    End Class


    '###########################################################################################
    Public Class ValisAdmin_ObjektTypItem
        ''' <summary>
        ''' These fields mirror one OBJEKTTYP row; the values are assigned by implicit conversion,
        ''' so a DBNull or non-numeric value in a numeric column throws in the constructor.
        ''' </summary>
        Private pID As Integer
        Private pName As String
        Private pLage As Integer
        Private pVersion As Integer
        Private pUserErstellt As Integer
        Private pDatumErstellt As Date
        Private pUserGeaendert As Integer
        Private pDatumGeaendert As Date
        Private pLaenge As Integer
        Private pFeldAnzahl As Integer
        Private pIndexAnzahl As Integer
        ''' <summary>
        ''' Fields of this type keyed by NUMMER, so iteration runs in field-number order.
        ''' </summary>
        Private pObjektTypFelder As New SortedList(Of Integer, ValisAdmin_ObjektTypFeldItem)

        Private Const pValisObjektTyp_SqlStr As String = "SELECT * FROM V_<ID>_OBJEKTTYP ORDER BY ID"
        ''' <summary>
        ''' VID the type cache was filled for, as text; empty after reset.
        ''' </summary>
        Private Shared pValisObjektTyp_CachedVID As String = ""
        ''' <summary>
        ''' Types of one version keyed by NAME, which ValisAdmin_TableNameItem matches against the
        ''' table name without its version prefix.
        ''' </summary>
        Private Shared pValisObjektTyp_Cached As Dictionary(Of String, ValisAdmin_ObjektTypItem) = Nothing

        ''' <summary>
        ''' Builds one type from an OBJEKTTYP row and attaches its fields. A conversion error or a
        ''' duplicate field number throws out of here, and getItems then logs the error and skips
        ''' the row.
        ''' </summary>
        Public Sub New(ByRef Row As System.Data.DataRow)
            pID = Row("ID")
            pName = Row("NAME").ToString
            pLage = Row("LAGE")
            pVersion = Row("VERSION")
            pUserErstellt = Row("USER_ERSTELLT")
            pDatumErstellt = Row("DATUM_ERSTELLT")
            pUserGeaendert = Row("USER_GEAENDERT")
            pDatumGeaendert = Row("DATUM_GEAENDERT")
            pLaenge = Row("LAENGE")
            pFeldAnzahl = Row("FELD_ANZ")
            pIndexAnzahl = Row("INDEX_ANZ")
            'pObjektTypFelder: Einträge in der Tabelle "OBJEKTTYPFELDER" zu diesem Objekttyp(V. V_<table_ID>_OBJEKTTYP..)
            Dim felder As List(Of ValisAdmin_ObjektTypFeldItem) = ValisAdmin_ObjektTypFeldItem.getItems(False)
            If Not felder Is Nothing Then
                For Each item As ValisAdmin_ObjektTypFeldItem In felder
                    If item.OBJTYP_ID = pID Then
                        ' SortedList.Add throws when this type has a second field with the same
                        ' NUMMER.
                        pObjektTypFelder.Add(item.NUMMER, item)
                    End If
                Next
            End If
        End Sub

        Public ReadOnly Property ObjektTypFelder() As SortedList(Of Integer, ValisAdmin_ObjektTypFeldItem)
            Get
                Return pObjektTypFelder
            End Get
        End Property

        ''' <summary>
        ''' Returns the cached types when they were loaded for the current VID and resetConnection
        ''' is False; otherwise it queries V_&lt;VID&gt;_OBJEKTTYP and rebuilds the dictionary. If
        ''' the query yields no table, the cache and its VID stay as they were and are returned
        ''' unchanged.
        ''' </summary>
        Public Shared Function getItems(Optional ByVal resetConnection As Boolean = False, Optional ByVal outputMsgBox As Boolean = False, Optional ByVal outputErrMsg As Boolean = False) As Dictionary(Of String, ValisAdmin_ObjektTypItem)
            If (Not pValisObjektTyp_Cached Is Nothing) AndAlso (pValisObjektTyp_CachedVID = getVID.ToString) AndAlso (Not resetConnection) Then
                Return pValisObjektTyp_Cached
            End If
            Try
                Dim sqlstr As String = pValisObjektTyp_SqlStr.Replace("<ID>", getVID.ToString)
                Dim tbShema As System.Data.DataTable = ValisDbConnect.getData(sqlstr, False, False, "V_xx_OBJEKTTYP_TEMP", resetConnection, outputMsgBox, outputErrMsg)
                If Not tbShema Is Nothing Then
                    ' Unlike the field cache, an empty result still produces an empty dictionary,
                    ' which is cached.
                    pValisObjektTyp_Cached = New Dictionary(Of String, ValisAdmin_ObjektTypItem)
                    For Each r As System.Data.DataRow In tbShema.Rows
                        Try
                            Dim neueTabelle As New ValisAdmin_ObjektTypItem(r)
                            ' A second row with a NAME that already exists makes Add throw; the
                            ' per-row catch logs it and keeps the first.
                            pValisObjektTyp_Cached.Add(neueTabelle.pName, neueTabelle)
                        Catch ex As Exception
                            If outputErrMsg Then
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYP'".Replace("<ID>", getVID.ToString), ex, TORTERIOMessaging.MsgTypes.Err Or TORTERIOMessaging.MsgTypes.MsgBox, False, Nothing)
                            Else
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYP'".Replace("<ID>", getVID.ToString), ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                            End If
                        End Try
                    Next
                    ' Set after the loop, so rows that failed do not stop the cache from counting
                    ' as current.
                    pValisObjektTyp_CachedVID = getVID.ToString
                    tbShema.Dispose()
                    tbShema = Nothing
                End If
            Catch ex As Exception
                If outputErrMsg Then
                    TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYP'".Replace("<ID>", getVID.ToString), ex, TORTERIOMessaging.MsgTypes.Err Or TORTERIOMessaging.MsgTypes.MsgBox, False, Nothing)
                Else
                    TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYP'".Replace("<ID>", getVID.ToString), ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End If
            End Try
            Return pValisObjektTyp_Cached
        End Function

        ''' <summary>
        ''' After this, getItems queries again on its next call whatever the VID.
        ''' </summary>
        Public Shared Sub reset()
            If Not pValisObjektTyp_Cached Is Nothing Then
                pValisObjektTyp_Cached = Nothing
            End If
            pValisObjektTyp_CachedVID = ""
        End Sub
    End Class


    '###########################################################################################
    Public Class ValisAdmin_ObjektTypFeldItem
        ''' <summary>
        ''' These fields mirror one OBJEKTTYPFELD row; OBJTYP_ID links the field to
        ''' ObjektTypItem.pID, and NUMMER orders it within that type.
        ''' </summary>
        Private pNummer As Integer
        Private pObjTyp_ID As Integer
        Private pName As String
        Private pMsk As String
        Private pTyp As Integer
        Private pWert As String
        Private pCol As Integer
        Private pRow As Integer

        Private Const pValisObjektTypFeld_SqlStr As String = "SELECT * FROM V_<ID>_OBJEKTTYPFELD ORDER BY NUMMER"
        Private Shared pValisObjektTypFeld_CachedVID As String = ""
        ''' <summary>
        ''' Fields of all types of one version in NUMMER order; the ObjektTypItem constructor
        ''' filters them per type.
        ''' </summary>
        Private Shared pValisObjektTypFeld_Cached As List(Of ValisAdmin_ObjektTypFeldItem) = Nothing

        ''' <summary>
        ''' The implicit conversions throw on DBNull or non-numeric values in NUMMER, OBJTYP_ID,
        ''' TYP, COL or ROW, while the text columns go through ToString.
        ''' </summary>
        Public Sub New(ByRef Row As System.Data.DataRow)
            pNummer = Row("NUMMER")
            pObjTyp_ID = Row("OBJTYP_ID")
            pName = Row("NAME").ToString
            pMsk = Row("MSK").ToString
            pTyp = Row("TYP")
            pWert = Row("WERT").ToString
            pCol = Row("COL")
            pRow = Row("ROW")
        End Sub

        Public ReadOnly Property NUMMER() As Integer
            Get
                Return pNummer
            End Get
        End Property
        Public ReadOnly Property OBJTYP_ID() As Integer
            Get
                Return pObjTyp_ID
            End Get
        End Property
        Public ReadOnly Property NAME() As String
            Get
                Return pName
            End Get
        End Property
        Public ReadOnly Property MSK() As String
            Get
                Return pMsk
            End Get
        End Property
        Public ReadOnly Property TYP() As Integer
            Get
                Return pTyp
            End Get
        End Property
        Public ReadOnly Property WERT() As String
            Get
                Return pWert
            End Get
        End Property

        ''' <summary>
        ''' Same caching rule as ObjektTypItem.getItems: the list is reused when it was filled for
        ''' the current VID and resetConnection is False.
        ''' </summary>
        Public Shared Function getItems(Optional ByVal resetConnection As Boolean = False, Optional ByVal outputMsgBox As Boolean = False, Optional ByVal outputErrMsg As Boolean = False) As List(Of ValisAdmin_ObjektTypFeldItem)
            If (Not pValisObjektTypFeld_Cached Is Nothing) AndAlso (pValisObjektTypFeld_CachedVID = getVID.ToString) AndAlso (Not resetConnection) Then
                Return pValisObjektTypFeld_Cached
            End If
            Try
                Dim sqlstr As String = pValisObjektTypFeld_SqlStr.Replace("<ID>", getVID.ToString)
                Dim tbShema As System.Data.DataTable = ValisDbConnect.getData(sqlstr, False, False, "V_xx_OBJEKTTYP_TEMP", resetConnection, outputMsgBox, outputErrMsg)
                ' Zero rows set neither the cache nor its VID, so the next call queries again;
                ' this repeats for each type that is built.
                If Not tbShema Is Nothing AndAlso (tbShema.Rows.Count > 0) Then
                    pValisObjektTypFeld_Cached = New List(Of ValisAdmin_ObjektTypFeldItem)
                    For Each r As System.Data.DataRow In tbShema.Rows
                        Try
                            Dim neueTabelle As New ValisAdmin_ObjektTypFeldItem(r)
                            pValisObjektTypFeld_Cached.Add(neueTabelle)
                        Catch ex As Exception
                            If outputErrMsg Then
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYPFELD'".Replace("<ID>", getVID.ToString), ex, TORTERIOMessaging.MsgTypes.Err Or TORTERIOMessaging.MsgTypes.MsgBox, False, Nothing)
                            Else
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYPFELD'".Replace("<ID>", getVID.ToString), ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                            End If
                        End Try
                    Next
                    pValisObjektTypFeld_CachedVID = getVID.ToString
                    tbShema.Dispose()
                    tbShema = Nothing
                End If
            Catch ex As Exception
                If outputErrMsg Then
                    TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYP'".Replace("<ID>", getVID.ToString), ex, TORTERIOMessaging.MsgTypes.Err Or TORTERIOMessaging.MsgTypes.MsgBox, False, Nothing)
                Else
                    TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYP'".Replace("<ID>", getVID.ToString), ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End If
            End Try
            ' Returns Nothing when no load has filled the cache since the last reset.
            Return pValisObjektTypFeld_Cached
        End Function

        ''' <summary>
        ''' Forces the next getItems call to query again; ObjektTypItem objects that are already
        ''' built keep their field lists.
        ''' </summary>
        Public Shared Sub reset()
            If Not pValisObjektTypFeld_Cached Is Nothing Then
                pValisObjektTypFeld_Cached = Nothing
            End If
            pValisObjektTypFeld_CachedVID = ""
        End Sub

    End Class

End Class
