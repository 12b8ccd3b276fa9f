' Builds a search form for supplier invoices, with a panel of period, supplier, reference and sort
' filters, a search button, and a grid that groups the results with per-group totals. The caller
' must set ConfigurazioniSoftware before the form loads. Load passes it to the supplier and
' invoice managers, reads descriptions and screen factors from it, and has the invoice manager
' load all supplier invoices once. Each search checks the year and month range, fetches the
' invoices for that period, filters them by supplier and reference in memory, and copies them into
' a DataTable with credit notes negated. A sorted view of that table is then bound to the grid.
' The grid's button column opens an invoice in a modal editor, saves the invoice and its
' instalments when the editor confirms, and runs the search again; the toolbar offers help and an
' export of the grid.
#Region " Option "
Option Explicit On
Option Strict On
#End Region

Public Class FattureRicercaAvanzata
    Inherits Configurazioni.MyForm

#Region " Variabili private "
    ''' <summary>
    ''' Backing store for ConfigurazioniSoftware. Load and the event handlers dereference it without
    ''' a null check, so it has to be assigned before the form is shown.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Private ReadOnly panelLimiti As New Configurazioni.MyPanel
    Private ReadOnly panelLimiti_lblMeseDal As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_lblAnnoDa As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_lblMeseAl As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_lblAnnoA As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_cmbMeseDal As New Configurazioni.MyComboBox
    Private ReadOnly panelLimiti_cmbMeseAl As New Configurazioni.MyComboBox
    Private ReadOnly panelLimiti_cmbAnnoDa As New Configurazioni.MyComboBox
    Private ReadOnly panelLimiti_cmbAnnoA As New Configurazioni.MyComboBox
    Private ReadOnly panelLimiti_lblFornitore As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_lblRiferimento As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_cmbFornitore As New Configurazioni.MyComboBox
    Private ReadOnly panelLimiti_cmbRiferimento As New Configurazioni.MyComboBox
    Private ReadOnly panelLimiti_lblFattureSort As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_cmbFattureSort As New Configurazioni.MyComboBox
    Private ReadOnly gridFatture As New Configurazioni.MyDataGrid
    Private ReadOnly gridFatture_colData As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridFatture_colID As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colNumero As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colTotale As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colImponibile As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colIva As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colRitenuta As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colFornitore As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridFatture_colFornitoreCodice As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridFatture_colOpen As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridFatture_colIsNotaCredito As New Configurazioni.MyDataGridCheckBoxColumn
    Private ReadOnly gridFatture_colGroupBy As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnExcel As New Configurazioni.MyToolBarButton
    Private ReadOnly btnVisualizza As New Configurazioni.MyButton
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton
    ''' <summary>
    ''' Fills the supplier and reference combos in Load, and during each search gives the supplier
    ''' record for every invoice in the period.
    ''' </summary>
    Private ReadOnly GestioneFornitori As New Configurazioni.Fornitori
    ''' <summary>
    ''' Loads all supplier invoices once in Load. After that it is queried for each search, for the
    ''' invoice opened from the grid, and for saving that invoice.
    ''' </summary>
    Private ReadOnly GestioneFatture As New Configurazioni.FattureFornitori

#End Region

#Region " Variabili Public "
    ''' <summary>
    ''' Starts True when the form is constructed, even before it is shown, and becomes False only in
    ''' FormClosing.
    ''' </summary>
    Public IsOpen As Boolean = True
#End Region

#Region " Proprieta' "

    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
        Get
            ConfigurazioniSoftware = _ConfigurazioniSoftware
        End Get
        Set(value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

#End Region

#Region " Funzioni e Sub "

#Region " LOAD "
    ''' <summary>
    ''' Builds every control in code while the form is hidden. The order of the steps matters: each
    ''' control's row (PosizioneRiga) is taken from the control placed before it. The rows are panel
    ''' 1, search button 2, grid 3 and close button 4.
    ''' </summary>
    Private Sub FattureRicercaAvanzata_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler gridFatture.ButtonClick, AddressOf gridFatture_ButtonClick
        AddHandler btnVisualizza.Click, AddressOf btnVisualizza_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        Me.Visible = False
        With Me.ConfigurazioniSoftware
            .DefinizioneObjStd(CType(Me, Object), "")
            Me.Text = .DescrizioniInLingua.Item(1312) & " (" & .DescrizioniInLingua.Item(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        ' The buttons are told apart later by their Tag strings, not by reference, so
        ' tlbStandard_ButtonClick has to match these exact values.
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .Buttons.Add(tlbBtnExcel)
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
        MyBase.Controls.Add(tlbStandard)

        ' Both managers get the same ConfigurazioniSoftware, and the invoice list is loaded before
        ' any combo is filled or any search runs.
        With GestioneFornitori
            .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        End With
        With GestioneFatture
            .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
            .LoadAllFattureFornitori()
        End With

        ' Panel row 1 holds the month and year pickers in columns 1 to 8, and the supplier,
        ' reference and sort pickers sit on their own rows below it. ConfiguraOggetti later
        ' overrides the Left and Width of those lower-row controls.
        With panelLimiti
            .PosizioneRiga = 1
            MyBase.Controls.Add(panelLimiti)
            With panelLimiti_lblMeseDal
                .PosizioneRiga = 1
                .PosizioneColonna = 1
                .IndiceDescrizione = 808
                panelLimiti.Controls.Add(panelLimiti_lblMeseDal)
            End With
            ' DropDownList allows only list entries, and the box starts on the entry whose ID is
            ' 1.
            With panelLimiti_cmbMeseDal
                .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga
                .PosizioneColonna = 2
                .DropDownStyle = ComboBoxStyle.DropDownList
                panelLimiti.Controls.Add(panelLimiti_cmbMeseDal)
                With panelLimiti_cmbMeseDal
                    .ValueMember = "ID"
                    .DisplayMember = "Descrizione"
                    .DataSource = Me.ConfigurazioniSoftware.GlobalMesi
                    .SelectedValue = 1
                End With
            End With
            With panelLimiti_lblAnnoDa
                .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga
                .PosizioneColonna = 3
                .IndiceDescrizione = 810
                panelLimiti.Controls.Add(panelLimiti_lblAnnoDa)
            End With
            ' This year box is not a DropDownList, so the user can type up to four characters;
            ' AggiornaGrid parses that text. The width is scaled by the screen factor, so a factor
            ' of 1.5 gives 75.
            With panelLimiti_cmbAnnoDa
                .PosizioneRiga = panelLimiti_lblAnnoDa.PosizioneRiga
                .PosizioneColonna = 4
                .Definisci_MaxLenght(4)
                .Width = CInt(50 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
                ' Years from GetAnniDefiniti are added in the order they come back. When the first
                ' year later than the current one appears, the current year is inserted just
                ' before it. For example, with current year Y and defined years Y-2, Y-1 and Y+1,
                ' the items become Y-2, Y-1, Y and Y+1, and Y is selected at index 2.
                Dim PosizioneAnnoCorrente As Integer = -1
                For Each Anno As Integer In ConfigurazioniSoftware.GetAnniDefiniti
                    Select Case Anno
                        Case Now.Date.Year
                            .Items.Add(Now.Date.Year.ToString)
                            PosizioneAnnoCorrente = .Items.Count - 1
                        Case Is > Now.Date.Year
                            If PosizioneAnnoCorrente = -1 Then
                                .Items.Add(Now.Date.Year.ToString)
                                PosizioneAnnoCorrente = .Items.Count - 1
                            End If
                            .Items.Add(Anno.ToString)
                        Case Else
                            .Items.Add(Anno.ToString)
                    End Select
                Next
                ' No defined year was equal to or later than the current year, or the list was
                ' empty. The current year is then appended and selected, so the box is never left
                ' without a selection.
                If PosizioneAnnoCorrente >= 0 Then
                    .SelectedIndex = PosizioneAnnoCorrente
                Else
                    .Items.Add(Now.Date.Year.ToString)
                    .SelectedIndex = .Items.Count - 1
                End If
                panelLimiti.Controls.Add(panelLimiti_cmbAnnoDa)
            End With
            With panelLimiti_lblMeseAl
                .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga
                .PosizioneColonna = 5
                .IndiceDescrizione = 809
                panelLimiti.Controls.Add(panelLimiti_lblMeseAl)
            End With
            ' This box is bound to GlobalMesi2 rather than GlobalMesi. Two ComboBoxes bound to the
            ' same list object share one currency position in the form's BindingContext, so a
            ' separate list lets the two months be chosen independently. The box starts on the
            ' current month.
            With panelLimiti_cmbMeseAl
                .PosizioneRiga = panelLimiti_lblMeseAl.PosizioneRiga
                .PosizioneColonna = 6
                .DropDownStyle = ComboBoxStyle.DropDownList
                panelLimiti.Controls.Add(panelLimiti_cmbMeseAl)
                With panelLimiti_cmbMeseAl
                    .ValueMember = "ID"
                    .DisplayMember = "Descrizione"
                    .DataSource = Me.ConfigurazioniSoftware.GlobalMesi2
                    .SelectedValue = Date.Now.Date.Month
                End With
            End With
            With panelLimiti_lblAnnoA
                .PosizioneRiga = panelLimiti_lblMeseAl.PosizioneRiga
                .PosizioneColonna = 7
                .IndiceDescrizione = 810
                panelLimiti.Controls.Add(panelLimiti_lblAnnoA)
            End With
            ' Filled with the same year logic as cmbAnnoDa. Both boxes start on the current year,
            ' so the default range runs from the month with ID 1 to the current month of this
            ' year.
            With panelLimiti_cmbAnnoA
                .PosizioneRiga = panelLimiti_lblAnnoA.PosizioneRiga
                .PosizioneColonna = 8
                .Definisci_MaxLenght(4)
                .Width = CInt(50 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
                Dim PosizioneAnnoCorrente As Integer = -1
                For Each Anno As Integer In ConfigurazioniSoftware.GetAnniDefiniti
                    Select Case Anno
                        Case Now.Date.Year
                            .Items.Add(Now.Date.Year.ToString)
                            PosizioneAnnoCorrente = .Items.Count - 1
                        Case Is > Now.Date.Year
                            If PosizioneAnnoCorrente = -1 Then
                                .Items.Add(Now.Date.Year.ToString)
                                PosizioneAnnoCorrente = .Items.Count - 1
                            End If
                            .Items.Add(Anno.ToString)
                        Case Else
                            .Items.Add(Anno.ToString)
                    End Select
                Next
                If PosizioneAnnoCorrente >= 0 Then
                    .SelectedIndex = PosizioneAnnoCorrente
                Else
                    .Items.Add(Now.Date.Year.ToString)
                    .SelectedIndex = .Items.Count - 1
                End If
                panelLimiti.Controls.Add(panelLimiti_cmbAnnoA)
            End With
            With panelLimiti_lblFornitore
                .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga + 1
                .IndiceDescrizione = 1056
                panelLimiti.Controls.Add(panelLimiti_lblFornitore)
            End With
            ' The value member is the supplier code. AggiornaGrid casts SelectedValue to Integer
            ' and treats -1 as no supplier filter.
            With panelLimiti_cmbFornitore
                .PosizioneRiga = panelLimiti_lblFornitore.PosizioneRiga
                .DropDownStyle = ComboBoxStyle.DropDownList
                .ValueMember = "Codice"
                .DisplayMember = "RagioneSociale"
                .DataSource = GestioneFornitori.Load("RagioneSociale", True, True)
                panelLimiti.Controls.Add(panelLimiti_cmbFornitore)
            End With
            With panelLimiti_lblRiferimento
                .PosizioneRiga = panelLimiti_lblFornitore.PosizioneRiga + 1
                .IndiceDescrizione = 1054
                panelLimiti.Controls.Add(panelLimiti_lblRiferimento)
            End With
            ' Value and display are both Descrizione. AggiornaGrid treats index 0 as no filter and
            ' otherwise compares the displayed Text with each supplier's Riferimento.
            With panelLimiti_cmbRiferimento
                .PosizioneRiga = panelLimiti_lblRiferimento.PosizioneRiga
                .DropDownStyle = ComboBoxStyle.DropDownList
                .ValueMember = "Descrizione"
                .DisplayMember = "Descrizione"
                .DataSource = GestioneFornitori.GetRiferimenti(True)
                panelLimiti.Controls.Add(panelLimiti_cmbRiferimento)
            End With
            With panelLimiti_lblFattureSort
                .PosizioneRiga = panelLimiti_lblRiferimento.PosizioneRiga + 1
                .IndiceDescrizione = 1147
                panelLimiti.Controls.Add(panelLimiti_lblFattureSort)
            End With
            ' Its data source is set after DefinizioneGrid, because the sort options are built
            ' from the grid columns' DataField and description index.
            With panelLimiti_cmbFattureSort
                .PosizioneRiga = panelLimiti_lblFattureSort.PosizioneRiga
                .DropDownStyle = ComboBoxStyle.DropDownList
                panelLimiti.Controls.Add(panelLimiti_cmbFattureSort)
            End With
        End With

        ' DefinizioneGrid places the grid one row below this button, so the button's row has to be
        ' set before that call.
        With btnVisualizza
            .IndiceDescrizione = 811
            .PosizioneRiga = panelLimiti.PosizioneRiga + 1
            MyBase.Controls.Add(btnVisualizza)
        End With

        ' Sets the columns' DataField and IndiceDescrizione, which the sort list reads, and the
        ' grid's PosizioneRiga, which btnAnnulla reads.
        DefinizioneGrid()

        ' Each Key is a grid column's DataField and is used word for word as DataView.Sort in
        ' AggiornaGrid. The keys therefore have to match GridTable column names, so any new sort
        ' option needs a matching table column.
        Dim SortColList As New List(Of Configurazioni.GenericListClass)
        Dim item As Configurazioni.GenericListClass
        With ConfigurazioniSoftware
            item = New Configurazioni.GenericListClass
            item.Key = gridFatture_colData.DataField
            item.Descrizione = .DescrizioniInLingua.Item(gridFatture_colData.IndiceDescrizione)
            SortColList.Add(item)
            item = New Configurazioni.GenericListClass
            item.Key = gridFatture_colNumero.DataField
            item.Descrizione = .DescrizioniInLingua.Item(gridFatture_colNumero.IndiceDescrizione)
            SortColList.Add(item)
            item = New Configurazioni.GenericListClass
            item.Key = gridFatture_colFornitoreCodice.DataField
            item.Descrizione = .DescrizioniInLingua.Item(gridFatture_colFornitoreCodice.IndiceDescrizione)
            SortColList.Add(item)
            item = New Configurazioni.GenericListClass
            item.Key = gridFatture_colFornitore.DataField
            item.Descrizione = .DescrizioniInLingua.Item(gridFatture_colFornitore.IndiceDescrizione)
            SortColList.Add(item)
            item = New Configurazioni.GenericListClass
            item.Key = gridFatture_colImponibile.DataField
            item.Descrizione = .DescrizioniInLingua.Item(gridFatture_colImponibile.IndiceDescrizione)
            SortColList.Add(item)
            item = New Configurazioni.GenericListClass
            item.Key = gridFatture_colTotale.DataField
            item.Descrizione = .DescrizioniInLingua.Item(gridFatture_colTotale.IndiceDescrizione)
            SortColList.Add(item)
        End With
        With panelLimiti_cmbFattureSort
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            .DataSource = SortColList
            ' The default sort is by invoice date, and this string has to equal
            ' gridFatture_colData.DataField.
            .SelectedValue = "DataFattura"
        End With

        With btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = gridFatture.PosizioneRiga + 1
            MyBase.Controls.Add(btnAnnulla)
        End With

        ' Runs after every control has been added, because ConfiguraOggetti positions controls
        ' from the sizes and positions of the others.
        ConfiguraOggetti()
        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Turns Enter into Tab so the key moves focus to the next control; SendKeys sends it to the
    ''' control that has focus.
    ''' </summary>
    Private Sub Form_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = ControlChars.Cr Then SendKeys.Send(vbTab)
    End Sub

    Private Sub Form_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Any LinguaUtente other than exactly "ITALIANO" opens the English help topic; the toolbar
        ' Help button follows the same rule.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Ricerca Avanzata Fatture Fornitori")
            Else
                ConfigurazioniSoftware.Help_Avvia("Suppliers Invoices Advanced Search")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears IsOpen for any code that keeps a reference to the form, then disposes the form while
    ''' it closes.
    ''' </summary>
    Private Sub FattureRicercaAvanzata_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.IsOpen = False
        Me.Dispose()
    End Sub
#End Region

#Region "Gestione Form"

    ''' <summary>
    ''' After the standard setup of all controls, this aligns the lower panel rows, sizes the form
    ''' around its contents and centers it on screen.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(CType(Me, Form), Nothing)
        With tlbBtnHelp
            ' Appends the help key's name in parentheses to the tooltip that the standard setup
            ' has just assigned.
            .ToolTipText = .ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With
        ' The supplier, reference and sort labels line up under the first month label, and each
        ' combo starts 20 scaled pixels after the right edge of its label.
        panelLimiti_lblFornitore.Left = panelLimiti_lblMeseDal.Left
        panelLimiti_cmbFornitore.Left = CInt(panelLimiti_lblFornitore.Left + panelLimiti_lblFornitore.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        panelLimiti_lblRiferimento.Left = panelLimiti_lblFornitore.Left
        panelLimiti_cmbRiferimento.Left = CInt(panelLimiti_lblRiferimento.Left + panelLimiti_lblRiferimento.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        panelLimiti_lblFattureSort.Left = panelLimiti_lblFornitore.Left
        panelLimiti_cmbFattureSort.Left = CInt(panelLimiti_lblFattureSort.Left + panelLimiti_lblFattureSort.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        ' These three combos stretch to the right edge of the second year box. For example, with
        ' cmbAnnoA at Left 400 and Width 50 and cmbFornitore at Left 120, cmbFornitore gets Width
        ' 330.
        panelLimiti_cmbFornitore.Width = panelLimiti_cmbAnnoA.Left + panelLimiti_cmbAnnoA.Width - panelLimiti_cmbFornitore.Left
        panelLimiti_cmbRiferimento.Width = panelLimiti_cmbAnnoA.Left + panelLimiti_cmbAnnoA.Width - panelLimiti_cmbRiferimento.Left
        panelLimiti_cmbFattureSort.Width = panelLimiti_cmbAnnoA.Left + panelLimiti_cmbAnnoA.Width - panelLimiti_cmbFattureSort.Left
        btnVisualizza.Width = Configurazioni.MyObjDefinition.WidthStd.Button * 3
        ' The grid stays hidden until the first search, but its Left and Width are still used to
        ' place btnAnnulla and to size the form.
        gridFatture.Visible = False
        btnAnnulla.Left = gridFatture.Left + gridFatture.Width - btnAnnulla.Width
        ' The form width and height come from the close button's far corner plus margins of 20 and
        ' 45, each scaled by the screen factors.
        Me.Width = CInt(btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = CInt(btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        ' CInt rounds halves to the even number, so a form 801 wide with a 600-wide panel gives
        ' 100.5, which becomes Left 100.
        panelLimiti.Left = CInt((Me.Width - panelLimiti.Width) / 2)
        btnVisualizza.Left = CInt((Me.Width - btnVisualizza.Width) / 2)
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height
        MyBase.CenterToScreen()
    End Sub

    Private Sub btnAnnulla_Click(sender As System.Object, e As System.EventArgs)
        Me.Close()
    End Sub
#End Region

#Region "GRID"

    ''' <summary>
    ''' Sets the grid columns, display styles, grouping and totals. Column widths are fractions of
    ''' the primary screen width; for example, 0.07 of 1920 is 134.4, which becomes 134. Every
    ''' visible column is locked, so the grid is read-only and edits happen only through the invoice
    ''' editor.
    ''' </summary>
    Private Sub DefinizioneGrid()
        With gridFatture_colID
            .DataField = "ID"
            .Visibile = False
        End With
        With gridFatture_colData
            .IndiceDescrizione = 812
            .DataField = "DataFattura"
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centrato
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.07)
        End With
        With gridFatture_colNumero
            .IndiceDescrizione = 813
            .DataField = "NumeroFattura"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.DestraAllineato
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.07)
        End With
        ' The note-of-credit column shows images instead of text. Values are matched by their
        ' string form ("True", "False", and "Null" from VariantType.Null.ToString), and Null shows
        ' no image.
        Dim MyTrue As New C1.Win.C1TrueDBGrid.ValueItem
        Dim MyNull As New C1.Win.C1TrueDBGrid.ValueItem
        Dim MyFalse As New C1.Win.C1TrueDBGrid.ValueItem
        With MyNull
            .Value = VariantType.Null.ToString
            .DisplayValue = Nothing
        End With
        With MyTrue
            .Value = True.ToString
            .DisplayValue = ConfigurazioniSoftware.imlCheck.Images("ON")
        End With
        With MyFalse
            .Value = False.ToString
            .DisplayValue = ConfigurazioniSoftware.imlCheck.Images("OFF")
        End With
        With gridFatture_colIsNotaCredito
            .IndiceDescrizione = 1004
            .DataField = "IsNotaCredito"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.05)
            .ValueItems.Values.Add(MyNull)
            .ValueItems.Values.Add(MyTrue)
            .ValueItems.Values.Add(MyFalse)
            .Locked = True
        End With
        With gridFatture_colFornitoreCodice
            .IndiceDescrizione = 1313
            .DataField = "FornitoreCodice"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.DestraAllineato
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.07)
        End With
        With gridFatture_colFornitore
            .IndiceDescrizione = 702
            .DataField = "Fornitore"
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.2)
        End With
        With gridFatture_colImponibile
            .IndiceDescrizione = 1005
            .DataField = "Imponibile"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.DestraAllineato
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.06)
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
        End With
        With gridFatture_colIva
            .IndiceDescrizione = 1006
            .DataField = "Iva"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.DestraAllineato
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.06)
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
        End With
        With gridFatture_colRitenuta
            .IndiceDescrizione = 1007
            .DataField = "Ritenuta"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.DestraAllineato
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.08)
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
        End With
        With gridFatture_colTotale
            .IndiceDescrizione = 827
            .DataField = "TotaleFattura"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.DestraAllineato
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.08)
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
        End With
        ' A hidden column that the grid groups on; it is given no DataField here.
        With gridFatture_colGroupBy
            .IndiceDescrizione = 1017
            .Visibile = False
        End With
        With gridFatture_colOpen
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centrato
            .ButtonStyle = True
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.03)
        End With
        ' Sorting by clicking a header is off, so row order comes only from the sort combo through
        ' DataView.Sort in AggiornaGrid.
        With gridFatture
            .PosizioneColonna = 1
            .MaxRow = 25
            .AllowDelete = False
            .AllowAddNew = False
            .PosizioneRiga = btnVisualizza.PosizioneRiga + 1
            .AllowColSelect = False
            .AllowSort = False
            .Columns.Add(gridFatture_colID)
            .Columns.Add(gridFatture_colData)
            .Columns.Add(gridFatture_colNumero)
            .Columns.Add(gridFatture_colIsNotaCredito)
            .Columns.Add(gridFatture_colFornitoreCodice)
            .Columns.Add(gridFatture_colFornitore)
            .Columns.Add(gridFatture_colImponibile)
            .Columns.Add(gridFatture_colIva)
            .Columns.Add(gridFatture_colRitenuta)
            .Columns.Add(gridFatture_colTotale)
            .Columns.Add(gridFatture_colOpen)
            .Columns.Add(gridFatture_colGroupBy)
            .Splits(0).DisplayColumns(gridFatture_colOpen).ButtonAlways = True
            .Splits(0).DisplayColumns(gridFatture_colOpen).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("APRI")
            Me.Controls.Add(gridFatture)
            ' GroupBy view with the group-by area hidden. Rows are grouped on
            ' gridFatture_colGroupBy, and each group shows a header and a footer with the Sum of
            ' the four amount columns; the footer text copies the header text.
            .DataView = C1.Win.C1TrueDBGrid.DataViewEnum.GroupBy
            .GroupByAreaVisible = False
            .GroupedColumns.Add(gridFatture_colGroupBy)
            gridFatture_colImponibile.Aggregate = C1.Win.C1TrueDBGrid.AggregateEnum.Sum
            gridFatture_colIva.Aggregate = C1.Win.C1TrueDBGrid.AggregateEnum.Sum
            gridFatture_colRitenuta.Aggregate = C1.Win.C1TrueDBGrid.AggregateEnum.Sum
            gridFatture_colTotale.Aggregate = C1.Win.C1TrueDBGrid.AggregateEnum.Sum
            gridFatture_colGroupBy.GroupInfo.Position = C1.Win.C1TrueDBGrid.GroupPositionEnum.HeaderAndFooter
            gridFatture_colGroupBy.GroupInfo.FooterText = gridFatture_colGroupBy.GroupInfo.HeaderText
        End With
    End Sub

    ''' <summary>
    ''' Only the button column reacts. This form is hidden while the invoice editor is open as a
    ''' modal dialog, then the grid is rebuilt and the form is shown again.
    ''' </summary>
    Private Sub gridFatture_ButtonClick(sender As System.Object, e As C1.Win.C1TrueDBGrid.ColEventArgs)
        If e.Column.DataColumn Is gridFatture_colOpen Then
            Me.Visible = False
            Dim MyFornitura As New Fatture
            With MyFornitura
                .ConfigurazioniSoftware = ConfigurazioniSoftware
                ' The invoice is found from the current row's supplier code and invoice ID.
                ' DirectCast to Integer needs those cell values to be boxed Integers.
                .Fattura = GestioneFatture.GetFatturaByID(DirectCast(gridFatture_colFornitoreCodice.Value, Integer), DirectCast(gridFatture_colID.Value, Integer))
                Dim GestionePagamenti As New Configurazioni.PagamentiFornitori
                With GestionePagamenti
                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    MyFornitura.PagamentiFattura = .LoadForFattura(MyFornitura.Fattura.IDFornitore, MyFornitura.Fattura.ID, MyFornitura.Fattura.PagamentiRiferimenti)
                End With
                .Text = "FORM ACTIVATE!"
                .ShowDialog()
                ' OK saves the edits as the supplier card does: the invoice, then its instalments.
                If .bSeleziona Then
                    GestioneFatture.Save(New List(Of Configurazioni.FatturaFornitoreClass) From { .Fattura})
                    ' Each instalment is stamped after the invoice is saved, so it carries the
                    ' invoice's ID and supplier as they stand after that save.
                    For Each Pagamento As Configurazioni.PagamentoFornitoreClass In .PagamentiFattura
                        Pagamento.FatturaID = .Fattura.ID
                        Pagamento.FornitoreID = .Fattura.IDFornitore
                    Next
                    GestionePagamenti.Save(.PagamentiFattura)
                End If
            End With
            MyFornitura.Dispose()
            ' AggiornaGrid reads the filter controls again, so the refresh uses the current
            ' selections even if they changed after the last search. If they fail the range check,
            ' the message box appears and the grid keeps its old data.
            Me.AggiornaGrid()
            Me.Visible = True
        End If
    End Sub
#End Region

#Region "BOTTONI"
    ''' <summary>
    ''' The grid is hidden first. If the range check in AggiornaGrid then fails, the grid stays
    ''' hidden until a search succeeds.
    ''' </summary>
    Private Sub btnVisualizza_Click(sender As System.Object, e As System.EventArgs)
        gridFatture.Visible = False
        AggiornaGrid()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch. It runs the range check, fetches the period's invoices,
    ''' filters them, copies each one into a new DataTable and binds a sorted view of that table
    ''' with the first group expanded.
    ''' </summary>
    Private Sub AggiornaGrid()
        ' The year boxes accept typed text of up to four characters. An empty or non-numeric
        ' entry is rejected by the check below with the same message as an invalid range.
        Dim AnnoDal As Integer
        Dim AnnoAl As Integer
        ' The range is rejected when either year is not an integer, when the years are equal and
        ' the start month comes after the end month, or when the start year is after the end year.
        ' Months are compared by their position in each list and only when the years are equal;
        ' for example, the start month at index 5 with the end month at index 2 in the same year
        ' is rejected.
        If Not Integer.TryParse(panelLimiti_cmbAnnoDa.Text, AnnoDal) OrElse Not Integer.TryParse(panelLimiti_cmbAnnoA.Text, AnnoAl) OrElse (panelLimiti_cmbMeseDal.SelectedIndex > panelLimiti_cmbMeseAl.SelectedIndex AndAlso AnnoDal = AnnoAl) OrElse AnnoDal > AnnoAl Then
            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua.Item(200), ConfigurazioniSoftware.DescrizioniInLingua.Item(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor
        gridFatture.Visible = False
        ' The column names match the grid columns' DataField values and the sort keys.
        Dim GridTable As New System.Data.DataTable
        With GridTable.Columns
            .Add("ID", GetType(Integer))
            .Add("DataFattura", GetType(DateTime))
            .Add("NumeroFattura", GetType(String))
            .Add("IsNotaCredito", GetType(Boolean))
            .Add("FornitoreCodice", GetType(Integer))
            .Add("Fornitore", GetType(String))
            .Add("Imponibile", GetType(Double))
            .Add("Iva", GetType(Double))
            .Add("Ritenuta", GetType(Double))
            .Add("TotaleFattura", GetType(Double))
            .Add("Importo", GetType(Double))
        End With
        ' The period runs from day 1 of the start month to the last day of the end month, and
        ' DaysInMonth handles leap years. For example, February of a leap year ends on day 29.
        ' Both month SelectedValues are cast to Integer, so the month lists' IDs have to be
        ' Integers.
        Dim FattureList As List(Of Configurazioni.FatturaFornitoreClass) = GestioneFatture.GetFattureForPeriod(New Date(AnnoDal, DirectCast(panelLimiti_cmbMeseDal.SelectedValue, Integer), 1), New Date(AnnoAl, DirectCast(panelLimiti_cmbMeseAl.SelectedValue, Integer), Date.DaysInMonth(AnnoAl, DirectCast(panelLimiti_cmbMeseAl.SelectedValue, Integer))))
        For Each Fattura As Configurazioni.FatturaFornitoreClass In FattureList
            ' The supplier is looked up before the filters are applied, because the reference
            ' filter and the Fornitore column both need it.
            Dim Fornitore As Configurazioni.FornitoreClass = GestioneFornitori.GetFornitore_ByCodice(Fattura.IDFornitore)
            If DirectCast(panelLimiti_cmbFornitore.SelectedValue, Integer) <> -1 AndAlso DirectCast(panelLimiti_cmbFornitore.SelectedValue, Integer) <> Fattura.IDFornitore Then Continue For
            If panelLimiti_cmbRiferimento.SelectedIndex <> 0 AndAlso panelLimiti_cmbRiferimento.Text <> Fornitore.Riferimento Then Continue For
            With GridTable.Rows.Add()
                .Item("ID") = Fattura.ID
                .Item("DataFattura") = Fattura.DataFattura
                .Item("NumeroFattura") = Fattura.NumeroFattura
                .Item("IsNotaCredito") = Fattura.IsNotaCredito
                .Item("FornitoreCodice") = Fattura.IDFornitore
                .Item("Fornitore") = Fornitore.RagioneSociale
                ' Credit notes are stored negated so the group Sums net them out. For example, an
                ' invoice of 100 and a credit note of 30 from the same group total 70.
                If Fattura.IsNotaCredito Then
                    .Item("Imponibile") = -Fattura.Imponibile
                    .Item("Iva") = -Fattura.ImportoIVA
                    .Item("Ritenuta") = -Fattura.Ritenuta
                    .Item("TotaleFattura") = -Fattura.TotaleFattura
                Else
                    .Item("Imponibile") = Fattura.Imponibile
                    .Item("Iva") = Fattura.ImportoIVA
                    .Item("Ritenuta") = Fattura.Ritenuta
                    .Item("TotaleFattura") = Fattura.TotaleFattura
                End If
            End With
        Next
        ' The view starts with no filter and no sort, then takes the sort key chosen in
        ' panelLimiti_cmbFattureSort.
        Dim GridView As New DataView(GridTable, String.Empty, String.Empty, DataViewRowState.CurrentRows)
        GridView.Sort = panelLimiti_cmbFattureSort.SelectedValue.ToString
        ' With the True flag, the grid keeps the columns built in DefinizioneGrid instead of
        ' regenerating them from the table.
        gridFatture.SetDataBinding(GridView, String.Empty, True)
        ' Expands the first group row so its invoices show straight away.
        gridFatture.ExpandGroupRow(0)
        gridFatture.Visible = True
        Me.Cursor = Cursors.Default
    End Sub

#End Region

#Region "TOOLBAR"
    ''' <summary>
    ''' Buttons are told apart by the Tag strings set in Load.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(sender As System.Object, e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Select Case e.Button.Tag.ToString
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Ricerca Avanzata Fatture Fornitori")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Suppliers Invoices Advanced Search")
                End If
            Case "EXCEL"
                ' The export form gets the grid itself, so the export reflects the rows currently
                ' bound. This form stays hidden until the export dialog closes.
                Dim FormEsportaInExcel As New Excel.ExportGrid
                Me.Visible = False
                With FormEsportaInExcel
                    .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                    .GridToExport = gridFatture
                    .ShowDialog()
                End With
                FormEsportaInExcel.Dispose()
                Me.Visible = True
        End Select
    End Sub
#End Region

#End Region

End Class
