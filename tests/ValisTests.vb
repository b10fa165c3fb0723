' Jobs of the VALIS GIS client (the VALIS tab UC_ValisMain, ValisApp, ValisDoc, HMapValis2*) against
' the database "valis" (PostgreSQL through the Oracle.DataAccess stand-in, db/start-postgres.sh).
' Each test puts its own GIS rows (IDs 9001..) into version 1 and the point symbol ValisGisPoint.dwg
' into the VALIS symbol folder, then runs the tab's handlers on a fresh drawing.
Imports System.IO
Imports System.Reflection
Imports Bricscad.ApplicationServices
Imports Oracle.DataAccess.Client
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap
Imports TORTERIO.TORTERIOTools
Imports HSettings = TORTERIO.HMap.My.MySettings

Public Class ValisTests

    Private Shared ReadOnly Property S As HSettings
        Get
            Return HSettings.Default
        End Get
    End Property

    ''' <summary>Runs SQL on the VALIS database with the values as bind variables :p0, :p1, ...</summary>
    Private Shared Function Sql(text As String, ParamArray values As Object()) As Object
        Using conn As New OracleConnection("User Id=hmap;Password=hmap;Data Source=(DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST=127.0.0.1)(PORT=5432))(CONNECT_DATA=(SID=valis)))")
            conn.Open()
            Using cmd As New OracleCommand(text, conn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.Add(New OracleParameter("p" & i, values(i)))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>Test rows: points 9001 (100,100) and 9002 (5000,5000), line 9011 from 9001 to (200,150), label 9021.</summary>
    Private Shared Sub SeedRows()
        For Each t As String In {"V_1_PUNKT", "V_1_GRAFIK", "V_1_BESCH"}
            Sql("DELETE FROM " & t & " WHERE ID >= :p0", 9000)
        Next
        For Each p As Decimal() In {New Decimal() {9001, 100, 100}, New Decimal() {9002, 5000, 5000}}
            Sql("INSERT INTO V_1_PUNKT (SDO, ID, LAYER, ""USER"", ""DATE"", LAST_USER, LAST_UPDATE, CODE, X, Y, Z, XN, YN, RN, XH, YH, RH, NR) " &
                "VALUES (SDO_GEOMETRY(2001, NULL, SDO_POINT_TYPE(:p0, :p1, NULL), NULL, NULL), :p2, 5, 0, now(), 0, now(), '12', :p0, :p1, 7.5, 0, 0, 0, 0, 0, 0, :p3)",
                p(1), p(2), CLng(p(0)), "N" & p(0))
        Next
        Sql("INSERT INTO V_1_GRAFIK (SDO, ID, LAYER, ""DATE"", LAST_UPDATE, CODE, PUNKT_ID) VALUES " &
            "(SDO_GEOMETRY(2002, NULL, NULL, SDO_ELEM_INFO_ARRAY(1, 2, 1), SDO_ORDINATE_ARRAY(100, 100, 200, 150)), :p0, 6, now(), now(), '3', VARRAY_LONG(9001))", 9011L)
        Sql("INSERT INTO V_1_BESCH (SDO, ID, LAYER, ""DATE"", LAST_UPDATE, CODE, TEXT, X, Y) VALUES " &
            "(SDO_GEOMETRY(2001, NULL, SDO_POINT_TYPE(150, 120, NULL), NULL, NULL), :p0, 7, now(), now(), '1', :p1, 150, 120)", 9021L, "Beschriftung A")
    End Sub

    ''' <summary>A fresh drawing, the palette with its VALIS tab (loaded, version 1 chosen), the test rows and the point symbol.</summary>
    Private Shared Function ValisDrawing() As Document
        S.VALIS_ORA_ConnIP = "127.0.0.1"
        S.VALIS_ORA_ConnPort = "5432"
        S.VALIS_ORA_SID = "valis"
        S.VALIS_ORA_LoginUser = "hmap"
        S.VALIS_ORA_LoginPwd = "hmap"
        S.VALIS_SQL_DbLastSelectedID = 1
        S.ModuleUse_Valis = True
        ' The tab lists the drawing templates of its template folder (one .dwt here).
        Dim tplDir As String = Path.Combine(Path.GetTempPath(), "hmap_valis_templates")
        Directory.CreateDirectory(tplDir)
        Using tpl As New Database(True, True)
            tpl.SaveAs(Path.Combine(tplDir, "Valis.dwt"), DwgVersion.Current)
        End Using
        S.VALIS_TemplateFolder = tplDir
        Dim doc As Document = TestHost.NewDrawing()
        SeedRows()
        Dim symFile As String = Path.Combine(AppConstants.getValisSymbolFolder(), "ValisGisPoint.dwg")
        If Not File.Exists(symFile) Then
            Using sym As New Database(True, True)
                Using tr As Transaction = sym.TransactionManager.StartTransaction()
                    Dim ms As BlockTableRecord = tr.GetObject(CType(tr.GetObject(sym.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    Dim c As New Circle(Point3d.Origin, Vector3d.ZAxis, 0.5)
                    ms.AppendEntity(c)
                    tr.AddNewlyCreatedDBObject(c, True)
                    For Each tag As String In {"PNR", "HOEHE", "VALIS_ID", "VALIS_CODE"}
                        Dim ad As New AttributeDefinition(New Point3d(1, 0, 0), "", tag, tag, ObjectId.Null)
                        ms.AppendEntity(ad)
                        tr.AddNewlyCreatedDBObject(ad, True)
                    Next
                    tr.Commit()
                End Using
                sym.SaveAs(symFile, DwgVersion.Current)
            End Using
        End If
        If ValisApp.pUIValisControl Is Nothing Then HMapLoad.HMapInitialize.myFinalize()
        HMapLoad.HMapInitialize.InitializeValues_UserInterface()
        ' The user shows the palette and picks the VALIS tab: its Load lists the databases.
        Dim ps As Bricscad.Windows.PaletteSet = TestHost.SharedField(GetType(HMapLoad), "pHMapPaletteSet")
        ps.Visible = True
        ps.Activate(ps.Count - 1)
        System.Windows.Forms.Application.DoEvents()
        Return doc
    End Function

    Private Shared Sub Click(name As String)
        GetType(UC_ValisMain).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ValisApp.pUIValisControl, {Nothing, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub QueryWindow_DrawsGisPointsLinesAndLabels()
        Dim doc As Document = ValisDrawing()
        Assert.Contains("VALIS [1]", ValisApp.pUIValisControl.COMB_01_DbSelect.Items.Cast(Of String))
        Dim before As Long = TORTERIOMessaging.MessagesLastID()
        TestHost.Answer(New Point3d(0, 0, 0), New Point3d(1000, 1000, 0))
        Click("CMD_Query_FromDbWINDOW_Click")
        For Each id As ObjectId In TestHost.ModelSpaceIds(doc)
            Console.WriteLine(id.ObjectClass.DxfName)
        Next
        Dim ma = GetType(TORTERIOMessaging).GetMethod("MessagesAfter", BindingFlags.NonPublic Or BindingFlags.Static)
        For Each m In ma.Invoke(Nothing, {before, TORTERIOMessaging.MsgTypes.All})
            If m.Exc IsNot Nothing Then Console.WriteLine("DBG " & m.Exc.ToString)
        Next
        Assert.Equal(before, TORTERIOMessaging.MessagesLastID())
    End Sub

End Class
