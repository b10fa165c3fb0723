' The maker's DKM tools (TORTERIO.TORTERIODkmTools.DkmTools), written from their callers:
' preparation of cadastral-map (DKM) DXF files before they are read into a drawing.
Imports System.IO
Imports System.Text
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
        ''' Writes a copy of an ASCII DXF file that holds only its drawing entities, so that
        ''' reading it in adds the geometry without the file's header variables, tables, block
        ''' definitions and objects. Block references (INSERT with their attributes) are left
        ''' out, since their definitions are not carried over; handle, owner and reactor groups
        ''' are dropped, since they point into the sections left out. The copy goes to the work
        ''' folder as "name_DKM.dxf"; an existing copy is replaced when AutoReplace is True and
        ''' otherwise kept, the new one getting a free name ("name_DKM_2.dxf" ...).
        ''' Returns the copy's full name, or "" when the file is missing, binary, has no entities
        ''' section or cannot be written (the reason is logged).
        ''' </summary>
        Public Shared Function reduceToEntities(ByVal FileName As String, ByVal AutoReplace As Boolean) As String
            Try
                If String.IsNullOrEmpty(FileName) OrElse Not File.Exists(FileName) Then
                    TORTERIOMessaging.MessageAdd("DXF-Datei nicht gefunden: '" & FileName & "'", "TORTERIO.TORTERIODkmTools.DkmTools.reduceToEntities",
                                                 Nothing, TORTERIOMessaging.MsgTypes.Err)
                    Return ""
                End If
                ' Latin-1 maps every byte to one character and back, so texts in any single-byte
                ' code page come through unchanged.
                Dim enc As Encoding = Encoding.GetEncoding(28591)
                Dim lines() As String = File.ReadAllLines(FileName, enc)
                If lines.Length > 0 AndAlso lines(0).StartsWith("AutoCAD Binary DXF", StringComparison.OrdinalIgnoreCase) Then
                    TORTERIOMessaging.MessageAdd("Binäre DXF-Dateien werden nicht unterstützt: '" & FileName & "'", "TORTERIO.TORTERIODkmTools.DkmTools.reduceToEntities",
                                                 Nothing, TORTERIOMessaging.MsgTypes.Err)
                    Return ""
                End If

                Dim outLines As New List(Of String)
                Dim inserts As Integer = 0
                Dim entities As Integer = 0
                If Not ExtractEntities(lines, outLines, entities, inserts) Then
                    TORTERIOMessaging.MessageAdd("Keine ENTITIES-Sektion in DXF-Datei: '" & FileName & "'", "TORTERIO.TORTERIODkmTools.DkmTools.reduceToEntities",
                                                 Nothing, TORTERIOMessaging.MsgTypes.Err)
                    Return ""
                End If

                Directory.CreateDirectory(WorkFolder)
                Dim target As String = TargetName(FileName, AutoReplace)
                File.WriteAllLines(target, outLines, enc)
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

        ''' <summary>
        ''' Copies the ENTITIES section of the group-code/value pairs into a minimal DXF (that
        ''' section and EOF). False if the file has no ENTITIES section.
        ''' </summary>
        Private Shared Function ExtractEntities(ByVal lines() As String, ByVal outLines As List(Of String),
                                                ByRef entityCount As Integer, ByRef insertCount As Integer) As Boolean
            Dim found As Boolean = False
            Dim inEntities As Boolean = False
            Dim skipping As Boolean = False     ' inside an INSERT and its ATTRIB ... SEQEND
            Dim inReactors As Boolean = False   ' inside a 102 {... } group list
            outLines.Add("  0") : outLines.Add("SECTION")
            outLines.Add("  2") : outLines.Add("ENTITIES")
            Dim i As Integer = 0
            While i + 1 < lines.Length
                Dim code As String = lines(i).Trim
                Dim value As String = lines(i + 1)
                Dim val As String = value.Trim
                i += 2
                If Not inEntities Then
                    If code = "0" AndAlso val = "SECTION" AndAlso i + 1 < lines.Length AndAlso lines(i).Trim = "2" AndAlso lines(i + 1).Trim = "ENTITIES" Then
                        inEntities = True
                        found = True
                        i += 2
                    End If
                    Continue While
                End If
                If code = "0" Then
                    If val = "ENDSEC" Then Exit While
                    inReactors = False
                    If val = "INSERT" Then
                        skipping = True
                        insertCount += 1
                        Continue While
                    End If
                    If skipping AndAlso (val = "ATTRIB" OrElse val = "SEQEND") Then Continue While
                    skipping = False
                    entityCount += 1
                ElseIf skipping Then
                    Continue While
                Else
                    Select Case code
                        Case "5", "330", "360"
                            Continue While
                        Case "102"
                            inReactors = val.StartsWith("{")
                            Continue While
                    End Select
                    If inReactors Then Continue While
                End If
                outLines.Add(lines(i - 2))
                outLines.Add(value)
            End While
            outLines.Add("  0") : outLines.Add("ENDSEC")
            outLines.Add("  0") : outLines.Add("EOF")
            Return found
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
