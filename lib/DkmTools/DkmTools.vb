' The maker's DKM tools (TORTERIO.TORTERIODkmTools.DkmTools), written from their callers:
' preparation of cadastral-map (DKM) DXF files before they are read into a drawing.
Imports System.IO
Imports Teigha.DatabaseServices
Imports TORTERIO.TORTERIOTools

Namespace TORTERIO.TORTERIODkmTools

    Public NotInheritable Class DkmTools

        Private Sub New()
        End Sub

        ''' <summary>Suffix of the reduced copy: "Plan.dxf" becomes "Plan_DKM.dxf".</summary>
        Private Const ReducedSuffix As String = "_DKM"
        ''' <summary>Reduced copies older than this are removed by HMapDummyInit.</summary>
        Private Const KeepDays As Integer = 7

        ''' <summary>The folder that receives the reduced copies (below the user's temp folder).</summary>
        Public Shared ReadOnly Property WorkFolder As String
            Get
                Return Path.Combine(Path.GetTempPath(), "HMapDKM")
            End Get
        End Property

        ''' <summary>
        ''' Prepares the DKM tools for the session: creates the work folder and removes reduced
        ''' copies left there by sessions more than a week ago.
        ''' </summary>
        Public Shared Sub HMapDummyInit()
            Directory.CreateDirectory(WorkFolder)
            Dim limit As DateTime = DateTime.Now.AddDays(-KeepDays)
            For Each f As String In Directory.GetFiles(WorkFolder, "*" & ReducedSuffix & "*.dxf")
                Try
                    If File.GetLastWriteTime(f) < limit Then File.Delete(f)
                Catch ex As IOException
                    ' In use: kept for the next session.
                Catch ex As UnauthorizedAccessException
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Writes a copy of a DXF file that holds only its model space entities (with the layers,
        ''' linetypes and styles they use), so that reading it in adds the geometry without the
        ''' file's other layouts, unused tables and objects. Block references (INSERT with their
        ''' attributes) are left out, since their definitions are not carried over. The file is
        ''' read and written through the host's drawing database. The copy goes to the work folder
        ''' as "name_DKM.dxf"; an existing copy is replaced when AutoReplace is True and otherwise
        ''' kept, the new one getting a free name ("name_DKM_2.dxf" ...).
        ''' Returns the copy's full name, or "" when the file is missing, cannot be read or cannot
        ''' be written (the reason is logged).
        ''' </summary>
        Public Shared Function reduceToEntities(ByVal FileName As String, ByVal AutoReplace As Boolean) As String
            Try
                If String.IsNullOrEmpty(FileName) OrElse Not File.Exists(FileName) Then
                    TORTERIOMessaging.MessageAdd("DXF-Datei nicht gefunden: '" & FileName & "'", "TORTERIO.TORTERIODkmTools.DkmTools.reduceToEntities",
                                                 Nothing, TORTERIOMessaging.MsgTypes.Err)
                    Return ""
                End If
                Dim inserts As Integer = 0
                Dim target As String
                Using src As New Database(False, True), dst As New Database(True, True)
                    src.DxfIn(FileName, Nothing)
                    Dim ids As New ObjectIdCollection
                    Using tr As Transaction = src.TransactionManager.StartTransaction()
                        Dim bt As BlockTable = CType(tr.GetObject(src.BlockTableId, OpenMode.ForRead), BlockTable)
                        For Each id As ObjectId In CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord)
                            If TypeOf tr.GetObject(id, OpenMode.ForRead) Is BlockReference Then inserts += 1 Else ids.Add(id)
                        Next
                        tr.Commit()
                    End Using
                    If ids.Count > 0 Then
                        Dim msId As ObjectId
                        Using tr As Transaction = dst.TransactionManager.StartTransaction()
                            msId = CType(tr.GetObject(dst.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace)
                            tr.Commit()
                        End Using
                        src.WblockCloneObjects(ids, msId, New IdMapping, DuplicateRecordCloning.Ignore, False)
                    End If
                    Directory.CreateDirectory(WorkFolder)
                    target = TargetName(FileName, AutoReplace)
                    dst.DxfOut(target, 16, DwgVersion.Current)
                End Using
                If inserts > 0 Then
                    TORTERIOMessaging.MessageAdd(inserts.ToString & " Blockreferenz(en) beim Aufbereiten von '" & Path.GetFileName(FileName) & "' ausgelassen",
                                                 "TORTERIO.TORTERIODkmTools.DkmTools.reduceToEntities", Nothing, TORTERIOMessaging.MsgTypes.Info)
                End If
                Return target
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Fehler beim Aufbereiten der DXF-Datei '" & FileName & "'", "TORTERIO.TORTERIODkmTools.DkmTools.reduceToEntities",
                                             ex, TORTERIOMessaging.MsgTypes.Err)
                Return ""
            End Try
        End Function

        Private Shared Function TargetName(ByVal FileName As String, ByVal AutoReplace As Boolean) As String
            Dim baseName As String = Path.GetFileNameWithoutExtension(FileName) & ReducedSuffix
            Dim target As String = Path.Combine(WorkFolder, baseName & ".dxf")
            If AutoReplace OrElse Not File.Exists(target) Then Return target
            Dim n As Integer = 2
            Do
                target = Path.Combine(WorkFolder, baseName & "_" & n.ToString & ".dxf")
                n += 1
            Loop While File.Exists(target)
            Return target
        End Function

    End Class

End Namespace
