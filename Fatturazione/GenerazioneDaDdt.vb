' Lets the user turn DDT documents (IsDdt True, empty DocumentoRiferimenti) dated within a chosen
' range into invoices, one for each customer checked in a tree, and then show, print or export
' those invoices as PDF. Form_Load builds every control, and once _HasLoad is set, GenerateTree
' fills tvwClienti; later changes to either date box or to the archive combo rebuild it. Pressing
' VIDEO, STAMPA or PDF runs tlbStandard_ButtonClick, which settles the starting invoice number,
' merges each customer's DDT lines and VAT amounts into a new DocumentoClass, links the invoice
' and its DDTs to each other, saves them, then groups the invoices and opens one report per group.
' GetSituazionePagamenti fills PagamentiScadutiList and PagamentiSituazioneList, which the form
' hands to each report. ConfigurazioniSoftware must be set before the form loads, since loading
' reads it at once and passes it to each Gestione helper.
Imports System.Globalization
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Configurazioni
Imports FunzioniComuni
Imports Reports
Imports DevComponents.DotNetBar
Imports Pagamenti

Public Class GenerazioneDaDdt
    Inherits Configurazioni.MyForm

    ''' <summary>
    ''' Backing field for ConfigurazioniSoftware. Form_Load dereferences it on its first statements
    ''' and copies it into each Gestione helper, so it has to be assigned before the form loads;
    ''' left as Nothing, the first With block raises a NullReferenceException.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Private ReadOnly FunzioniStringhe As New FormattaStringhe
    Private ReadOnly FunzioniFiles As New GestioneFiles

    ''' <summary>
    ''' The first row panel holds the date range, the archive selector and the hidden number box.
    ''' panelParametri_Row2 sits one row below it with the emission type and ordering combos, and
    ''' ConfiguraOggetti centres both panels horizontally once the form width is known.
    ''' </summary>
    Private ReadOnly panelParametri_Row1 As New MyPanel
    Private ReadOnly panelParametri_Row2 As New MyPanel
    Private ReadOnly lblDataDa As New MyLabel
    Private ReadOnly lblDataA As New MyLabel
    Private ReadOnly lblNumero As New MyLabel
    Private ReadOnly txtDataDa As New MyDateBox
    Private ReadOnly txtDataA As New MyDateBox
    Private ReadOnly txtNumero As New MyNumericBox
    Private ReadOnly cmbTipoEmissione As New MyComboBox
    Private ReadOnly lblOrdineFattureAutomatiche As New MyLabel
    Private ReadOnly cmbOrdineFattureAutomatiche As New MyComboBox
    Private ReadOnly lblArchivioRiferimento As New MyLabel
    Private ReadOnly cmbArchivioRiferimento As New MyComboBox

    Private ReadOnly GlobalGestione As New GlobalCollections
    Private ReadOnly cmbGiornoFatturazione As New MyComboBox

    ''' <summary>
    ''' Holds one root node per distinct customer. Each node's Tag is the ClienteClass it stands
    ''' for, and its ImageKey, "ON" or "OFF", is the check state that tlbStandard_ButtonClick reads
    ''' to decide which customers get an invoice.
    ''' </summary>
    Private ReadOnly tvwClienti As New TreeView
    Private ReadOnly lblData As New MyLabel
    ''' <summary>
    ''' Date shown beside the tree. Its value, taken at noon, becomes the date of every generated
    ''' invoice, and its plain value is written as the reference date onto each billed DDT.
    ''' </summary>
    Private ReadOnly txtData As New MyDateBox
    Private ReadOnly btnAnnulla As New MyButton

    Private ReadOnly panelCorpoFattura As New MyPanel
    Private ReadOnly lblCorpoFattura As New MyLabel
    Private ReadOnly txtCorpoFattura As New MyTextBox
    Private ReadOnly lblCampiSpeciali As New MyLabel
    Private ReadOnly cmbCampiSpeciali As New MyComboBox
    Private ReadOnly btnCampiSpeciali As New MyButton
    ''' <summary>
    ''' Special fields for the invoice body text. Each item's Descrizione is listed in
    ''' cmbCampiSpeciali, and the archive handler replaces each item's Key with its Descrizione;
    ''' Form_Load reassigns the list from GlobalGestione.
    ''' </summary>
    Private GlobalParametriCorpoFattura As New List(Of GenericListClass)

    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    Private ReadOnly tlbBtnVideo As New MyToolBarButton
    Private ReadOnly tlbBtnStampante As New MyToolBarButton
    Private ReadOnly tlbBtnPdf As New MyToolBarButton
    Private ReadOnly tlbBtnOpzioni As New MyToolBarButton

    ''' <summary>
    ''' Last imponibile, VAT and total computed by ImportiInFattura, which is the only code that
    ''' writes these three fields.
    ''' </summary>
    Private Imponibile_Fattura As Double = 0
    Private IVA_Fattura As Double = 0
    Private Totale_Fattura As Double = 0

    ''' <summary>
    ''' When True, each generated invoice also gets payment due dates saved through
    ''' GestionePagamenti, and the flag is handed on to the options dialog and to every report.
    ''' </summary>
    Private _VisualizzaPagamenti As Boolean = False
    ''' <summary>
    ''' Keyed by ClienteID. Each list holds that customer's unpaid payments that are at least
    ''' Fattura_Pagamenti_GiorniInsoluti days past due. Filled by GetSituazionePagamenti and passed
    ''' to every report.
    ''' </summary>
    Private ReadOnly PagamentiScadutiList As New Dictionary(Of Int32, List(Of PagamentoClass))
    ''' <summary>
    ''' Keyed by the same ClienteID values as PagamentiScadutiList and filled in step with it: 0
    ''' when the customer has loaded payments but none overdue, 2 once any of them is overdue.
    ''' </summary>
    Private ReadOnly PagamentiSituazioneList As New Dictionary(Of Int32, Int32)

    Private ReadOnly GestioneFatture As New Configurazioni.Fatture
    Private ReadOnly GestioneClienti As New Configurazioni.Clienti
    Private ReadOnly GestioneAmmministratori As New Configurazioni.Amministratori
    Private ReadOnly GestionePagamentiConfigura As New Configurazioni.PagamentiConfigura
    Private ReadOnly GestionePagamenti As New Configurazioni.Pagamenti
    Private ReadOnly GestioneClientiArchiviRiferimento As New Configurazioni.ClientiArchiviRiferimento
    Private ReadOnly GestioneCodiciIva As New Configurazioni.CodiciIva

    ''' <summary>
    ''' VAT code with ID 1, loaded in Form_Load. ImportiInFattura uses its Codice, Sigla and print
    ''' text for the single amount line it builds.
    ''' </summary>
    Private CodiceIvaStd As CodiceIvaClass

    ''' <summary>
    ''' Stays False while Form_Load creates controls, so GenerateTree does nothing if a date box or
    ''' the archive combo raises its change event while receiving its starting value. It is set to
    ''' True just before the first real tree build.
    ''' </summary>
    Private _HasLoad As Boolean = False

    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by the caller before showing the form. It is read on each generation and passed to the
    ''' options dialog and the reports.
    ''' </summary>
    Public Property VisualizzaPagamenti() As Boolean
        Get
            Return _VisualizzaPagamenti
        End Get
        Set(ByVal Value As Boolean)
            _VisualizzaPagamenti = Value
        End Set
    End Property

    ''' <summary>
    ''' Handlers are attached before any value is set, so the date boxes' and archive combo's change
    ''' events can fire during loading; _HasLoad keeps those early calls from building the tree.
    ''' Controls get row and column slots through PosizioneRiga and PosizioneColonna. Most slots are
    ''' derived from the left neighbour's slot, so inserting a control means shifting the ones after
    ''' it.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Me.Load
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnCampiSpeciali.Click, AddressOf btnCampiSpeciali_Click
        AddHandler txtDataDa.TextChanged, AddressOf txtData_TextChanged
        AddHandler txtDataA.TextChanged, AddressOf txtData_TextChanged
        AddHandler cmbArchivioRiferimento.SelectedIndexChanged, AddressOf cmbArchivioRiferimento_SelectedIndexChanged
        AddHandler tvwClienti.NodeMouseClick, AddressOf tvwClienti_NodeMouseClick
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while its controls are built and measured, and is shown again as
        ' the last step of this method.
        Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Me.Text = .DescrizioniInLingua(1415) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        ' Every Gestione helper gets the same settings object before any of them is called;
        ' GetCodiceIva_ByID and GetArchiviRiferimento just below depend on it.
        GlobalGestione.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneClienti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneAmmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneFatture.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestionePagamentiConfigura.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestionePagamenti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneClientiArchiviRiferimento.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneCodiciIva.ConfigurazioniSoftware = ConfigurazioniSoftware

        ' ID 1 is looked up once here. ImportiInFattura reads CodiceIvaStd without checking it, so
        ' this lookup has to come before any call to it.
        CodiceIvaStd = GestioneCodiciIva.GetCodiceIva_ByID(1)

        With tlbStandard
            With .Buttons
                .Add(tlbBtnHelp)
                .Add(tlbBtnVideo)
                .Add(tlbBtnStampante)
                .Add(tlbBtnPdf)
                .Add(tlbBtnOpzioni)
            End With
            .ImageList = ConfigurazioniSoftware.imlStandard
        End With

        ' The Tag strings are the keys that tlbStandard_ButtonClick switches on, so renaming one
        ' means changing the matching Case as well; ImageKey picks the icon from imlStandard.
        With tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = 146
            .Tag = "HELP"
        End With

        With tlbBtnVideo
            .ImageKey = "VIDEO"
            .IndiceDescrizione = 93
            .Tag = "VIDEO"
        End With

        With tlbBtnStampante
            .ImageKey = "STAMPA"
            .IndiceDescrizione = 94
            .Tag = "STAMPA"
        End With

        With tlbBtnPdf
            .ImageKey = "PDF"
            .IndiceDescrizione = 783
            .Tag = "PDF"
        End With

        With tlbBtnOpzioni
            .ImageKey = "OPZIONI"
            .IndiceDescrizione = 54
            .Tag = "OPZIONI"
        End With

        Controls.Add(tlbStandard)

        panelParametri_Row1.PosizioneRiga = 1
        Controls.Add(panelParametri_Row1)

        With lblDataDa
            .IndiceDescrizione = 1216
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelParametri_Row1.Controls.Add(lblDataDa)
        End With

        With txtDataDa
            .PosizioneRiga = lblDataDa.PosizioneRiga
            .PosizioneColonna = lblDataDa.PosizioneColonna + 1

            ' First day of the previous month. The shifted date supplies both year and month, so
            ' the year change is handled: run on the 10th of January, the shift lands in December
            ' of the year before, and the range starts on the 1st of that December.
            .Value = New Date(Year(DateAdd(DateInterval.Month, -1, Now.Date)), Month(DateAdd(DateInterval.Month, -1, Now.Date)), 1)
            panelParametri_Row1.Controls.Add(txtDataDa)
        End With

        With lblDataA
            .IndiceDescrizione = 1217
            .PosizioneRiga = lblDataDa.PosizioneRiga
            .PosizioneColonna = txtDataDa.PosizioneColonna + 1
            panelParametri_Row1.Controls.Add(lblDataA)
        End With


        With txtDataA
            .PosizioneRiga = lblDataA.PosizioneRiga
            .PosizioneColonna = lblDataA.PosizioneColonna + 1
            ' Last day of the month chosen above, from DaysInMonth. A February in a leap year
            ' gives the 29th, other Februaries the 28th, and other months their 30th or 31st.
            .Value = New Date(txtDataDa.Value.Year, txtDataDa.Value.Month, DateTime.DaysInMonth(txtDataDa.Value.Year, txtDataDa.Value.Month))
            panelParametri_Row1.Controls.Add(txtDataA)
        End With

        ' The archive label and combo are created only when multi-archive customer handling is on.
        ' Otherwise they are never added to the panel, and the visibility code further down only
        ' touches detached controls.
        If ConfigurazioniSoftware.CurrentOptions.ClientiGestioneMultiArchivio = True Then
            With lblArchivioRiferimento
                .IndiceDescrizione = 1234
                .PosizioneRiga = lblDataA.PosizioneRiga
                .PosizioneColonna = txtDataA.PosizioneColonna + 1
                panelParametri_Row1.Controls.Add(lblArchivioRiferimento)
            End With


            With cmbArchivioRiferimento
                .PosizioneRiga = lblArchivioRiferimento.PosizioneRiga
                .PosizioneColonna = lblArchivioRiferimento.PosizioneColonna + 1
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Width = My.Computer.Screen.Bounds.Width * 0.25

                ' Archive names are listed in the order GetArchiviRiferimento returns them. The
                ' selection handler treats index 0 differently from every later index.
                For Each Descrizione As String In GestioneClienti.GetArchiviRiferimento(True)
                    cmbArchivioRiferimento.Items.Add(Descrizione)
                Next

                panelParametri_Row1.Controls.Add(cmbArchivioRiferimento)
            End With
        End If

        ' The number label and box start hidden. tlbStandard_ButtonClick reveals them when the
        ' user declines the proposed first number and hides them again once a number passes its
        ' check. Their visibility therefore also tells the next press whether a number has already
        ' been chosen.
        With lblNumero
            .IndiceDescrizione = 122
            .PosizioneRiga = lblDataA.PosizioneRiga + 1
            .Visible = False
            panelParametri_Row1.Controls.Add(lblNumero)
        End With

        With txtNumero
            .PosizioneRiga = lblNumero.PosizioneRiga
            .Definisci_Limiti(9999999, 0, 0)
            .Visible = False
            panelParametri_Row1.Controls.Add(txtNumero)
        End With

        panelParametri_Row2.PosizioneRiga = panelParametri_Row1.PosizioneRiga + 1
        Controls.Add(panelParametri_Row2)

        With cmbTipoEmissione
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = My.Computer.Screen.Bounds.Width * 0.2
            panelParametri_Row2.Controls.Add(cmbTipoEmissione)

            ' ID 0 and ID 1 are the values the generation loop branches on. With 0, every DDT gets
            ' its own header line and every body and material line stays separate. With 1, a
            ' single header line lists all the DDTs and equal lines are merged.
            Dim GenericTable As New List(Of GenericListClass)
            Dim gc_Accorpata As New GenericListClass
            gc_Accorpata.ID = 0
            gc_Accorpata.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1416)
            GenericTable.Add(gc_Accorpata)

            Dim gc_Separata As New GenericListClass
            gc_Separata.ID = 1
            gc_Separata.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1417)
            GenericTable.Add(gc_Separata)

            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .DataSource = GenericTable

            ' Preselects the saved emission type. Pressing VIDEO, STAMPA or PDF saves the current
            ' choice back into the options.
            .SelectedValue = ConfigurazioniSoftware.CurrentOptions.TipoEmissioneFattureDaDDT
        End With

        With lblOrdineFattureAutomatiche
            .IndiceDescrizione = 739
            .PosizioneRiga = cmbTipoEmissione.PosizioneRiga
            .PosizioneColonna = cmbTipoEmissione.PosizioneColonna + 1
            panelParametri_Row2.Controls.Add(lblOrdineFattureAutomatiche)
        End With

        With cmbOrdineFattureAutomatiche
            .PosizioneRiga = lblOrdineFattureAutomatiche.PosizioneRiga
            .PosizioneColonna = lblOrdineFattureAutomatiche.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = My.Computer.Screen.Bounds.Width * 0.2
            panelParametri_Row2.Controls.Add(cmbOrdineFattureAutomatiche)

            ' IDs 0 to 3 are read back by DirectCast into OrdineFattureAutomaticheEnum. They must
            ' match that enum's underlying values, or the saved order and the sort used later will
            ' differ from the label the user picked.
            Dim GenericTable As New List(Of GenericListClass)

            Dim gc_NomeCliente As New GenericListClass
            gc_NomeCliente.ID = 0
            gc_NomeCliente.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(843)
            GenericTable.Add(gc_NomeCliente)

            Dim gc_NomeAmministratore As New GenericListClass
            gc_NomeAmministratore.ID = 1
            gc_NomeAmministratore.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(844)
            GenericTable.Add(gc_NomeAmministratore)

            Dim gc_CodiceCliente As New GenericListClass
            gc_CodiceCliente.ID = 2
            gc_CodiceCliente.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(741)
            GenericTable.Add(gc_CodiceCliente)

            Dim gc_CodiceFattura As New GenericListClass
            gc_CodiceFattura.ID = 3
            gc_CodiceFattura.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(740)
            GenericTable.Add(gc_CodiceFattura)

            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .DataSource = GenericTable

            ' CInt turns the saved enum into the integer held in the combo's ID column, so that
            ' the matching entry is selected.
            .SelectedValue = CInt(ConfigurazioniSoftware.CurrentOptions.OrdineFattureAutomatiche)
        End With

        ' The invoice body panel starts hidden; the archive selection handler is the only code
        ' that changes its visibility.
        With panelCorpoFattura
            .Visible = False
            Controls.Add(panelCorpoFattura)
        End With

        With lblCorpoFattura
            .IndiceDescrizione = 89
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelCorpoFattura.Controls.Add(lblCorpoFattura)
        End With

        ' Monospaced, multiline, limited to 500 characters and four times the normal height.
        ' Form_KeyPress leaves Enter alone in this box so that it can insert line breaks.
        With txtCorpoFattura
            .PosizioneRiga = lblCorpoFattura.PosizioneRiga
            .Font = New Font("Lucida Console", 10, FontStyle.Regular, GraphicsUnit.Point)
            .Multiline = True
            .Definisci_MaxLenght(500)
            .Height = (.Height * 4)
            panelCorpoFattura.Controls.Add(txtCorpoFattura)
        End With

        lblCampiSpeciali.IndiceDescrizione = 134

        panelCorpoFattura.Controls.Add(lblCampiSpeciali)

        ' Only each parameter's Descrizione goes into the combo, so btnCampiSpeciali_Click appends
        ' the description text and not the Key.
        GlobalParametriCorpoFattura = GlobalGestione.LoadParametriCorpoFattura(False)
        With cmbCampiSpeciali
            .PosizioneRiga = lblCorpoFattura.PosizioneRiga
            Dim MaxLen As Int32 = 0
            For Each G As GenericListClass In GlobalParametriCorpoFattura
                .Items.Add(G.Descrizione)
                If G.Descrizione.Trim.Length > MaxLen Then
                    MaxLen = G.Descrizione.Trim.Length
                End If
            Next
            .Definisci_MaxLenght(15)
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        panelCorpoFattura.Controls.Add(cmbCampiSpeciali)

        btnCampiSpeciali.IndiceDescrizione = 135

        panelCorpoFattura.Controls.Add(btnCampiSpeciali)

        ' Any value other than "*" is forced into the combo, and the selector is hidden. Otherwise
        ' the first entry is selected when there is one. Either assignment can raise
        ' SelectedIndexChanged; that does no harm here, because _HasLoad is still False.
        If ConfigurazioniSoftware.CurrentOptions.ClientiGestioneMultiArchivio_ArchivioSelecetd <> "*" Then
            cmbArchivioRiferimento.Text = ConfigurazioniSoftware.CurrentOptions.ClientiGestioneMultiArchivio_ArchivioSelecetd
            cmbArchivioRiferimento.Visible = False
            lblArchivioRiferimento.Visible = False
        Else
            If cmbArchivioRiferimento.Items.Count = 0 Then
                cmbArchivioRiferimento.Visible = False
                lblArchivioRiferimento.Visible = False
            Else
                cmbArchivioRiferimento.SelectedIndex = 0
                cmbArchivioRiferimento.Visible = True
                lblArchivioRiferimento.Visible = True
            End If
        End If

        With cmbGiornoFatturazione
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Visible = False
            Controls.Add(cmbGiornoFatturazione)
        End With

        With cmbGiornoFatturazione
            .DisplayMember = "Descrizione"
            .ValueMember = "Key"
            .DataSource = GlobalGestione.LoadGiorniFatturazione(True)
        End With

        ' The tree is half the screen wide, and its height is 480 scaled by the screen height
        ' factor. ConfiguraOggetti places everything to its right and below it from these sizes.
        With tvwClienti
            .ImageList = ConfigurazioniSoftware.imlCheck
            .Height = 480 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = My.Computer.Screen.Bounds.Width * 0.5
            Controls.Add(tvwClienti)
        End With

        btnAnnulla.IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla
        Controls.Add(btnAnnulla)

        ' Setting _HasLoad here, after every filter control exists, makes this GenerateTree call
        ' the first one that does any work. From now on every date change rebuilds the tree.
        _HasLoad = True
        GenerateTree()

        lblData.IndiceDescrizione = 97
        Controls.Add(lblData)
        Controls.Add(txtData)

        ' Runs after every control has been added, because each position it sets is computed from
        ' the sizes and positions of controls placed before it.
        ConfiguraOggetti()

        Visible = True
    End Sub

    ''' <summary>
    ''' Enter acts like Tab by sending a Tab key, except in the multiline body text box, where Enter
    ''' has to stay a line break.
    ''' </summary>
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
        Handles Me.KeyPress
        If (ActiveControl Is txtCorpoFattura) = False Then
            If e.KeyChar = Chr(13) Then
                System.Windows.Forms.SendKeys.Send(Chr(9))
            End If
        End If
    End Sub

    ''' <summary>
    ''' The help key opens the Italian topic only when the user language is exactly "ITALIANO", and
    ''' the English topic otherwise, the same as the HELP toolbar button.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Fatture Automatiche")
            Else
                ConfigurazioniSoftware.Help_Avvia("Automatic Invoicing")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closing disposes the form directly, so this instance cannot be shown again once it has
    ''' closed.
    ''' </summary>
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) _
        Handles Me.FormClosing
        Dispose()
    End Sub

    ''' <summary>
    ''' Lays out by chaining: each Left or Top below uses controls already placed, so the order of
    ''' these lines matters. The form's own Width and Height come from btnAnnulla's final position.
    ''' Only after that can the row panels be centred and the window centred on screen.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            .ToolTipText = .ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        lblNumero.Left = txtDataDa.Left
        txtNumero.Left = lblNumero.Left + lblNumero.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        tvwClienti.Left = 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        tvwClienti.Top = panelParametri_Row2.Top + panelParametri_Row2.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        lblData.Left = tvwClienti.Left + tvwClienti.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' Centres the label vertically on the tree. A 480-pixel tree and a 20-pixel label give an
        ' offset of (480 - 20) / 2 = 230 from the tree's top.
        lblData.Top = tvwClienti.Top + (tvwClienti.Height - lblData.Height) / 2

        txtData.Left = lblData.Left + lblData.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        txtData.Top = tvwClienti.Top + (tvwClienti.Height - txtData.Height) / 2

        panelCorpoFattura.Top = panelParametri_Row1.Top
        panelCorpoFattura.Left = panelParametri_Row1.Left + panelParametri_Row1.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' The body panel spans from just right of the first row panel to the right edge of
        ' txtData, so the text box and the special field combo have to fit inside that width.
        panelCorpoFattura.Width = txtData.Left + txtData.Width - panelCorpoFattura.Left

        txtCorpoFattura.Left = lblCorpoFattura.Left + lblCorpoFattura.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' Leaves room on the right for cmbCampiSpeciali plus 15 scaled pixels of margin; 5 of
        ' those pixels sit between the text box and the combo.
        txtCorpoFattura.Width = panelCorpoFattura.Width - txtCorpoFattura.Left - cmbCampiSpeciali.Width - 15 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        cmbCampiSpeciali.Left = txtCorpoFattura.Left + txtCorpoFattura.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' The special field label goes above the combo and the button below it, both centred
        ' horizontally on the combo.
        lblCampiSpeciali.Left = cmbCampiSpeciali.Left + (cmbCampiSpeciali.Width - lblCampiSpeciali.Width) / 2
        btnCampiSpeciali.Left = cmbCampiSpeciali.Left + (cmbCampiSpeciali.Width - btnCampiSpeciali.Width) / 2
        lblCampiSpeciali.Top = cmbCampiSpeciali.Top - lblCampiSpeciali.Height - 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        btnCampiSpeciali.Top = cmbCampiSpeciali.Top + lblCampiSpeciali.Height + 15 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' The cancel button sits 20 scaled pixels below the tree, with its right edge aligned to
        ' txtData's right edge.
        btnAnnulla.Top = tvwClienti.Top + tvwClienti.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        btnAnnulla.Left = txtData.Left + txtData.Width - btnAnnulla.Width

        Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' Centring example: a form 1000 wide and a panel 800 wide give Left = (1000 - 800) / 2 =
        ' 100.
        panelParametri_Row1.Left = (Width - panelParametri_Row1.Width) / 2
        panelParametri_Row2.Left = (Width - panelParametri_Row2.Width) / 2

        tlbStandard.ToolTip.Left = Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        CenterToScreen()
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Close()
    End Sub

    ''' <summary>
    ''' Does nothing when no field is chosen. Otherwise it appends the chosen description to the end
    ''' of the body text, clears the combo so the same field can be picked again, and puts the caret
    ''' after the appended text.
    ''' </summary>
    Private Sub btnCampiSpeciali_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If cmbCampiSpeciali.SelectedIndex <> -1 Then
            txtCorpoFattura.Text = txtCorpoFattura.Text & cmbCampiSpeciali.Text
            cmbCampiSpeciali.SelectedIndex = -1
            With txtCorpoFattura
                .Focus()
                .SelectionLength = 0
                .SelectionStart = .Text.Length
            End With
        End If
    End Sub

    ''' <summary>
    ''' Shared by both date boxes. Every text change, typing included, reloads the documents in the
    ''' range and rebuilds the tree, and the rebuilt nodes all start checked again.
    ''' </summary>
    Private Sub txtData_TextChanged(sender As Object, e As EventArgs)
        GenerateTree()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree, then for any index above 0 loads the selected archive's TestoInFattura
    ''' into the body box. Each parameter's Key is replaced by its Descrizione in list order, so
    ''' replacement text that contains a later parameter's Key gets replaced as well.
    ''' </summary>
    Private Sub cmbArchivioRiferimento_SelectedIndexChanged(sender As Object, e As EventArgs)
        GenerateTree()

        If cmbArchivioRiferimento.SelectedIndex > 0 Then
            panelCorpoFattura.Visible = True

            Dim Archivio = GestioneClientiArchiviRiferimento.GetArchivioRiferimento_ByDescrizione(cmbArchivioRiferimento.Text)
            Dim TestoSostituito As String = Archivio.TestoInFattura
            For Each Parametro As GenericListClass In GlobalParametriCorpoFattura
                TestoSostituito = TestoSostituito.Replace(Parametro.Key, Parametro.Descrizione)
            Next

            txtCorpoFattura.Text = TestoSostituito
        Else
            panelCorpoFattura.Visible = False
        End If

        panelCorpoFattura.Visible = False
    End Sub

    ''' <summary>
    ''' Builds the customer list from the documents loaded for the date range. Only DDTs whose
    ''' DocumentoRiferimenti is empty count; generation gives each billed DDT a reference, so billed
    ''' DDTs drop out. Each customer appears once, and every node starts checked ("ON").
    ''' </summary>
    Private Sub GenerateTree()

        If _HasLoad = True Then
            Cursor = Cursors.WaitCursor

            tvwClienti.Visible = False
            tvwClienti.Nodes.Clear()

            Dim AddedClienti As New List(Of String)

            For Each Fattura As DocumentoClass In GestioneFatture.Load(txtDataDa.Value, txtDataA.Value)
                If Fattura.IsDdt = True Then
                    If Fattura.DocumentoRiferimenti.Count = 0 Then
                        Dim Cliente As New ClienteClass
                        ' A positive customer code loads the registered customer. Any other code
                        ' builds a ClienteClass with Codice -1 from the name and administrator
                        ' stored on the document.
                        If Fattura.ClienteCodice > 0 Then
                            Cliente = GestioneClienti.GetCliente_ByCodice(Fattura.ClienteCodice)
                        Else
                            Cliente.Codice = -1
                            Cliente.RagioneSociale = Fattura.ClienteRagioneSociale
                            Cliente.AmministratoreID = Fattura.AmministratoreID
                        End If

                        Dim NewNode As New Configurazioni.MyTreeViewNodeCheck
                        NewNode.Text = Cliente.RagioneSociale
                        NewNode.Tag = Cliente
                        NewNode.ImageKey = "ON"
                        NewNode.SelectedImageKey = "ON"

                        ' Duplicates are checked by code text for registered customers and by
                        ' lowered, trimmed name for the others. Two documents whose names differ
                        ' only in case or outer spaces give one node, showing the first document's
                        ' spelling. A customer whose Codice is neither above 0 nor -1 gets no
                        ' node.
                        If Cliente.Codice > 0 Then
                            If Not AddedClienti.Contains(Cliente.Codice.ToString.Trim) Then
                                AddedClienti.Add(Cliente.Codice.ToString.Trim)
                                tvwClienti.Nodes.Add(NewNode)
                            End If
                        ElseIf Cliente.Codice = -1 Then
                            If Not AddedClienti.Contains(Cliente.RagioneSociale.ToLower.Trim) Then
                                AddedClienti.Add(Cliente.RagioneSociale.ToLower.Trim)
                                tvwClienti.Nodes.Add(NewNode)
                            End If
                        End If
                    End If
                End If
            Next

            tvwClienti.Visible = True
            Cursor = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Any mouse click on a node flips its ImageKey between "ON" and "OFF". SelectedImageKey flips
    ''' with it, so the icon stays correct while the node is selected; other keys are left as they
    ''' are.
    ''' </summary>
    Private Sub tvwClienti_NodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        With e.Node
            If .ImageKey = "OFF" Then
                .ImageKey = "ON"
                .SelectedImageKey = "ON"
            ElseIf .ImageKey = "ON" Then
                .ImageKey = "OFF"
                .SelectedImageKey = "OFF"
            End If
        End With
    End Sub

    ''' <summary>
    ''' Flow for VIDEO, STAMPA and PDF: save the chosen options, settle the starting invoice number,
    ''' build a sorted table of checked customers, generate and save one invoice per customer that
    ''' still has matching DDTs, group the invoices, and open one report per group. FattureData is
    ''' the date in txtData at 12:00.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)

        Select Case e.Button.Tag.ToString
            Case "VIDEO", "STAMPA", "PDF"

                Cursor = Cursors.WaitCursor

                ' The dropdown choices become the saved defaults before generation, so they are
                ' kept even when the run stops at the number check below.
                ConfigurazioniSoftware.CurrentOptions.TipoEmissioneFattureDaDDT = DirectCast(cmbTipoEmissione.SelectedValue, Integer)
                ConfigurazioniSoftware.CurrentOptions.OrdineFattureAutomatiche = DirectCast(cmbOrdineFattureAutomatiche.SelectedValue, Configurazioni.Opzioni.OrdineFattureAutomaticheEnum)
                ConfigurazioniSoftware.CurrentOptions.Save()

                ' The payment situation is reloaded on a press only when payments are shown and
                ' printing the situation is enabled. Otherwise the dictionaries keep whatever they
                ' held before, which may be nothing.
                If VisualizzaPagamenti = True AndAlso _
                        ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_StampaSituazione = True Then
                    GetSituazionePagamenti()
                End If

                'imposto la data con la data selezionata dall'utente
                Dim FattureData As Date = New Date(txtData.Value.Year, txtData.Value.Month, txtData.Value.Day, 12, 0, 0, New GregorianCalendar)

                'Devo dare comunque la possibilità di definire un numero fattura ---> INZIO
                FunzioniFiles.Directory.Create(ConfigurazioniSoftware.PercorsoFilesDB & FattureData.Year)

                ' A hidden number box means no number has been chosen on this form yet. A result
                ' of 1 from FattureConDataNumeroSuperiore with number 0 ends the run with a
                ' warning; otherwise TrovaPrimoNumero proposes a number for the invoice's year and
                ' month.
                If txtNumero.Visible = False Then

                    Dim Tmp1 As Int32 = GestioneFatture.FattureConDataNumeroSuperiore(FattureData, 0, "", False, False, False)
                    If Tmp1 = 1 Then
                        MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(138) & System.Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(145), _
                                        ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Cursor = Cursors.Default
                        Exit Sub
                    End If
                    ' The proposed number goes into the still-hidden box, and both the check below
                    ' and the generation loop read it from there.
                    txtNumero.Text = GestioneFatture.TrovaPrimoNumero(FattureData.Year, FattureData.Month, "", False, False, False).ToString
                    ' No is the default button. Answering No reveals the number box and ends the
                    ' run, so the user can type a number and press again; that next press skips
                    ' this block and goes straight to the check below.
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(142) & " " & txtNumero.Text & System.Environment.NewLine & _
                                       ConfigurazioniSoftware.DescrizioniInLingua(143) & System.Environment.NewLine & System.Environment.NewLine & _
                                       ConfigurazioniSoftware.DescrizioniInLingua(278), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), _
                                       MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                        lblNumero.Visible = True
                        txtNumero.Visible = True
                        Cursor = Cursors.Default
                        Exit Sub
                    End If
                End If


                ' The number in txtNumero, whether proposed or typed, is checked against the
                ' invoice date. Integer.Parse requires the box to hold an integer; any other text
                ' raises a FormatException here.
                Dim Tmp As Int32 = GestioneFatture.FattureConDataNumeroSuperiore(FattureData, Integer.Parse(txtNumero.Text), "", False, False, False)

                ' A result of 1 ends the run like the check above. A result of 2 or 3 shows a
                ' message with the number, focuses the box and ends the run. Any other result
                ' hides the number controls, so the following press proposes a fresh number.
                Select Case Tmp
                    Case 1
                        MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(138) & System.Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(145), _
                                        ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Cursor = Cursors.Default
                        Exit Sub
                    Case 2, 3
                        MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(144) & " " & txtNumero.Text & " !", _
                                        ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        txtNumero.Focus()
                        Cursor = Cursors.Default
                        Exit Sub
                    Case Else
                        lblNumero.Visible = False
                        txtNumero.Visible = False
                End Select

                ' With DecimaliArrotondamentoIVA set to 2 this builds "#,##0.00"; with 0 the
                ' string stays empty.
                Dim ValoreStringa_ As String = ""
                If ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA > 0 Then ValoreStringa_ = "#,##0." & FunzioniStringhe.String_Repeat("0", ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)

                ' Sort expression for the DataView below. Any order value other than the three
                ' named ones sorts by business name.
                Dim StrOrder As String
                If ConfigurazioniSoftware.CurrentOptions.OrdineFattureAutomatiche = Configurazioni.Opzioni.OrdineFattureAutomaticheEnum.NomeAmministratore_NomeCliente Then
                    StrOrder = "AmministratoreDescrizione, ClienteCodice"
                ElseIf ConfigurazioniSoftware.CurrentOptions.OrdineFattureAutomatiche = Configurazioni.Opzioni.OrdineFattureAutomaticheEnum.NomeAmministratore_RagioneSociale Then
                    StrOrder = "AmministratoreDescrizione, ClienteRagioneSociale"
                ElseIf ConfigurazioniSoftware.CurrentOptions.OrdineFattureAutomatiche = Configurazioni.Opzioni.OrdineFattureAutomaticheEnum.CodiceCliente Then
                    StrOrder = "ClienteCodice"
                Else
                    StrOrder = "ClienteRagioneSociale"
                End If

                ' One row per checked node, holding the fields that the sort expressions name.
                ' Unchecked nodes get no row and so no invoice.
                Dim DtbClienti As New DataTable
                With DtbClienti.Columns
                    .Add("AmministratoreDescrizione", GetType(String))
                    .Add("ClienteCodice", GetType(Int32))
                    .Add("ClienteRagioneSociale", GetType(String))
                End With

                For Each Fn As Configurazioni.MyTreeViewNodeCheck In tvwClienti.Nodes
                    If Fn.ImageKey = "ON" Then
                        Dim tmpCliente = CType(Fn.Tag, ClienteClass)
                        With DtbClienti.Rows.Add
                            .Item("ClienteCodice") = tmpCliente.Codice
                            .Item("ClienteRagioneSociale") = tmpCliente.RagioneSociale

                            ' Customers without an administrator get an empty string, which an
                            ' ascending sort puts before every named administrator.
                            If tmpCliente.AmministratoreID > 0 Then
                                .Item("AmministratoreDescrizione") = GestioneAmmministratori.GetAmministratore_ByParameter(tmpCliente.AmministratoreID, "", "", "", "", "").Descrizione
                            Else
                                .Item("AmministratoreDescrizione") = String.Empty
                            End If

                        End With

                    End If
                Next

                ' FattureList collects the generated invoices for output. FattureGeneratedList is
                ' cleared for each customer and then holds that customer's DDTs.
                Dim FattureList As New List(Of DocumentoClass)
                Dim FattureGeneratedList As New List(Of DocumentoClass)
                For Each DcV As DataRowView In New DataView(DtbClienti, "", StrOrder, DataViewRowState.CurrentRows)

                    FattureGeneratedList.Clear()
                    ' For each customer, the documents in the range are loaded again and filtered
                    ' with the same IsDdt and empty-reference test that GenerateTree uses.
                    For Each Fa As DocumentoClass In GestioneFatture.Load(txtDataDa.Value, txtDataA.Value)
                        If Fa.IsDdt = True AndAlso Fa.DocumentoRiferimenti.Count = 0 Then
                            ' A DDT with code 0 is matched by business name, trimmed and
                            ' case-insensitive, so " abc " matches a row named "ABC". Any other
                            ' DDT is matched when its code equals the row's ClienteCodice.
                            If Fa.ClienteCodice = 0 AndAlso DcV.Item("ClienteRagioneSociale").ToString.Trim.ToLower = Fa.ClienteRagioneSociale.Trim.ToLower Then
                                FattureGeneratedList.Add(Fa)
                            Else
                                If Fa.ClienteCodice = DirectCast(DcV.Item("ClienteCodice"), Integer) Then
                                    FattureGeneratedList.Add(Fa)
                                End If
                            End If
                        End If
                    Next

                    ' A customer with no matching DDTs gets no invoice and uses up no number.
                    If FattureGeneratedList.Count > 0 Then
                        Dim tmpCliente As New ClienteClass
                        ' For a row whose code is not positive, tmpCliente stays a new, empty
                        ' ClienteClass; its only later use is the payment schedule.
                        If DirectCast(DcV.Item("ClienteCodice"), Integer) > 0 Then
                            tmpCliente = GestioneClienti.GetCliente_ByCodice(DirectCast(DcV.Item("ClienteCodice"), Integer))
                        End If

                        ' Builds the invoice header: date, the current number, a free ID for the
                        ' invoice's year and month, and the customer data. That data comes from
                        ' the registry for registered customers and from the first matched DDT
                        ' otherwise.
                        Dim FatturaGenerata As New DocumentoClass
                        With FatturaGenerata
                            .Data = FattureData
                            .Numero = Int32.Parse(txtNumero.Text)
                            .ID = GestioneFatture.GetFreeID(FattureData.Year, FattureData.Month)
                            .IsProForma = False
                            .IsNotaAccredito = False
                            .ClienteCodice = DirectCast(DcV.Item("ClienteCodice"), Integer)
                            .ClienteRagioneSociale = DcV.Item("ClienteRagioneSociale").ToString
                            If .ClienteCodice > 0 Then
                                .ClienteCodiceFiscale = tmpCliente.CodiceFiscale
                                .ClientePartitaIVA = tmpCliente.PartitaIVA
                                .ClienteIndirizzo = tmpCliente.Indirizzo
                                .ClienteCAP = tmpCliente.CAP
                                .ClienteCitta = tmpCliente.Citta
                                .ClienteProvincia = tmpCliente.Provincia
                                ' The payment wording is the customer's own only when
                                ' HasDicituraPagamentiPersonalizzata is True; otherwise it is the
                                ' standard wording.
                                If tmpCliente.HasDicituraPagamentiPersonalizzata = False Then
                                    .PagamentoDescrizione = ConfigurazioniSoftware.CurrentOptions.DicituraPagamentoStandard
                                Else
                                    .PagamentoDescrizione = tmpCliente.PagamentoDescrizione
                                End If
                                .HasStampaPagamenti = tmpCliente.HasStampaPagamenti

                                ' VAT wording priority: RegimeFiscale 1 or 2 uses
                                ' RegimeFiscaleTesto, else the customer's IvaDicitura if not
                                ' empty, else the standard wording if not empty. With all three
                                ' empty, IvaDicitura keeps whatever a new DocumentoClass holds.
                                If ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 1 OrElse _
                                   ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 2 Then
                                    .IvaDicitura = ConfigurazioniSoftware.CurrentOptions.RegimeFiscaleTesto
                                ElseIf (tmpCliente.IvaDicitura.Length > 0) Then
                                    .IvaDicitura = tmpCliente.IvaDicitura
                                ElseIf (ConfigurazioniSoftware.CurrentOptions.DicituraIvaStandard.Length > 0) Then
                                    .IvaDicitura = ConfigurazioniSoftware.CurrentOptions.DicituraIvaStandard
                                End If


                                .HasRitenuta = tmpCliente.HasRitenuta
                            Else
                                ' Item 0 is the first matched DDT, in the order Load returned the
                                ' documents.
                                Dim FatturaPrecedente As DocumentoClass = FattureGeneratedList.Item(0)

                                .ClienteCodiceFiscale = FatturaPrecedente.ClienteCodiceFiscale
                                .ClientePartitaIVA = FatturaPrecedente.ClientePartitaIVA
                                .ClienteIndirizzo = FatturaPrecedente.ClienteIndirizzo
                                .ClienteCAP = FatturaPrecedente.ClienteCAP
                                .ClienteCitta = FatturaPrecedente.ClienteCitta
                                .ClienteProvincia = FatturaPrecedente.ClienteProvincia
                                ' An empty payment text on that DDT falls back to the standard
                                ' wording.
                                If FatturaPrecedente.PagamentoDescrizione.Length > 0 Then
                                    .PagamentoDescrizione = FatturaPrecedente.PagamentoDescrizione
                                Else
                                    .PagamentoDescrizione = ConfigurazioniSoftware.CurrentOptions.DicituraPagamentoStandard
                                End If
                                .HasStampaPagamenti = FatturaPrecedente.HasStampaPagamenti
                                If ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 1 OrElse _
                                   ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 2 Then
                                    .IvaDicitura = ConfigurazioniSoftware.CurrentOptions.RegimeFiscaleTesto
                                ElseIf (FatturaPrecedente.IvaDicitura.Length > 0) Then
                                    .IvaDicitura = FatturaPrecedente.IvaDicitura
                                ElseIf (ConfigurazioniSoftware.CurrentOptions.DicituraIvaStandard.Length > 0) Then
                                    .IvaDicitura = ConfigurazioniSoftware.CurrentOptions.DicituraIvaStandard
                                End If

                                .HasRitenuta = FatturaPrecedente.HasRitenuta
                            End If

                        End With

                        ' CorpoFattura's keys decide which lines merge. Numeric progressive
                        ' strings keep lines apart. In merged mode, body text is keyed by its
                        ' lowered description and materials by description#unit price#discount.
                        ' ImportiFattura collects one amount entry per VAT code.
                        Dim CorpoFattura As New Dictionary(Of String, FatturaMaterialeClass)
                        Dim ImportiFattura As New Dictionary(Of Int32, DocumentoImportoClass)

                        Dim CorpoFatturaProgressivo As Int32 = 0

                        ' Read once per invoice from the dropdown. The body and material branches
                        ' below read cmbTipoEmissione again, which gives the same value during the
                        ' run.
                        Dim TipoEmissioneFatture As Int32 = DirectCast(cmbTipoEmissione.SelectedValue, Integer)

                        ' Merged header: the DDT numbers are joined with ", ", the trailing ", "
                        ' is cut off, and the dates of the first and last DDT in list order are
                        ' appended. For DDTs numbered 12 and 15 the middle reads "12, 15". The
                        ' list cannot be empty here because of the Count check above.
                        If TipoEmissioneFatture = 1 Then
                            Dim StrMat As String = ConfigurazioniSoftware.DescrizioniInLingua(1154) _
                                        & " " & ConfigurazioniSoftware.DescrizioniInLingua(1412)

                            For Each ddt As DocumentoClass In FattureGeneratedList
                                StrMat = StrMat & ddt.NumeroComplete & ", "
                            Next
                            StrMat = StrMat.Substring(0, StrMat.Length - 2)
                            StrMat = StrMat & " - " & ConfigurazioniSoftware.DescrizioniInLingua(1418) _
                                                & " " & FattureGeneratedList.Item(0).Data.ToShortDateString _
                                                & " " & ConfigurazioniSoftware.DescrizioniInLingua(1419) _
                                                & " " & FattureGeneratedList.Item(FattureGeneratedList.Count - 1).Data.ToShortDateString

                            Dim fmDDT As New FatturaMaterialeClass
                            fmDDT.MaterialeDescrizione = StrMat

                            CorpoFatturaProgressivo += 1
                            CorpoFattura.Add(CorpoFatturaProgressivo.ToString.Trim, fmDDT)
                        End If

                        ' Separate mode adds one header line per DDT, keyed by
                        ' CorpoFatturaProgressivo, before that DDT's own lines.
                        For Each Ddt As DocumentoClass In FattureGeneratedList
                            If TipoEmissioneFatture = 0 Then

                                Dim fmDDT As New FatturaMaterialeClass
                                fmDDT.MaterialeDescrizione = ConfigurazioniSoftware.DescrizioniInLingua(1154) _
                                                                & " " & ConfigurazioniSoftware.DescrizioniInLingua(1412) & Ddt.NumeroComplete _
                                                                & " " & ConfigurazioniSoftware.DescrizioniInLingua(717) _
                                                                & " " & Ddt.Data.ToShortDateString
                                CorpoFatturaProgressivo += 1
                                CorpoFattura.Add(CorpoFatturaProgressivo.ToString.Trim, fmDDT)

                            End If

                            ' The DDT's body text becomes a line whose total is the DDT's
                            ' InterventiOrdinari. In merged mode, equal texts (ignoring case and
                            ' outer spaces) add up their amounts: 100 and 50 become one line of
                            ' 150, under the first text seen.
                            If Ddt.CorpoFattura.Trim.Length > 0 Then
                                Dim fm As New FatturaMaterialeClass
                                fm.MaterialeDescrizione = Ddt.CorpoFattura.Trim
                                fm.MaterialeImportoTotale = Ddt.InterventiOrdinari
                                If DirectCast(cmbTipoEmissione.SelectedValue, Integer) = 0 Then
                                    CorpoFatturaProgressivo += 1
                                    CorpoFattura.Add(CorpoFatturaProgressivo.ToString.Trim, fm)
                                Else
                                    If Not CorpoFattura.ContainsKey(fm.MaterialeDescrizione.Trim.ToLower) Then
                                        CorpoFattura.Add(fm.MaterialeDescrizione.Trim.ToLower, fm)
                                    Else
                                        With CorpoFattura(fm.MaterialeDescrizione.Trim.ToLower)
                                            .MaterialeImportoTotale += Ddt.InterventiOrdinari
                                        End With
                                    End If
                                End If

                            End If

                            ' Each material is copied into a new object, so merging changes the
                            ' copy and not the DDT's own line. CorpoFatturaProgressivo grows for
                            ' every material in both modes, but merged mode keys materials by
                            ' their content instead.
                            For Each mt As FatturaMaterialeClass In Ddt.Materiali
                                Dim fm As New FatturaMaterialeClass
                                fm.MaterialeCodice = mt.MaterialeCodice
                                fm.MaterialeDescrizione = mt.MaterialeDescrizione
                                fm.MaterialeQuantita = mt.MaterialeQuantita
                                fm.MaterialeImportoUnitario = mt.MaterialeImportoUnitario
                                fm.MaterialeImportoTotale = mt.MaterialeImportoTotale
                                fm.MaterialeSconto = mt.MaterialeSconto
                                fm.MaterialeCodiceIva = mt.MaterialeCodiceIva

                                CorpoFatturaProgressivo += 1
                                If DirectCast(cmbTipoEmissione.SelectedValue, Integer) = 0 Then
                                    CorpoFattura.Add(CorpoFatturaProgressivo.ToString.Trim, fm)
                                Else
                                    ' Equal description, unit price and discount merge: 3 and 2
                                    ' pieces of one item at the same price and discount become one
                                    ' line of 5, with both totals added, and the code and VAT code
                                    ' of the first occurrence are kept. Price and discount enter
                                    ' the key through ToString, so the key text depends on the
                                    ' current culture.
                                    If Not CorpoFattura.ContainsKey( _
                                            mt.MaterialeDescrizione.Trim.ToLower & "#" & mt.MaterialeImportoUnitario.ToString & "#" & mt.MaterialeSconto.ToString) Then
                                        CorpoFattura.Add(mt.MaterialeDescrizione.Trim.ToLower & "#" & mt.MaterialeImportoUnitario.ToString & "#" & mt.MaterialeSconto.ToString, fm)
                                    Else
                                        With CorpoFattura(mt.MaterialeDescrizione.Trim.ToLower & "#" & mt.MaterialeImportoUnitario.ToString & "#" & mt.MaterialeSconto.ToString)
                                            .MaterialeQuantita += mt.MaterialeQuantita
                                            .MaterialeImportoTotale += mt.MaterialeImportoTotale
                                        End With
                                    End If
                                End If
                            Next

                            ' The first amount with a given VAT code copies its code,
                            ' abbreviation, rate, wording and withholding rate. Every amount, the
                            ' first included, then adds its imponibile, VAT and withholding. Two
                            ' DDTs with 100/22 and 50/11 under the same code give one entry of
                            ' 150/33.
                            For Each in_ As DocumentoImportoClass In Ddt.Importi
                                If Not ImportiFattura.ContainsKey(in_.CodiceIva) Then
                                    Dim im As New DocumentoImportoClass
                                    im.CodiceIva = in_.CodiceIva
                                    im.Sigla = in_.Sigla
                                    im.AliquotaIVA = in_.AliquotaIVA
                                    im.IvaDicitura = in_.IvaDicitura
                                    im.AliquotaRitenuta = in_.AliquotaRitenuta
                                    ImportiFattura.Add(in_.CodiceIva, im)
                                End If

                                With ImportiFattura(in_.CodiceIva)
                                    .Imponibile += in_.Imponibile
                                    .ImportoIVA += in_.ImportoIVA
                                    .ImportoRitenuta += in_.ImportoRitenuta
                                End With
                            Next
                        Next

                        For Each fm As FatturaMaterialeClass In CorpoFattura.Values
                            FatturaGenerata.Materiali.Add(fm)
                        Next

                        ' The invoice totals are the sums of the per-code entries. With
                        ' RitenutaFunzione "-" the withholding is subtracted, and with any other
                        ' value it is added: 150 imponibile, 33 VAT and 30 withholding give 153 or
                        ' 213.
                        For Each in1 As DocumentoImportoClass In ImportiFattura.Values
                            FatturaGenerata.Importi.Add(in1)

                            With FatturaGenerata
                                .Imponibile += in1.Imponibile
                                .ImportoIVA += in1.ImportoIVA
                                .Ritenuta += in1.ImportoRitenuta
                                If ConfigurazioniSoftware.CurrentOptions.RitenutaFunzione = "-" Then
                                    .TotaleFattura += in1.Imponibile + in1.ImportoIVA - in1.ImportoRitenuta
                                Else
                                    .TotaleFattura += in1.Imponibile + in1.ImportoIVA + in1.ImportoRitenuta
                                End If
                            End With

                        Next

                        ' Due dates come from the customer's PagamentoConfigurazione, the invoice
                        ' date and the invoice total; for unregistered customers tmpCliente is
                        ' empty. The schedule is saved at once, before the invoice itself is
                        ' saved.
                        If VisualizzaPagamenti = True Then
                            Dim ScadenzeString As New List(Of String)
                            Dim ScadenzeList As New List(Of PagamentoClass)

                            For Each Scad As PagamentoClass In GestionePagamentiConfigura.GetScadenzeConfigura(tmpCliente.PagamentoConfigurazione, FatturaGenerata.Data, FatturaGenerata.TotaleFattura)
                                Scad.DataFattura = FatturaGenerata.Data
                                Scad.DocumentoID = FatturaGenerata.ID
                                Scad.TotaleFattura = FatturaGenerata.TotaleFattura
                                ScadenzeList.Add(Scad)
                                ' Each due date is recorded as the year, "-", then the month
                                ' without padding, so a March due date ends in "-3".
                                ScadenzeString.Add(Scad.DataScadenza.Year.ToString.TrimEnd & "-" & Scad.DataScadenza.Month.ToString.TrimEnd)
                            Next
                            GestionePagamenti.Save(ScadenzeList)

                            FatturaGenerata.PagamentiRiferimenti = ScadenzeString
                        End If

                        'rendo le ddt di origine già fatturate
                        Dim listD As New List(Of DocumentoClass)
                        ' The invoice and all of its DDTs go into one list, so a single
                        ' GestioneFatture.Save call writes them together.
                        listD.Add(FatturaGenerata)
                        For Each Ddt As DocumentoClass In FattureGeneratedList
                            Dim FattRif As New DocumentoRiferimentoClass
                            FattRif.DocumentoRiferimentoID = FatturaGenerata.ID
                            FattRif.DocumentoRiferimentoData = txtData.Value

                            Dim lstFattRif As New List(Of DocumentoRiferimentoClass)
                            lstFattRif.Add(FattRif)
                            ' Each DDT's reference list is replaced by one entry pointing to the
                            ' new invoice ID, dated txtData. That non-empty list is what keeps the
                            ' DDT out of GenerateTree and out of later runs.
                            Ddt.DocumentoRiferimenti = lstFattRif

                            Dim DocRif As New DocumentoRiferimentoClass
                            DocRif.DocumentoRiferimentoID = Ddt.ID
                            DocRif.DocumentoRiferimentoData = Ddt.Data
                            ' The invoice gets one reference per DDT, carrying the DDT's ID and
                            ' date.
                            FatturaGenerata.DocumentoRiferimenti.Add(DocRif)

                            listD.Add(Ddt)
                        Next
                        GestioneFatture.Save(listD)

                        FattureList.Add(FatturaGenerata)

                        ' The next customer's invoice takes the next number with no new check:
                        ' starting from 41, three customers get 41, 42 and 43.
                        txtNumero.Text = (Integer.Parse(txtNumero.Text) + 1).ToString
                    End If
                Next

                ' VIDEO and STAMPA keep the default grouping, which puts all invoices in one
                ' group; the PDF dialog can choose another. The PDF folder defaults to
                ' PercorsoFilesPdf unless PathFatture exists.
                Dim GroupedFatture As New Dictionary(Of String, List(Of DocumentoClass))
                Dim ToPrint As FattureRaggruppamentoSelezione = FattureRaggruppamentoSelezione.TuttiInsieme
                Dim PercorsoPdf As String = ConfigurazioniSoftware.PercorsoFilesPdf
                If FunzioniFiles.Directory.TestaEsistenza(ConfigurazioniSoftware.CurrentOptions.PathFatture) = True Then PercorsoPdf = ConfigurazioniSoftware.CurrentOptions.PathFatture

                ' The dialog's chosen folder and grouping replace the defaults, and the dialog is
                ' disposed right after they are read.
                If e.Button.Tag.ToString = "PDF" Then
                    Dim ParPdf As New ParametriStampaPdf
                    ParPdf.ConfigurazioniSoftware = ConfigurazioniSoftware
                    ParPdf.ShowDialog()
                    PercorsoPdf = ParPdf.PercorsoSalvataggio
                    ToPrint = ParPdf.RaggruppamentoSelezionato
                    ParPdf.Dispose()
                End If

                For Each Fatt As DocumentoClass In FattureList
                    Select Case ToPrint
                        Case FattureRaggruppamentoSelezione.TuttiInsieme
                            ' The key is the year and zero-padded month of the invoice date, for
                            ' example ending in "_03" for March. Every invoice of a run shares
                            ' FattureData, so this grouping always yields a single group.
                            Dim StrFolder As String = FattureData.Year.ToString.Trim & "_" & FattureData.Month.ToString.Trim.PadLeft(2, "0"c)

                            If Not GroupedFatture.ContainsKey(StrFolder) Then
                                GroupedFatture.Add(StrFolder, New List(Of DocumentoClass))
                            End If
                            GroupedFatture.Item(StrFolder).Add(Fatt)

                        ' Registered customers are grouped by code, the others by business name.
                        Case FattureRaggruppamentoSelezione.PerCliente
                            If Fatt.ClienteCodice > 0 Then
                                Dim StrFolder As String = Fatt.ClienteCodice.ToString

                                If Not GroupedFatture.ContainsKey(StrFolder) Then
                                    GroupedFatture.Add(StrFolder, New List(Of DocumentoClass))
                                End If
                                GroupedFatture.Item(StrFolder).Add(Fatt)
                            Else
                                Dim StrFolder As String = Fatt.ClienteRagioneSociale

                                If Not GroupedFatture.ContainsKey(StrFolder) Then
                                    GroupedFatture.Add(StrFolder, New List(Of DocumentoClass))
                                End If
                                GroupedFatture.Item(StrFolder).Add(Fatt)
                            End If

                        Case FattureRaggruppamentoSelezione.PerDittaIntestata
                            Dim StrFolder As String = Fatt.ClienteRagioneSociale

                            If Not GroupedFatture.ContainsKey(StrFolder) Then
                                GroupedFatture.Add(StrFolder, New List(Of DocumentoClass))
                            End If
                            GroupedFatture.Item(StrFolder).Add(Fatt)

                        ' Generated invoices have IsProForma and IsNotaAccredito set to False, so
                        ' the key is just year-number and each invoice forms its own group.
                        Case FattureRaggruppamentoSelezione.PerTipoENumero
                            Dim StrFolder As String = String.Empty
                            If Fatt.IsProForma Then
                                StrFolder = "PF_"
                            ElseIf Fatt.IsNotaAccredito Then
                                StrFolder = "NC_"
                            End If
                            StrFolder = StrFolder & Fatt.Data.Year.ToString & "-" & Fatt.Numero.ToString

                            If Not GroupedFatture.ContainsKey(StrFolder) Then
                                GroupedFatture.Add(StrFolder, New List(Of DocumentoClass))
                            End If
                            GroupedFatture.Item(StrFolder).Add(Fatt)

                        ' Registered customers are grouped by their administrator's description,
                        ' falling back to the customer code when there is no administrator or its
                        ' description is empty. Unregistered customers are grouped by business
                        ' name.
                        Case FattureRaggruppamentoSelezione.PerAmministratore
                            If Fatt.ClienteCodice > 0 Then
                                Dim StrFolder As String = String.Empty
                                Dim tmpCliente As ClienteClass = GestioneClienti.GetCliente_ByCodice(Fatt.ClienteCodice)
                                If tmpCliente.AmministratoreID > 0 Then
                                    StrFolder = GestioneAmmministratori.GetAmministratore_ByParameter(tmpCliente.AmministratoreID, "", "", "", "", "").Descrizione
                                End If

                                If StrFolder.Length = 0 Then StrFolder = Fatt.ClienteCodice.ToString

                                If Not GroupedFatture.ContainsKey(StrFolder) Then
                                    GroupedFatture.Add(StrFolder, New List(Of DocumentoClass))
                                End If
                                GroupedFatture.Item(StrFolder).Add(Fatt)
                            Else
                                Dim StrFolder As String = Fatt.ClienteRagioneSociale

                                If Not GroupedFatture.ContainsKey(StrFolder) Then
                                    GroupedFatture.Add(StrFolder, New List(Of DocumentoClass))
                                End If
                                GroupedFatture.Item(StrFolder).Add(Fatt)
                            End If

                    End Select
                Next

                Dim GestionePagamentiStampa As New Configurazioni.Pagamenti
                GestionePagamentiStampa.ConfigurazioniSoftware = ConfigurazioniSoftware

                ' The PDF files written in this run, so that each group keeps its own file.
                Dim FilePdfScritti As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                ' One report form is shown per group, modally, so the groups are produced one
                ' after another; each form is cleared and disposed once it closes.
                For Each Raggruppamento As String In GroupedFatture.Keys

                    Dim Stampe As New Reports.ReportConfig_New
                    With Stampe
                        .ConfigurazioniSoftware = ConfigurazioniSoftware
                        .ReportName = "FATTURE"
                        .VisualizzaPagamenti = VisualizzaPagamenti

                        'passo la gestione dei pagamenti in modo che carichi
                        'una sola volta le scadenze nel caso di fatture generate automaticamente
                        .GestionePagamenti = GestionePagamentiStampa

                        ' passo solo le fatture selezionate dal DB:
                        Dim DocumentiToPrint As New List(Of DocumentoClass)
                        For Each DocToAdd As DocumentoClass In GroupedFatture(Raggruppamento)
                            DocumentiToPrint.Add(DocToAdd)
                        Next
                        .DocumentiToPrint = DocumentiToPrint

                        .PagamentiScadutiList = PagamentiScadutiList
                        .PagamentiSituazioneList = PagamentiSituazioneList

                        Select Case e.Button.Tag.ToString
                            Case "VIDEO"
                                .TipoDiStampa = ReportConfig_New.valTipoDiStampa.Video
                            Case "PDF"
                                ' The group name is cleaned for use as a file name and cut to 30
                                ' characters. A group whose cleaned name shares the first 30
                                ' characters with an earlier one gets its number among the files of
                                ' this run, so no group overwrites another's file.
                                Dim StrFileName_String As String = FunzioniFiles.File.GetValidName(Raggruppamento)
                                ' A cleaned name of 42 characters keeps only its first 30 before
                                ' ".pdf". PercorsoPdf is joined by plain concatenation, so it has
                                ' to end with a path separator.
                                If StrFileName_String.Length > 30 Then
                                    .FileName = PercorsoPdf & StrFileName_String.Substring(0, 30) & ".pdf"
                                Else
                                    .FileName = PercorsoPdf & StrFileName_String & ".pdf"
                                End If
                                .FileName = FunzioniFiles.File.GetUnusedName(.FileName, FilePdfScritti)

                                .TipoDiStampa = ReportConfig_New.valTipoDiStampa.SoloPDF
                                ' PDF-only output runs with the report window minimized.
                                .WindowState = FormWindowState.Minimized
                            Case Else
                                .TipoDiStampa = ReportConfig_New.valTipoDiStampa.Stampante
                        End Select

                        .ShowDialog()

                        .Controls.Clear()
                        .Dispose()
                    End With
                Next

                Cursor = Cursors.Default
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Fatture Automatiche")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Automatic Invoicing")
                End If
            ' After the options dialog closes, the payment situation is loaded if payments are
            ' shown, printing the situation is now enabled, and nothing has been loaded yet.
            Case "OPZIONI"
                Dim FO As New Opzioni
                FO.ConfigurazioniSoftware = ConfigurazioniSoftware
                FO.VisualizzaPagamenti = VisualizzaPagamenti
                FO.ShowDialog()

                If VisualizzaPagamenti = True AndAlso _
                    ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_StampaSituazione = True AndAlso _
                    PagamentiScadutiList.Count = 0 Then

                    Cursor = Cursors.WaitCursor
                    GetSituazionePagamenti()
                    Cursor = Cursors.Default
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Computes the amounts for a single VAT rate from ordinary work plus materials. When the total
    ''' is positive, it writes them into Fattura as one amount line under CodiceIvaStd and returns
    ''' True. A total of zero or less returns False and leaves Fattura untouched, though the three
    ''' form totals are still updated.
    ''' </summary>
    Private Function ImportiInFattura(ByVal Fattura As DocumentoClass, ByVal ImponibileOrdinario As Double, ByVal AliquotaIVA As Double, _
                                      ByVal ImportoMateriali As Double) As Boolean

        Dim Imponibile As Double = 0
        Dim ImportoIVA As Double = 0
        Dim ImportoRitenuta As Double = 0
        Dim TotaleFattura As Double = 0
        Dim deltaRounding As Double = 0

        With ConfigurazioniSoftware.CurrentOptions

            ' The bias pushes rounding up or down. With 2 decimals, ECCESSO adds 4.9 / 10^3 =
            ' 0.0049, so 10.001 at 22 percent gives 2.20022 + 0.0049 = 2.20512, rounded to 2.21.
            ' DIFETTO gives 2.19532, rounded to 2.20. Any other setting adds nothing.
            If .TipoArrotondamentoIVA = "ECCESSO" Then
                deltaRounding = 4.9 / (10 ^ (.DecimaliArrotondamentoIVA + 1))
            ElseIf .TipoArrotondamentoIVA = "DIFETTO" Then
                deltaRounding = -4.9 / (10 ^ (.DecimaliArrotondamentoIVA + 1))
            End If

            Imponibile = ImponibileOrdinario + ImportoMateriali
            ' Math.Round without a MidpointRounding argument rounds exact halves to the even
            ' digit.
            ImportoIVA = Math.Round((Imponibile * AliquotaIVA) / 100 + deltaRounding, .DecimaliArrotondamentoIVA)

            ' Withholding is applied to every invoice with "SEMPRE", and otherwise only when
            ' Fattura.HasRitenuta is True. It uses the rate in the options and is rounded to the
            ' same number of decimals as VAT.
            If ConfigurazioniSoftware.CurrentOptions.RitenutaApplicazione = "SEMPRE" Then
                ImportoRitenuta = Math.Round(((Imponibile) * .Ritenuta) / 100, .DecimaliArrotondamentoIVA)
            ElseIf Fattura.HasRitenuta = True Then
                ImportoRitenuta = Math.Round(((Imponibile) * .Ritenuta) / 100, .DecimaliArrotondamentoIVA)
            End If

        End With

        If ConfigurazioniSoftware.CurrentOptions.RitenutaFunzione = "-" Then
            TotaleFattura = Imponibile + ImportoIVA - ImportoRitenuta
        Else
            TotaleFattura = Imponibile + ImportoIVA + ImportoRitenuta
        End If

        Imponibile_Fattura = Imponibile
        IVA_Fattura = ImportoIVA
        Totale_Fattura = TotaleFattura

        If Totale_Fattura > 0 Then
            Dim ImportiFattura As New List(Of DocumentoImportoClass)
            Dim ImportoFattura As New DocumentoImportoClass
            With ImportoFattura
                .CodiceIva = CodiceIvaStd.Codice
                .Sigla = CodiceIvaStd.Sigla
                .Imponibile = Imponibile_Fattura
                .AliquotaIVA = AliquotaIVA
                .ImportoIVA = IVA_Fattura
                ' The "<<K1>>" marker in the VAT code's print text is replaced by the rate, so a
                ' rate of 22 prints as "22".
                .IvaDicitura = CodiceIvaStd.DescrizioneStampa.Replace("<<K1>>", .AliquotaIVA.ToString)
                .AliquotaRitenuta = ConfigurazioniSoftware.CurrentOptions.Ritenuta
                .ImportoRitenuta = ImportoRitenuta
            End With
            ImportiFattura.Add(ImportoFattura)

            Fattura.Ritenuta = ImportoRitenuta
            Fattura.Importi = ImportiFattura
            Fattura.ImpostaBollo = ConfigurazioniSoftware.CurrentOptions.ImpostaBollo
            ' The stamp duty is added after the positive-total check, so it cannot turn a zero
            ' total into an invoice.
            Fattura.TotaleFattura = Totale_Fattura + ConfigurazioniSoftware.CurrentOptions.ImpostaBollo
            Fattura.InterventiOrdinari = ImponibileOrdinario

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Rebuilds both payment dictionaries from scratch; with no defined years they stay empty.
    ''' </summary>
    Private Sub GetSituazionePagamenti()
        PagamentiScadutiList.Clear()
        PagamentiSituazioneList.Clear()
        Dim ListAnni As List(Of Int32) = ConfigurazioniSoftware.GetAnniDefiniti
        If ListAnni.Count > 0 Then
            DateAdd(DateInterval.Month, -ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamentiPerMesi, Now)
            ' The second argument is the last entry of GetAnniDefiniti minus 2, so with Y as that
            ' entry the load reaches back to Y - 2; the current month and year are passed as well.
            Dim PagamentiList As List(Of PagamentoClass) = GestionePagamenti.Load(1, _
                                                                                  ListAnni.Item(ListAnni.Count - 1) - 2, _
                                                                                  Now.Month, Now.Year, _
                                                                                  True, 0)
            For Each Pagamento As PagamentoClass In PagamentiList

                ' Both dictionaries gain a customer's entry together, on the first payment seen
                ' for that ClienteID. A customer whose payments are all paid or not yet overdue
                ' therefore has an empty list and status 0.
                If PagamentiSituazioneList.ContainsKey(Pagamento.ClienteID) = False Then
                    PagamentiScadutiList.Add(Pagamento.ClienteID, New List(Of PagamentoClass))
                    PagamentiSituazioneList.Add(Pagamento.ClienteID, 0)
                End If

                If Pagamento.Pagato = False Then
                    ' Overdue means unpaid and at least Fattura_Pagamenti_GiorniInsoluti days past
                    ' the due date. With 30, a payment due 31 days ago counts and one due 29 days
                    ' ago does not; a future due date gives a negative difference.
                    If DateDiff(DateInterval.Day, Pagamento.DataScadenza, Now.Date) >= ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_GiorniInsoluti Then
                        PagamentiScadutiList.Item(Pagamento.ClienteID).Add(Pagamento)
                        PagamentiSituazioneList.Item(Pagamento.ClienteID) = 2
                    End If
                End If
            Next
        End If
    End Sub

End Class
