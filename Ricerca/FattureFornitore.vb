' A dialog lists the rows of dtFatture in a read-only grid, sorted by Data descending, and lets
' the user pick one. A hidden combo box is bound to the same DataView and does the incremental
' search. Its DisplayMember follows the grid's current sort column, typing in txtRicerca calls its
' FindString, and its SelectedIndexChanged moves the grid to the matching row. oldRowSelected
' keeps the last index reached that way. OK, Enter or a left double-click reads that index to set
' RowFattura and bSeleziona before closing, so callers read those two fields after the dialog
' returns.
Imports Configurazioni
Imports C1.Win.C1TrueDBGrid
Imports DevComponents.DotNetBar.Controls

Public Class FattureFornitore
    Inherits MyForm

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
    Dim strRicerca As String = String.Empty
    Dim _FatturaEvidenziata As Integer = 0
    ''' <summary>
    ''' Must be filled by the caller before Load, because the view is built over it there; it needs
    ''' the columns Data, Numero, Descrizione and Importo used by the grid and by the initial sort.
    ''' </summary>
    Public dtFatture As New DataTable

    Private WithEvents dvRicerca As DataView
    ''' <summary>
    ''' Sort column name with any " DESC" suffix and brackets removed; txtRicerca_KeyDown uses it to
    ''' decide whether typing starts a search.
    ''' </summary>
    Dim CampoRicerca As String
    ''' <summary>
    ''' bAccettaChar decides whether KeyPress lets the typed character into txtRicerca; bRicerca
    ''' decides whether KeyPress runs a search at all.
    ''' </summary>
    Dim bAccettaChar, bRicerca As Boolean
    Private WithEvents gridRicerca As New Configurazioni.MyDataGrid
    ReadOnly gridRicerca_colData As New Configurazioni.MyDataGridTextColumn
    ReadOnly gridRicerca_colNumero As New Configurazioni.MyDataGridTextColumn
    ReadOnly gridRicerca_colDescrizione As New Configurazioni.MyDataGridTextColumn
    ReadOnly gridRicerca_colImporto As New Configurazioni.MyDataGridNumericColumn

    ReadOnly lblRicerca As New Configurazioni.MyLabel
    Private WithEvents txtRicerca As New Configurazioni.MyTextBox
    Private WithEvents cmbRicerca As New Configurazioni.MyComboBox
    ReadOnly lblRecord As New Configurazioni.MyLabel
    ReadOnly txtRecord As New Configurazioni.MyLabel

    ReadOnly tlbStandard As New Configurazioni.MyToolBar

    ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton
    ReadOnly tlbBtnExcel As New Configurazioni.MyToolBarButton

    ''' <summary>
    ''' Index into dvRicerca, in its current sort order, of the selected row. It is set only from
    ''' cmbRicerca_SelectedIndexChanged and read by btnOK_Click and the no-match branch of the
    ''' search.
    ''' </summary>
    Dim oldRowSelected As Integer = 0
    ''' <summary>
    ''' Maps each grid DataField to its localized heading, so a sort field name can be turned back
    ''' into the label shown beside the search box.
    ''' </summary>
    ReadOnly collIntestazioni As New Dictionary(Of String, String)
    ReadOnly btnOK As New Configurazioni.MyButton
    ReadOnly btnAnnulla As New Configurazioni.MyButton
    ''' <summary>
    ''' bSeleziona and RowFattura are the dialog's result; bSeleziona stays False when the form is
    ''' closed without confirming.
    ''' </summary>
    Public bSeleziona As Boolean = False
    Public RowFattura As DataRow

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click

        ' The form stays hidden while controls are created and positioned, and is shown only at
        ' the end of Load.
        Visible = False
        With ConfigurazioniSoftware
            'formattazione della form
            .DefinizioneObjStd(Me, "")
            Text = .DescrizioniInLingua(1068) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        With tlbStandard
            With .Buttons
                .Add(tlbBtnHelp)
                .Add(tlbBtnExcel)
            End With
            .ImageList = ConfigurazioniSoftware.imlStandard

            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With

            With tlbBtnExcel
                .ImageKey = "EXCEL"
                .IndiceDescrizione = 847
                .Tag = "EXCEL"
            End With
        End With

        Controls.Add(tlbStandard)

        dvRicerca = New DataView(dtFatture, String.Empty, String.Empty, DataViewRowState.CurrentRows)

        With txtRicerca
            .Top = 40 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 300 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        Controls.Add(txtRicerca)

        With lblRicerca
            .Text = String.Empty
            .Top = txtRicerca.Top + (txtRicerca.Height - .Height) / 2
        End With
        Controls.Add(lblRicerca)

        With cmbRicerca
            ' The combo sits off-screen because only its item list, FindString and SelectedIndex
            ' are used, never its display.
            .Top = -1000
            .Left = -1000
            .DataSource = dvRicerca
        End With
        Controls.Add(cmbRicerca)

        'impostazione della griglia
        DefinizioneGrid()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)
        'tasto bottoni
        With tlbBtnHelp
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        'bottoni
        With btnAnnulla
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            ' Button and form geometry are derived from the grid's position and size, so
            ' DefinizioneGrid must run before this point.
            .Top = gridRicerca.Top + gridRicerca.Height + 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = gridRicerca.Left + gridRicerca.Width - .Width
        End With
        Controls.Add(btnAnnulla)

        With btnOK
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.OK)
            .Top = btnAnnulla.Top
            .Left = btnAnnulla.Left - .Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        Controls.Add(btnOK)

        'label conteggio
        With lblRecord
            .Top = btnAnnulla.Top + (btnAnnulla.Height - .Height) / 2
            .Left = gridRicerca.Left
            .AutoSize = True
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(749)
        End With
        Controls.Add(lblRecord)

        With txtRecord
            .Top = lblRecord.Top
            .Left = lblRecord.Left + lblRecord.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .AutoSize = True
            .Text = dvRicerca.Count.ToString
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
        End With
        Controls.Add(txtRecord)


        ' Form size follows the grid width and the button row, both scaled by the screen factors.
        Width = gridRicerca.Width + 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Height = btnAnnulla.Top + btnAnnulla.Height + 35 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        With tlbStandard.ToolTip
            .Left = Width - .Width
            .Height = tlbStandard.Height
        End With
        CenterToScreen()


        ' Binding comes before the sort because dvRicerca_ListChanged does nothing while the grid
        ' has no data source. The explicit call below sets up the label, search box and combo from
        ' the sort, whether or not an event fired.
        gridRicerca.SetDataBinding(dvRicerca, String.Empty, True)
        dvRicerca.Sort = "Data DESC"
        dvRicerca_ListChanged(Nothing, Nothing)
        Visible = True
    End Sub

    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Ricerca Fattura Fornitore")
            Else
                ConfigurazioniSoftware.Help_Avvia("Invoice Supplier Search")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The grid and combo are unbound before the view they share is disposed.
    ''' </summary>
    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        gridRicerca.DataSource = Nothing
        cmbRicerca.DataSource = Nothing
        dvRicerca.Dispose()
        Dispose()
    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        Close()
    End Sub

    Private Sub DefinizioneGrid()
        With gridRicerca_colData
            .IndiceDescrizione = 1050
            .DataField = "Data"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.DxSx
            ' Column widths are fractions of the screen width. On a 1920-pixel screen they are 96,
            ' 288, 768 and 288, or 1440 in total, which also sets the grid and form width.
            .Width = My.Computer.Screen.Bounds.Width * 0.05
            .NumberFormat = "Short Date"
            ' Dictionary.Add throws on a duplicate key, so DefinizioneGrid may run only once per
            ' form instance.
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colNumero
            .IndiceDescrizione = 1051
            .DataField = "Numero"
            .Width = My.Computer.Screen.Bounds.Width * 0.15
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colDescrizione
            .IndiceDescrizione = 1052
            .DataField = "Descrizione"
            .Width = My.Computer.Screen.Bounds.Width * 0.4
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colImporto
            .IndiceDescrizione = 1053
            .DataField = "Importo"
            .Width = My.Computer.Screen.Bounds.Width * 0.15
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        'proprietà della griglia
        With gridRicerca
            .Top = txtRicerca.Top + txtRicerca.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Height = 600 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .AllowAddNew = False
            .EditActive = False
            .AllowSort = True
            .MarqueeStyle = MarqueeEnum.HighlightRow
            .FlatStyle = FlatModeEnum.Flat
            .Columns.Add(gridRicerca_colData)
            .Columns.Add(gridRicerca_colNumero)
            .Columns.Add(gridRicerca_colDescrizione)
            .Columns.Add(gridRicerca_colImporto)

            ' Locking every column, together with AllowAddNew and EditActive off, keeps the grid
            ' display-only; selection goes through the search machinery instead.
            .Splits(0).DisplayColumns(gridRicerca_colData).Locked = True
            .Splits(0).DisplayColumns(gridRicerca_colNumero).Locked = True
            .Splits(0).DisplayColumns(gridRicerca_colDescrizione).Locked = True
            .Splits(0).DisplayColumns(gridRicerca_colImporto).Locked = True


        End With
        Controls.Add(gridRicerca)
    End Sub

    Private Sub tlbStandard_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs)
        Dim sTag As String = e.Button.Tag.ToString
        Select Case sTag
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Ricerca Fattura Fornitore")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Invoice Supplier Search")
                End If

            Case "EXCEL"
                Dim Form_Excel As New Excel.ExportGrid
                ' This form is hidden while the modal export dialog works on gridRicerca, and
                ' shown again once it returns.
                Visible = False
                Form_Excel.ConfigurazioniSoftware = ConfigurazioniSoftware
                Form_Excel.GridToExport = gridRicerca
                Form_Excel.ShowDialog()
                Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' Focus landing on the grid is sent back to txtRicerca, so every keystroke goes through the
    ''' search handlers below.
    ''' </summary>
    Private Sub gridRicerca_GotFocus(sender As Object, e As EventArgs) Handles gridRicerca.GotFocus, txtRicerca.GotFocus
        txtRicerca.Focus()
    End Sub

    Private Sub gridRicerca_Click(sender As Object, e As EventArgs) Handles gridRicerca.Click
        ' Changing the combo index raises cmbRicerca_SelectedIndexChanged, which updates
        ' oldRowSelected. This relies on grid row numbers and combo indexes both following the
        ' order of dvRicerca.
        If gridRicerca.Row <> cmbRicerca.SelectedIndex Then cmbRicerca.SelectedIndex = gridRicerca.Row
    End Sub

    ''' <summary>
    ''' Runs on changes to the view, including a re-sort when the user clicks a grid header. It
    ''' turns the sort string into a field name and retargets the search at that column.
    ''' </summary>
    Private Sub dvRicerca_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles dvRicerca.ListChanged
        If Not gridRicerca.DataSource Is Nothing Then
            Dim strSort As String
            If FunzioniStringhe.Stringa_Destra(dvRicerca.Sort, 5).ToUpper = " DESC" Then
                ' Drops the five-character " DESC" suffix, so "Data DESC" becomes "Data".
                strSort = dvRicerca.Sort.ToString.Substring(0, dvRicerca.Sort.ToString.Length - 5)
            Else
                strSort = dvRicerca.Sort.ToString
            End If

            ' A bracketed sort such as "[Numero]" loses its first and last characters, so the name
            ' matches the keys of collIntestazioni.
            If strSort.Substring(0, 1) = "[" Then
                strSort = strSort.Substring(1, strSort.Length - 2)
            End If

            CampoRicerca = strSort

            ' The lookup throws if the view is sorted on a field that is not one of the four grid
            ' columns.
            lblRicerca.Text = collIntestazioni(CampoRicerca)
            With txtRicerca
                .Visible = False
                ' Search text for the previous column is cleared, so it is not matched against the
                ' new one.
                .Text = String.Empty
                .Visible = True
            End With

            ' Centers the label and search box as a pair over the grid. For example, with grid
            ' left 10, width 1440, label 60, box 300 and gap 10 at scale 1, (1450 − 370 − 10) / 2
            ' puts the label at 540 and the box at 610.
            lblRicerca.Left = (gridRicerca.Width + gridRicerca.Left - lblRicerca.Width - txtRicerca.Width - 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo) / 2
            txtRicerca.Left = lblRicerca.Left + lblRicerca.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            With cmbRicerca
                ' FindString matches against the DisplayMember, so searching always runs on the
                ' column the grid is sorted by.
                .DisplayMember = strSort
                ' Selecting index 0 moves the grid to the first row of the new order through
                ' cmbRicerca_SelectedIndexChanged.
                If .Items.Count > 0 Then .SelectedIndex = 0
            End With
            gridRicerca.AllowColSelect = False
        End If
    End Sub

    Private Sub txtRicerca_KeyDown(sender As Object, e As KeyEventArgs) Handles txtRicerca.KeyDown
        If e.KeyCode = Keys.Escape Then
            bAccettaChar = False
        ElseIf e.KeyCode = Keys.Enter Then
            bAccettaChar = False
            btnOK_Click(btnOK, e)
        ElseIf e.KeyCode = Keys.Up Then
            bAccettaChar = False
            ' The handler is called directly after the index changes, so the grid row and
            ' oldRowSelected follow the arrow keys.
            If cmbRicerca.SelectedIndex > 0 Then
                With cmbRicerca
                    .SelectedIndex -= 1
                    cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
                End With
            End If
        ElseIf e.KeyCode = Keys.Down Then
            bAccettaChar = False
            If cmbRicerca.SelectedIndex < cmbRicerca.Items.Count - 1 Then
                With cmbRicerca
                    .SelectedIndex += 1
                    cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
                End With
            End If
        Else
            bAccettaChar = True
            Select Case CampoRicerca.ToUpper
                ' Typing is blocked, and no search runs, while the sort is on Data, Numero or
                ' Importo; text search works only when another column such as Descrizione sets the
                ' sort.
                Case "DATA", "NUMERO", "IMPORTO"
                    bAccettaChar = False
                    bRicerca = False
                Case Else
                    Select Case e.KeyCode
                        ' Backspace is applied by hand. The last character is removed here,
                        ' KeyPress then suppresses the key because bAccettaChar is False, and it
                        ' searches on the shortened text because bRicerca is True.
                        Case Keys.Back
                            bRicerca = True
                            bAccettaChar = False
                            If txtRicerca.Text.Length > 0 Then
                                txtRicerca.Text = txtRicerca.Text.Substring(0, txtRicerca.Text.Length - 1)
                                strRicerca = txtRicerca.Text
                            End If
                        Case Else
                            bRicerca = True
                            bAccettaChar = True
                            ' KeyDown fires before KeyPress adds the character, so the text to
                            ' match is completed in KeyPress from the typed character. FindString
                            ' matches as a prefix and ignores case.
                            strRicerca = txtRicerca.Text
                    End Select
            End Select
        End If
        ' The caret moves to the end so the next typed character appends to the search text.
        txtRicerca.Focus()
        txtRicerca.SelectionStart = txtRicerca.Text.Length

    End Sub

    Private Sub txtRicerca_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtRicerca.KeyPress
        If Not bAccettaChar Then e.Handled = True

        ' If the box holds "ac" and "m" is typed, strRicerca becomes "acm" and the combo moves to
        ' the first row in view order whose column value starts with it.
        If bRicerca AndAlso bAccettaChar Then strRicerca = txtRicerca.Text & e.KeyChar
        If bRicerca Then
            Dim i As Integer = cmbRicerca.FindString(strRicerca)
            ' With no match, the selection goes back to the last row found, so the grid does not
            ' jump while the user types past any match.
            If i = -1 Then
                If oldRowSelected <> -1 AndAlso oldRowSelected < cmbRicerca.Items.Count Then
                    cmbRicerca.SelectedIndex = oldRowSelected
                End If
            Else
                cmbRicerca.SelectedIndex = i
            End If
        End If
    End Sub

    Private Sub cmbRicerca_KeyDown(sender As Object, e As KeyEventArgs) Handles cmbRicerca.KeyDown
        ' Any navigation the combo would do on its own is undone by restoring oldRowSelected, and
        ' the key is handled exactly as if it had been typed in txtRicerca.
        cmbRicerca.SelectedIndex = oldRowSelected
        txtRicerca_KeyDown(txtRicerca, e)
    End Sub

    Private Sub cmbRicerca_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cmbRicerca.KeyPress
        txtRicerca_KeyPress(txtRicerca, e)
    End Sub

    Private Sub cmbRicerca_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbRicerca.SelectedIndexChanged
        Dim i As Integer = cmbRicerca.SelectedIndex
        ' An index of −1, meaning nothing is selected, leaves both the grid row and oldRowSelected
        ' unchanged.
        If i <> -1 Then
            gridRicerca.Row = i
            oldRowSelected = i
        End If
    End Sub

    Private Sub gridRicerca_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridRicerca.MouseDoubleClick
        ' A left double-click confirms the row under the current selection, the same as pressing
        ' OK.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            btnOK_Click(sender, e)
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        ' With an empty view nothing happens and the dialog stays open.
        If dvRicerca.Count = 0 Then Exit Sub
        ' oldRowSelected indexes the sorted view, and .Row returns the matching DataRow of
        ' dtFatture, whatever order the view is in.
        RowFattura = dvRicerca(oldRowSelected).Row
        bSeleziona = True
        Close()
    End Sub

End Class
