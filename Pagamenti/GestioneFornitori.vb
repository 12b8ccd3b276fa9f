' Shows scheduled supplier payments in a grid, lets the user edit them, and writes the changes
' back through the payment and invoice helpers. Form_Load builds the toolbar, a filter panel
' (month and year range, supplier, reference, paid flag) and a tree of grouping choices. It then
' calls DefinizioneGrid to define the grid columns and ConfiguraOggetti to lay everything out. The
' display button runs AggiornaGrid, which loads payments for the range, joins each one to its
' supplier and invoice, filters them and binds a DataView over dtPagamentiGrid. Edits, new rows
' and deletion marks stay in that table until SALVA saves payments, then invoices, then reloads,
' with bModifica tracking unsaved work.
Imports Configurazioni
Imports C1.Win.C1TrueDBGrid

Public Class GestioneFornitori
	''' <summary>
	''' Must be assigned before the form loads, because Form_Load reads it at once and passes it on
	''' to the three helper objects.
	''' </summary>
	Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    'Gestione Pagamenti
    Private ReadOnly panelLimiti As MyPanel
    Private ReadOnly panelLimiti_lblMeseDal As MyLabel
    Private ReadOnly panelLimiti_lblAnnoDa As MyLabel
    Private ReadOnly panelLimiti_lblMeseAl As MyLabel
    Private ReadOnly panelLimiti_lblAnnoA As MyLabel
    Private ReadOnly panelLimiti_cmbMeseDal As MyComboBox
    Private ReadOnly panelLimiti_cmbMeseAl As MyComboBox
    Private ReadOnly panelLimiti_txtAnnoDa As MyNumericBox
    Private ReadOnly panelLimiti_txtAnnoA As MyNumericBox
    Private ReadOnly panelLimiti_lblPagati As MyLabel
    Private ReadOnly panelLimiti_chkPagati As MyCheckBox
    Private ReadOnly panelLimiti_lblFornitore As MyLabel
    Private ReadOnly panelLimiti_lblRiferimento As MyLabel
    Private ReadOnly panelLimiti_cmbFornitore As MyComboBox
    Private ReadOnly panelLimiti_cmbRiferimento As MyComboBox

    'Raggruppamenti
    Private ReadOnly panelRaggruppamenti As MyPanel
    Private ReadOnly lblRaggruppamenti As MyLabel

    'Imputazioni
    Private ReadOnly tvwRaggruppamenti As MyTreeViewCheck

    'Dichiarazioni ESTERNE 
    Private ReadOnly GestionePagamenti As PagamentiFornitori
    ''' <summary>
    ''' Invoice helper: AggiornaGrid uses it to read each supplier's invoices, and SALVA uses it to
    ''' fetch single invoices and save their payment references.
    ''' </summary>
    Private ReadOnly GestioneFatture As FattureFornitori
    ''' <summary>
    ''' Supplier helper: it supplies the supplier and reference combo lists and looks up a
    ''' supplier's name and reference by code.
    ''' </summary>
    Private ReadOnly GestioneFornitori As Configurazioni.Fornitori

    ''' <summary>
    ''' Backing table of the grid. AggiornaGrid replaces it with a new instance on every reload, so
    ''' code that holds the old reference stops seeing the bound rows.
    ''' </summary>
    Private dtPagamentiGrid As New DataTable
    ''' <summary>
    ''' Declared WithEvents so the BeforeColUpdate and ButtonClick handlers below can track edits,
    ''' lookups and deletions.
    ''' </summary>
    Private WithEvents gridPagamenti As MyDataGrid
    Private ReadOnly gridPagamenti_colData As MyDataGridTextColumn
    Private ReadOnly gridPagamenti_colDataFattura As MyDataGridTextColumn
    Private ReadOnly gridPagamenti_colDataPagamento As MyDataGridTextColumn
    Private ReadOnly gridPagamenti_colFatturaID As MyDataGridNumericColumn
    Private ReadOnly gridPagamenti_colNumeroFattura As MyDataGridTextColumn
    Private ReadOnly gridPagamenti_colFornitoreID As MyDataGridNumericColumn
    Private ReadOnly gridPagamenti_colImporto As MyDataGridNumericColumn
    Private ReadOnly gridPagamenti_colTotaleFattura As MyDataGridNumericColumn
    Private ReadOnly gridPagamenti_colAmministratore As MyDataGridTextColumn

    Private ReadOnly gridPagamenti_colFornitoreRagioneSociale As MyDataGridTextColumn
    Private ReadOnly gridPagamenti_colFatturaSearch As MyDataGridTextColumn
    ''' <summary>
    ''' Button-only column with no DataField: clicking it marks the current row for deletion through
    ''' DeleteRowPagamenti.
    ''' </summary>
    Private ReadOnly gridPagamenti_colDeleteRow As MyDataGridTextColumn

    Private ReadOnly gridPagamenti_colPagato As MyDataGridCheckBoxColumn
    ''' <summary>
    ''' Hidden flag bound to the Elimina column: rows set to True drop out of the displayed view but
    ''' are still sent to the save.
    ''' </summary>
    Private ReadOnly gridPagamenti_colElimina As MyDataGridCheckBoxColumn
    Private ReadOnly gridPagamenti_colNote As MyDataGridTextColumn

    Private WithEvents tlbStandard As MyToolBar
    Private ReadOnly tlbBtnHelp As MyToolBarButton
    Private ReadOnly tlbBtnSalva As MyToolBarButton
    Private ReadOnly tlbBtnAbbandona As MyToolBarButton
    Private ReadOnly tlbBtnExcel As MyToolBarButton

    Private WithEvents btnVisualizza As MyButton
    Private WithEvents btnAnnulla As MyButton

    Private WithEvents btnPagamentoNew As MyButton
    ''' <summary>
    ''' Unsaved-changes flag, set by cell edits and row deletions. It is cleared by a display, a
    ''' save or an abandon, and checked before reloading or closing.
    ''' </summary>
    Private bModifica As Boolean

    ''' <summary>
    ''' The fields are ReadOnly, so the language only lets them be assigned here. Every control is
    ''' therefore created before InitializeComponent and before Form_Load configures it.
    ''' </summary>
    Public Sub New()
        'GESTIONE PAGAMENTI

        'GESTIONE PAGAMENTI
        panelLimiti = New MyPanel
        panelLimiti_lblMeseDal = New MyLabel
        panelLimiti_lblAnnoDa = New MyLabel
        panelLimiti_lblMeseAl = New MyLabel
        panelLimiti_lblAnnoA = New MyLabel
        panelLimiti_cmbMeseDal = New MyComboBox
        panelLimiti_cmbMeseAl = New MyComboBox
        panelLimiti_txtAnnoDa = New MyNumericBox
        panelLimiti_txtAnnoA = New MyNumericBox
        panelLimiti_lblPagati = New MyLabel
        panelLimiti_chkPagati = New MyCheckBox
        panelLimiti_lblFornitore = New MyLabel
        panelLimiti_lblRiferimento = New MyLabel
        panelLimiti_cmbFornitore = New MyComboBox
        panelLimiti_cmbRiferimento = New MyComboBox

        panelRaggruppamenti = New MyPanel
        lblRaggruppamenti = New MyLabel
        tvwRaggruppamenti = New MyTreeViewCheck

        GestionePagamenti = New PagamentiFornitori
        GestioneFatture = New FattureFornitori
        GestioneFornitori = New Configurazioni.Fornitori

        gridPagamenti = New MyDataGrid
        gridPagamenti_colData = New MyDataGridTextColumn
        gridPagamenti_colDataFattura = New MyDataGridTextColumn
        gridPagamenti_colDataPagamento = New MyDataGridTextColumn
        gridPagamenti_colFatturaID = New MyDataGridNumericColumn
        gridPagamenti_colNumeroFattura = New MyDataGridTextColumn
        gridPagamenti_colFornitoreID = New MyDataGridNumericColumn
        gridPagamenti_colImporto = New MyDataGridNumericColumn
        gridPagamenti_colTotaleFattura = New MyDataGridNumericColumn
        gridPagamenti_colAmministratore = New MyDataGridTextColumn
        gridPagamenti_colFornitoreRagioneSociale = New MyDataGridTextColumn
        gridPagamenti_colFatturaSearch = New MyDataGridTextColumn
        gridPagamenti_colDeleteRow = New MyDataGridTextColumn
        gridPagamenti_colPagato = New MyDataGridCheckBoxColumn
        gridPagamenti_colElimina = New MyDataGridCheckBoxColumn
        gridPagamenti_colNote = New MyDataGridTextColumn

        tlbStandard = New MyToolBar
        tlbBtnHelp = New MyToolBarButton
        tlbBtnSalva = New MyToolBarButton
        tlbBtnAbbandona = New MyToolBarButton
        tlbBtnExcel = New MyToolBarButton

        btnVisualizza = New MyButton
        btnAnnulla = New MyButton
        btnPagamentoNew = New MyButton

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds the whole form in code: toolbar, filter panel, grouping tree, grid and buttons, then
    ''' the layout. It stays hidden until the layout is complete.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            ' The title is description 1063, followed in parentheses by the localized version
            ' label and the application version.
            Text = .DescrizioniInLingua(1063) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        ' The helpers receive the same configuration before anything below asks them for data,
        ' such as the supplier combo lists.
        GestionePagamenti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneFatture.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneFornitori.ConfigurazioniSoftware = ConfigurazioniSoftware

        'Toolbar
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .Buttons.Add(tlbBtnSalva)
            .Buttons.Add(tlbBtnAbbandona)
            .Buttons.Add(tlbBtnExcel)
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                ' Tags are the keys that tlbStandard_ButtonClick switches on, so a tag changed
                ' here must also change there.
                .Tag = "HELP"
            End With
            With tlbBtnSalva
                .ImageKey = "SALVA"
                .IndiceDescrizione = 42
                .Tag = "SALVA"
            End With
            With tlbBtnAbbandona
                .ImageKey = "ABBANDONA"
                .IndiceDescrizione = 43
                .Tag = "ABBANDONA"
            End With
            With tlbBtnExcel
                .ImageKey = "EXCEL"
                .IndiceDescrizione = 847
                .Tag = "EXCEL"
            End With
        End With
        Me.Controls.Add(tlbStandard)

        'Gestione Pagamenti
        With panelLimiti
            ' The panel and its controls are positioned by row and column numbers. Exact pixel
            ' placement is done afterwards in ConfiguraOggetti.
            .PosizioneRiga = 1
        End With
        Me.Controls.Add(panelLimiti)
        'Mese Dal
        With panelLimiti_lblMeseDal
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 808
        End With
        panelLimiti.Controls.Add(panelLimiti_lblMeseDal)
        With panelLimiti_cmbMeseDal
            .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga
            .PosizioneColonna = 2
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        panelLimiti.Controls.Add(panelLimiti_cmbMeseDal)
        With panelLimiti_cmbMeseDal
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .DataSource = ConfigurazioniSoftware.GlobalMesi
            ' The start month defaults to the combo item with ID 1.
            .SelectedValue = 1
        End With
        'Anno Da
        With panelLimiti_lblAnnoDa
            .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga
            .PosizioneColonna = 3
            .IndiceDescrizione = 810
        End With
        panelLimiti.Controls.Add(panelLimiti_lblAnnoDa)
        With panelLimiti_txtAnnoDa
            .PosizioneRiga = panelLimiti_lblAnnoDa.PosizioneRiga
            .PosizioneColonna = 4
            .Definisci_Limiti(9999, 2000, 0)
            ' The start year defaults to the current year, so the default range starts at month 1
            ' of this year.
            .Text = Now.Date.Year.ToString
        End With
        panelLimiti.Controls.Add(panelLimiti_txtAnnoDa)
        'Mese A
        Dim DataA As DateTime = DateAdd(DateInterval.Month, 3, Now.Date)
        With panelLimiti_lblMeseAl
            .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga
            .PosizioneColonna = 5
            .IndiceDescrizione = 809
        End With
        panelLimiti.Controls.Add(panelLimiti_lblMeseAl)
        With panelLimiti_cmbMeseAl
            .PosizioneRiga = panelLimiti_lblMeseAl.PosizioneRiga
            .PosizioneColonna = 6
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        panelLimiti.Controls.Add(panelLimiti_cmbMeseAl)
        With panelLimiti_cmbMeseAl
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            ' The end month uses a different list from the start month. AggiornaGrid compares the
            ' two by SelectedIndex, so their item orders must agree.
            .DataSource = ConfigurazioniSoftware.GlobalMesi2
            .SelectedValue = DataA.Month
        End With
        'Anno A
        With panelLimiti_lblAnnoA
            .PosizioneRiga = panelLimiti_lblMeseAl.PosizioneRiga
            .PosizioneColonna = 7
            .IndiceDescrizione = 810
        End With
        panelLimiti.Controls.Add(panelLimiti_lblAnnoA)
        With panelLimiti_txtAnnoA
            .PosizioneRiga = panelLimiti_lblAnnoA.PosizioneRiga
            .PosizioneColonna = 8
            .Definisci_Limiti(9999, 2000, 0)
            .Text = DataA.Year.ToString
        End With
        panelLimiti.Controls.Add(panelLimiti_txtAnnoA)
        'Fornitore
        With panelLimiti_lblFornitore
            .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga + 1
            .IndiceDescrizione = 1064
        End With
        panelLimiti.Controls.Add(panelLimiti_lblFornitore)
        With panelLimiti_cmbFornitore
            .PosizioneRiga = panelLimiti_lblFornitore.PosizioneRiga
            .DropDownStyle = ComboBoxStyle.DropDownList
            .ValueMember = "Codice"
            .DisplayMember = "RagioneSociale"
            ' Value is the supplier code. AggiornaGrid treats a selected value of -1 as "all
            ' suppliers" and otherwise keeps only payments of that supplier.
            .DataSource = GestioneFornitori.Load("RagioneSociale", True, True)
        End With
        panelLimiti.Controls.Add(panelLimiti_cmbFornitore)
        'Riferimento
        With panelLimiti_lblRiferimento
            .PosizioneRiga = panelLimiti_lblFornitore.PosizioneRiga + 1
            .IndiceDescrizione = 957
        End With
        panelLimiti.Controls.Add(panelLimiti_lblRiferimento)
        With panelLimiti_cmbRiferimento
            .PosizioneRiga = panelLimiti_lblRiferimento.PosizioneRiga
            .DropDownStyle = ComboBoxStyle.DropDownList
            .ValueMember = "Riferimento"
            .DisplayMember = "Riferimento"
            ' AggiornaGrid treats index 0 as "no reference filter". Any other choice is matched by
            ' text against the supplier's Riferimento.
            .DataSource = GestioneFornitori.GetRiferimenti(True)
        End With
        panelLimiti.Controls.Add(panelLimiti_cmbRiferimento)
        'Solo pagati
        With panelLimiti_lblPagati
            .IndiceDescrizione = 1065
            .PosizioneRiga = panelLimiti_lblRiferimento.PosizioneRiga + 1
        End With
        panelLimiti.Controls.Add(panelLimiti_lblPagati)
        With panelLimiti_chkPagati
            .PosizioneRiga = panelLimiti_lblPagati.PosizioneRiga
            ' The checked state goes as the last argument to GestionePagamenti.Load, so the grid
            ' starts with that option on.
            .Checked = True
        End With
        panelLimiti.Controls.Add(panelLimiti_chkPagati)

        ' The grouping panel shares the filter panel's row. ConfiguraOggetti then places it just
        ' to the right.
        panelRaggruppamenti.PosizioneRiga = panelLimiti.PosizioneRiga
        Me.Controls.Add(panelRaggruppamenti)
        With lblRaggruppamenti
            .IndiceDescrizione = 1018
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelRaggruppamenti.Controls.Add(lblRaggruppamenti)
        With tvwRaggruppamenti
            .PosizioneRiga = lblRaggruppamenti.PosizioneRiga + 1
            .PosizioneColonna = 1
            .ImageList = ConfigurazioniSoftware.imlCheck
        End With
        panelRaggruppamenti.Controls.Add(tvwRaggruppamenti)
        Dim NodoFornitore As New MyTreeViewNodeCheck
        With NodoFornitore
            ' The node's Tag is the grid column it groups by. btnVisualizza_Click casts the Tag
            ' back to MyDataGridTextColumn, so only text columns can be tagged here.
            .Tag = gridPagamenti_colFornitoreRagioneSociale
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(1066)
        End With
        tvwRaggruppamenti.Nodes.Add(NodoFornitore)
        Dim NodoDocumento As New MyTreeViewNodeCheck
        With NodoDocumento
            .Tag = gridPagamenti_colNumeroFattura
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(813)
        End With
        tvwRaggruppamenti.Nodes.Add(NodoDocumento)

        'Definizione e configurazione grid
        DefinizioneGrid()

        'Pulsante di visualizzazione
        With btnVisualizza
            .IndiceDescrizione = 811
            .PosizioneRiga = panelLimiti.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnVisualizza)

        'Pulsante di inserimento pagamenti
        With btnPagamentoNew
            ' Placeholder text: ConfiguraOggetti replaces it with description 1035 and gives the
            ' button the same width as btnVisualizza.
            .Text = "ABC"
            .PosizioneRiga = btnVisualizza.PosizioneRiga
        End With
        Me.Controls.Add(btnPagamentoNew)

        btnAnnulla.IndiceDescrizione = 6
        Me.Controls.Add(btnAnnulla)

        ConfiguraOggetti()

        Me.Visible = True
    End Sub

    Private Sub Form_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter is turned into Tab so that pressing Enter moves focus to the next control instead
        ' of acting on the current one.
        If e.KeyChar = Chr(Keys.Enter) Then
            SendKeys.Send(vbTab)
        End If
    End Sub

    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' The shortcut keys come from the shared constants. They lead to the same actions as the
        ' matching toolbar buttons, and ConfiguraOggetti shows the key names in the tooltips.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Gestione Pagamenti Fornitori")
            Else
                ConfigurazioniSoftware.Help_Avvia("Payment Management")
            End If
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Salva Then
            FunzioniToolbar("SALVA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Abbandona Then
            FunzioniToolbar("ABBANDONA")
        End If
    End Sub

    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' With unsaved edits, answering No cancels the close and keeps the form open. Answering
        ' Yes closes without saving anything.
        If bModifica Then
            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine &
             ConfigurazioniSoftware.DescrizioniInLingua(113),
             ConfigurazioniSoftware.DescrizioniInLingua(114),
             MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' The form is disposed as soon as it closes, so it cannot be shown again afterwards.
        Me.Dispose()
    End Sub

    'CONFIGURAZIONE DEGLI OGGETTI
    Private Sub ConfiguraOggetti()
        ' The positions below are computed from the controls' current Left and Width values, so
        ' they come after the standard configuration of the form's objects.
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        'Configura Oggetti Toolbar
        With tlbBtnHelp
            ' The shortcut key name is appended to the tooltip each time this runs, so running it
            ' a second time would append it twice.
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With
        With tlbBtnSalva
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Salva.ToString & ")"
        End With
        With tlbBtnAbbandona
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Abbandona.ToString & ")"
        End With

        'Configura Oggetti Gestione Pagamenti
        panelLimiti_lblFornitore.Left = panelLimiti_lblMeseDal.Left
        ' The combo starts 20 scaled units to the right of its label. The
        ' Width_FattoreMoltiplicativo factors scale every gap to the screen.
        panelLimiti_cmbFornitore.Left = panelLimiti_lblFornitore.Left + panelLimiti_lblFornitore.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        panelLimiti_lblRiferimento.Left = panelLimiti_lblFornitore.Left
        panelLimiti_cmbRiferimento.Left = panelLimiti_lblRiferimento.Left + panelLimiti_lblRiferimento.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' Both lower combos stretch to end where the end-year box ends, so the filter panel has an
        ' even right edge.
        panelLimiti_cmbFornitore.Width = panelLimiti_txtAnnoA.Left + panelLimiti_txtAnnoA.Width - panelLimiti_cmbFornitore.Left
        panelLimiti_cmbRiferimento.Width = panelLimiti_txtAnnoA.Left + panelLimiti_txtAnnoA.Width - panelLimiti_cmbRiferimento.Left

        ' The checkbox and its label are centred as a pair inside the panel. For example, a
        ' 600-wide panel, a 20-wide checkbox, a 100-wide label and a 10-unit gap give checkbox
        ' Left 235 and label Left 265.
        panelLimiti_chkPagati.Left = (panelLimiti.Width - panelLimiti_chkPagati.Width - panelLimiti_lblPagati.Width - 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo) / 2
        panelLimiti_lblPagati.Left = panelLimiti_chkPagati.Left + panelLimiti_chkPagati.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo


        'Posizionamento pulsanti
        btnVisualizza.Width = MyObjDefinition.WidthStd.Button * 3
        btnPagamentoNew.Text = ConfigurazioniSoftware.DescrizioniInLingua(1035)
        btnPagamentoNew.Width = btnVisualizza.Width

        'Configuro gridP
        gridPagamenti.Visible = False
        ' The layout runs top to bottom: buttons, then grid, then the close button, then the form
        ' height, so each line depends on the one before it.
        gridPagamenti.Top = btnVisualizza.Top + btnVisualizza.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        btnAnnulla.Top = gridPagamenti.Top + gridPagamenti.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' The close button's right edge lines up with the grid's right edge. The form width is
        ' then derived from it.
        btnAnnulla.Left = gridPagamenti.Left + gridPagamenti.Width - btnAnnulla.Width

        'Configurazione del Form
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        panelLimiti.Left = gridPagamenti.Left
        panelRaggruppamenti.Left = panelLimiti.Left + panelLimiti.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' The display button is centred under the filter panel, and the new-payment button sits 10
        ' scaled units to its right.
        btnVisualizza.Left = panelLimiti.Left + CInt((panelLimiti.Width - btnVisualizza.Width) / 2)
        btnPagamentoNew.Left = btnVisualizza.Left + btnVisualizza.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        'Configuro Toolbar Principale
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        CenterToScreen()
    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub

    'GESTIONE PAGAMENTI
    'GESTIONE PAGAMENTI
    'GESTIONE PAGAMENTI

    Private Sub DefinizioneGrid()
        ' FatturaID, Amministratore, FornitoreID and Elimina are bound but hidden. They carry keys
        ' and flags that SALVA reads back from each row.
        With gridPagamenti_colFatturaID
            .DataField = "FatturaID"
            .Visibile = False
        End With
        With gridPagamenti_colDataFattura
            .IndiceDescrizione = 812
            .DataField = "DataFattura"
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            ' Invoice fields are locked. They change only through the search button, which fills
            ' them from the chosen invoice.
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.06
        End With
        With gridPagamenti_colNumeroFattura
            .IndiceDescrizione = 813
            .DataField = "NumeroFattura"
            .Allineamento = MyDataGridTextColumn.valAllineamento.SX
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.09
        End With

        Dim ItemDefaultFalse As New ValueItem
        Dim ItemValueTrue As New ValueItem
        Dim ItemValueFalse As New ValueItem
        ' Pagato is shown as images: "True" maps to the ON image and "False" to the OFF image. The
        ' first item uses the enum name text "Null" with no display value.
        ItemDefaultFalse.Value = VariantType.Null.ToString
        ItemDefaultFalse.DisplayValue = Nothing
        ItemValueTrue.Value = True.ToString
        ItemValueTrue.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("ON")
        ItemValueFalse.Value = False.ToString
        ItemValueFalse.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("OFF")

        With gridPagamenti_colAmministratore
            .IndiceDescrizione = 1019
            .DataField = "Amministratore"
            .Visibile = False
        End With
        With gridPagamenti_colFornitoreID
            .DataField = "FornitoreID"
            .Visibile = False
        End With
        With gridPagamenti_colFornitoreRagioneSociale
            .IndiceDescrizione = 1066
            .DataField = "Fornitore"
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        With gridPagamenti_colTotaleFattura
            .IndiceDescrizione = 827
            .DataField = "TotaleFattura"
            .Allineamento = MyDataGridTextColumn.valAllineamento.DX
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.08
        End With
        ' Button column with no DataField: clicking it opens the invoice search through
        ' gridPagamenti_ButtonClick.
        With gridPagamenti_colFatturaSearch
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .ButtonStyle = True
            .Locked = True
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        With gridPagamenti_colData
            .IndiceDescrizione = 804
            .DataField = "Data"
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .Width = My.Computer.Screen.Bounds.Width * 0.06
        End With
        With gridPagamenti_colImporto
            .IndiceDescrizione = 805
            .DataField = "Importo"
            ' The amount is limited to 999999, with the configured VAT rounding decimals.
            .Definisci_Limiti(999999, 0, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            .Width = My.Computer.Screen.Bounds.Width * 0.06
        End With
        With gridPagamenti_colPagato
            .IndiceDescrizione = 806
            .DataField = "Pagato"
            .Width = My.Computer.Screen.Bounds.Width * 0.05
            .ValueItems.Values.Add(ItemDefaultFalse)
            .ValueItems.Values.Add(ItemValueTrue)
            .ValueItems.Values.Add(ItemValueFalse)
        End With
        With gridPagamenti_colDataPagamento
            .IndiceDescrizione = 1016
            .DataField = "DataPagamento"
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .Width = My.Computer.Screen.Bounds.Width * 0.06
        End With
        With gridPagamenti_colNote
            .IndiceDescrizione = 1083
            .DataField = "Note"
            .Width = My.Computer.Screen.Bounds.Width * 0.1
        End With
        With gridPagamenti_colDeleteRow
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .ButtonStyle = True
            .Locked = True
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        With gridPagamenti_colElimina
            .DataField = "Elimina"
            .Visibile = False
        End With

        With gridPagamenti
            .PosizioneColonna = 1
            .MaxRow = 22
            ' Users cannot add or delete rows directly in the grid. New rows come only from
            ' btnPagamentoNew_Click, and deletions only from marking Elimina.
            .AllowDelete = False
            .AllowAddNew = False
            .Columns.Add(gridPagamenti_colFatturaID)
            .Columns.Add(gridPagamenti_colDataFattura)
            .Columns.Add(gridPagamenti_colNumeroFattura)
            .Columns.Add(gridPagamenti_colAmministratore)
            .Columns.Add(gridPagamenti_colFornitoreID)
            .Columns.Add(gridPagamenti_colFornitoreRagioneSociale)
            .Columns.Add(gridPagamenti_colTotaleFattura)
            .Columns.Add(gridPagamenti_colFatturaSearch)
            .Columns.Add(gridPagamenti_colData)
            .Columns.Add(gridPagamenti_colImporto)
            .Columns.Add(gridPagamenti_colPagato)
            .Columns.Add(gridPagamenti_colDataPagamento)
            .Columns.Add(gridPagamenti_colNote)
            .Columns.Add(gridPagamenti_colDeleteRow)
            .Columns.Add(gridPagamenti_colElimina)
            ' ButtonAlways shows the search and delete buttons on every row, not only on the
            ' current cell.
            .Splits(0).DisplayColumns(gridPagamenti_colFatturaSearch).ButtonAlways = True
            .Splits(0).DisplayColumns(gridPagamenti_colFatturaSearch).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("TROVA")
            .Splits(0).DisplayColumns(gridPagamenti_colDeleteRow).ButtonAlways = True
            .Splits(0).DisplayColumns(gridPagamenti_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")

        End With
        Me.Controls.Add(gridPagamenti)
    End Sub

    ''' <summary>
    ''' Runs before a cell edit is committed. When the row has no invoice number yet, it warns and
    ''' returns without marking the form as modified; otherwise the edit sets bModifica.
    ''' </summary>
    Private Sub gridPagamenti_BeforeColUpdate(sender As Object, e As BeforeColUpdateEventArgs) Handles gridPagamenti.BeforeColUpdate
        If gridPagamenti_colNumeroFattura.Value Is DBNull.Value Then
            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(205),
                    ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione),
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        bModifica = True
    End Sub

    ''' <summary>
    ''' Handles the three button-style columns: delete, invoice search and the paid flag.
    ''' </summary>
    Private Sub gridPagamenti_ButtonClick(sender As Object, e As ColEventArgs) Handles gridPagamenti.ButtonClick

        If e.Column.DataColumn Is gridPagamenti_colDeleteRow Then
            DeleteRowPagamenti()

        ElseIf e.Column.DataColumn Is gridPagamenti_colFatturaSearch Then

            Dim Ricerca As New ParametriRicercaFornitore

            ' The form is hidden while the modal search dialog is open and shown again after the
            ' dialog is disposed.
            Me.Visible = False

            With Ricerca
                .ConfigurazioniSoftware = ConfigurazioniSoftware
                .ShowDialog()

                ' The current row is filled only when the dialog reports a selection and the
                ' chosen invoice has a number. The supplier name is looked up from the code just
                ' stored, and Pagato is reset to False.
                If .bSeleziona Then
                    With .rigaFattura
                        If .Item("Numero") IsNot DBNull.Value Then
                            gridPagamenti_colFatturaID.Value = CType(.Item("ID"), Integer)
                            gridPagamenti_colDataFattura.Value = CType(.Item("Data"), Date)
                            gridPagamenti_colNumeroFattura.Value = .Item("Numero").ToString
                            gridPagamenti_colFornitoreID.Value = CType(.Item("FornitoreID"), Integer)

                            gridPagamenti_colFornitoreRagioneSociale.Value = GestioneFornitori.GetFornitore_ByCodice(DirectCast(gridPagamenti_colFornitoreID.Value, Integer)).RagioneSociale

                            gridPagamenti_colTotaleFattura.Value = CType(.Item("Importo"), Double)
                            gridPagamenti_colPagato.Value = False
                        End If
                    End With
                End If

                .Dispose()
            End With

            Me.Visible = True

        ElseIf e.Column.DataColumn Is gridPagamenti_colPagato Then
            ' A click on the paid cell stamps today's date as the payment date.
            gridPagamenti_colDataPagamento.Value = Now.Date

        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation and then marks the current row with Elimina = True. The view's "NOT
    ''' Elimina" filter hides the row, but it stays in dtPagamentiGrid so SALVA can send the
    ''' deletion. On an empty grid nothing happens.
    ''' </summary>
    Private Sub DeleteRowPagamenti()
        If gridPagamenti.RowCount > 0 Then
            ' The previous marquee style is saved so it can be restored after the row is
            ' highlighted during the prompt.
            Dim oMarquee As MarqueeEnum = gridPagamenti.MarqueeStyle

            gridPagamenti.MarqueeStyle = MarqueeEnum.HighlightRow

            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.EliminaRigaGrid), String.Empty,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                gridPagamenti_colElimina.Value = True
            End If

            gridPagamenti.MarqueeStyle = oMarquee

            ' UpdateData commits the flag to the bound row. bModifica is then set whether the
            ' answer was Yes or No.
            gridPagamenti.UpdateData()

            bModifica = True
        End If
    End Sub

    Private Sub btnPagamentoNew_Click(sender As Object, e As EventArgs) Handles btnPagamentoNew.Click
        ' Rows can be added only after a display has built and bound dtPagamentiGrid.
        If gridPagamenti.Visible Then
            Dim nRow As DataRow = dtPagamentiGrid.Rows.Add
            ' Elimina must be False and not DBNull, or the "NOT Elimina" view filter would hide
            ' the new row. The row keeps a DBNull ID, which SALVA treats as a new payment.
            nRow.Item("Pagato") = False
            nRow.Item("Elimina") = False
            gridPagamenti.UpdateData()
            ' AcceptChanges marks the empty row as unchanged, and bModifica is not set, so an
            ' empty new row alone does not trigger the discard prompt.
            dtPagamentiGrid.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' Reloads the grid from the filters and reapplies grouping. With unsaved edits, answering No
    ''' keeps the current rows untouched.
    ''' </summary>
    Private Sub btnVisualizza_Click(sender As Object, e As EventArgs) Handles btnVisualizza.Click
        If bModifica Then
            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine &
             ConfigurazioniSoftware.DescrizioniInLingua(113),
             ConfigurazioniSoftware.DescrizioniInLingua(114),
             MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
        End If

        ' If AggiornaGrid rejects the date range it returns early, and the grid stays hidden from
        ' this line.
        Me.gridPagamenti.Visible = False

        AggiornaGrid()

        Me.gridPagamenti.DataView = DataViewEnum.GroupBy
        Me.gridPagamenti.GroupByAreaVisible = False

        ' Count is read once, so removing index 0 that many times empties the grouped-column list
        ' before the checked nodes are added again.
        For i = 1 To Me.gridPagamenti.GroupedColumns.Count
            Me.gridPagamenti.GroupedColumns.RemoveAt(0)
        Next

        ' A node counts as checked when its ImageKey is "ON". Grouping follows the node order,
        ' supplier first and then invoice number.
        For Each Nodo As MyTreeViewNodeCheck In tvwRaggruppamenti.Nodes
            If Nodo.ImageKey = "ON" Then
                Dim Colonna As MyDataGridTextColumn = Nodo.Tag
                gridPagamenti.GroupedColumns.Add(Colonna)
                Colonna.GroupInfo.Position = GroupPositionEnum.HeaderAndFooter
                ' Each group shows a header and a footer with the same text. The Sum aggregate
                ' below totals Importo per group.
                Colonna.GroupInfo.FooterText = Colonna.GroupInfo.HeaderText
            End If
        Next

        gridPagamenti_colImporto.Aggregate = AggregateEnum.Sum

        bModifica = False
    End Sub

    ''' <summary>
    ''' Validates the range, rebuilds dtPagamentiGrid from the payments in that range, joins each
    ''' one to its supplier and invoice, applies the supplier and reference filters and binds a
    ''' sorted view to the grid.
    ''' </summary>
    Private Sub AggiornaGrid()
        Dim AnnoDa As Integer
        Dim AnnoA As Integer
        ' Months are compared by combo position, so both month lists must be in calendar order.
        ' For example, from month 3 to month 1 of the same year is rejected, while month 12 of one
        ' year to month 1 of the next is accepted. An empty year box gets the same warning.
        If Not Integer.TryParse(panelLimiti_txtAnnoDa.Text, AnnoDa) OrElse Not Integer.TryParse(panelLimiti_txtAnnoA.Text, AnnoA) OrElse (panelLimiti_cmbMeseDal.SelectedIndex > panelLimiti_cmbMeseAl.SelectedIndex AndAlso AnnoDa = AnnoA) OrElse AnnoDa > AnnoA Then
            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(200),
                          ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione),
                          MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        gridPagamenti.Visible = False

        ' The old table is emptied and replaced with a fresh instance that has the column set
        ' below. Every reload therefore starts without edits, deletion marks or added rows.
        dtPagamentiGrid.Rows.Clear()
        dtPagamentiGrid.Columns.Clear()
        dtPagamentiGrid = New DataTable

        With dtPagamentiGrid.Columns
            .Add("ID", GetType(Integer))
            ' Data_Old keeps the due date as it was loaded. SALVA sends it as DataScadenzaOld for
            ' existing rows, so the stored payment can still be found after the date has been
            ' edited.
            .Add("Data_Old", GetType(Date))
            .Add("FatturaID", GetType(Integer))
            .Add("DataFattura", GetType(Date))
            .Add("NumeroFattura", GetType(String))
            .Add("Amministratore", GetType(String))
            .Add("FornitoreID", GetType(Integer))
            .Add("Fornitore", GetType(String))
            .Add("TotaleFattura", GetType(Double))
            .Add("Data", GetType(Date))
            .Add("Importo", GetType(Double))
            .Add("Pagato", GetType(Boolean))
            .Add("DataPagamento", GetType(Date))
            .Add("Note", GetType(String))
            .Add("Elimina", GetType(Boolean))
        End With

        Dim dtPag As List(Of PagamentoFornitoreClass)
        ' Invoice lists are cached per supplier code, so GetFattureForFornitore runs once per
        ' distinct supplier. Suppliers later dropped by the filters are still loaded into the
        ' cache.
        Dim dictionaryFat As New Dictionary(Of Integer, List(Of FatturaFornitoreClass))

        dtPag = GestionePagamenti.Load(DirectCast(panelLimiti_cmbMeseDal.SelectedValue, Integer), AnnoDa, DirectCast(panelLimiti_cmbMeseAl.SelectedValue, Integer), AnnoA, panelLimiti_chkPagati.Checked)

        For Each Pagamento As PagamentoFornitoreClass In dtPag
            Dim Fornitore As FornitoreClass = GestioneFornitori.GetFornitore_ByCodice(Pagamento.FornitoreID)

            If Not dictionaryFat.ContainsKey(Pagamento.FornitoreID) Then
                dictionaryFat.Add(Pagamento.FornitoreID, GestioneFatture.GetFattureForFornitore(Pagamento.FornitoreID, Nothing))
            End If

            If DirectCast(panelLimiti_cmbFornitore.SelectedValue, Integer) = -1 OrElse DirectCast(panelLimiti_cmbFornitore.SelectedValue, Integer) = Pagamento.FornitoreID Then
                If panelLimiti_cmbRiferimento.SelectedIndex = 0 OrElse panelLimiti_cmbRiferimento.Text = Fornitore.Riferimento Then
                    Dim nRow As DataRow = dtPagamentiGrid.Rows.Add

                    Dim Fattura As New FatturaFornitoreClass
                    Dim Fatt As FatturaFornitoreClass
                    ' The invoice is found by ID in the supplier's list. If none matches, Fattura
                    ' stays a new empty FatturaFornitoreClass and its default values fill the
                    ' invoice columns.
                    For Each Fatt In dictionaryFat.Item(Pagamento.FornitoreID)
                        If Fatt.ID = Pagamento.FatturaID Then
                            Fattura = Fatt
                            Exit For
                        End If
                    Next

                    With nRow
                        .Item("ID") = Pagamento.ID
                        .Item("Data_Old") = Pagamento.DataScadenza
                        .Item("FatturaID") = Pagamento.FatturaID
                        .Item("DataFattura") = Fattura.DataFattura
                        .Item("NumeroFattura") = Fattura.NumeroFattura
                        ' The hidden Amministratore column holds the supplier's reference. The
                        ' supplier ID and name come from the invoice's IDFornitore, not from the
                        ' payment's FornitoreID.
                        .Item("Amministratore") = Fornitore.Riferimento
                        .Item("FornitoreID") = Fattura.IDFornitore
                        .Item("Fornitore") = GestioneFornitori.GetFornitore_ByCodice(Fattura.IDFornitore).RagioneSociale
                        .Item("Data") = Pagamento.DataScadenza
                        ' Credit notes are shown with negative totals and amounts. For example, a
                        ' credit-note total of 150 becomes -150, and a value that is already -150
                        ' is left unchanged.
                        If Fattura.IsNotaCredito AndAlso Fattura.TotaleFattura > 0 Then
                            .Item("TotaleFattura") = -Fattura.TotaleFattura
                        Else
                            .Item("TotaleFattura") = Fattura.TotaleFattura
                        End If
                        If Fattura.IsNotaCredito AndAlso Pagamento.Importo > 0 Then
                            .Item("Importo") = -Pagamento.Importo
                        Else
                            .Item("Importo") = Pagamento.Importo
                        End If
                        .Item("Pagato") = Pagamento.Pagato
                        ' The payment date is filled only for paid payments with a non-default
                        ' date; otherwise the cell stays DBNull.
                        If Pagamento.Pagato AndAlso Pagamento.DataPagamento <> Nothing Then
                            .Item("DataPagamento") = Pagamento.DataPagamento
                        End If
                        .Item("Note") = Pagamento.Note
                        .Item("Elimina") = False
                    End With
                End If
            End If
        Next

        ' The view hides rows marked for deletion and sorts by invoice date, then invoice number,
        ' then due date.
        Dim dv As New DataView(dtPagamentiGrid, "NOT Elimina", "DataFattura, NumeroFattura, Data", DataViewRowState.CurrentRows)

        ' The third argument tells the grid to keep the columns defined in DefinizioneGrid instead
        ' of generating new ones from the view.
        gridPagamenti.SetDataBinding(dv, String.Empty, True)

        gridPagamenti.Visible = True

        Me.Cursor = Cursors.Default

    End Sub

    '
    'GESTIONE TOOLBAR
    '
    '
    Private Sub tlbStandard_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs) Handles tlbStandard.ButtonClick
        ' Dispatches on the button tags assigned in Form_Load.
        Select Case e.Button.Tag.ToString
            Case "SALVA"
                FunzioniToolbar("SALVA")
            Case "ABBANDONA"
                FunzioniToolbar("ABBANDONA")
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Gestione Pagamenti Fornitori")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Payment Management")
                End If
            Case "EXCEL"
                ' The export dialog receives the live grid, so it sees the current rows, including
                ' any unsaved edits. This form stays hidden until the dialog closes.
                Dim frmExportGrid As New Excel.ExportGrid
                Me.Visible = False
                With frmExportGrid
                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .GridToExport = gridPagamenti
                    .ShowDialog()
                    .Dispose()
                End With
                Me.Visible = True
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' SALVA turns the grid rows into payment objects, adds each payment's year-month key to its
    ''' invoice, saves payments and then invoices, and reloads. ABBANDONA reloads without saving,
    ''' which discards every change.
    ''' </summary>
    Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)
        Select Case CodiceFunzione
            Case "SALVA"
                Me.Cursor = Cursors.WaitCursor
                ' UpdateData commits the cell being edited into its row before the table is read.
                gridPagamenti.UpdateData()
                dtPagamentiGrid.AcceptChanges()

                ' This view has no filter, unlike the displayed one, so rows marked Elimina are
                ' included and their deletion flag is passed on to the save.
                Dim dv As New DataView(dtPagamentiGrid, String.Empty, "Data", DataViewRowState.CurrentRows)

                Dim pagamenti As New List(Of PagamentoFornitoreClass)
                Dim fatture As New Dictionary(Of String, FatturaFornitoreClass)
                Dim dtFatt As List(Of FatturaFornitoreClass)
                Dim gestPag As PagamentiFornitori = GestionePagamenti
                For Each row As DataRowView In dv
                    ' Rows without a due date or invoice number are skipped, such as a new row
                    ' whose invoice was never chosen.
                    If row.Item("Data") IsNot DBNull.Value AndAlso row.Item("NumeroFattura") IsNot DBNull.Value Then
                        Dim FornitoreID As Integer = DirectCast(row.Item("FornitoreID"), Integer)
                        Dim FatturaID As Integer = DirectCast(row.Item("FatturaID"), Integer)
                        Dim Data As Date = DirectCast(row.Item("Data"), Date)
                        Dim DataFattura As Date = DirectCast(row.Item("DataFattura"), Date)

                        ' The key is year and month with no leading zero, so month 3 gives a key
                        ' ending in "-3".
                        Dim PagamentoRif As String = Data.Year.ToString.TrimEnd & "-" & Data.Month.ToString.TrimEnd
                        ' Invoices are cached under "supplier-invoice", for example "12-345", so
                        ' each one is fetched once and every payment's key lands on the same
                        ' object.
                        If Not fatture.ContainsKey(FornitoreID.ToString.Trim & "-" & FatturaID.ToString.Trim) Then
                            fatture.Add(FornitoreID.ToString.Trim & "-" & FatturaID.ToString.Trim, GestioneFatture.GetFatturaByID(FornitoreID, FatturaID))
                        End If
                        Dim fattura As FatturaFornitoreClass = fatture.Item(FornitoreID.ToString.Trim & "-" & FatturaID.ToString.Trim)
                        ' A key is added only when it is missing and the row is not marked for
                        ' deletion. No key is ever removed here.
                        If Not fattura.PagamentiRiferimenti.Contains(PagamentoRif) AndAlso Not (row.Item("Elimina") IsNot DBNull.Value AndAlso DirectCast(row.Item("Elimina"), Boolean)) Then
                            fattura.PagamentiRiferimenti.Add(PagamentoRif)
                        End If
                        Dim datrow As New PagamentoFornitoreClass
                        With datrow
                            ' A row with an ID is an existing payment and carries its original due
                            ' date. A row without an ID is a new payment and gets neither value.
                            If row.Item("ID") IsNot DBNull.Value Then
                                .DataScadenzaOld = DirectCast(row.Item("Data_Old"), Date)
                                .ID = DirectCast(row.Item("ID"), Integer)
                            End If

                            .FatturaID = DirectCast(row.Item("FatturaID"), Integer)
                            .FornitoreID = DirectCast(row.Item("FornitoreID"), Integer)
                            .DataScadenza = DirectCast(row.Item("Data"), Date)

                            ' Nullable cells are copied only when they hold a value; otherwise the
                            ' object keeps its default value.
                            If row.Item("Importo") IsNot DBNull.Value Then
                                .Importo = DirectCast(row.Item("Importo"), Double)
                            End If
                            If row.Item("Pagato") IsNot DBNull.Value Then
                                .Pagato = DirectCast(row.Item("Pagato"), Boolean)
                            End If
                            If row.Item("DataPagamento") IsNot DBNull.Value Then
                                .DataPagamento = DirectCast(row.Item("DataPagamento"), Date)
                            End If
                            If row.Item("Note") IsNot DBNull.Value Then
                                .Note = row.Item("Note").ToString
                            End If

                            If row.Item("Elimina") IsNot DBNull.Value Then
                                .Elimina = DirectCast(row.Item("Elimina"), Boolean)
                            End If
                        End With
                        pagamenti.Add(datrow)
                    End If
                Next

                ' Payments are saved before invoices. AggiornaGrid then reloads from storage,
                ' which also clears deletion marks and added rows.
                gestPag.Save(pagamenti)
                gestPag = Nothing

                dtFatt = New List(Of FatturaFornitoreClass)
                For Each Fattura As FatturaFornitoreClass In fatture.Values
                    dtFatt.Add(Fattura)
                Next
                GestioneFatture.Save(dtFatt)

                AggiornaGrid()
                bModifica = False
                Me.Cursor = Cursors.Default

            Case "ABBANDONA"
                Me.Cursor = Cursors.WaitCursor
                ' Abandoning reloads with the current filters and no confirmation. An invalid
                ' range makes AggiornaGrid warn and return, while bModifica is still cleared.
                AggiornaGrid()
                bModifica = False
                Me.Cursor = Cursors.Default
        End Select
    End Sub
End Class
