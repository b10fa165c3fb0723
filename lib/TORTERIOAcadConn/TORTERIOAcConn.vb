' The maker's host connection (TORTERIO.TORTERIOAcadConn.TORTERIOAcConn and AcadVersionSpecific),
' written from the plug-in's calls: the current document, its COM objects, command line output
' and commands sent to the host.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Namespace TORTERIO.TORTERIOAcadConn

    Public Module TORTERIOAcConn

        Private pConnected As Boolean = False

        ''' <summary>Connects to the running host: True when its document manager answers.</summary>
        Public Function AcConnect() As Boolean
            Try
                pConnected = Application.DocumentManager IsNot Nothing
            Catch ex As Exception
                pConnected = False
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Verbindung zur CAD-Anwendung nicht möglich", ex)
            End Try
            Return pConnected
        End Function

        Public Sub AcDisConnect()
            pConnected = False
        End Sub

        Public ReadOnly Property AcadDocument_Current As Document
            Get
                If Application.DocumentManager Is Nothing Then Return Nothing
                Return Application.DocumentManager.MdiActiveDocument
            End Get
        End Property

        Public ReadOnly Property AcadDocDatabase_Current As Database
            Get
                Dim doc As Document = AcadDocument_Current
                If doc Is Nothing Then Return Nothing
                Return doc.Database
            End Get
        End Property

        Public ReadOnly Property AcadDocEditor_Current As Editor
            Get
                Dim doc As Document = AcadDocument_Current
                If doc Is Nothing Then Return Nothing
                Return doc.Editor
            End Get
        End Property

        Public ReadOnly Property AcadDocCOM As BricscadApp.IAcadDocument
            Get
                Dim doc As Document = AcadDocument_Current
                If doc Is Nothing Then Return Nothing
                Return AcadVersionSpecific.getAcadDocCOM(doc, False)
            End Get
        End Property

        Public ReadOnly Property AcadAppCOM As BricscadApp.AcadApplication
            Get
                Return CType(Application.AcadApplication, BricscadApp.AcadApplication)
            End Get
        End Property

        ''' <summary>The host's version as "main.minor", read from its ACADVER system variable.</summary>
        Private Function VersionParts() As String()
            Dim ver As String = CStr(Application.GetSystemVariable("ACADVER"))
            Dim num As New System.Text.StringBuilder
            For Each c As Char In ver
                If Char.IsDigit(c) OrElse c = "."c Then num.Append(c) Else Exit For
            Next
            Dim parts As String() = num.ToString.Split("."c)
            If parts.Length < 2 Then parts = New String() {parts(0), "0"}
            Return parts
        End Function

        Public ReadOnly Property AcadApp_VersionMain As String
            Get
                Return VersionParts()(0)
            End Get
        End Property

        Public ReadOnly Property AcadApp_VersionMinor As String
            Get
                Return VersionParts()(1)
            End Get
        End Property

        Public ReadOnly Property AcadApp_VersionDouble As Double
            Get
                Dim p As String() = VersionParts()
                Return Double.Parse(p(0) & "." & p(1), Globalization.CultureInfo.InvariantCulture)
            End Get
        End Property

        Public ReadOnly Property AcadApp_ProductName As String
            Get
                Return AcadAppCOM.Name
            End Get
        End Property

        ''' <summary>
        ''' Writes a message to the command line of the current document. NewLine starts it on a
        ''' line of its own, WithPrompt shows the command prompt again afterwards and UpdateScreen
        ''' lets the host show it at once.
        ''' </summary>
        Public Sub AcSendMessage(Message As String, Optional NewLine As Boolean = True, Optional WithPrompt As Boolean = False, Optional UpdateScreen As Boolean = True)
            Dim ed As Editor = AcadDocEditor_Current
            If ed Is Nothing Then Return
            Dim txt As String = If(Message, "")
            If NewLine AndAlso Not (txt.StartsWith(vbCr) OrElse txt.StartsWith(vbLf)) Then txt = vbLf & txt
            ed.WriteMessage(txt)
            If WithPrompt Then ed.PostCommandPrompt()
            If UpdateScreen Then ed.UpdateScreen()
        End Sub

        Public Sub AcSendCommandPrompt()
            Dim ed As Editor = AcadDocEditor_Current
            If ed IsNot Nothing Then ed.PostCommandPrompt()
        End Sub

        ''' <summary>
        ''' Sends a command string to the current document, as typed: it runs at once (on the current
        ''' layer); inside a transparent command (CMDACTIVE bit 2) it answers the prompt that was interrupted.
        ''' </summary>
        Public Sub AcSendCommand(Command As String)
            Dim doc As Document = AcadDocument_Current
            If doc Is Nothing Then Return
            If (CInt(Application.GetSystemVariable("CMDACTIVE")) And 2) <> 0 Then
                doc.SendStringToExecute(Command, True, False, False)
            Else
                AcadVersionSpecific.getAcadDocCOM(doc).SendCommand(Command)
            End If
        End Sub

        ''' <summary>Gives the keyboard focus back to the drawing window.</summary>
        Public Sub AcSetFocus()
            Try
                Application.MainWindow.Focus()
            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fokus auf Zeichnung nicht setzbar", ex)
            End Try
        End Sub

        Public Sub PaletteSetUnDock(PalSet As Bricscad.Windows.PaletteSet)
            If PalSet Is Nothing Then Return
            PalSet.Dock = Bricscad.Windows.DockSides.None
        End Sub

        ''' <summary>Converts a point of the drawing window (pixels) to world coordinates.</summary>
        Public Function getWorldCoordsFromScreenCoords(X As Integer, Y As Integer) As Point3d
            Dim ed As Editor = AcadDocEditor_Current
            Dim pnt As Point3d = ed.PointToWorld(New System.Drawing.Point(X, Y))
            Return New Point3d(pnt.X, pnt.Y, 0)
        End Function

        ''' <summary>
        ''' Clips a block reference to the closed outline Points (world coordinates), as the
        ''' host's XCLIP does: a spatial filter in the reference's extension dictionary.
        ''' </summary>
        Public Function BlockRefClip(BlRef As BlockReference, Points As Point3dCollection) As Boolean
            If BlRef Is Nothing OrElse Points Is Nothing OrElse Points.Count < 3 Then Return False
            Try
                Dim tr As Transaction = BlRef.Database.TransactionManager.TopTransaction
                Dim toBlock As Matrix3d = BlRef.BlockTransform.Inverse
                Dim pts2d As New Point2dCollection
                For Each p As Point3d In Points
                    Dim pb As Point3d = p.TransformBy(toBlock)
                    pts2d.Add(New Point2d(pb.X, pb.Y))
                Next
                If pts2d.Count > 3 AndAlso pts2d(0).GetDistanceTo(pts2d(pts2d.Count - 1)) < 0.000001 Then pts2d.RemoveAt(pts2d.Count - 1)
                Dim def As New Teigha.DatabaseServices.Filters.SpatialFilterDefinition(pts2d, Vector3d.ZAxis, 0.0, 0.0, 0.0, True)
                Dim sf As New Teigha.DatabaseServices.Filters.SpatialFilter
                sf.Definition = def
                If Not BlRef.IsWriteEnabled Then BlRef.UpgradeOpen()
                If BlRef.ExtensionDictionary.IsNull Then BlRef.CreateExtensionDictionary()
                Dim ext As DBDictionary = CType(tr.GetObject(BlRef.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
                Dim filDict As DBDictionary
                If ext.Contains("ACAD_FILTER") Then
                    filDict = CType(tr.GetObject(ext.GetAt("ACAD_FILTER"), OpenMode.ForWrite), DBDictionary)
                Else
                    filDict = New DBDictionary
                    ext.SetAt("ACAD_FILTER", filDict)
                    tr.AddNewlyCreatedDBObject(filDict, True)
                End If
                If filDict.Contains("SPATIAL") Then
                    tr.GetObject(filDict.GetAt("SPATIAL"), OpenMode.ForWrite).Erase()
                    filDict.Remove("SPATIAL")
                End If
                filDict.SetAt("SPATIAL", sf)
                tr.AddNewlyCreatedDBObject(sf, True)
                Return True
            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Block konnte nicht zugeschnitten werden", ex)
                Return False
            End Try
        End Function

    End Module

    ''' <summary>Host calls whose form differs between host versions.</summary>
    Public Class AcadVersionSpecific

        ''' <summary>The COM document of a .NET document; ShowErrors reports a failure.</summary>
        Public Shared Function getAcadDocCOM(Doc As Document, Optional ShowErrors As Boolean = True) As BricscadApp.IAcadDocument
            If Doc Is Nothing Then Return Nothing
            Try
                Return CType(Doc.AcadDocument, BricscadApp.IAcadDocument)
            Catch ex As Exception
                If ShowErrors Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("COM-Dokument nicht ermittelbar", ex)
                Return Nothing
            End Try
        End Function

        Public Shared Function getAppWindowLocation(AppWindow As Bricscad.Windows.Window) As System.Drawing.Point
            Return AppWindow.Location
        End Function

        Public Shared Function getAppWindowSize(AppWindow As Bricscad.Windows.Window) As System.Drawing.Size
            Return AppWindow.Size
        End Function

        ''' <summary>Window handle of the active document's window.</summary>
        Public Shared Function getDocumentWindowHandle(AcadApp As BricscadApp.AcadApplication) As Integer
            Return CInt(AcadApp.ActiveDocument.HWND)
        End Function

    End Class

End Namespace
