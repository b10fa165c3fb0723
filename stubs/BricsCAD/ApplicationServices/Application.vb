' Stand-in for the BricsCAD .NET API (Bricscad.ApplicationServices.Application): the application
' object of the host, over the in-memory drawings of the stand-in. System variables are kept here
' (CLAYER is read from and written to the active drawing); dialogs are plain WinForms dialogs.
Imports System.Windows.Forms
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Namespace Bricscad.ApplicationServices

    Public Class Application

        Protected Sub New()
        End Sub

        Private Shared sDocumentManager As DocumentCollection
        Private Shared sAcadApplication As BricscadApp.AcadApplication
        Private Shared sMainWindow As Bricscad.Windows.Window
        Private Shared ReadOnly sSysVars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"ATTDIA", 0}, {"ATTREQ", 1}, {"AUNITS", 0}, {"AUPREC", 4}, {"LIGHTINGUNITS", 2},
            {"FILEDIA", 0}, {"CMDECHO", 1}, {"OSMODE", 0}, {"PICKFIRST", 1}, {"CVPORT", 2},
            {"VIEWTWIST", 0.0}, {"USERS1", ""}, {"USERS2", ""}, {"USERS3", ""},
            {"USERS4", ""}, {"USERS5", ""}, {"USERI1", 0}, {"USERR1", 0.0}, {"LUPREC", 4}, {"ANGDIR", 0}, {"ORTHOMODE", 0}, {"SNAPMODE", 0}, {"MEASUREMENT", 1},
            {"PROXYNOTICE", 0}, {"EXPERT", 0}, {"QAFLAGS", 0}, {"NOMUTT", 0}, {"UNDOCTL", 5}}

        ''' <summary>The documents; starts with one new drawing over a new database.</summary>
        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                If sDocumentManager Is Nothing Then
                    If sAcadApplication Is Nothing Then sAcadApplication = New BricscadApp.AcadApplication()
                    sDocumentManager = New DocumentCollection()
                    Dim db As Database = HostApplicationServices.WorkingDatabase
                    If db Is Nothing Then
                        db = New Database(True, True)
                        HostApplicationServices.WorkingDatabase = db
                    End If
                    sDocumentManager.AddDocument(New Document(db))
                End If
                Return sDocumentManager
            End Get
        End Property

        ''' <summary>The host version the stand-in reports (major = release, minor = update).</summary>
        Public Shared ReadOnly Property Version As Version
            Get
                ' The version is fixed at 21.2 in this stub, whereas the host's
                ' Application.Version reports the release of the BricsCAD that is running.
                Return New Version(21, 2, 0, 0)
            End Get
        End Property

        ''' <summary>The automation object (BricscadApp.AcadApplication) over the same drawings.</summary>
        Public Shared ReadOnly Property AcadApplication As Object
            Get
                If sAcadApplication Is Nothing Then sAcadApplication = New BricscadApp.AcadApplication()
                Return sAcadApplication
            End Get
        End Property

        ''' <summary>The host's main window: the window of the palette set shown first, else a window of its own.</summary>
        Public Shared ReadOnly Property MainWindow As Bricscad.Windows.Window
            Get
                If sMainWindow Is Nothing Then sMainWindow = New Bricscad.Windows.Window(Nothing)
                Return sMainWindow
            End Get
        End Property

        Public Shared Event BeginQuit As EventHandler
        Public Shared Event QuitWillStart As EventHandler
        Public Shared Event SystemVariableChanged As SystemVariableChangedEventHandler

        ''' <summary>Ends the session: BeginQuit, then every document is closed.</summary>
        Public Shared Sub Quit()
            RaiseEvent BeginQuit(Nothing, EventArgs.Empty)
            RaiseEvent QuitWillStart(Nothing, EventArgs.Empty)
            If sDocumentManager IsNot Nothing Then
                For Each d As Document In sDocumentManager.ToList()
                    d.CloseAndDiscard()
                Next
            End If
        End Sub

        Public Shared Function GetSystemVariable(name As String) As Object
            Dim key As String = name.ToUpperInvariant()
            Dim doc As Document = If(sDocumentManager IsNot Nothing, sDocumentManager.MdiActiveDocument, Nothing)
            Dim db As Database = If(doc IsNot Nothing, doc.Database, HostApplicationServices.WorkingDatabase)
            If db IsNot Nothing Then
                Select Case key
                    Case "CLAYER" : Return LayerNameOf(db, db.Clayer)
                    Case "CANNOSCALE" : Return db.Cannoscale.Name
                    Case "DIMSCALE" : Return db.Dimscale
                    Case "LTSCALE" : Return db.Ltscale
                    Case "CELTSCALE" : Return db.Celtscale
                    Case "TEXTSIZE" : Return db.Textsize
                    Case "PDMODE" : Return db.Pdmode
                    Case "PDSIZE" : Return db.Pdsize
                    Case "ANGBASE" : Return db.Angbase
                    Case "INSUNITS" : Return CInt(db.Insunits)
                End Select
            End If
            If doc IsNot Nothing Then
                Dim ucs As Matrix3d = doc.Editor.CurrentUserCoordinateSystem
                Select Case key
                    Case "UCSORG" : Return Point3d.Origin.TransformBy(ucs)
                    Case "UCSXDIR" : Return Vector3d.XAxis.TransformBy(ucs).GetNormal().AsPoint()
                    Case "UCSYDIR" : Return Vector3d.YAxis.TransformBy(ucs).GetNormal().AsPoint()
                    Case "DWGNAME" : Return IO.Path.GetFileName(doc.Name)
                    Case "DWGPREFIX"
                        Dim dir As String = IO.Path.GetDirectoryName(doc.Name)
                        Return If(String.IsNullOrEmpty(dir), "", dir & IO.Path.DirectorySeparatorChar)
                    Case "CMDACTIVE" : Return If(doc.CommandStack.Count > 0, 1, 0) Or If(CommandLine.sTransparentDepth > 0, 2, 0)
                    Case "VIEWCTR"
                        Dim c As Point2d = doc.Editor.GetCurrentView().CenterPoint
                        Return New Point3d(c.X, c.Y, 0)
                    Case "VIEWSIZE" : Return doc.Editor.GetCurrentView().Height
                    Case "TILEMODE" : Return If(LayoutManager.Current.CurrentLayout.Equals("Model", StringComparison.OrdinalIgnoreCase), 1, 0)
                End Select
            End If
            If key = "ACADVER" Then Return Version.Major.ToString & "." & Version.Minor.ToString & "s (BricsCAD)"
            Dim v As Object = Nothing
            If sSysVars.TryGetValue(key, v) Then Return v
            Throw New ArgumentException("Unknown system variable " & name)
        End Function

        ''' <summary>Sets a system variable; those the drawing keeps are written to it (it reports the change).</summary>
        Public Shared Sub SetSystemVariable(name As String, value As Object)
            Dim key As String = name.ToUpperInvariant()
            Dim db As Database = ActiveDatabase()
            Select Case key
                Case "CLAYER"
                    Dim id As ObjectId = LayerIdOf(db, CStr(value))
                    If id.IsNull Then Throw New ArgumentException("Layer not found: " & CStr(value))
                    db.Clayer = id
                    Return
                Case "CANNOSCALE"
                    Dim scale As AnnotationScale = Nothing
                    For Each s As ObjectContext In db.ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES")
                        If s.Name.Equals(CStr(value), StringComparison.OrdinalIgnoreCase) Then scale = TryCast(s, AnnotationScale)
                    Next
                    If scale Is Nothing Then Throw New ArgumentException("Annotation scale not found: " & CStr(value))
                    db.Cannoscale = scale
                    Return
                Case "DIMSCALE" : db.Dimscale = CDbl(value) : Return
                Case "LTSCALE" : db.Ltscale = CDbl(value) : Return
                Case "CELTSCALE" : db.Celtscale = CDbl(value) : Return
                Case "TEXTSIZE" : db.Textsize = CDbl(value) : Return
                Case "PDMODE" : db.Pdmode = CInt(value) : Return
                Case "PDSIZE" : db.Pdsize = CDbl(value) : Return
                Case "ANGBASE" : db.Angbase = CDbl(value) : Return
                Case "INSUNITS" : db.Insunits = CType(CInt(value), UnitsValue) : Return
                Case "UCSORG", "UCSXDIR", "UCSYDIR", "DWGNAME", "DWGPREFIX", "CMDACTIVE", "ACADVER", "VIEWCTR", "VIEWSIZE", "TILEMODE"
                    Throw New ArgumentException("System variable is read-only: " & name)
            End Select
            Dim old As Object = Nothing
            If Not sSysVars.TryGetValue(key, old) Then Throw New ArgumentException("Unknown system variable " & name)
            If old IsNot Nothing AndAlso value IsNot Nothing AndAlso Not TypeOf old Is String Then
                value = Convert.ChangeType(value, old.GetType(), Globalization.CultureInfo.InvariantCulture)
            End If
            sSysVars(key) = value
            OnSystemVariableChanged(key)
        End Sub

        Friend Shared Sub OnSystemVariableChanged(name As String)
            RaiseEvent SystemVariableChanged(Nothing, New SystemVariableChangedEventArgs(name.ToUpperInvariant(), True))
        End Sub

        Friend Shared Function ActiveDatabase() As Database
            Dim doc As Document = DocumentManager.MdiActiveDocument
            Return If(doc IsNot Nothing, doc.Database, HostApplicationServices.WorkingDatabase)
        End Function

        Friend Shared Function LayerNameOf(db As Database, layerId As ObjectId) As String
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Return CType(tr.GetObject(layerId, OpenMode.ForRead), LayerTableRecord).Name
            End Using
        End Function

        Friend Shared Function LayerIdOf(db As Database, layerName As String) As ObjectId
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim lt As LayerTable = CType(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)
                If lt.Has(layerName) Then Return lt(layerName)
            End Using
            Return ObjectId.Null
        End Function

        Public Shared Function ShowModalDialog(formToShow As Form) As DialogResult
            ClickHandlersBeforeClose(formToShow)
            Return formToShow.ShowDialog()
        End Function

        Public Shared Function ShowModalDialog(owner As IWin32Window, formToShow As Form) As DialogResult
            ClickHandlersBeforeClose(formToShow)
            Return formToShow.ShowDialog(owner)
        End Function

        ''' <summary>
        ''' The persist argument is ignored in this stub, so size and position are never kept; in
        ''' the host it makes the dialog's size and position be saved and restored between showings.
        ''' </summary>
        Public Shared Function ShowModalDialog(owner As IWin32Window, formToShow As Form, persist As Boolean) As DialogResult
            ClickHandlersBeforeClose(formToShow)
            Return formToShow.ShowDialog(owner)
        End Function

        ''' <summary>
        ''' On the .NET Framework a button with a DialogResult closes a modal dialog after its Click
        ''' handlers have run; Mono closes it (FormClosed included) before them. The buttons' results
        ''' are moved into a Click handler of their own, added last, so the order is the host's.
        ''' </summary>
        Private Shared Sub ClickHandlersBeforeClose(parent As Control)
            For Each c As Control In parent.Controls
                Dim b As Button = TryCast(c, Button)
                If b IsNot Nothing AndAlso b.DialogResult <> DialogResult.None Then
                    Dim result As DialogResult = b.DialogResult
                    b.DialogResult = DialogResult.None
                    AddHandler b.Click, Sub()
                                            Dim f As Form = b.FindForm()
                                            If f IsNot Nothing Then f.DialogResult = result
                                        End Sub
                End If
                ClickHandlersBeforeClose(c)
            Next
        End Sub

        Public Shared Sub ShowModelessDialog(formToShow As Form)
            formToShow.Show()
        End Sub

        Public Shared Sub ShowModelessDialog(owner As IWin32Window, formToShow As Form)
            formToShow.Show(owner)
        End Sub

        ''' <summary>
        ''' As with the modal overload, persist has no effect in this stub, while the host uses it
        ''' to keep the palette's size and position between showings.
        ''' </summary>
        Public Shared Sub ShowModelessDialog(owner As IWin32Window, formToShow As Form, persist As Boolean)
            formToShow.Show(owner)
        End Sub

        ''' <summary>
        ''' Drag from a control into the drawing. The stand-in has no drawing window to drop on: the
        ''' drop point is the next answer of the editor's queue (a point in world coordinates, typed or
        ''' queued); it is turned into screen coordinates of the current view and handed to the drop
        ''' target's OnDrop. No answer (Cancel) ends the drag without a drop.
        ''' </summary>
        Public Shared Function DoDragDrop(dragSource As Object, data As Object, allowedEffect As DragDropEffects, target As Bricscad.Windows.DropTarget) As DragDropEffects
            Dim doc As Document = DocumentManager.MdiActiveDocument
            If doc Is Nothing OrElse target Is Nothing Then Return DragDropEffects.None
            Dim res As Bricscad.EditorInput.PromptPointResult = doc.Editor.GetPoint(New Bricscad.EditorInput.PromptPointOptions(vbLf & "Drop point: "))
            If res.Status <> Bricscad.EditorInput.PromptStatus.OK Then Return DragDropEffects.None
            Dim wcs As Teigha.Geometry.Point3d = res.Value.TransformBy(doc.Editor.CurrentUserCoordinateSystem)
            Dim scr As System.Drawing.Point = doc.Editor.PointToScreen(wcs, 0)
            Dim dataObj As IDataObject = TryCast(data, IDataObject)
            If dataObj Is Nothing Then dataObj = New DataObject(data)
            Dim effect As DragDropEffects = If((allowedEffect And DragDropEffects.Copy) <> 0, DragDropEffects.Copy, allowedEffect)
            Dim e As New DragEventArgs(dataObj, 0, scr.X, scr.Y, allowedEffect, effect)
            target.OnDragEnter(e)
            target.OnDragOver(e)
            target.OnDrop(e)
            Return e.Effect
        End Function

    End Class

    Namespace Core
        ''' <summary>The same application object under its Core name.</summary>
        Public Class Application
            Inherits Bricscad.ApplicationServices.Application
            Private Sub New()
            End Sub
        End Class
    End Namespace

    Public Delegate Sub SystemVariableChangedEventHandler(sender As Object, e As SystemVariableChangedEventArgs)

    Public Class SystemVariableChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Name As String
        Public ReadOnly Property Changed As Boolean
        Public Sub New(name As String, changed As Boolean)
            Me.Name = name
            Me.Changed = changed
        End Sub
    End Class

End Namespace
