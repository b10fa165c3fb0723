' Two lookup grids, one labelled AUS and one ZU, each turn a typed usage symbol into a code, and
' the form exposes the results through properties. A caller sets a symbol through DKMSymbAUS or
' DKMSymbZU, or the user types one. TextChanged then fills both grids if they are still empty and
' finds and selects the matching row. The selection handler copies that row's third column into
' the GDB code box, which GDBCodeAUS and GDBCodeZU read. The saved HMap_BANUversion setting picks
' which code table is loaded, and changing the combo box saves the new choice, reloads both grids
' and repeats both lookups.
Imports System.Windows.Forms
Imports TORTERIO.TORTERIOAcadConn.AcadVersionSpecific


Public Class F_BenuetzungsArten
    ''' <summary>
    ''' Stays True until Load has set the combo box, so that the SelectedIndexChanged raised by that
    ''' assignment neither saves the setting nor rebuilds the grids.
    ''' </summary>
    Private pIsInitializing As Boolean = True
    Private Sub F_BenuetzungsArten_Load(sender As System.Object, _
                                        e As System.EventArgs) Handles MyBase.Load
        ' A setting of 1 maps to combo index 0, and any other value maps to index 1. The grids are
        ' not filled here; they are filled on the first non-empty symbol lookup or on a version
        ' change.
        If My.Settings.HMap_BANUversion = 1 Then
            COMB_BANUVersion.SelectedIndex = 0
        Else
            COMB_BANUVersion.SelectedIndex = 1
        End If
        pIsInitializing = False
    End Sub
    ''' <summary>
    ''' Centres the form on the application window by moving from the window's top-left to its
    ''' centre and then back by half the form size. For example, a window at (100,50) sized 1000x800
    ''' has its centre at (600,450), so a 400x300 form is placed at (400,300).
    ''' </summary>
    Public Sub setLocation(ByRef AcadWindow As Bricscad.Windows.Window)
        Dim WindowPosition As Point = getAppWindowLocation(AcadWindow)
        Dim WindowSize As Size = getAppWindowSize(AcadWindow)
        ' The divisions produce Double values, which are rounded to Integer when they are passed
        ' to Size.
        WindowPosition = Point.Add(WindowPosition, New Size(WindowSize.Width / 2, WindowSize.Height / 2))
        WindowPosition = Point.Subtract(WindowPosition, New Size(Me.Width / 2, Me.Height / 2))
        Me.Location = WindowPosition
    End Sub
    ''' <summary>
    ''' Both grids receive the same table, so AUS and ZU always offer identical choices for the
    ''' current version.
    ''' </summary>
    Private Sub initDGVs()
        initDGV(DGV_AUS)
        initDGV(DGV_ZU)
    End Sub
    ''' <summary>
    ''' Each row holds symbol, description and code, in that order, and the lookups and selection
    ''' handler rely on these column positions. Clearing first means a version switch replaces the
    ''' rows instead of appending to them.
    ''' </summary>
    Private Sub initDGV(ByRef DGV As DataGridView)
        DGV.SuspendLayout()
        DGV.Rows.Clear()

    ' Version 1 loads the first table, and any other setting value loads the second table.
    If My.Settings.HMap_BANUversion = 1 Then
      'Bau- und Nutzflächenarten; BA-Version'
      DGV.Rows.Add("FIG041", "Baufläche (Gebäude)", "0/51") 'Gebäude
      DGV.Rows.Add("FIG083", "Baufläche (befestigt)", "0/52") 'befestigt
      DGV.Rows.Add("FIG052", "Baufläche (begrünt)", "0/53")   'begrünt
      DGV.Rows.Add("FIG048", "LN", "1") 'Ackerland
      DGV.Rows.Add("FIG049", "LN", "1") 'Weideland
      DGV.Rows.Add("FIG050", "LN", "1") 'Wiese
      DGV.Rows.Add("FIG089", "LN", "1") 'Streuwiese
      DGV.Rows.Add("FIG047", "LN", "1") 'Gartenland
      DGV.Rows.Add("FIG051", "LN", "1") 'Obstanlage
      DGV.Rows.Add("FIG044", "LN", "1") 'Spargelanlage
      DGV.Rows.Add("FIG045", "LN", "1") 'Dauergrünland
      DGV.Rows.Add("FIG040", "Garten", "3")   'Garten
      DGV.Rows.Add("FIG096", "Garten (Erholungsfläche)", "3/54")  'Intensivgarten
      DGV.Rows.Add("FIG053", "Weingarten", "4")  'Weingarten
      DGV.Rows.Add("FIG046", "Alpe", "6")  'Alpe
      DGV.Rows.Add("FIG054", "Alpe", "6")  'Alpe
      DGV.Rows.Add("FIG056", "Wald", "7") 'Wald
      DGV.Rows.Add("FIG059", "Gewässer (fließ.)", "8/55") 'Fliessgewaesser
      DGV.Rows.Add("FIG060", "Gewässer (steh.)", "8/56") 'StockendesGewaesser
      DGV.Rows.Add("FIG061", "Gewässer (Sumpf)", "8/18") 'Sumpf'
      DGV.Rows.Add("FIG086", "Sonstige", "9") 'Sonstige'
      DGV.Rows.Add("FIG095", "Sonstige (Straßenanlage)", "9/57") 'Strassenanlage
      DGV.Rows.Add("FIG092", "Sonstige (Bahnanlage)", "9/58") 'Bahnanlage
      DGV.Rows.Add("FIG090", "Sonstige (Flugverkehrsanlage)", "9/59") 'Flugverkehrsanlage
      DGV.Rows.Add("FIG091", "Sonstige (Hafenanlage)", "9/60") 'Hafenanlage
      DGV.Rows.Add("FIG094", "Sonstige (Ver-/Entsorgungsanlage)", "9/61") 'Ver-/Entsorgungsanlage
      DGV.Rows.Add("FIG084", "Sonstige (Abbaufläche)", "9/62") 'Abbauflaeche
      DGV.Rows.Add("FIG085", "Sonstige (Deponie)", "9/63") 'Deponie'
      DGV.Rows.Add("FIG062", "Sonstige (Ödland)", "9/64") 'Oedland
      DGV.Rows.Add("FIG087", "Sonstige (Fels/Geröll)", "9/65") 'FelsGeroll
      DGV.Rows.Add("FIG088", "Sonstige (Gletscher)", "9/66") 'Gletscher
      DGV.Rows.Add("FIG097", "Sonstige (Lagerplatz)", "9/26") 'Lagerplatz (Spezialfall)
      DGV.Rows.Add("FIG098", "Sonstige (Werksgelände)", "9/27") 'Werksgeländer (Spezialfall)
      DGV.Rows.Add("FIG072", "Sonstige (Friedhof", "9/30") 'Friedhof (Spezialfall)
      ' FIG086 appears twice here. After the sort by description, "Sonstige" comes before
      ' "Sonstige (Friedhof" because it is a prefix of it, so typing FIG086 selects the row with
      ' code "9".
      DGV.Rows.Add("FIG086", "Sonstige (Friedhof", "9/30") 'Friedhof (Spezialfall)
      DGV.Rows.Add("FIG074", "BA (rechtlich Wald)", "X/38") 'BA Wald
      DGV.Rows.Add("FIG056", "Wald (nicht rechtl.)", "7/39") 'Wald
      ' Rows with "------" have no real symbol, so a typed lookup never lands on them and they can
      ' only be chosen in the grid.
      DGV.Rows.Add("------", "BA (Baurecht)", "X/37") 'BA Baurecht_Aufschüttung
    Else
      'LBG'
      DGV.Rows.Add("FIG041", "Baufläche (Gebäude)", "1/01") 'Gebäude
      DGV.Rows.Add("------", "Baufläche (Gebäudenebenflächen)", "1/02") 'Gebäude Nebenfläche
      DGV.Rows.Add("------", "landw. genutzte Fläche (Äcker, Wiesen oder Weiden)", "2/01") 'Ackerland
      DGV.Rows.Add("------", "landw. genutzte Fläche (Dauerkulturanlagen oder Erwerbsgärten)", "2/02") 'Dauerkulturen
      DGV.Rows.Add("------", "landw. genutzte Fläche (verbuschte Flächen)", "2/03") 'verbuscht
      DGV.Rows.Add("FIG040", "Gärten", "3/01")  'Garten
      DGV.Rows.Add("FIG053", "Weingärten", "4/01")  'Weingarten
      DGV.Rows.Add("FIG046", "Alpen", "5/01")  'Alpe
      DGV.Rows.Add("FIG054", "Alpen", "5/01")  'Alpe
      DGV.Rows.Add("FIG056", "Wald (Wälder)", "6/01") 'Wald
      DGV.Rows.Add("------", "Wald (Krummholzflächen)", "6/02")
      DGV.Rows.Add("------", "Wald (Forststraßen)", "6/03")
      DGV.Rows.Add("FIG059", "Gewässer (fließende Gewässer)", "7/01") 'Fliessgewaesser
      DGV.Rows.Add("FIG060", "Gewässer (stehende Gewässer)", "7/02") 'StockendesGewaesser
      DGV.Rows.Add("------", "Gewässer (Gewässerrandflächen)", "7/03")
      DGV.Rows.Add("------", "Gewässer (Feuchtgebiete)", "7/04")
      DGV.Rows.Add("FIG095", "Sonstige (Straßenverkehrsanlagen)", "8/01") 'Strassenanlage
      DGV.Rows.Add("FIG092", "Sonstige (Schienenverkehrsanlagen)", "8/02") 'Bahnanlage     
      DGV.Rows.Add("------", "Sonstige (Verkehrsrandflächen)", "8/03")
      DGV.Rows.Add("------", "Sonstige (Parkplätze)", "8/04")
      DGV.Rows.Add("------", "Sonstige (Betriebsflächen)", "8/05") 'Lagerplatz
      DGV.Rows.Add("------", "Sonstige (Abbauflächen, Halden und Deponien)", "8/06")
      DGV.Rows.Add("------", "Sonstige (Freizeitflächen)", "8/07")
      DGV.Rows.Add("FIG072", "Sonstige (Friedhöfe)", "8/08")
      DGV.Rows.Add("FIG086", "Sonstige (Friedhöfe)", "8/08")
      DGV.Rows.Add("FIG087", "Sonstige (Fels- und Geröllflächen)", "8/09")
      DGV.Rows.Add("FIG062", "Sonstige (Vegetationsarme Flächen)", "8/10")
      DGV.Rows.Add("FIG088", "Sonstige (Gletscher)", "8/11")
      DGV.Rows.Add("------", "(Rechtlich Weingarten)", "9/01")
      DGV.Rows.Add("------", "(Rechtlich kein Weingarten)", "9/02")
      DGV.Rows.Add("FIG074", "(Rechtlich Wald)", "9/03")
      DGV.Rows.Add("FIG056", "(Rechtlich nicht Wald)", "9/04")
    End If

    'sort after column two'
    DGV.Sort(DGV.Columns(1), System.ComponentModel.ListSortDirection.Ascending)
    ' The sort by description also fixes which of several rows sharing a symbol the lookups find
    ' first.
    DGV.ResumeLayout()
  End Sub

    ''' <summary>
    ''' The search compares the trimmed, upper-cased text, so "fig041" matches "FIG041". Empty text,
    ''' or text with no matching row, leaves the current selection and GDB code unchanged.
    ''' </summary>
    Private Sub TXT_NutzungssymbolAUS_TextChanged(ByVal sender As System.Object, _
                                                  ByVal e As System.EventArgs) _
                                                  Handles TXT_Nutzungssymbol_AUS.TextChanged
        Dim Nutzungssymbol As String = TXT_Nutzungssymbol_AUS.Text.Trim.ToUpper
        If Nutzungssymbol.Length > 0 Then
            ' An empty grid means nothing has been loaded yet, so both grids are filled before
            ' searching.
            If DGV_AUS.Rows.Count = 0 Then
                initDGVs()
            End If
            For Each Row As DataGridViewRow In DGV_AUS.Rows
                If Row.Cells(0).Value.ToString.ToUpper = Nutzungssymbol Then
                    ' Scrolling brings the row into view, and setting CurrentCell selects it,
                    ' which raises SelectionChanged and updates the GDB code box. Only the first
                    ' match in sorted order is used.
                    DGV_AUS.FirstDisplayedCell = Row.Cells(0)
                    DGV_AUS.CurrentCell = Row.Cells(0)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same lookup as the AUS handler, applied to the ZU text box and grid.
    ''' </summary>
    Private Sub TXT_NutzungssymbolZU_TextChanged(ByVal sender As System.Object, _
                                                 ByVal e As System.EventArgs) _
                                                 Handles TXT_Nutzungssymbol_ZU.TextChanged
        Dim Nutzungssymbol As String = TXT_Nutzungssymbol_ZU.Text.Trim.ToUpper
        If Nutzungssymbol.Length > 0 Then
            If DGV_ZU.Rows.Count = 0 Then
                initDGVs()
            End If
            For Each Row As DataGridViewRow In DGV_ZU.Rows
                If Row.Cells(0).Value.ToString.ToUpper = Nutzungssymbol Then
                    DGV_ZU.FirstDisplayedCell = Row.Cells(0)
                    DGV_ZU.CurrentCell = Row.Cells(0)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Takes the row of the first selected cell and copies its code column into the AUS GDB code
    ''' box.
    ''' </summary>
    Private Sub DGV_AUS_SelectionChanged(ByVal sender As System.Object, _
                                         ByVal e As System.EventArgs) _
                                         Handles DGV_AUS.SelectionChanged
        If DGV_AUS.SelectedCells IsNot Nothing Then
            If DGV_AUS.SelectedCells.Count > 0 Then
                Dim Index As Integer = DGV_AUS.SelectedCells.Item(0).RowIndex
                Dim Row As DataGridViewRow = DGV_AUS.Rows(Index)
                TXT_GDBCode_AUS.Text = Row.Cells(2).Value.ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as the AUS handler, for the ZU grid and code box.
    ''' </summary>
    Private Sub DGV_ZU_SelectionChanged(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles DGV_ZU.SelectionChanged
        If DGV_ZU.SelectedCells IsNot Nothing Then
            If DGV_ZU.SelectedCells.Count > 0 Then
                Dim Index As Integer = DGV_ZU.SelectedCells.Item(0).RowIndex
                Dim Row As DataGridViewRow = DGV_ZU.Rows(Index)
                TXT_GDBCode_ZU.Text = Row.Cells(2).Value.ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both get and set trim the value, so the text box never keeps surrounding spaces that come
    ''' through this property.
    ''' </summary>
    Public Property TeilungNr() As String
        Get
            Return TXT_Teilungsnummer.Text.Trim
        End Get
        Set(ByVal value As String)
            TXT_Teilungsnummer.Text = value.Trim
        End Set
    End Property

  ''' <summary>
  ''' The setter trims the value and raises TextChanged, which runs the lookup. The getter returns
  ''' the raw text, so anything the user typed with spaces is returned with those spaces.
  ''' </summary>
  Public Property DKMSymbAUS() As String
    Get
      Return TXT_Nutzungssymbol_AUS.Text
    End Get
    Set(ByVal value As String)
      TXT_Nutzungssymbol_AUS.Text = value.Trim
    End Set
  End Property

  Public Property DKMSymbZU() As String
    Get
      Return TXT_Nutzungssymbol_ZU.Text
    End Get
    Set(ByVal value As String)
      TXT_Nutzungssymbol_ZU.Text = value.Trim
    End Set
  End Property

  ''' <summary>
  ''' Read-only, because the value comes from the grid selection and not from the caller.
  ''' </summary>
  Public ReadOnly Property GDBCodeAUS() As String
    Get
      Return TXT_GDBCode_AUS.Text.Trim
    End Get
  End Property

  Public ReadOnly Property GDBCodeZU() As String
    Get
      Return TXT_GDBCode_ZU.Text.Trim
    End Get
  End Property

    Private Sub TXT_Teilungsnummer_KeyPress(ByVal sender As System.Object, _
                                            ByVal e As System.Windows.Forms.KeyPressEventArgs) _
                                            Handles TXT_Teilungsnummer.KeyPress
        ' Typed characters other than 0 to 9 are discarded; Backspace still works.
        If e.KeyChar <> ControlChars.Back AndAlso Not "0123456789".Contains(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Index 0 stores version 1 and index 1 stores version 2. The setting is saved at once, so the
    ''' choice also applies the next time the form opens.
    ''' </summary>
    Private Sub COMB_BANUVersion_SelectedIndexChanged(ByVal sender As System.Object, _
                                                      ByVal e As System.EventArgs) _
                                                      Handles COMB_BANUVersion.SelectedIndexChanged
        If Not pIsInitializing Then
            Select Case COMB_BANUVersion.SelectedIndex
                Case 0
                    My.Settings.HMap_BANUversion = 1
                    My.Settings.Save()
                    initDGVs()
                Case 1
                    My.Settings.HMap_BANUversion = 2
                    My.Settings.Save()
                    initDGVs()
            End Select
            ' The grids were just rebuilt, so the current symbols are looked up again to select
            ' matching rows in the new table and refresh both GDB codes.
            TXT_NutzungssymbolAUS_TextChanged(TXT_Nutzungssymbol_AUS, System.EventArgs.Empty)
            TXT_NutzungssymbolZU_TextChanged(TXT_Nutzungssymbol_ZU, System.EventArgs.Empty)
        End If
    End Sub

End Class
