Imports TORTERIO.TORTERIOTools.TORTERIOStringLib.TORTERIOString
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports Oracle.DataAccess.Client

''' <summary>
''' An instance carries one OracleConnection; the Shared members hold the single reused instance,
''' the GIS table caches and the query helpers built on getData.
''' </summary>
Public Class ValisDbConnect
    ''' <summary>
    ''' getData does not read cells of a column with exactly this name, so they stay unset in the
    ''' returned rows whatever the query delivers for them.
    ''' </summary>
    Public Const ColumnName_TORTERIOSpatialObject As String = "TORTERIO_SpatialObject"

    Public Const ValisTableName_OBJEKTTYP As String = "V_<ID>_OBJEKTTYP"

    ''' <summary>
    ''' Set only by getDbConn when it builds an instance, and disposed and cleared by
    ''' connectionCheck after a failed test; the connection is not opened when it is built, so each
    ''' caller opens it and closes it again when done.
    ''' </summary>
    Private pOraConn As OracleConnection = Nothing
    ''' <summary>
    ''' The connection properties hold no per-instance state: each one reads and writes the
    ''' application settings, so every instance reports the values last stored, and a value set here
    ''' stays in memory only until My.Settings.Save is called.
    ''' </summary>
    Friend Property DBConnIP As String
        Get
            Return My.Settings.VALIS_ORA_ConnIP
        End Get
        Set(value As String)
            My.Settings.VALIS_ORA_ConnIP = value
        End Set
    End Property

    Friend Property DBConnPort As String
        Get
            Return My.Settings.VALIS_ORA_ConnPort
        End Get
        Set(value As String)
            My.Settings.VALIS_ORA_ConnPort = value
        End Set
    End Property

    Friend Property DBSID As String
        Get
            Return My.Settings.VALIS_ORA_SID
        End Get
        Set(value As String)
            My.Settings.VALIS_ORA_SID = value
        End Set
    End Property

    Friend Property DBLoginUser As String
        Get
            Return My.Settings.VALIS_ORA_LoginUser
        End Get
        Set(value As String)
            My.Settings.VALIS_ORA_LoginUser = value
        End Set
    End Property

    Friend Property DBLoginPwd As String
        Get
            Return My.Settings.VALIS_ORA_LoginPwd
        End Get
        Set(value As String)
            My.Settings.VALIS_ORA_LoginPwd = value
        End Set
    End Property

    Friend ReadOnly Property OraConn As OracleConnection
        Get
            Return pOraConn
        End Get
    End Property

    ''' <summary>
    ''' True as soon as an OracleConnection object exists; it says nothing about whether the
    ''' database can be reached or whether the connection is open.
    ''' </summary>
    Friend ReadOnly Property isValid As Boolean
        Get
            Return Not pOraConn Is Nothing
        End Get
    End Property

    Private Const CoordRemove5MIO As Boolean = False

    ''' <summary>
    ''' Builds the full TCP descriptor inline, so no local alias lookup is involved. Example: host
    ''' dbhost, port 1521 and SID ORCL give Data
    ''' Source=(DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST=dbhost)(PORT=1521))(CONNECT_DATA=(SID=ORCL))).
    ''' The values are inserted as given.
    ''' </summary>
    Private Shared Function getConnStr(User As String, PWD As String, HostIP As String, Port As String, SID As String) As String
        Dim cString As String = ""
        cString = cString & "User Id=" & User & ";"
        cString = cString & "Password=" & PWD & ";"
        cString = cString & "Data Source=(DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST=" & HostIP & ")(PORT=" & Port & "))(CONNECT_DATA=(SID=" & SID & ")));"
        Return cString
    End Function

    ''' <summary>
    ''' Convenience overload that takes all five connection values from the stored settings.
    ''' </summary>
    Friend Shared Function getDbConn(ResetConnection As Boolean, outputMsgBox As Boolean, outputErrMsg As Boolean) As ValisDbConnect
        Return getDbConn(My.Settings.VALIS_ORA_LoginUser, My.Settings.VALIS_ORA_LoginPwd, My.Settings.VALIS_ORA_ConnIP, My.Settings.VALIS_ORA_ConnPort, My.Settings.VALIS_ORA_SID, ResetConnection, outputMsgBox, outputErrMsg)
    End Function

    ''' <summary>
    ''' The one instance reused by later getDbConn calls; it is replaced whenever a new instance is
    ''' built and set to Nothing after each failed attempt.
    ''' </summary>
    Private Shared pSharedInstance As ValisDbConnect = Nothing
    Friend Shared Function getDbConn(UserName As String, Pwd As String, IP As String, Port As String, SID As String,
                                      ResetConnection As Boolean, outputMsgBox As Boolean, outputErrMsg As Boolean) As ValisDbConnect
        Dim pConn As ValisDbConnect = Nothing
        ' Because the instance properties read the settings, this compares the arguments with the
        ' currently stored values rather than with values captured per instance. Reuse needs all
        ' five to match and ResetConnection to be False; any difference builds a new connection.
        If ResetConnection = False AndAlso Not pSharedInstance Is Nothing _
       AndAlso pSharedInstance.isValid _
       AndAlso UserName = pSharedInstance.DBLoginUser AndAlso Pwd = pSharedInstance.DBLoginPwd _
       AndAlso IP = pSharedInstance.DBConnIP AndAlso Port = pSharedInstance.DBConnPort AndAlso SID = pSharedInstance.DBSID Then
            '# Bereits bestehne verbindung verwenden
            pConn = pSharedInstance
        Else
            '# neue Verbindung aufbauen
            Try
                ' The password is the only value allowed to be empty or blank; a missing user,
                ' host, port or SID skips the connection and reports invalid settings instead.
                If Not String.IsNullOrWhiteSpace(UserName) _
               AndAlso Not String.IsNullOrWhiteSpace(IP) _
               AndAlso Not String.IsNullOrWhiteSpace(Port) _
               AndAlso Not String.IsNullOrWhiteSpace(SID) Then
                    '# Settings sind vorhanden
                    Dim ConnStr As String = getConnStr(UserName, Pwd, IP, Port, SID)
                    Dim pOraSqlConn As New OracleConnection(ConnStr)
                    If Not pOraSqlConn Is Nothing Then
                        ' The new values are written to the settings and saved at once, so a
                        ' successful build also changes the defaults used by the first overload,
                        ' and the new instance becomes the shared one.
                        Dim nDBConn As New ValisDbConnect
                        nDBConn.pOraConn = pOraSqlConn
                        nDBConn.DBLoginUser = UserName
                        nDBConn.DBLoginPwd = Pwd
                        nDBConn.DBConnIP = IP
                        nDBConn.DBConnPort = Port
                        nDBConn.DBSID = SID
                        My.Settings.Save()
                        pSharedInstance = nDBConn

                        pConn = nDBConn
                    Else
                        If outputErrMsg Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error connecting to OracleDB",, MsgTypes.Exception)
                        If outputMsgBox Then MsgBox("Error connecting to OracleDB")
                        pSharedInstance = Nothing
                    End If
                Else
                    ' While the main control reports that it is initializing, invalid settings are
                    ' logged only as a warning and no message box appears.
                    If Not UC_ValisMain.ValisIsInitializing Then
                        If outputErrMsg Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error connecting to OracleDB (Database settings not valid)",, MsgTypes.Exception)
                        If outputMsgBox Then MsgBox("Error connecting to OracleDB (Database settings not valid)")
                    Else
                        If outputErrMsg Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error connecting to OracleDB (Database settings not valid)",, MsgTypes.Warning)
                    End If
                    pSharedInstance = Nothing
                End If
            Catch ex As Exception
                ' Any exception while building is logged when outputErrMsg is set, and the method
                ' returns Nothing with the shared instance cleared.
                If outputErrMsg Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error connecting to OracleDB (2)", ex, MsgTypes.Exception)
                pSharedInstance = Nothing
            End Try
        End If
        ' Nothing whenever no connection object could be built, so callers have to check before
        ' use.
        Return pConn
    End Function

    ''' <summary>
    ''' Runs a statement that returns no rows on the shared connection. Errors, including a Nothing
    ''' from getDbConn, end in the catch, are logged with the SQL text and give False; the
    ''' connection is closed again in every case.
    ''' </summary>
    Public Shared Function runSqlStatement(SqlStr As String) As Boolean
        Dim pSuccess As Boolean = True
        Dim pOraConn As ValisDbConnect = Nothing
        Dim OraCommand As OracleCommand = Nothing
        Try
            pOraConn = getDbConn(False, False, True)
            ' The shared connection is closed at the end of each call, so it is normally closed
            ' here and opened anew.
            If pOraConn.OraConn.State <> ConnectionState.Open Then
                pOraConn.OraConn.Open()
            End If

            OraCommand = New OracleCommand(SqlStr, pOraConn.pOraConn)
            OraCommand.ExecuteNonQuery()
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei SqlStatement: '" & SqlStr & "'", ex, MsgTypes.Exception)
            pSuccess = False
        Finally
            If Not OraCommand Is Nothing Then OraCommand.Dispose()
            If Not pOraConn Is Nothing Then
                If Not pOraConn.pOraConn Is Nothing AndAlso pOraConn.pOraConn.State = ConnectionState.Open Then pOraConn.pOraConn.Close()
            End If
        End Try
        Return pSuccess
    End Function

    ''' <summary>
    ''' Returns a new DataTable named ReturnTableName with one row per result row, an empty table
    ''' when nothing matches, or Nothing when no connection can be had or anything throws outside
    ''' the per-cell handling. resetConnection True forces a fresh connection object from the stored
    ''' settings before the query.
    ''' </summary>
    Public Shared Function getData(SqlStr As String, EvalSpatialGeom As Boolean, convertVARRAY As Boolean, ReturnTableName As String, resetConnection As Boolean, outputMsgBox As Boolean, outputErrMsg As Boolean) As DataTable
        Dim ReturnTab As DataTable = Nothing
        Dim pOraConn As ValisDbConnect = Nothing
        Dim OraAdap As OracleDataAdapter = Nothing
        Dim OraDataRead As OracleDataReader = Nothing
        Dim OraCommand As OracleCommand = Nothing
        Try
            pOraConn = getDbConn(resetConnection, outputMsgBox, outputErrMsg)
            If Not pOraConn Is Nothing AndAlso pOraConn.isValid Then
                If pOraConn.pOraConn.State <> ConnectionState.Open Then
                    pOraConn.pOraConn.Open()
                End If
                OraAdap = New OracleDataAdapter(SqlStr, pOraConn.pOraConn)
                If Not OraAdap Is Nothing Then
                    Dim newTab As New DataTable(ReturnTableName)
                    ' FillSchema supplies only the column layout (names, mapped .NET types,
                    ' read-only flags); the rows are fetched separately below with a reader over
                    ' the same SQL, and values are copied by column index, so both must yield the
                    ' columns in the same order.
                    OraAdap.FillSchema(newTab, SchemaType.Mapped)
                    Dim colName_Spatilaobj As String = ""
                    ' No geometry handling happens here; asking for it only logs a note.
                    If EvalSpatialGeom Then
                        Debug.Print("EvalSpatialGeom not implemented (ValisDbConnect.getData (1))")
                        If outputErrMsg Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("'EvalSpatialGeom' nicht unterstützt")
                    End If

                    '# Durchgehen, ob VARRAY 
                    Dim ColNames_V_ARRAY_CONVERTED As List(Of String) = Nothing
                    If convertVARRAY Then
                        ColNames_V_ARRAY_CONVERTED = New List(Of String)

                        '# Durchgehen, ob VARRAY 
                        For Each pColumn As DataColumn In newTab.Columns
                            ' Columns whose .NET type derives from System.Array are retyped to
                            ' String before any row is added, so the joined text fits the column.
                            ' Only names recorded here are converted later.
                            If pColumn.DataType.BaseType.Equals(GetType(System.Array)) Then
                                pColumn.DataType = GetType(String)
                                ColNames_V_ARRAY_CONVERTED.Add(pColumn.ColumnName)
                            End If
                        Next
                    End If

                    OraCommand = New OracleCommand(SqlStr, pOraConn.pOraConn)
                    OraDataRead = OraCommand.ExecuteReader
                    ' Each result row is built as an object array with one slot per schema column;
                    ' slots not filled stay Nothing.
                    Do While OraDataRead.Read
                        Dim newRow(newTab.Columns.Count - 1) As Object
                        Dim sdoTmp As HMapValisDbConnector.TORTERIOOraDefs.SdoGeometry = Nothing
                        Dim colIdx As Integer
                        For colIdx = 0 To newTab.Columns.Count - 1
                            ' The per-cell Try means one unreadable value only blanks that cell;
                            ' the row is still added.
                            Try
                                Dim ColName As String = newTab.Columns(colIdx).ColumnName
                                ' Clearing the read-only flag that FillSchema may set lets callers
                                ' change cell values in the returned table.
                                If newTab.Columns(colIdx).ReadOnly Then newTab.Columns(colIdx).ReadOnly = False
                                Select Case ColName
                                    Case colName_Spatilaobj
                                        sdoTmp = OraDataRead(colIdx)
                                        newRow(colIdx) = OraDataRead(colIdx)
                                    ' Cells of this column are not read at all, so they stay
                                    ' unset.
                                    Case ColumnName_TORTERIOSpatialObject
                                        Debug.Print("EvalSpatialGeom not implemented (ValisDbConnect.getData (2))")
                                    Case Else
                                        ' Array values become comma-separated text, e.g. an
                                        ' Integer() {3, 7, 9} becomes "3,7,9"; Double values are
                                        ' formatted with the current culture. Any other value type
                                        ' is stored unchanged, and a read error sets the cell to
                                        ' Nothing.
                                        If convertVARRAY AndAlso ColNames_V_ARRAY_CONVERTED.Contains(ColName) Then
                                            Dim vArrayReader As Object = Nothing
                                            Try
                                                vArrayReader = OraDataRead(colIdx)
                                                If vArrayReader Is Nothing Then
                                                    newRow(colIdx) = Nothing
                                                Else
                                                    If TypeOf vArrayReader Is Double() Then
                                                        newRow(colIdx) = String.Join(",", TryCast(vArrayReader, Double()))
                                                    ElseIf TypeOf vArrayReader Is Integer() Then
                                                        newRow(colIdx) = String.Join(",", TryCast(vArrayReader, Integer()))
                                                    Else
                                                        newRow(colIdx) = vArrayReader
                                                    End If
                                                End If
                                            Catch ex As Exception
                                                newRow(colIdx) = Nothing
                                            End Try
                                        Else
                                            newRow(colIdx) = OraDataRead(colIdx)
                                        End If
                                End Select
                            Catch ex As Exception
                                newRow(colIdx) = Nothing
                            End Try
                        Next
                        ' Rows.Add converts the values to the column types; a value that cannot be
                        ' converted throws here, reaches the outer catch, and the whole query then
                        ' returns Nothing.
                        newTab.Rows.Add(newRow)

                        sdoTmp = Nothing
                    Loop
                    ReturnTab = newTab
                Else
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Connection To database failed (3)")
                End If
            Else
                ' A missing connection is logged as an exception outside initialization and only
                ' as a warning during it.
                If UC_ValisMain.ValisIsInitializing Then
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error getting connection To database", , MsgTypes.Warning)
                Else
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error getting connection To database", , MsgTypes.Exception)
                End If
            End If
        Catch ex As Exception
            ' When UC_ValisMain.pIsInitializing is set, the failure is logged as information
            ' together with the SQL text; otherwise it is logged as an exception.
            If UC_ValisMain.pIsInitializing Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Connection To database failed (2)" & vbNewLine & "SqlStr: " & SqlStr, ex, MsgTypes.Information)
            Else
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Connection to database failed (2)" & vbNewLine & "SqlStr: " & SqlStr, ex, MsgTypes.Exception)
            End If
        Finally
            ' Command, reader and adapter are disposed; the shared connection is only closed, not
            ' disposed, so the next call can reopen the same object.
            If Not OraCommand Is Nothing Then OraCommand.Dispose()
            If Not OraDataRead Is Nothing Then OraDataRead.Dispose()
            If Not OraAdap Is Nothing Then OraAdap.Dispose()
            If Not pOraConn Is Nothing Then
                If Not pOraConn.pOraConn Is Nothing AndAlso pOraConn.pOraConn.State = ConnectionState.Open Then pOraConn.pOraConn.Close()
            End If
        End Try
        Return ReturnTab
    End Function

    ''' <summary>
    ''' Returns the column names of a table owned by the login user, or Nothing both when the query
    ''' fails and when the table has no columns or does not exist, so an empty list is never
    ''' returned. Single quotes in the name are doubled for the SQL literal, and the name is matched
    ''' exactly as the dictionary stores it.
    ''' </summary>
    Public Shared Function getTableColumns(TableName As String, toUpper As Boolean, outputMsgBox As Boolean, outputErrMsg As Boolean) As List(Of String)
        Dim retList As New List(Of String)
        Dim SqlStr As String = "SELECT column_name FROM USER_TAB_COLUMNS WHERE table_name = '" & Replace(TableName, "'", "''") & "'"
        Dim TB As DataTable = getData(SqlStr, False, False, "COLUMNS", False, outputMsgBox, outputErrMsg)
        If Not TB Is Nothing Then
            For Each tRow As DataRow In TB.Rows
                If toUpper Then
                    retList.Add(tRow("column_name").ToString.ToUpper)
                Else
                    retList.Add(tRow("column_name").ToString)
                End If
            Next
        End If
        If Not retList Is Nothing AndAlso retList.Count = 0 Then retList = Nothing
        Return retList
    End Function

    Friend Shared Function getTablePrefix(ByRef Row As DataRow) As String
        Dim TB As DataTable = Row.Table
        Return getTablePrefix(TB)
    End Function

    ''' <summary>
    ''' Returns the text up to the second underscore of the table name: V_12_GRAFIK gives V_12_. A
    ''' name without any underscore throws IndexOutOfRangeException on nameParts(1).
    ''' </summary>
    Friend Shared Function getTablePrefix(ByRef TB As DataTable) As String
        Dim tName As String = TB.TableName
        Dim nameParts As String() = tName.Split("_"c)
        Return nameParts(0) & "_" & nameParts(1) & "_"
    End Function

    ''' <summary>
    ''' Opens a new connection once to test it, never the shared one, whose settings the input
    ''' boxes are bound to. Only exception messages logged after lastMsgID are shown afterwards.
    ''' </summary>
    Friend Shared Function connectionCheck(UserName As String, Pwd As String, IP As String, Port As String, SID As String, HMapIsInitializing As Boolean, sendErrMsg As Boolean) As Boolean
        Dim retVal As Boolean = False
        Dim lastMsgID As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(MsgTypes.Exception)
        ' ResetConnection True makes getDbConn skip reuse and build a new instance from the given
        ' values; when that succeeds, the values are saved to the settings and the instance
        ' becomes the shared one before the test has even opened it.
        Dim testConn As ValisDbConnect = getDbConn(UserName, Pwd, IP, Port, SID, True, False, False)
        If Not testConn Is Nothing AndAlso testConn.isValid Then
            Try
                testConn.pOraConn.Open()
                ' The language set here applies only to this open session, which is closed right
                ' after.
                Dim sessionInfo As OracleGlobalization = testConn.pOraConn.GetSessionInfo
                sessionInfo.Language = "GERMAN"
                testConn.pOraConn.SetSessionInfo(sessionInfo)
                testConn.pOraConn.Close()
                retVal = True
                MsgBox("Connection successful")
            Catch ex As Exception
                If sendErrMsg Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Connection failed", ex, MsgTypes.Exception)
                ' After a failed open the connection is disposed and the shared instance cleared,
                ' so the next getDbConn builds a new one.
                If Not testConn.pOraConn Is Nothing Then
                    testConn.pOraConn.Dispose()
                    testConn.pOraConn = Nothing
                End If
                pSharedInstance = Nothing
            End Try
        Else
            ' Reached when getDbConn returned Nothing, e.g. for a blank user, host, port or SID;
            ' its own messages were suppressed by the False flags, so this is the only log entry.
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Connection failed",, MsgTypes.Exception)
        End If
        ' Shown only when sendErrMsg is True and only if new exception messages were logged since
        ' the test began.
        If lastMsgID < TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(MsgTypes.Exception) AndAlso sendErrMsg Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesShow(lastMsgID, MsgTypes.Exception, Nothing, True, False)
        Return retVal
    End Function

    ''' <summary>
    ''' Rebinds DestDGV to a fresh query result with array columns as text. The first binding lets
    ''' the grid auto-generate what it can; every DataColumn it did not create gets a
    ''' DGVTextBoxColumn at the same index; the final binding with auto-generation off keeps exactly
    ''' this column set.
    ''' </summary>
    Friend Shared Function fillDGV(SqlStr As String, ByRef DestDGV As DataGridView, ReturnTableName As String, ResetConnection As Boolean, outputMsgBox As Boolean, outputErrMsg As Boolean) As Boolean
        Dim retVal As Boolean = True
        Try
            DestDGV.SuspendLayout()
            DestDGV.DataSource = Nothing
            DestDGV.Rows.Clear()
            DestDGV.Columns.Clear()
            ' If getData returns Nothing, reading dataTab.Columns below throws, which ends in the
            ' catch and returns False with the grid left empty.
            Dim dataTab As DataTable = getData(SqlStr, False, True, ReturnTableName, ResetConnection, outputMsgBox, outputErrMsg)
            DestDGV.AutoGenerateColumns = True
            DestDGV.DataSource = dataTab
            Dim dgvColumns As DataGridViewColumnCollection = DestDGV.Columns
            Dim colIdx As Integer = 0
            For Each pCol As DataColumn In dataTab.Columns
                If Not dgvColumns.Contains(pCol.ColumnName) Then DestDGV.Columns.Insert(colIdx, New DGVTextBoxColumn(pCol))
                colIdx += 1
            Next
            DestDGV.AutoGenerateColumns = False
            DestDGV.DataSource = Nothing
            DestDGV.DataSource = dataTab
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error filling DataGridView",, MsgTypes.Exception)
            retVal = False
        Finally
            ' ResumeLayout runs on success and on failure, matching the SuspendLayout at the
            ' start.
            DestDGV.ResumeLayout()
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Diagnostic report over the admin tables for the value from getVID: three counting checks
    ''' whose headings also go out through AcSendMessage, collected into a text file that is opened
    ''' in Notepad.
    ''' </summary>
    Public Shared Sub DbTest()
        Dim lastMsgID As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(MsgTypes.Exception)
        Dim pConn As ValisDbConnect = getDbConn(False, False, False)
        ' GetTempFileName creates an empty .tmp file; the report is written to the same path with
        ' .txt instead, overwriting any earlier file there.
        Dim outFile As String = My.Computer.FileSystem.GetTempFileName.Replace(".tmp", ".txt")
        Dim outText As String = ""
        Try
            Dim pTables As Dictionary(Of String, HMapValis2_AdminTables.ValisAdmin_TableNameItem) = HMapValis2_AdminTables.ValisAdmin_TableNameItem.getTables(HMapValis2_AdminTables.getVID, False, False, False)
            If Not pTables Is Nothing Then
                Dim infoStr As String = "Test Spalten PUBL....Anzahl von Daten, die NICHT auf Default stehen"
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(infoStr, True, False, True)
                outText &= infoStr
                For Each pItem As HMapValis2_AdminTables.ValisAdmin_TableNameItem In pTables.Values
                    ' Check 1: every table with a PUBL_USER1 column is listed with the number of
                    ' rows where PUBL_USER1/2 differ from 0 or PUBL_DATE1/2, with the time cut
                    ' off, differ from 1970-01-01, counts of 0 included.
                    If pItem.getColumnNames.Contains("PUBL_USER1") Then
                        Dim SqlStr As String = "SELECT COUNT(*) as ANZ FROM <TABLENAME> WHERE (PUBL_USER1 <> 0) or (PUBL_USER2 <> 0) or (TRUNC(PUBL_DATE1) <> DATE '1970-01-01') or (TRUNC(PUBL_DATE2) <> DATE '1970-01-01')"
                        Dim resTab As DataTable = getData(SqlStr.Replace("<TABLENAME>", pItem.TableName), False, False, "TB01", False, False, True)
                        ' resTab is used without a Nothing check; a failed count query throws
                        ' here, and the whole report ends in the catch without writing the file.
                        outText = outText & vbNewLine & vbTab & "Tablename: " & pItem.TableName & " " & resTab.Rows(0)("ANZ").ToString
                    End If
                Next
                outText &= vbNewLine & vbNewLine

                infoStr = "Test Spalten SDO und SEGMENT_TYPE vergleichen, ob beide zusammenpassen, also Punkt zu Punkt, Linie zu Linie, Polygon zu Polygon"
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(infoStr, True, False, True)
                outText &= infoStr
                For Each pItem As HMapValis2_AdminTables.ValisAdmin_TableNameItem In pTables.Values
                    ' Check 2 runs only for tables with both SDO and SEGMENT_TYPE but counts
                    ' distinct OBJ_TYPE values; a table is listed only when it has more than one.
                    If pItem.getColumnNames.Contains("SDO") AndAlso pItem.getColumnNames.Contains("SEGMENT_TYPE") Then
                        Dim SqlStr As String = "SELECT COUNT(*) as ANZ FROM (SELECT DISTINCT OBJ_TYPE FROM <TABLENAME>)"
                        Dim resTab As DataTable = getData(SqlStr.Replace("<TABLENAME>", pItem.TableName), False, False, "TB01", False, False, True)
                        Dim resCount As Integer = CInt(resTab.Rows(0)("ANZ"))
                        If resCount > 1 Then outText = outText & vbNewLine & vbTab & "Tablename: " & pItem.TableName & " " & resCount.ToString
                    End If
                Next
                outText &= vbNewLine & vbNewLine

                infoStr = "Test Spalte USER, die nicht gesetzt sind (auf 0 stehen)"
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(infoStr, True, False, True)
                outText &= infoStr
                For Each pItem As HMapValis2_AdminTables.ValisAdmin_TableNameItem In pTables.Values
                    If pItem.getColumnNames.Contains("USER") Then
                        ' USER is quoted because it is a reserved word in Oracle SQL; tables with
                        ' at least one row where it is 0 are listed with that count.
                        Dim SqlStr As String = "SELECT COUNT(*) as ANZ FROM <TABLENAME> WHERE ""USER"" = 0"
                        Dim resTab As DataTable = getData(SqlStr.Replace("<TABLENAME>", pItem.TableName), False, False, "TB01", False, False, True)
                        Dim resCount As Integer = CInt(resTab.Rows(0)("ANZ"))
                        If resCount > 0 Then outText = outText & vbNewLine & vbTab & "Tablename: " & pItem.TableName & " " & resCount.ToString
                    End If
                Next
                outText &= vbNewLine & vbNewLine
            End If
            My.Computer.FileSystem.WriteAllText(outFile, outText, False)
            ' Shell is called with Wait False, so the method returns while Notepad is still open.
            Shell("notepad " & outFile, AppWinStyle.NormalFocus, False, -1)
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler bei DB-Analyse", ex, MsgTypes.Exception)
        End Try
        ' The exception messages from all three checks are shown together at the end, and only if
        ' any were logged during the run.
        If lastMsgID < TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(MsgTypes.Exception) Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesShow(lastMsgID, MsgTypes.Exception, Nothing, False, False)
    End Sub

    ''' <summary>
    ''' Each of the four caches keeps three values together: the table, the GIS table name it was
    ''' loaded from, and a copy of the window it was filtered by, or Nothing for an unfiltered load.
    ''' </summary>
    Private Shared pTableCached_SYMBOL As DataTable = Nothing
    Private Shared pTableCached_SYMBOL_TableName As String = ""
    Private Shared pTableCached_SYMBOL_WindowCoords() As Double = Nothing
    ''' <summary>
    ''' Reload rules, the same in all four getTableCached_ methods: a different table name always
    ''' reloads. Otherwise no window now and none before keeps the cache; useLastWindowCoords True
    ''' keeps it whatever window is passed; else a window appearing or vanishing, a different length
    ''' or any differing coordinate reloads. Example: cached {0,0,100,100} is kept for {0,0,100,100}
    ''' and reloaded for {0,0,200,100}.
    ''' </summary>
    Private Shared Function getTableCached_SYMBOL(WindowCoords() As Double, useLastWindowCoords As Boolean) As DataTable
        Dim gisTableName As String = HMapValis2.HMapValis_GisSymbol.getGisTableName
        Dim LoadFromDB As Boolean = pTableCached_SYMBOL_TableName <> gisTableName
        If LoadFromDB = False Then
            If WindowCoords Is Nothing AndAlso pTableCached_SYMBOL_WindowCoords Is Nothing Then
                'Keine Aktion
            Else
                If useLastWindowCoords Then
                    LoadFromDB = False
                Else
                    If pTableCached_SYMBOL_WindowCoords Is Nothing AndAlso Not WindowCoords Is Nothing Then
                        LoadFromDB = True
                    ElseIf Not pTableCached_SYMBOL_WindowCoords Is Nothing AndAlso WindowCoords Is Nothing Then
                        LoadFromDB = True
                    ElseIf pTableCached_SYMBOL_WindowCoords.Count <> WindowCoords.Count Then
                        LoadFromDB = True
                    Else
                        For coordIdx As Integer = 0 To pTableCached_SYMBOL_WindowCoords.Count - 1
                            If pTableCached_SYMBOL_WindowCoords(coordIdx) <> WindowCoords(coordIdx) Then
                                LoadFromDB = True
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If

        ' The old table is disposed before the query, so a failed load leaves the cache Nothing
        ' while the remembered name and window keep their old values.
        If LoadFromDB Then
            'Cache löschen und neu laden
            If Not pTableCached_SYMBOL Is Nothing Then
                pTableCached_SYMBOL.Dispose()
                pTableCached_SYMBOL = Nothing
            End If

            Dim SqlStr As String = "Select * FROM " & gisTableName
            If Not WindowCoords Is Nothing Then
                SqlStr = SqlStr & " WHERE " & getSdoFilterSql(gisTableName, WindowCoords)
            End If
            Dim newCachedTab As DataTable = getData(SqlStr, False, True, gisTableName, False, False, True)
            If Not newCachedTab Is Nothing Then
                ' ID as primary key lets Rows.Contains and Find locate rows by ID, which the add
                ' and exists helpers rely on; AcceptChanges marks the loaded rows Unchanged, so
                ' rows merged in later show as Added.
                newCachedTab.PrimaryKey = New DataColumn() {newCachedTab.Columns("ID")}
                newCachedTab.AcceptChanges()

                pTableCached_SYMBOL = newCachedTab
                pTableCached_SYMBOL_TableName = gisTableName
                ' The window is cloned, so later changes to the caller's array cannot alter the
                ' next comparison.
                pTableCached_SYMBOL_WindowCoords = If(WindowCoords Is Nothing, Nothing, CType(WindowCoords.Clone(), Double()))
            End If
        End If

        Return pTableCached_SYMBOL
    End Function

    Private Shared pTableCached_GRAFIK As DataTable = Nothing
    Private Shared pTableCached_GRAFIK_TableName As String = ""
    Private Shared pTableCached_GRAFIK_WindowCoords() As Double = Nothing
    Friend Shared Function getTableCached_GRAFIK(WindowCoords() As Double, useLastWindowCoords As Boolean) As DataTable
        Dim gisTableName As String = HMapValis2.HMapValis_GisLine.getGisTableName
        ' Example: after a load with {0,0,100,100}, a call with Nothing and useLastWindowCoords
        ' False reloads the whole line table unfiltered, while the same call with True returns the
        ' filtered rows unchanged.
        Dim LoadFromDB As Boolean = pTableCached_GRAFIK_TableName <> gisTableName
        If LoadFromDB = False Then
            If WindowCoords Is Nothing AndAlso pTableCached_GRAFIK_WindowCoords Is Nothing Then
                'Keine Aktion
            Else
                If useLastWindowCoords Then
                    LoadFromDB = False
                Else
                    If pTableCached_GRAFIK_WindowCoords Is Nothing AndAlso Not WindowCoords Is Nothing Then
                        LoadFromDB = True
                    ElseIf Not pTableCached_GRAFIK_WindowCoords Is Nothing AndAlso WindowCoords Is Nothing Then
                        LoadFromDB = True
                    ElseIf pTableCached_GRAFIK_WindowCoords.Count <> WindowCoords.Count Then
                        LoadFromDB = True
                    Else
                        For coordIdx As Integer = 0 To pTableCached_GRAFIK_WindowCoords.Count - 1
                            If pTableCached_GRAFIK_WindowCoords(coordIdx) <> WindowCoords(coordIdx) Then
                                LoadFromDB = True
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If

        If LoadFromDB Then
            'Cache löschen und neu laden
            If Not pTableCached_GRAFIK Is Nothing Then
                pTableCached_GRAFIK.Dispose()
                pTableCached_GRAFIK = Nothing
            End If

            Dim SqlStr As String = "Select * FROM " & gisTableName
            If Not WindowCoords Is Nothing Then
                SqlStr = SqlStr & " WHERE " & getSdoFilterSql(gisTableName, WindowCoords)
            End If
            Dim newCachedTab As DataTable = getData(SqlStr, False, True, gisTableName, False, False, True)
            ' A query without rows gives the empty table, as for the polygons. Only a failed
            ' query leaves the cache Nothing.
            If Not newCachedTab Is Nothing Then
                newCachedTab.PrimaryKey = New DataColumn() {newCachedTab.Columns("ID")}
                newCachedTab.AcceptChanges()

                ' Rows merged in later by addRowsToGRAFIKfromIDs and addRowsToGRAFIKfromPOLYGON
                ' live in this same table until the next reload or clearCacheAll.
                pTableCached_GRAFIK = newCachedTab
                pTableCached_GRAFIK_TableName = gisTableName
                pTableCached_GRAFIK_WindowCoords = If(WindowCoords Is Nothing, Nothing, CType(WindowCoords.Clone(), Double()))
            End If
        End If

        Return pTableCached_GRAFIK
    End Function

    ''' <summary>
    ''' The comma-separated ID list is inserted as it is into IN (...), e.g. "4,8" gives WHERE ID in
    ''' (4,8); blank input returns Nothing without a query.
    ''' </summary>
    Private Shared Function getTableByIDs_GRAFIK(IDs As String) As DataTable
        Dim newCachedTab As DataTable = Nothing
        If Not String.IsNullOrWhiteSpace(IDs) Then
            Dim gisTableName As String = HMapValis2.HMapValis_GisLine.getGisTableName
            Dim SqlStr As String = "SELECT * FROM " & gisTableName & " WHERE ID in (" & IDs & ")"
            Dim newTab As DataTable = getData(SqlStr, False, True, gisTableName, False, False, True)
            newCachedTab = newTab
        End If
        Return newCachedTab
    End Function

    ''' <summary>
    ''' With no cache yet, the fetched rows become the cache and only the table name is recorded,
    ''' not a window; otherwise only rows whose ID is not yet cached are appended, so repeated calls
    ''' do not duplicate rows.
    ''' </summary>
    Friend Shared Function addRowsToGRAFIKfromIDs(IDs As String) As DataTable
        Dim TargetIDs As String = IDs
        If pTableCached_GRAFIK Is Nothing Then
            pTableCached_GRAFIK = getTableByIDs_GRAFIK(TargetIDs)
            If Not pTableCached_GRAFIK Is Nothing Then
                pTableCached_GRAFIK.PrimaryKey = New DataColumn() {pTableCached_GRAFIK.Columns("ID")}
                pTableCached_GRAFIK.AcceptChanges()
                pTableCached_GRAFIK_TableName = HMapValis2.HMapValis_GisLine.getGisTableName
            End If
        Else
            Dim addTab As DataTable = getTableByIDs_GRAFIK(TargetIDs)
            If Not addTab Is Nothing AndAlso addTab.Rows.Count > 0 Then
                For Each addRow As DataRow In addTab.Rows
                    If Not pTableCached_GRAFIK.Rows.Contains(addRow("ID").ToString) Then
                        ' ItemArray copies the values into a new row of the cache, because a
                        ' DataRow that belongs to one table cannot be added to another.
                        pTableCached_GRAFIK.Rows.Add(addRow.ItemArray)
                    End If
                Next
            End If
        End If

        Return pTableCached_GRAFIK
    End Function

    ''' <summary>
    ''' Pulls into the line cache the lines referenced by the VERB_ID and INSEL_ID cells of the
    ''' polygon rows, with one query per non-null cell; the cell text is used as the ID list.
    ''' </summary>
    Friend Shared Function addRowsToGRAFIKfromPOLYGON(ByRef SourceTable As DataTable) As DataTable

        ' With no line cache yet, a query for ID -1 supplies a table with the line columns to
        ' merge into.
        If pTableCached_GRAFIK Is Nothing Then
            pTableCached_GRAFIK = getTableByIDs_GRAFIK("-1")
            pTableCached_GRAFIK.PrimaryKey = New DataColumn() {pTableCached_GRAFIK.Columns("ID")}
            pTableCached_GRAFIK.AcceptChanges()
            pTableCached_GRAFIK_TableName = HMapValis2.HMapValis_GisLine.getGisTableName
        End If

        If Not SourceTable Is Nothing AndAlso SourceTable.Rows.Count > 0 AndAlso Not pTableCached_GRAFIK Is Nothing Then
            For Each sRow As DataRow In SourceTable.Rows
                If Not IsDBNull(sRow.Item("VERB_ID")) Then
                    Dim IDStr As String = sRow.Item("VERB_ID").ToString
                    Dim addTab As DataTable = getTableByIDs_GRAFIK(IDStr)
                    If Not addTab Is Nothing AndAlso addTab.Rows.Count > 0 Then
                        For Each addRow As DataRow In addTab.Rows
                            If Not pTableCached_GRAFIK.Rows.Contains(addRow("ID").ToString) Then
                                pTableCached_GRAFIK.Rows.Add(addRow.ItemArray)
                            End If
                        Next
                    End If
                End If

                ' Same merge for INSEL_ID; a line referenced by both cells is added only once
                ' because of the Contains check.
                If Not IsDBNull(sRow.Item("INSEL_ID")) Then
                    Dim IDStr As String = sRow.Item("INSEL_ID").ToString
                    Dim addTab As DataTable = getTableByIDs_GRAFIK(IDStr)
                    If Not addTab Is Nothing AndAlso addTab.Rows.Count > 0 Then
                        For Each addRow As DataRow In addTab.Rows
                            If Not pTableCached_GRAFIK.Rows.Contains(addRow("ID").ToString) Then
                                pTableCached_GRAFIK.Rows.Add(addRow.ItemArray)
                            End If
                        Next
                    End If
                End If
            Next
        End If

        Return pTableCached_GRAFIK
    End Function

    ''' <summary>
    ''' Checks only rows already in the cache and gives False when no line cache exists; the lookup
    ''' relies on the ID primary key set when the cache was filled.
    ''' </summary>
    Friend Shared Function existsIDinGRAFIK(ID As Integer) As Boolean
        Return Not pTableCached_GRAFIK Is Nothing AndAlso pTableCached_GRAFIK.Rows.Contains(ID)
    End Function

    Private Shared pTableCached_POLYGON As DataTable = Nothing
    Private Shared pTableCached_POLYGON_TableName As String = ""
    Private Shared pTableCached_POLYGON_WindowCoords() As Double = Nothing
    ''' <summary>
    ''' Polygon variant of the same cache; a window passed here narrows the rows with sdo_filter on
    ''' the polygon table's SDO column.
    ''' </summary>
    Friend Shared Function getTableCached_POLYGON(WindowCoords() As Double, useLastWindowCoords As Boolean) As DataTable
        Dim gisTableName As String = HMapValis2.HMapValis_GisPolygon.getGisTableName
        Dim LoadFromDB As Boolean = pTableCached_POLYGON_TableName <> gisTableName
        If LoadFromDB = False Then
            If WindowCoords Is Nothing AndAlso pTableCached_POLYGON_WindowCoords Is Nothing Then
                'Keine Aktion
            Else
                If useLastWindowCoords Then
                    LoadFromDB = False
                Else
                    If pTableCached_POLYGON_WindowCoords Is Nothing AndAlso Not WindowCoords Is Nothing Then
                        LoadFromDB = True
                    ElseIf Not pTableCached_POLYGON_WindowCoords Is Nothing AndAlso WindowCoords Is Nothing Then
                        LoadFromDB = True
                    ElseIf pTableCached_POLYGON_WindowCoords.Count <> WindowCoords.Count Then
                        LoadFromDB = True
                    Else
                        For coordIdx As Integer = 0 To pTableCached_POLYGON_WindowCoords.Count - 1
                            If pTableCached_POLYGON_WindowCoords(coordIdx) <> WindowCoords(coordIdx) Then
                                LoadFromDB = True
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If

        If LoadFromDB Then
            'Cache löschen und neu laden
            If Not pTableCached_POLYGON Is Nothing Then
                pTableCached_POLYGON.Dispose()
                pTableCached_POLYGON = Nothing
            End If

            Dim SqlStr As String = "Select * FROM " & gisTableName
            If Not WindowCoords Is Nothing Then
                SqlStr = SqlStr & " WHERE " & getSdoFilterSql(gisTableName, WindowCoords)
            End If
            Dim newCachedTab As DataTable = getData(SqlStr, False, True, gisTableName, False, False, True)
            If Not newCachedTab Is Nothing Then
                newCachedTab.PrimaryKey = New DataColumn() {newCachedTab.Columns("ID")}
                newCachedTab.AcceptChanges()

                pTableCached_POLYGON = newCachedTab
                pTableCached_POLYGON_TableName = gisTableName
                pTableCached_POLYGON_WindowCoords = If(WindowCoords Is Nothing, Nothing, CType(WindowCoords.Clone(), Double()))
            End If
        End If

        Return pTableCached_POLYGON
    End Function

    Private Shared Function getTableByIDs_POLYGON(IDs As String) As DataTable
        Dim newCachedTab As DataTable = Nothing
        If Not String.IsNullOrWhiteSpace(IDs) Then
            Dim gisTableName As String = HMapValis2.HMapValis_GisPolygon.getGisTableName
            Dim SqlStr As String = "SELECT * FROM " & gisTableName & " WHERE ID in (" & IDs & ")"
            Dim newTab As DataTable = getData(SqlStr, False, True, gisTableName, False, False, True)
            newCachedTab = newTab
        End If
        Return newCachedTab
    End Function

    ''' <summary>
    ''' Same merge pattern as addRowsToGRAFIKfromIDs, for the polygon cache.
    ''' </summary>
    Friend Shared Function addRowsToPOLYGONfromIDs(IDs As String) As DataTable
        Dim TargetIDs As String = IDs
        If pTableCached_POLYGON Is Nothing Then
            pTableCached_POLYGON = getTableByIDs_POLYGON(TargetIDs)
            If Not pTableCached_POLYGON Is Nothing Then
                pTableCached_POLYGON.PrimaryKey = New DataColumn() {pTableCached_POLYGON.Columns("ID")}
                pTableCached_POLYGON.AcceptChanges()
                pTableCached_POLYGON_TableName = HMapValis2.HMapValis_GisPolygon.getGisTableName
            End If
        Else
            Dim addTab As DataTable = getTableByIDs_POLYGON(TargetIDs)
            If Not addTab Is Nothing AndAlso addTab.Rows.Count > 0 Then
                For Each addRow As DataRow In addTab.Rows
                    If Not pTableCached_POLYGON.Rows.Contains(addRow("ID").ToString) Then
                        pTableCached_POLYGON.Rows.Add(addRow.ItemArray)
                    End If
                Next
            End If
        End If

        Return pTableCached_POLYGON
    End Function

    Private Shared pTableCached_BESCHRIFTUNG As DataTable = Nothing
    Private Shared pTableCached_BESCHRIFTUNG_TableName As String = ""
    Private Shared pTableCached_BESCHRIFTUNG_WindowCoords() As Double = Nothing
    ''' <summary>
    ''' Label cache with the same reload rules, except that its SELECT lists each column explicitly
    ''' so TEXT and DATE can be treated specially.
    ''' </summary>
    Friend Shared Function getTableCached_BESCHRIFTUNG(WindowCoords() As Double, useLastWindowCoords As Boolean) As DataTable
        Dim gisTableName As String = HMapValis2.HMapValis_GisBeschriftung.getGisTableName
        Dim LoadFromDB As Boolean = pTableCached_BESCHRIFTUNG_TableName <> gisTableName
        If LoadFromDB = False Then
            If WindowCoords Is Nothing AndAlso pTableCached_BESCHRIFTUNG_WindowCoords Is Nothing Then
                'Keine Aktion
            Else
                If useLastWindowCoords Then
                    LoadFromDB = False
                Else
                    If pTableCached_BESCHRIFTUNG_WindowCoords Is Nothing AndAlso Not WindowCoords Is Nothing Then
                        LoadFromDB = True
                    ElseIf Not pTableCached_BESCHRIFTUNG_WindowCoords Is Nothing AndAlso WindowCoords Is Nothing Then
                        LoadFromDB = True
                    ElseIf pTableCached_BESCHRIFTUNG_WindowCoords.Count <> WindowCoords.Count Then
                        LoadFromDB = True
                    Else
                        For coordIdx As Integer = 0 To pTableCached_BESCHRIFTUNG_WindowCoords.Count - 1
                            If pTableCached_BESCHRIFTUNG_WindowCoords(coordIdx) <> WindowCoords(coordIdx) Then
                                LoadFromDB = True
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If

        If LoadFromDB Then
            'Cache löschen und neu laden
            If Not pTableCached_BESCHRIFTUNG Is Nothing Then
                pTableCached_BESCHRIFTUNG.Dispose()
                pTableCached_BESCHRIFTUNG = Nothing
            End If

            'Spalten ermitteln
            Dim pTempTab As DataTable = getData("Select * FROM " & gisTableName & " WHERE ROWNUM = 1", False, True, gisTableName, False, False, True)
            ' The one-row probe supplies the column names; if it fails, the method returns the
            ' cache, which is Nothing at this point because it was just cleared.
            If pTempTab Is Nothing Then Return pTableCached_BESCHRIFTUNG
            Dim SqlStr As String = "Select "
            For Each pCol As DataColumn In pTempTab.Columns
                ' Decode(ASCII(SUBSTR(TEXT,1,1)),1,SUBSTR(TEXT,2),TEXT) drops the first character
                ' when its code is 1 and otherwise returns TEXT unchanged. DATE is quoted because
                ' it is an Oracle reserved word.
                If pCol.ColumnName.ToUpper = "TEXT" Then
                    SqlStr = SqlStr & "Decode(ASCII(SUBSTR(TEXT,1,1)),1,SUBSTR(TEXT,2),TEXT) As TEXT,"
                ElseIf pCol.ColumnName.ToUpper = "DATE" Then
                    SqlStr = SqlStr & """DATE"","
                Else
                    SqlStr = SqlStr & pCol.ColumnName & ","
                End If
            Next
            ' Left drops the trailing comma. Example: columns ID, TEXT, DATE give Select
            ' ID,Decode(...) As TEXT,"DATE" FROM followed by the table name.
            SqlStr = Left(SqlStr, SqlStr.Length - 1) & " FROM " & gisTableName
            If Not WindowCoords Is Nothing Then
                SqlStr = SqlStr & " WHERE " & getSdoFilterSql(gisTableName, WindowCoords)
            End If
            Dim newCachedTab As DataTable = getData(SqlStr, False, True, gisTableName, False, False, True)
            If Not newCachedTab Is Nothing Then
                newCachedTab.PrimaryKey = New DataColumn() {newCachedTab.Columns("ID")}
                newCachedTab.AcceptChanges()

                pTableCached_BESCHRIFTUNG = newCachedTab
                pTableCached_BESCHRIFTUNG_TableName = gisTableName
                pTableCached_BESCHRIFTUNG_WindowCoords = If(WindowCoords Is Nothing, Nothing, CType(WindowCoords.Clone(), Double()))
            End If
        End If

        Return pTableCached_BESCHRIFTUNG
    End Function

    ''' <summary>
    ''' Unlike the cached load, this selects *, so rows fetched by ID carry TEXT without the
    ''' leading-character handling.
    ''' </summary>
    Private Shared Function getTableByIDs_BESCHRIFTUNG(IDs As String) As DataTable
        Dim newCachedTab As DataTable = Nothing
        If Not String.IsNullOrWhiteSpace(IDs) Then
            Dim gisTableName As String = HMapValis2.HMapValis_GisBeschriftung.getGisTableName
            Dim SqlStr As String = "SELECT * FROM " & gisTableName & " WHERE ID in (" & IDs & ")"
            Dim newTab As DataTable = getData(SqlStr, False, True, gisTableName, False, False, True)
            newCachedTab = newTab
        End If
        Return newCachedTab
    End Function

    ''' <summary>
    ''' Same merge pattern as the line and polygon variants; rows merged here keep the label table's
    ''' primary key lookup.
    ''' </summary>
    Friend Shared Function addRowsToBESCHRIFTUNGfromIDs(IDs As String) As DataTable
        Dim TargetIDs As String = IDs
        If pTableCached_BESCHRIFTUNG Is Nothing Then
            pTableCached_BESCHRIFTUNG = getTableByIDs_BESCHRIFTUNG(TargetIDs)
            If Not pTableCached_BESCHRIFTUNG Is Nothing Then
                pTableCached_BESCHRIFTUNG.PrimaryKey = New DataColumn() {pTableCached_BESCHRIFTUNG.Columns("ID")}
                pTableCached_BESCHRIFTUNG.AcceptChanges()
                pTableCached_BESCHRIFTUNG_TableName = HMapValis2.HMapValis_GisBeschriftung.getGisTableName
            End If
        Else
            Dim addTab As DataTable = getTableByIDs_BESCHRIFTUNG(TargetIDs)
            If Not addTab Is Nothing AndAlso addTab.Rows.Count > 0 Then
                For Each addRow As DataRow In addTab.Rows
                    If Not pTableCached_BESCHRIFTUNG.Rows.Contains(addRow("ID").ToString) Then
                        pTableCached_BESCHRIFTUNG.Rows.Add(addRow.ItemArray)
                    End If
                Next
            End If
        End If

        Return pTableCached_BESCHRIFTUNG
    End Function

    ''' <summary>
    ''' Only the rows are removed; the tables, their schema and the remembered table names stay. The
    ''' remembered windows become an empty window that equals no window, so the next getTableCached_*
    ''' call without useLastWindowCoords loads again; with useLastWindowCoords it keeps the table.
    ''' </summary>
    Friend Shared Sub clearCacheAll()
        ' Cleared tables keep their columns and primary key, so later merges by ID still work on
        ' them.
        If Not pTableCached_SYMBOL Is Nothing Then pTableCached_SYMBOL.Rows.Clear()
        If Not pTableCached_GRAFIK Is Nothing Then pTableCached_GRAFIK.Rows.Clear()
        If Not pTableCached_POLYGON Is Nothing Then pTableCached_POLYGON.Rows.Clear()
        If Not pTableCached_BESCHRIFTUNG Is Nothing Then pTableCached_BESCHRIFTUNG.Rows.Clear()
        pTableCached_SYMBOL_WindowCoords = New Double() {}
        pTableCached_GRAFIK_WindowCoords = New Double() {}
        pTableCached_POLYGON_WindowCoords = New Double() {}
        pTableCached_BESCHRIFTUNG_WindowCoords = New Double() {}
    End Sub

    Friend Shared Function addRowsToPUNKTfromGRAFIK(ByRef SourceTable As DataTable) As DataTable
        ' Die Punkte der Linien (PUNKT_ID) kommen in die Punktliste des aktuellen ValisDoc. ID -1
        ' gibt auch ohne Linien eine Tabelle mit den PUNKT-Spalten.
        Dim IDs As New List(Of String) From {"-1"}
        ' Example: line rows with PUNKT_ID 12, DBNull and 40 give the list "-1,12,40"; a DBNull
        ' cell yields empty text and is skipped.
        If Not SourceTable Is Nothing Then
            For Each sRow As DataRow In SourceTable.Rows
                If Not String.IsNullOrWhiteSpace(sRow.Item("PUNKT_ID").ToString) Then IDs.Add(sRow.Item("PUNKT_ID").ToString)
            Next
        End If
        ' The result is whatever addRowsFromIDs returns from the current document's point list,
        ' not a cache of this class.
        Return ValisApp.getValisDocCurrent(False).getValisPunktList.addRowsFromIDs(String.Join(",", IDs))
    End Function

    Friend Shared Function existsIDinPUNKT(ID As Integer) As Boolean
        ' Die abgefragten Punkte stehen in der Punktliste des aktuellen ValisDoc (ID -1 fügt keine Zeile hinzu).
        Return ValisApp.getValisDocCurrent(False).getValisPunktList.addRowsFromIDs("-1").Rows.Contains(ID)
    End Function

    ''' <summary>
    ''' Builds an Oracle Spatial primary filter on the SDO column: a 2003 geometry with element info
    ''' (1, 1003, 3) is a rectangle given by its lower-left and upper-right corners. Only the first
    ''' four values are read, as x1, y1, x2, y2; fewer throw.
    ''' </summary>
    Public Shared Function getSdoFilterSql(TableName As String, WindowCoords() As Double) As String
        Dim x1 As Double = WindowCoords(0)
        Dim Y1 As Double = WindowCoords(1)
        Dim X2 As Double = WindowCoords(2)
        Dim Y2 As Double = WindowCoords(3)

        Dim XCutted As Boolean = False
        Dim YCutted As Boolean = False

        Dim SDOcoords As String
        ' Corners are swapped where needed so the rectangle runs from lower-left to upper-right:
        ' {100, 50, 20, 80} becomes 20,50,100,80.
        If x1 > X2 Then Dim tmpVal As Double = x1 : x1 = X2 : X2 = tmpVal
        If Y1 > Y2 Then Dim tmpVal As Double = Y1 : Y1 = Y2 : Y2 = tmpVal

        ' ToString uses the current culture, so a decimal comma is turned into the dot SQL
        ' expects: 2,5 becomes 2.5.
        SDOcoords = x1.ToString.Replace(",", ".") & "," & Y1.ToString.Replace(",", ".") & "," & X2.ToString.Replace(",", ".") & "," & Y2.ToString.Replace(",", ".")

        Dim filterSql As String
        ' The SDO column is qualified with TableName, so the surrounding query must name the table
        ' under exactly that name in its FROM.
        filterSql = "  sdo_filter(" & TableName & ".SDO, SDO_geometry(2003,NULL,NULL,SDO_elem_info_array(1, 1003, 3), SDO_ordinate_array(" & SDOcoords & ")) ) = 'TRUE'"
        Return filterSql
    End Function

    ''' <summary>
    ''' Returns a complete WHERE clause, leading " WHERE " included, that matches FieldNameForIN
    ''' against all SourceArr values, split into OR-joined IN lists of at most 1000 entries. Values
    ''' are joined as they are, so text values must arrive already quoted.
    ''' </summary>
    Public Shared Function splitWherePart(ByVal SourceArr() As String, FieldNameForIN As String) As String
        'Achtung: Oracle-DB  habe nur 1000 Eintarge für IN(...) zugelassen, daher Aufteiung in Segmente
        Dim WherePart As String = " WHERE "
        Dim max As Integer = 1000
        ' Up to 1000 entries (upper bound 999) fit one IN list; an empty array gives In ().
        If SourceArr.GetUpperBound(0) >= max Then
            Dim Sidx As Integer = 0
            Dim Eidx As Integer = Sidx + max - 1

            ' Trace for 2500 entries: chunks 0–999 and 1000–1999 come from this loop, which stops
            ' when Eidx reaches 2999; the remaining 500 entries from Sidx 2000 form the last chunk
            ' below. For 1001 entries the loop makes one chunk and the remainder holds one entry.
            While SourceArr.GetUpperBound(0) > Eidx
                Dim SubArr(max - 1) As String
                Array.Copy(SourceArr, Sidx, SubArr, 0, max)
                WherePart = WherePart & " Or (" & FieldNameForIN & " In (" & Join(SubArr, ",") & ")) "
                Sidx = Sidx + max
                Eidx = Eidx + max
            End While

            If Sidx <= SourceArr.GetUpperBound(0) Then
                Eidx = SourceArr.GetUpperBound(0)
                max = Eidx - Sidx + 1
                Dim SubArr(Eidx - Sidx) As String
                Array.Copy(SourceArr, Sidx, SubArr, 0, max)
                WherePart = WherePart & " Or (" & FieldNameForIN & " In (" & Join(SubArr, ",") & ")) "
            End If
        Else
            WherePart = WherePart & " " & FieldNameForIN & " In (" & Join(SourceArr, ",") & ")"
        End If
        ' Each chunk begins with " Or ", so the first one leaves "WHERE  Or" with two spaces,
        ' which is reduced to "WHERE" here.
        WherePart = WherePart.Replace("WHERE Or", "WHERE").Replace("WHERE  Or", "WHERE")

        Return WherePart
    End Function

    ''' <summary>
    ''' Looks up one line in the cache without reloading, since useLastWindowCoords True keeps
    ''' whatever is cached. ID is read as Long, and First throws when no row has the ID.
    ''' </summary>
    Private Shared Function getSegment(LineID As Integer, TablePrefix As String) As DataRow
        Dim RET As DataRow = Nothing
        Dim gisTableName As String = HMapValis2.HMapValis_GisLine.getGisTableName
        If Not getTableCached_GRAFIK(Nothing, True) Is Nothing Then
            RET = (From tRow In pTableCached_GRAFIK Where tRow.Field(Of Long)("ID") = LineID).First
        End If
        Return RET
    End Function

    ''' <summary>
    ''' Joins the IDs as "7,3,9" and delegates to the string overload.
    ''' </summary>
    Private Shared Function getSegments(LineIDs() As Integer, TablePrefix As String) As DataRow()
        Return getSegments(String.Join(",", LineIDs), TablePrefix)
    End Function

    ''' <summary>
    ''' Returns the cached line rows for a comma list of IDs in the order of that list, with Nothing
    ''' for IDs not in the cache; Nothing overall when none is found or there is no cache. The rows
    ''' are copies made by sortRows, so changes to them do not reach the cache.
    ''' </summary>
    Friend Shared Function getSegments(LineIDsStr As String, TablePrefix As String) As DataRow()
        Dim RET As DataRow() = Nothing

        If Not getTableCached_GRAFIK(Nothing, True) Is Nothing Then
            Dim IDStr As String = "(" & LineIDsStr & ")"
            ' DataTable.Select takes the list as a filter expression, e.g. "ID In (7,3,9)".
            Dim newRows As DataRow() = pTableCached_GRAFIK.Select("ID In " & IDStr)
            If Not newRows Is Nothing AndAlso newRows.Count > 0 Then
                Dim IDArr As String() = LineIDsStr.Split(","c)
                RET = sortRows(newRows, IDArr)
            End If
        End If

        Return RET
    End Function

    ''' <summary>
    ''' retVal has one slot per ID, so its length follows IDStrArr, not SourceRows. CopyToDataTable
    ''' puts copies of the rows into a new table that the returned rows belong to; an empty
    ''' SourceRows would throw there, which getSegments avoids with its Count check.
    ''' </summary>
    Friend Shared Function sortRows(ByRef SourceRows() As DataRow, ByRef IDStrArr() As String) As DataRow()
        Dim retVal(IDStrArr.GetUpperBound(0)) As DataRow

        Dim sourceTab As DataTable = SourceRows.CopyToDataTable

        Dim lowIdx As Integer = IDStrArr.GetLowerBound(0)
        Dim highIdx As Integer = IDStrArr.GetUpperBound(0)
        For IDx As Integer = lowIdx To highIdx
            Dim thisIDStr As String = IDStrArr(IDx)
            ' An ID missing from SourceRows leaves its slot Nothing. A duplicate ID puts the
            ' same row in two positions.
            Dim quellRow As DataRow() = sourceTab.Select("ID =" & thisIDStr)
            If quellRow.Length > 0 Then retVal(IDx) = quellRow(0)
        Next

        Return retVal
    End Function

    ''' <summary>
    ''' Describes one table of the login user by its USER_TAB_COLUMNS rows, keyed by column name; a
    ''' table with no rows there leaves the object invalid.
    ''' </summary>
    Public Class ValisDbTable
        Private pTableName As String = ""
        Private pTableColumns As SortedList(Of String, DataRow) = Nothing

        Public Sub New(TableName As String)
            Dim SqlStr As String = "SELECT table_name, column_name, data_type, data_length FROM USER_TAB_COLUMNS WHERE table_name = '" & Replace(TableName, "'", "''") & "'"
            Dim TB As DataTable = getData(SqlStr, False, False, "TableColumns", False, False, False)
            If Not TB Is Nothing AndAlso TB.Rows.Count > 0 Then
                pTableName = TableName
                pTableColumns = New SortedList(Of String, DataRow)
                For Each pRow As DataRow In TB.Rows
                    ' Each entry keeps the whole metadata row (table_name, column_name, data_type,
                    ' data_length); SortedList.Add throws on a repeated key.
                    pTableColumns.Add(pRow.Item("COLUMN_NAME").ToString, pRow)
                Next
            End If
        End Sub

        ''' <summary>
        ''' True only after the constructor found at least one column.
        ''' </summary>
        Public ReadOnly Property isValid As Boolean
            Get
                Return Not String.IsNullOrWhiteSpace(pTableName) AndAlso
                    Not pTableColumns Is Nothing AndAlso pTableColumns.Count > 0
            End Get
        End Property

        Public ReadOnly Property TableName As String
            Get
                Return pTableName
            End Get
        End Property

        ''' <summary>
        ''' One cached table set, valid only for the prefix it was built for; a call with another
        ''' prefix discards it and queries again.
        ''' </summary>
        Private Shared pDbTablesCached As SortedList(Of String, ValisDbTable) = Nothing
        Private Shared pDbTablesCached_Prefix As String = ""
        Public Shared Function getValisTables(PrefixStr As String) As SortedList(Of String, ValisDbTable)
            If pDbTablesCached Is Nothing OrElse pDbTablesCached_Prefix <> PrefixStr Then
                pDbTablesCached = Nothing
                pDbTablesCached_Prefix = PrefixStr
                ' In LIKE, "_" in the prefix matches any single character and "%" any run, so
                ' names differing at those positions match too. ALL_TABLES lists every table
                ' visible to the user, but the column query reads only the user's own tables, so a
                ' visible table the user does not own finds no columns and is skipped.
                Dim SqlStr As String = "SELECT table_name FROM ALL_TABLES WHERE table_name like '" & Replace(PrefixStr, "'", "''") & "%'"
                Dim TB As DataTable = getData(SqlStr, False, False, "TableColumns", False, False, False)
                If Not TB Is Nothing AndAlso TB.Rows.Count > 0 Then
                    pDbTablesCached = New SortedList(Of String, ValisDbTable)
                    For Each tRow As DataRow In TB.Rows
                        ' One column query runs per table found.
                        Dim newDBTable As New ValisDbTable(tRow.Item("table_name").ToString)
                        If newDBTable.isValid Then
                            pDbTablesCached.Add(newDBTable.TableName, newDBTable)
                        End If
                    Next
                    ' An empty result is stored as Nothing, so the next call queries again even
                    ' with the same prefix.
                    If pDbTablesCached.Count = 0 Then
                        pDbTablesCached = Nothing
                    End If
                End If
            End If

            Return pDbTablesCached
        End Function

    End Class
End Class
