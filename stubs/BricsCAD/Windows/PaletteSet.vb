' Stand-in for the BricsCAD .NET API (Bricscad.Windows): the palette set, shown as a plain WinForms
' window holding its palettes as tabs; the main-window object; drag-and-drop targets; the colour
' dialog (a WinForms colour dialog giving true colours).
Imports System.Drawing
Imports System.Windows.Forms

Namespace Bricscad.Windows

    <Flags>
    Public Enum DockSides
        None = 0
        Left = 4096
        Right = 8192
        Top = 16384
        Bottom = 32768
    End Enum

    <Flags>
    Public Enum PaletteSetStyles
        ShowPropertiesMenu = 2
        ShowAutoHideButton = 4
        ShowCloseButton = 8
        NameEditable = 16
        ShowTabForSingle = 64
        UsePaletteNameAsTitleForSingle = 128
        Snappable = 512
        NotifyOnCancel = 1024
        PauseAutoRollupForChildModalDialog = 2048
    End Enum

    ''' <summary>One tab of a palette set.</summary>
    Public Class Palette
        Friend ReadOnly Page As TabPage
        Friend Sub New(page As TabPage, owner As PaletteSet)
            Me.Page = page
            PaletteSet = owner
        End Sub
        Public Property Name As String
            Get
                Return Page.Text
            End Get
            Set(value As String)
                Page.Text = value
            End Set
        End Property
        Public ReadOnly Property PaletteSet As PaletteSet
    End Class

    Public Class PaletteActivatedEventArgs
        Inherits EventArgs
        Public Sub New(activated As Palette, deactivated As Palette)
            Me.Activated = activated
            Me.Deactivated = deactivated
        End Sub
        Public ReadOnly Property Activated As Palette
        Public ReadOnly Property Deactivated As Palette
    End Class

    Public Delegate Sub PaletteActivatedEventHandler(sender As Object, e As PaletteActivatedEventArgs)

    ''' <summary>A window with one tab per added control.</summary>
    Public Class PaletteSet
        Implements IDisposable

        Private ReadOnly pForm As Form
        Private ReadOnly pTabs As TabControl
        Private ReadOnly pPalettes As New List(Of Palette)
        Private pDock As DockSides = DockSides.None
        Private pDockEnabled As DockSides = DockSides.Left Or DockSides.Right Or DockSides.Top Or DockSides.Bottom
        Private pActive As Palette
        Private pDisposed As Boolean

        Public Sub New(name As String)
            Me.New(name, Guid.Empty)
        End Sub

        Public Sub New(name As String, toolId As Guid)
            Me.New(name, Nothing, toolId)
        End Sub

        ''' <summary>
        ''' Only toolId is kept, as Id, and cmd is ignored here; the host uses the Guid to save and
        ''' restore the set's layout between sessions.
        ''' </summary>
        Public Sub New(name As String, cmd As String, toolId As Guid)
            Me.Id = toolId
            pForm = New Form() With {.Text = name, .FormBorderStyle = FormBorderStyle.SizableToolWindow, .ShowInTaskbar = False,
                .StartPosition = FormStartPosition.Manual, .Location = New Point(100, 100), .Size = New Size(300, 600)}
            pTabs = New TabControl() With {.Dock = DockStyle.Fill}
            pForm.Controls.Add(pTabs)
            AddHandler pTabs.SelectedIndexChanged, AddressOf TabChanged
            AddHandler pForm.FormClosing, AddressOf FormClosing
        End Sub

        Public ReadOnly Property Id As Guid

        Public Property Name As String
            Get
                Return pForm.Text
            End Get
            Set(value As String)
                pForm.Text = value
            End Set
        End Property

        Public Property Text As String
            Get
                Return pForm.Text
            End Get
            Set(value As String)
                pForm.Text = value
            End Set
        End Property

        ''' <summary>
        ''' The value is only stored: the window's buttons and title bar do not change with it,
        ''' whereas the host shows or hides the close, auto-hide and properties buttons by these
        ''' flags.
        ''' </summary>
        Public Property Style As PaletteSetStyles

        Public Property Opacity As Integer
            Get
                Return CInt(pForm.Opacity * 100)
            End Get
            Set(value As Integer)
                pForm.Opacity = value / 100.0
            End Set
        End Property

        ''' <summary>The WinForms window that shows the palette set.</summary>
        Public ReadOnly Property Window As Form
            Get
                Return pForm
            End Get
        End Property

        Public ReadOnly Property Handle As IntPtr
            Get
                Return pForm.Handle
            End Get
        End Property

        Public Function Add(name As String, control As Control) As Palette
            Dim page As New TabPage(name)
            control.Dock = DockStyle.Fill
            page.Controls.Add(control)
            pTabs.TabPages.Add(page)
            Dim p As New Palette(page, Me)
            pPalettes.Add(p)
            If pActive Is Nothing Then pActive = p
            Return p
        End Function

        Public Sub Remove(index As Integer)
            Dim p As Palette = pPalettes(index)
            pTabs.TabPages.Remove(p.Page)
            pPalettes.RemoveAt(index)
            If pActive Is p Then pActive = If(pPalettes.Count > 0, pPalettes(0), Nothing)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return pPalettes.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Palette
            Get
                Return pPalettes(index)
            End Get
        End Property

        ''' <summary>Brings the tab to the front; PaletteActivated is raised when it changes.</summary>
        Public Sub Activate(index As Integer)
            If index < 0 OrElse index >= pPalettes.Count Then Throw New ArgumentOutOfRangeException(NameOf(index))
            If pTabs.SelectedIndex = index Then
                If pActive IsNot pPalettes(index) Then TabChanged(pTabs, EventArgs.Empty)
            Else
                pTabs.SelectedIndex = index
            End If
        End Sub

        Private Sub TabChanged(sender As Object, e As EventArgs)
            If pTabs.SelectedIndex < 0 Then Return
            Dim nowActive As Palette = pPalettes(pTabs.SelectedIndex)
            Dim before As Palette = pActive
            pActive = nowActive
            If before IsNot nowActive Then RaiseEvent PaletteActivated(Me, New PaletteActivatedEventArgs(nowActive, before))
        End Sub

        Public Event PaletteActivated As PaletteActivatedEventHandler
        ''' <summary>
        ''' StateChanged carries plain EventArgs and fires only from the Visible setter, and
        ''' SizeChanged fires only from the Size setter, not when the user drags the form's edge;
        ''' the host raises both on user action, and its StateChanged passes the new state in its
        ''' own argument type.
        ''' </summary>
        Public Event StateChanged As EventHandler
        Public Event SizeChanged As EventHandler

        Public Property Visible As Boolean
            Get
                Return Not pDisposed AndAlso pForm.Visible
            End Get
            Set(value As Boolean)
                If value = pForm.Visible Then Return
                If value Then
                    pForm.Show()
                Else
                    pForm.Hide()
                End If
                RaiseEvent StateChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Docked sides of the main window; a docked set is laid along that side of it.</summary>
        Public Property Dock As DockSides
            Get
                Return pDock
            End Get
            Set(value As DockSides)
                If value <> DockSides.None AndAlso (pDockEnabled And value) = 0 Then Throw New ArgumentException("Docking to this side is not enabled.")
                pDock = value
                ' The position is worked out once from the main window's bounds; unlike a docked
                ' set in the host, the form does not follow when the main window later moves or
                ' resizes.
                Dim main As Window = Bricscad.ApplicationServices.Application.MainWindow
                Dim loc As Point = main.GetLocation(), sz As Size = main.GetSize()
                Select Case value
                    Case DockSides.Left
                        pForm.Location = loc
                        pForm.Height = sz.Height
                    Case DockSides.Right
                        pForm.Location = New Point(loc.X + sz.Width - pForm.Width, loc.Y)
                        pForm.Height = sz.Height
                    Case DockSides.Top
                        pForm.Location = loc
                        pForm.Width = sz.Width
                    Case DockSides.Bottom
                        pForm.Location = New Point(loc.X, loc.Y + sz.Height - pForm.Height)
                        pForm.Width = sz.Width
                End Select
            End Set
        End Property

        Public Property DockEnabled As DockSides
            Get
                Return pDockEnabled
            End Get
            Set(value As DockSides)
                pDockEnabled = value
                If pDock <> DockSides.None AndAlso (value And pDock) = 0 Then pDock = DockSides.None
            End Set
        End Property

        Public Property Size As Size
            Get
                Return pForm.Size
            End Get
            Set(value As Size)
                pForm.Size = value
                RaiseEvent SizeChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property MinimumSize As Size
            Get
                Return pForm.MinimumSize
            End Get
            Set(value As Size)
                pForm.MinimumSize = value
            End Set
        End Property

        Public Property Location As Point
            Get
                Return pForm.Location
            End Get
            Set(value As Point)
                pDock = DockSides.None
                pForm.Location = value
            End Set
        End Property

        ''' <summary>Closing a palette set hides it (the host keeps it until it is disposed).</summary>
        Private Sub FormClosing(sender As Object, e As FormClosingEventArgs)
            If Not pDisposed AndAlso e.CloseReason = CloseReason.UserClosing Then
                e.Cancel = True
                Visible = False
            End If
        End Sub

        Public Sub Close()
            Visible = False
        End Sub

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return pDisposed
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If pDisposed Then Return
            pDisposed = True
            ' the palettes' controls belong to their callers: take them out before the window goes
            For Each p As Palette In pPalettes
                p.Page.Controls.Clear()
            Next
            pForm.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' The host's main window. The stand-in has no drawing window of its own: it stands for the
    ''' screen area of the editor's view (Editor.ScreenWidth x Editor.ScreenHeight at the origin),
    ''' or for a WinForms control when one is given.
    ''' </summary>
    Public Class Window
        Private ReadOnly pControl As Control
        Public Sub New(control As Control)
            pControl = control
        End Sub
        Friend Function GetLocation() As Point
            Return If(pControl IsNot Nothing, pControl.Location, New Point(0, 0))
        End Function
        Friend Function GetSize() As Size
            Return If(pControl IsNot Nothing, pControl.Size, New Size(Bricscad.EditorInput.Editor.ScreenWidth, Bricscad.EditorInput.Editor.ScreenHeight))
        End Function
        Public Property Location As Point
            Get
                Return GetLocation()
            End Get
            Set(value As Point)
                If pControl IsNot Nothing Then pControl.Location = value
            End Set
        End Property
        Public Property Size As Size
            Get
                Return GetSize()
            End Get
            Set(value As Size)
                If pControl IsNot Nothing Then pControl.Size = value
            End Set
        End Property
        ''' <summary>
        ''' Without a control this is IntPtr.Zero, and Text below is a fixed string, where the host
        ''' gives its frame window's handle and caption.
        ''' </summary>
        Public ReadOnly Property Handle As IntPtr
            Get
                Return If(pControl IsNot Nothing, pControl.Handle, IntPtr.Zero)
            End Get
        End Property
        ''' <summary>Gives the keyboard focus to the window (when it is a real control).</summary>
        Public Sub Focus()
            If pControl IsNot Nothing Then pControl.Focus()
        End Sub
        Public Property Text As String
            Get
                Return If(pControl IsNot Nothing, pControl.Text, "BricsCAD")
            End Get
            Set(value As String)
                If pControl IsNot Nothing Then pControl.Text = value
            End Set
        End Property
    End Class

    ''' <summary>Receives what is dragged into the drawing (Application.DoDragDrop).</summary>
    Public MustInherit Class DropTarget
        Public Overridable Sub OnDragEnter(e As DragEventArgs)
        End Sub
        Public Overridable Sub OnDragOver(e As DragEventArgs)
        End Sub
        Public Overridable Sub OnDrop(e As DragEventArgs)
        End Sub
    End Class

    ''' <summary>The host's colour dialog: a WinForms colour dialog that gives a true colour.</summary>
    Public Class ColorDialog
        <Flags>
        Public Enum ColorTabs
            ACITab = 1
            TrueColorTab = 2
            ColorBookTab = 4
        End Enum
        Public Property Color As Teigha.Colors.Color
        ''' <summary>
        ''' IncludeByBlockByLayer has no effect here, whereas the host's dialog then offers ByLayer
        ''' and ByBlock.
        ''' </summary>
        Public Property IncludeByBlockByLayer As Boolean
        Private pTabs As ColorTabs = ColorTabs.ACITab Or ColorTabs.TrueColorTab Or ColorTabs.ColorBookTab
        Public Sub SetDialogTabs(value As ColorTabs)
            pTabs = value
        End Sub
        Public Function ShowDialog() As DialogResult
            ' Only the true-colour flag is read, to open the custom-colour panel; the ACI and
            ' colour-book tabs are not offered, and the result is always an RGB colour, while the
            ' host's dialog can give index or book colours.
            Using dlg As New System.Windows.Forms.ColorDialog() With {.FullOpen = (pTabs And ColorTabs.TrueColorTab) <> 0}
                If Color IsNot Nothing Then dlg.Color = Color.ColorValue
                Dim r As DialogResult = dlg.ShowDialog()
                If r = DialogResult.OK Then Color = Teigha.Colors.Color.FromRgb(dlg.Color.R, dlg.Color.G, dlg.Color.B)
                Return r
            End Using
        End Function
    End Class

End Namespace
