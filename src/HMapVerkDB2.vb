Imports System.Globalization
Imports System.IO
Imports Npgsql
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

' Traffic-sign database module, program versions 2 and 3 (My.Settings.HMapVerk_UseProgVersion).
' The database is PostgreSQL (schema db/verkehr.sql), reached through Npgsql.
Namespace HMapVerkDB2

    ''' <summary>
    ''' Settings of the module. They are kept as "key=value" lines in the file named by the
    ''' environment variable HMAPVERK_CONFIG, or else in %APPDATA%\TORTERIO\HMapVerkDB2.cfg.
    ''' A password set at run time (login dialog) is held in memory only; a password written in
    ''' the file by hand is read from there.
    ''' </summary>
    Public NotInheritable Class VerkehrConfig

        ''' <summary>
        ''' Loaded configuration, or Nothing until the first getValue or setValue; keys ignore case.
        ''' It is filled once per process, so later edits to the file by hand are not seen until the
        ''' next start.
        ''' </summary>
        Private Shared pValues As Dictionary(Of String, String) = Nothing
        ''' <summary>
        ''' Password set at run time through DBConn_UserPWD. Nothing means none was set and the file
        ''' value is used; setting "" is not Nothing, so it hides a password written in the file.
        ''' </summary>
        Private Shared pSessionPwd As String = Nothing
        ''' <summary>
        ''' Guards pValues. Reads and writes go through getValue and setValue, which take this lock
        ''' before calling load.
        ''' </summary>
        Private Shared ReadOnly pLock As New Object

        Friend Shared ReadOnly Property ConfigFilePath As String
            Get
                ' A non-empty HMAPVERK_CONFIG names the file directly; an empty or unset variable
                ' falls back to the per-user application data folder.
                Dim env As String = Environment.GetEnvironmentVariable("HMAPVERK_CONFIG")
                If Not String.IsNullOrEmpty(env) Then Return env
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "TORTERIO", "HMapVerkDB2.cfg")
            End Get
        End Property

        ''' <summary>
        ''' Reads the file into pValues at most once. Callers must hold pLock, because it tests and
        ''' sets the shared dictionary without locking itself.
        ''' </summary>
        Private Shared Sub load()
            ' Once loaded, the file is never read again, even if it did not exist at first.
            If pValues IsNot Nothing Then Return
            pValues = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim fn As String = ConfigFilePath
            If File.Exists(fn) Then
                For Each line As String In File.ReadAllLines(fn)
                    Dim t As String = line.Trim
                    ' Blank lines and lines starting with ";" or "#" are comments and are skipped.
                    If t.Length = 0 OrElse t.StartsWith(";") OrElse t.StartsWith("#") Then Continue For
                    ' The line is split at its first "=", so the value may hold more. For example,
                    ' "DBConn_ConnectionString=Host=a;Port=5432" gives the value
                    ' "Host=a;Port=5432".
                    Dim i As Integer = t.IndexOf("="c)
                    ' i > 0 skips lines without "=" and lines with an empty key such as "=x". A
                    ' key that appears again overwrites the earlier value.
                    If i > 0 Then pValues(t.Substring(0, i).Trim) = t.Substring(i + 1).Trim
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns the stored text unchanged, which can be an empty string. The default is used
        ''' only when the key is absent.
        ''' </summary>
        Friend Shared Function getValue(key As String, defaultValue As String) As String
            SyncLock pLock
                load()
                Dim v As String = Nothing
                If pValues.TryGetValue(key, v) Then Return v
                Return defaultValue
            End SyncLock
        End Function

        ''' <summary>
        ''' Changes the in-memory value and at once rewrites the config file.
        ''' </summary>
        Friend Shared Sub setValue(key As String, value As String)
            SyncLock pLock
                load()
                ' Nothing is stored as "". CR and LF become spaces so that the value stays on one
                ' "key=value" line and reads back as the same key.
                pValues(key) = If(value, "").Replace(vbCr, " ").Replace(vbLf, " ")
                Dim fn As String = ConfigFilePath
                ' Creates the folder of the file if it is missing; an existing folder is left as
                ' it is.
                Directory.CreateDirectory(Path.GetDirectoryName(fn))
                ' The whole file is rewritten from the dictionary. Comment and blank lines from a
                ' hand-written file are not kept, but every key read from it, including a
                ' password, is written back.
                File.WriteAllLines(fn, pValues.Select(Function(kv) kv.Key & "=" & kv.Value).ToArray)
            End SyncLock
        End Sub

        Private Shared Function getBool(key As String, defaultValue As Boolean) As Boolean
            Dim b As Boolean
            ' Boolean.TryParse accepts "True" or "False" in any case, which is what the setters
            ' write. Any other text or a missing key gives the default.
            If Boolean.TryParse(getValue(key, ""), b) Then Return b
            Return defaultValue
        End Function

        Private Shared Function getDouble(key As String, defaultValue As Double) As Double
            Dim d As Double
            ' The invariant culture makes "1.5" read the same on every locale, matching how
            ' ScaleVZ is written. NumberStyles.Float does not allow thousands separators, so "0,5"
            ' fails and gives the default.
            If Double.TryParse(getValue(key, ""), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
            Return defaultValue
        End Function

        ''' <summary>Npgsql connection string of the traffic database, without user and password.</summary>
        Public Shared Property DBConn_ConnectionString As String
            Get
                ' Default used while the file has no entry: the local server on port 5432.
                Return getValue("DBConn_ConnectionString", "Host=127.0.0.1;Port=5432;Database=hmap_verkehr")
            End Get
            Set(value As String)
                setValue("DBConn_ConnectionString", value)
            End Set
        End Property

        Public Shared Property DBConn_UserName As String
            Get
                Return getValue("DBConn_UserName", "")
            End Get
            Set(value As String)
                setValue("DBConn_UserName", value)
            End Set
        End Property

        Public Shared Property DBConn_UserPWD As String
            Get
                ' A password set in this session wins over one in the file.
                If pSessionPwd IsNot Nothing Then Return pSessionPwd
                Return getValue("DBConn_UserPWD", "")
            End Get
            Set(value As String)
                ' Only kept in memory; unlike the other setters, this one never writes the config
                ' file.
                pSessionPwd = value
            End Set
        End Property

        ''' <summary>Folder of the user's own traffic-sign blocks.</summary>
        Public Shared Property DirectoryUserVZ As String
            Get
                Return getValue("DirectoryUserVZ", "")
            End Get
            Set(value As String)
                setValue("DirectoryUserVZ", value)
            End Set
        End Property

        ''' <summary>Folder into which road markings converted to blocks are written (BlockName2D.DWG).</summary>
        Public Shared Property DirectoryUserBM As String
            Get
                Return getValue("DirectoryUserBM", "")
            End Get
            Set(value As String)
                setValue("DirectoryUserBM", value)
            End Set
        End Property

        ''' <summary>Signs drawn from the database are turned into their grey symbols.</summary>
        Public Shared Property QueryFromDB_convertToGrey As Boolean
            Get
                Return getBool("QueryFromDB_convertToGrey", False)
            End Get
            Set(value As Boolean)
                ' Stored as "True" or "False", which getBool reads back through Boolean.TryParse.
                setValue("QueryFromDB_convertToGrey", value.ToString)
            End Set
        End Property

        ''' <summary>Saving skips grey symbols (those drawn from the database and left unchanged).</summary>
        Public Shared Property SaveToDB_onlyColor As Boolean
            Get
                Return getBool("SaveToDB_onlyColor", False)
            End Get
            Set(value As Boolean)
                setValue("SaveToDB_onlyColor", value.ToString)
            End Set
        End Property

        ''' <summary>Deleting sets the end date of the rows instead of removing them.</summary>
        Public Shared Property DeleteFromDB_byEndDate As Boolean
            Get
                Return getBool("DeleteFromDB_byEndDate", False)
            End Get
            Set(value As Boolean)
                setValue("DeleteFromDB_byEndDate", value.ToString)
            End Set
        End Property

        ''' <summary>Insertion scale of traffic-sign symbols.</summary>
        Public Shared Property ScaleVZ As Double
            Get
                Return getDouble("ScaleVZ", 1.0)
            End Get
            Set(value As Double)
                ' Written with the invariant culture so that getDouble reads it back on any
                ' locale.
                setValue("ScaleVZ", value.ToString(CultureInfo.InvariantCulture))
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Table layout of one kind of point object (mast, view, sign): table, own ID column,
    ''' parent ID columns with the block attributes that hold them, and the coordinate columns.
    ''' </summary>
    Friend NotInheritable Class VerkKindDef
        ''' <summary>
        ''' Written to verk_attribut.obj_kind to keep the attributes of the three kinds apart.
        ''' </summary>
        Friend ReadOnly Kind As String
        Friend ReadOnly Table As String
        Friend ReadOnly IdCol As String
        ''' <summary>
        ''' Block attribute that holds the object's own database ID; saveObject writes new IDs into
        ''' it.
        ''' </summary>
        Friend ReadOnly IdAttTag As String
        ''' <summary>
        ''' ParentCols and ParentAttTags run in parallel: saveObject reads attribute tag i into
        ''' column i.
        ''' </summary>
        Friend ReadOnly ParentCols As String()
        Friend ReadOnly ParentAttTags As String()
        Friend ReadOnly XCol As String
        Friend ReadOnly YCol As String

        ''' <summary>
        ''' Private, so only the three shared instances below exist. saveToDB and deleteFromDB
        ''' compare kinds by reference with IsNot.
        ''' </summary>
        Private Sub New(kind As String, table As String, idCol As String, idAttTag As String, parentCols As String(), parentAttTags As String(), xCol As String, yCol As String)
            Me.Kind = kind : Me.Table = table : Me.IdCol = idCol : Me.IdAttTag = idAttTag
            Me.ParentCols = parentCols : Me.ParentAttTags = parentAttTags : Me.XCol = xCol : Me.YCol = yCol
        End Sub

        ''' <summary>
        ''' A mast has no parent, so its parent arrays are empty and its rows carry only its own ID
        ''' and the data columns.
        ''' </summary>
        Friend Shared ReadOnly Mast As New VerkKindDef("MAST", "verk_mast", "vs_id", "MAST_ID", {}, {}, "vs_geom2d_x", "vs_geom2d_y")
        Friend Shared ReadOnly Betrachtung As New VerkKindDef("BETRACHTUNG", "verk_betrachtung", "bt_id", "MASTSICHT_ID", {"vs_id"}, {"MAST_ID"}, "bt_geom2d_x", "bt_geom2d_y")
        ''' <summary>
        ''' Index 0 is the view ID and index 1 the mast ID. saveObject depends on this order when it
        ''' copies the IDs from a sign's parent view.
        ''' </summary>
        Friend Shared ReadOnly VZ As New VerkKindDef("VZ", "verk_vz", "vz_id", "DB_ID", {"bt_id", "vs_id"}, {"MASTSICHT_ID", "MAST_ID"}, "vz_geom2d_x", "vz_geom2d_y")
        ''' <summary>Parents first, so that IDs handed down exist before the children are written.</summary>
        Friend Shared ReadOnly All As VerkKindDef() = {Mast, Betrachtung, VZ}

        ''' <summary>Columns after the ID and the parent IDs, in the order used by insert and select.</summary>
        Friend Function DataCols() As String()
            ' The order must match the values saveObject appends: X, Y, block name, layer,
            ' rotation, scale.
            Return {XCol, YCol, "block_name", "layer_name", "rotation", "scale"}
        End Function
    End Class

    ''' <summary>
    ''' Connection to the traffic database: login and logout, and the jobs that work on the whole
    ''' drawing (save, delete, clean, layer check) or read masts as a table.
    ''' </summary>
    Public NotInheritable Class DBConn

        ''' <summary>
        ''' Full connection string including user and password. It is set only by a successful
        ''' doLogin, and Nothing means logged out.
        ''' </summary>
        Private Shared pConnString As String = Nothing
        ''' <summary>
        ''' Set by a failed doLogin; it makes getLoginData show the dialog again even though the
        ''' config holds data.
        ''' </summary>
        Private Shared pLastLoginFailed As Boolean = False
        ''' <summary>
        ''' Symbol folder and application path given to the last successful doLogin; "" when Nothing
        ''' was passed.
        ''' </summary>
        Friend Shared pSymbolDir As String = ""
        Friend Shared pAppsPath As String = ""

        ''' <summary>
        ''' Prefix of the source name given with each message, followed by the method name.
        ''' </summary>
        Private Const SrcName As String = "TORTERIO.HMap.HMapVerkDB2.DBConn."

        ''' <summary>True after a successful doLogin until doLogout.</summary>
        Public Shared ReadOnly Property LoginActive As Boolean
            Get
                Return pConnString IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Makes sure the config holds connection, user and password. Without them, or after a
        ''' failed login, it asks for them in a dialog. False when the dialog is cancelled or dialogs are off.
        ''' </summary>
        Public Shared Function getLoginData() As Boolean
            ' The connection string and user are trimmed for the test but the password is not, so
            ' a password of spaces counts as present.
            If Not pLastLoginFailed AndAlso VerkehrConfig.DBConn_ConnectionString.Trim <> "" AndAlso
                    VerkehrConfig.DBConn_UserName.Trim <> "" AndAlso VerkehrConfig.DBConn_UserPWD <> "" Then
                Return True
            End If
            ' Without dialogs (tests, the host's command line) the login data stay missing.
            If Not Global.TORTERIO.TORTERIOTools.TORTERIOMessaging.ShowDialogs Then Return False
            ' True only when the user confirmed the dialog with a non-empty user name.
            Return showLoginDialog()
        End Function

        Private Shared Function showLoginDialog() As Boolean
            Using frm As New Form, txtConn As New TextBox, txtUser As New TextBox, txtPwd As New TextBox,
                  cmdOK As New Button, cmdCancel As New Button
                frm.Text = "Anmeldung VerkehrDB"
                frm.FormBorderStyle = FormBorderStyle.FixedDialog
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.MinimizeBox = False : frm.MaximizeBox = False
                frm.ClientSize = New Size(420, 150)
                Dim y As Integer = 12
                ' The three rows go at y = 12, 44 and 76; y ends at 108, so the buttons sit at 112
                ' and end at 138, inside the client height of 150.
                For Each pair In {Tuple.Create("Verbindung:", txtConn), Tuple.Create("Benutzer:", txtUser), Tuple.Create("Passwort:", txtPwd)}
                    Dim lbl As New Label With {.Text = pair.Item1, .Left = 10, .Top = y + 3, .Width = 90}
                    pair.Item2.SetBounds(105, y, 300, 22)
                    frm.Controls.Add(lbl) : frm.Controls.Add(pair.Item2)
                    y += 32
                Next
                ' Connection and user are filled in from the config; the password box starts empty
                ' each time.
                txtConn.Text = VerkehrConfig.DBConn_ConnectionString
                txtUser.Text = VerkehrConfig.DBConn_UserName
                txtPwd.UseSystemPasswordChar = True
                cmdOK.Text = "OK" : cmdOK.DialogResult = DialogResult.OK : cmdOK.SetBounds(240, y + 4, 80, 26)
                cmdCancel.Text = "Abbrechen" : cmdCancel.DialogResult = DialogResult.Cancel : cmdCancel.SetBounds(325, y + 4, 80, 26)
                frm.Controls.Add(cmdOK) : frm.Controls.Add(cmdCancel)
                frm.AcceptButton = cmdOK : frm.CancelButton = cmdCancel
                ' On cancel or an empty user name, nothing is stored. An empty password is
                ' accepted here.
                If frm.ShowDialog() <> DialogResult.OK OrElse txtUser.Text.Trim = "" Then Return False
                ' These two setters write the config file; the password below stays in memory
                ' only.
                VerkehrConfig.DBConn_ConnectionString = txtConn.Text.Trim
                VerkehrConfig.DBConn_UserName = txtUser.Text.Trim
                VerkehrConfig.DBConn_UserPWD = txtPwd.Text
                Return True
            End Using
        End Function

        ''' <summary>
        ''' Logs in: PostgreSQL checks user and password, then the schema of the traffic database
        ''' must be there. Symbol folder and application path are kept for the later jobs.
        ''' </summary>
        Public Shared Function doLogin(ConnectionString As String, UserName As String, UserPWD As String, SymbolDir As String, AppsPath As String) As Boolean
            Try
                ' The given string is parsed, and any user or password in it is replaced by the
                ' values passed in.
                Dim csb As New NpgsqlConnectionStringBuilder(ConnectionString)
                csb.Username = UserName
                csb.Password = UserPWD
                Using conn As New NpgsqlConnection(csb.ConnectionString)
                    conn.Open()
                    ' to_regclass returns NULL for a missing table instead of raising an error, so
                    ' one boolean tells whether all five tables can be found on the search path.
                    Using cmd As New NpgsqlCommand("SELECT to_regclass('verk_mast') IS NOT NULL AND to_regclass('verk_betrachtung') IS NOT NULL AND to_regclass('verk_vz') IS NOT NULL AND to_regclass('verk_attribut') IS NOT NULL AND to_regclass('verk_bm') IS NOT NULL", conn)
                        ' Thrown into the Catch below, so a wrong database counts as a failed
                        ' login just like a wrong password.
                        If Not CBool(cmd.ExecuteScalar()) Then
                            Throw New InvalidOperationException("Die Datenbank enthält die Tabellen der VerkehrDB nicht")
                        End If
                    End Using
                End Using
                ' Stored only after both the connection and the schema check succeeded, so
                ' LoginActive implies both.
                pConnString = csb.ConnectionString
                pLastLoginFailed = False
                pSymbolDir = If(SymbolDir, "")
                pAppsPath = If(AppsPath, "")
                Global.TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Angemeldet an VerkehrDB (" & UserName & ")", True, False, True)
                Return True
            Catch ex As Exception
                ' Any failure clears the login, and the flag makes the next getLoginData ask
                ' again.
                pConnString = Nothing
                pLastLoginFailed = True
                Global.TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Anmeldung an VerkehrDB fehlgeschlagen: " & ex.Message, SrcName & "doLogin", ex, Global.TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
                Return False
            End Try
        End Function

        Public Shared Sub doLogout()
            If pConnString IsNot Nothing Then
                ' This connection is never opened; it only names the pool of this connection
                ' string, whose idle connections ClearPool closes.
                Using conn As New NpgsqlConnection(pConnString)
                    NpgsqlConnection.ClearPool(conn)
                End Using
            End If
            pConnString = Nothing
        End Sub

        ''' <summary>An open connection of the active login; throws without one.</summary>
        Friend Shared Function openConnection() As NpgsqlConnection
            ' Each call opens a new connection that the caller owns and must dispose; Npgsql pools
            ' the physical connections behind it.
            If pConnString Is Nothing Then Throw New InvalidOperationException("Nicht an VerkehrDB angemeldet")
            Dim conn As New NpgsqlConnection(pConnString)
            conn.Open()
            Return conn
        End Function

        Friend Shared Function newCommand(conn As NpgsqlConnection, tx As NpgsqlTransaction, sql As String, ParamArray values As Object()) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, conn, tx)
            For i As Integer = 0 To values.Length - 1
                ' Nothing becomes DBNull, that is SQL NULL. The type is taken from the .NET value,
                ' so a String array is sent as an array that ANY can use.
                cmd.Parameters.AddWithValue("p" & i.ToString, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' Masts of the database as a table with the columns VS_ID, VS_Geom2D_X, VS_Geom2D_Y,
        ''' BLOCK_NAME, LAYER_NAME, ROTATION, SCALE and END_DATE. MastIDs limits it to those IDs
        ''' (Nothing: all); historic rows (end date reached) only with includeEnded.
        ''' </summary>
        Public Shared Function getFromDB_MAST(MastIDs As IEnumerable(Of String), includeEnded As Boolean) As DataTable
            ' Without a login it reports and returns Nothing instead of throwing like
            ' openConnection.
            If Not LoginActive Then
                Global.TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Nicht an VerkehrDB angemeldet, Abbruch", SrcName & "getFromDB_MAST", Nothing, Global.TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
                Return Nothing
            End If
            ' @p0 is includeEnded: True switches the date filter off. Otherwise a row whose end
            ' date is today is already left out, since end_date > current_date is false on that
            ' day.
            Dim sql As String = "SELECT vs_id AS ""VS_ID"", vs_geom2d_x AS ""VS_Geom2D_X"", vs_geom2d_y AS ""VS_Geom2D_Y"", block_name AS ""BLOCK_NAME"", layer_name AS ""LAYER_NAME"", rotation AS ""ROTATION"", scale AS ""SCALE"", end_date AS ""END_DATE"" FROM verk_mast WHERE (@p0 OR end_date IS NULL OR end_date > current_date)"
            Dim ids As String() = Nothing
            If MastIDs IsNot Nothing Then
                ' Nothing entries are dropped and the rest are trimmed. An empty list gives an
                ' empty array, which ANY never matches, so the table is empty rather than holding
                ' all masts.
                ids = MastIDs.Where(Function(s) s IsNot Nothing).Select(Function(s) s.Trim).ToArray
                sql &= " AND vs_id = ANY(@p1)"
            End If
            sql &= " ORDER BY vs_id"
            Using conn As NpgsqlConnection = openConnection()
                ' The second parameter is added only when an ID filter was appended, keeping the
                ' count equal to the @p names in the SQL.
                Using cmd As NpgsqlCommand = If(ids Is Nothing, newCommand(conn, Nothing, sql, includeEnded), newCommand(conn, Nothing, sql, includeEnded, ids))
                    Dim dt As New DataTable("VERK_MAST")
                    Using rd As NpgsqlDataReader = cmd.ExecuteReader()
                        ' The column names come from the quoted aliases, so they keep their upper
                        ' and mixed case.
                        dt.Load(rd)
                    End Using
                    Return dt
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Writes the traffic objects of the active drawing to the database: masts, views and
        ''' signs with their attributes (insert or update), road markings per group (replaced).
        ''' Objects without an ID get one from the database, written into their ID attribute;
        ''' children linked by their reference line take over their parent's ID. With
        ''' SaveToDB_onlyColor grey symbols are left out. OnlyBM writes the road markings alone.
        ''' </summary>
        Public Shared Sub saveToDB(Optional OnlyBM As Boolean = False)
            Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            Dim nObj As Integer = 0, nBM As Integer = 0, nSkip As Integer = 0
            ' The drawing transaction encloses the database transaction, and the database commits
            ' first. If anything throws before the commits, disposing both rolls back the rows and
            ' the IDs written into attributes together.
            Using docLock As DocumentLock = doc.LockDocument()
                Using tr As Transaction = doc.TransactionManager.StartTransaction()
                    Dim objs As VerkehrObjects = VerkehrObjFunctions.getObjectsFromDWG(doc, tr, True, False)
                    Using conn As NpgsqlConnection = openConnection()
                        Using tx As NpgsqlTransaction = conn.BeginTransaction()
                            ' Kinds run in the order of All, so masts get their IDs before views
                            ' and views before signs that take them over. With OnlyBM the empty
                            ' array skips this part.
                            For Each kd As VerkKindDef In If(OnlyBM, {}, VerkKindDef.All)
                                For Each o As VerkehrObj_Base In objs.VerkehrObjArr
                                    ' Each kind is a separate pass over all objects. Objects of
                                    ' another kind, and road markings without a KindDef, are left
                                    ' for their own pass or the loop below.
                                    If o.KindDef IsNot kd Then Continue For
                                    ' Grey symbols are counted as skipped only when
                                    ' SaveToDB_onlyColor is on; otherwise they are saved like
                                    ' coloured ones.
                                    If VerkehrConfig.SaveToDB_onlyColor AndAlso o.isGreySymbol2D = VerkehrObj_Base.GreyState.greysymbol Then
                                        nSkip += 1
                                        Continue For
                                    End If
                                    saveObject(tr, conn, tx, objs, o)
                                    nObj += 1
                                Next
                            Next
                            ' The first part seen of a group deletes all stored rows of that
                            ' group, then every part is inserted. A group of three parts gives one
                            ' DELETE and three saveRow calls, so the group ends up with exactly
                            ' the parts in the drawing.
                            Dim savedGroups As New HashSet(Of String)
                            For Each o As VerkehrObj_Base In objs.VerkehrObjArr
                                Dim bm As VerkehrObj_BMBase = TryCast(o, VerkehrObj_BMBase)
                                If bm Is Nothing Then Continue For
                                If savedGroups.Add(bm.HMapInternalBMGroupID) Then
                                    newCommand(conn, tx, "DELETE FROM verk_bm WHERE group_id = @p0", bm.HMapInternalBMGroupID).ExecuteNonQuery()
                                End If
                                bm.saveRow(tr, conn, tx)
                                nBM += 1
                            Next
                            tx.Commit()
                        End Using
                    End Using
                    tr.Commit()
                End Using
            End Using
            Global.TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCrLf & nObj.ToString & " Verkehrsobjekte und " & nBM.ToString & " Bodenmarkierungsteile in VerkehrDB gespeichert" &
                If(nSkip > 0, ", " & nSkip.ToString & " graue Symbole übergangen", ""), True, True, True)
        End Sub

        Private Shared Sub saveObject(tr As Transaction, conn As NpgsqlConnection, tx As NpgsqlTransaction, objs As VerkehrObjects, o As VerkehrObj_Base)
            Dim kd As VerkKindDef = o.KindDef
            ' Called before any attribute or position of the object is read.
            o.refresh(tr)
            ' parent IDs: from the parent found (by ID or by reference line) or as the attributes hold them
            Dim parentIds(kd.ParentCols.Length - 1) As String
            For i As Integer = 0 To kd.ParentCols.Length - 1
                parentIds(i) = o.getAtt(kd.ParentAttTags(i)).Trim
            Next
            Dim parent As VerkehrObj_Base = Nothing
            If TypeOf o Is VerkehrObj_Betrachtung Then
                ' For a view, a parent mast found in the drawing overrides the MAST_ID attribute.
                parent = DirectCast(o, VerkehrObj_Betrachtung).getParentObj(tr, objs, True)
                If parent IsNot Nothing Then parentIds(0) = parent.ObjID
            ElseIf TypeOf o Is VerkehrObj_VZ Then
                ' For a sign, the parent is its view: index 0 takes the view's ID, and index 1
                ' takes the view's MAST_ID only when that is not empty. Otherwise the sign's own
                ' attribute stays.
                parent = DirectCast(o, VerkehrObj_VZ).getParentObj(tr, objs, True)
                If parent IsNot Nothing Then
                    parentIds(0) = parent.ObjID
                    If parent.getAtt("MAST_ID").Trim <> "" Then parentIds(1) = parent.getAtt("MAST_ID").Trim
                End If
            End If
            For i As Integer = 0 To kd.ParentCols.Length - 1
                ' Attributes are written only when the new ID is non-empty and differs, so
                ' unchanged blocks are not touched and an empty ID never clears an attribute.
                If parentIds(i) <> "" AndAlso parentIds(i) <> o.getAtt(kd.ParentAttTags(i)).Trim Then o.setAtt(tr, kd.ParentAttTags(i), parentIds(i))
            Next
            ' own ID
            Dim id As String = o.ObjID
            If id = "" Then
                ' A new ID comes from the sequence verk_id_seq as text. It belongs to the database
                ' transaction, and the sequence value is not reused if the save is rolled back.
                id = CStr(newCommand(conn, tx, "SELECT nextval('verk_id_seq')::text").ExecuteScalar())
                ' A block without the ID attribute aborts the whole save with this exception, and
                ' both transactions roll back.
                If Not o.setAtt(tr, kd.IdAttTag, id) Then
                    Throw New InvalidOperationException("Block '" & o.BlockName & "' (Handle " & o.GeomObjID.Handle.ToString & ") hat kein Attribut " & kd.IdAttTag)
                End If
            End If
            ' row
            Dim cols As New List(Of String) From {kd.IdCol}
            cols.AddRange(kd.ParentCols)
            cols.AddRange(kd.DataCols)
            Dim vals As New List(Of Object) From {id}
            For Each p As String In parentIds
                ' An empty parent ID is stored as NULL, not as an empty string.
                vals.Add(If(p = "", Nothing, p))
            Next
            ' CObj on the first element makes the array Object() so that numbers and strings mix.
            ' The block name stored is the one returned by colorBlockName.
            vals.AddRange({CObj(o.Position.X), o.Position.Y, VerkehrObjFunctions.colorBlockName(o.BlockName), o.LayerName, o.Rotation, o.ScaleX})
            ' For a mast, cols holds vs_id, both coordinates, block_name, layer_name, rotation and
            ' scale, giving @p0 to @p6. On an existing vs_id all columns but the ID are
            ' overwritten, and end_date goes back to NULL, so an ended row becomes current again.
            ' Table and column names come only from the fixed VerkKindDef values.
            Dim sql As String = "INSERT INTO " & kd.Table & " (" & String.Join(", ", cols) & ", end_date, changed_by, changed_at) VALUES (" &
                String.Join(", ", Enumerable.Range(0, cols.Count).Select(Function(i) "@p" & i.ToString)) & ", NULL, current_user, now()) ON CONFLICT (" & kd.IdCol & ") DO UPDATE SET " &
                String.Join(", ", cols.Skip(1).Select(Function(c) c & " = EXCLUDED." & c)) & ", end_date = NULL, changed_by = current_user, changed_at = now()"
            newCommand(conn, tx, sql, vals.ToArray).ExecuteNonQuery()
            ' Stored attributes are replaced as a whole: all old rows go first, so tags no longer
            ' on the block disappear. Within one block, a repeated tag keeps the last value
            ' through ON CONFLICT.
            newCommand(conn, tx, "DELETE FROM verk_attribut WHERE obj_kind = @p0 AND obj_id = @p1", kd.Kind, id).ExecuteNonQuery()
            For Each a As VerkehrObj_Base.AttInfo In o.Attributes
                newCommand(conn, tx, "INSERT INTO verk_attribut (obj_kind, obj_id, tag, text_value, pos_x, pos_y) VALUES (@p0, @p1, @p2, @p3, @p4, @p5) ON CONFLICT (obj_kind, obj_id, tag) DO UPDATE SET text_value = EXCLUDED.text_value, pos_x = EXCLUDED.pos_x, pos_y = EXCLUDED.pos_y",
                           kd.Kind, id, a.Tag, a.Value, a.Position.X, a.Position.Y).ExecuteNonQuery()
            Next
        End Sub

        ''' <summary>
        ''' Asks for traffic objects in the active drawing and removes their rows (with their
        ''' attributes and, for road markings, their whole group) from the database. With
        ''' DeleteFromDB_byEndDate the rows get today's end date instead. OnlyBM leaves out all
        ''' but the road markings.
        ''' </summary>
        Public Shared Sub deleteFromDB(Optional OnlyBM As Boolean = False)
            Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            Dim opts As New PromptSelectionOptions()
            opts.MessageForAdding = "Verkehrsobjekte zum Löschen aus der VerkehrDB wählen: "
            Dim psr As PromptSelectionResult = doc.Editor.GetSelection(opts)
            ' A cancelled or empty selection leaves the database untouched.
            If psr.Status <> PromptStatus.OK OrElse psr.Value Is Nothing Then Return
            Dim selected As New HashSet(Of ObjectId)(psr.Value.GetObjectIds())
            ' Read once, so the closing message matches what was done even if the setting changes
            ' meanwhile.
            Dim byEndDate As Boolean = VerkehrConfig.DeleteFromDB_byEndDate
            Dim nDel As Integer = 0
            Using docLock As DocumentLock = doc.LockDocument()
                ' The drawing is only read here, and this transaction ends without a commit.
                Using tr As Transaction = doc.TransactionManager.StartTransaction()
                    Dim objs As VerkehrObjects = VerkehrObjFunctions.getObjectsFromDWG(doc, tr, True, False)
                    Using conn As NpgsqlConnection = openConnection()
                        Using tx As NpgsqlTransaction = conn.BeginTransaction()
                            Dim doneGroups As New HashSet(Of String)
                            For Each o As VerkehrObj_Base In objs.VerkehrObjArr
                                If Not selected.Contains(o.GeomObjID) Then Continue For
                                ' Masts, views and signs are handled only without OnlyBM; with
                                ' OnlyBM they fall to the branch below, which takes only road
                                ' markings.
                                If o.KindDef IsNot Nothing AndAlso Not OnlyBM Then
                                    ' An object without an ID was never saved, so there is no row
                                    ' to end or delete.
                                    If o.ObjID = "" Then Continue For
                                    Dim kd As VerkKindDef = o.KindDef
                                    If byEndDate Then
                                        ' Ending keeps the row and its attributes; nDel counts the
                                        ' rows updated, so 0 means no row with that ID.
                                        nDel += newCommand(conn, tx, "UPDATE " & kd.Table & " SET end_date = current_date, changed_by = current_user, changed_at = now() WHERE " & kd.IdCol & " = @p0", o.ObjID).ExecuteNonQuery()
                                    Else
                                        ' Only the object's own rows are counted; the attribute
                                        ' rows deleted next are not.
                                        nDel += newCommand(conn, tx, "DELETE FROM " & kd.Table & " WHERE " & kd.IdCol & " = @p0", o.ObjID).ExecuteNonQuery()
                                        newCommand(conn, tx, "DELETE FROM verk_attribut WHERE obj_kind = @p0 AND obj_id = @p1", kd.Kind, o.ObjID).ExecuteNonQuery()
                                    End If
                                ElseIf TypeOf o Is VerkehrObj_BMBase Then
                                    Dim g As String = DirectCast(o, VerkehrObj_BMBase).HMapInternalBMGroupID
                                    ' Selecting any one part removes its whole group, and each
                                    ' group is deleted only once, however many of its parts were
                                    ' selected.
                                    If doneGroups.Add(g) Then nDel += newCommand(conn, tx, "DELETE FROM verk_bm WHERE group_id = @p0", g).ExecuteNonQuery()
                                End If
                            Next
                            tx.Commit()
                        End Using
                    End Using
                End Using
            End Using
            Global.TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCrLf & nDel.ToString & If(byEndDate, " Datensätze in VerkehrDB beendet", " Datensätze aus VerkehrDB gelöscht"), True, True, True)
        End Sub

        ''' <summary>Removes every road marking from the database.</summary>
        Public Shared Sub cleanAllBMfromDB()
            ' There is no transaction and no selection; every row of verk_bm is removed in one
            ' statement.
            Using conn As NpgsqlConnection = openConnection()
                Dim n As Integer = newCommand(conn, Nothing, "DELETE FROM verk_bm").ExecuteNonQuery()
                Global.TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCrLf & n.ToString & " Bodenmarkierungsteile aus VerkehrDB gelöscht", True, True, True)
            End Using
        End Sub

        ''' <summary>
        ''' Checks the layer of every traffic block of the active drawing against the layer filters
        ''' of the database (longest matching block pattern wins), reports each block on a wrong
        ''' layer and leaves them selected.
        ''' </summary>
        Public Shared Sub getObjsWithWrongLayer()
            Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            Dim wrong As New List(Of ObjectId)
            Dim filters As New List(Of Tuple(Of String, String))
            Using conn As NpgsqlConnection = openConnection()
                ' Longest pattern first, then by text, so FirstOrDefault below takes the most
                ' specific match. Block "VZ_205" meets "VZ_2%" before "VZ_%"; the length counts
                ' the wildcard characters too.
                Using rd As NpgsqlDataReader = newCommand(conn, Nothing, "SELECT block_pattern, layer_name FROM verk_layer_filter ORDER BY length(block_pattern) DESC, block_pattern").ExecuteReader()
                    While rd.Read()
                        filters.Add(Tuple.Create(rd.GetString(0), rd.GetString(1)))
                    End While
                End Using
            End Using
            ' A read-only pass; the transaction ends without a commit and the drawing is not
            ' changed.
            Using tr As Transaction = doc.TransactionManager.StartTransaction()
                Dim objs As VerkehrObjects = VerkehrObjFunctions.getObjectsFromDWG(doc, tr, True, False)
                For Each o As VerkehrObj_Base In objs.VerkehrObjArr
                    If o.BlockName = "" Then Continue For
                    Dim name As String = VerkehrObjFunctions.colorBlockName(o.BlockName)
                    ' A block that matches no filter is not checked and never counts as wrong.
                    Dim f As Tuple(Of String, String) = filters.FirstOrDefault(Function(t) sqlLike(name, t.Item1))
                    ' Layer names are compared ignoring case.
                    If f IsNot Nothing AndAlso Not String.Equals(f.Item2, o.LayerName, StringComparison.OrdinalIgnoreCase) Then
                        wrong.Add(o.GeomObjID)
                        Global.TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Block '" & o.BlockName & "' (Handle " & o.GeomObjID.Handle.ToString & ") liegt auf Layer '" & o.LayerName & "' statt '" & f.Item2 & "'",
                            SrcName & "getObjsWithWrongLayer", Nothing, Global.TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
                    End If
                Next
            End Using
            ' The blocks stay selected as the implied selection, ready for the next command.
            If wrong.Count > 0 Then doc.Editor.SetImpliedSelection(wrong.ToArray)
            Global.TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCrLf & wrong.Count.ToString & " Verkehrsobjekte auf falschem Layer", True, True, True)
        End Sub

        ''' <summary>SQL LIKE (case-insensitive): % any text, _ one character, \ escapes.</summary>
        Friend Shared Function sqlLike(text As String, pattern As String) As Boolean
            ' The pattern becomes an anchored regex. For example, "VZ_%" gives "^VZ..*$", which
            ' matches "VZ1" but not "VZ", while "VZ\_%" gives "^VZ_.*$", where the underscore is
            ' literal.
            Dim rx As New System.Text.StringBuilder("^")
            Dim i As Integer = 0
            While i < pattern.Length
                Dim c As Char = pattern(i)
                ' A backslash makes the next character literal. A backslash at the very end has
                ' nothing to escape and falls to the last branch as a literal backslash.
                If c = "\"c AndAlso i + 1 < pattern.Length Then
                    i += 1 : rx.Append(System.Text.RegularExpressions.Regex.Escape(pattern(i).ToString))
                ElseIf c = "%"c Then
                    rx.Append(".*")
                ElseIf c = "_"c Then
                    rx.Append(".")
                Else
                    rx.Append(System.Text.RegularExpressions.Regex.Escape(c.ToString))
                End If
                i += 1
            End While
            rx.Append("$")
            ' Singleline lets "." also match line breaks, as % and _ do in SQL. The anchors
            ' require the whole name to match.
            Return System.Text.RegularExpressions.Regex.IsMatch(text, rx.ToString, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)
        End Function

    End Class

End Namespace
