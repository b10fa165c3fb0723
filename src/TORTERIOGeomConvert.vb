' Converts GML surface data into 3D faces in a DXF drawing, and collects unique vertices into a
' text point file. The triangle import reads each GML file of a folder into a DataSet and takes
' every POSLIST row with exactly four coordinate lines. It appends one 3D face per row to model
' space, on a layer named after the file, all inside one transaction on one database that is then
' written as DXF. The point extraction walks either GML files or the 3DFACE entities of each DWG
' in a folder, keys every vertex by its coordinates so repeats are dropped, and writes
' PntsFromFaces01.txt into that folder. Each public entry point notes the last message ID first
' and, at its end, shows the messages added since then if an error occurred.
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports Teigha.Geometry
Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports System.IO
Imports System.Xml
Imports System.Collections.ObjectModel
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports Bricscad.Runtime


Public Class TORTERIOGeomConvert

   ''' <summary>
   ''' Wraps one vertex and gives it a key used for de-duplication in
   ''' TORTERIOGeomToPoints_createPointsFromTriangles.
   ''' </summary>
   Private Class PntItem
      Dim pPnt As Point3d
      Dim pKey As String = ""

      Friend Sub New(ByRef Pnt As Point3d)
         pPnt = Pnt
      End Sub

      ''' <summary>
      ''' Built on first read and cached in pKey, where an empty string means not built yet. Each
      ''' coordinate is formatted to ten integer digits and five decimals, so vertices that differ
      ''' only beyond the fifth decimal share a key. For example X=1234.567891 gives
      ''' "0000001234.56789" (using the current culture's decimal separator), and the whole key
      ''' joins X, Y and Z with "|".
      ''' </summary>
      Friend ReadOnly Property Key As String
         Get
            If pKey = "" Then
               pKey &= Format(pPnt.X, "0000000000.00000") & "|"
               pKey &= Format(pPnt.Y, "0000000000.00000") & "|"
               pKey &= Format(pPnt.Z, "0000000000.00000")
            End If
            Key = pKey
         End Get
      End Property

      ''' <summary>
      ''' Unlike Key, this uses the full ToString value with no rounding. Commas become dots so the
      ''' file stays dot-decimal under a comma culture, e.g. X=12.5, Y=3, Z=0.25 becomes
      ''' "12.5;3;0.25".
      ''' </summary>
      Friend Function getFileContent() As String
         Return pPnt.X.ToString.Replace(",", ".") & ";" & pPnt.Y.ToString.Replace(",", ".") & ";" & pPnt.Z.ToString.Replace(",", ".")
      End Function
   End Class

#Region "HMap Triangles to Points"

   ''' <summary>
   ''' Asks for a folder and reads each top-level GML file into one dictionary shared across the
   ''' files, so a coordinate triple found in several files is written only once.
   ''' </summary>
   Public Shared Sub TORTERIOGeomToPoints_importGML()


      ' Messages before this ID belong to earlier runs; only newer ones are checked and shown at
      ' the end.
      Dim Akt_LastID As Long = MessagesLastID(MsgTypes.All)
      Dim File_Points As String = "PntsFromFaces01.txt"

      Dim FolderBrowserDialog As New FolderBrowserDialog()

      Dim Res As DialogResult = FolderBrowserDialog.ShowDialog()

      If Res = Windows.Forms.DialogResult.OK Then
         If My.Computer.FileSystem.DirectoryExists(FolderBrowserDialog.SelectedPath) = True Then
            Dim Files = My.Computer.FileSystem.GetFiles(FolderBrowserDialog.SelectedPath, FileIO.SearchOption.SearchTopLevelOnly, "*.GML")
            If Files IsNot Nothing AndAlso Files.Count > 0 Then
               Dim PntList As New Dictionary(Of String, String)
               For Each gmlfile As String In Files
                  ' The helper returns only the points that were new for this file, while
                  ' PntList.Count is the running total over all files.
                  Dim Faces As Integer = TORTERIOGeomToPoints_importGML(gmlfile, PntList)
                  AcSendMessage("File: " & gmlfile & " / points: " & Faces.ToString & " (cum: " & PntList.Count.ToString & ")", True, False, True)
               Next


               If PntList IsNot Nothing AndAlso PntList.Count > 0 Then
                  Dim FileNamePnts As String = My.Computer.FileSystem.CombinePath(FolderBrowserDialog.SelectedPath, File_Points)
                  ' If the user declines or the delete fails, the file still exists and the check
                  ' below skips writing, so an existing point file is never overwritten without
                  ' consent.
                  If My.Computer.FileSystem.FileExists(FileNamePnts) Then
                     If MsgBox("File '" & FileNamePnts & "' exists, delete?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        Try
                           My.Computer.FileSystem.DeleteFile(FileNamePnts)
                        Catch ex As Exception
                           MessageAdd("Error saving pointfile '" & FileNamePnts & "', file exists and can't be deleted.", "TORTERIO.HMap.TORTERIOGeomConvert.TORTERIOGeomToPoints_importGML", Nothing, MsgTypes.All, False, Nothing)
                        End Try
                     End If
                  End If

                  If Not My.Computer.FileSystem.FileExists(FileNamePnts) Then
                     Dim textFile As StreamWriter = Nothing
                     Try

                        textFile = New StreamWriter(FileNamePnts)
                        ' Keys and values are the same text, one "X;Y;Z" string per unique point.
                        For Each pnt As String In PntList.Values

                           textFile.WriteLine(pnt)
                        Next

                        textFile.Close()
                        textFile.Dispose()
                        textFile = Nothing
                     Catch ex As Exception
                        Debug.Print(ex.Message)
                        MessageAdd("Error saving pointfile '" & FileNamePnts & "'.", "TORTERIO.HMap.TORTERIOGeomConvert.TORTERIOGeomToPoints_importGML", ex, MsgTypes.All, False, Nothing)
                     End Try
                  End If


               End If

            End If
         End If
      End If

      If MessagesErrOccured(Akt_LastID) Then
         MessagesShow(Akt_LastID, MsgTypes.All, Nothing, False, False)
      End If

   End Sub
#End Region


#Region "GML to HMap Triangles"

   ''' <summary>
   ''' Runs the GML-to-DXF import driven by the form: it reads the source folder and the destination
   ''' name from its text boxes, and it reports progress in its two progress bars and file label.
   ''' Each step runs only while bFct is still True, so the first failed check stops the rest and
   ''' only leaves a message.
   ''' </summary>
   Public Shared Sub TORTERIOGeomToTriangles_importFromGML(ByRef AppFormObj As F_GmlToDXF)
      '--- Declaration
      Dim Akt_LastID As Long = MessagesLastID(MsgTypes.All)
      Dim AllFacesCount As Integer = 0


      Dim bFct As Boolean

      Dim GmlFilenames As ReadOnlyCollection(Of String)
      Dim f As Database
      Dim sFileNameAct As String
      Dim bDestNewCreate As Boolean
      Dim trReadOnly As Transaction
      Dim ms As BlockTableRecord


      AppFormObj.Cursor = Cursors.WaitCursor

      ' Both bars get a zero range until the counts are known, so a run that stops during
      ' validation shows no progress.
      AppFormObj.PROG_EraseExistingTriangles.Maximum = 0
      AppFormObj.PROG_EraseExistingTriangles.Minimum = 0

      AppFormObj.PROG_ImportNewTriangles.Maximum = 0
      AppFormObj.PROG_ImportNewTriangles.Minimum = 0

      '--- Parameter
      bFct = True

      '--- Src-Dir
      Dim sSrcFolder As String = AppFormObj.TXT_SourceFilesFolder.Text.Trim
      If Not My.Computer.FileSystem.DirectoryExists(sSrcFolder) Then
         MessageAdd("Kein GML-Quellverzeichnis angegeben oder" _
                    & " Verzeichnis ungültig.", _
                    "TORTERIO.HMap.F_GmlToDXF.TORTERIOGeomToTriangles_importFromGML", _
                    Nothing, MsgTypes.All, False, Nothing)
         bFct = False
      End If
      GmlFilenames = Nothing
      If bFct Then
         '--- GML-Dateien in Src-Dir
         GmlFilenames = My.Computer.FileSystem.GetFiles(sSrcFolder, _
                                                        FileIO.SearchOption.SearchTopLevelOnly, _
                                                        "*.gml")
         If GmlFilenames Is Nothing OrElse GmlFilenames.Count = 0 Then
            MessageAdd("Keine GML-Dateien in GML-Quellverzeichnis vorhanden.", _
                             "TORTERIO.HMap.F_GmlToDXF.TORTERIOGeomToTriangles_importFromGML", _
                             Nothing, MsgTypes.All, False, Nothing)
            bFct = False
         Else
            AppFormObj.PROG_ImportNewTriangles.Maximum = _
               GmlFilenames.Count
            ' The minimum is 1 because the import loop sets Value from a counter that starts at 1.
            AppFormObj.PROG_ImportNewTriangles.Minimum = 1
         End If
      End If

      '--- open database
      f = Nothing
      sFileNameAct = AppFormObj.TXT_DestDxfFilename.Text
      bDestNewCreate = False

      If bFct Then
         If sFileNameAct.Trim.Length = 0 Then
            MessageAdd("Kein DXF-Zieldateiname angegeben.", _
                "TORTERIO.HMap.F_GmlToDXF.TORTERIOGeomToTriangles_importFromGML", _
                Nothing, MsgTypes.All, False, Nothing)
            bFct = False
         Else
            ' The extension check ignores case, so "terrain" becomes "terrain.dxf" and
            ' "terrain.DXF" stays unchanged.
            If Not sFileNameAct.ToUpper.EndsWith(".DXF") Then
               sFileNameAct &= ".dxf"
            End If

            ' When the destination exists, bDestNewCreate is True: the existing drawing is loaded,
            ' and entities on the layers of these GML files are erased first. Otherwise a new
            ' database with default drawing content is built.
            If My.Computer.FileSystem.FileExists(sFileNameAct) Then
               bDestNewCreate = True
            End If
         End If
      End If


      '*** Import activity  
      If bFct Then
         trReadOnly = Nothing
         Try
            '--- open and read file
            f = New Database(Not bDestNewCreate, True)
            If bDestNewCreate Then
               ' DXF import messages go to a log beside the target, e.g. "t.dxf.log".
               ' CloseInput(True) loads everything into memory, so the same path can be
               ' overwritten by DxfOut later.
               f.DxfIn(sFileNameAct, _
                           sFileNameAct & ".log")
               f.CloseInput(True)
            End If

            '--- in transaction
            trReadOnly = f.TransactionManager.StartTransaction()

            '--- open ModelSpace
            ms = getModelSpace(trReadOnly, f, OpenMode.ForWrite)
            ' The erase bar counts every model space entity, read through the underlying COM model
            ' space object.
            AppFormObj.PROG_EraseExistingTriangles.Maximum = _
                (CType(ms.AcadObject, 
                        BricscadDb.IAcadModelSpace)).Count
            AppFormObj.PROG_EraseExistingTriangles.Minimum = 1

            '--- delete existing layers --> only in the "imported" triangle files
            Dim a As Integer = 0
            If bDestNewCreate Then
               ' Layer names are kept in one ";"-delimited string so that a Contains test on
               ' ";NAME;" matches whole names only. For the files t1.gml and t10.gml it holds
               ' ";T1;T10;", and layer "t1" matches ";T1;" but nothing inside T10.
               Dim LayBuild As String = ";"
               For Each sLayFile As String In GmlFilenames
                  LayBuild &= getLayernameFromFilename(sLayFile).ToUpper & ";"
               Next

               '--- delete all existing elements in set of layers
               Dim AllObjCnt As Integer = 0
               For Each objId As ObjectId In ms

                  a += 1

                  ' The bar is refreshed only every 100 entities to keep UI redraws down on large
                  ' drawings.
                  If a Mod 100 = 0 Then
                     AppFormObj.PROG_EraseExistingTriangles.Value = a
                     AppFormObj.PROG_EraseExistingTriangles.Refresh()
                  End If

                  If objId.IsValid AndAlso _
                     Not objId.IsErased Then

                     Dim e As Entity = trReadOnly.GetObject(objId, OpenMode.ForRead)
                     ' Both sides are upper-cased, so the layer match ignores case, just as
                     ' getLayernameFromFilename upper-cases names.
                     If LayBuild.Contains(";" & e.Layer.ToUpper & ";") Then
                        '--- erase
                        e.UpgradeOpen()
                        e.Erase()

                        AllObjCnt += 1
                     End If
                  End If

               Next
               AppFormObj.PROG_EraseExistingTriangles.Value = _
                   AppFormObj.PROG_EraseExistingTriangles.Maximum
               AppFormObj.PROG_EraseExistingTriangles.Refresh()
               AcSendMessage("Objects deleted: " & AllObjCnt.ToString, True, False, True)

            End If

            '--- import the triangles of all GML files
            a = 0
            ' All files share this transaction and model space, so faces from every file are
            ' committed or discarded together. An exception raised while a file's XML is read is
            ' not caught in the helper; it reaches the Catch below and ends the import without
            ' saving.
            For Each sGmlFile As String In GmlFilenames

               '--- refresh prog
               AppFormObj.L_CurrentFileName.Text = sGmlFile
               AppFormObj.L_CurrentFileName.Refresh()
               a += 1
               AppFormObj.PROG_ImportNewTriangles.Value = a
               AppFormObj.PROG_ImportNewTriangles.Refresh()

               Dim FacesVisit As Integer = _
                  TORTERIOGeomToTriangles_importGML(sGmlFile, f, trReadOnly, ms)
               AllFacesCount += FacesVisit
               AcSendMessage("File: " & sGmlFile & " / Faces: " & FacesVisit.ToString & " (" & AllFacesCount.ToString & ")", True, False, True)

            Next
            AppFormObj.PROG_ImportNewTriangles.Value = _
               AppFormObj.PROG_ImportNewTriangles.Maximum
            AppFormObj.PROG_ImportNewTriangles.Refresh()
            ' The commit must come before DxfOut, or the new faces and erasures would not be in
            ' the written file.
            trReadOnly.Commit()
            trReadOnly.Dispose()
            trReadOnly = Nothing

            '--- save file
            f.DxfOut(sFileNameAct, 6, DwgVersion.AC1027)

            '--- save settings in reg
            My.Settings.GMLImport_DestDxfFile = sFileNameAct
            My.Settings.GMLImport_SourceFolder = sSrcFolder
            My.Settings.Save()
         Catch ex As Exception
            MessageAdd("Fehler beim Import von GML.", _
                       "TORTERIO.HMap.F_GmlToDXF.TORTERIOGeomToTriangles_importFromGML", _
                       ex, MsgTypes.All, False, Nothing)
         Finally
            ' If Commit was not reached, disposing the open transaction discards its changes. The
            ' database is disposed on every path.
            If trReadOnly IsNot Nothing Then
               trReadOnly.Dispose()
               trReadOnly = Nothing
            End If
            If f IsNot Nothing Then
               If Not f.IsDisposed Then f.Dispose()
               f = Nothing
            End If
         End Try
      End If

      ' The cursor is reset and the total reported whether or not the import succeeded;
      ' AllFacesCount holds the faces counted before any failure.
      AppFormObj.Cursor = Cursors.Default
      AcSendMessage("Faces imported: " & AllFacesCount.ToString, True, False, True)

      If MessagesErrOccured(Akt_LastID) Then
         MessagesShow(Akt_LastID, MsgTypes.All, Nothing, False, False)
      End If
   End Sub

   ''' <summary>
   ''' Derives a layer name from a GML path. The name is upper-cased, every ".GML" in it is removed
   ''' (not just a trailing one), and a path containing "\" is reduced with TORTERIO_StringPart.
   ''' Characters in the list below are replaced by "_". Because of the upper-casing, two files
   ''' differing only in case map to the same layer.
   ''' </summary>
   Private Shared Function getLayernameFromFilename(ByVal Filename As String) As String

      ' The name is cut at "\"; where the system lists paths with another separator (Mono on
      ' Linux: "/"), it is written as "\".
      Filename = Filename.Replace(IO.Path.DirectorySeparatorChar, "\"c)
      Dim Lay As String = Filename.Trim.ToUpper.Replace(".GML", "")
      If Lay.Contains("\") Then
         Lay = TORTERIO_StringPart(Lay, -1, "\")
      End If
      '--- Replace
      For Each c As Char In "<>/\"":;?*|=‘"
         If Lay.Contains(c) Then
            Lay = Lay.Replace(c, "_")
         End If
      Next

      Return Lay

   End Function

#Region "Import GMl_Files"
   ''' <summary>
   ''' Adds the faces of one GML file to the caller's transaction and model space, and returns the
   ''' number of faces appended. The caller commits or discards them with the rest.
   ''' </summary>
   Private Shared Function TORTERIOGeomToTriangles_importGML(ByVal GmlFileName As String, _
                                                        ByRef DB As Database, _
                                                        ByRef TrAct As Transaction, _
                                                        ByRef ModSp As BlockTableRecord) As Integer


      TORTERIOGeomToTriangles_importGML = 0

      Dim ds As New System.Data.DataSet
      Using xmlRd As New XmlTextReader(GmlFileName)
         ' The DTD is ignored and no resolver is set, so no external DTD or entity is loaded while
         ' reading.
         xmlRd.DtdProcessing = DtdProcessing.Ignore
         xmlRd.XmlResolver = Nothing
         ' ReadXml infers tables from the element structure. The code below works only if that
         ' yields a table POSLIST with a text column POSLIST_TEXT, one row per position list.
         ds.ReadXml(xmlRd)
      End Using

      Dim LayCreate As Boolean = False
      Dim LayName As String = getLayernameFromFilename(GmlFileName)
      Dim LayId As ObjectId = ObjectId.Null 

      If ds.Tables.Contains("POSLIST") AndAlso _
         ds.Tables("POSLIST").Columns.Contains("POSLIST_TEXT") Then
         Try
            For Each r As System.Data.DataRow In ds.Tables("POSLIST").Rows

               Dim txt As String = r("POSLIST_TEXT").ToString
               ' Tabs are removed and the text is split at CRLF, so one point per line is
               ' expected, with its values separated by spaces. A row whose list does not split
               ' into exactly four lines is skipped.
               Dim ar() As String = txt.Replace(vbTab, "").Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)

               If ar.GetUpperBound(0) <> 3 Then Continue For

               ' The layer is created on the first usable row only, so a file without valid rows
               ' adds no layer.
               If Not LayCreate Then

                  '--- create layer
                  LayId = TORTERIOAcTools.createLayer(TrAct, DB, LayName, 7, -1, 0, "", True, True, 0)
                  LayCreate = True
               End If

               Dim pArr(3) As Point3d
               For idx As Integer = 0 To 3
                  Dim aPnt() = ar(idx).Split(New String(0) {" "}, StringSplitOptions.RemoveEmptyEntries)

                  ' Val reads only dot decimals and stops at the first character it cannot parse,
                  ' so commas are replaced first ("12,5" gives 12.5). A line with fewer than three
                  ' values raises an index error, which the Catch below turns into a message.
                  Dim X As Double = Val(aPnt(0).Replace(",", "."))
                  Dim Y As Double = Val(aPnt(1).Replace(",", "."))
                  Dim Z As Double = Val(aPnt(2).Replace(",", "."))
                  pArr(idx) = New Point3d(X, Y, Z)
               Next
               ' The four parsed points become the corners of one face, with all four edges
               ' visible.
               Dim fc As New Face(pArr(0), pArr(1), pArr(2), pArr(3), True, True, True, True)
               fc.LayerId = LayId
               ModSp.AppendEntity(fc)
               ' Registering the face with the transaction ties it to Commit or abort, together
               ' with the other new objects.
               TrAct.AddNewlyCreatedDBObject(fc, True)
               TORTERIOGeomToTriangles_importGML += 1
            Next
         Catch ex As Exception
            ' After an error the rest of this file's rows are skipped, but faces already appended
            ' stay and are included in the returned count.
            MessageAdd("Error creating DWG from GML", _
                       "TORTERIO.HMap.TORTERIOGeomConvert.TORTERIOGeomToTriangles_importGML", _
                       Nothing, MsgTypes.All, False, Nothing)
         End Try
      Else
         MessageAdd("Unknown GML Format (Table 'PosList' missing or column 'POSLIST_TEXT' is missing), please contact hotline@vendor.example", _
                    "TORTERIO.HMap.TORTERIOGeomConvert.TORTERIOGeomToTriangles_importGML", _
                    Nothing, MsgTypes.All, False, Nothing)
      End If
   End Function

#End Region

#End Region

   ''' <summary>
   ''' Same row filter as the triangle import, but coordinates are kept as text. Duplicates are
   ''' therefore found by exact string match: "1.0" and "1.00" count as different points. Returns
   ''' the number of keys this file added to DestList.
   ''' </summary>
   Private Shared Function TORTERIOGeomToPoints_importGML(ByVal GmlFileName As String, _
                                                     ByRef DestList As Dictionary(Of String, String)) As Integer

      TORTERIOGeomToPoints_importGML = 0


      Dim ds As New System.Data.DataSet
      Using xmlRd As New XmlTextReader(GmlFileName)
         xmlRd.DtdProcessing = DtdProcessing.Ignore
         xmlRd.XmlResolver = Nothing
         ds.ReadXml(xmlRd)
      End Using


      If ds.Tables.Contains("POSLIST") AndAlso _
         ds.Tables("POSLIST").Columns.Contains("POSLIST_TEXT") Then
         Try
            For Each r As System.Data.DataRow In ds.Tables("POSLIST").Rows

               Dim txt As String = r("POSLIST_TEXT").ToString
               Dim ar() As String = txt.Replace(vbTab, "").Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)

               If ar.GetUpperBound(0) <> 3 Then Continue For

               Dim pArr(3) As Point3d
               For idx As Integer = 0 To 3
                  Dim aPnt() = ar(idx).Split(New String(0) {" "}, StringSplitOptions.RemoveEmptyEntries)

                  Dim X As String = aPnt(0).Replace(",", ".")
                  Dim Y As String = aPnt(1).Replace(",", ".")
                  Dim Z As String = aPnt(2).Replace(",", ".")
                  ' The key is also the output line, e.g. values "1,5 2 3" give "1.5;2;3".
                  Dim key As String = X & ";" & Y & ";" & Z
                  If Not DestList.ContainsKey(key) Then
                     DestList.Add(key, key)
                     TORTERIOGeomToPoints_importGML += 1
                  End If

               Next

            Next
         Catch ex As Exception
            MessageAdd("Error creating points from GML", _
                       "TORTERIO.HMap.TORTERIOGeomConvert.TORTERIOGeomToPoints_importGML", _
                       Nothing, MsgTypes.All, False, Nothing)
         End Try
      Else
         MessageAdd("Unknown GML Format (Table 'PosList' missing or column 'POSLIST_TEXT' is missing), please contact hotline@vendor.example", _
                    "TORTERIO.HMap.TORTERIOGeomConvert.TORTERIOGeomToPoints_importGML", _
                    Nothing, MsgTypes.All, False, Nothing)
      End If


   End Function

#Region "Points aus exisitierendem HMap Netz"

   ''' <summary>
   ''' Asks for any DWG file and uses only its folder. Every top-level DWG there is read, and the
   ''' vertices of its 3D faces are gathered, de-duplicated by the rounded PntItem key across all
   ''' files.
   ''' </summary>
   Public Shared Sub TORTERIOGeomToPoints_createPointsFromTriangles()
      Dim Akt_LastID As Long = MessagesLastID(MsgTypes.All)
      Dim BasePntsFileName As String = "PntsFromFaces01.txt"
      Dim BasePntsDict As New Dictionary(Of String, PntItem)

      '--- Datenbank
      Dim db As Database = Nothing
      Dim tr As Transaction = Nothing

      '--- Eingabedatei von HMAP
      Dim Ed As Bricscad.EditorInput.Editor = _
         Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
      Dim PromptPref As New Bricscad.EditorInput.PromptOpenFileOptions( _
         "Select a DWG file in the folder of all files to be converted: ")
      PromptPref.DialogCaption = "HMap - createPointsFromTriangles"
      Dim PromptRes As Bricscad.EditorInput.PromptFileNameResult = _
         Ed.GetFileNameForOpen(PromptPref)

      If PromptRes IsNot Nothing AndAlso _
         PromptRes.Status = Bricscad.EditorInput.PromptStatus.OK AndAlso _
         My.Computer.FileSystem.FileExists(PromptRes.StringResult) Then

         '--- Datei wurde ausgewählt, alle Dateien dieses Ordners importieren
         Dim fi As FileInfo = My.Computer.FileSystem.GetFileInfo(PromptRes.StringResult)
         Dim FolderName As String = fi.Directory.FullName
         Dim Files = My.Computer.FileSystem.GetFiles(FolderName, _
                                                     FileIO.SearchOption.SearchTopLevelOnly, _
                                                     "*.DWG")
         For Each dwgfile As String In Files

            Try
               '--- in try because of "OutOfMemoryException"
               db = New Database(False, True)
               db.ReadDwgFile(dwgfile, FileOpenMode.OpenForReadAndAllShare, False, Nothing)
               tr = db.TransactionManager.StartTransaction()
               Dim modSp As BlockTableRecord = TORTERIOAcTools.getModelSpace(tr, db, OpenMode.ForRead)

               For Each ObjId As ObjectId In modSp
                 ' The class is checked through the ObjectId before opening, so entities other
                 ' than 3D faces are never opened.
                 If ObjId.ObjectClass.DxfName = "3DFACE" Then
                     Dim fc As Face = tr.GetObject(ObjId, OpenMode.ForRead)
                     Dim i As Short

                     ' All four corners are taken. A face whose last corner repeats another gives
                     ' the same key twice, and that point is stored once.
                     For i = 0 To 3
                        Dim pnt As Point3d = fc.GetVertexAt(i)
                        Dim hndVert As New PntItem(pnt)
                        ' When two vertices round to the same key, the first one seen is kept, and
                        ' its unrounded coordinates are what get written.
                        If Not BasePntsDict.ContainsKey(hndVert.Key) Then
                           BasePntsDict.Add(hndVert.Key, hndVert)
                           ' Progress goes to the debug output every 50,000 unique points.
                           If BasePntsDict.Count Mod 50000 = 0 Then
                              Debug.Print("Pnts: " & BasePntsDict.Count.ToString)
                           End If
                        End If
                     Next
                  End If
               Next

            Catch ex As Exception
               Debug.Print(ex.Message)
               MessageAdd("Error reading DWG file '" & dwgfile & "'.", _
                          "TORTERIO.HMap.TORTERIOGeomConvert.TORTERIOGeomToPoints_createPointsFromTriangles", _
                          ex, MsgTypes.All, False, Nothing)
            Finally
               ' Disposing per file frees each drawing before the next one loads. Setting the
               ' variables to Nothing keeps the next iteration's Finally from disposing them
               ' again.
               If tr IsNot Nothing Then
                  tr.Dispose()
                  tr = Nothing
               End If
               If db IsNot Nothing Then
                  If Not db.IsDisposed Then db.Dispose()
                  db = Nothing
               End If
            End Try
            AcSendMessage("File: " & dwgfile & " / Points cumulated: " & BasePntsDict.Count.ToString, True, False, True)
         Next

         If BasePntsDict IsNot Nothing AndAlso BasePntsDict.Count > 0 Then
            Dim FileNameNodes As String = My.Computer.FileSystem.CombinePath(FolderName, BasePntsFileName)
            If My.Computer.FileSystem.FileExists(FileNameNodes) Then
               If MsgBox("File '" & FileNameNodes & "' exists, delete?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                  Try
                     My.Computer.FileSystem.DeleteFile(FileNameNodes)
                  Catch ex As Exception
                     MessageAdd("Error saving pointfile '" & FileNameNodes & "', file exists and can't be deleted.", _
                                "TORTERIO.HMap.TORTERIOGeomConvert.TORTERIOGeomToTriangles_importGML", _
                                Nothing, MsgTypes.All, False, Nothing)
                  End Try
               End If
            End If

            ' As in the GML path, the file is written only if it is absent now, either because it
            ' never existed or because the user agreed to delete it and the delete succeeded.
            If My.Computer.FileSystem.FileExists(FileNameNodes) = False Then
               Dim textFile As StreamWriter = Nothing
               Try
                  textFile = New StreamWriter(FileNameNodes)
                  For Each bpItem As PntItem In BasePntsDict.Values
                     ' Each line is one vertex as "X;Y;Z" with dot decimals, from
                     ' PntItem.getFileContent.
                     textFile.WriteLine(bpItem.getFileContent)
                  Next
                  textFile.Close()
                  textFile.Dispose()
                  textFile = Nothing
               Catch ex As Exception
                  Debug.Print(ex.Message)
                  MessageAdd("Error saving pointfile '" & FileNameNodes & "'.", _
                             "TORTERIO.HMap.TORTERIOGeomConvert.TORTERIOGeomToPoints_createPointsFromTriangles", _
                             ex, MsgTypes.All, False, Nothing)
               End Try
            End If
         End If

      End If

      If MessagesErrOccured(Akt_LastID) Then
         MessagesShow(Akt_LastID, MsgTypes.All, Nothing, False, False)
      End If
   End Sub
#End Region
End Class
