' The maker's symbol explorer control (TORTERIO.TORTERIOTools.UC_DwgExplorer), written from its
' caller (UC_HMapAGMainUI): a folder box, a list of the symbol files (*.dwg) of the folder with
' their preview icons, and a box with details of the selected file.
Imports System.IO

Namespace TORTERIO.TORTERIOTools

    ''' <summary>
    ''' Every setting goes through a property setter that rebuilds the list with RefreshList, unless
    ''' blockIconRefresh holds the rebuild back; the child controls are built in code, not by a
    ''' designer.
    ''' </summary>
    Public Class UC_DwgExplorer
        Inherits UserControl

        ''' <summary>Raised when a symbol of the list is double-clicked; sender is the list view.</summary>
        Public Event SymbolMouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)

        Private ReadOnly pPathPanel As New Panel
        Private ReadOnly pPathCombo As New ComboBox
        Private ReadOnly pBrowse As New Button
        ''' <summary>
        ''' Each item's Name holds the full file path and its Tag the bare symbol name;
        ''' List_SelectedIndexChanged reads both, and the path also serves as the item's image key.
        ''' </summary>
        Private ReadOnly pList As New ListView
        Private ReadOnly pInfo As New TextBox
        ''' <summary>
        ''' Used as both the large and the small image list, keyed by full file path; RefreshList
        ''' empties and refills it on every rebuild.
        ''' </summary>
        Private ReadOnly pImages As New ImageList

        ''' <summary>
        ''' The current folder, always trimmed and never Nothing; while it is empty, RefreshList
        ''' shows nothing.
        ''' </summary>
        Private pPath As String = ""
        ''' <summary>
        ''' Folder history for the combo box; the Path and Paths setters keep out entries that
        ''' differ only in letter case.
        ''' </summary>
        Private pPaths As New List(Of String)
        Private pIconType As Integer = 0
        Private pImgSize As Integer = 32
        Private pImgView As Integer = CInt(View.LargeIcon)
        Private pGapX As Integer = 0
        Private pGapY As Integer = 0
        Private pShowNames As Boolean = True
        Private pShowAttributes As Boolean = True
        ''' <summary>
        ''' A setting changed while pRefreshBlocked is True only sets pRefreshPending, so unblocking
        ''' later rebuilds once rather than once per change.
        ''' </summary>
        Private pRefreshBlocked As Boolean = False
        Private pRefreshPending As Boolean = False
        ''' <summary>
        ''' Set while UpdateCombo rewrites the box, so that the SelectedIndexChanged events this
        ''' fires do not feed back into the Path setter.
        ''' </summary>
        Private pComboUpdating As Boolean = False

        ''' <summary>The DWG file's preview section starts with these 16 bytes.</summary>
        Private Shared ReadOnly PreviewSentinel As Byte() = {&H1F, &H25, &H6D, &H7, &HD4, &H36, &H28, &H28,
                                                            &H9D, &H57, &HCA, &H3F, &H9D, &H44, &H10, &H2B}

        Public Sub New()
            pPathPanel.Dock = DockStyle.Top
            pPathPanel.Height = 26
            pBrowse.Text = "..."
            pBrowse.Width = 28
            pBrowse.Dock = DockStyle.Right
            pPathCombo.Dock = DockStyle.Fill
            pPathCombo.DropDownStyle = ComboBoxStyle.DropDown
            pPathPanel.Controls.Add(pPathCombo)
            ' WinForms docks controls from the back of the z-order forward, so pBrowse, added
            ' last, takes the right edge first and the combo fills what remains.
            pPathPanel.Controls.Add(pBrowse)

            pInfo.Dock = DockStyle.Bottom
            pInfo.Multiline = True
            pInfo.ReadOnly = True
            pInfo.Height = 70
            pInfo.ScrollBars = ScrollBars.Vertical

            pImages.ColorDepth = ColorDepth.Depth32Bit
            pList.Dock = DockStyle.Fill
            pList.MultiSelect = False
            pList.HideSelection = False
            pList.ShowItemToolTips = True
            pList.LargeImageList = pImages
            pList.SmallImageList = pImages
            pList.Columns.Add("Name", 160)
            pList.Columns.Add("Größe", 70, HorizontalAlignment.Right)
            pList.Columns.Add("Geändert", 120)

            ' pList is added first, so it docks last and fills the space between the folder panel
            ' at the top and the details box at the bottom.
            Controls.Add(pList)
            Controls.Add(pInfo)
            Controls.Add(pPathPanel)

            AddHandler pPathCombo.SelectedIndexChanged, AddressOf PathCombo_SelectedIndexChanged
            AddHandler pPathCombo.KeyDown, AddressOf PathCombo_KeyDown
            AddHandler pPathCombo.Leave, AddressOf PathCombo_Leave
            AddHandler pBrowse.Click, AddressOf Browse_Click
            AddHandler pList.MouseDoubleClick, AddressOf List_MouseDoubleClick
            AddHandler pList.SelectedIndexChanged, AddressOf List_SelectedIndexChanged
            ApplyView()
        End Sub

#Region "Properties"

        ''' <summary>The list of the symbols; its items have Name = file, Text = symbol name
        ''' (blank without showNames), Tag = symbol name.</summary>
        Public ReadOnly Property LstViewControl As ListView
            Get
                Return pList
            End Get
        End Property

        ''' <summary>The folder whose symbol files are listed; a new folder joins Paths.</summary>
        Public Property Path As String
            Get
                Return pPath
            End Get
            Set(ByVal value As String)
                ' Nothing becomes "" and spaces are trimmed, so " C:\Sym " is stored as "C:\Sym";
                ' setting "" keeps the history but leaves an empty list.
                pPath = If(value, "").Trim
                ' The match ignores case, so "c:\sym" after "C:\Sym" adds no new entry, although
                ' pPath keeps the new spelling.
                If pPath.Length > 0 AndAlso Not pPaths.Exists(Function(p) String.Equals(p, pPath, StringComparison.OrdinalIgnoreCase)) Then
                    pPaths.Add(pPath)
                End If
                ' The combo is updated before the listing, so it shows the folder even when
                ' reading it fails.
                UpdateCombo()
                RefreshList()
            End Set
        End Property

        ''' <summary>The folders offered in the folder box (empty entries are dropped).</summary>
        Public Property Paths As List(Of String)
            Get
                Return pPaths
            End Get
            Set(ByVal value As List(Of String))
                Dim list As New List(Of String)
                If value IsNot Nothing Then
                    For Each p As String In value
                        ' Each value is trimmed before it is compared and the first spelling is
                        ' kept; for example {" A", "a", ""} becomes {"A"}.
                        If Not String.IsNullOrWhiteSpace(p) AndAlso Not list.Exists(Function(x) String.Equals(x, p.Trim, StringComparison.OrdinalIgnoreCase)) Then
                            list.Add(p.Trim)
                        End If
                    Next
                End If
                ' Neither Path nor the list is touched here; the box text still shows pPath even
                ' if the new list lacks it.
                pPaths = list
                UpdateCombo()
            End Set
        End Property

        ''' <summary>0: preview read from the file (blank where there is none); 1: blank icons only.</summary>
        Public Property IconType As Integer
            Get
                Return pIconType
            End Get
            Set(ByVal value As Integer)
                ' Any value other than 1 becomes 0; for example, 5 turns preview reading on.
                pIconType = If(value = 1, 1, 0)
                RefreshList()
            End Set
        End Property

        ''' <summary>Edge of the icons in pixels (16 to 256).</summary>
        Public Property ImgSize As Integer
            Get
                Return pImgSize
            End Get
            Set(ByVal value As Integer)
                ' Out-of-range values are clamped: 300 gives 256 and 8 gives 16.
                pImgSize = Math.Max(16, Math.Min(256, value))
                RefreshList()
            End Set
        End Property

        ''' <summary>How the list shows the symbols, as System.Windows.Forms.View (0 large icons,
        ''' 1 details, 2 small icons, 3 list, 4 tiles).</summary>
        Public Property ImgView As Integer
            Get
                Return pImgView
            End Get
            Set(ByVal value As Integer)
                ' Values outside 0 to 4 fall back to large icons; only the view changes, with no
                ' rebuild, since every item already carries its icon and columns.
                pImgView = If(value >= 0 AndAlso value <= 4, value, CInt(View.LargeIcon))
                ApplyView()
            End Set
        End Property

        ''' <summary>Free space in pixels added beside the icons.</summary>
        Public WriteOnly Property ImgListGapX As Integer
            Set(ByVal value As Integer)
                ' Negative gaps become 0; the gap widens the image cell, not the drawn box (see
                ' MakeIcon).
                pGapX = Math.Max(0, value)
                RefreshList()
            End Set
        End Property

        ''' <summary>Free space in pixels added below the icons.</summary>
        Public WriteOnly Property ImgListGapY As Integer
            Set(ByVal value As Integer)
                pGapY = Math.Max(0, value)
                RefreshList()
            End Set
        End Property

        ''' <summary>Show the symbol names under the icons.</summary>
        Public Property showNames As Boolean
            Get
                Return pShowNames
            End Get
            Set(ByVal value As Boolean)
                pShowNames = value
                RefreshList()
            End Set
        End Property

        ''' <summary>Show the file's size and date (details columns, tool tips, details box).</summary>
        Public Property showAttributes As Boolean
            Get
                Return pShowAttributes
            End Get
            Set(ByVal value As Boolean)
                pShowAttributes = value
                RefreshList()
            End Set
        End Property

        ''' <summary>While True, changes of the settings do not rebuild the list; setting it back to
        ''' False rebuilds it once.</summary>
        Public WriteOnly Property blockIconRefresh As Boolean
            Set(ByVal value As Boolean)
                pRefreshBlocked = value
                ' Unblocking rebuilds only if a setting changed while blocked; otherwise the list
                ' stays as it is.
                If Not value AndAlso pRefreshPending Then RefreshList()
            End Set
        End Property

        Public WriteOnly Property PathControlVisible As Boolean
            Set(ByVal value As Boolean)
                pPathPanel.Visible = value
            End Set
        End Property

        Public WriteOnly Property PropertiesControlVisible As Boolean
            Set(ByVal value As Boolean)
                pInfo.Visible = value
            End Set
        End Property

#End Region

#Region "Filling"

        Private Sub ApplyView()
            pList.View = CType(pImgView, View)
        End Sub

        Private Sub UpdateCombo()
            ' Resetting the flag in Finally means an exception while filling still re-enables the
            ' combo's event handling.
            pComboUpdating = True
            Try
                pPathCombo.Items.Clear()
                For Each p As String In pPaths
                    pPathCombo.Items.Add(p)
                Next
                ' The text is set after the items, so the box shows the current folder whether or
                ' not it is selected among them.
                pPathCombo.Text = pPath
            Finally
                pComboUpdating = False
            End Try
        End Sub

        ''' <summary>Lists the *.dwg files of Path, sorted by name, with their icons.</summary>
        Private Sub RefreshList()
            If pRefreshBlocked Then
                pRefreshPending = True
                Return
            End If
            pRefreshPending = False
            pList.BeginUpdate()
            Try
                pList.Items.Clear()
                ' Every rebuild creates a new bitmap for each file, so the previous set is
                ' released before the list is cleared.
                For Each img As Image In pImages.Images
                    img.Dispose()
                Next
                pImages.Images.Clear()
                ' The cell is the icon size plus the gap, each side capped at 256; ImgSize 48 with
                ' gap X 10 gives 58×48. It is set before any image is added, since MakeIcon sizes
                ' its bitmap from it.
                pImages.ImageSize = New Size(Math.Min(256, pImgSize + pGapX), Math.Min(256, pImgSize + pGapY))
                ' A width of 0 hides the size and date columns in the details view when attributes
                ' are off.
                If pList.Columns.Count = 3 Then
                    pList.Columns(1).Width = If(pShowAttributes, 70, 0)
                    pList.Columns(2).Width = If(pShowAttributes, 120, 0)
                End If
                pInfo.Text = ""
                If String.IsNullOrEmpty(pPath) Then Return
                If Not Directory.Exists(pPath) Then
                    pInfo.Text = "Verzeichnis nicht gefunden: " & pPath
                    Return
                End If
                Dim files As New List(Of String)(Directory.GetFiles(pPath, "*.dwg"))
                ' Sorted by name, ignoring case, so "b.dwg" comes before "C.dwg".
                files.Sort(StringComparer.OrdinalIgnoreCase)
                For Each f As String In files
                    Dim name As String = IO.Path.GetFileNameWithoutExtension(f)
                    pImages.Images.Add(f, MakeIcon(f))
                    ' With names hidden the caption is blank, but Tag still holds the name for the
                    ' tool tip and the details box.
                    Dim it As New ListViewItem(If(pShowNames, name, ""))
                    it.Name = f
                    it.Tag = name
                    it.ImageKey = f
                    Dim fi As New FileInfo(f)
                    ' The sub-items are always added, blank if need be, so every item has three
                    ' columns.
                    it.SubItems.Add(If(pShowAttributes, FormatSize(fi.Length), ""))
                    it.SubItems.Add(If(pShowAttributes, fi.LastWriteTime.ToString("g"), ""))
                    ' The tool tip always carries the name, so symbols stay identifiable when the
                    ' captions are hidden.
                    it.ToolTipText = If(pShowAttributes, name & " (" & FormatSize(fi.Length) & ", " & fi.LastWriteTime.ToString("g") & ")", name)
                    pList.Items.Add(it)
                Next
                pInfo.Text = files.Count.ToString & " Symbol(e) in " & pPath
            Catch ex As Exception
                ' A failure such as denied access is logged as a warning; items added before it
                ' stay listed, and EndUpdate runs in Finally either way.
                TORTERIOMessaging.MessageAdd("Symbolverzeichnis kann nicht gelesen werden: '" & pPath & "'",
                                             "TORTERIO.TORTERIOTools.UC_DwgExplorer.RefreshList", ex, TORTERIOMessaging.MsgTypes.Warning)
            Finally
                pList.EndUpdate()
            End Try
        End Sub

        ''' <summary>
        ''' Below 1024 bytes the size is shown in B; above that in KB, rounded up: 1024 gives "1 KB"
        ''' and 1500 gives "2 KB".
        ''' </summary>
        Private Shared Function FormatSize(ByVal bytes As Long) As String
            If bytes < 1024 Then Return bytes.ToString & " B"
            Return Math.Ceiling(bytes / 1024.0).ToString("0") & " KB"
        End Function

        ''' <summary>The file's preview scaled into the icon box, or a blank placeholder.</summary>
        Private Function MakeIcon(ByVal fileName As String) As Image
            ' The bitmap has the cell size, gaps included; the box of pImgSize is centered across
            ' it and sits at the top, so gap X is split between both sides and gap Y falls wholly
            ' below.
            Dim w As Integer = pImages.ImageSize.Width, h As Integer = pImages.ImageSize.Height
            Dim bmp As New Bitmap(w, h)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.Transparent)
                ' With ImgSize 32 and gap X 10, the bitmap is 42 wide and the box starts at x 5;
                ' the width of pImgSize-1 keeps DrawRectangle's outline, which reaches one pixel
                ' past the width, inside the square.
                Dim box As New Rectangle((w - pImgSize) \ 2, 0, pImgSize - 1, pImgSize - 1)
                ' IconType 1 never opens the file, so every icon is a white box with a gray
                ' border.
                Dim preview As Image = If(pIconType = 0, ReadDwgPreview(fileName), Nothing)
                g.FillRectangle(Brushes.White, box)
                If preview IsNot Nothing Then
                    Using preview
                        ' The scale keeps the aspect ratio: a 180×90 preview in a 31×31 box scales
                        ' by about 0.172 to 31×16, drawn at y offset (31-16)\2 = 7.
                        Dim scale As Double = Math.Min(box.Width / preview.Width, box.Height / preview.Height)
                        ' The minimum of 1 keeps a very thin preview from getting a zero width or
                        ' height.
                        Dim pw As Integer = Math.Max(1, CInt(preview.Width * scale)), ph As Integer = Math.Max(1, CInt(preview.Height * scale))
                        g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                        g.DrawImage(preview, box.X + (box.Width - pw) \ 2, box.Y + (box.Height - ph) \ 2, pw, ph)
                    End Using
                End If
                ' The border is drawn last, so it stays visible over the preview's edges.
                g.DrawRectangle(Pens.Gray, box)
            End Using
            Return bmp
        End Function

        ''' <summary>
        ''' Reads the preview image that a DWG file (R13 and later) carries: the address at byte
        ''' 13 leads to the preview section, whose entries give a device-independent bitmap (code
        ''' 2) or a PNG image (code 6). Nothing if the file has none or is no such DWG.
        ''' </summary>
        Friend Shared Function ReadDwgPreview(ByVal fileName As String) As Image
            Try
                ' FileShare.ReadWrite lets a file that another program holds open for writing
                ' still be read.
                Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite),
                      br As New BinaryReader(fs)
                    If fs.Length < 32 Then Return Nothing
                    Dim version As String = System.Text.Encoding.ASCII.GetString(br.ReadBytes(6))
                    ' The version is compared ordinally, so "AC1015" passes while "AC1009" and
                    ' files of other formats give Nothing.
                    If Not version.StartsWith("AC10") OrElse String.CompareOrdinal(version, "AC1012") < 0 Then Return Nothing
                    fs.Position = &HD
                    Dim seeker As Long = br.ReadInt32
                    ' The 21 bytes are the 16-byte sentinel, the 4-byte size and the 1-byte entry
                    ' count, so every header read that follows lies inside the file.
                    If seeker <= 0 OrElse seeker + 21 > fs.Length Then Return Nothing
                    fs.Position = seeker
                    Dim sentinel() As Byte = br.ReadBytes(16)
                    ' Any byte that differs from PreviewSentinel means the address does not lead
                    ' to a preview, so no image is returned.
                    For k As Integer = 0 To 15
                        If sentinel(k) <> PreviewSentinel(k) Then Return Nothing
                    Next
                    br.ReadInt32() ' overall size
                    ' The count is one byte, so there are at most 255 entries of 9 bytes each; a
                    ' later entry with the same code replaces an earlier one.
                    Dim count As Integer = br.ReadByte
                    Dim bmpStart As Long = -1, bmpSize As Integer = 0, pngStart As Long = -1, pngSize As Integer = 0
                    For k As Integer = 1 To count
                        Dim code As Integer = br.ReadByte
                        Dim start As Integer = br.ReadInt32
                        Dim size As Integer = br.ReadInt32
                        If code = 2 Then bmpStart = start : bmpSize = size
                        If code = 6 Then pngStart = start : pngSize = size
                    Next
                    ' The PNG is preferred when both are present; each entry's range is checked
                    ' against the file length before it is read.
                    If pngStart > 0 AndAlso pngSize > 0 AndAlso pngStart + pngSize <= fs.Length Then
                        fs.Position = pngStart
                        Return ImageFromBytes(br.ReadBytes(pngSize))
                    End If
                    ' More than 40 bytes guarantees that DibToImage's header reads, the last of
                    ' which covers bytes 32 to 35, stay within the array.
                    If bmpStart > 0 AndAlso bmpSize > 40 AndAlso bmpStart + bmpSize <= fs.Length Then
                        fs.Position = bmpStart
                        Return DibToImage(br.ReadBytes(bmpSize))
                    End If
                End Using
            Catch ex As Exception
                ' Unreadable: the caller shows a blank icon.
            End Try
            Return Nothing
        End Function

        ''' <summary>Puts a bitmap file header in front of the DIB and decodes it.</summary>
        Private Shared Function DibToImage(ByVal dib() As Byte) As Image
            Dim headerSize As Integer = BitConverter.ToInt32(dib, 0)
            Dim bitCount As Integer = BitConverter.ToInt16(dib, 14)
            Dim colorsUsed As Integer = BitConverter.ToInt32(dib, 32)
            ' Only formats of 8 bits or fewer carry a palette: 8-bit with colorsUsed 0 gives 256×4
            ' = 1024 bytes, while 24-bit gives 0.
            Dim paletteSize As Integer = If(bitCount <= 8, If(colorsUsed > 0, colorsUsed, 1 << bitCount) * 4, 0)
            Dim file(14 + dib.Length - 1) As Byte
            file(0) = AscW("B"c) : file(1) = AscW("M"c)
            BitConverter.GetBytes(file.Length).CopyTo(file, 2)
            ' The pixel data offset counts the file header, the DIB header and the palette: 14 +
            ' 40 + 1024 = 1078 for a full 8-bit palette.
            BitConverter.GetBytes(14 + headerSize + paletteSize).CopyTo(file, 10)
            dib.CopyTo(file, 14)
            Return ImageFromBytes(file)
        End Function

        Private Shared Function ImageFromBytes(ByVal data() As Byte) As Image
            Using ms As New MemoryStream(data)
                Using img As Image = Image.FromStream(ms)
                    ' Copying into a new Bitmap detaches the result from the stream, which GDI+
                    ' needs to stay open for the lifetime of an image loaded with
                    ' Image.FromStream.
                    Return New Bitmap(img)
                End Using
            End Using
        End Function

#End Region

#Region "Events"

        Private Sub PathCombo_SelectedIndexChanged(sender As Object, e As EventArgs)
            ' Selection changes made by UpdateCombo, or ones that leave nothing selected, are
            ' ignored.
            If pComboUpdating OrElse pPathCombo.SelectedItem Is Nothing Then Return
            Path = pPathCombo.SelectedItem.ToString
        End Sub

        Private Sub PathCombo_KeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Enter Then
                e.Handled = True
                TakeTypedPath()
            End If
        End Sub

        Private Sub PathCombo_Leave(sender As Object, e As EventArgs)
            TakeTypedPath()
        End Sub

        Private Sub TakeTypedPath()
            Dim typed As String = pPathCombo.Text.Trim
            ' A typed folder is taken only if it is non-empty, differs from the current folder
            ' apart from case, and exists; otherwise the text stays in the box with no effect.
            If typed.Length > 0 AndAlso Not String.Equals(typed, pPath, StringComparison.OrdinalIgnoreCase) AndAlso Directory.Exists(typed) Then
                Path = typed
            End If
        End Sub

        Private Sub Browse_Click(sender As Object, e As EventArgs)
            Using dlg As New FolderBrowserDialog
                ' The dialog opens at the current folder only when that folder still exists.
                If Directory.Exists(pPath) Then dlg.SelectedPath = pPath
                If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK AndAlso Directory.Exists(dlg.SelectedPath) Then
                    Path = dlg.SelectedPath
                End If
            End Using
        End Sub

        Private Sub List_MouseDoubleClick(sender As Object, e As MouseEventArgs)
            ' A double-click on empty space raises nothing; the sender passed on is the list view,
            ' not this control.
            If pList.GetItemAt(e.X, e.Y) IsNot Nothing Then RaiseEvent SymbolMouseDoubleClick(pList, e)
        End Sub

        Private Sub List_SelectedIndexChanged(sender As Object, e As EventArgs)
            ' Clearing the selection leaves the previous details text in place.
            If pList.SelectedItems.Count = 0 Then Return
            Dim it As ListViewItem = pList.SelectedItems(0)
            ' The details show the symbol name and then the full path; size, date and a read-only
            ' note follow only when attributes are on and the file still exists.
            Dim txt As String = CStr(it.Tag) & vbCrLf & it.Name
            If pShowAttributes AndAlso File.Exists(it.Name) Then
                Dim fi As New FileInfo(it.Name)
                txt &= vbCrLf & FormatSize(fi.Length) & ", geändert " & fi.LastWriteTime.ToString("g") &
                       If(fi.IsReadOnly, ", schreibgeschützt", "")
            End If
            pInfo.Text = txt
        End Sub

#End Region

    End Class

End Namespace
