' Stand-in for Oracle.DataAccess.Client (ODP.NET): the connection, command, parameter, data reader
' and data adapter members that the program calls, handing the work on to PostgreSQL through Npgsql.
' The Oracle connection string's HOST, PORT and SID become the PostgreSQL host, port and database;
' "User Id" and "Password" the login. Statements go through OracleSqlText; the Oracle objects they
' read (dictionary views, SDO types and functions, DUAL...) come from oracle_compat.sql.
' Result column names are reported the Oracle way: unquoted (lower-case in PostgreSQL) names in upper case.
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Npgsql
Imports Oracle.DataAccess.Types

Namespace Oracle.DataAccess.Client

    Public Enum OracleDbType
        BFile = 101
        Blob = 102
        Byte_ = 103
        Char_ = 104
        Clob = 105
        Date_ = 106
        Decimal_ = 107
        Double_ = 108
        Int16 = 111
        Int32 = 112
        Int64 = 113
        Single_ = 122
        Varchar2 = 126
        TimeStamp = 123
        [Object] = 129
        Array = 128
    End Enum

    ''' <summary>Session settings (NLS) of a connection.</summary>
    Public NotInheritable Class OracleGlobalization
        Public Property Language As String = "AMERICAN"
        Public Property Territory As String = "AMERICA"

        Friend Function Copy() As OracleGlobalization
            Return New OracleGlobalization With {.Language = Language, .Territory = Territory}
        End Function
    End Class

    Public NotInheritable Class OracleConnection
        Implements IDisposable

        Private pConnStr As String = ""
        Private pPg As NpgsqlConnection
        Private pSession As New OracleGlobalization

        Shared Sub New()
            OracleObjects.RegisterComposites()
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            pConnStr = connectionString
        End Sub

        Public Property ConnectionString As String
            Get
                Return pConnStr
            End Get
            Set(value As String)
                If State <> ConnectionState.Closed Then Throw New InvalidOperationException("Connection must be closed")
                pConnStr = value
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                If pPg Is Nothing Then Return ConnectionState.Closed
                Return pPg.State
            End Get
        End Property

        Friend ReadOnly Property PgConnection As NpgsqlConnection
            Get
                If pPg Is Nothing OrElse pPg.State <> ConnectionState.Open Then Throw New InvalidOperationException("Connection must be open for this operation")
                Return pPg
            End Get
        End Property

        ''' <summary>The PostgreSQL connection string for the Oracle one: "User Id=u;Password=p;Data Source=
        ''' (DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST=h)(PORT=n))(CONNECT_DATA=(SID=s)))" or "...Data Source=h:n/s".</summary>
        Friend Shared Function PgConnectionString(oraConnStr As String) As String
            Dim parts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each m As Match In Regex.Matches(oraConnStr, "\s*([^=;]+?)\s*=\s*((?:\([^;]*\))+|[^;]*)\s*(;|$)")
                parts(m.Groups(1).Value) = m.Groups(2).Value
            Next
            Dim ds As String = ""
            parts.TryGetValue("Data Source", ds)
            Dim host As String = descriptor(ds, "HOST")
            Dim port As String = descriptor(ds, "PORT")
            Dim db As String = descriptor(ds, "SID")
            If db = "" Then db = descriptor(ds, "SERVICE_NAME")
            If host = "" Then
                Dim ez As Match = Regex.Match(If(ds, ""), "^\s*([^:/\s]+)(?::(\d+))?/(\S+?)\s*$")
                If ez.Success Then host = ez.Groups(1).Value : port = ez.Groups(2).Value : db = ez.Groups(3).Value
            End If
            If host = "" OrElse db = "" Then Throw New ArgumentException("Data Source of the connection string has no HOST or SID")
            Dim b As New NpgsqlConnectionStringBuilder With {.Host = host, .Database = db, .SearchPath = "public, oracle, pg_catalog"}
            If port <> "" Then b.Port = CInt(port)
            Dim user As String = ""
            If parts.TryGetValue("User Id", user) Then b.Username = user
            Dim pwd As String = ""
            If parts.TryGetValue("Password", pwd) Then b.Password = pwd
            Return b.ConnectionString
        End Function

        Private Shared Function descriptor(ds As String, key As String) As String
            Dim m As Match = Regex.Match(If(ds, ""), "\(\s*" & key & "\s*=\s*([^)\s]+)\s*\)", RegexOptions.IgnoreCase)
            Return If(m.Success, m.Groups(1).Value, "")
        End Function

        Public Sub Open()
            If State = ConnectionState.Open Then Throw New InvalidOperationException("Connection is already open")
            If pPg Is Nothing Then pPg = New NpgsqlConnection(PgConnectionString(pConnStr))
            pPg.Open()
        End Sub

        Public Sub Close()
            If pPg IsNot Nothing Then pPg.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If pPg IsNot Nothing Then
                pPg.Dispose()
                pPg = Nothing
            End If
        End Sub

        Public Function GetSessionInfo() As OracleGlobalization
            If State <> ConnectionState.Open Then Throw New InvalidOperationException("Connection must be open for this operation")
            Return pSession.Copy
        End Function

        Public Sub SetSessionInfo(info As OracleGlobalization)
            If State <> ConnectionState.Open Then Throw New InvalidOperationException("Connection must be open for this operation")
            If info Is Nothing Then Throw New ArgumentNullException(NameOf(info))
            pSession = info.Copy
        End Sub
    End Class

    Public NotInheritable Class OracleParameter
        Public Property ParameterName As String = ""
        Public Property OracleDbType As OracleDbType = OracleDbType.Varchar2
        Public Property UdtTypeName As String = ""
        Public Property Value As Object
        Public Property Direction As ParameterDirection = ParameterDirection.Input

        Public Sub New()
        End Sub

        Public Sub New(parameterName As String, type As OracleDbType)
            Me.ParameterName = parameterName
            Me.OracleDbType = type
        End Sub

        Public Sub New(parameterName As String, value As Object)
            Me.ParameterName = parameterName
            Me.Value = value
            If TypeOf value Is IOracleCustomType Then Me.OracleDbType = OracleDbType.Object
        End Sub

        Friend Function ToNpgsql(con As OracleConnection, name As String) As NpgsqlParameter
            Dim v As Object = Value
            If v Is Nothing Then
                v = DBNull.Value
            ElseIf TypeOf v Is IOracleCustomType Then
                v = OracleObjects.ToPgValue(con, CType(v, IOracleCustomType), UdtTypeName)
            End If
            Return New NpgsqlParameter(name, v) With {.Direction = Direction}
        End Function
    End Class

    Public NotInheritable Class OracleParameterCollection
        Inherits System.Collections.ObjectModel.Collection(Of OracleParameter)

        Public Overloads Function Add(name As String, type As OracleDbType) As OracleParameter
            Dim p As New OracleParameter(name, type)
            MyBase.Add(p)
            Return p
        End Function

        Public Overloads Function Add(p As OracleParameter) As OracleParameter
            MyBase.Add(p)
            Return p
        End Function
    End Class

    Public NotInheritable Class OracleCommand
        Implements IDisposable

        Public Property CommandText As String = ""
        Public Property Connection As OracleConnection
        ''' <summary>False (ODP.NET's default): parameters bind by position, True: by name.</summary>
        Public Property BindByName As Boolean = False
        Public ReadOnly Property Parameters As New OracleParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String)
            CommandText = cmdText
        End Sub

        Public Sub New(cmdText As String, conn As OracleConnection)
            CommandText = cmdText
            Connection = conn
        End Sub

        Friend Function ToNpgsql(Optional behaviourSchemaOnly As Boolean = False) As NpgsqlCommand
            If Connection Is Nothing Then Throw New InvalidOperationException("Connection property has not been set")
            Dim names As New List(Of String)
            Dim cmd As New NpgsqlCommand(OracleSqlText.Translate(CommandText, names), Connection.PgConnection)
            Dim distinctNames As List(Of String) = names.Distinct(StringComparer.OrdinalIgnoreCase).ToList
            For idx As Integer = 0 To Parameters.Count - 1
                Dim p As OracleParameter = Parameters(idx)
                Dim name As String = p.ParameterName.TrimStart(":"c)
                If Not BindByName Then
                    If idx >= distinctNames.Count Then Throw New InvalidOperationException("ORA-01036: illegal variable name/number")
                    name = distinctNames(idx)
                End If
                cmd.Parameters.Add(p.ToNpgsql(Connection, name))
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As NpgsqlCommand = ToNpgsql()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Using cmd As NpgsqlCommand = ToNpgsql()
                Return OracleObjects.ToProgramValue(Connection, cmd.ExecuteScalar())
            End Using
        End Function

        Public Function ExecuteReader() As OracleDataReader
            Dim cmd As NpgsqlCommand = ToNpgsql()
            Return New OracleDataReader(Connection, cmd, cmd.ExecuteReader())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public NotInheritable Class OracleDataReader
        Implements IDisposable

        Private ReadOnly pCon As OracleConnection
        Private ReadOnly pCmd As NpgsqlCommand
        Private ReadOnly pRdr As NpgsqlDataReader

        Friend Sub New(con As OracleConnection, cmd As NpgsqlCommand, rdr As NpgsqlDataReader)
            pCon = con
            pCmd = cmd
            pRdr = rdr
        End Sub

        ''' <summary>Oracle reports unquoted names in upper case; PostgreSQL folds them to lower case.</summary>
        Friend Shared Function OracleName(pgName As String) As String
            If pgName = pgName.ToLowerInvariant Then Return pgName.ToUpperInvariant
            Return pgName
        End Function

        Public ReadOnly Property FieldCount As Integer
            Get
                Return pRdr.FieldCount
            End Get
        End Property

        Public ReadOnly Property HasRows As Boolean
            Get
                Return pRdr.HasRows
            End Get
        End Property

        Public Function Read() As Boolean
            Return pRdr.Read()
        End Function

        Public Function GetName(i As Integer) As String
            Return OracleName(pRdr.GetName(i))
        End Function

        Public Function GetOrdinal(name As String) As Integer
            For i As Integer = 0 To pRdr.FieldCount - 1
                If String.Equals(GetName(i), name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New IndexOutOfRangeException("Column '" & name & "' not found")
        End Function

        Public Function GetFieldType(i As Integer) As Type
            Return OracleObjects.ProgramFieldType(pRdr.GetFieldType(i), pRdr.GetDataTypeName(i))
        End Function

        Public Function GetValue(i As Integer) As Object
            Return OracleObjects.ToProgramValue(pCon, pRdr.GetValue(i))
        End Function

        Public Function IsDBNull(i As Integer) As Boolean
            Return pRdr.IsDBNull(i)
        End Function

        Default Public ReadOnly Property Item(i As Integer) As Object
            Get
                Return GetValue(i)
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Sub Close()
            pRdr.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            pRdr.Dispose()
            pCmd.Dispose()
        End Sub
    End Class

    Public NotInheritable Class OracleDataAdapter
        Implements IDisposable

        Public Property SelectCommand As OracleCommand

        Public Sub New(selectCommandText As String, selectConnection As OracleConnection)
            SelectCommand = New OracleCommand(selectCommandText, selectConnection)
        End Sub

        ''' <summary>Adds the columns of the select's result (names and types, as the reader reports
        ''' them) to the table; no rows. An unused closed connection is opened and closed again.</summary>
        Public Function FillSchema(dataTable As DataTable, schemaType As SchemaType) As DataTable()
            Dim con As OracleConnection = SelectCommand.Connection
            Dim opened As Boolean = False
            If con IsNot Nothing AndAlso con.State = ConnectionState.Closed Then con.Open() : opened = True
            Try
                Using cmd As NpgsqlCommand = SelectCommand.ToNpgsql()
                    Using rdr As NpgsqlDataReader = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
                        For i As Integer = 0 To rdr.FieldCount - 1
                            Dim baseName As String = OracleDataReader.OracleName(rdr.GetName(i))
                            Dim name As String = baseName
                            Dim n As Integer = 0
                            While dataTable.Columns.Contains(name)
                                n += 1
                                name = baseName & n.ToString
                            End While
                            dataTable.Columns.Add(name, OracleObjects.ProgramFieldType(rdr.GetFieldType(i), rdr.GetDataTypeName(i)))
                        Next
                    End Using
                End Using
            Finally
                If opened Then con.Close()
            End Try
            Return New DataTable() {dataTable}
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
