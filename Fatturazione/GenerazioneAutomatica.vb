' Builds a window that generates one month's periodic invoices or pro-forma documents for the
' clients checked in a tree, then sends them to screen, printer or PDF. Load creates every control
' and calls GenerateTree. GenerateTree groups the clients by billing day and document type, and
' colours those already handled this month from a per-month XML file. An output button in
' tlbStandard_ButtonClick checks the starting number and builds each checked client's document
' with months, materials, visits and amounts from ImportiInFattura. It then saves documents and
' payments, records the clients through SavingGenerateData, rebuilds the tree and prints the
' documents group by group.
Imports System.Text
Imports Configurazioni
Imports FunzioniComuni
Imports Reports

Public Class GenerazioneAutomatica
    Inherits Configurazioni.MyForm

    ''' <summary>
    ''' Backing field for the shared configuration object. Load dereferences it at once and hands it
    ''' to every helper object, so the property must be assigned before the form is shown.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles

    Private ReadOnly panelParametri_Row1 As New Configurazioni.MyPanel
    Private ReadOnly panelParametri_Row2 As New Configurazioni.MyPanel

    Private ReadOnly lblAnno As New Configurazioni.MyLabel
    Private ReadOnly lblMese As New Configurazioni.MyLabel
    Private ReadOnly lblNumero As New Configurazioni.MyLabel
    Private ReadOnly cmbMese As New Configurazioni.MyComboBox
    Private ReadOnly cmbAnno As New Configurazioni.MyComboBox
    ''' <summary>
    ''' Starting document number. It stays hidden on the first output click, when the number is
    ''' proposed automatically. It is shown only after the user rejects the proposal, and the value
    ''' then typed is used on the next click. The output loop increases it by one for each document
    ''' kept.
    ''' </summary>
    Private ReadOnly txtNumero As New Configurazioni.MyNumericBox

    Private ReadOnly cmbTipoEmissione As New Configurazioni.MyComboBox

    Private ReadOnly lblOrdineFattureAutomatiche As New Configurazioni.MyLabel
    Private ReadOnly cmbOrdineFattureAutomatiche As New Configurazioni.MyComboBox

    Private ReadOnly lblArchivioRiferimento As New Configurazioni.MyLabel
    Private ReadOnly cmbArchivioRiferimento As New Configurazioni.MyComboBox

    Private ReadOnly GlobalGestione As New Configurazioni.GlobalCollections

    ''' <summary>
    ''' Never shown to the user. GenerateTree sets its SelectedValue to a client's billing-day code
    ''' and reads back its Text, so the combo works as the code-to-caption lookup for the first tree
    ''' level.
    ''' </summary>
    Private ReadOnly cmbGiornoFatturazione As New Configurazioni.MyComboBox

    ''' <summary>
    ''' Three levels deep: billing day (Tag = day code), document type, and client (Tag = client
    ''' code). The "ON" and "OFF" image keys act as check marks that the output handler reads.
    ''' </summary>
    Private ReadOnly tvwClienti As New TreeView

    Private ReadOnly panelLegenda As New Configurazioni.MyPanel
    Private ReadOnly panelLegenda_lblEtichetta As New Configurazioni.MyLabel
    ''' <summary>
    ''' The ForeColor values of these two legend labels (red and orange) also mark client nodes in
    ''' the tree. The click handler compares node colours against them, so changing a legend colour
    ''' changes which nodes count as already generated.
    ''' </summary>
    Private ReadOnly panelLegenda_lblHasFattura As New Configurazioni.MyLabel
    Private ReadOnly panelLegenda_lblHasProforma As New Configurazioni.MyLabel

    Private ReadOnly lblData As New Configurazioni.MyLabel
    Private ReadOnly txtData As New Configurazioni.MyDateBox
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton

    Private ReadOnly panelCorpoFattura As New Configurazioni.MyPanel
    Private ReadOnly lblCorpoFattura As New Configurazioni.MyLabel
    Private ReadOnly txtCorpoFattura As New Configurazioni.MyTextBox
    Private ReadOnly lblCampiSpeciali As New Configurazioni.MyLabel
    Private ReadOnly cmbCampiSpeciali As New Configurazioni.MyComboBox
    Private ReadOnly btnCampiSpeciali As New Configurazioni.MyButton
    ''' <summary>
    ''' Key/description pairs for the special fields of the invoice body. Keys are turned into
    ''' descriptions for editing and turned back into keys before the text is saved.
    ''' </summary>
    Private GlobalParametriCorpoFattura As New List(Of GenericListClass)

    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnVideo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnStampante As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnPdf As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnOpzioni As New Configurazioni.MyToolBarButton

    ''' <summary>
    ''' Written by ImportiInFattura and read right after by the output loop to fill the
    ''' &lt;&lt;K4&gt;&gt; and &lt;&lt;K5&gt;&gt; placeholders. They hold only the amounts of the
    ''' most recently computed document.
    ''' </summary>
    Private Imponibile_Fattura As Double = 0
    Private IVA_Fattura As Double = 0
    Private Totale_Fattura As Double = 0

    Private _VisualizzaPagamenti As Boolean = False
    Public Property VisualizzaPagamenti As Boolean
        Get
            Return _VisualizzaPagamenti
        End Get
        Set(ByVal value As Boolean)
            _VisualizzaPagamenti = value
        End Set
    End Property
    ''' <summary>
    ''' Overdue payments keyed by client code, filled by GetSituazionePagamenti and passed to every
    ''' report together with the status map below.
    ''' </summary>
    Private ReadOnly PagamentiScadutiList As New Dictionary(Of Integer, List(Of PagamentoClass))
    ''' <summary>
    ''' Payment status per client code: 0 when the client has payments but none overdue, 2 when at
    ''' least one is overdue.
    ''' </summary>
    Private ReadOnly PagamentiSituazioneList As New Dictionary(Of Integer, Integer)

    Private ReadOnly GestioneFatture As New Configurazioni.Fatture
    Private ReadOnly GestioneClienti As New Configurazioni.Clienti
    Private ReadOnly GestioneAmmministratori As New Configurazioni.Amministratori
    Private ReadOnly GestionePagamentiConfigura As New Configurazioni.PagamentiConfigura
    Private ReadOnly GestionePagamenti As New Configurazioni.Pagamenti
    Private ReadOnly GestioneClientiArchiviRiferimento As New Configurazioni.ClientiArchiviRiferimento
    Private ReadOnly GestioneCodiciIva As New Configurazioni.CodiciIva

    ''' <summary>
    ''' VAT code loaded in Load. ImportiInFattura copies its code, abbreviation and print text into
    ''' the single amount line of every document.
    ''' </summary>
    Private CodiceIvaStd As CodiceIvaClass

    ''' <summary>
    ''' Generated-clients table for the month shown. GenerateTree fills it from the month's XML
    ''' file, and SavingGenerateData appends to it and writes it back to that file.
    ''' </summary>
    Private dtGenerateData As New DataTable
    Private GenerateData_Selection_OLD As String = String.Empty

    ''' <summary>
    ''' Set just before the first GenerateTree call in Load. Combo events fired while Load fills the
    ''' combos therefore do not rebuild the tree early.
    ''' </summary>
    Private _HasLoad As Boolean = False

    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
    End Sub

    ''' <summary>
    ''' The event handlers are attached before the combos are filled. Assigning DataSource,
    ''' SelectedIndex or SelectedValue below raises SelectedIndexChanged, and those calls reach
    ''' GenerateTree, which returns at once because _HasLoad is still False.
    ''' </summary>
    Private Sub GenerazioneAutomatica_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler tlbStandard.ButtonClick, AddressOf Me.tlbStandard_ButtonClick

        AddHandler btnCampiSpeciali.Click, AddressOf Me.btnCampiSpeciali_Click

        AddHandler cmbMese.SelectedIndexChanged, AddressOf Me.cmbMese_SelectedIndexChanged
        AddHandler cmbAnno.SelectedIndexChanged, AddressOf Me.cmbAnno_SelectedIndexChanged
        AddHandler cmbTipoEmissione.SelectedIndexChanged, AddressOf Me.cmbTipoEmissione_SelectedIndexChanged
        AddHandler cmbArchivioRiferimento.SelectedIndexChanged, AddressOf Me.cmbArchivioRiferimento_SelectedIndexChanged
        AddHandler tvwClienti.NodeMouseClick, AddressOf Me.tvwClienti_NodeMouseClick

        AddHandler btnAnnulla.Click, AddressOf Me.btnAnnulla_Click

        ' The form stays hidden while controls are created, positioned and the tree is first
        ' built. It becomes visible at the end of Load.
        Me.Visible = False

        With Me.ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")

            Text = .DescrizioniInLingua(Configurazioni.Constants.DescrizioniInLingua.Fatture_Automatiche) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With
        GlobalGestione.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneClienti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneAmmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneFatture.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestionePagamentiConfigura.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestionePagamenti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneClientiArchiviRiferimento.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneCodiciIva.ConfigurazioniSoftware = ConfigurazioniSoftware

        ' The VAT code with ID 1 is read once here and reused for every document this form
        ' creates.
        Me.CodiceIvaStd = Me.GestioneCodiciIva.GetCodiceIva_ByID(1)

        With tlbStandard.Buttons
            .Add(tlbBtnHelp)
            .Add(tlbBtnVideo)
            .Add(tlbBtnStampante)
            .Add(tlbBtnPdf)
            .Add(tlbBtnOpzioni)
        End With
        tlbStandard.ImageList = ConfigurazioniSoftware.imlStandard

        ' Each Tag string is the value that tlbStandard_ButtonClick switches on, so a Tag and its
        ' Case must change together.
        With Me.tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = Constants.DescrizioniInLingua.aiuto
            .Tag = "HELP"
        End With
        With Me.tlbBtnVideo
            .ImageKey = "VIDEO"
            .IndiceDescrizione = Constants.DescrizioniInLingua.Stampa_su_video
            .Tag = "VIDEO"
        End With
        With Me.tlbBtnStampante
            .ImageKey = "STAMPA"
            .IndiceDescrizione = Constants.DescrizioniInLingua.Stampa
            .Tag = "STAMPA"
        End With
        With Me.tlbBtnPdf
            .ImageKey = "PDF"
            .IndiceDescrizione = Constants.DescrizioniInLingua.Stampa_su_PDF
            .Tag = "PDF"
        End With
        With Me.tlbBtnOpzioni
            .ImageKey = "OPZIONI"
            .IndiceDescrizione = Constants.DescrizioniInLingua.Opzioni
            .Tag = "OPZIONI"
        End With

        Me.Controls.Add(Me.tlbStandard)

        Me.panelParametri_Row1.PosizioneRiga = 1
        Me.Controls.Add(Me.panelParametri_Row1)

        With Me.lblMese
            .IndiceDescrizione = Constants.DescrizioniInLingua.mese
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.panelParametri_Row1.Controls.Add(Me.lblMese)
        With Me.cmbMese
            .PosizioneRiga = lblMese.PosizioneRiga
            .PosizioneColonna = 2
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        Me.panelParametri_Row1.Controls.Add(Me.cmbMese)
        With Me.lblAnno
            .IndiceDescrizione = Constants.DescrizioniInLingua.Anno
            .PosizioneRiga = lblMese.PosizioneRiga
            .PosizioneColonna = 3
        End With
        Me.panelParametri_Row1.Controls.Add(Me.lblAnno)
        With Me.cmbAnno
            .PosizioneRiga = lblAnno.PosizioneRiga
            .PosizioneColonna = 4
            ' Builds the year list from the defined years and inserts the current year in order if
            ' it is missing. Example: defined years Y-2, Y-1 and Y+1 with current year Y give Y-2,
            ' Y-1, Y, Y+1, with index 2 selected.
            .Definisci_MaxLenght(4)
            .Width = (50 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

            Dim currentDateYear_Index As Integer = -1
            Dim item As Integer

            For Each item In Me.ConfigurazioniSoftware.GetAnniDefiniti
                If item = Now.Date.Year Then
                    .Items.Add(item)
                    currentDateYear_Index = .Items.Count - 1
                ElseIf item > Now.Date.Year AndAlso currentDateYear_Index = -1 Then
                    .Items.Add(Now.Date.Year.ToString)
                    currentDateYear_Index = .Items.Count - 1
                    .Items.Add(item.ToString)
                Else
                    .Items.Add(item.ToString)
                End If
            Next item

            ' When every defined year is earlier than the current one, or there are none, the
            ' current year is appended at the end and selected.
            If currentDateYear_Index >= 0 Then
                .SelectedIndex = currentDateYear_Index
            Else
                .Items.Add(Now.Date.Year.ToString)
                .SelectedIndex = .Items.Count - 1
            End If

        End With
        Me.panelParametri_Row1.Controls.Add(Me.cmbAnno)
        ' The month combo is bound after the year list and starts on the current month. Its
        ' SelectedValue is used as the integer month everywhere else and padded to two digits in
        ' the XML file name.
        With Me.cmbMese
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .DataSource = ConfigurazioniSoftware.GlobalMesi
            .SelectedValue = Now.Date.Month
        End With

        ' The archive selector exists only when clients are kept in several archives. When it is
        ' off the combo stays empty, and GenerateTree does not filter by archive.
        If Me.ConfigurazioniSoftware.CurrentOptions.ClientiGestioneMultiArchivio = True Then
            With Me.lblArchivioRiferimento
                .IndiceDescrizione = Constants.DescrizioniInLingua.archivio
                .PosizioneRiga = lblAnno.PosizioneRiga
                .PosizioneColonna = cmbAnno.PosizioneColonna + 1
            End With
            Me.panelParametri_Row1.Controls.Add(Me.lblArchivioRiferimento)
            With Me.cmbArchivioRiferimento
                .PosizioneRiga = lblArchivioRiferimento.PosizioneRiga
                .PosizioneColonna = lblArchivioRiferimento.PosizioneColonna + 1
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Width = My.Computer.Screen.Bounds.Width * 0.25
                Dim item As String
                For Each item In GestioneClienti.GetArchiviRiferimento(True)
                    Me.cmbArchivioRiferimento.Items.Add(item)
                Next
            End With
            Me.panelParametri_Row1.Controls.Add(Me.cmbArchivioRiferimento)
        End If
        ' The number label and box are added hidden. The output handler shows them when the user
        ' rejects the proposed first number.
        With Me.lblNumero
            .IndiceDescrizione = Constants.DescrizioniInLingua.numero_FATTURA
            .PosizioneRiga = cmbAnno.PosizioneRiga + 1
            .Visible = False
        End With
        Me.panelParametri_Row1.Controls.Add(Me.lblNumero)
        With Me.txtNumero
            .PosizioneRiga = lblNumero.PosizioneRiga
            .Definisci_Limiti(9999999, 0, 0)
            .Visible = False
        End With
        Me.panelParametri_Row1.Controls.Add(Me.txtNumero)

        Me.panelParametri_Row2.PosizioneRiga = Me.panelParametri_Row1.PosizioneRiga + 1
        Me.Controls.Add(Me.panelParametri_Row2)

        With Me.cmbTipoEmissione
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = My.Computer.Screen.Bounds.Width * 0.2
        End With
        Me.panelParametri_Row2.Controls.Add(Me.cmbTipoEmissione)
        ' Issue types use IDs 0 and 2. The output handler and GenerateTree treat values 2 and 3 as
        ' pro-forma, so ID 2 produces pro-forma documents.
        Dim elencoTipoEmissione As New List(Of GenericListClass)
        Dim item1 As New GenericListClass
        item1.ID = 0
        item1.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Fattura_Definitiva)
        elencoTipoEmissione.Add(item1)
        Dim item2 As New GenericListClass
        item2.ID = 2
        item2.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Fattura_Solo_IVA)
        elencoTipoEmissione.Add(item2)
        With Me.cmbTipoEmissione
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .DataSource = elencoTipoEmissione
        End With

        With Me.lblOrdineFattureAutomatiche
            .IndiceDescrizione = Constants.DescrizioniInLingua.Ordine_generazione_fatture_periodiche
            .PosizioneRiga = cmbTipoEmissione.PosizioneRiga
            .PosizioneColonna = cmbTipoEmissione.PosizioneColonna + 1
        End With
        Me.panelParametri_Row2.Controls.Add(Me.lblOrdineFattureAutomatiche)
        With Me.cmbOrdineFattureAutomatiche
            .PosizioneRiga = lblOrdineFattureAutomatiche.PosizioneRiga
            .PosizioneColonna = lblOrdineFattureAutomatiche.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = My.Computer.Screen.Bounds.Width * 0.2
        End With
        Me.panelParametri_Row2.Controls.Add(Me.cmbOrdineFattureAutomatiche)
        ' Ordering IDs 0 to 3 match the Select Case in the output handler. 0 sorts by
        ' administrator then code, 1 by administrator then name, 2 by code, and any other value by
        ' name. The chosen value is written back to the options on every output run.
        Dim elencoOrdineFatture As New List(Of GenericListClass)
        Dim item3 As New GenericListClass
        item3.ID = 0
        item3.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Fatture_Ordine_CodiceCliente)
        elencoOrdineFatture.Add(item3)
        Dim item4 As New GenericListClass
        item4.ID = 1
        item4.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Fatture_Ordine_RagioneSocialeCliente)
        elencoOrdineFatture.Add(item4)
        Dim item5 As New GenericListClass
        item5.ID = 2
        item5.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Fatture_CodiceCliente)
        elencoOrdineFatture.Add(item5)
        Dim item6 As New GenericListClass
        item6.ID = 3
        item6.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Fatture_RagioneSocialeCliente)
        elencoOrdineFatture.Add(item6)
        With Me.cmbOrdineFattureAutomatiche
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .DataSource = elencoOrdineFatture
            .SelectedValue = CInt(Me.ConfigurazioniSoftware.CurrentOptions.OrdineFattureAutomatiche)
        End With

        ' The invoice-body panel starts hidden. The output handler uses the edited body text only
        ' when the panel is visible.
        Me.panelCorpoFattura.Visible = False

        Me.Controls.Add(Me.panelCorpoFattura)
        With Me.lblCorpoFattura
            .IndiceDescrizione = Constants.DescrizioniInLingua.Corpo_Fattura
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.panelCorpoFattura.Controls.Add(Me.lblCorpoFattura)
        With Me.txtCorpoFattura
            .PosizioneRiga = lblCorpoFattura.PosizioneRiga
            .Font = New Font("Lucida Console", 10, FontStyle.Regular, GraphicsUnit.Point)
            .Multiline = True
            .Definisci_MaxLenght(500)
            .Height = .Height * 4
        End With
        Me.panelCorpoFattura.Controls.Add(Me.txtCorpoFattura)
        Me.lblCampiSpeciali.IndiceDescrizione = Constants.DescrizioniInLingua.Campi_Speciali
        Me.panelCorpoFattura.Controls.Add(Me.lblCampiSpeciali)
        ' The special fields fill the combo by description. btnCampiSpeciali_Click appends the
        ' chosen description to the body text, and the output handler turns descriptions back into
        ' keys.
        GlobalParametriCorpoFattura = GlobalGestione.LoadParametriCorpoFattura(False)
        With Me.cmbCampiSpeciali
            .PosizioneRiga = lblCorpoFattura.PosizioneRiga
            Dim GestAzienda_MaxLen As Integer = 0
            Dim item As Configurazioni.GenericListClass
            For Each item In GlobalParametriCorpoFattura
                Me.cmbCampiSpeciali.Items.Add(item.Descrizione)
                If item.Descrizione.Trim.Length > GestAzienda_MaxLen Then GestAzienda_MaxLen = item.Descrizione.Trim.Length
            Next
            .Definisci_MaxLenght(15)
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        Me.panelCorpoFattura.Controls.Add(Me.cmbCampiSpeciali)
        Me.btnCampiSpeciali.IndiceDescrizione = Constants.DescrizioniInLingua.Inserisci
        Me.panelCorpoFattura.Controls.Add(Me.btnCampiSpeciali)

        ' A fixed archive in the options (any value other than "*") is written into the combo, and
        ' both archive controls are hidden. With "*" the controls are shown on the first item, and
        ' GenerateTree treats index 0 as no archive filter.
        If Me.ConfigurazioniSoftware.CurrentOptions.ClientiGestioneMultiArchivio_ArchivioSelecetd <> "*" Then
            Me.cmbArchivioRiferimento.Text = Me.ConfigurazioniSoftware.CurrentOptions.ClientiGestioneMultiArchivio_ArchivioSelecetd
            Me.cmbArchivioRiferimento.Visible = False
            Me.lblArchivioRiferimento.Visible = False
        Else
            If Me.cmbArchivioRiferimento.Items.Count = 0 Then
                Me.cmbArchivioRiferimento.Visible = False
                Me.lblArchivioRiferimento.Visible = False
            Else
                Me.cmbArchivioRiferimento.SelectedIndex = 0
                Me.cmbArchivioRiferimento.Visible = True
                Me.lblArchivioRiferimento.Visible = True
            End If
        End If

        ' The hidden billing-day combo is bound to the day list with Key as its value.
        ' GenerateTree uses it only to turn a day code into its caption.
        Me.cmbGiornoFatturazione.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbGiornoFatturazione.Visible = False
        Me.Controls.Add(Me.cmbGiornoFatturazione)
        With Me.cmbGiornoFatturazione
            .DisplayMember = "Descrizione"
            .ValueMember = "Key"
            .DataSource = Me.GlobalGestione.LoadGiorniFatturazione(True)
        End With

        ' The tree's images come from the check image list, whose "ON" and "OFF" keys are set and
        ' read throughout the form.
        Me.tvwClienti.ImageList = Me.ConfigurazioniSoftware.imlCheck
        Me.tvwClienti.Height = 480 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        Me.tvwClienti.Width = My.Computer.Screen.Bounds.Width * 0.5
        Me.Controls.Add(Me.tvwClienti)

        Me.Controls.Add(Me.panelLegenda)
        With Me.panelLegenda_lblEtichetta
            .IndiceDescrizione = Constants.DescrizioniInLingua.Legenda
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.panelLegenda.Controls.Add(Me.panelLegenda_lblEtichetta)

        ' The legend labels take red and orange here. GenerateTree copies these colours onto
        ' client nodes, and the click handlers compare against them.
        With Me.panelLegenda_lblHasFattura
            .IndiceDescrizione = Constants.DescrizioniInLingua.Documento_generato
            .PosizioneRiga = Me.panelLegenda_lblEtichetta.PosizioneRiga + 1
            .PosizioneColonna = 1
            .ForeColor = Color.Red
            .BackColor = SystemColors.ButtonFace
        End With
        Me.panelLegenda.Controls.Add(Me.panelLegenda_lblHasFattura)
        With Me.panelLegenda_lblHasProforma
            .IndiceDescrizione = Constants.DescrizioniInLingua.ProForma_gia_generata
            .PosizioneRiga = Me.panelLegenda_lblHasFattura.PosizioneRiga + 1
            .PosizioneColonna = 1
            .ForeColor = Color.Orange
            .BackColor = SystemColors.ButtonFace
        End With
        Me.panelLegenda.Controls.Add(Me.panelLegenda_lblHasProforma)

        btnAnnulla.IndiceDescrizione = Configurazioni.Constants.DescrizioniInLingua.Annulla
        Me.Controls.Add(btnAnnulla)

        ' The flag is raised only after every control GenerateTree reads has been created and
        ' filled.
        Me._HasLoad = True

        Me.GenerateTree()

        Me.lblData.IndiceDescrizione = Constants.DescrizioniInLingua.Data
        Me.Controls.Add(Me.lblData)
        Me.Controls.Add(Me.txtData)

        ' Layout runs last because it positions controls from the sizes and positions of the
        ' others, including the date box added just above.
        ConfiguraOggetti()

        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Enter moves focus to the next control as Tab would, except in the multi-line body box, where
    ''' Enter must insert a line break.
    ''' </summary>
    Private Sub GenerazioneAutomatica_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If Me.ActiveControl IsNot txtCorpoFattura Then
            If e.KeyChar = Chr(13) Then System.Windows.Forms.SendKeys.Send(Chr(9))
        End If
    End Sub

    Private Sub GenerazioneAutomatica_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The help key opens the Italian help topic when the user language is "ITALIANO" and the
        ' English one otherwise. The Help toolbar button does the same.
        If e.KeyCode = Me.ConfigurazioniSoftware.Constants.Key.Help Then
            If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                Me.ConfigurazioniSoftware.Help_Avvia("Fatture Automatiche")
            Else
                Me.ConfigurazioniSoftware.Help_Avvia("Automatic Invoicing")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The form disposes itself whenever it closes.
    ''' </summary>
    Private Sub GenerazioneAutomatica_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the shared standard configuration first, then chains positions from it. From the
    ''' legend, the tree goes to its right, then the date, then the body panel, which reaches the
    ''' date box's right edge. The cancel button is right-aligned under the tree, and the form size
    ''' follows from the cancel button. Every offset is scaled by the screen factors.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        Call Me.ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        ' Appends the help key's name to the Help button tooltip, e.g. " (F1)" when the key is F1.
        Me.tlbBtnHelp.ToolTipText = Me.tlbBtnHelp.ToolTipText & " (" & Me.ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"

        Me.lblNumero.Left = lblMese.Left
        Me.txtNumero.Left = lblNumero.Left + lblNumero.Width + 10 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        Me.panelLegenda.Left = 20 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        Me.tvwClienti.Left = Me.panelLegenda.Left + Me.panelLegenda.Width + 10 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.tvwClienti.Top = Me.panelParametri_Row2.Top + Me.panelParametri_Row2.Height + 10 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' Centres the legend vertically against the tree. Example: tree 480 high and legend 120
        ' high put the legend 180 below the tree's top.
        Me.panelLegenda.Top = Me.tvwClienti.Top + (Me.tvwClienti.Height - Me.panelLegenda.Height) / 2

        Me.lblData.Left = Me.tvwClienti.Left + Me.tvwClienti.Width + 10 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.lblData.Top = Me.tvwClienti.Top + (Me.tvwClienti.Height - Me.lblData.Height) / 2
        Me.txtData.Left = Me.lblData.Left + Me.lblData.Width + 10 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.txtData.Top = Me.tvwClienti.Top + (Me.tvwClienti.Height - Me.txtData.Height) / 2

        Me.panelCorpoFattura.Top = Me.panelParametri_Row1.Top
        Me.panelCorpoFattura.Left = Me.panelParametri_Row1.Left + Me.panelParametri_Row1.Width + 5 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' The body panel starts right of the first parameter row and ends at the date box's right
        ' edge, so its right edge lines up with the controls below.
        Me.panelCorpoFattura.Width = Me.txtData.Left + Me.txtData.Width - Me.panelCorpoFattura.Left

        Me.txtCorpoFattura.Left = Me.lblCorpoFattura.Left + Me.lblCorpoFattura.Width + 5 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' The body text box fills the panel width left after the special-field combo and a scaled
        ' 15-unit margin. The combo is then placed right after it, with its label above and the
        ' Insert button below.
        Me.txtCorpoFattura.Width = Me.panelCorpoFattura.Width - Me.txtCorpoFattura.Left - Me.cmbCampiSpeciali.Width - 15 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.cmbCampiSpeciali.Left = Me.txtCorpoFattura.Left + Me.txtCorpoFattura.Width + 5 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.lblCampiSpeciali.Left = Me.cmbCampiSpeciali.Left + (Me.cmbCampiSpeciali.Width - Me.lblCampiSpeciali.Width) / 2
        Me.btnCampiSpeciali.Left = Me.cmbCampiSpeciali.Left + (Me.cmbCampiSpeciali.Width - Me.btnCampiSpeciali.Width) / 2
        Me.lblCampiSpeciali.Top = Me.cmbCampiSpeciali.Top - Me.lblCampiSpeciali.Height - 10 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        Me.btnCampiSpeciali.Top = Me.cmbCampiSpeciali.Top + Me.lblCampiSpeciali.Height + 15 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        btnAnnulla.Top = Me.tvwClienti.Top + Me.tvwClienti.Height + 20 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        btnAnnulla.Left = Me.txtData.Left + Me.txtData.Width - btnAnnulla.Width

        ' The form's size comes from the cancel button's position plus scaled margins, so the form
        ' grows with the tree and date box.
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' The two parameter rows are centred horizontally once the form width is known.
        Me.panelParametri_Row1.Left = (Me.Width - Me.panelParametri_Row1.Width) / 2
        Me.panelParametri_Row2.Left = (Me.Width - Me.panelParametri_Row2.Width) / 2

        Me.tlbStandard.ToolTip.Left = (Me.Width) - Me.tlbStandard.ToolTip.Width
        Me.tlbStandard.ToolTip.Height = Me.tlbStandard.Height

        Me.CenterToScreen()

    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Appends the chosen special-field description at the end of the body text, not at the caret.
    ''' It then clears the combo and puts the caret after the inserted text. Nothing happens when no
    ''' field is chosen.
    ''' </summary>
    Private Sub btnCampiSpeciali_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.cmbCampiSpeciali.SelectedIndex <> -1 Then
            With Me.txtCorpoFattura
                .Text += Me.cmbCampiSpeciali.Text
            End With
            Me.cmbCampiSpeciali.SelectedIndex = -1
            Me.txtCorpoFattura.Focus()
            Me.txtCorpoFattura.SelectionLength = 0
            Me.txtCorpoFattura.SelectionStart = Me.txtCorpoFattura.Text.Length
        End If
    End Sub

    ''' <summary>
    ''' Month, year, issue-type and archive changes all rebuild the tree, because the
    ''' generated-clients file and the client filter depend on them.
    ''' </summary>
    Private Sub cmbMese_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Call Me.GenerateTree()
    End Sub

    Private Sub cmbTipoEmissione_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Call Me.GenerateTree()
    End Sub

    Private Sub cmbAnno_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Call Me.GenerateTree()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree for the newly chosen archive. For any archive past index 0, it loads that
    ''' archive's saved body text and shows each special-field key as its description for editing.
    ''' </summary>
    Private Sub cmbArchivioRiferimento_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Call Me.GenerateTree()
        If Me.cmbArchivioRiferimento.SelectedIndex > 0 Then
            Me.panelCorpoFattura.Visible = True
            Dim CorpoFattura As String
            CorpoFattura = GestioneClientiArchiviRiferimento.GetArchivioRiferimento_ByDescrizione(Me.cmbArchivioRiferimento.Text).TestoInFattura
            Dim item As Configurazioni.GenericListClass
            For Each item In Me.GlobalParametriCorpoFattura
                CorpoFattura = CorpoFattura.Replace(item.Key, item.Descrizione)
            Next
            txtCorpoFattura.Text = CorpoFattura
        Else
            Me.panelCorpoFattura.Visible = False
        End If
        Me.panelCorpoFattura.Visible = False
    End Sub

    ''' <summary>
    ''' Rebuilds the client tree for the chosen year, month and archive. It reads which clients
    ''' already have a document from the month's XML file, lists the matching clients with their
    ''' billing day and document type, sorts them and builds the three tree levels. It then sets the
    ''' invoice date, either by simulating a click on the only group or from the default billing
    ''' day.
    ''' </summary>
    Private Sub GenerateTree()
        Dim GenerateData_Selection_NEW As String

        ' Guard for combo events raised while Load is still filling controls.
        If _HasLoad = False Then Exit Sub

        Me.Cursor = Cursors.WaitCursor

        Me.tvwClienti.Visible = False
        Me.tvwClienti.Nodes.Clear()

        ' File of generated clients for the chosen month. Example: year text Y and month 3 give
        ' PercorsoFilesDB & "Y\DocumentiGenerati 03.xml". SavingGenerateData builds the same path,
        ' so both must change together.
        GenerateData_Selection_NEW = Me.ConfigurazioniSoftware.PercorsoFilesDB & cmbAnno.Text & "\DocumentiGenerati " & _
                                     Me.cmbMese.SelectedValue.ToString.PadLeft(2, "0"c) & ".xml"

        Dim ClientiFatture As New List(Of Integer)
        Dim ClientiProforma As New List(Of Integer)

        ' A file larger than 10,000,000 bytes is deleted before reading, and the month is then
        ' treated as having no generated clients.
        If FunzioniFiles.File.TestaEsistenza(GenerateData_Selection_NEW) Then
            If FunzioniFiles.File.GetFileSize(GenerateData_Selection_NEW) > 10000000 Then
                FunzioniFiles.File.Delete(GenerateData_Selection_NEW)
            End If
        End If

        If FunzioniFiles.File.TestaEsistenza(GenerateData_Selection_NEW) Then
            ' Only row 0 of the table is used. Each column holds client codes separated by commas
            ' with a trailing comma. Example: "12,45," gives codes 12 and 45, and the empty piece
            ' after the last comma is skipped.
            dtGenerateData.ReadXml(GenerateData_Selection_NEW)

            If dtGenerateData.Rows.Count > 0 Then

                If dtGenerateData.Rows(0).Item("ClientiFatture") IsNot DBNull.Value Then
                    Dim splitItems() As String = dtGenerateData.Rows(0).Item("ClientiFatture").ToString.Split(","c)
                    Dim splitItem As String
                    For Each splitItem In splitItems
                        If splitItem.Length > 0 Then
                            ClientiFatture.Add(Integer.Parse(splitItem))
                        End If
                    Next
                End If

                If dtGenerateData.Rows(0).Item("ClientiProforma") IsNot DBNull.Value Then
                    Dim splitItems() As String = dtGenerateData.Rows(0).Item("ClientiProforma").ToString.Split(","c)
                    Dim splitItem As String
                    For Each splitItem In splitItems
                        If splitItem.Length > 0 Then
                            ClientiProforma.Add(Integer.Parse(splitItem))
                        End If
                    Next
                End If

            End If

        Else
            ' Without a file the table is replaced by an empty one. SavingGenerateData adds the
            ' columns and the first row when it writes.
            dtGenerateData = New DataTable
        End If

        ' Working table for the tree. A client has one row with its billing-day code,
        ' document-type caption, code, name and the two already-generated flags.
        Dim dtClienti As New DataTable
        With dtClienti.Columns
            .Add("GiornoFatturazione", GetType(String))
            .Add("TipoDocumento", GetType(String))
            .Add("ClienteCodice", GetType(Integer))
            .Add("ClienteRagioneSociale", GetType(String))
            .Add("ClienteHasFatturaGenerata", GetType(Boolean))
            .Add("ClienteHasProformaGenerata", GetType(Boolean))
        End With

        Dim item As Configurazioni.ClienteClass
        For Each item In GestioneClienti.Load("", False, False, False, 0, False)
            ' A client is kept when multi-archive is off, when the archive combo is on index 0, or
            ' when the client's archive equals the combo text.
            If Me.ConfigurazioniSoftware.CurrentOptions.ClientiGestioneMultiArchivio = False OrElse _
                Me.cmbArchivioRiferimento.SelectedIndex = 0 OrElse item.ArchivioRiferimento = Me.cmbArchivioRiferimento.Text Then
                With dtClienti.Rows.Add
                    ' A blank billing day becomes "0". Those clients form one group, whose click
                    ' falls back to the default billing day.
                    If item.GiornoFatturazione.TrimEnd.Length = 0 Then
                        .Item("GiornoFatturazione") = "0"
                    Else
                        .Item("GiornoFatturazione") = item.GiornoFatturazione
                    End If
                    If item.HasProforma = True Then
                        .Item("TipoDocumento") = Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Documento_PreFattura)
                    Else
                        .Item("TipoDocumento") = Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Documento_Fattura)
                    End If
                    .Item("ClienteCodice") = item.Codice
                    .Item("ClienteRagioneSociale") = item.RagioneSociale
                    ' A client can carry both flags if its code appears in both lists. A code
                    ' listed twice still gives True.
                    .Item("ClienteHasFatturaGenerata") = ClientiFatture.Contains(item.Codice)
                    .Item("ClienteHasProformaGenerata") = ClientiProforma.Contains(item.Codice)
                End With
            End If
        Next

        ' Sorting is on text columns, so billing days order as strings. Each change of day, and
        ' then of document type, starts a new branch in the loop below.
        Dim dv As New DataView(dtClienti, String.Empty, "GiornoFatturazione, TipoDocumento", DataViewRowState.CurrentRows)

        Dim LastTitolo As String = String.Empty
        Dim LastGiorno As String = String.Empty

        Dim TipoDocumentoNode As New TreeNode
        Dim FatturaNode As New TreeNode
        Dim ProFormaNode As New TreeNode

        Dim GiornoFatturazioneNode As New TreeNode
        Dim TreeNode As New TreeNode

        Dim item1 As DataRowView
        For Each item1 In dv
            ' A new billing day resets the document-type tracker, so every day group gets its own
            ' type nodes. The caption comes from the hidden combo, and the raw code goes into the
            ' node's Tag for GetDataFattura.
            If LastGiorno <> item1.Item("GiornoFatturazione").ToString Then
                LastGiorno = item1.Item("GiornoFatturazione").ToString
                LastTitolo = String.Empty
                Me.cmbGiornoFatturazione.SelectedValue = LastGiorno
                GiornoFatturazioneNode = Me.tvwClienti.Nodes.Add(Me.cmbGiornoFatturazione.Text)
                GiornoFatturazioneNode.Tag = LastGiorno
                GiornoFatturazioneNode.SelectedImageKey = "OFF"
                GiornoFatturazioneNode.ImageKey = "OFF"
            End If
            ' The type node is remembered as the pro-forma or the invoice node by comparing its
            ' caption with the pre-invoice text. The auto-selection below uses these two
            ' references.
            If LastTitolo <> item1.Item("TipoDocumento").ToString Then
                LastTitolo = item1.Item("TipoDocumento").ToString
                TipoDocumentoNode = GiornoFatturazioneNode.Nodes.Add(LastTitolo)
                TipoDocumentoNode.SelectedImageKey = "OFF"
                TipoDocumentoNode.ImageKey = "OFF"
                If LastTitolo = Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Documento_PreFattura) Then
                    ProFormaNode = TipoDocumentoNode
                Else
                    FatturaNode = TipoDocumentoNode
                End If
            End If
            ' The client leaf carries the client code as an Integer Tag. The output handler
            ' collects the codes of leaves marked "ON".
            TreeNode = TipoDocumentoNode.Nodes.Add(item1.Item("ClienteCodice").ToString & " - " & item1.Item("ClienteRagioneSociale").ToString)
            TreeNode.SelectedImageKey = "OFF"
            TreeNode.ImageKey = "OFF"
            TreeNode.Tag = CType(item1.Item("ClienteCodice"), Integer)
            ' Red (invoice generated) wins over orange (pro-forma generated). The click handler
            ' uses these colours to keep such clients unchecked.
            If CBool(item1.Item("ClienteHasFatturaGenerata")) = True Then
                TreeNode.ForeColor = Me.panelLegenda_lblHasFattura.ForeColor
            ElseIf CBool(item1.Item("ClienteHasProformaGenerata")) = True Then
                TreeNode.ForeColor = Me.panelLegenda_lblHasProforma.ForeColor
            End If
        Next
        Me.tvwClienti.ExpandAll()

        ' With a single billing-day group, a click is simulated on its pro-forma node for issue
        ' type 2 or 3, and on its invoice node otherwise. Those clients are then pre-checked and
        ' the date is set from the group's billing day.
        If Me.tvwClienti.Nodes.Count = 1 Then
            If Me.cmbTipoEmissione.SelectedValue IsNot Nothing AndAlso FatturaNode IsNot Nothing AndAlso ProFormaNode IsNot Nothing Then
                Dim currentTipoEmissioneSelecion As Integer = Me.cmbTipoEmissione.SelectedValue

                If currentTipoEmissioneSelecion = 2 OrElse currentTipoEmissioneSelecion = 3 Then
                    Me.tvwClienti_NodeMouseClick(sender:=Me.tvwClienti, e:=New System.Windows.Forms.TreeNodeMouseClickEventArgs(node:=ProFormaNode, button:=Windows.Forms.MouseButtons.Left, clicks:=1, x:=0, y:=0))
                Else
                    Me.tvwClienti_NodeMouseClick(sender:=Me.tvwClienti, e:=New System.Windows.Forms.TreeNodeMouseClickEventArgs(node:=FatturaNode, button:=Windows.Forms.MouseButtons.Left, clicks:=1, x:=0, y:=0))
                End If

            Else
                Me.tvwClienti_NodeMouseClick(sender:=Me.tvwClienti, e:=New System.Windows.Forms.TreeNodeMouseClickEventArgs(node:=Me.tvwClienti.Nodes(0), button:=Windows.Forms.MouseButtons.Left, clicks:=1, x:=0, y:=0))
            End If

        Else
            ' With several groups or none, nothing is checked, and the date comes from the default
            ' billing day in the options.
            Me.txtData.Value = Me.GetDataFattura(Me.ConfigurazioniSoftware.CurrentOptions.GiornoFatturazione)
        End If

        Me.tvwClienti.Visible = True

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Adds the clients of the documents just saved to the month's generated-clients file.
    ''' Pro-forma codes go to ClientiProforma and the rest to ClientiFatture. The whole table is
    ''' written back so the next GenerateTree colours those clients.
    ''' </summary>
    Private Sub SavingGenerateData(ByVal DocumentiToSave As List(Of DocumentoClass))

        With dtGenerateData.Columns
            ' The columns are added when the table came from no file or from a file missing them.
            If .Contains("ClientiFatture") = False Then .Add("ClientiFatture", GetType(String))
            If .Contains("ClientiProforma") = False Then .Add("ClientiProforma", GetType(String))
        End With

        Dim ClientiFatture As String = String.Empty
        Dim ClientiProforma As String = String.Empty

        ' Single-row layout: an empty table gets its row, and an existing row's lists are kept and
        ' extended.
        If dtGenerateData.Rows.Count = 0 Then
            dtGenerateData.Rows.Add()
        Else
            If dtGenerateData.Rows(0).Item("ClientiFatture") IsNot DBNull.Value Then ClientiFatture = dtGenerateData.Rows(0).Item("ClientiFatture").ToString
            If dtGenerateData.Rows(0).Item("ClientiProforma") IsNot DBNull.Value Then ClientiProforma = dtGenerateData.Rows(0).Item("ClientiProforma").ToString
        End If

        Dim item As DocumentoClass
        ' Each code is appended with a trailing comma, matching what GenerateTree parses. Example:
        ' existing "12," plus invoices for 45 and 7 gives "12,45,7,". Regenerating a client
        ' appends its code again.
        For Each item In DocumentiToSave
            If item.IsProForma = True Then
                ClientiProforma &= item.ClienteCodice.ToString & ","
            Else
                ClientiFatture &= item.ClienteCodice.ToString & ","
            End If
        Next

        dtGenerateData.Rows(0).Item("ClientiFatture") = ClientiFatture
        dtGenerateData.Rows(0).Item("ClientiProforma") = ClientiProforma

        ' WriteXml needs a table name to serialize a DataTable.
        dtGenerateData.TableName = "DocumentiGenerati"

        ' Same path rule as GenerateTree, built from the year and month still selected in the
        ' combos.
        Dim GenerateData_Selection_NEW As String = ConfigurazioniSoftware.PercorsoFilesDB & cmbAnno.Text & "\DocumentiGenerati " & _
                                                    Me.cmbMese.SelectedValue.ToString.PadLeft(2, "0"c) & ".xml"

        ' The schema is written with the data so ReadXml in GenerateTree restores the columns and
        ' their types.
        dtGenerateData.WriteXml(GenerateData_Selection_NEW, XmlWriteMode.WriteSchema)

    End Sub

    ''' <summary>
    ''' Toggles the clicked node between "ON" and "OFF" and copies the new state to its children and
    ''' grandchildren. It then sets the invoice date from the billing day of the node's top-level
    ''' group. GenerateTree also calls it directly to pre-check a single group.
    ''' </summary>
    Private Sub tvwClienti_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        Dim CurrentNode As TreeNode = e.Node
        If CurrentNode.ImageKey = "OFF" Then
            CurrentNode.ImageKey = "ON"
            CurrentNode.SelectedImageKey = "ON"
        ElseIf CurrentNode.ImageKey = "ON" Then
            CurrentNode.ImageKey = "OFF"
            CurrentNode.SelectedImageKey = "OFF"
        End If

        Dim node_1 As TreeNode
        ' The state reaches at most two levels below the clicked node, which covers the whole tree
        ' from a billing-day node down to the clients.
        For Each node_1 In CurrentNode.Nodes
            ' Children coloured as already generated are set to "OFF" whatever the parent's state,
            ' so checking a group does not select them again.
            If node_1.ForeColor = Me.panelLegenda_lblHasFattura.ForeColor OrElse node_1.ForeColor = Me.panelLegenda_lblHasProforma.ForeColor Then
                node_1.ImageKey = "OFF"
                node_1.SelectedImageKey = "OFF"
            Else
                node_1.ImageKey = CurrentNode.ImageKey
                node_1.SelectedImageKey = CurrentNode.ImageKey
            End If
            Dim node_2 As TreeNode
            For Each node_2 In node_1.Nodes
                If node_2.ForeColor = Me.panelLegenda_lblHasFattura.ForeColor OrElse node_2.ForeColor = Me.panelLegenda_lblHasProforma.ForeColor Then
                    node_2.ImageKey = "OFF"
                    node_2.SelectedImageKey = "OFF"
                Else
                    node_2.ImageKey = CurrentNode.ImageKey
                    node_2.SelectedImageKey = CurrentNode.ImageKey
                End If
            Next
        Next

        ' Climbs at most two parents to reach the billing-day node, whose Tag holds the day code.
        Dim currentNode2_TaG As TreeNode = e.Node

        If e.Node.Parent IsNot Nothing Then
            currentNode2_TaG = e.Node.Parent
            If currentNode2_TaG.Parent IsNot Nothing Then
                currentNode2_TaG = currentNode2_TaG.Parent
            End If
        End If

        ' A group with no Tag or with code "0" uses the default billing day from the options, or
        ' "UC" when that option is blank. Any other code is passed to GetDataFattura as it is.
        If currentNode2_TaG.Tag Is Nothing OrElse currentNode2_TaG.Tag.ToString = "0" Then
            If Me.ConfigurazioniSoftware.CurrentOptions.GiornoFatturazione.Length > 0 Then
                Me.txtData.Value = Me.GetDataFattura(Me.ConfigurazioniSoftware.CurrentOptions.GiornoFatturazione)
            Else
                Me.txtData.Value = Me.GetDataFattura("UC")
            End If
        Else
            Me.txtData.Value = Me.GetDataFattura(currentNode2_TaG.Tag.ToString)
        End If

    End Sub

    ''' <summary>
    ''' Turns a billing-day code into a date in the chosen year and month. "UC" gives the last day
    ''' of the month. A number followed by "C" gives that day of the month, and a number followed by
    ''' "S" gives that day of the next month. Both are clamped to the month's length.
    ''' </summary>
    Private Function GetDataFattura(ByVal GiornoFatturazione As String) As Date
        Dim Anno As Integer
        Dim Mese As Integer

        ' An empty code returns Nothing, which for a Date is its default value. A code with any
        ' other last character also leaves ValGiorno at the default date.
        If GiornoFatturazione.Length = 0 Then
            Return Nothing
        Else
            Anno = Integer.Parse(Me.cmbAnno.Text)
            Mese = Me.cmbMese.SelectedValue
            Dim ValGiorno As Date
            ' Starts on day 27, which every month has, and steps forward until the month changes,
            ' then steps back one day. Example: February of a leap year goes 27, 28, 29, March 1,
            ' then back to February 29.
            If GiornoFatturazione = "UC" Then
                ValGiorno = New Date(Anno, Mese, 27, New System.Globalization.GregorianCalendar)
                Do Until ValGiorno.Month <> Mese
                    ValGiorno = ValGiorno.AddDays(1)
                Loop
                ValGiorno = ValGiorno.AddDays(-1)
            ElseIf GiornoFatturazione.Substring(GiornoFatturazione.Length - 1, 1) = "C" Then
                Dim giorni As Integer = Date.DaysInMonth(Anno, Mese)
                If giorni > Integer.Parse(GiornoFatturazione.Substring(0, GiornoFatturazione.Length - 1)) Then _
                giorni = Integer.Parse(GiornoFatturazione.Substring(0, GiornoFatturazione.Length - 1))
                ValGiorno = New Date(Anno, Mese, giorni, New System.Globalization.GregorianCalendar)
            ElseIf GiornoFatturazione.Substring(GiornoFatturazione.Length - 1, 1) = "S" Then
                ValGiorno = New Date(Anno, Mese, 1, New System.Globalization.GregorianCalendar)
                ValGiorno = ValGiorno.AddMonths(1)
                Dim giorni As Integer = Date.DaysInMonth(ValGiorno.Year, ValGiorno.Month)
                If giorni > Integer.Parse(GiornoFatturazione.Substring(0, GiornoFatturazione.Length - 1)) Then _
                giorni = Integer.Parse(GiornoFatturazione.Substring(0, GiornoFatturazione.Length - 1))
                ValGiorno = New Date(ValGiorno.Year, ValGiorno.Month, giorni, New System.Globalization.GregorianCalendar)
            End If

            Return ValGiorno

        End If
    End Function

    ''' <summary>
    ''' Dispatches the toolbar. The VIDEO, STAMPA and PDF buttons run the whole generation: validate
    ''' the number, build a document for each checked client, save, update the generated-clients
    ''' file and the tree, then send the documents to the chosen output grouped as selected. HELP
    ''' opens help and OPZIONI opens the options dialog.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Select Case e.Button.Tag.ToString
            Case "VIDEO", "STAMPA", "PDF"

                Me.Cursor = Cursors.WaitCursor

                Dim Anno As Integer
                Dim Mese As Integer
                Anno = Integer.Parse(Me.cmbAnno.Text)
                Mese = Me.cmbMese.SelectedValue

                ' The chosen ordering is stored in the options and saved before generation. The
                ' Select Case below then reads it back from the options.
                Me.ConfigurazioniSoftware.CurrentOptions.OrdineFattureAutomatiche = Me.cmbOrdineFattureAutomatiche.SelectedValue
                Me.ConfigurazioniSoftware.CurrentOptions.Save()

                ' Loads the overdue-payments data for the reports when payments are shown and
                ' printing the payment situation is enabled.
                If _VisualizzaPagamenti AndAlso Me.ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_StampaSituazione = True Then
                    Call GetSituazionePagamenti()
                End If

                Dim CorpoFattura As String = Me.txtCorpoFattura.Text

                ' When the body panel is visible, the edited text has each special-field
                ' description turned back into its key. It is saved as the archive's body text and
                ' used for clients without a personalised body.
                If Me.panelCorpoFattura.Visible = True Then
                    Dim itemParametro As Configurazioni.GenericListClass
                    For Each itemParametro In Me.GlobalParametriCorpoFattura
                        CorpoFattura = CorpoFattura.Replace(itemParametro.Descrizione, itemParametro.Key)
                    Next
                    Dim ArchivioRiferimento As Configurazioni.ClienteArchivioRiferimentoClass = GestioneClientiArchiviRiferimento.GetArchivioRiferimento_ByDescrizione(Me.cmbArchivioRiferimento.Text)
                    ArchivioRiferimento.Descrizione = Me.cmbArchivioRiferimento.Text
                    ArchivioRiferimento.TestoInFattura = CorpoFattura
                    GestioneClientiArchiviRiferimento.Save(ArchivioRiferimento)
                End If

                Dim DataFattura As Date = Me.txtData.Value

                ' Makes sure the folder for the invoice date's year exists under the data path.
                FunzioniFiles.Directory.Create(Me.ConfigurazioniSoftware.PercorsoFilesDB & DataFattura.Year)

                Dim RaggruppamentoSelezionato As FattureRaggruppamentoSelezione
                Dim PathStampeSoprascrittura As String

                ' Issue type 2 or 3 makes every document of the run pro-forma. IsProForma also
                ' selects the numbering series in the checks below.
                Dim TipoFatturazione As Integer = Me.cmbTipoEmissione.SelectedValue
                Dim IsProForma As Boolean = False
                If TipoFatturazione = 2 OrElse TipoFatturazione = 3 Then IsProForma = True

                Dim FatturaNumero As Integer
                ' First pass, with the number box hidden. A result of 1 from the date check stops
                ' the run. Otherwise the first number is proposed from TrovaPrimoNumero for the
                ' date's year and month.
                If Me.txtNumero.Visible = False Then

                    FatturaNumero = GestioneFatture.FattureConDataNumeroSuperiore(DataFattura, 0, "", False, IsProForma, False)
                    If FatturaNumero = 1 Then
                        MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Attenzione_esistono_fatture_pi_recenti_di_questa_data) & Environment.NewLine & Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Impossibile_continuare), Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.Cursor = Cursors.Default
                        Return
                    End If

                    Me.txtNumero.Text = GestioneFatture.TrovaPrimoNumero(DataFattura.Year, DataFattura.Month, "", False, IsProForma, False).ToString

                    ' The default button is No. Answering No reveals the number box and ends the
                    ' run, so the user can type a number and press the output button again. That
                    ' second pass skips this block.
                    If MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Numero_della_prima_fattura_del_mese) & " " & Me.txtNumero.Text & Environment.NewLine & Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.E_corretto) & Environment.NewLine & Environment.NewLine & Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Continuare), Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                        Me.lblNumero.Visible = True
                        Me.txtNumero.Visible = True
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End If

                End If

                ' Checks the number to use against existing documents. Result 1 stops the run for
                ' the date, and 2 or 3 stop it because documents exist from this number on, moving
                ' focus to the number box.
                Select Case GestioneFatture.FattureConDataNumeroSuperiore(DataFattura, Integer.Parse(Me.txtNumero.Text), "", False, IsProForma, False)
                    Case 1
                        MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Attenzione_esistono_fatture_pi_recenti_di_questa_data) & Environment.NewLine & Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Impossibile_continuare), Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    Case 2, 3
                        MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(Constants.DescrizioniInLingua.Attenzione_a_partire_da_questo_numero_esistono_delle_fatture) & " " & Me.txtNumero.Text & " !", Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.txtNumero.Focus()
                        Me.Cursor = Cursors.Default
                        Exit Sub
                End Select

                ' Format for the <<K4>> and <<K5>> amounts. Example: 2 decimals give "#,##0.00",
                ' and 0 gives "#,##0".
                Dim FormatoImporti As String
                If Me.ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA > 0 Then
                    FormatoImporti = "#,##0." & FunzioniStringhe.String_Repeat("0", Me.ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
                Else
                    FormatoImporti = "#,##0"
                End If

                ' Sort expression for the generation order. This is also the order of
                ' DocumentiToSave, and so of the document numbers and of the printed output.
                Dim OrdineFatture As String
                Select Case Me.ConfigurazioniSoftware.CurrentOptions.OrdineFattureAutomatiche
                    Case 0
                        OrdineFatture = "AmministratoreDescrizione, ClienteCodice"
                    Case 1
                        OrdineFatture = "AmministratoreDescrizione, ClienteRagioneSociale"
                    Case 2
                        OrdineFatture = "ClienteCodice"
                    Case Else
                        OrdineFatture = "ClienteRagioneSociale"
                End Select

                ' All clients are loaded with their administrator's description, blank when
                ' AmministratoreID is 0 or less. Sorting by administrator first then groups the
                ' clients of each administrator.
                Dim dt As New DataTable
                With dt.Columns
                    .Add("AmministratoreDescrizione", GetType(String))
                    .Add("ClienteCodice", GetType(Integer))
                    .Add("ClienteRagioneSociale", GetType(String))
                End With

                Dim rw As DataRow
                Dim item As Configurazioni.ClienteClass
                For Each item In GestioneClienti.Load("", False, False, False, 0, False)
                    rw = dt.Rows.Add
                    rw.Item("ClienteCodice") = item.Codice
                    rw.Item("ClienteRagioneSociale") = item.RagioneSociale
                    If item.AmministratoreID > 0 Then
                        rw.Item("AmministratoreDescrizione") = GestioneAmmministratori.GetAmministratore_ByParameter(item.AmministratoreID, "", "", "", "", "").Descrizione
                    Else
                        rw.Item("AmministratoreDescrizione") = String.Empty
                    End If
                Next

                Dim dv As New DataView(dt, String.Empty, OrdineFatture, DataViewRowState.CurrentRows)

                Dim ListClientiPeriodicita As New List(Of ClienteClass)

                Dim item1 As DataRowView
                ' Each client is fetched again by code in the sorted order, giving the list the
                ' generation loop walks.
                For Each item1 In dv
                    ListClientiPeriodicita.Add(GestioneClienti.GetCliente_ByCodice(item1.Item("ClienteCodice")))
                Next

                Dim ClientePeriodicita As New Configurazioni.Visite
                ClientePeriodicita.ConfigurazioniSoftware = Me.ConfigurazioniSoftware

                Dim MesiFatturazione As New List(Of String)

                Dim MesiPrecedenti As New StringBuilder
                Dim DateVisite As New StringBuilder

                Dim Inserito As Boolean

                Dim TotaleVisiteInFattura As Integer
                Dim ImportoTotaleOrario As Double
                Dim ListDateVisite As List(Of VisitaClass)

                Dim DocumentiToSave As New List(Of DocumentoClass)
                Dim PagamentiToSave As New List(Of PagamentoClass)

                ' Next free document ID per "year-month" key of the invoice date, asked from
                ' GestioneFatture once per run and then increased locally. Example: GetFreeID
                ' returning 57 gives 57, 58, 59 for three documents.
                Dim NewFatturaYearMonth As New Dictionary(Of String, Integer)

                Dim ListClientiSelezionatiIDs As New List(Of Integer)

                Dim SubTreeNode As TreeNode
                Dim SubTreeNode2 As TreeNode
                ' Collects the codes of checked client leaves, the third tree level with "ON"
                ' image and a Tag. Clients checked on the screen at the moment of the click are
                ' the only ones invoiced.
                For Each node As TreeNode In Me.tvwClienti.Nodes
                    For Each SubTreeNode In node.Nodes
                        For Each SubTreeNode2 In SubTreeNode.Nodes
                            If SubTreeNode2.Tag IsNot Nothing AndAlso SubTreeNode2.ImageKey = "ON" Then
                                ListClientiSelezionatiIDs.Add(SubTreeNode2.Tag)
                            End If
                        Next
                    Next
                Next

                Dim Fattura As DocumentoClass

                Dim Proforma As Boolean

                Dim MaterialiStd As List(Of MaterialeStandardClass)
                Dim MaterialiInFattura As List(Of FatturaMaterialeClass)
                Dim ImportoTotalematerialiSenzaIva As Double


                For Each ClientePeriodicitaItem In ListClientiPeriodicita

                    Proforma = False

                    ' Proforma here only marks that the client is checked. The document type comes
                    ' from IsProForma.
                    If ListClientiSelezionatiIDs.Contains(ClientePeriodicitaItem.Codice) Then
                        Proforma = True
                    End If

                    If Proforma = True Then
                        Fattura = New DocumentoClass()
                        With Fattura
                            .Data = DataFattura
                            ' Every document in the run gets the current value of the number box.
                            ' The box increases only when a document is kept, so kept documents
                            ' have consecutive numbers.
                            .Numero = Integer.Parse(Me.txtNumero.Text)

                            Dim DataFattura_YearMonth As String = DataFattura.Year & "-" & DataFattura.Month.ToString.PadLeft(2, "0"c)

                            ' The ID is reserved before the amounts are known, so a document
                            ' dropped later still uses up its ID.
                            If NewFatturaYearMonth.ContainsKey(DataFattura_YearMonth) = False Then
                                NewFatturaYearMonth.Add(DataFattura_YearMonth, GestioneFatture.GetFreeID(DataFattura.Year, DataFattura.Month))
                            Else
                                NewFatturaYearMonth(DataFattura_YearMonth) = NewFatturaYearMonth(DataFattura_YearMonth) + 1
                            End If
                            .ID = NewFatturaYearMonth(DataFattura_YearMonth)

                            .IsProForma = IsProForma
                            .ClienteCodice = ClientePeriodicitaItem.Codice
                            .ClienteRagioneSociale = ClientePeriodicitaItem.RagioneSociale
                            .ClienteCodiceFiscale = ClientePeriodicitaItem.CodiceFiscale
                            .ClientePartitaIVA = ClientePeriodicitaItem.PartitaIVA
                            .ClienteIndirizzo = ClientePeriodicitaItem.Indirizzo
                            .ClienteCAP = ClientePeriodicitaItem.CAP
                            .ClienteCitta = ClientePeriodicitaItem.Citta
                            .ClienteProvincia = ClientePeriodicitaItem.Provincia
                            .ClienteTipo = ClientePeriodicitaItem.ClienteTipo
                            .FatturaElettronicaCodice = ClientePeriodicitaItem.FatturaElettronicaCodice
                            .FatturaElettronicaPec = ClientePeriodicitaItem.FatturaElettronicaPec
                            ' Body text priority: the client's own body, otherwise the edited
                            ' panel text when the panel is visible, otherwise the standard text
                            ' from the options.
                            If ClientePeriodicitaItem.HasCorpoFatturaPersonalizzato = False Then
                                If Me.panelCorpoFattura.Visible = True Then
                                    .CorpoFattura = CorpoFattura
                                Else
                                    .CorpoFattura = Me.ConfigurazioniSoftware.CurrentOptions.TestoInFattura
                                End If

                            Else
                                .CorpoFattura = ClientePeriodicitaItem.CorpoFattura
                            End If
                            If ClientePeriodicitaItem.HasDicituraPagamentiPersonalizzata = False Then
                                .PagamentoDescrizione = Me.ConfigurazioniSoftware.CurrentOptions.DicituraPagamentoStandard
                            Else
                                .PagamentoDescrizione = ClientePeriodicitaItem.PagamentoDescrizione
                            End If
                            .HasStampaPagamenti = ClientePeriodicitaItem.HasStampaPagamenti
                            ' VAT wording priority: the fiscal-regime text for regime 1 or 2, then
                            ' the client's own wording, then the standard wording. When all are
                            ' empty the document keeps its default.
                            If Me.ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 1 OrElse Me.ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 2 Then
                                .IvaDicitura = Me.ConfigurazioniSoftware.CurrentOptions.RegimeFiscaleTesto
                            ElseIf ClientePeriodicitaItem.IvaDicitura.Length > 0 Then
                                .IvaDicitura = ClientePeriodicitaItem.IvaDicitura
                            ElseIf Me.ConfigurazioniSoftware.CurrentOptions.DicituraIvaStandard.Length > 0 Then
                                .IvaDicitura = Me.ConfigurazioniSoftware.CurrentOptions.DicituraIvaStandard
                            End If
                            .ClienteHasIvaPers = ClientePeriodicitaItem.HasIvaPersonalizzata
                            .ClienteIvaAliquota = ClientePeriodicitaItem.AliquotaIVA
                            .ClienteFatturaElettronicaIvaCodice = ClientePeriodicitaItem.FatturaElettronicaIvaCodice
                            .HasRitenuta = ClientePeriodicitaItem.HasRitenuta

                            .IsNotaAccredito = False
                        End With

                        Inserito = False
                        MesiFatturazione = New List(Of String)

                        TotaleVisiteInFattura = 0
                        ImportoTotaleOrario = 0

                        ' The months to bill are two-digit codes. A blank value means every month,
                        ' "01" to "12".
                        If ClientePeriodicitaItem.MesiDaFatturare.TrimEnd.Length = 0 Then
                            ClientePeriodicitaItem.MesiDaFatturare = "010203040506070809101112"
                        End If

                        ' Without periodic billing months only the current month can be billed,
                        ' and only if it is in MesiDaFatturare. Example: MesiDaFatturare "0106"
                        ' and month 6 give the entry "6-Anno" and the month text for June.
                        ' Inserito is set either way.
                        If ClientePeriodicitaItem.MesiFatturazione.TrimEnd.Length = 0 Then
                            For i As Integer = 0 To CInt(ClientePeriodicitaItem.MesiDaFatturare.Length / 2) - 1
                                If Mese = Integer.Parse(ClientePeriodicitaItem.MesiDaFatturare.Substring(i * 2, 2)) Then
                                    MesiFatturazione.Add(Mese.ToString & "-" & Anno.ToString)
                                    MesiPrecedenti = New StringBuilder
                                    For Each itemMese As String In MesiFatturazione
                                        MesiPrecedenti.Append(Me.ConfigurazioniSoftware.FindMonthName(Integer.Parse(itemMese.Split("-"c)(0))) & ", ")
                                    Next
                                    MesiPrecedenti.Remove(MesiPrecedenti.Length - 2, 2)
                                    Exit For
                                End If
                            Next
                            Inserito = True
                        Else
                            ' With periodic billing months, the client is billed only in those
                            ' months, and a bill covers every billable month since the previous
                            ' billing month. periodo collects the billing months other than the
                            ' current one.
                            Dim periodo As New List(Of Integer)
                            Dim MesePeriodicita As Integer = 0
                            For i As Integer = 0 To CInt(ClientePeriodicitaItem.MesiFatturazione.Length / 2) - 1
                                MesePeriodicita = Integer.Parse(ClientePeriodicitaItem.MesiFatturazione.Substring(i * 2, 2))
                                If MesePeriodicita = Mese Then
                                    Inserito = True
                                Else
                                    periodo.Add(MesePeriodicita)
                                End If
                            Next
                            If Inserito = True Then
                                ' pre becomes the latest other billing month before the current
                                ' one, or stays 99 when there is none. Example: "03060912" at
                                ' month 6 gives periodo 3, 9, 12 and pre 3.
                                Dim pre As Integer = 99
                                For Each cc As Integer In periodo
                                    If cc < Mese Then
                                        If pre = 99 Then
                                            pre = cc
                                        Else
                                            If cc > pre Then
                                                pre = cc
                                            End If
                                        End If
                                    End If
                                Next
                                ' No earlier billing month this year, so the period started last
                                ' year after the latest billing month. Example: "03060912" at
                                ' month 3 gives pre 12: no months from last year, then January to
                                ' March of this year.
                                If pre > Mese Then
                                    pre = 0
                                    For Each cc As Integer In periodo
                                        If cc > Mese AndAlso cc > pre Then
                                            pre = cc
                                        End If
                                    Next
                                    ' With a single billing month, pre stays 0 and the bill covers
                                    ' the twelve months from the next month of last year up to the
                                    ' current month. Only months listed in MesiDaFatturare are
                                    ' included.
                                    If pre = 0 Then
                                        For i As Integer = Mese + 1 To 12
                                            For cic As Integer = 0 To CInt(ClientePeriodicitaItem.MesiDaFatturare.Length / 2) - 1
                                                If i = Integer.Parse(ClientePeriodicitaItem.MesiDaFatturare.Substring(cic * 2, 2)) Then
                                                    MesiFatturazione.Add(i.ToString & "-" & (Anno - 1).ToString)
                                                End If
                                            Next
                                        Next
                                        For i As Integer = 1 To Mese
                                            For cic As Integer = 0 To CInt(ClientePeriodicitaItem.MesiDaFatturare.Length / 2) - 1
                                                If i = Integer.Parse(ClientePeriodicitaItem.MesiDaFatturare.Substring(cic * 2, 2)) Then
                                                    MesiFatturazione.Add(i.ToString & "-" & Anno.ToString)
                                                End If
                                            Next
                                        Next
                                    Else
                                        For i As Integer = pre + 1 To 12
                                            For cic As Integer = 0 To CInt(ClientePeriodicitaItem.MesiDaFatturare.Length / 2) - 1
                                                If i = Integer.Parse(ClientePeriodicitaItem.MesiDaFatturare.Substring(cic * 2, 2)) Then
                                                    MesiFatturazione.Add(i.ToString & "-" & (Anno - 1).ToString)
                                                End If
                                            Next
                                        Next
                                        For i As Integer = 1 To Mese
                                            For cic As Integer = 0 To CInt(ClientePeriodicitaItem.MesiDaFatturare.Length / 2) - 1
                                                If i = Integer.Parse(ClientePeriodicitaItem.MesiDaFatturare.Substring(cic * 2, 2)) Then
                                                    MesiFatturazione.Add(i.ToString & "-" & Anno.ToString)
                                                End If
                                            Next
                                        Next
                                    End If
                                Else
                                    ' Normal case: the months after the previous billing month up
                                    ' to the current one, all this year. Example: pre 3 at month 6
                                    ' gives "4-Anno", "5-Anno" and "6-Anno".
                                    For i As Integer = pre + 1 To Mese
                                        For cic As Integer = 0 To CInt(ClientePeriodicitaItem.MesiDaFatturare.Length / 2) - 1
                                            If i = Integer.Parse(ClientePeriodicitaItem.MesiDaFatturare.Substring(cic * 2, 2)) Then
                                                MesiFatturazione.Add(i.ToString & "-" & Anno.ToString)
                                            End If
                                        Next
                                    Next
                                End If
                                ' Builds the month-name list for the <<K1>> and <<K6>>
                                ' placeholders and strips the final ", ". It stays empty when no
                                ' month qualified.
                                MesiPrecedenti = New StringBuilder
                                For Each itemMese As String In MesiFatturazione
                                    MesiPrecedenti.Append(Me.ConfigurazioniSoftware.FindMonthName(Integer.Parse(itemMese.Split("-"c)(0))) & ", ")
                                Next
                                If MesiPrecedenti.Length > 0 Then MesiPrecedenti.Remove(MesiPrecedenti.Length - 2, 2)
                            End If
                        End If

                        ' The client's standard materials are billed only for the billed months
                        ' each one allows. Quantity and total are multiplied by that count, and
                        ' the discounted total is added to the taxable amount for materials.
                        MaterialiStd = GestioneClienti.LoadMaterialiStandard(ClientePeriodicitaItem.Codice, False)
                        MaterialiInFattura = New List(Of FatturaMaterialeClass)
                        ImportoTotalematerialiSenzaIva = 0
                        For Each itemMateriale As MaterialeStandardClass In MaterialiStd
                            Dim ListMesiInFattura As New List(Of Integer)
                            ' A material limits its months with a comma-separated list. The
                            ' comparison is textual with the current year, e.g. "4" matches
                            ' "4-Anno" but "04" does not. Months from last year never match.
                            If itemMateriale.MesiFatturazione.Length > 0 Then
                                For Each periodo As String In itemMateriale.MesiFatturazione.Split(","c)
                                    For Each periodoInMesiFatturazione As String In MesiFatturazione
                                        Dim Temp1 As String = String.Empty
                                        If periodo.TrimEnd.Length > 0 Then Temp1 = periodo.Trim & "-" & Anno.ToString
                                        If periodoInMesiFatturazione = Temp1 Then
                                            ListMesiInFattura.Add(Integer.Parse(periodo))
                                            Exit For
                                        End If
                                    Next
                                Next
                            Else
                                For Each periodoInMesiFatturazione As String In MesiFatturazione
                                    ListMesiInFattura.Add(Integer.Parse(periodoInMesiFatturazione.Split("-"c)(0)))
                                Next
                            End If

                            If ListMesiInFattura.Count > 0 Then
                                Dim DescrizioneXStampa As New StringBuilder
                                For Each OkMese As Integer In ListMesiInFattura
                                    DescrizioneXStampa.Append(Me.ConfigurazioniSoftware.FindMonthName(OkMese) & ", ")
                                Next
                                If DescrizioneXStampa.Length > 0 Then DescrizioneXStampa.Remove(DescrizioneXStampa.Length - 2, 2)
                                Dim mat As New FatturaMaterialeClass
                                mat.MaterialeCodice = itemMateriale.MaterialeCodice
                                mat.MaterialeDescrizione = itemMateriale.MaterialeDescrizione
                                ' <<K1>> becomes the list of months this material is billed for,
                                ' and <<K6>> becomes that list followed by the chosen year.
                                mat.MaterialeDescrizione = mat.MaterialeDescrizione.Replace("<<K1>>", DescrizioneXStampa.ToString)
                                mat.MaterialeDescrizione = mat.MaterialeDescrizione.Replace("<<K6>>", DescrizioneXStampa.ToString & " " & cmbAnno.Text)
                                ' Example: 2 matching months, stored total 50 and discount 10 give
                                ' quantity times 2, total 100 and 90 added to the materials
                                ' amount.
                                mat.MaterialeQuantita = itemMateriale.MaterialeQuantita * ListMesiInFattura.Count
                                mat.MaterialeImportoUnitario = itemMateriale.MaterialeImportoUnitario
                                mat.MaterialeImportoTotale = itemMateriale.MaterialeImportoTotale * ListMesiInFattura.Count
                                mat.MaterialeSconto = itemMateriale.MaterialeSconto
                                MaterialiInFattura.Add(mat)
                                ImportoTotalematerialiSenzaIva = ImportoTotalematerialiSenzaIva + (mat.MaterialeImportoTotale * (1 - (mat.MaterialeSconto / 100)))
                            End If
                        Next

                        ' Billable materials alone are enough to produce a document, even if the
                        ' month rules gave no billed month.
                        If MaterialiInFattura.Count > 0 Then Inserito = True
                        If Inserito Then
                            TotaleVisiteInFattura = 0

                            DateVisite = New StringBuilder
                            ' Counts the client's visits in each billed month and adds their
                            ' hours. A visit with employees counts its hours once per employee.
                            ' The visit days go into the <<K3>> text, each month's days followed
                            ' by the month name. Example: visits on days 3 and 17 of April give "3
                            ' - 17 April ".
                            For Each RefMese In MesiFatturazione
                                ListDateVisite = ClientePeriodicita.Load(Integer.Parse(RefMese.Split("-"c)(0)), Integer.Parse(RefMese.Split("-"c)(1)), Integer.Parse(RefMese.Split("-"c)(0)), Integer.Parse(RefMese.Split("-"c)(1)), True)
                                For Each itemVisita As VisitaClass In ListDateVisite
                                    If itemVisita.ClienteID = ClientePeriodicitaItem.Codice Then
                                        DateVisite.Append(itemVisita.Data.Day & " - ")
                                        TotaleVisiteInFattura = TotaleVisiteInFattura + 1
                                        If itemVisita.VisiteDipendenti.Count > 0 Then
                                            ImportoTotaleOrario += itemVisita.VisiteDipendenti.Count * itemVisita.OreVisita
                                        Else
                                            ImportoTotaleOrario += itemVisita.OreVisita
                                        End If
                                    End If
                                Next
                                If DateVisite.ToString.Length > 0 Then DateVisite.Remove(DateVisite.Length - 2, 2)
                                DateVisite.Append(Me.ConfigurazioniSoftware.FindMonthName(Integer.Parse(RefMese.Split("-"c)(0))) & " ")
                            Next

                            Dim AliquotaIva As Double
                            ' With IvaApplicazione "SEMPRE" the standard rate applies to everyone.
                            ' Otherwise a client with a personalised rate uses its own rate.
                            If Me.ConfigurazioniSoftware.CurrentOptions.IvaApplicazione = "SEMPRE" Then
                                AliquotaIva = Me.ConfigurazioniSoftware.CurrentOptions.AliquotaIVA
                            Else
                                If ClientePeriodicitaItem.HasIvaPersonalizzata = False Then
                                    AliquotaIva = Me.ConfigurazioniSoftware.CurrentOptions.AliquotaIVA
                                Else
                                    AliquotaIva = ClientePeriodicitaItem.AliquotaIVA
                                End If
                            End If

                            ' Taxable base by calculation type: visits times the visit price,
                            ' hours times the hourly price, or billed months times the fixed
                            ' monthly fee. ImportiInFattura returns False for a total of zero or
                            ' less, and that document is dropped.
                            Select Case ClientePeriodicitaItem.TipoCalcolo
                                Case TipoCalcolo.PER_VISITA
                                    Inserito = ImportiInFattura(Fattura, TotaleVisiteInFattura * ClientePeriodicitaItem.ImportoVisita, AliquotaIva, ImportoTotalematerialiSenzaIva)
                                Case TipoCalcolo.PER_ORE
                                    Inserito = ImportiInFattura(Fattura, ImportoTotaleOrario * ClientePeriodicitaItem.ImportoOrario, AliquotaIva, ImportoTotalematerialiSenzaIva)
                                Case Else
                                    Inserito = ImportiInFattura(Fattura, MesiFatturazione.Count * ClientePeriodicitaItem.ImportoFissoMensile, AliquotaIva, ImportoTotalematerialiSenzaIva)
                            End Select

                            If Inserito = True Then

                                ' Fills the body placeholders: months, months with year, visit
                                ' count, hours and visit dates. The ImportiInFattura call just
                                ' above must run first, because <<K4>> and <<K5>> read the fields
                                ' it sets.
                                Fattura.CorpoFattura = Fattura.CorpoFattura.Replace("<<K1>>", MesiPrecedenti.ToString)
                                Fattura.CorpoFattura = Fattura.CorpoFattura.Replace("<<K6>>", MesiPrecedenti.ToString & " " & cmbAnno.Text)
                                Fattura.CorpoFattura = Fattura.CorpoFattura.Replace("<<K2>>", TotaleVisiteInFattura.ToString)
                                Fattura.CorpoFattura = Fattura.CorpoFattura.Replace("<<K8>>", ImportoTotaleOrario.ToString)

                                If TotaleVisiteInFattura > 0 Then
                                    Fattura.CorpoFattura = Fattura.CorpoFattura.Replace("<<K3>>", DateVisite.ToString)
                                Else
                                    Fattura.CorpoFattura = Fattura.CorpoFattura.Replace("<<K3>>", String.Empty)
                                End If
                                ' Taxable amount and total go into the text only for documents
                                ' without materials. Otherwise those placeholders are removed. The
                                ' total is the one before any stamp duty added in
                                ' ImportiInFattura.
                                If MaterialiInFattura.Count = 0 Then
                                    Fattura.CorpoFattura = Fattura.CorpoFattura.Replace("<<K4>>", Me.ConfigurazioniSoftware.CurrentOptions.Valuta & " " & Imponibile_Fattura.ToString(FormatoImporti))
                                    Fattura.CorpoFattura = Fattura.CorpoFattura.Replace("<<K5>>", Me.ConfigurazioniSoftware.CurrentOptions.Valuta & " " & Totale_Fattura.ToString(FormatoImporti))
                                Else
                                    Fattura.CorpoFattura = Fattura.CorpoFattura.Replace("<<K4>>", String.Empty)
                                    Fattura.CorpoFattura = Fattura.CorpoFattura.Replace("<<K5>>", String.Empty)
                                End If
                                Me.txtNumero.Text = Integer.Parse(Me.txtNumero.Text) + 1

                                Fattura.Materiali = MaterialiInFattura

                                Dim _Fattura_Pagamenti_Riferimenti As New List(Of String)

                                ' With payments shown, the client's payment configuration gives
                                ' the due dates for the document's date and total. Each payment is
                                ' linked to the document ID, and a "year-month" reference such as
                                ' "2-5" is kept on the document per due date.
                                If _VisualizzaPagamenti = True Then
                                    Fattura.PagamentoConfigurazione = ClientePeriodicitaItem.PagamentoConfigurazione
                                    Dim PagamentiFattura As List(Of PagamentoClass) = GestionePagamentiConfigura.GetScadenzeConfigura(ClientePeriodicitaItem.PagamentoConfigurazione, Fattura.Data, Fattura.TotaleFattura)
                                    For Each itemPag As PagamentoClass In PagamentiFattura
                                        itemPag.DataFattura = Fattura.Data
                                        itemPag.DocumentoID = Fattura.ID
                                        itemPag.TotaleFattura = Fattura.TotaleFattura
                                        PagamentiToSave.Add(itemPag)
                                        _Fattura_Pagamenti_Riferimenti.Add(itemPag.DataScadenza.Year.ToString.TrimEnd & "-" & itemPag.DataScadenza.Month.ToString.TrimEnd)
                                    Next
                                End If
                                Fattura.PagamentiRiferimenti = _Fattura_Pagamenti_Riferimenti

                                ' The administrator is copied only for documents with a client
                                ' code above zero.
                                If Fattura.ClienteCodice > 0 Then
                                    Fattura.AmministratoreID = ClientePeriodicitaItem.AmministratoreID
                                End If

                                DocumentiToSave.Add(Fattura)

                            End If
                        End If
                    End If
                Next

                ' Documents and payments are saved before the generated-clients file is written
                ' and the tree is rebuilt. The rebuilt tree then shows the new clients in red or
                ' orange.
                GestioneFatture.Save(DocumentiToSave)
                GestionePagamenti.Save(PagamentiToSave)

                Call SavingGenerateData(DocumentiToSave)
                Call GenerateTree()

                Dim ListadaStampare As New Dictionary(Of String, List(Of DocumentoClass))
                ' Default output: one group per month, written to the configured invoice folder if
                ' it exists, else to the general PDF folder. For PDF, the dialog's folder and
                ' grouping replace both.
                RaggruppamentoSelezionato = FattureRaggruppamentoSelezione.MESE
                PathStampeSoprascrittura = Me.ConfigurazioniSoftware.PercorsoFilesPdf
                If FunzioniFiles.Directory.TestaEsistenza(Me.ConfigurazioniSoftware.CurrentOptions.PathFatture) Then
                    PathStampeSoprascrittura = Me.ConfigurazioniSoftware.CurrentOptions.PathFatture
                End If

                If e.Button.Tag.ToString = "PDF" Then
                    Dim subForm As New ParametriStampaPdf
                    subForm.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                    subForm.ShowDialog()
                    PathStampeSoprascrittura = subForm.PercorsoSalvataggio
                    RaggruppamentoSelezionato = subForm.RaggruppamentoSelezionato
                    subForm.Dispose()
                End If

                ' Groups the saved documents by the chosen key. Month uses year and month name.
                ' Client code uses the code, or the name when the code is 0 or less. Client uses
                ' the name. Administrator uses the administrator's description, falling back to
                ' the code or name.
                For Each itemDoc As DocumentoClass In DocumentiToSave
                    Select Case RaggruppamentoSelezionato
                        Case FattureRaggruppamentoSelezione.MESE
                            Dim RefIndex As String = Anno & "_" & Me.cmbMese.Text
                            If ListadaStampare.ContainsKey(RefIndex) = False Then
                                ListadaStampare.Add(RefIndex, New List(Of DocumentoClass))
                            End If
                            ListadaStampare(RefIndex).Add(itemDoc)
                        Case FattureRaggruppamentoSelezione.CODICE_CLIENTE
                            If itemDoc.ClienteCodice > 0 Then
                                Dim RefIndex As String = itemDoc.ClienteCodice.ToString
                                If ListadaStampare.ContainsKey(RefIndex) = False Then
                                    ListadaStampare.Add(RefIndex, New List(Of DocumentoClass))
                                End If
                                ListadaStampare(RefIndex).Add(itemDoc)
                            Else
                                Dim RefIndex As String = itemDoc.ClienteRagioneSociale
                                If ListadaStampare.ContainsKey(RefIndex) = False Then
                                    ListadaStampare.Add(RefIndex, New List(Of DocumentoClass))
                                End If
                                ListadaStampare(RefIndex).Add(itemDoc)
                            End If
                        Case FattureRaggruppamentoSelezione.CLIENTE
                            Dim RefIndex As String = itemDoc.ClienteRagioneSociale
                            If ListadaStampare.ContainsKey(RefIndex) = False Then
                                ListadaStampare.Add(RefIndex, New List(Of DocumentoClass))
                            End If
                            ListadaStampare(RefIndex).Add(itemDoc)
                        ' Number grouping gives each document its own key. Example: pro-forma
                        ' number 12 of year Y gives "PF_Y-12", and credit notes get "NC_".
                        Case FattureRaggruppamentoSelezione.NUMERO_FATTURA
                            Dim RefIndex As String = String.Empty
                            If itemDoc.IsProForma = True Then
                                RefIndex = "PF_"
                            ElseIf itemDoc.IsNotaAccredito Then
                                RefIndex = "NC_"
                            End If
                            RefIndex &= itemDoc.Data.Year.ToString & "-" & itemDoc.Numero.ToString
                            If ListadaStampare.ContainsKey(RefIndex) = False Then
                                ListadaStampare.Add(RefIndex, New List(Of DocumentoClass))
                            End If
                            ListadaStampare(RefIndex).Add(itemDoc)
                        Case FattureRaggruppamentoSelezione.AMMINISTRATORE
                            If itemDoc.ClienteCodice > 0 Then
                                Dim RefIndex As String = String.Empty

                                Dim ClienteTemp As ClienteClass = GestioneClienti.GetCliente_ByCodice(itemDoc.ClienteCodice)
                                If ClienteTemp.AmministratoreID > 0 Then
                                    RefIndex = GestioneAmmministratori.GetAmministratore_ByParameter(ClienteTemp.AmministratoreID, "", "", "", "", "").Descrizione
                                End If

                                If RefIndex.Length = 0 Then RefIndex = itemDoc.ClienteCodice.ToString
                                If ListadaStampare.ContainsKey(RefIndex) = False Then
                                    ListadaStampare.Add(RefIndex, New List(Of DocumentoClass))
                                End If
                                ListadaStampare(RefIndex).Add(itemDoc)
                            Else
                                Dim RefIndex As String = itemDoc.ClienteRagioneSociale
                                If ListadaStampare.ContainsKey(RefIndex) = False Then
                                    ListadaStampare.Add(RefIndex, New List(Of DocumentoClass))
                                End If
                                ListadaStampare(RefIndex).Add(itemDoc)
                            End If
                    End Select
                Next

                ' A separate payments object is given to the reports, configured like the others.
                Dim GestionePagamentiStampa As New Configurazioni.Pagamenti
                GestionePagamentiStampa.ConfigurazioniSoftware = Me.ConfigurazioniSoftware

                Dim RepoName_Init As String
                RepoName_Init = "FATTURE"

                ' The PDF files written in this run, so that each group keeps its own file.
                Dim FilePdfScritti As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                ' One report per group, shown modally and disposed before the next. For screen or
                ' printer output this means one window or print job per group.
                For Each key As String In ListadaStampare.Keys

                    Dim PrintingReport As New Reports.ReportConfig_New

                    Dim ListOnePrint As New List(Of DocumentoClass)
                    For Each itemDoc As DocumentoClass In ListadaStampare(key)
                        ListOnePrint.Add(itemDoc)
                    Next

                    With PrintingReport
                        .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                        .ReportName = RepoName_Init
                        .VisualizzaPagamenti = Me.VisualizzaPagamenti
                        .GestionePagamenti = GestionePagamentiStampa
                        .DocumentiToPrint = ListOnePrint
                        .PagamentiScadutiList = PagamentiScadutiList
                        .PagamentiSituazioneList = PagamentiSituazioneList

                        Select Case e.Button.Tag.ToString
                            Case "VIDEO"
                                .TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.VIDEO
                            Case "PDF"
                                ' The group key is made a valid file name and cut to 30
                                ' characters. A key sharing its first 30 characters with an earlier
                                ' one gets its number among the files of this run, so no group
                                ' overwrites another's file.
                                Dim NomeFile As String = FunzioniFiles.File.GetValidName(key)
                                If NomeFile.Length > 30 Then
                                    .FileName = PathStampeSoprascrittura & NomeFile.Substring(0, 30) & ".pdf"
                                Else
                                    .FileName = PathStampeSoprascrittura & NomeFile & ".pdf"
                                End If
                                .FileName = FunzioniFiles.File.GetUnusedName(.FileName, FilePdfScritti)
                                .TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.PDF
                                .WindowState = System.Windows.Forms.FormWindowState.Minimized
                            Case Else
                                .TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.STAMPANTE
                        End Select

                        .ShowDialog()
                        .Controls.Clear()
                        .Dispose()
                    End With
                Next

                ' Hides the number box again, so the next run proposes a new first number.
                Me.lblNumero.Visible = False
                Me.txtNumero.Visible = False

                Me.Cursor = Cursors.Default

                ' After PDF output the folder used is shown, and the handler ends there.
                If e.Button.Tag.ToString = "PDF" Then
                    MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(Configurazioni.Constants.DescrizioniInLingua.Generazione_di_file_PDF_completata) & Environment.NewLine & PathStampeSoprascrittura, Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

            Case "HELP"
                If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    Me.ConfigurazioniSoftware.Help_Avvia("Fatture Automatiche")
                Else
                    Me.ConfigurazioniSoftware.Help_Avvia("Automatic Invoicing")
                End If
            ' After the options dialog the payment situation is loaded only if it is still empty,
            ' since the options may have just enabled it.
            Case "OPZIONI"
                Dim Fat_OPT As New Opzioni
                Fat_OPT.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                Fat_OPT.VisualizzaPagamenti = Me.VisualizzaPagamenti
                Fat_OPT.ShowDialog()
                If _VisualizzaPagamenti AndAlso Me.ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_StampaSituazione = True AndAlso PagamentiScadutiList.Count = 0 Then
                    Me.Cursor = Cursors.WaitCursor
                    Call GetSituazionePagamenti()
                    Me.Cursor = Cursors.Default
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Computes taxable amount, VAT, withholding and total for one document and stores them in the
    ''' form fields the caller reads. When the total is above zero, it fills the document's single
    ''' amount line from the standard VAT code, adds stamp duty above the threshold and returns
    ''' True. Otherwise the document is left unchanged and it returns False.
    ''' </summary>
    Private Function ImportiInFattura(ByVal Fattura As Configurazioni.DocumentoClass, _
                                      ByVal ImponibileOrdinario As Double, ByVal AliquotaIVA As Double, ByVal ImportoMateriali As Double) As Boolean

        Dim Imponibile As Double = 0
        Dim IVA As Double = 0
        Dim Ritenuta As Double = 0
        Dim TotaleDocumento As Double = 0

        With Me.ConfigurazioniSoftware

            Dim ValArrotIVA As Double = 0
            ' An offset just under half a unit of the last kept decimal pushes the rounding up or
            ' down. Example: 2 decimals give 4.9 / 10^3 = 0.0049. On 22.022 of VAT, "ECCESSO"
            ' gives 22.0269, rounded to 22.03, while "DIFETTO" gives 22.0171, rounded to 22.02.
            Select Case .CurrentOptions.TipoArrotondamentoIVA
                Case "ECCESSO"
                    ValArrotIVA = 4.9 / (10 ^ (.CurrentOptions.DecimaliArrotondamentoIVA + 1))
                Case "DIFETTO"
                    ValArrotIVA = -4.9 / (10 ^ (.CurrentOptions.DecimaliArrotondamentoIVA + 1))
                Case Else
            End Select

            ' The taxable base is the ordinary amount plus the materials net of discount. Example:
            ' 100 plus 0.10 gives 100.10, and at 22% the VAT before rounding is 22.022.
            Imponibile = ImponibileOrdinario + ImportoMateriali
            IVA = Math.Round(Imponibile * AliquotaIVA / 100 + ValArrotIVA, .CurrentOptions.DecimaliArrotondamentoIVA)

            ' Withholding applies to every document when RitenutaApplicazione is "SEMPRE",
            ' otherwise only to clients marked HasRitenuta. It is rounded to the same decimals as
            ' VAT.
            If .CurrentOptions.RitenutaApplicazione = "SEMPRE" Then
                Ritenuta = Math.Round(Imponibile * .CurrentOptions.Ritenuta / 100, .CurrentOptions.DecimaliArrotondamentoIVA)
            Else
                If Fattura.HasRitenuta Then
                    Ritenuta = Math.Round(Imponibile * .CurrentOptions.Ritenuta / 100, .CurrentOptions.DecimaliArrotondamentoIVA)
                End If
            End If

            ' Withholding is subtracted when RitenutaFunzione is "-" and added otherwise. Example:
            ' 100.10 + 22.03 - 20.02 = 102.11.
            If .CurrentOptions.RitenutaFunzione = "-" Then
                TotaleDocumento = Imponibile + IVA - Ritenuta
            Else
                TotaleDocumento = Imponibile + IVA + Ritenuta
            End If

        End With

        Me.Imponibile_Fattura = Imponibile
        Me.IVA_Fattura = IVA
        Me.Totale_Fattura = TotaleDocumento

        ' A total of zero or less produces no document. The caller then skips numbering, payments
        ' and saving for that client.
        If TotaleDocumento > 0 Then

            Dim importi As New List(Of DocumentoImportoClass)

            Dim importo As New DocumentoImportoClass
            With importo
                .CodiceIva = Me.CodiceIvaStd.Codice
                .Sigla = Me.CodiceIvaStd.Sigla
                .Imponibile = Imponibile_Fattura
                .AliquotaIVA = AliquotaIVA
                .ImportoIVA = IVA_Fattura
                .IvaDicitura = Me.CodiceIvaStd.DescrizioneStampa.Replace("<<K1>>", .AliquotaIVA.ToString)
                .AliquotaRitenuta = ConfigurazioniSoftware.CurrentOptions.Ritenuta
                .ImportoRitenuta = Ritenuta
            End With
            importi.Add(importo)

            With Fattura
                .Ritenuta = Ritenuta
                .Importi = importi
                .TotaleFattura = Totale_Fattura

                ' A negative threshold turns stamp duty off. Otherwise a total strictly above the
                ' threshold gets the duty and its wording, and the duty is added to the document
                ' total but not to Totale_Fattura.
                If Me.ConfigurazioniSoftware.CurrentOptions.ImpostaBolloOltre >= 0 Then
                    If .TotaleFattura > Me.ConfigurazioniSoftware.CurrentOptions.ImpostaBolloOltre Then
                        .ImpostaBollo = Me.ConfigurazioniSoftware.CurrentOptions.ImpostaBollo
                        .TotaleFattura += Me.ConfigurazioniSoftware.CurrentOptions.ImpostaBollo
                        .ImpostaBolloDicitura = Me.ConfigurazioniSoftware.CurrentOptions.ImpostaBolloDicitura
                    End If
                End If

                ' The ordinary amount, without materials, is kept on the document apart from the
                ' taxable total.
                .InterventiOrdinari = ImponibileOrdinario
            End With

            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Rebuilds the payment maps passed to the reports. Every client with loaded payments gets an
    ''' entry with status 0. An unpaid payment at least Fattura_Pagamenti_GiorniInsoluti days past
    ''' due is added to the client's overdue list and sets its status to 2.
    ''' </summary>
    Private Sub GetSituazionePagamenti()
        PagamentiScadutiList.Clear()
        PagamentiSituazioneList.Clear()

        Dim AnniDefiniti As List(Of Integer) = Me.ConfigurazioniSoftware.GetAnniDefiniti()
        If AnniDefiniti.Count > 0 Then
            Dim DataStartMonitoraggio As Date = DateAdd(DateInterval.Month, -1 * Me.ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamentiPerMesi, Now)

            ' The second argument is the last entry of the defined years minus 2, and the load
            ' reaches the current month and year. The maps are left empty when no year is defined.
            Dim PagamentiScadenza As List(Of PagamentoClass) = GestionePagamenti.Load(1, AnniDefiniti(AnniDefiniti.Count - 1) - 2, Now.Month, Now.Year, True, 0)

            Dim Pag As PagamentoClass
            For Each Pag In PagamentiScadenza

                ' Both maps get their entry together, keyed by the same client code, so they
                ' always hold the same clients.
                If PagamentiSituazioneList.ContainsKey(Pag.ClienteID) = False Then
                    PagamentiScadutiList.Add(Pag.ClienteID, New List(Of PagamentoClass))
                    PagamentiSituazioneList.Add(Pag.ClienteID, 0)
                End If

                If Pag.Pagato = False Then
                    ' Example: with 30 days set, a payment due 30 or more days before today is
                    ' overdue, and one due 29 days ago is not.
                    If DateDiff(DateInterval.Day, Pag.DataScadenza, Now.Date) >= Me.ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_GiorniInsoluti Then
                        PagamentiScadutiList(Pag.ClienteID).Add(Pag)
                        PagamentiSituazioneList(Pag.ClienteID) = 2
                    End If
                End If

            Next
        End If

    End Sub

End Class
