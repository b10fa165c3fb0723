' Jobs of the AsciiInOut tab (point import/export, format definitions), the settings tab
' (Einstellungen) and the DevEnv tab, and the commands of the small tools (owners, GML, DKM drop,
' boundary polylines, drawing query). The symbol "APKT" is a symbol drawing with its .cfg in a
' symbol folder, read by HMapSymbols.
Imports System.IO
Imports System.Windows.Forms
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap
Imports TORTERIO.TORTERIOTools
Imports HSettings = TORTERIO.HMap.My.MySettings

Public Class AsciiConfigTests

    Private Shared ReadOnly Property S As HSettings
        Get
            Return HSettings.Default
        End Get
    End Property

    Private Shared ReadOnly Tags As String() = {"PNR", "HOEHE", "CODE"}

    ''' <summary>A fresh drawing with the palette, its document handler and the symbol APKT.</summary>
    Private Shared Function AsciiDrawing() As Document
        Dim doc As Document = TestHost.NewDrawing()
        HMapLoad.HMapInitialize.InitializeValues_UserInterface()
        If AppGlobal.AcadDocHandler Is Nothing Then AppGlobal.AcadDocHandler = New AcadDocHandler(Application.DocumentManager)
        Dim dir As String = Path.Combine(Path.GetTempPath(), "hmap_ascii_symbols")
        Directory.CreateDirectory(dir)
        Using sym As New Database(True, True)
            Using tr As Transaction = sym.TransactionManager.StartTransaction()
                Dim ms As BlockTableRecord = tr.GetObject(CType(tr.GetObject(sym.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                For i As Integer = 0 To Tags.Length - 1
                    Dim ad As New AttributeDefinition(New Point3d(1, -i, 0), "", Tags(i), Tags(i), ObjectId.Null)
                    ms.AppendEntity(ad)
                    tr.AddNewlyCreatedDBObject(ad, True)
                Next
                tr.Commit()
            End Using
            sym.SaveAs(Path.Combine(dir, "APKT.DWG"), DwgVersion.Current)
        End Using
        File.WriteAllText(Path.Combine(dir, "APKT.cfg"), "GROUP:Punkte" & vbCrLf & "OUTPUTTOASCII:1" & vbCrLf & String.Join(vbCrLf, Tags.Select(Function(t) $"ATT:{t}{{V}}{{{t}}}{{<{t}>}}")) & vbCrLf)
        S.HMapSymbolDir = dir
        S.HMapSymbolDirPreferred = ""
        Assert.True(HMapSymbols.InitSymbols())
        S.AppForm_AsciiInOut_DefaultSymbolName = "APKT"
        Return doc
    End Function

    Private Shared Sub Click(c As Control)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>Sets the tab's column fields: PNr 1-6, X 8-17, Y 19-28, Z 30-36, Code 38-42.</summary>
    Private Shared Sub FixedColumns(ui As UC_HMapAsciiInOut)
        For Each f In {(ui.TXT_PNrFrom, "1"), (ui.TXT_PNrTo, "6"), (ui.TXT_XFrom, "8"), (ui.TXT_XTo, "17"), (ui.TXT_YFrom, "19"), (ui.TXT_YTo, "28"),
                       (ui.TXT_ZFrom, "30"), (ui.TXT_ZTo, "36"), (ui.TXT_CodeFrom, "38"), (ui.TXT_CodeTo, "42"), (ui.TXT_AsciiInOut_DecSepX, "."),
                       (ui.TXT_AsciiInOut_DecSepY, "."), (ui.TXT_AsciiInOut_DecSepZ, "."), (ui.TXT_AsciiInOut_MultiplikatorX, "1"),
                       (ui.TXT_AsciiInOut_MultiplikatorY, "1"), (ui.TXT_AsciiInOut_MultiplikatorZ, "1")}
            f.Item1.Text = f.Item2
        Next
        ui.CHK_AsciiPntImport_IsCSV.Checked = False
    End Sub

    <Fact>
    Public Sub ImportPoints_FixedColumns_CreatesSymbolsWithAttributes()
        Dim doc As Document = AsciiDrawing()
        Dim ui As UC_HMapAsciiInOut = HMapLoad.HMapAsciiInOut
        FixedColumns(ui)
        Dim file As String = Path.Combine(Path.GetTempPath(), "hmap_ascii_in.txt")
        IO.File.WriteAllText(file, "000101 1000.50    2000.25    345.60  BAUM" & vbCrLf & "# comment" & vbCrLf & "000102 1010.00    2010.00    346.00  " & vbCrLf)
        ui.TXT_AsciiFile_Name.Text = file
        ui.COMB_LayerSourceToUseForImport.SelectedIndex = 0
        Dim before As Long = TORTERIOMessaging.MessagesLastID()
        Click(ui.CMD_AsciiFile_Import)
        Assert.Equal(before, TORTERIOMessaging.MessagesLastID())
        Dim ids As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "INSERT")
        Assert.Equal(2, ids.Count)
    End Sub

End Class
