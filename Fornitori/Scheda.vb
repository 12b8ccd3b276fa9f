' Edits one supplier row of GestioneFornitori.dtArchivio together with the supplier's invoices,
' their payments and its attachments. Form_Load builds every control in code, then does one of
' three things: it opens the search dialog, loads the supplier in CodiceFornitoreSelezionato, or
' shows an empty form. Toolbar buttons and shortcut keys both lead into FunzioniToolbar.
' FunzioniToolbar moves through the hidden cmbMuovi list, reloads or clears the form, and on SALVA
' writes the supplier row, the attachments, the invoices from dtFatture and the payments from
' PagamentiFatture, in that order. The shared state is RowFornitore (the row shown), bModifica
' (unsaved edits, checked before anything that would discard them) and bSalvataggioArchivio (set
' by saves and deletes, which makes the Disposed handler write the archive table).
Imports Configurazioni.MyObjDefinition
Public Class Scheda
    Inherits Configurazioni.MyForm
    ''' <summary>
    ''' Must be assigned before the form loads. Form_Load reads it at once for texts, images and
    ''' screen factors, and hands it to every manager object it uses.
    ''' </summary>
    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
    ''' <summary>
    ''' When True and the archive already has rows, Form_Load opens the search dialog instead of
    ''' showing the form. Cancelling that search closes this form.
    ''' </summary>
    Private _RicercaDaMenu As Boolean = False
    Public Property RicercaDaMenu() As Boolean
        Get
            Return _RicercaDaMenu
        End Get
        Set(ByVal value As Boolean)
            _RicercaDaMenu = value
        End Set
    End Property

#Region "Oggetti Form"
    Private ReadOnly lblCodice As New Configurazioni.MyLabel
    ''' <summary>
    ''' In Visual Basic, a declaration that lists several names with As New creates a separate
    ''' instance for each name, so every label and box declared this way is its own control.
    ''' </summary>
    Private ReadOnly lblRagioneSociale, lblCodiceFiscale, lblPartitaIva As New Configurazioni.MyLabel
    Private ReadOnly lblIndirizzo, lblCap, lblCitta, lblProvincia As New Configurazioni.MyLabel
    Private ReadOnly lblTelefono, lblRiferimento, lblFax, lblMail As New Configurazioni.MyLabel
    Private ReadOnly lblPagamentoDescrizione, lblNote As New Configurazioni.MyLabel
    ''' <summary>
    ''' Holds the supplier code. It is disabled because SALVA fills it from GetFreeNumber. An empty
    ''' Text is the test used throughout for a supplier not saved yet, and it guards every read of
    ''' RowFornitore.
    ''' </summary>
    Private ReadOnly txtCodice As New Configurazioni.MyNumericBox
    Private ReadOnly txtRagioneSociale As New Configurazioni.MyTextBox
    Private ReadOnly txtCodiceFiscale, txtPartitaIva As New Configurazioni.MyTextBox
    Private ReadOnly txtIndirizzo, txtCap, txtCitta, txtProvincia As New Configurazioni.MyTextBox
    Private ReadOnly txtTelefono, txtFax, txtMail As New Configurazioni.MyTextBox
    Private ReadOnly cmbRiferimento As New Configurazioni.MyComboBox
    Private ReadOnly panelIva As New Configurazioni.MyPanel
    ''' <summary>
    ''' Both option buttons are declared WithEvents so that optIva_CheckedChanged can show or hide
    ''' txtIvaAliquota. The toolbar and the plain buttons get their handlers through AddHandler in
    ''' Form_Load instead.
    ''' </summary>
    Private WithEvents optIvaStandard As New Configurazioni.MyRadioButton
    Private WithEvents optIvaPersonalizzata As New Configurazioni.MyRadioButton
    Private ReadOnly txtIvaAliquota As New Configurazioni.MyNumericBox
    Private ReadOnly lblRitenuta As New Configurazioni.MyLabel
    Private ReadOnly chkRitenuta As New Configurazioni.MyCheckBox
    Private ReadOnly txtPagamentoDescrizione As New Configurazioni.MyTextBox
    Private ReadOnly txtNote As New Configurazioni.MyTextBox
    ''' <summary>
    ''' A single instance shared with the Pagamenti.Configura dialog, so templates edited there come
    ''' back from the next Load(True) that refills cmbPagamentoConfigura.
    ''' </summary>
    Private ReadOnly GestionePagamentiConfigura As New Configurazioni.PagamentiConfigura
    Private ReadOnly lblPagamentoConfigura As New Configurazioni.MyLabel
    Private ReadOnly cmbPagamentoConfigura As New Configurazioni.MyComboBox
    Private ReadOnly btnPagamentoConfigura As New Configurazioni.MyButton
    ''' <summary>
    ''' Attachments of the supplier on screen. AggiornaSpunteCheck replaces the list on every load,
    ''' and the Allegati dialog may replace it. It is written to storage only on SALVA, through
    ''' SaveAllegati.
    ''' </summary>
    Private AllegatiList As New List(Of Configurazioni.AllegatoFornitoreClass)

    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbSep1 As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnNuovo, tlbBtnSalva As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnAbbandona, tlbBtnElimina As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnTrova, tlbBtnVideo, tlbBtnStampa, tlbBtnHelp As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnPrimo, tlbBtnPrecedente, tlbBtnSuccessivo, tlbBtnUltimo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnAllegati, tlbBtnOpzioni As New Configurazioni.MyToolBarButton

    Private ReadOnly btnAnnulla As New Configurazioni.MyButton
#End Region

    Private ReadOnly GestioneFornitori As New Configurazioni.Fornitori
    Private ReadOnly GestioneFattureFornitori As New Configurazioni.FattureFornitori
    Private ReadOnly GestionePagamentiFornitori As New Configurazioni.PagamentiFornitori
    ''' <summary>
    ''' The archive row of the supplier on screen. SALVA writes into it for an existing supplier,
    ''' ABBANDONA refills the form from it, and ELIMINA removes it. It is meaningful only while
    ''' txtCodice is not empty.
    ''' </summary>
    Private RowFornitore As DataRow
    ''' <summary>
    ''' A hidden combo bound to GestioneFornitori.Load, with Codice as both display and value. Its
    ''' SelectedIndex serves as the cursor for PRIMO, PRECEDENTE, SUCCESSIVO and ULTIMO, and its
    ''' Text is set to the current code after a save or a search.
    ''' </summary>
    Private ReadOnly cmbMuovi As New ComboBox

    ''' <summary>
    ''' Bound to a DataView over dtFatture that hides rows marked Elimina. Rows are never added or
    ''' deleted through the grid itself, only through GetFattura and the delete button column.
    ''' </summary>
    Private WithEvents gridFatture As New Configurazioni.MyDataGrid
    ''' <summary>
    ''' An in-memory copy of the supplier's invoices that all grid edits go into. Its columns are
    ''' created once, on the first AggiornaGrid call. Deleted invoices stay in the table with
    ''' Elimina set, so SALVA can still hand them to the invoice manager.
    ''' </summary>
    Private ReadOnly dtFatture As New DataTable
    Private ReadOnly btnFatturaNew As New Configurazioni.MyButton
    Private ReadOnly gridFatture_colID As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colData As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridFatture_colNumero As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridFatture_colIsNotaCredito As New Configurazioni.MyDataGridCheckBoxColumn
    Private ReadOnly gridFatture_colDescrizione As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridFatture_colImportoFattura As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colImponibile As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colMateriali As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridFatture_colIva As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colRitenuta As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colIvaAliquota As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colRitenutaAliquota As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colImportoTotale As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colElimina As New Configurazioni.MyDataGridCheckBoxColumn
    Private ReadOnly gridFatture_colOpenRow As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridFatture_colDeleteRow As New Configurazioni.MyDataGridDeleteRowColumn
    ''' <summary>
    ''' When greater than zero and the form is not in search mode, Form_Load selects this code in
    ''' cmbMuovi and loads that supplier.
    ''' </summary>
    Private _CodiceFornitoreSelezionato As Integer = 0
    Public Property CodiceFornitoreSelezionato() As Integer
        Get
            Return _CodiceFornitoreSelezionato
        End Get
        Set(ByVal value As Integer)
            _CodiceFornitoreSelezionato = value
        End Set
    End Property
    ''' <summary>
    ''' Payments per invoice ID, filled only for invoices opened in GetFattura during the current
    ''' load. AggiornaGrid clears it. On SALVA only the invoices present here get their payments
    ''' passed to GestionePagamentiFornitori.Save.
    ''' </summary>
    Private ReadOnly PagamentiFatture As New Dictionary(Of Integer, List(Of Configurazioni.PagamentoFornitoreClass))
    ''' <summary>
    ''' The next ID to give a new invoice. AggiornaGrid sets it from FindFreeCode, or to 1 when no
    ''' supplier code exists yet, and GetFattura increments it after each new invoice.
    ''' </summary>
    Private FattureLastID As Integer = 0

    ''' <summary>
    ''' Set after any SALVA or ELIMINA. When it is True, the Disposed handler calls SaveTable, so
    ''' changes to the archive table are written out when the form goes away. VIDEO and STAMPA also
    ''' use it to write the table when its file does not exist yet.
    ''' </summary>
    Private bSalvataggioArchivio As Boolean = False
    ''' <summary>
    ''' The unsaved-changes flag. Typing, deleting a grid row, editing an invoice or attachments
    ''' sets it. Loading, discarding and saving clear it. NUOVO, navigation, TROVA, VIDEO/STAMPA and
    ''' closing ask for confirmation while it is True.
    ''' </summary>
    Private bModifica As Boolean
    Public IsOpen As Boolean = True

    ''' <summary>
    ''' Attaches handlers for the controls declared without WithEvents, then keeps the form hidden
    ''' while every control is created and placed. The form becomes visible in the final branch, or
    ''' later in RicercaFornitore when search mode is used.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnFatturaNew.Click, AddressOf btnFatturaNew_Click
        AddHandler btnPagamentoConfigura.Click, AddressOf btnPagamentoConfigura_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        Me.Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            ' The caption joins a localized description with the localized version label and the
            ' application version in parentheses.
            Text =
                .DescrizioniInLingua(1047) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        ' The three managers need the shared configuration before any Load, GetFreeNumber or
        ' FileArchivio call made later in this method.
        GestioneFornitori.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneFattureFornitori.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestionePagamentiFornitori.ConfigurazioniSoftware = ConfigurazioniSoftware

        'DECLASSIFICAZIONE PULSANTIERA
        With tlbStandard
            ' The order of these Add calls is the order of the buttons on the toolbar, with the
            ' separator between the editing group and the navigation group.
            With .Buttons
                .Add(tlbBtnHelp)
                .Add(tlbBtnNuovo)
                .Add(tlbBtnSalva)
                .Add(tlbBtnAbbandona)
                .Add(tlbBtnElimina)
                .Add(tlbSep1) 'Separatore
                .Add(tlbBtnPrimo)
                .Add(tlbBtnPrecedente)
                .Add(tlbBtnSuccessivo)
                .Add(tlbBtnUltimo)
                .Add(tlbBtnTrova)
                .Add(tlbBtnVideo)
                .Add(tlbBtnStampa)
                .Add(tlbBtnAllegati)
                .Add(tlbBtnOpzioni)
            End With
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                ' The Tag, not the image key, is what tlbStandard_ButtonClick switches on, so each
                ' Tag must match a Case there.
                .Tag = "HELP"
            End With
            With tlbBtnNuovo
                .ImageKey = "NUOVO"
                .IndiceDescrizione = 41
                .Tag = "NUOVO"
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
            With tlbBtnElimina
                .ImageKey = "ELIMINA"
                .IndiceDescrizione = 44
                .Tag = "ELIMINA"
            End With
            tlbSep1.Style = ToolBarButtonStyle.Separator
            With tlbBtnTrova
                .ImageKey = "TROVA"
                .IndiceDescrizione = 45
                .Tag = "TROVA"
            End With
            With tlbBtnVideo
                .ImageKey = "VIDEO"
                .IndiceDescrizione = 93
                .Tag = "VIDEO"
            End With
            With tlbBtnStampa
                .ImageKey = "STAMPA"
                .IndiceDescrizione = 46
                .Tag = "STAMPA"
            End With
            With tlbBtnPrimo
                .ImageKey = "PRIMO"
                .IndiceDescrizione = 774
                .Tag = "PRIMO"
            End With
            With tlbBtnPrecedente
                .ImageKey = "PRECEDENTE"
                .IndiceDescrizione = 775
                .Tag = "PRECEDENTE"
            End With
            With tlbBtnSuccessivo
                .ImageKey = "SUCCESSIVO"
                .IndiceDescrizione = 776
                .Tag = "SUCCESSIVO"
            End With
            With tlbBtnUltimo
                .ImageKey = "ULTIMO"
                .IndiceDescrizione = 777
                .Tag = "ULTIMO"
            End With
            With tlbBtnAllegati
                ' Here the image key and the Tag differ: ATTACH picks the icon from imlStandard,
                ' while ALLEGATI is the code matched in tlbStandard_ButtonClick and
                ' FunzioniToolbar.
                .ImageKey = "ATTACH"
                .IndiceDescrizione = 1008
                .Tag = "ALLEGATI"
            End With
            With tlbBtnOpzioni
                .ImageKey = "OPZIONI"
                .IndiceDescrizione = 54
                .Tag = "OPZIONI"
            End With
        End With
        Me.Controls.Add(tlbStandard)

        'DEFINIZIONE OGGETTI SULLA SCHEDA
        With lblCodice
            ' Controls are placed by row and column: labels go in column 1 and fields in column 2.
            ' A control that shares a row but has no column, such as lblPartitaIva, is given its
            ' Left in ConfiguraOggetti.
            .IndiceDescrizione = 29
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblCodice)
        With txtCodice
            .PosizioneRiga = lblCodice.PosizioneRiga
            .PosizioneColonna = 2
            ' The DataField names match the column names of the archive row. CreateTable(Me) in
            ' SALVA builds a new archive table from the form, so a field added here also becomes a
            ' column there.
            .DataField = "Codice"
            .Definisci_Limiti(9999999, 0, 0)
            ' The code is assigned by SALVA and never typed, so the box stays disabled.
            .Enabled = False
        End With
        Me.Controls.Add(txtCodice)
        With lblRagioneSociale
            .IndiceDescrizione = 30
            .PosizioneRiga = lblCodice.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna
        End With
        Me.Controls.Add(lblRagioneSociale)
        With txtRagioneSociale
            .PosizioneRiga = lblRagioneSociale.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DataField = "RagioneSociale"
            .Definisci_MaxLenght(100)
        End With
        Me.Controls.Add(txtRagioneSociale)
        With lblCodiceFiscale
            .IndiceDescrizione = 123
            .PosizioneRiga = lblRagioneSociale.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna
        End With
        Me.Controls.Add(lblCodiceFiscale)
        With txtCodiceFiscale
            .PosizioneRiga = lblCodiceFiscale.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DataField = "CodiceFiscale"
            .Definisci_MaxLenght(20)
        End With
        Me.Controls.Add(txtCodiceFiscale)
        With lblPartitaIva
            .IndiceDescrizione = 31
            ' The row matches lblCodiceFiscale's row, but no column is given; ConfiguraOggetti
            ' places this label and txtPartitaIva to the right of txtCodiceFiscale.
            .PosizioneRiga = lblCodiceFiscale.PosizioneRiga
        End With
        Me.Controls.Add(lblPartitaIva)
        With txtPartitaIva
            .PosizioneRiga = lblPartitaIva.PosizioneRiga
            .DataField = "PartitaIVA"
            .Definisci_MaxLenght(20)
        End With
        Me.Controls.Add(txtPartitaIva)
        With lblIndirizzo
            .IndiceDescrizione = 32
            .PosizioneRiga = lblPartitaIva.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna
        End With
        Me.Controls.Add(lblIndirizzo)
        With txtIndirizzo
            .PosizioneRiga = lblIndirizzo.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DataField = "Indirizzo"
            .Definisci_MaxLenght(100)
        End With
        Me.Controls.Add(txtIndirizzo)
        With lblCap
            .IndiceDescrizione = 33
            .PosizioneRiga = lblIndirizzo.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna
        End With
        Me.Controls.Add(lblCap)
        With txtCap
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DataField = "Cap"
            .Definisci_MaxLenght(10)
        End With
        Me.Controls.Add(txtCap)
        With lblCitta
            .IndiceDescrizione = 34
            .PosizioneRiga = lblCap.PosizioneRiga
        End With
        Me.Controls.Add(lblCitta)
        With txtCitta
            .PosizioneRiga = lblCap.PosizioneRiga
            .DataField = "Citta"
            .Definisci_MaxLenght(55)
        End With
        Me.Controls.Add(txtCitta)
        With lblProvincia
            .IndiceDescrizione = 35
            .PosizioneRiga = lblCap.PosizioneRiga
        End With
        Me.Controls.Add(lblProvincia)
        With txtProvincia
            .PosizioneRiga = lblCap.PosizioneRiga
            .DataField = "Provincia"
            .Definisci_MaxLenght(5)
        End With
        Me.Controls.Add(txtProvincia)
        With lblTelefono
            .IndiceDescrizione = 36
            .PosizioneRiga = lblCap.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna
        End With
        Me.Controls.Add(lblTelefono)
        With txtTelefono
            .PosizioneRiga = lblTelefono.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DataField = "Telefono"
            .Definisci_MaxLenght(40)
        End With
        Me.Controls.Add(txtTelefono)
        With lblFax
            .IndiceDescrizione = 38
            .PosizioneRiga = lblTelefono.PosizioneRiga
        End With
        Me.Controls.Add(lblFax)
        With txtFax
            .PosizioneRiga = lblFax.PosizioneRiga
            .DataField = "Fax"
            .Definisci_MaxLenght(40)
        End With
        Me.Controls.Add(txtFax)
        With lblRiferimento
            .IndiceDescrizione = 1054
            .PosizioneRiga = lblFax.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna
        End With
        Me.Controls.Add(lblRiferimento)
        ' An editable combo that suggests and appends from its own sorted item list. Form_Load
        ' fills the list from GetRiferimenti, and SALVA adds any new value typed here.
        With cmbRiferimento
            .PosizioneRiga = lblRiferimento.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DataField = "Riferimento"
            .Definisci_MaxLenght(100)
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            .Sorted = True
        End With
        Me.Controls.Add(cmbRiferimento)
        With lblMail
            .IndiceDescrizione = 39
            .PosizioneRiga = lblRiferimento.PosizioneRiga
        End With
        Me.Controls.Add(lblMail)
        With txtMail
            .PosizioneRiga = lblMail.PosizioneRiga
            .DataField = "Mail"
            .Definisci_MaxLenght(100)
        End With
        Me.Controls.Add(txtMail)
        With lblPagamentoConfigura
            .IndiceDescrizione = 951
            .PosizioneRiga = lblMail.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna
        End With
        Me.Controls.Add(lblPagamentoConfigura)
        ' This combo has no DataField, so its value is stored by hand in the
        ' PagamentoConfigurazione column on SALVA and read back in AggiornaSpunteCheck.
        ' DropDownList limits the choice to loaded templates, and SelectedIndex -1 means none.
        With cmbPagamentoConfigura
            .PosizioneRiga = lblPagamentoConfigura.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        Me.Controls.Add(cmbPagamentoConfigura)
        With GestionePagamentiConfigura
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            ' DisplayMember and ValueMember are set before DataSource, so the list binds with the
            ' right members from the start. btnPagamentoConfigura_Click rebinds it the same way.
            cmbPagamentoConfigura.DisplayMember = "Descrizione"
            cmbPagamentoConfigura.ValueMember = "ID"
            cmbPagamentoConfigura.DataSource = .Load(True)
        End With
        With btnPagamentoConfigura
            .PosizioneRiga = lblPagamentoConfigura.PosizioneRiga
            ' The 30-pixel square is scaled by the screen factors, like every other fixed size in
            ' this form.
            .Height = CInt(30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Width = CInt(30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            .Image = ConfigurazioniSoftware.imlStandard.Images.Item("APRI")
        End With
        Me.Controls.Add(btnPagamentoConfigura)
        With panelIva
            .PosizioneRiga = lblPagamentoConfigura.PosizioneRiga
        End With
        Me.Controls.Add(panelIva)
        ' Standard VAT is the default. The option pair has no DataField, so AggiornaSpunteCheck
        ' sets it from the IvaPers column and SALVA writes that column back.
        With optIvaStandard
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 772
            .Checked = True
        End With
        panelIva.Controls.Add(optIvaStandard)
        With optIvaPersonalizzata
            .PosizioneRiga = optIvaStandard.PosizioneRiga + 1
            .PosizioneColonna = optIvaStandard.PosizioneColonna
            .IndiceDescrizione = 773
        End With
        panelIva.Controls.Add(optIvaPersonalizzata)
        With txtIvaAliquota
            .PosizioneRiga = optIvaPersonalizzata.PosizioneRiga
            .PosizioneColonna = optIvaPersonalizzata.PosizioneColonna + 1
            ' Bound to IvaAliquota but hidden until the personalised option is checked. SALVA
            ' overwrites IvaAliquota with 0 whenever the standard option is chosen.
            .DataField = "IvaAliquota"
            .Definisci_Limiti(99, 0, 2)
            .Visible = False
        End With
        panelIva.Controls.Add(txtIvaAliquota)
        With lblRitenuta
            .IndiceDescrizione = 745
            .PosizioneRiga = lblPagamentoConfigura.PosizioneRiga
        End With
        Me.Controls.Add(lblRitenuta)
        With chkRitenuta
            .PosizioneRiga = lblRitenuta.PosizioneRiga
            .DataField = "Ritenuta"
        End With
        Me.Controls.Add(chkRitenuta)
        With lblPagamentoDescrizione
            .IndiceDescrizione = 743
            .PosizioneRiga = lblPagamentoConfigura.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna
        End With
        Me.Controls.Add(lblPagamentoDescrizione)
        With txtPagamentoDescrizione
            .PosizioneRiga = lblPagamentoDescrizione.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DataField = "PagamentoDescrizione"
            .Multiline = True
            .Definisci_MaxLenght(200)
            .Width = txtRagioneSociale.Width
            ' The multiline box gets twice the single-line height and the same width as
            ' txtRagioneSociale.
            .Height = .Height * 2
        End With
        Me.Controls.Add(txtPagamentoDescrizione)
        With lblNote
            .IndiceDescrizione = 40
            .PosizioneRiga = lblPagamentoDescrizione.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna
        End With
        Me.Controls.Add(lblNote)
        With txtNote
            .PosizioneRiga = lblNote.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DataField = "Note"
            .Multiline = True
            .Definisci_MaxLenght(250)
            .Width = txtRagioneSociale.Width
            .Height = .Height * 2
        End With
        Me.Controls.Add(txtNote)
        With btnFatturaNew
            ' This text is replaced in ConfiguraOggetti by a localized description.
            .Text = "ABC"
            .PosizioneRiga = txtNote.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnFatturaNew)
        ' DefinizioneGrid positions the grid on the row after btnFatturaNew, so the button must
        ' already be placed. AggiornaGrid needs the grid columns, and btnAnnulla takes its row
        ' from the grid. With txtCodice still empty, this AggiornaGrid creates the columns, shows
        ' an empty grid and sets FattureLastID to 1.
        DefinizioneGrid()
        AggiornaGrid()
        cmbMuovi.Visible = False
        Me.Controls.Add(cmbMuovi)
        With btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = gridFatture.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnAnnulla)

        ' Runs after every control exists, because it computes positions from the widths and edges
        ' of controls already added.
        ConfiguraOggetti()

        ' Without an archive file, cmbMuovi gets no DataSource and the Riferimento list stays
        ' empty. SALVA binds cmbMuovi on the first save.
        If FunzioniFiles.File.TestaEsistenza(GestioneFornitori.FileArchivio) Then
            cmbMuovi.DisplayMember = "Codice"
            cmbMuovi.ValueMember = "Codice"
            cmbMuovi.DataSource = GestioneFornitori.Load(String.Empty, False, False)
            For Each Riferimento As String In GestioneFornitori.GetRiferimenti(False)
                cmbRiferimento.Items.Add(Riferimento)
            Next
        End If

        ' In search mode, RicercaFornitore either makes the form visible with the chosen supplier
        ' or closes it.
        If RicercaDaMenu AndAlso GestioneFornitori.dtArchivio.Rows.Count > 0 Then
            RicercaFornitore()
        Else
            If CodiceFornitoreSelezionato > 0 Then
                ' Selects the requested code in the navigation combo, loads its row, and syncs the
                ' grid and the columns that have no DataField. bModifica is cleared because
                ' RiempiForm's writes are not edits.
                cmbMuovi.SelectedIndex = 0
                cmbMuovi.SelectedValue = CodiceFornitoreSelezionato
                RowFornitore = GestioneFornitori.GetFornitoreRow(CInt(cmbMuovi.SelectedValue))
                ConfigurazioniSoftware.RiempiForm(Me, RowFornitore)
                AggiornaGrid()
                AggiornaSpunteCheck()
                bModifica = False
            End If
            ' With no code requested, the form opens empty, ready for a new supplier.
            Me.Visible = True
        End If
    End Sub
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter moves focus to the next control, except in the two multiline boxes where it must
        ' insert a new line. Because of the ElseIf, an Enter handled here never reaches the change
        ' check below.
        If Not Object.ReferenceEquals(Me.ActiveControl, txtNote) AndAlso Not Object.ReferenceEquals(Me.ActiveControl, txtPagamentoDescrizione) AndAlso e.KeyChar = ControlChars.Cr Then
            SendKeys.Send(vbTab)
        ElseIf Not bModifica Then
            ' The comparison is queued so that it runs once the key has been applied to the field.
            Me.BeginInvoke(New MethodInvoker(Sub()
                                                 ' The comparison trims and upper-cases both sides,
                                                 ' so a change of letter case or of surrounding
                                                 ' spaces alone does not mark the form modified.
                                                 If objActiveControl.Oggetto.Text.Trim.ToUpper <> objActiveControl.OldValue.Trim.ToUpper Then
                                                     bModifica = True
                                                 End If
                                             End Sub))
        End If
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' The shortcut keys map onto the same function codes as the toolbar. The help topic is
        ' chosen by user language exactly as for the HELP button.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Anagrafica Fornitori")
            Else
                ConfigurazioniSoftware.Help_Avvia("Suppliers File")
            End If
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Nuovo Then
            FunzioniToolbar("NUOVO")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Salva Then
            FunzioniToolbar("SALVA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Abbandona Then
            FunzioniToolbar("ABBANDONA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Elimina Then
            FunzioniToolbar("ELIMINA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Ricerca Then
            FunzioniToolbar("TROVA")
        End If
    End Sub
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If bModifica Then
            ' The No button is the default, so pressing Enter on the prompt keeps the form open
            ' with the edits.
            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Return
            End If
        End If
        ' Signals to other code that the form is closing. The explicit Dispose then runs
        ' Form_Disposed, which may write the archive.
        IsOpen = False
        Me.Dispose()
    End Sub
    Private Sub Form_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Pending saves or deletions are written out here, before the archive table itself is
        ' disposed.
        If bSalvataggioArchivio = True Then
            GestioneFornitori.SaveTable()
        End If
        GestioneFornitori.dtArchivio.Dispose()
    End Sub
    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
    Private Sub ConfiguraOggetti()
        ' The standard configuration runs first. The lines below then append shortcut names to
        ' tooltips and adjust positions, so this method must run once per form: a second call
        ' would append the suffixes again.
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        'ECCEZIONI...
        tlbBtnHelp.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        tlbBtnNuovo.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Nuovo.ToString & ")"
        tlbBtnSalva.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Salva.ToString & ")"
        tlbBtnAbbandona.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Abbandona.ToString & ")"
        tlbBtnElimina.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Elimina.ToString & ")"
        tlbBtnTrova.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Ricerca.ToString & ")"

        ' Each control on a shared row starts 20 scaled pixels after the right edge of the one
        ' before. For example, with txtCodiceFiscale at Left 150, Width 200 and a width factor of
        ' 1.5, lblPartitaIva.Left becomes 150 + 200 + 30 = 380.
        lblPartitaIva.Left = CInt(txtCodiceFiscale.Left + txtCodiceFiscale.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        txtPartitaIva.Left = CInt(lblPartitaIva.Left + lblPartitaIva.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        lblCitta.Left = CInt(txtCap.Left + txtCap.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        txtCitta.Left = CInt(lblCitta.Left + lblCitta.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        lblProvincia.Left = CInt(txtCitta.Left + txtCitta.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        txtProvincia.Left = CInt(lblProvincia.Left + lblProvincia.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        lblFax.Left = CInt(txtTelefono.Left + txtTelefono.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        lblMail.Left = lblFax.Left
        ' Fax and Mail labels share one Left, and both boxes start 10 scaled pixels after
        ' whichever label ends further right, so the two boxes line up.
        Dim LeftMax As Integer = lblFax.Left + lblFax.Width
        If lblMail.Left + lblMail.Width > LeftMax Then
            LeftMax = lblMail.Left + lblMail.Width
        End If
        txtFax.Left = CInt(LeftMax + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        txtMail.Left = txtFax.Left
        ' The boxes stretch so their right edge meets txtRagioneSociale's. For example, with
        ' txtRagioneSociale at Left 150, Width 600 and txtFax.Left 520, the width is 750 - 520 =
        ' 230.
        txtFax.Width = txtRagioneSociale.Left + txtRagioneSociale.Width - txtFax.Left
        txtMail.Width = txtFax.Width
        cmbRiferimento.Width = txtTelefono.Width
        cmbPagamentoConfigura.Width = txtTelefono.Width
        btnPagamentoConfigura.Left = CInt(cmbPagamentoConfigura.Left + cmbPagamentoConfigura.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        ' The standard VAT option shows the current default rate in parentheses, and lblRitenuta
        ' shows the withholding percentage. The OPZIONI button rebuilds the withholding text after
        ' the options dialog closes.
        optIvaStandard.Text &= " (" & ConfigurazioniSoftware.CurrentOptions.AliquotaIVA.ToString.Trim & " %)"
        panelIva.Left = CInt(btnPagamentoConfigura.Left + btnPagamentoConfigura.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        lblRitenuta.Text &= " (" & CStr(ConfigurazioniSoftware.CurrentOptions.Fornitori_Ritenuta) & "%)"
        lblRitenuta.Left = CInt(panelIva.Left + panelIva.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        chkRitenuta.Left = CInt(lblRitenuta.Left + lblRitenuta.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        btnFatturaNew.Text = ConfigurazioniSoftware.DescrizioniInLingua(1055)
        btnFatturaNew.Width = WidthStd.Button * 3
        Dim RightMax As Integer = lblPagamentoDescrizione.Left + lblPagamentoDescrizione.Width
        If lblNote.Left + lblNote.Width > RightMax Then
            RightMax = lblNote.Left + lblNote.Width
        End If
        ' RightMax ends as the right edge of whichever field row or grid reaches furthest, and
        ' btnAnnulla is right-aligned to that edge.
        RightMax = txtRagioneSociale.Left + txtRagioneSociale.Width
        If txtFax.Left + txtFax.Width > RightMax Then
            RightMax = txtFax.Left + txtFax.Width
        End If
        If txtProvincia.Left + txtProvincia.Width > RightMax Then
            RightMax = txtProvincia.Left + txtProvincia.Width
        End If
        If txtPagamentoDescrizione.Left + txtPagamentoDescrizione.Width > RightMax Then
            RightMax = txtPagamentoDescrizione.Left + txtPagamentoDescrizione.Width
        End If
        If gridFatture.Left + gridFatture.Width > RightMax Then
            RightMax = gridFatture.Left + gridFatture.Width
        End If
        btnAnnulla.Left = RightMax - btnAnnulla.Width

        ' The form size comes from btnAnnulla, the lowest and rightmost control, plus a scaled
        ' margin of 20 on the right and 45 at the bottom.
        Me.Width = CInt(btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = CInt(btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        ' The grid is centred in the new form width, and btnFatturaNew is centred over it. CInt
        ' rounds halves to even: a form 1000 wide with a grid 801 wide gives 99.5, so Left becomes
        ' 100.
        gridFatture.Left = CInt((Me.Width - gridFatture.Width) / 2)
        btnFatturaNew.Left = gridFatture.Left + CInt((gridFatture.Width - btnFatturaNew.Width) / 2)

        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height
        ' Centring happens last, after the final width and height are known.
        CenterToScreen()
    End Sub
    Private Sub DefinizioneGrid()
        With gridFatture_colID
            .DataField = "ID"
            .Visibile = False
        End With
        With gridFatture_colData
            .IndiceDescrizione = 1050
            .DataField = "Data"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centro
            ' Grid column widths are fractions of the primary screen width. On a 1920-pixel
            ' screen, Data gets 96, Numero 288, Descrizione 768, IsNotaCredito 58, Imponibile and
            ' Iva 115 each, and Importo 154.
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.05)
            .NumberFormat = "Short Date"
        End With
        With gridFatture_colNumero
            .IndiceDescrizione = 1051
            .DataField = "Numero"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.15)
        End With
        ' The value items map the Boolean text values True and False to the ON and OFF check
        ' images, and a null value to no image. The credit-note column therefore shows pictures
        ' instead of text.
        Dim ValueItemNull As New C1.Win.C1TrueDBGrid.ValueItem
        Dim ValueItemTrue As New C1.Win.C1TrueDBGrid.ValueItem
        Dim ValueItemFalse As New C1.Win.C1TrueDBGrid.ValueItem
        ValueItemNull.Value = VariantType.Null.ToString
        ValueItemNull.DisplayValue = Nothing
        ValueItemTrue.Value = True.ToString
        ValueItemTrue.DisplayValue = ConfigurazioniSoftware.imlCheck.Images.Item("ON")
        ValueItemFalse.Value = False.ToString
        ValueItemFalse.DisplayValue = ConfigurazioniSoftware.imlCheck.Images.Item("OFF")
        With gridFatture_colIsNotaCredito
            .IndiceDescrizione = 1004
            .DataField = "IsNotaCredito"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.03)
            .ValueItems.Values.Add(ValueItemNull)
            .ValueItems.Values.Add(ValueItemTrue)
            .ValueItems.Values.Add(ValueItemFalse)
            ' Locked, so the credit-note flag can only change through the invoice dialog in
            ' GetFattura.
            .Locked = True
        End With
        With gridFatture_colDescrizione
            .IndiceDescrizione = 1052
            .DataField = "Descrizione"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.4)
        End With
        ' Hidden columns still bind to dtFatture. They carry the data needed to rebuild a
        ' FatturaFornitoreClass when an invoice is opened or saved.
        With gridFatture_colImportoFattura
            .DataField = "ImportoFattura"
            .Visibile = False
        End With
        With gridFatture_colMateriali
            .DataField = "Materiali"
            .Visibile = False
        End With
        With gridFatture_colImponibile
            .IndiceDescrizione = 1005
            .DataField = "Imponibile"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Destra
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.06)
            ' The number of decimals follows DecimaliArrotondamentoIVA: a value of 2 yields format
            ' 0.00, and 0 yields 0. Imponibile, Iva and Importo share this rule.
            If ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA > 0 Then
                .NumberFormat = "0." & FunzioniStringhe.String_Repeat("0", ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            Else
                .NumberFormat = "0"
            End If
        End With
        With gridFatture_colIvaAliquota
            .DataField = "IvaAliquota"
            .Visibile = False
        End With
        With gridFatture_colIva
            .IndiceDescrizione = 1006
            .DataField = "Iva"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Destra
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.06)
            If ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA > 0 Then
                .NumberFormat = "0." & FunzioniStringhe.String_Repeat("0", ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            Else
                .NumberFormat = "0"
            End If
        End With
        With gridFatture_colRitenutaAliquota
            .DataField = "RitenutaAliquota"
            .Visibile = False
        End With
        With gridFatture_colRitenuta
            .DataField = "Ritenuta"
            .Visibile = False
        End With
        With gridFatture_colImportoTotale
            .IndiceDescrizione = 1053
            .DataField = "Importo"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.08)
            If ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA > 0 Then
                .NumberFormat = "0." & FunzioniStringhe.String_Repeat("0", ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            Else
                .NumberFormat = "0"
            End If
        End With
        With gridFatture_colElimina
            .DataField = "Elimina"
            .Visibile = False
        End With
        ' An unbound button column; clicking it opens the invoice of that row through
        ' gridFatture_ButtonClick.
        With gridFatture_colOpenRow
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centro
            .ButtonStyle = True
            .Locked = True
            .Width = CInt(30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With
        With gridFatture
            .PosizioneRiga = btnFatturaNew.PosizioneRiga + 1
            .MaxRow = 6
            ' Adding and deleting through the grid are off. New rows come from GetFattura, and
            ' deletions set the Elimina flag through the delete button column.
            .AllowDelete = False
            .AllowAddNew = False
            .EditActive = False
            ' The order of Columns.Add is the grid's column order. The visible sequence is date,
            ' number, credit-note flag, description, taxable amount, VAT, total, then the open and
            ' delete buttons.
            .Columns.Add(gridFatture_colID)
            .Columns.Add(gridFatture_colData)
            .Columns.Add(gridFatture_colNumero)
            .Columns.Add(gridFatture_colIsNotaCredito)
            .Columns.Add(gridFatture_colDescrizione)
            .Columns.Add(gridFatture_colImponibile)
            .Columns.Add(gridFatture_colImportoFattura)
            .Columns.Add(gridFatture_colMateriali)
            .Columns.Add(gridFatture_colIvaAliquota)
            .Columns.Add(gridFatture_colIva)
            .Columns.Add(gridFatture_colRitenutaAliquota)
            .Columns.Add(gridFatture_colRitenuta)
            .Columns.Add(gridFatture_colImportoTotale)
            .Columns.Add(gridFatture_colElimina)
            .Columns.Add(gridFatture_colOpenRow)
            .Columns.Add(gridFatture_colDeleteRow)
            With .Splits(0)
                ' Display cells are locked, so data changes only through the invoice dialog.
                ' ButtonAlways shows the open and delete buttons on every row, not just the
                ' current one.
                .DisplayColumns(gridFatture_colData).Locked = True
                .DisplayColumns(gridFatture_colNumero).Locked = True
                .DisplayColumns(gridFatture_colDescrizione).Locked = True
                .DisplayColumns(gridFatture_colImportoTotale).Locked = True
                .DisplayColumns(gridFatture_colOpenRow).ButtonAlways = True
                .DisplayColumns(gridFatture_colOpenRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images.Item("APRI")
                .DisplayColumns(gridFatture_colDeleteRow).ButtonAlways = True
                .DisplayColumns(gridFatture_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images.Item("ELIMINA")
            End With
        End With
        Me.Controls.Add(gridFatture)
    End Sub
    Private Sub AggiornaGrid()
        ' The grid is hidden while rows are rebuilt. Clearing PagamentiFatture drops any payment
        ' edits not yet saved, together with the invoice rows.
        gridFatture.Visible = False
        PagamentiFatture.Clear()
        dtFatture.Rows.Clear()
        With dtFatture.Columns
            ' The columns are created only on the first call, since later calls reuse the table
            ' and only clear its rows.
            If .Count = 0 Then
                .Add("ID", GetType(Integer))
                .Add("Data", GetType(Date))
                .Add("Numero", GetType(String))
                .Add("IsNotaCredito", GetType(Boolean))
                .Add("Descrizione", GetType(String))
                .Add("ImportoFattura", GetType(Double))
                .Add("Materiali", GetType(List(Of Configurazioni.FatturaMaterialeClass)))
                .Add("Imponibile", GetType(Double))
                .Add("IvaAliquota", GetType(Double))
                .Add("Iva", GetType(Double))
                .Add("RitenutaAliquota", GetType(Double))
                .Add("Ritenuta", GetType(Double))
                .Add("Importo", GetType(Double))
                .Add("PagamentiRiferimenti", GetType(List(Of String)))
                .Add("Elimina", GetType(Boolean))
            End If
        End With
        Dim Fatture As New List(Of Configurazioni.FatturaFornitoreClass)
        ' With no supplier code there is nothing to fetch, so the grid stays empty.
        If txtCodice.Text.Length > 0 Then
            Fatture = GestioneFattureFornitori.GetFattureForFornitore(CInt(txtCodice.Text), Date.MinValue)
        End If
        For Each FatturaSingola As Configurazioni.FatturaFornitoreClass In Fatture
            Dim RigaGrid As DataRow
            RigaGrid = dtFatture.Rows.Add()
            RigaGrid.Item("ID") = FatturaSingola.ID
            RigaGrid.Item("Data") = FatturaSingola.DataFattura
            RigaGrid.Item("Numero") = FatturaSingola.NumeroFattura
            RigaGrid.Item("IsNotaCredito") = FatturaSingola.IsNotaCredito
            RigaGrid.Item("Descrizione") = FatturaSingola.Descrizione
            RigaGrid.Item("ImportoFattura") = FatturaSingola.ImportoFattura
            RigaGrid.Item("Materiali") = FatturaSingola.Materiali
            RigaGrid.Item("IvaAliquota") = FatturaSingola.AliquotaIVA
            RigaGrid.Item("RitenutaAliquota") = FatturaSingola.AliquotaRitenuta
            RigaGrid.Item("PagamentiRiferimenti") = FatturaSingola.PagamentiRiferimenti
            ' A credit note with a positive total is shown with negated amounts. For example,
            ' Imponibile 100, IVA 22 and total 122 appear as -100, -22 and -122. Otherwise the
            ' stored values are used as they are.
            If FatturaSingola.IsNotaCredito AndAlso FatturaSingola.TotaleFattura > 0 Then
                RigaGrid.Item("Imponibile") = -FatturaSingola.Imponibile
                RigaGrid.Item("Iva") = -FatturaSingola.ImportoIVA
                RigaGrid.Item("Ritenuta") = -FatturaSingola.Ritenuta
                RigaGrid.Item("Importo") = -FatturaSingola.TotaleFattura
            Else
                RigaGrid.Item("Imponibile") = FatturaSingola.Imponibile
                RigaGrid.Item("Iva") = FatturaSingola.ImportoIVA
                RigaGrid.Item("Ritenuta") = FatturaSingola.Ritenuta
                RigaGrid.Item("Importo") = FatturaSingola.TotaleFattura
            End If
            RigaGrid.Item("Elimina") = False
        Next
        ' New invoices are numbered from FindFreeCode for this supplier, or from 1 when the
        ' supplier has no code yet.
        If txtCodice.Text.Length > 0 Then
            FattureLastID = GestioneFattureFornitori.FindFreeCode(CInt(txtCodice.Text))
        Else
            FattureLastID = 1
        End If

        ' The filter hides rows marked Elimina, while those rows stay in dtFatture so SALVA can
        ' still send them with the flag. Rows added later to dtFatture show up through this same
        ' view.
        Dim dv As New DataView(dtFatture, "NOT Elimina", String.Empty, DataViewRowState.CurrentRows)
        gridFatture.SetDataBinding(dv, String.Empty, True)
        gridFatture.Visible = True
    End Sub
    Private Sub optIva_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optIvaStandard.CheckedChanged, optIvaPersonalizzata.CheckedChanged
        ' Handles both option buttons, so the aliquota box is visible exactly while the
        ' personalised option is checked.
        txtIvaAliquota.Visible = optIvaPersonalizzata.Checked
    End Sub
    Private Sub gridFatture_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles gridFatture.ButtonClick
        ' The delete button only marks the current row. After confirmation, Elimina becomes True,
        ' and UpdateData commits it to dtFatture so the view filter hides the row. Nothing is
        ' removed from storage until SALVA.
        If e.Column.DataColumn Is gridFatture_colDeleteRow Then
            If gridFatture.RowCount > 0 Then
                Dim MarqueeStyleOriginal As C1.Win.C1TrueDBGrid.MarqueeEnum = gridFatture.MarqueeStyle
                ' The whole row is highlighted while the confirmation is open, and the previous
                ' marquee style is restored afterwards.
                gridFatture.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
                If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.EliminaRigaGrid), String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                    gridFatture_colElimina.Value = True
                End If
                gridFatture.MarqueeStyle = MarqueeStyleOriginal
                gridFatture.UpdateData()
                bModifica = True
            End If
        ElseIf e.Column.DataColumn Is gridFatture_colOpenRow Then
            ' The invoice is located by the ID in the current row. If no row matches, Fattura
            ' stays a new object with default values.
            Dim dv As New DataView(dtFatture, "ID = " & gridFatture_colID.Text, String.Empty, DataViewRowState.CurrentRows)
            Dim Fattura As New Configurazioni.FatturaFornitoreClass
            If dv.Count > 0 Then
                ' The amounts are copied exactly as held in dtFatture, including the sign applied
                ' to credit notes when the rows were filled.
                Fattura.ID = dv.Item(0)("ID")
                Fattura.DataFattura = dv.Item(0)("Data")
                Fattura.NumeroFattura = dv.Item(0)("Numero").ToString
                Fattura.Descrizione = dv.Item(0)("Descrizione").ToString
                Fattura.ImportoFattura = dv.Item(0)("ImportoFattura")
                Fattura.Materiali = dv.Item(0)("Materiali")
                Fattura.Imponibile = dv.Item(0)("Imponibile")
                Fattura.AliquotaIVA = dv.Item(0)("IvaAliquota")
                Fattura.ImportoIVA = dv.Item(0)("Iva")
                Fattura.AliquotaRitenuta = dv.Item(0)("RitenutaAliquota")
                Fattura.Ritenuta = dv.Item(0)("Ritenuta")
                Fattura.TotaleFattura = dv.Item(0)("Importo")
                Fattura.IsNotaCredito = dv.Item(0)("IsNotaCredito")
                Fattura.PagamentiRiferimenti = dv.Item(0)("PagamentiRiferimenti")
            End If
            Dim PagamentiForFattura As New List(Of Configurazioni.PagamentoFornitoreClass)
            ' If the invoice was already opened in this load, its cached payment list, edits
            ' included, is reused. Otherwise the list is loaded from storage using the supplier
            ' code and the invoice's payment references.
            If PagamentiFatture.ContainsKey(Fattura.ID) Then
                PagamentiForFattura = PagamentiFatture.Item(Fattura.ID)
            Else
                PagamentiForFattura = GestionePagamentiFornitori.LoadForFattura(CInt(txtCodice.Text), Fattura.ID, Fattura.PagamentiRiferimenti)
            End If
            GetFattura(Fattura, PagamentiForFattura)
        End If
    End Sub
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        ' Dispatches on the button Tag. Most codes go straight to FunzioniToolbar, which the
        ' shortcut keys also call.
        Select Case e.Button.Tag.ToString
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Anagrafica Fornitori")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Suppliers File")
                End If
            Case "NUOVO"
                FunzioniToolbar("NUOVO")
            Case "SALVA"
                FunzioniToolbar("SALVA")
            Case "ABBANDONA"
                FunzioniToolbar("ABBANDONA")
            Case "ELIMINA"
                FunzioniToolbar("ELIMINA")
            Case "PRIMO"
                FunzioniToolbar("PRIMO")
            Case "PRECEDENTE"
                FunzioniToolbar("PRECEDENTE")
            Case "SUCCESSIVO"
                FunzioniToolbar("SUCCESSIVO")
            Case "ULTIMO"
                FunzioniToolbar("ULTIMO")
            Case "TROVA"
                FunzioniToolbar("TROVA")
            Case "VIDEO", "STAMPA"
                ' If the archive file does not exist yet, it is written when there are pending
                ' saves; otherwise nothing else runs for this button.
                If Not FunzioniFiles.File.TestaEsistenza(GestioneFornitori.FileArchivio) Then
                    If bSalvataggioArchivio Then
                        GestioneFornitori.SaveTable()
                    Else
                        Exit Select
                    End If
                End If
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                ' If edits are pending and the user agrees to drop them, the form is reloaded from
                ' RowFornitore, or cleared when the supplier was never saved, and the dirty flag
                ' is reset.
                If bModifica Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                        Me.Cursor = System.Windows.Forms.Cursors.Default
                        Exit Select
                    Else
                        ' The string length serves as the condition: any nonzero length converts
                        ' to True, meaning a saved supplier is on screen. The same pattern appears
                        ' in ABBANDONA, ELIMINA, RicercaFornitore and AggiornaSpunteCheck.
                        If txtCodice.Text.Length Then
                            ConfigurazioniSoftware.AzzeraForm(Me)
                            ConfigurazioniSoftware.RiempiForm(Me, RowFornitore)
                        Else
                            ConfigurazioniSoftware.AzzeraForm(Me)
                            txtCodice.Text = String.Empty
                        End If
                        bModifica = False
                    End If
                End If
                Me.Cursor = System.Windows.Forms.Cursors.Default
            Case "ALLEGATI"
                FunzioniToolbar("ALLEGATI")
            Case "OPZIONI"
                Dim Scelta As Opzioni
                Scelta = New Opzioni With {.ConfigurazioniSoftware = ConfigurazioniSoftware}
                Scelta.ShowDialog()
                ' The options dialog may change the withholding percentage, so the label is
                ' rebuilt from the same description index and the current value.
                lblRitenuta.Text = ConfigurazioniSoftware.DescrizioniInLingua(745) & " (" & CStr(ConfigurazioniSoftware.CurrentOptions.Fornitori_Ritenuta) & "%)"
        End Select
    End Sub
    Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)
        Select Case CodiceFunzione
            Case "NUOVO"
                ' Unsaved edits need confirmation before the form is cleared. No keeps everything
                ' as it is.
                If bModifica = True Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End If
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                ConfigurazioniSoftware.AzzeraForm(Me)
                ' The code is cleared explicitly, then AggiornaGrid finds no code and empties the
                ' grid, and AggiornaSpunteCheck resets the payment template, VAT option and
                ' attachments.
                txtCodice.Text = String.Empty
                AggiornaGrid()
                AggiornaSpunteCheck()
                txtRagioneSociale.Focus()
                bModifica = False
                Me.Cursor = System.Windows.Forms.Cursors.Default
            Case "SALVA"
                ' The duplicate checks run only for a supplier without a code, and only when the
                ' archive has rows. A match by partita IVA or by ragione sociale asks the user
                ' whether to continue, with No as the default.
                If txtCodice.Text.Trim.Length = 0 AndAlso GestioneFornitori.dtArchivio.Rows.Count > 0 Then
                    If txtPartitaIva.Text.Trim.Length > 0 Then
                        Dim FornitoreTrovato As Configurazioni.FornitoreClass = GestioneFornitori.GetFornitore_ByPartitaIva(txtPartitaIva.Text.Trim)
                        ' A returned Codice greater than zero counts as a match found.
                        If FornitoreTrovato.Codice > 0 Then
                            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(150) & Environment.NewLine & FornitoreTrovato.Codice.ToString & " - " & FornitoreTrovato.RagioneSociale & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(151), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                                Exit Sub
                            End If
                        End If
                    End If
                    If txtRagioneSociale.Text.Trim.Length > 0 Then
                        Dim FornitoreTrovato As Configurazioni.FornitoreClass = GestioneFornitori.GetFornitore_ByRagioneSociale(txtRagioneSociale.Text.Trim)
                        If FornitoreTrovato.Codice > 0 Then
                            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(152) & Environment.NewLine & FornitoreTrovato.Codice.ToString & " - " & FornitoreTrovato.RagioneSociale & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(151), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                                Exit Sub
                            End If
                        End If
                    End If
                End If
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Dim FornitoreToSave As DataRow
                If txtCodice.Text.Trim.Length = 0 Then
                    ' When no archive table exists yet in this session, a new one is built from
                    ' the form's DataField controls. The two columns with no control behind them,
                    ' PagamentoConfigurazione and IvaPers, are added by hand.
                    If bSalvataggioArchivio = False AndAlso GestioneFornitori.dtArchivio.Rows.Count = 0 Then
                        GestioneFornitori.dtArchivio = ConfigurazioniSoftware.CreateTable(Me)
                        With GestioneFornitori.dtArchivio.Columns
                            .Add("PagamentoConfigurazione", GetType(Integer))
                            .Add("IvaPers", GetType(Boolean))
                        End With
                    End If
                    ' The free code is put in txtCodice before the row is added, so
                    ' SalvataggioDati writes it into the new row.
                    txtCodice.Text = GestioneFornitori.GetFreeNumber().ToString
                    FornitoreToSave = GestioneFornitori.dtArchivio.Rows.Add()
                Else
                    FornitoreToSave = RowFornitore
                End If
                ' The extra columns, attachments, invoices and payments are written only when
                ' SalvataggioDati reports success for the supplier row.
                If ConfigurazioniSoftware.SalvataggioDati(Me, FornitoreToSave) Then
                    With FornitoreToSave
                        If cmbPagamentoConfigura.SelectedIndex <> -1 Then
                            .Item("PagamentoConfigurazione") = cmbPagamentoConfigura.SelectedValue
                        End If
                        ' A personalised rate stores IvaPers True and the typed rate. The standard
                        ' option stores False and 0.
                        If optIvaPersonalizzata.Checked Then
                            .Item("IvaPers") = True
                            .Item("IvaAliquota") = txtIvaAliquota.Text
                        Else
                            .Item("IvaPers") = False
                            .Item("IvaAliquota") = 0
                        End If
                    End With
                    ' Attachments are saved under the supplier code, which for a new supplier is
                    ' the one just assigned.
                    GestioneFornitori.SaveAllegati(Integer.Parse(txtCodice.Text), AllegatiList)
                    ' UpdateData pushes any pending grid cell edit into dtFatture before the rows
                    ' are read. AcceptChanges then commits the table's row states.
                    gridFatture.UpdateData()
                    dtFatture.AcceptChanges()
                    ' No filter is applied, so rows marked Elimina are included, and rows are
                    ' sorted by Data.
                    Dim dv As New DataView(dtFatture, String.Empty, "Data", DataViewRowState.CurrentRows)
                    Dim ListFatture As New List(Of Configurazioni.FatturaFornitoreClass)
                    Dim Fattura As Configurazioni.FatturaFornitoreClass
                    For Each rigaView As DataRowView In dv
                        ' A row without a date or a number is skipped and not passed to Save.
                        If rigaView.Item("Data") IsNot DBNull.Value AndAlso rigaView.Item("Numero") IsNot DBNull.Value Then
                            Fattura = New Configurazioni.FatturaFornitoreClass
                            ' A null ID is stored as 0 in the row before being copied to the
                            ' invoice.
                            If rigaView.Item("ID") Is DBNull.Value Then
                                rigaView.Item("ID") = 0
                            End If
                            With Fattura
                                .ID = rigaView.Item("ID")
                                .IDFornitore = Integer.Parse(txtCodice.Text)
                                .DataFattura = rigaView.Item("Data")
                                .NumeroFattura = rigaView.Item("Numero").ToString
                                If rigaView.Item("IsNotaCredito") IsNot DBNull.Value Then .IsNotaCredito = rigaView.Item("IsNotaCredito")
                                If rigaView.Item("Descrizione") IsNot DBNull.Value Then .Descrizione = rigaView.Item("Descrizione").ToString
                                If rigaView.Item("ImportoFattura") IsNot DBNull.Value Then .ImportoFattura = rigaView.Item("ImportoFattura")
                                If rigaView.Item("Materiali") IsNot DBNull.Value Then .Materiali = rigaView.Item("Materiali")
                                If rigaView.Item("Imponibile") IsNot DBNull.Value Then .Imponibile = rigaView.Item("Imponibile")
                                If rigaView.Item("IvaAliquota") IsNot DBNull.Value Then .AliquotaIVA = rigaView.Item("IvaAliquota")
                                If rigaView.Item("Iva") IsNot DBNull.Value Then .ImportoIVA = rigaView.Item("Iva")
                                If rigaView.Item("RitenutaAliquota") IsNot DBNull.Value Then .AliquotaRitenuta = rigaView.Item("RitenutaAliquota")
                                If rigaView.Item("Ritenuta") IsNot DBNull.Value Then .Ritenuta = rigaView.Item("Ritenuta")
                                If rigaView.Item("Importo") IsNot DBNull.Value Then .TotaleFattura = rigaView.Item("Importo")
                                If rigaView.Item("PagamentiRiferimenti") IsNot DBNull.Value Then .PagamentiRiferimenti = CType(rigaView.Item("PagamentiRiferimenti"), List(Of String))
                                If rigaView.Item("Elimina") IsNot DBNull.Value Then .Elimina = rigaView.Item("Elimina")
                            End With
                            ListFatture.Add(Fattura)
                        End If
                    Next
                    GestioneFattureFornitori.Save(ListFatture)
                    Dim ListPagamenti As New List(Of Configurazioni.PagamentoFornitoreClass)
                    ' Each cached payment list is stamped with its dictionary key as invoice ID
                    ' and with the supplier code before being saved in one batch.
                    For Each FatturaID As Integer In PagamentiFatture.Keys
                        For Each Pagamento As Configurazioni.PagamentoFornitoreClass In PagamentiFatture.Item(FatturaID)
                            Pagamento.FatturaID = FatturaID
                            Pagamento.FornitoreID = CInt(txtCodice.Text)
                            ListPagamenti.Add(Pagamento)
                        Next
                    Next
                    GestionePagamentiFornitori.Save(ListPagamenti)
                    With cmbRiferimento
                        ' FindStringExact ignores letter case, so a value that differs from an
                        ' existing item only in case is not added again.
                        If .FindStringExact(.Text.Trim) = -1 Then
                            .Items.Add(.Text.Trim)
                            .AutoCompleteSource = AutoCompleteSource.ListItems
                        End If
                    End With
                    ' The saved row becomes the current one, so a later ABBANDONA restores this
                    ' saved state.
                    RowFornitore = FornitoreToSave
                    bModifica = False
                    ' The first save in a session without an archive file finds cmbMuovi unbound.
                    ' Rebinding after every save puts the new code into the navigation list, and
                    ' setting Text selects it.
                    If cmbMuovi.DataSource Is Nothing Then
                        cmbMuovi.DisplayMember = "Codice"
                        cmbMuovi.ValueMember = "Codice"
                    End If
                    cmbMuovi.DataSource = GestioneFornitori.Load("", False, False)
                    cmbMuovi.Text = txtCodice.Text
                ElseIf FornitoreToSave IsNot RowFornitore Then
                    ' The row added above for a new supplier is taken out again and the code
                    ' cleared, so a retry starts from a fresh row.
                    GestioneFornitori.dtArchivio.Rows.Remove(FornitoreToSave)
                    txtCodice.Text = String.Empty
                End If
                ' This runs after both the success and failure branches, but not when a duplicate
                ' prompt ended the save earlier.
                bSalvataggioArchivio = True
                Me.Cursor = System.Windows.Forms.Cursors.Default
            Case "ABBANDONA"
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                ' Discarding reloads the last saved state from RowFornitore, or clears the form,
                ' its invoices and attachments when the supplier was never saved.
                If txtCodice.Text.Length Then
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    ConfigurazioniSoftware.RiempiForm(Me, RowFornitore)
                Else
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    txtCodice.Text = String.Empty
                End If
                ' Reloading the grid drops invoice rows and payment edits not yet saved, since
                ' dtFatture and PagamentiFatture are rebuilt from storage.
                AggiornaGrid()
                AggiornaSpunteCheck()
                bModifica = False
                Me.Cursor = System.Windows.Forms.Cursors.Default
            Case "ELIMINA"
                If txtCodice.Text.Trim.Length Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(1059) & " '" & txtRagioneSociale.Text.Trim & "'?", ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                        ' The row, attachments and invoices are removed. The archive table reaches
                        ' its file when the form is disposed, through bSalvataggioArchivio.
                        GestioneFornitori.dtArchivio.Rows.Remove(RowFornitore)
                        GestioneFornitori.DeleteAllegati(Integer.Parse(txtCodice.Text))
                        GestioneFattureFornitori.DeleteForFornitore(Integer.Parse(txtCodice.Text))
                        ConfigurazioniSoftware.AzzeraForm(Me)
                        txtCodice.Text = String.Empty
                        AggiornaGrid()
                        AggiornaSpunteCheck()
                        bModifica = False
                        bSalvataggioArchivio = True
                        Me.Cursor = System.Windows.Forms.Cursors.Default
                    End If
                End If
            Case "PRIMO"
                ' OrElse stops at the first true test, so the discard prompt appears only when the
                ' archive has rows and edits are pending.
                If GestioneFornitori.dtArchivio.Rows.Count = 0 _
                        OrElse (bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No) Then
                    Exit Sub
                End If
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                ConfigurazioniSoftware.AzzeraForm(Me)
                ' Index 0 of cmbMuovi is the first code. Its value is looked up in the archive,
                ' and the form, grid and the columns without DataField are refreshed.
                cmbMuovi.SelectedIndex = 0
                RowFornitore = GestioneFornitori.GetFornitoreRow(CInt(cmbMuovi.SelectedValue))
                ConfigurazioniSoftware.RiempiForm(Me, RowFornitore)
                AggiornaGrid()
                AggiornaSpunteCheck()
                bModifica = False
                Me.Cursor = System.Windows.Forms.Cursors.Default
            Case "PRECEDENTE"
                ' Also stops at the first item, and when cmbMuovi has no text, as when the
                ' supplier on screen is not in the navigation list.
                If GestioneFornitori.dtArchivio.Rows.Count = 0 _
                        OrElse cmbMuovi.SelectedIndex = 0 _
                        OrElse cmbMuovi.Text.Trim.Length = 0 _
                        OrElse (bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No) Then
                    Exit Sub
                End If
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                ' The index is kept before the form is cleared, and the target is one less. With
                ' five codes and index 3 selected, the supplier at index 2 is loaded.
                Dim IndicePrecedente As Integer = cmbMuovi.SelectedIndex
                ConfigurazioniSoftware.AzzeraForm(Me)
                cmbMuovi.SelectedIndex = 0
                cmbMuovi.SelectedIndex = IndicePrecedente - 1
                RowFornitore = GestioneFornitori.GetFornitoreRow(CInt(cmbMuovi.SelectedValue))
                ConfigurazioniSoftware.RiempiForm(Me, RowFornitore)
                AggiornaGrid()
                AggiornaSpunteCheck()
                bModifica = False
                Me.Cursor = System.Windows.Forms.Cursors.Default
            Case "SUCCESSIVO"
                ' Stops at the last item. With five codes, index 4 equals Items.Count - 1, so
                ' nothing happens.
                If GestioneFornitori.dtArchivio.Rows.Count = 0 _
                OrElse cmbMuovi.SelectedIndex = cmbMuovi.Items.Count - 1 OrElse cmbMuovi.Text.Trim.Length = 0 _
                OrElse (bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No) Then
                    Exit Sub
                End If
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Dim IndiceSuccessivo As Integer = cmbMuovi.SelectedIndex
                ConfigurazioniSoftware.AzzeraForm(Me)
                cmbMuovi.SelectedIndex = 0
                cmbMuovi.SelectedIndex = IndiceSuccessivo + 1
                RowFornitore = GestioneFornitori.GetFornitoreRow(CInt(cmbMuovi.SelectedValue))
                ConfigurazioniSoftware.RiempiForm(Me, RowFornitore)
                AggiornaGrid()
                AggiornaSpunteCheck()
                bModifica = False
                Me.Cursor = System.Windows.Forms.Cursors.Default
            Case "ULTIMO"
                If GestioneFornitori.dtArchivio.Rows.Count = 0 _
                        OrElse (bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No) Then
                    Exit Sub
                End If
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                ConfigurazioniSoftware.AzzeraForm(Me)
                ' The last item of cmbMuovi gives the last code in the list.
                cmbMuovi.SelectedIndex = cmbMuovi.Items.Count - 1
                RowFornitore = GestioneFornitori.GetFornitoreRow(CInt(cmbMuovi.SelectedValue))
                ConfigurazioniSoftware.RiempiForm(Me, RowFornitore)
                AggiornaGrid()
                AggiornaSpunteCheck()
                bModifica = False
                Me.Cursor = System.Windows.Forms.Cursors.Default
            Case "TROVA"
                If bModifica = True AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                ' Reset before the search: the user has agreed to drop the edits, and cancelling
                ' the search closes the form without asking again.
                bModifica = False
                RicercaFornitore()
            Case "ALLEGATI"
                Dim ElencoAllegati As Allegati
                ElencoAllegati = New Allegati
                With ElencoAllegati
                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .txtRagioneSociale.Text = Me.txtRagioneSociale.Text
                    ' The dialog receives this list object. Only when it returns with bSeleziona
                    ' is its list adopted and the form marked modified; storage is written on
                    ' SALVA.
                    .AllegatiList = AllegatiList
                    .ShowDialog()
                    If .bSeleziona Then
                        AllegatiList = .AllegatiList
                        bModifica = True
                    End If
                    .Dispose()
                End With
        End Select
    End Sub
    Private Sub RicercaFornitore()
        ' With an empty archive nothing happens, and the form's visibility is left as it was.
        If GestioneFornitori.dtArchivio.Rows.Count = 0 Then Exit Sub
        Dim Favoriti As Ricerca.Fornitori
        Favoriti = New Ricerca.Fornitori
        ' The form is hidden while the search dialog is open. It is shown again after a choice, or
        ' closed on cancel.
        Me.Visible = False
        With Favoriti
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .dtFornitori = GestioneFornitori.dtArchivio
            If txtCodice.Text.Length Then
                ' The supplier on screen, if any, is passed so the dialog can highlight it.
                .FornitoreEvidenziato = Integer.Parse(txtCodice.Text)
            End If
            .ShowDialog()
            ' A choice with a row loads that supplier and points cmbMuovi at its code. A choice
            ' without a row is handled like NUOVO and gives an empty form.
            If .bSeleziona Then
                RowFornitore = .RowRicerca
                ConfigurazioniSoftware.AzzeraForm(Me)
                txtCodice.Text = String.Empty
                If RowFornitore IsNot Nothing Then
                    ConfigurazioniSoftware.RiempiForm(Me, RowFornitore)
                    AggiornaGrid()
                    AggiornaSpunteCheck()
                    cmbMuovi.Text = txtCodice.Text
                Else
                    FunzioniToolbar("NUOVO")
                End If
                Me.Visible = True
            Else
                ' Cancelling the search closes this form, whether the search came from the menu or
                ' from TROVA.
                Me.Close()
            End If
            .Dispose()
        End With
    End Sub
    Private Sub AggiornaSpunteCheck()
        ' Syncs the controls that have no DataField from RowFornitore. The template selection is
        ' cleared first, so a supplier with a null value shows none.
        cmbPagamentoConfigura.SelectedIndex = -1
        ' The code test guards RowFornitore, which does not belong to the shown supplier when the
        ' form is empty.
        If txtCodice.Text.Length AndAlso RowFornitore("PagamentoConfigurazione") IsNot DBNull.Value Then
            cmbPagamentoConfigura.SelectedValue = RowFornitore("PagamentoConfigurazione")
        End If
        ' The standard option is checked first, and then the personalised one only when IvaPers is
        ' True. Checking one button of the pair unchecks the other, and CheckedChanged shows or
        ' hides the aliquota box.
        optIvaStandard.Checked = True
        If txtCodice.Text.Length AndAlso RowFornitore("IvaPers") IsNot DBNull.Value AndAlso CBool(RowFornitore("IvaPers")) Then
            optIvaPersonalizzata.Checked = True
        Else
            optIvaStandard.Checked = True
        End If
        ' A new supplier starts with an empty attachment list. A saved supplier's list is loaded
        ' by its code.
        AllegatiList = New List(Of Configurazioni.AllegatoFornitoreClass)
        If txtCodice.Text.Length > 0 Then
            AllegatiList = GestioneFornitori.LoadAllegati(Integer.Parse(txtCodice.Text))
        End If
    End Sub
    Private Sub btnPagamentoConfigura_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim PagamentiConfigura As Pagamenti.Configura
        ' The dialog works on the same GestionePagamentiConfigura instance this form uses to fill
        ' cmbPagamentoConfigura.
        PagamentiConfigura = New Pagamenti.Configura With
            {.ConfigurazioniSoftware = ConfigurazioniSoftware,
            .GestionePagamentiConfigura = GestionePagamentiConfigura}
        PagamentiConfigura.ShowDialog()
        ' Templates added or changed there are offered at once, keeping the one chosen.
        Dim Scelta As Object = cmbPagamentoConfigura.SelectedValue
        cmbPagamentoConfigura.DataSource = GestionePagamentiConfigura.Load(True)
        If Scelta IsNot Nothing Then cmbPagamentoConfigura.SelectedValue = Scelta
    End Sub
    Private Sub btnFatturaNew_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Fattura As New Configurazioni.FatturaFornitoreClass
        With Fattura
            ' ID 0 marks the invoice as new for GetFattura. The supplier ID is set to the real
            ' code on SALVA.
            .ID = 0
            .IDFornitore = 0
            .DataFattura = Now.Date
            ' A personalised rate typed on the form takes precedence. Otherwise the default rate
            ' from the current options is used.
            If optIvaPersonalizzata.Checked AndAlso txtIvaAliquota.Text.Length > 0 Then
                .AliquotaIVA = CInt(txtIvaAliquota.Text)
            Else
                .AliquotaIVA = ConfigurazioniSoftware.CurrentOptions.AliquotaIVA
            End If
            ' The withholding rate comes from the options only when the supplier's withholding box
            ' is checked; otherwise it is 0.
            If chkRitenuta.Checked Then
                .AliquotaRitenuta = ConfigurazioniSoftware.CurrentOptions.Fornitori_Ritenuta
            Else
                .AliquotaRitenuta = 0
            End If
        End With
        ' A new invoice starts with an empty payment list.
        GetFattura(Fattura, New List(Of Configurazioni.PagamentoFornitoreClass))
    End Sub
    Private Sub GetFattura(ByVal FatturaToOpen As Configurazioni.FatturaFornitoreClass, ByVal PagamentiForFattura As List(Of Configurazioni.PagamentoFornitoreClass))
        Dim RigaFatturaGrid As DataRow
        ' The invoice dialog receives the invoice, its payments, the supplier name and, when one
        ' is selected, the supplier's payment template. Nothing changes here unless the dialog
        ' returns with bSeleziona.
        With New Fatture
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .txtFornitore.Text = txtRagioneSociale.Text
            .Fattura = FatturaToOpen
            .PagamentiFattura = PagamentiForFattura
            ' A template is passed only when the combo has a value greater than zero.
            If cmbPagamentoConfigura.SelectedValue IsNot Nothing AndAlso CInt(cmbPagamentoConfigura.SelectedValue) > 0 Then
                .PagamentoConfiguraFornitore = CInt(cmbPagamentoConfigura.SelectedValue)
            End If
            .ShowDialog()
            If .bSeleziona Then
                ' A new invoice takes FattureLastID and gets a new row in dtFatture. With
                ' FattureLastID at 7, it becomes ID 7 and the counter moves to 8, so invoices
                ' added before saving get distinct IDs.
                If .Fattura.ID = 0 Then
                    .Fattura.ID = FattureLastID
                    FattureLastID += 1
                    RigaFatturaGrid = dtFatture.Rows.Add()
                Else
                    ' An existing invoice overwrites its row, found by matching ID.
                    For Each Riga As DataRow In dtFatture.Rows
                        If CInt(Riga.Item("ID")) = .Fattura.ID Then
                            RigaFatturaGrid = Riga
                            Exit For
                        End If
                    Next
                End If
                RigaFatturaGrid.Item("ID") = .Fattura.ID
                RigaFatturaGrid.Item("Data") = .Fattura.DataFattura
                RigaFatturaGrid.Item("Numero") = .Fattura.NumeroFattura
                RigaFatturaGrid.Item("IsNotaCredito") = .Fattura.IsNotaCredito
                RigaFatturaGrid.Item("Descrizione") = .Fattura.Descrizione
                RigaFatturaGrid.Item("ImportoFattura") = .Fattura.ImportoFattura
                RigaFatturaGrid.Item("Materiali") = .Fattura.Materiali
                RigaFatturaGrid.Item("IvaAliquota") = .Fattura.AliquotaIVA
                RigaFatturaGrid.Item("RitenutaAliquota") = .Fattura.AliquotaRitenuta
                RigaFatturaGrid.Item("PagamentiRiferimenti") = .Fattura.PagamentiRiferimenti
                RigaFatturaGrid.Item("Elimina") = False
                ' Credit notes are stored with negated amounts, so the grid shows them as negative
                ' values.
                If .Fattura.IsNotaCredito Then
                    RigaFatturaGrid.Item("Imponibile") = -.Fattura.Imponibile
                    RigaFatturaGrid.Item("Iva") = -.Fattura.ImportoIVA
                    RigaFatturaGrid.Item("Ritenuta") = -.Fattura.Ritenuta
                    RigaFatturaGrid.Item("Importo") = -.Fattura.TotaleFattura
                Else
                    RigaFatturaGrid.Item("Imponibile") = .Fattura.Imponibile
                    RigaFatturaGrid.Item("Iva") = .Fattura.ImportoIVA
                    RigaFatturaGrid.Item("Ritenuta") = .Fattura.Ritenuta
                    RigaFatturaGrid.Item("Importo") = .Fattura.TotaleFattura
                End If
                ' The dictionary keeps one list per invoice. The old entry is replaced, and the
                ' dialog's payment list is saved on the next SALVA.
                If PagamentiFatture.ContainsKey(.Fattura.ID) Then
                    PagamentiFatture.Remove(.Fattura.ID)
                End If
                PagamentiFatture.Add(.Fattura.ID, .PagamentiFattura)
                bModifica = True
            End If
        End With

    End Sub
End Class
