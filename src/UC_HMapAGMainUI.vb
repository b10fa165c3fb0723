' Hosts a DWG symbol explorer in the second panel of a split container next to a command property
' grid from UC_HMapAG011, and links the two. On Load the explorer is built and configured from
' My.Settings; myFinalize writes the same settings back, saves and disposes the control, so it
' needs the explorer that Load created. Picking a list item feeds its name into the property grid,
' and double-clicking a single item passes its Name to AppGlobal.AcadInsertSimulate.
Imports TORTERIO.TORTERIOTools
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.ComponentModel

Public Class UC_HMapAGMainUI

    ''' <summary>
    ''' WithEvents lets the double-click handler below attach by Handles.
    ''' </summary>
    Private WithEvents pUCDwgExplorer As UC_DwgExplorer = Nothing
    Private Sub UC_HMapAGMainUI_Load(sender As Object, e As EventArgs) Handles Me.Load


        Me.initUCDwgExplorer()

    End Sub

    Private Sub initUCDwgExplorer()

        ' The explorer is built only when missing or disposed, so a repeated Load adds no second
        ' control and no duplicate handlers.
        If Me.pUCDwgExplorer Is Nothing OrElse Me.pUCDwgExplorer.IsDisposed Then

            Me.pUCDwgExplorer = New UC_DwgExplorer
            Me.pUCDwgExplorer.blockIconRefresh = True
            Me.pUCDwgExplorer.Name = "UCDwgExplorer"

            Me.SplitContainer1.Panel2.Controls.Add(Me.pUCDwgExplorer)

            ' Dock Fill below resizes the control to the panel, so this size only applies before
            ' docking.
            Me.pUCDwgExplorer.Size = New Size(290, 430)

            Me.pUCDwgExplorer.Dock = DockStyle.Fill
            Me.pUCDwgExplorer.AutoScroll = True
            Me.pUCDwgExplorer.AutoScrollMinSize = New System.Drawing.Size(160, 0)

            Me.pUCDwgExplorer.ImgListGapX = 6
            Me.pUCDwgExplorer.ImgListGapY = 16
            Me.pUCDwgExplorer.IconType = My.Settings.DwgExplorer_IconType
            Me.pUCDwgExplorer.ImgSize = My.Settings.DwgExplorer_IconSize
            Me.pUCDwgExplorer.ImgView = My.Settings.DwgExplorer_ListType

            Me.pUCDwgExplorer.Location = New Point(20, 20)
            Me.pUCDwgExplorer.MinimumSize = New Size(160, 0)
            Me.pUCDwgExplorer.showNames = My.Settings.DwgExplorer_ShowNames
            Me.pUCDwgExplorer.showAttributes = My.Settings.DwgExplorer_ShowAttributes

            Dim paths As New List(Of String)
            ' An empty setting splits into a list with one empty string, not an empty list.
            paths.AddRange(My.Settings.DwgExplorer_Paths.Split(";"c))
            Me.pUCDwgExplorer.Paths = paths

            ' A saved path wins; otherwise the path is built from HMapSymbolDir with the
            ' placeholder replaced.
            If Not String.IsNullOrWhiteSpace(My.Settings.DwgExplorer_Path) Then
                Me.pUCDwgExplorer.Path = My.Settings.DwgExplorer_Path
            Else
                Dim tempFullName As String
                ' ToUpper makes the placeholder match in any case, but it also upper-cases the
                ' rest of the folder setting; only the substituted value keeps its case. Example:
                ' "<TORTERIOAcadAppsPath>\sym" becomes "<apps path>\SYM\HMap\PointH".
                tempFullName = Replace(My.Settings.HMapSymbolDir.ToUpper(), "<TORTERIOAcadAppsPath>".ToUpper(), My.Settings.TORTERIOAcadAppsPath)
                Me.pUCDwgExplorer.Path = My.Computer.FileSystem.CombinePath(tempFullName, "HMap\PointH")
            End If

            Me.pUCDwgExplorer.PathControlVisible = True
            Me.pUCDwgExplorer.PropertiesControlVisible = True
            ' The flag stays True for all property assignments above and is cleared only after
            ' Path is set.
            Me.pUCDwgExplorer.blockIconRefresh = False

            ' Both events go to one parameterless handler, so clicking an already selected item
            ' still refreshes the grid.
            AddHandler pUCDwgExplorer.LstViewControl.SelectedIndexChanged, AddressOf Me.EventHandler_SelectedItemChanged
            AddHandler pUCDwgExplorer.LstViewControl.Click, AddressOf Me.EventHandler_SelectedItemChanged

        End If

    End Sub

    ''' <summary>
    ''' Counterpart of initUCDwgExplorer: the Paths list is joined with ";" to match the split on
    ''' load.
    ''' </summary>
    Public Shadows Sub myFinalize()

        My.Settings.DwgExplorer_IconSize = Me.pUCDwgExplorer.ImgSize
        My.Settings.DwgExplorer_ListType = Me.pUCDwgExplorer.ImgView
        My.Settings.DwgExplorer_IconType = Me.pUCDwgExplorer.IconType

        My.Settings.DwgExplorer_ShowNames = Me.pUCDwgExplorer.showNames
        My.Settings.DwgExplorer_ShowAttributes = pUCDwgExplorer.showAttributes

        My.Settings.DwgExplorer_Paths = String.Join(";", Me.pUCDwgExplorer.Paths.ToArray)
        My.Settings.DwgExplorer_Path = Me.pUCDwgExplorer.Path

        My.Settings.Save()
        MyBase.Dispose()

    End Sub

    Private Sub pUCDwgExplorer_SymbolMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pUCDwgExplorer.SymbolMouseDoubleClick


        Debug.Print("Symb Insert")

        ' Only a ListView sender with exactly one selected item triggers an insert.
        If sender IsNot Nothing AndAlso TypeOf sender Is Control AndAlso TypeOf sender Is ListView Then

            Dim mList = CType(sender, ListView)

            If mList.SelectedItems IsNot Nothing AndAlso mList.SelectedItems.Count = 1 Then

                Dim mItem = mList.SelectedItems(0)

                Dim xFile = mItem.Name
                Dim xName = mItem.Text

                AppGlobal.AcadInsertSimulate(xFile, False, Nothing, True, "")


            End If
        End If

    End Sub

    Public Shared ReadOnly Property PaletteName As String
        Get
            Return "Autograf"
        End Get
    End Property

    Public ReadOnly Property PGMain As PropertyGrid
        Get
            Return Me.UC_HMapAG011.PG_CommandSettings
        End Get
    End Property

    ''' <summary>
    ''' Forwards to the command property grid rather than any base member.
    ''' </summary>
    Public Shadows Property SelectedObject As Object
        Get
            Return PGMain.SelectedObject
        End Get
        Set(value As Object)
            PGMain.SelectedObject = value
        End Set
    End Property

    Public Shadows Property SelectedObjects As Object()
        Get
            Return PGMain.SelectedObjects
        End Get
        Set(value As Object())
            PGMain.SelectedObjects = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the first selected item's Text, falling back to its Tag when the text is blank.
    ''' </summary>
    Public Sub EventHandler_SelectedItemChanged()

        If pUCDwgExplorer.LstViewControl.SelectedItems IsNot Nothing AndAlso pUCDwgExplorer.LstViewControl.SelectedItems.Count > 0 Then

            Dim symbName As String

            symbName = pUCDwgExplorer.LstViewControl.SelectedItems(0).Text
            If String.IsNullOrWhiteSpace(symbName) AndAlso pUCDwgExplorer.LstViewControl.SelectedItems(0).Tag IsNot Nothing Then
                symbName = pUCDwgExplorer.LstViewControl.SelectedItems(0).Tag.ToString
            End If

            ' Needs both the menu object in the grid and a command name ending in a space plus
            ' HMAPPOINTALONGCURVE in any case; "x HMapPointAlongCurve" matches, the bare name does
            ' not.
            If TypeOf PGMain.SelectedObject Is HMapClassesAG.AGBlockAlongCurve.AGPunktDetail_Menu AndAlso UC_HMapAG011.TXT_CommandName.Text.ToUpper.EndsWith(" HMAPPOINTALONGCURVE") Then
                CType(PGMain.SelectedObject, HMapClassesAG.AGBlockAlongCurve.AGPunktDetail_Menu).BlockName = symbName
                ' Assigning the same object again makes the grid show the changed BlockName.
                PGMain.SelectedObject = PGMain.SelectedObject
            Else
                ' Any other case builds a fresh AGPunkt on the grid and command text box and fills
                ' the grid with the symbol name.
                Dim tempObj As New HMapClassesAG.AGPunkt(PGMain, UC_HMapAG011.TXT_CommandName, HMapClassesAG.ValueSource.FromMenu)
                tempObj.setPropertyGridContent(False, symbName)
            End If

        End If


    End Sub


End Class
