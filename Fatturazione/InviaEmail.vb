' Loads the documents of one month, groups them into rows by client, by number or by
' administrator, prints one PDF per shown row and e-mails each row the user flags, attaching that
' PDF and any extra files. Load builds and fills the controls from the user's settings, and
' ConfiguraOggetti sizes them and hides the grid. Each Visualizza first stores the send state of
' the rows already in the grid, then rebuilds dtFatture, restores earlier send flags and binds a
' filtered view. SendingEmail walks the table for rows with IsSending set. SavingSended writes
' IsSended and HasReceived back under the year, month and grouping kept in
' SendingData_Selection_OLD, and the closing handler calls it too.
Imports Configurazioni
Imports FunzioniComuni
Imports Ricerca
Imports DevComponents.DotNetBar
Imports C1.Win.C1TrueDBGrid
Imports System.IO

Public Class InviaEmail

   Public Sub New()

      ' Chiamata richiesta dalla finestra di progettazione.
      InitializeComponent()

      ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

   End Sub

#Region "Dichiarazioni Variabili"
   Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
   Private ReadOnly FunzioniFiles As New GestioneFiles
   Private ReadOnly FunzioniMail As New GestioneMail

   'Oggetti
   Private ReadOnly panelSelezione As New MyPanel
   Private ReadOnly panelSelezione_Row1 As New MyPanel
   Private ReadOnly panelSelezione_Row2 As New MyPanel
   Private ReadOnly panelSelezione_lblAnno As New MyLabel
   Private ReadOnly panelSelezione_lblMese As New MyLabel
   Private ReadOnly panelSelezione_cmbMese As New MyComboBox
   Private ReadOnly panelSelezione_cmbAnno As New MyComboBox
   Private ReadOnly lblTipoDocumento As New MyLabel
   Private ReadOnly cmbTipoDocumento As New MyComboBox
   Private ReadOnly panelSelezione_lblRaggruppameto As New MyLabel
   Private ReadOnly panelSelezione_cmbRaggruppamento As New MyComboBox
   Private ReadOnly lblSelezioneInviate As New MyLabel
   Private ReadOnly lblVisualizzateMax As New MyLabel
   Private ReadOnly cmbSelezioneInviate As New MyComboBox
   Private ReadOnly cmbVisualizzateMax As New MyComboBox
   Private ReadOnly cmbEmailPresente As New MyComboBox
   Private ReadOnly panelSelezione_btnVisualizza As New MyButton

   ''' <summary>
   ''' Holds one row per group of documents. Its columns are added on the first Visualizza and kept;
   ''' its rows are cleared each time. The hidden columns FattureComplete, FattureImporto, FileName,
   ''' AllegatiComplete and Codice carry the data SendingEmail reads.
   ''' </summary>
   Private ReadOnly dtFatture As New DataTable
   ''' <summary>
   ''' Filtered view over dtFatture that the grid is bound to. It is Nothing until the first
   ''' Visualizza, and btnSelectAll_Click checks for that before walking it.
   ''' </summary>
   Private dvFatture As DataView
   Private ReadOnly gridFatture As New MyDataGrid
   Private ReadOnly gridFatture_colCodiceAnagrafica As New MyDataGridNumericColumn
   Private ReadOnly gridFatture_colIntestazione As New MyDataGridTextColumn
   Private ReadOnly gridFatture_colFatture As New MyDataGridTextColumn
   Private ReadOnly gridFatture_colFattureComplete As New MyDataGridTextColumn
   Private ReadOnly gridFatture_colFattureImporto As New MyDataGridTextColumn
   Private ReadOnly gridFatture_colFileName As New MyDataGridTextColumn
   Private ReadOnly gridFatture_colEmail As New MyDataGridTextColumn
   Private ReadOnly gridFatture_colAllegati As New MyDataGridTextColumn
   Private ReadOnly gridFatture_colAllegatiBtn As New MyDataGridTextColumn
   Private ReadOnly gridFatture_colAllegatiToSend As New MyDataGridTextColumn
   Private ReadOnly gridFatture_colAllegatiDelete As New MyDataGridTextColumn
   Private ReadOnly gridFatture_colSend As New MyDataGridTextColumn
   Private ReadOnly gridFatture_colInviata As New MyDataGridCheckBoxColumn
   Private ReadOnly gridFatture_colIsSending As New MyDataGridCheckBoxColumn
   Private ReadOnly gridFatture_colHasRicevuta As New MyDataGridCheckBoxColumn
   Private ReadOnly btnSelectAll As New MyButton

   Private ReadOnly btnSendToAll As New MyButton
   Private ReadOnly lblSendToAll_Waiting As New MyLabel
   Private ReadOnly txtSendToAll_Waiting As New MyNumericBox
   Private ReadOnly btnAllegatiMultipli As New MyButton

   Private ReadOnly panelSmtp As New MyPanel
   Private ReadOnly panelSmtp_lblDominio As New MyLabel
   Private ReadOnly panelSmtp_lblUserName As New MyLabel
   Private ReadOnly panelSmtp_lblPassword As New MyLabel
   Private ReadOnly panelSmtp_txtDominio As New MyTextBox
   Private ReadOnly panelSmtp_txtUserName As New MyTextBox
   Private ReadOnly panelSmtp_txtPassword As New MyTextBox
   Private ReadOnly panelSmtp_lblPorta As New MyLabel
   Private ReadOnly panelSmtp_txtPorta As New MyNumericBox
   Private ReadOnly panelSmtp_lblSender As New MyLabel
   Private ReadOnly panelSmtp_txtSender As New MyTextBox
   Private ReadOnly panelSmtp_lblIsPostaCertificata As New MyLabel
   Private ReadOnly panelSmtp_chkIsPostaCertificata As New MyCheckBox

   Private ReadOnly panelMessage As New MyPanel
   Private ReadOnly panelMessage_lblSubject As New MyLabel
   Private ReadOnly panelMessage_lblBody As New MyLabel
   Private ReadOnly panelMessage_txtSubject As New MyTextBox
   Private ReadOnly panelMessage_txtBody As New MyTextBox
   Private ReadOnly panelMessage_lblConfermaLettura As New MyLabel
   Private ReadOnly panelMessage_chkConfermaLettura As New MyCheckBox

   Private ReadOnly tlbStandard As New MyToolBar
   Private ReadOnly tlbBtnHelp As New MyToolBarButton
   Private ReadOnly tlbBtnExcel As New MyToolBarButton

   Private ReadOnly btnAnnulla As New MyButton

   ''' <summary>
   ''' Passed to the invoice report and to the multiple-attachment form. This form only reads it, so
   ''' the caller decides its value.
   ''' </summary>
   Private _VisualizzaPagamenti As Boolean = False
   '--------------------------
   'Gestioni Database
   Private ReadOnly GestioneClienti As New Configurazioni.Clienti
   Private ReadOnly GestioneAmministratori As New Configurazioni.Amministratori
   Private ReadOnly GestioneFatture As New Configurazioni.Fatture
   Private ReadOnly GestionePagamenti As New Configurazioni.Pagamenti
   ''' <summary>
   ''' Selection of the rows now in the grid, written as year_month_grouping at the end of each
   ''' Visualizza and empty until then. Changing the combos does not update it, so saving always
   ''' uses the values the rows were loaded with, not the ones currently shown.
   ''' </summary>
   Private SendingData_Selection_OLD As String = String.Empty
#End Region

#Region "Proprietà"

   ''' <summary>
   ''' Must be assigned before the form loads. Load reads it at once for layout, texts and user
   ''' settings and hands it to the four data helpers.
   ''' </summary>
   Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
      Set(value As Configurazioni.ConfigurazioniSoftware)
         _ConfigurazioniSoftware = value
      End Set
      Get
         Return _ConfigurazioniSoftware
      End Get
   End Property

   ''' <summary>
   ''' Read by Visualizza for the invoice report and by the multiple-attachment form, so it must be
   ''' set before the user presses Visualizza.
   ''' </summary>
   Public Property VisualizzaPagamenti As Boolean
      Get
         Return _VisualizzaPagamenti
      End Get
      Set(value As Boolean)
         _VisualizzaPagamenti = value
      End Set
   End Property

#End Region

#Region " Eventi Form "

   ''' <summary>
   ''' Wires the handlers by hand and builds every control with a row and column position. It then
   ''' binds the combo lists, copies the stored SMTP and message settings in and lets
   ''' ConfiguraOggetti size the layout. The form stays invisible while this runs, so the half-built
   ''' layout is never drawn.
   ''' </summary>
   Private Sub InviaEmail_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
      AddHandler Me.tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
      AddHandler gridFatture.FetchCellTips, AddressOf gridFatture_FetchCellTips
      AddHandler gridFatture.ButtonClick, AddressOf gridFatture_ButtonClick
      AddHandler Me.panelSelezione_btnVisualizza.Click, AddressOf panelSelezione_btnVisualizza_Click
      AddHandler Me.btnSelectAll.Click, AddressOf btnSelectAll_Click
      AddHandler Me.btnSendToAll.Click, AddressOf btnSendToAll_Click
      AddHandler Me.btnAllegatiMultipli.Click, AddressOf btnAllegatiMultipli_Click
      AddHandler Me.btnAnnulla.Click, AddressOf btnAnnulla_Click

      Me.Visible = False

      'CONFIGURAZIONI PER RIDIMENSIONAMENTO OGGETTI
      With ConfigurazioniSoftware

         'CONFIGURAZIONE STANDARD DEL FORM E DELLE SUE PROPRIETà
         ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
         Me.Text = .DescrizioniInLingua(974) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"

      End With

      ' The Tag strings given here are what tlbStandard_ButtonClick switches on.
      With Me.tlbStandard
         'TOOLBAR
         With .Buttons
            .Add(Me.tlbBtnHelp)
            .Add(Me.tlbBtnExcel)
         End With
         .ImageList = Me.ConfigurazioniSoftware.imlStandard
         With Me.tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = 146
            .Tag = "HELP"
         End With
         With Me.tlbBtnExcel
            .ImageKey = "EXCEL"
            .IndiceDescrizione = 847
            .Tag = "EXCEL"
         End With
      End With
      'TOOLBAR
      Me.Controls.Add(Me.tlbStandard)

      Me.panelSelezione.PosizioneRiga = 1
      Me.Controls.Add(Me.panelSelezione)

      'Anno - Mese - Raggruppamento
      With Me.panelSelezione_Row1
         .PosizioneRiga = 1
         .BorderStyle = Windows.Forms.BorderStyle.None
      End With
      Me.panelSelezione.Controls.Add(Me.panelSelezione_Row1)

      'Mese 
      With Me.panelSelezione_lblMese
         .PosizioneRiga = 1
         .PosizioneColonna = 1
         .IndiceDescrizione = 67
      End With
      Me.panelSelezione_Row1.Controls.Add(Me.panelSelezione_lblMese)
      With Me.panelSelezione_cmbMese
         .PosizioneRiga = Me.panelSelezione_lblMese.PosizioneRiga
         .PosizioneColonna = 2
         .DropDownStyle = ComboBoxStyle.DropDownList
      End With
      Me.panelSelezione_Row1.Controls.Add(Me.panelSelezione_cmbMese)
      With Me.panelSelezione_cmbMese
         .ValueMember = "ID"
         .DisplayMember = "Descrizione"
         .DataSource = ConfigurazioniSoftware.GlobalMesi
         ' The list is bound before SelectedValue is set, so the current month can be found among
         ' the IDs 1 to 12 supplied by GlobalMesi.
         .SelectedValue = Now.Date.Month
      End With

      'Anno
      With Me.panelSelezione_lblAnno
         .PosizioneRiga = Me.panelSelezione_lblMese.PosizioneRiga
         .PosizioneColonna = 3
         .IndiceDescrizione = 66
      End With
      Me.panelSelezione_Row1.Controls.Add(Me.panelSelezione_lblAnno)
      With Me.panelSelezione_cmbAnno
         .PosizioneRiga = Me.panelSelezione_lblAnno.PosizioneRiga
         .PosizioneColonna = 4
         .Definisci_MaxLenght(4)
         .Width = 50 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
         ' mySelect keeps the index of the current year once it is in the list. The years are
         ' walked in the order GetAnniDefiniti returns them. If a later year comes first, the
         ' current year is inserted just before it. Example: defined years Y-2, Y-1, Y+1 with
         ' current year Y give the items Y-2, Y-1, Y, Y+1, with Y selected. A current year found
         ' in the list is added as an Integer and the others as text; Visualizza parses the
         ' combo's Text, so both forms work.
         Dim mySelect As Integer = -1
         For Each anno As Integer In ConfigurazioniSoftware.GetAnniDefiniti
            If anno = Now.Date.Year Then
               .Items.Add(anno)
               mySelect = .Items.Count - 1
            ElseIf anno > Now.Date.Year AndAlso mySelect = -1 Then
               .Items.Add(Now.Date.Year.ToString)
               mySelect = .Items.Count - 1
               .Items.Add(anno.ToString)
            Else
               .Items.Add(anno.ToString)
            End If
         Next
         ' When no defined year reached the current one, or none is defined, the current year is
         ' appended and selected. The combo therefore always has a selection for Integer.Parse in
         ' Visualizza.
         If mySelect >= 0 Then
            .SelectedIndex = mySelect
         Else
            .Items.Add(Now.Date.Year.ToString)
            .SelectedIndex = .Items.Count - 1
         End If
      End With
      Me.panelSelezione_Row1.Controls.Add(Me.panelSelezione_cmbAnno)

      'Scelta Tipo Documento
      With Me.lblTipoDocumento
         .PosizioneRiga = Me.panelSelezione_lblAnno.PosizioneRiga
         .PosizioneColonna = 5
         .IndiceDescrizione = 1265
      End With
      Me.panelSelezione_Row1.Controls.Add(Me.lblTipoDocumento)
      With Me.cmbTipoDocumento
         .PosizioneRiga = Me.lblTipoDocumento.PosizioneRiga
         .PosizioneColonna = 6
         .DropDownStyle = ComboBoxStyle.DropDownList
      End With
      Me.panelSelezione_Row1.Controls.Add(Me.cmbTipoDocumento)
      ' The IDs drive the document filter in Visualizza. ID 0 keeps every document that is not
      ' IsDdt. ID 1 keeps those that are neither IsProForma nor IsDdt. ID 2 keeps only IsProForma
      ' documents.
      Dim MyItemsTipoDocumento As New List(Of GenericListClass)
      Dim tmpItem As GenericListClass
      tmpItem = New GenericListClass
      With tmpItem
         .ID = 0
         .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1266)
      End With
      MyItemsTipoDocumento.Add(tmpItem)
      tmpItem = New GenericListClass
      With tmpItem
         .ID = 1
         .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1267)
      End With
      MyItemsTipoDocumento.Add(tmpItem)
      tmpItem = New GenericListClass
      With tmpItem
         .ID = 2
         .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1268)
      End With
      MyItemsTipoDocumento.Add(tmpItem)
      With Me.cmbTipoDocumento
         .ValueMember = "ID"
         .DisplayMember = "Descrizione"
         .DataSource = MyItemsTipoDocumento
         ' Starts on ID 1, the filter that excludes both IsProForma and IsDdt documents.
         .SelectedValue = 1
      End With

      'Raggruppamento
      With Me.panelSelezione_lblRaggruppameto
         .IndiceDescrizione = 929
         .PosizioneRiga = Me.lblTipoDocumento.PosizioneRiga
         .PosizioneColonna = Me.cmbTipoDocumento.PosizioneColonna + 1
      End With
      Me.panelSelezione_Row1.Controls.Add(Me.panelSelezione_lblRaggruppameto)
      ' IDs 0 to 3 are read back with DirectCast to FattureRaggruppamentoSelezione, so they must
      ' stay equal to that enum's values. Visualizza, SendingEmail, btnAllegatiMultipli and the
      ' stored selection string all branch on the cast value.
      Dim MyItemsRaggruppamento As New List(Of GenericListClass)
      Dim tmpItemRaggruppamento As GenericListClass
      tmpItemRaggruppamento = New GenericListClass
      With tmpItemRaggruppamento
         .ID = 0
         .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(930)
      End With
      MyItemsRaggruppamento.Add(tmpItemRaggruppamento)
      tmpItemRaggruppamento = New GenericListClass
      With tmpItemRaggruppamento
         .ID = 1
         .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(970)
      End With
      MyItemsRaggruppamento.Add(tmpItemRaggruppamento)
      tmpItemRaggruppamento = New GenericListClass
      With tmpItemRaggruppamento
         .ID = 2
         .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(931)
      End With
      MyItemsRaggruppamento.Add(tmpItemRaggruppamento)
      tmpItemRaggruppamento = New GenericListClass
      With tmpItemRaggruppamento
         .ID = 3
         .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(971)
      End With
      MyItemsRaggruppamento.Add(tmpItemRaggruppamento)
      With Me.panelSelezione_cmbRaggruppamento
         .PosizioneRiga = Me.panelSelezione_lblRaggruppameto.PosizioneRiga
         .PosizioneColonna = Me.panelSelezione_lblRaggruppameto.PosizioneColonna + 1
         .DropDownStyle = ComboBoxStyle.DropDownList
         .Width = My.Computer.Screen.Bounds.Width * 0.15
      End With
      Me.panelSelezione_Row1.Controls.Add(Me.panelSelezione_cmbRaggruppamento)
      With Me.panelSelezione_cmbRaggruppamento
         .ValueMember = "ID"
         .DisplayMember = "Descrizione"
         .DataSource = MyItemsRaggruppamento
         ' Index 0 is only a starting value; near the end of Load it is replaced by the grouping
         ' saved in the options.
         .SelectedIndex = 0
      End With

      'Visualizzazione Fatture Inviate
      With Me.panelSelezione_Row2
         .PosizioneRiga = 2
         .BorderStyle = Windows.Forms.BorderStyle.None
      End With
      Me.panelSelezione.Controls.Add(Me.panelSelezione_Row2)
      With Me.lblSelezioneInviate
         .IndiceDescrizione = 1277
         .PosizioneRiga = 1
         .PosizioneColonna = 1
      End With
      Me.panelSelezione_Row2.Controls.Add(Me.lblSelezioneInviate)

      ' The IDs match the cases in Visualizza: 0 shows groups not yet sent, 1 only sent ones, 2
      ' all. The same IDs build the DataView filter at the end of Visualizza.
      Dim MyItemsSelezioneInviate As New List(Of GenericListClass)
      Dim tmpItemSelezioneInviata As GenericListClass
      tmpItemSelezioneInviata = New GenericListClass
      With tmpItemSelezioneInviata
         .ID = 0
         .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1278)
      End With
      MyItemsSelezioneInviate.Add(tmpItemSelezioneInviata)
      tmpItemSelezioneInviata = New GenericListClass
      With tmpItemSelezioneInviata
         .ID = 1
         .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1279)
      End With
      MyItemsSelezioneInviate.Add(tmpItemSelezioneInviata)
      tmpItemSelezioneInviata = New GenericListClass
      With tmpItemSelezioneInviata
         .ID = 2
         .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1029)
      End With
      MyItemsSelezioneInviate.Add(tmpItemSelezioneInviata)
      With Me.cmbSelezioneInviate
         .PosizioneRiga = 1
         .PosizioneColonna = 2
         .DropDownStyle = ComboBoxStyle.DropDownList
         .Width = My.Computer.Screen.Bounds.Width * 0.1
      End With
      Me.panelSelezione_Row2.Controls.Add(Me.cmbSelezioneInviate)
      With Me.cmbSelezioneInviate
         .ValueMember = "ID"
         .DisplayMember = "Descrizione"
         .DataSource = MyItemsSelezioneInviate
         .SelectedIndex = 0
      End With

      'Numero massimo visualizzato
      With Me.lblVisualizzateMax
         .IndiceDescrizione = 1280
         .PosizioneRiga = Me.lblSelezioneInviate.PosizioneRiga
         .PosizioneColonna = Me.cmbSelezioneInviate.PosizioneColonna + 1
      End With
      Me.panelSelezione_Row2.Controls.Add(Me.lblVisualizzateMax)
      ' The IDs are only positions, except 999, which Visualizza treats as no limit. The numeric
      ' limit is parsed from the displayed text, so any new entry needs either a numeric text or
      ' the ID 999.
      Dim MyItemsVisualizzateMax As New List(Of GenericListClass)
      Dim tmpItemsVisualizzateMax As GenericListClass
      tmpItemsVisualizzateMax = New GenericListClass
      With tmpItemsVisualizzateMax
         .ID = 0
         .Descrizione = "100"
      End With
      MyItemsVisualizzateMax.Add(tmpItemsVisualizzateMax)
      tmpItemsVisualizzateMax = New GenericListClass
      With tmpItemsVisualizzateMax
         .ID = 1
         .Descrizione = "200"
      End With
      MyItemsVisualizzateMax.Add(tmpItemsVisualizzateMax)
      tmpItemsVisualizzateMax = New GenericListClass
      With tmpItemsVisualizzateMax
         .ID = 2
         .Descrizione = "500"
      End With
      MyItemsVisualizzateMax.Add(tmpItemsVisualizzateMax)
      tmpItemsVisualizzateMax = New GenericListClass
      With tmpItemsVisualizzateMax
         .ID = 999
         .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1029)
      End With
      MyItemsVisualizzateMax.Add(tmpItemsVisualizzateMax)
      With Me.cmbVisualizzateMax
         .PosizioneRiga = Me.lblVisualizzateMax.PosizioneRiga
         .PosizioneColonna = Me.lblVisualizzateMax.PosizioneColonna + 1
         .DropDownStyle = ComboBoxStyle.DropDownList
         .Width = My.Computer.Screen.Bounds.Width * 0.1
      End With
      Me.panelSelezione_Row2.Controls.Add(Me.cmbVisualizzateMax)
      With Me.cmbVisualizzateMax
         .ValueMember = "ID"
         .DisplayMember = "Descrizione"
         .DataSource = MyItemsVisualizzateMax
         .SelectedIndex = 0
      End With

      'Visualizzazione Presenza mail
      Dim MyItemsEmailPresente As New List(Of GenericListClass)
      ' ID 0 shows rows with or without an address, 1 only rows with a non-empty Email, and 2 only
      ' rows whose Email is null or empty. This combo has no label of its own and sits right after
      ' the maximum combo.
      Dim tmpItemsEmailPresente As GenericListClass
      tmpItemsEmailPresente = New GenericListClass
      With tmpItemsEmailPresente
         .ID = 0
         .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1282)
      End With
      MyItemsEmailPresente.Add(tmpItemsEmailPresente)
      tmpItemsEmailPresente = New GenericListClass
      With tmpItemsEmailPresente
         .ID = 1
         .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1283)
      End With
      MyItemsEmailPresente.Add(tmpItemsEmailPresente)
      tmpItemsEmailPresente = New GenericListClass
      With tmpItemsEmailPresente
         .ID = 2
         .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1284)
      End With
      MyItemsEmailPresente.Add(tmpItemsEmailPresente)
      With Me.cmbEmailPresente
         .PosizioneRiga = Me.lblVisualizzateMax.PosizioneRiga
         .PosizioneColonna = Me.cmbVisualizzateMax.PosizioneColonna + 1
         .DropDownStyle = ComboBoxStyle.DropDownList
         .Width = My.Computer.Screen.Bounds.Width * 0.1
      End With
      Me.panelSelezione_Row2.Controls.Add(Me.cmbEmailPresente)
      With Me.cmbEmailPresente
         .ValueMember = "ID"
         .DisplayMember = "Descrizione"
         .DataSource = MyItemsEmailPresente
         .SelectedIndex = 0
      End With

      'Visualizza
      With Me.panelSelezione_btnVisualizza
         .PosizioneRiga = Me.lblVisualizzateMax.PosizioneRiga
         .PosizioneColonna = Me.cmbEmailPresente.PosizioneColonna + 1
         .IndiceDescrizione = 811
      End With
      Me.panelSelezione_Row2.Controls.Add(Me.panelSelezione_btnVisualizza)

      'Gestione
      Me.GestioneClienti.ConfigurazioniSoftware = ConfigurazioniSoftware
      ' The data helpers get the same settings object before any query. Visualizza, SendingEmail
      ' and SavingSended all go through them.
      Me.GestioneAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware
      Me.GestioneFatture.ConfigurazioniSoftware = ConfigurazioniSoftware
      Me.GestionePagamenti.ConfigurazioniSoftware = ConfigurazioniSoftware

      'Griglia
      DefinizioneGrid()
      'B1 Seleziona Tutti
      With Me.btnSelectAll
         .AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
         ' Placeholder text. ConfiguraOggetti puts the real description in before it reads the
         ' width to place the next control.
         .Text = "AAA"
         ' These rows are counted from the grid's row, which DefinizioneGrid has just set from
         ' panelSelezione, so the grid must be defined before this point.
         .PosizioneRiga = Me.gridFatture.PosizioneRiga + 1
      End With
      Me.Controls.Add(Me.btnSelectAll)

      'txt PEr Send All and Wait
      'LABEL
      With Me.lblSendToAll_Waiting
         .AutoSize = True
         .PosizioneRiga = Me.gridFatture.PosizioneRiga + 1
         .IndiceDescrizione = 1032
      End With
      Me.Controls.Add(Me.lblSendToAll_Waiting)
      'TEXT
      With Me.txtSendToAll_Waiting
         .PosizioneRiga = Me.lblSendToAll_Waiting.PosizioneRiga
         .Definisci_Limiti(9, 1, 0)
      End With
      Me.Controls.Add(Me.txtSendToAll_Waiting)

      'B2 Viene inviato a tutti in invio automatico con txt attesa
      With Me.btnSendToAll
         .AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
         .Text = "AAA"
         .PosizioneRiga = Me.lblSendToAll_Waiting.PosizioneRiga
      End With
      Me.Controls.Add(Me.btnSendToAll)

      'B3 Allega Documento a molte email
      With Me.btnAllegatiMultipli
         .AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
         .Text = "AAA"
         .PosizioneRiga = Me.lblSendToAll_Waiting.PosizioneRiga
      End With
      Me.Controls.Add(Me.btnAllegatiMultipli)

      ' The panels stack row by row: selection, grid, buttons, SMTP and message. Each takes the
      ' row after the one above it.
      Me.panelSmtp.PosizioneRiga = Me.btnSendToAll.PosizioneRiga + 1
      Me.Controls.Add(Me.panelSmtp)
      'Dominio
      With Me.panelSmtp_lblDominio
         .PosizioneRiga = 1
         .PosizioneColonna = 1
         .IndiceDescrizione = 978
      End With
      Me.panelSmtp.Controls.Add(Me.panelSmtp_lblDominio)

      With Me.panelSmtp_txtDominio
         .PosizioneRiga = Me.panelSmtp_lblDominio.PosizioneRiga
         .Definisci_MaxLenght(100)
      End With
      Me.panelSmtp.Controls.Add(Me.panelSmtp_txtDominio)
      'UserName
      With Me.panelSmtp_lblUserName
         .PosizioneRiga = Me.panelSmtp_lblDominio.PosizioneRiga
         .IndiceDescrizione = 984
         ' The user name label and box stay hidden. FormClosing always stores an empty user name,
         ' and SendingEmail passes only domain, password and port to the SMTP client.
         .Visible = False
      End With
      Me.panelSmtp.Controls.Add(Me.panelSmtp_lblUserName)

      With Me.panelSmtp_txtUserName
         .PosizioneRiga = Me.panelSmtp_lblUserName.PosizioneRiga
         .Definisci_MaxLenght(100)
         .Visible = False
      End With
      Me.panelSmtp.Controls.Add(Me.panelSmtp_txtUserName)
      'Porta
      With Me.panelSmtp_lblPorta
         .PosizioneRiga = Me.panelSmtp_lblDominio.PosizioneRiga
         .IndiceDescrizione = 1224
      End With
      Me.panelSmtp.Controls.Add(Me.panelSmtp_lblPorta)

      With Me.panelSmtp_txtPorta
         .PosizioneRiga = Me.panelSmtp_lblPorta.PosizioneRiga
         .Definisci_Limiti(99999, 0, 0)
      End With
      Me.panelSmtp.Controls.Add(Me.panelSmtp_txtPorta)
      'Sender
      With Me.panelSmtp_lblSender
         .PosizioneRiga = Me.panelSmtp_lblDominio.PosizioneRiga + 1
         .PosizioneColonna = Me.panelSmtp_lblDominio.PosizioneColonna
         .IndiceDescrizione = 979
      End With
      Me.panelSmtp.Controls.Add(Me.panelSmtp_lblSender)

      With Me.panelSmtp_txtSender
         .PosizioneRiga = Me.panelSmtp_lblSender.PosizioneRiga
         .Definisci_MaxLenght(100)
      End With
      Me.panelSmtp.Controls.Add(Me.panelSmtp_txtSender)
      'Password
      With Me.panelSmtp_lblPassword
         .PosizioneRiga = Me.panelSmtp_lblSender.PosizioneRiga
         .IndiceDescrizione = 980
      End With
      Me.panelSmtp.Controls.Add(Me.panelSmtp_lblPassword)

      With Me.panelSmtp_txtPassword
         .PosizioneRiga = Me.panelSmtp_lblPassword.PosizioneRiga
         .Definisci_MaxLenght(50)
         ' Masks the typed characters on screen. The Text property still holds what was typed;
         ' Load fills it and FormClosing writes it back.
         .PasswordChar = "*"c
      End With
      Me.panelSmtp.Controls.Add(Me.panelSmtp_txtPassword)
      'Is Posta Certificata
      With Me.panelSmtp_lblIsPostaCertificata
         .PosizioneRiga = Me.panelSmtp_lblPassword.PosizioneRiga
         .IndiceDescrizione = 1195
      End With
      Me.panelSmtp.Controls.Add(Me.panelSmtp_lblIsPostaCertificata)
      With Me.panelSmtp_chkIsPostaCertificata
         .PosizioneRiga = Me.panelSmtp_lblIsPostaCertificata.PosizioneRiga
      End With
      Me.panelSmtp.Controls.Add(Me.panelSmtp_chkIsPostaCertificata)

      'Pannello Messaggio
      Me.panelMessage.PosizioneRiga = Me.panelSmtp.PosizioneRiga + 1
      Me.Controls.Add(Me.panelMessage)
      'Oggetto
      With Me.panelMessage_lblSubject
         .PosizioneRiga = 1
         .PosizioneColonna = 1
         .IndiceDescrizione = 981
      End With
      Me.panelMessage.Controls.Add(Me.panelMessage_lblSubject)

      With Me.panelMessage_txtSubject
         .PosizioneRiga = Me.panelMessage_lblSubject.PosizioneRiga
         .Definisci_MaxLenght(200)
      End With
      Me.panelMessage.Controls.Add(Me.panelMessage_txtSubject)
      'Conferma Lettura
      With Me.panelMessage_lblConfermaLettura
         .PosizioneRiga = Me.panelMessage_lblSubject.PosizioneRiga
         .IndiceDescrizione = 1015
      End With
      Me.panelMessage.Controls.Add(Me.panelMessage_lblConfermaLettura)
      With Me.panelMessage_chkConfermaLettura
         .PosizioneRiga = Me.panelMessage_lblConfermaLettura.PosizioneRiga
      End With
      Me.panelMessage.Controls.Add(Me.panelMessage_chkConfermaLettura)

      'Body
      With Me.panelMessage_lblBody
         .PosizioneRiga = Me.panelMessage_lblConfermaLettura.PosizioneRiga + 1
         .PosizioneColonna = Me.panelMessage_lblSubject.PosizioneColonna
         .IndiceDescrizione = 982
      End With
      Me.panelMessage.Controls.Add(Me.panelMessage_lblBody)

      With Me.panelMessage_txtBody
         .PosizioneRiga = Me.panelMessage_lblBody.PosizioneRiga
         .Multiline = True
         .Definisci_MaxLenght(2500)
         ' The multiline body is four times the standard height. KeyPress lets Enter add a new
         ' line here instead of moving the focus.
         .Height = .Height * 4
      End With
      Me.panelMessage.Controls.Add(Me.panelMessage_txtBody)

      'Annulla
      Me.btnAnnulla.IndiceDescrizione = 6
      Me.Controls.Add(Me.btnAnnulla)

      'CARICAMENTO DATI

      'Preleva Impostazioni Utente
      With ConfigurazioniSoftware.CurrentUser
         ' The SMTP values come from the current user and the message texts from the global
         ' options. FormClosing saves both back. The port is shown as text and parsed back there.
         Me.panelSmtp_txtDominio.Text = .EmailSend_Dominio
         Me.panelSmtp_txtSender.Text = .EmailSend_Sender
         Me.panelSmtp_txtPassword.Text = .EmailSend_Password
         Me.panelSmtp_chkIsPostaCertificata.Checked = .EmailSend_IsPostaCertificata
         Me.panelSmtp_txtPorta.Text = .EmailSend_Porta.ToString
      End With

      'Preleva Impostazioni Mail
      'Oggetto e Messaggio Mail
      With ConfigurazioniSoftware.CurrentOptions
         Me.panelMessage_txtSubject.Text = .MailFattureOggetto
         Me.panelMessage_txtBody.Text = .MailFattureCorpo
         Me.panelMessage_chkConfermaLettura.Checked = .MailFattureHasConfermaLettura
         ' The number of seconds SendingEmail waits between two sends; FormClosing reads it back
         ' with CInt. The following line restores the grouping saved last, replacing the index 0
         ' chosen when the combo was bound.
         Me.txtSendToAll_Waiting.Text = .EmailWaitingTime.ToString
         'Beni
         Me.panelSelezione_cmbRaggruppamento.SelectedValue = .SendingEmailSorting
      End With

      ' Sizing runs only after every control is added and filled, because it reads their widths
      ' and texts.
      ConfiguraOggetti()

      ' The form is shown only once the layout is final.
      Me.Visible = True

   End Sub

   Private Sub InviaEmail_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
      ' Enter acts like Tab everywhere except in the multiline body, where it must still start a
      ' new line.
      If Not Me.ActiveControl Is Me.panelMessage_txtBody Then
         If e.KeyChar = Chr(Keys.Enter) Then SendKeys.Send(Chr(Keys.Tab))
      End If
   End Sub

   Private Sub InviaEmail_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
      ' The help key opens the Italian topic only when the user language is exactly ITALIANO; any
      ' other language gets the English topic. The toolbar Help button does the same.
      If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
         If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
            ConfigurazioniSoftware.Help_Avvia("Invio Fatture")
         Else
            ConfigurazioniSoftware.Help_Avvia("Invoices Send")
         End If
      End If
   End Sub

   ''' <summary>
   ''' Saves the SMTP settings, the mail texts and the grouping, then stores the send state under the
   ''' year, month and grouping of the last Visualizza, whose rows the grid holds.
   ''' </summary>
   Private Sub InviaEmail_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
      'SALVATAGGI DATI
      With ConfigurazioniSoftware.CurrentUser
         'Impostazioni Utente
         .EmailSend_Dominio = Me.panelSmtp_txtDominio.Text.TrimEnd
         ' The hidden user name box is never filled, so the stored user name is always cleared.
         .EmailSend_Username = String.Empty
         .EmailSend_Password = Me.panelSmtp_txtPassword.Text.TrimEnd
         .EmailSend_Sender = Me.panelSmtp_txtSender.Text.TrimEnd
         .EmailSend_IsPostaCertificata = Me.panelSmtp_chkIsPostaCertificata.Checked
         ' An empty port is stored as 0. SendingEmail then leaves the client's port as it is.
         If Me.panelSmtp_txtPorta.Text.Length > 0 Then
            .EmailSend_Porta = Integer.Parse(Me.panelSmtp_txtPorta.Text)
         Else
            .EmailSend_Porta = 0
         End If
         .Write()
      End With

      'Impostazioni Mail
      With ConfigurazioniSoftware.CurrentOptions
         'Oggetto e Messaggio Mail
         .MailFattureOggetto = Me.panelMessage_txtSubject.Text
         .MailFattureCorpo = Me.panelMessage_txtBody.Text
         .MailFattureHasConfermaLettura = Me.panelMessage_chkConfermaLettura.Checked
         ' The waiting time and the grouping are saved with the options, so the next opening
         ' starts from them.
         .EmailWaitingTime = CInt(Me.txtSendToAll_Waiting.Text)
         .SendingEmailSorting = DirectCast(Me.panelSelezione_cmbRaggruppamento.SelectedValue, FattureRaggruppamentoSelezione)
         .Save()
      End With

      'Salva Selezioni
      SavingSended(Me.SendingData_Selection_OLD)

      ' Disposal comes last because SavingSended above still reads dtFatture and
      ' gridFatture.Visible. Before any Visualizza the grid is hidden, so the empty selection
      ' string is never split.
      Me.Dispose()
   End Sub

#End Region

#Region "Funzioni Form"

#Region "Configurazioni"

   ''' <summary>
   ''' Applies the standard configuration, then places the controls that need computed positions:
   ''' the selection rows, the SMTP and message panels, the button row under the grid, and the form
   ''' size taken from the Annulla button. All spacing is scaled by the screen width and height
   ''' factors.
   ''' </summary>
   Private Sub ConfiguraOggetti()

      'Configurazione oggetti standard
      ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

      'Resize Specifici
      With Me.tlbBtnHelp
         ' Appends the name of the help key to the toolbar tip.
         .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
      End With

      ' The outer panel takes the wider row's width plus twice that row's current Left as margins.
      ' The rows are then moved to a Left of 5 scaled units, and the panel gets 10 more units. Row
      ' 2 is widened only when row 1 is wider; a wider row 2 leaves row 1 as it is.
      If Me.panelSelezione_Row1.Width > Me.panelSelezione_Row2.Width Then
         Me.panelSelezione_Row2.Width = Me.panelSelezione_Row1.Width
         Me.panelSelezione.Width = Me.panelSelezione_Row1.Width + Me.panelSelezione_Row1.Left * 2
      Else
         Me.panelSelezione.Width = Me.panelSelezione_Row2.Width + Me.panelSelezione_Row2.Left * 2
      End If
      Me.panelSelezione_Row1.Left = 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.panelSelezione_Row2.Left = 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.panelSelezione.Width = Me.panelSelezione.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.panelSelezione_btnVisualizza.Width = MyObjDefinition.WidthStd.Button * 1.5

      'Pannello Smtp
      Dim posizioneOrizzontale As Integer = Me.panelSmtp_lblDominio.Left + Me.panelSmtp_lblDominio.Width
      ' The domain, sender and password boxes share one width of 130 scaled units. Domain and
      ' sender also share a left edge just past the domain label, so the first two rows line up.
      Me.panelSmtp_txtDominio.Width = 130 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.panelSmtp_txtDominio.Left = posizioneOrizzontale + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.panelSmtp_txtSender.Width = Me.panelSmtp_txtDominio.Width
      Me.panelSmtp_txtSender.Left = Me.panelSmtp_txtDominio.Left
      Me.panelSmtp_txtSender.Width = Me.panelSmtp_txtDominio.Width
      Me.panelSmtp_txtPassword.Width = Me.panelSmtp_txtDominio.Width
      ' The password goes on the sender's row, to the right of the domain box with a 20-unit gap.
      ' The port sits on the domain's row in the same area with a 10-unit gap.
      Me.panelSmtp_lblPassword.Left = Me.panelSmtp_txtDominio.Left + Me.panelSmtp_txtDominio.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      posizioneOrizzontale = Me.panelSmtp_lblPassword.Left + Me.panelSmtp_lblPassword.Width
      Me.panelSmtp_txtPassword.Left = posizioneOrizzontale + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.panelSmtp_lblPorta.Left = Me.panelSmtp_txtDominio.Left + Me.panelSmtp_txtDominio.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.panelSmtp_txtPorta.Left = Me.panelSmtp_lblPorta.Left + Me.panelSmtp_lblPorta.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.panelSmtp_lblIsPostaCertificata.Left = Me.panelSmtp_txtPassword.Left + Me.panelSmtp_txtPassword.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.panelSmtp_chkIsPostaCertificata.Left = Me.panelSmtp_lblIsPostaCertificata.Left + Me.panelSmtp_lblIsPostaCertificata.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      ' The panel ends at the certified-mail check box, plus a right margin equal to the first
      ' label's Left.
      Me.panelSmtp.Width = Me.panelSmtp_chkIsPostaCertificata.Left + Me.panelSmtp_chkIsPostaCertificata.Width + Me.panelSmtp_lblDominio.Left

      'Messaggio Principale
      Me.panelMessage.Width = Me.gridFatture.Width
      Me.panelMessage.Left = Me.gridFatture.Left
      ' The subject and body boxes start 10 units past the wider of their two labels, so both
      ' boxes share one left edge.
      posizioneOrizzontale = Me.panelMessage_lblSubject.Left + Me.panelMessage_lblSubject.Width
      If Me.panelMessage_lblBody.Left + Me.panelMessage_lblBody.Width > posizioneOrizzontale Then posizioneOrizzontale = Me.panelMessage_lblBody.Left + Me.panelMessage_lblBody.Width
      Me.panelMessage_txtSubject.Left = posizioneOrizzontale + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.panelMessage_txtBody.Left = Me.panelMessage_txtSubject.Left
      ' The body fills the panel width less its own Left and twice the label margin. The subject
      ' takes 75% of that, leaving room on its row for the read-receipt label and check box.
      ' Example: a body width of 800 gives a subject width of 600.
      Me.panelMessage_txtBody.Width = Me.panelMessage.Width - Me.panelMessage_txtBody.Left - Me.panelMessage_lblBody.Left * 2
      Me.panelMessage_txtSubject.Width = Me.panelMessage_txtBody.Width * 0.75
      Me.panelMessage_lblConfermaLettura.Left = Me.panelMessage_txtSubject.Left + Me.panelMessage_txtSubject.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.panelMessage_chkConfermaLettura.Left = Me.panelMessage_lblConfermaLettura.Left + Me.panelMessage_lblConfermaLettura.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

      ' The right edge is the furthest of the grid, the SMTP panel and the message panel. Annulla
      ' is right-aligned to it, 20 units under the message panel. The form size then follows from
      ' Annulla plus scaled margins of 20 across and 45 down.
      posizioneOrizzontale = Me.gridFatture.Left + Me.gridFatture.Width
      If Me.panelSmtp.Left + Me.panelSmtp.Width > posizioneOrizzontale Then posizioneOrizzontale = Me.panelSmtp.Left + Me.panelSmtp.Width
      If Me.panelMessage.Left + Me.panelMessage.Width > posizioneOrizzontale Then posizioneOrizzontale = Me.panelMessage.Left + Me.panelMessage.Width
      Me.btnAnnulla.Top = Me.panelMessage.Top + Me.panelMessage.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
      Me.btnAnnulla.Left = posizioneOrizzontale - Me.btnAnnulla.Width
      Me.Width = Me.btnAnnulla.Left + Me.btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.Height = Me.btnAnnulla.Top + Me.btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

      'ricentra alcuni controlli sotto la griglia
      Me.panelSelezione.Left = (Me.Width - Me.panelSelezione.Width) / 2
      ' The selection and SMTP panels are centred in the final form width. The button row under
      ' the grid starts at the SMTP panel's left edge.
      Me.panelSmtp.Left = (Me.Width - Me.panelSmtp.Width) / 2
      Me.btnSelectAll.Left = Me.panelSmtp.Left
      ' Each button gets its text before the next control reads its Width, so a width that follows
      ' the text counts in the spacing. btnAllegatiMultipli is doubled in width after its text is
      ' set.
      Me.btnSelectAll.Text = ConfigurazioniSoftware.DescrizioniInLingua(1223)
      Me.lblSendToAll_Waiting.Left = Me.btnSelectAll.Left + Me.btnSelectAll.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.txtSendToAll_Waiting.Left = Me.lblSendToAll_Waiting.Left + Me.lblSendToAll_Waiting.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.btnSendToAll.Left = Me.txtSendToAll_Waiting.Left + Me.txtSendToAll_Waiting.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.btnSendToAll.Text = ConfigurazioniSoftware.DescrizioniInLingua(1031)
      Me.btnAllegatiMultipli.Left = Me.btnSendToAll.Left + Me.btnSendToAll.Width + 50 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      Me.btnAllegatiMultipli.Text = ConfigurazioniSoftware.DescrizioniInLingua(1196)
      Me.btnAllegatiMultipli.Width = Me.btnAllegatiMultipli.Width * 2

      ' The grid stays hidden until the first Visualizza. SavingSended relies on this to skip
      ' saving when no rows were loaded.
      Me.gridFatture.Visible = False

      'Tooltip Manuale
      Me.tlbStandard.ToolTip.Left = Me.Width - Me.tlbStandard.ToolTip.Width
      ' Keeps the toolbar tip area at the right edge of the final form width and as tall as the
      ' toolbar.
      Me.tlbStandard.ToolTip.Height = Me.tlbStandard.Height

      Me.CenterToScreen()

   End Sub

   ''' <summary>
   ''' Binds the columns to dtFatture by DataField, adds three unbound button columns and places the
   ''' grid under the selection panel. The order of Columns.Add below is the display order.
   ''' </summary>
   Private Sub DefinizioneGrid()
      ' One pair of value items, shared by the three Boolean columns, shows the ON or OFF image
      ' instead of the text True or False.
      Dim TrueValueItem As New ValueItem
      Dim FalseValueItem As New ValueItem
      With TrueValueItem
         .Value = True.ToString
         .DisplayValue = ConfigurazioniSoftware.imlCheck.Images("ON")
      End With
      With FalseValueItem
         .Value = False.ToString
         .DisplayValue = ConfigurazioniSoftware.imlCheck.Images("OFF")
      End With
      ' IsSending is left unlocked so the user can tick it; SendingEmail sends exactly the rows
      ' where it is True.
      With Me.gridFatture_colIsSending
         .IndiceDescrizione = 1222
         .DataField = "IsSending"
         .Width = My.Computer.Screen.Bounds.Width * 0.06
         .ValueItems.Values.Add(TrueValueItem)
         .ValueItems.Values.Add(FalseValueItem)
      End With

      ' Hidden columns stay bound, so their values travel with the row. In the Famiglia grouping,
      ' Codice holds the administrator code that SendingEmail uses to save the address.
      With Me.gridFatture_colCodiceAnagrafica
         .DataField = "Codice"
         .Visibile = False
      End With
      With Me.gridFatture_colIntestazione
         .IndiceDescrizione = 975
         .DataField = "Intestazione"
         .Locked = True
         .Width = My.Computer.Screen.Bounds.Width * 0.22
      End With
      With Me.gridFatture_colFatture
         .IndiceDescrizione = 976
         .DataField = "Fatture"
         .Allineamento = MyDataGridTextColumn.valAllineamento.A_Destra
         .Locked = True
         .Width = My.Computer.Screen.Bounds.Width * 0.07
      End With
      With Me.gridFatture_colFattureComplete
         .DataField = "FattureComplete"
         .Visibile = False
      End With
      With Me.gridFatture_colFattureImporto
         .DataField = "FattureImporto"
         .Visibile = False
      End With
      ' Email is editable. SendingEmail writes the edited address back to the administrator or the
      ' client before sending.
      With Me.gridFatture_colEmail
         .IndiceDescrizione = 977
         .DataField = "Email"
         .Width = My.Computer.Screen.Bounds.Width * 0.13
      End With
      With Me.gridFatture_colAllegati
         .IndiceDescrizione = 996
         .DataField = "Allegati"
         .Allineamento = MyDataGridTextColumn.valAllineamento.A_Sinistra
         .Locked = True
         .Width = My.Computer.Screen.Bounds.Width * 0.18
      End With

      With Me.gridFatture_colFileName
         .DataField = "FileName"
         .Visibile = False
      End With

      ' Bound to AllegatiComplete, which holds the full paths. The visible Allegati column holds
      ' only the file names.
      With Me.gridFatture_colAllegatiToSend
         .DataField = "AllegatiComplete"
         .Visibile = False
      End With
      ' IsSended is locked; it is set only by a successful send or by a stored record. HasReceived
      ' below has no lock, so the user can tick it, and SavingSended stores it too.
      With Me.gridFatture_colInviata
         .IndiceDescrizione = 992
         .DataField = "IsSended"
         .Width = My.Computer.Screen.Bounds.Width * 0.06
         .Locked = True
         .ValueItems.Values.Add(TrueValueItem)
         .ValueItems.Values.Add(FalseValueItem)
      End With
      With Me.gridFatture_colHasRicevuta
         .IndiceDescrizione = 1069
         .DataField = "HasReceived"
         .Width = My.Computer.Screen.Bounds.Width * 0.06
         .ValueItems.Values.Add(TrueValueItem)
         .ValueItems.Values.Add(FalseValueItem)
      End With
      ' The three button columns have no DataField. gridFatture_ButtonClick tells them apart by
      ' comparing e.Column.DataColumn with these objects.
      With Me.gridFatture_colAllegatiBtn
         .Allineamento = MyDataGridTextColumn.valAllineamento.A_Centro
         .ButtonStyle = True
         .Locked = True
         .Width = My.Computer.Screen.Bounds.Width * 0.03
      End With
      With Me.gridFatture_colAllegatiDelete
         .Allineamento = MyDataGridTextColumn.valAllineamento.A_Centro
         .ButtonStyle = True
         .Locked = True
         .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      End With
      With Me.gridFatture_colSend
         .Allineamento = MyDataGridTextColumn.valAllineamento.A_Centro
         .ButtonStyle = True
         .Locked = True
         .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
      End With

      ' With delete and add-new turned off, only Visualizza decides which rows exist; the user can
      ' edit cells and press buttons.
      With Me.gridFatture
         .PosizioneRiga = Me.panelSelezione.PosizioneRiga + 1
         .PosizioneColonna = 1
         .MaxRow = 10
         .AllowDelete = False
         .AllowAddNew = False
         .CellTips = CellTipEnum.Floating
         .Columns.Add(Me.gridFatture_colIsSending)
         .Columns.Add(Me.gridFatture_colCodiceAnagrafica)
         .Columns.Add(Me.gridFatture_colIntestazione)
         .Columns.Add(Me.gridFatture_colFatture)
         .Columns.Add(Me.gridFatture_colFattureComplete)
         .Columns.Add(Me.gridFatture_colFattureImporto)
         .Columns.Add(Me.gridFatture_colAllegati)
         .Columns.Add(Me.gridFatture_colAllegatiBtn)
         .Columns.Add(Me.gridFatture_colAllegatiDelete)
         .Columns.Add(Me.gridFatture_colEmail)
         .Columns.Add(Me.gridFatture_colFileName)
         .Columns.Add(Me.gridFatture_colAllegatiToSend)
         .Columns.Add(Me.gridFatture_colInviata)
         .Columns.Add(Me.gridFatture_colHasRicevuta)
         .Columns.Add(Me.gridFatture_colSend)
         'Buttons
         .Splits(0).DisplayColumns(Me.gridFatture_colAllegatiBtn).ButtonAlways = True
         ' ButtonAlways draws each button in every row, not only the current one, with the attach,
         ' delete and send images.
         .Splits(0).DisplayColumns(Me.gridFatture_colAllegatiBtn).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ATTACH")
         .Splits(0).DisplayColumns(Me.gridFatture_colAllegatiDelete).ButtonAlways = True
         .Splits(0).DisplayColumns(Me.gridFatture_colAllegatiDelete).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
         .Splits(0).DisplayColumns(Me.gridFatture_colSend).ButtonAlways = True
         .Splits(0).DisplayColumns(Me.gridFatture_colSend).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("EMAILSEND")
      End With
      Me.Controls.Add(Me.gridFatture)
   End Sub

#End Region

   ''' <summary>
   ''' Close raises FormClosing, which saves the settings and the send state.
   ''' </summary>
   Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      Me.Close()
   End Sub

#End Region

#Region "ToolBar"

   Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)

      ' Dispatches on the Tag strings given to the toolbar buttons in Load.
      Select Case e.Button.Tag.ToString
         Case "HELP"
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
               ConfigurazioniSoftware.Help_Avvia("Invio Fatture")
            Else
               ConfigurazioniSoftware.Help_Avvia("Invoices Send")
            End If

         Case "EXCEL"
            'STAMPA EXCEL
            Dim ExportGrid As New Excel.ExportGrid
            ' The form is hidden while the export dialog is open and shown again after the dialog
            ' is disposed.
            Me.Visible = False
            'Imposta Configurazioni
            With ExportGrid
               'Gestione e Configurazioni
               .ConfigurazioniSoftware = ConfigurazioniSoftware
               .GridToExport = Me.gridFatture
               'Showing
               .ShowDialog()
               .Dispose()
            End With
            Me.Visible = True

      End Select

   End Sub

#End Region

#Region "Refresh Data"

   ''' <summary>
   ''' Stores the previous selection's send state, then rebuilds dtFatture for the chosen month. It
   ''' groups the documents, restores earlier send flags, applies the e-mail, sent and maximum
   ''' filters, prints one PDF per shown row and binds the filtered view. Every combo is read here,
   ''' so changes to the combos take effect only on the next press.
   ''' </summary>
   Private Sub panelSelezione_btnVisualizza_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      'Preparazione Form
      Me.Cursor = Cursors.WaitCursor
      ' This save must come before the grid is hidden below, because SavingSended does nothing
      ' while the grid is invisible. It uses the old selection string, which matches the rows
      ' about to be cleared.
      If Me.SendingData_Selection_OLD.Length > 0 Then
         SavingSended(Me.SendingData_Selection_OLD)
      End If
      Me.gridFatture.Visible = False
      Me.dtFatture.Rows.Clear()

      'Creazione Colonne
      With Me.dtFatture.Columns
         ' Columns are created on the first call only. Later calls reuse them and only clear the
         ' rows.
         If .Count = 0 Then
            .Add("Codice", GetType(Integer))
            .Add("Intestazione", GetType(String))
            .Add("Fatture", GetType(String))
            .Add("FattureComplete", GetType(String))
            .Add("FattureImporto", GetType(Double))
            .Add("Email", GetType(String))
            .Add("FileName", GetType(String))
            .Add("Allegati", GetType(String))
            .Add("AllegatiComplete", GetType(String))
            .Add("IsSended", GetType(Boolean))
            .Add("IsSending", GetType(Boolean))
            .Add("HasReceived", GetType(Boolean))
            .Add("Show", GetType(Boolean))
         End If
      End With

      'Caricamento Fatture
      Dim MyFatture_BD_Dictionary As New Dictionary(Of String, List(Of DocumentoClass))
      ' Documents are loaded from day 1 to the last day of the chosen month; for example, month 2
      ' of a leap year gives days 1 to 29. The type combo then filters each document as described
      ' where its list is built.
      For Each myFattura As DocumentoClass In GestioneFatture.Load(New Date(Integer.Parse(Me.panelSelezione_cmbAnno.Text), DirectCast(Me.panelSelezione_cmbMese.SelectedValue, Integer), 1), New Date(Integer.Parse(Me.panelSelezione_cmbAnno.Text), DirectCast(Me.panelSelezione_cmbMese.SelectedValue, Integer), Date.DaysInMonth(Integer.Parse(Me.panelSelezione_cmbAnno.Text), DirectCast(Me.panelSelezione_cmbMese.SelectedValue, Integer))))
         'Sorting Tipo Docuemtno
         If (DirectCast(Me.cmbTipoDocumento.SelectedValue, Integer) = 0 AndAlso Not myFattura.IsDdt) OrElse
            (DirectCast(Me.cmbTipoDocumento.SelectedValue, Integer) = 1 AndAlso Not myFattura.IsProForma AndAlso Not myFattura.IsDdt) OrElse
            (DirectCast(Me.cmbTipoDocumento.SelectedValue, Integer) = 2 AndAlso myFattura.IsProForma) Then
            'SORTING
            Select Case DirectCast(Me.panelSelezione_cmbRaggruppamento.SelectedValue, FattureRaggruppamentoSelezione)
               ' Coded clients group by their code, so all of a client's documents share a row
               ' even if the name differs between them. Uncoded clients group by the name written
               ' on the document.
               Case FattureRaggruppamentoSelezione.RagioneSociale
                  If myFattura.ClienteCodice > 0 Then
                     Dim Chiave As String = myFattura.ClienteCodice.ToString
                     If Not MyFatture_BD_Dictionary.ContainsKey(Chiave) Then MyFatture_BD_Dictionary.Add(Chiave, New List(Of DocumentoClass))
                     MyFatture_BD_Dictionary(Chiave).Add(myFattura)
                  Else
                     Dim Chiave As String = myFattura.ClienteRagioneSociale
                     If Not MyFatture_BD_Dictionary.ContainsKey(Chiave) Then MyFatture_BD_Dictionary.Add(Chiave, New List(Of DocumentoClass))
                     MyFatture_BD_Dictionary(Chiave).Add(myFattura)
                  End If
               ' Every document groups by the name written on it, whether the client is coded or
               ' not.
               Case FattureRaggruppamentoSelezione.DaClientiNonCodificati
                  Dim Chiave As String = myFattura.ClienteRagioneSociale
                  If Not MyFatture_BD_Dictionary.ContainsKey(Chiave) Then MyFatture_BD_Dictionary.Add(Chiave, New List(Of DocumentoClass))
                  MyFatture_BD_Dictionary(Chiave).Add(myFattura)
               ' The key joins the document's year and number, for example "<year>-57" for number
               ' 57. Documents with the same year and number share a row.
               Case FattureRaggruppamentoSelezione.Numero
                  Dim Chiave As String = myFattura.Data.Year.ToString & "-" & myFattura.Numero.ToString
                  If Not MyFatture_BD_Dictionary.ContainsKey(Chiave) Then MyFatture_BD_Dictionary.Add(Chiave, New List(Of DocumentoClass))
                  MyFatture_BD_Dictionary(Chiave).Add(myFattura)
               ' For coded clients, the group is the client's administrator when one is set. The
               ' key is then its description, and the document's sending address and code become
               ' the administrator's. Otherwise the key is the client code as text, and the
               ' address is the client's invoice mail.
               Case FattureRaggruppamentoSelezione.Famiglia
                  If myFattura.ClienteCodice > 0 Then
                     'Ricerca Amministratore
                     Dim AmministratoreString As String = String.Empty
                     Dim myCliente As ClienteClass = Me.GestioneClienti.GetCliente_ByCodice(myFattura.ClienteCodice)
                     If myCliente.AmministratoreID > 0 Then
                        Dim AmministratoreEmail As AmministratoreClass = GestioneAmministratori.GetAmministratore_ByParameter(myCliente.AmministratoreID, "", "", "", "", "")
                        AmministratoreString = AmministratoreEmail.Descrizione
                        'Recupera Mail dell'amminsitratore
                        myFattura.SendingEmail = AmministratoreEmail.Mail
                        myFattura.SendingCodice = AmministratoreEmail.Codice
                     End If
                     ' An administrator with an empty description also falls back to the client
                     ' code. The client's address then replaces the administrator's address set
                     ' above, while SendingCodice keeps the administrator's code.
                     If AmministratoreString.Length = 0 Then
                        AmministratoreString = myFattura.ClienteCodice.ToString
                        myFattura.SendingEmail = myCliente.MailFatture
                     End If
                     If Not MyFatture_BD_Dictionary.ContainsKey(AmministratoreString) Then MyFatture_BD_Dictionary.Add(AmministratoreString, New List(Of DocumentoClass))
                     MyFatture_BD_Dictionary(AmministratoreString).Add(myFattura)
                  Else
                     ' Uncoded documents use the administrator stored on the document itself.
                     ' Without one, they group under the client name with SendingEmail and
                     ' SendingCodice untouched. An administrator with an empty description also
                     ' groups by client name but keeps the administrator's address.
                     Dim ClienteAnagraficoEtichetta As String = String.Empty
                     'Visualizza al posot del Cliente, l'Amministratore se presente
                     If myFattura.AmministratoreID > 0 Then
                        Dim myAmministratore As AmministratoreClass = GestioneAmministratori.GetAmministratore_ByParameter(myFattura.AmministratoreID, "", "", "", "", "")
                        ClienteAnagraficoEtichetta = myAmministratore.Descrizione
                        myFattura.SendingEmail = myAmministratore.Mail
                        myFattura.SendingCodice = myAmministratore.Codice
                     End If
                     If ClienteAnagraficoEtichetta.Length = 0 Then
                        ClienteAnagraficoEtichetta = myFattura.ClienteRagioneSociale
                     End If
                     If Not MyFatture_BD_Dictionary.ContainsKey(ClienteAnagraficoEtichetta) Then MyFatture_BD_Dictionary.Add(ClienteAnagraficoEtichetta, New List(Of DocumentoClass))
                     MyFatture_BD_Dictionary(ClienteAnagraficoEtichetta).Add(myFattura)
                  End If
               ' Any other grouping value adds no document, so the grid stays empty.
               Case Else
                  'NON FACCIO NULLA
            End Select
         End If
      Next

      'Caricamento Dati Precedenti
      Dim MyInvii_BD_Dictionary_Mail As New Dictionary(Of String, InvioEmailClass)
      Dim MyInvii_BD_Dictionary_Numero As New Dictionary(Of String, InvioEmailClass)
      ' Fills the two dictionaries with the stored send records for the chosen year and month. The
      ' one looked up by address serves most groupings; the one looked up by the Fatture text
      ' serves Numero.
      GestioneFatture.GetInvii_Email(Integer.Parse(Me.panelSelezione_cmbAnno.Text), DirectCast(Me.panelSelezione_cmbMese.SelectedValue, Integer), MyInvii_BD_Dictionary_Mail, MyInvii_BD_Dictionary_Numero)
      'Creazione Griglia
      Dim Displayed As Integer = 0
      ' Vedi is reset for every row below. Displayed counts the rows that have passed both filters
      ' so far, and the maximum check compares against it.
      Dim Vedi As Boolean = False
      ' The PDF files printed in this refresh, so that each row keeps its own file.
      Dim FilePdfScritti As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
      ' Each group key becomes exactly one DataRow, unless the maximum ends the loop first.
      For Each MyIntestazione As String In MyFatture_BD_Dictionary.Keys
         ' Rows.Add with no values appends a row whose columns are all DBNull. The DBNull checks
         ' below rely on this to tell a group's first document from the later ones.
         Dim MyRow As DataRow = Me.dtFatture.Rows.Add

         'Ciclo Interno Documenti Dati
         Dim MyDocumenti As New List(Of DocumentoClass)
         For Each MyDocumento As DocumentoClass In MyFatture_BD_Dictionary(MyIntestazione)
            MyDocumenti.Add(MyDocumento)
            'Compilazione Riga
            Select Case DirectCast(Me.panelSelezione_cmbRaggruppamento.SelectedValue, FattureRaggruppamentoSelezione)
               ' In Famiglia, the heading is the group key, and the code and address come from the
               ' sending fields set while grouping. Every document of the group writes the same
               ' values.
               Case FattureRaggruppamentoSelezione.Famiglia
                  MyRow("Intestazione") = MyIntestazione
                  MyRow("Codice") = MyDocumento.SendingCodice
                  MyRow("Email") = MyDocumento.SendingEmail
               ' In the other groupings, heading and address are looked up per document by client
               ' name, so the group's last document decides them. The address is the client's
               ' invoice mail, even for coded clients.
               Case Else
                  MyRow("Intestazione") = MyDocumento.ClienteRagioneSociale
                  MyRow("Email") = Me.GestioneClienti.GetCliente_ByRagioneSociale(MyDocumento.ClienteRagioneSociale).MailFatture
            End Select
            ' Numbers are joined with ", ". Example: documents 12 and 15 give Fatture "12, 15" and
            ' FattureComplete "12 <description 717> <date of 12>, 15 <description 717> <date of
            ' 15>". FattureComplete fills the <<Fattura-NumeroData>> placeholder when sending.
            If MyRow("Fatture").Equals(DBNull.Value) Then
               MyRow("Fatture") = MyDocumento.Numero.ToString
               MyRow("FattureComplete") = MyDocumento.Numero.ToString & " " & ConfigurazioniSoftware.DescrizioniInLingua(717) & " " & MyDocumento.Data.ToShortDateString
            Else
               MyRow("Fatture") = MyRow("Fatture").ToString & ", " & MyDocumento.Numero.ToString
               MyRow("FattureComplete") = MyRow("FattureComplete").ToString & ", " & MyDocumento.Numero.ToString & " " & ConfigurazioniSoftware.DescrizioniInLingua(717) & " " & MyDocumento.Data.ToShortDateString
            End If
            ' The total starts from 0 on the first document and adds each TotaleFattura; for
            ' example, totals of 100.5 and 49.5 give 150. It fills <<Fattura-Importo>> when
            ' sending.
            If MyRow("FattureImporto").Equals(DBNull.Value) Then MyRow("FattureImporto") = 0
            MyRow("FattureImporto") = DirectCast(MyRow("FattureImporto"), Double) + MyDocumento.TotaleFattura
            ' Every flag starts as False. A stored send record may turn IsSended and HasReceived
            ' on just below.
            MyRow("IsSended") = False
            MyRow("IsSending") = False
            MyRow("HasReceived") = False
            'FINE SELEZIONE
            MyRow("Show") = False
         Next
         'Dati Invio
         Dim MyInvio As New InvioEmailClass
         'Caricamento Dati
         If Not MyRow("Intestazione").Equals(DBNull.Value) Then
            ' Only rows with a heading look up a stored record. The others keep both flags False
            ' and a new, empty record.
            Select Case DirectCast(Me.panelSelezione_cmbRaggruppamento.SelectedValue, FattureRaggruppamentoSelezione)
               Case FattureRaggruppamentoSelezione.Numero
                  ' In Numero, the record is found by the trimmed Fatture text, which holds the
                  ' group's number or numbers joined by commas.
                  If MyInvii_BD_Dictionary_Numero.ContainsKey(MyRow("Fatture").ToString.TrimEnd) Then
                     MyInvio = MyInvii_BD_Dictionary_Numero(MyRow("Fatture").ToString.TrimEnd)
                     MyRow("IsSended") = MyInvio.IsSended
                     MyRow("HasReceived") = MyInvio.HasReceived
                  End If
               Case Else
                  ' The other groupings find the record by the trimmed address, so groups that
                  ' share one address share one record.
                  If MyInvii_BD_Dictionary_Mail.ContainsKey(MyRow("Email").ToString.TrimEnd) Then
                     MyInvio = MyInvii_BD_Dictionary_Mail(MyRow("Email").ToString.TrimEnd)
                     MyRow("IsSended") = MyInvio.IsSended
                     MyRow("HasReceived") = MyInvio.HasReceived
                  End If
            End Select
         End If

         'Controllo Email presente
         Vedi = False
         ' The e-mail filter runs first. A row it rejects skips the sent filter, is not counted in
         ' Displayed and gets no PDF.
         Select Case DirectCast(Me.cmbEmailPresente.SelectedValue, Integer)
            Case 0 '	Si No
               Vedi = True
            Case 1 '	Si
               If Not MyRow("Email").Equals(DBNull.Value) AndAlso MyRow("Email").ToString.Length > 0 Then Vedi = True
            Case 2 '	No
               If MyRow("Email").Equals(DBNull.Value) OrElse MyRow("Email").ToString.Length = 0 Then Vedi = True
         End Select

         'Filtro per Visualizzazione
         If Vedi Then
            Vedi = False
            ' Only rows that pass this filter count toward the maximum. The decision uses the
            ' stored record, so a row without a record is judged by a new record's IsSended value.
            Select Case DirectCast(Me.cmbSelezioneInviate.SelectedValue, Integer)
               Case 0 '	Da 
                  If Not CType(MyInvio.IsSended, Boolean) Then
                     Vedi = True
                     Displayed += 1
                  End If
               Case 1 '	Solo 
                  If CType(MyInvio.IsSended, Boolean) Then
                     Vedi = True
                     Displayed += 1
                  End If
               Case 2 '	Tutte 
                  Vedi = True
                  Displayed += 1
            End Select
         End If
         ' Show marks the rows the DataView keeps. All other rows stay in dtFatture, hidden.
         MyRow("Show") = Vedi

         'Controllo Valore Massimo Visualizzabile
         If Vedi Then
            Select Case DirectCast(Me.cmbVisualizzateMax.SelectedValue, Integer)
               Case 999 '	Tutte
               Case Else
                  ' The limit is read from the displayed text (100, 200, 500), because the IDs 0
                  ' to 2 are only positions. ID 999 means no limit. The first row past the limit
                  ' is hidden and ends the loop, so the last shown row has its file printed.
                  If Integer.Parse(Me.cmbVisualizzateMax.Text) < Displayed Then
                     MyRow("Show") = False
                     ' Rows for later groups are never added, so dtFatture holds only the groups
                     ' up to this one. Attachments added to all rows and the save on the next
                     ' Visualizza see only these.
                     Exit For
                  End If
            End Select
         End If

         'STAMPA TEMP DATABASE BD PER ALLEGATO
         If Vedi Then
            ' Only shown rows get a PDF. The report prints all documents of the group into one
            ' file, whose path goes into FileName for SendingEmail to attach. Hidden rows keep
            ' FileName as DBNull.
            With New Reports.ReportConfig_New
               'Destinazione
               .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
               .ReportName = "FATTURE"
               .VisualizzaPagamenti = Me.VisualizzaPagamenti
               .GestionePagamenti = Me.GestionePagamenti
               .DocumentiToPrint = MyDocumenti
               'Stamping
               Dim MyFileName As String = FunzioniFiles.File.GetValidName(MyIntestazione)
               ' The cleaned heading is cut to 30 characters. Example: a 42-character heading
               ' keeps its first 30 characters plus ".pdf". A path already taken by an earlier row
               ' (two headings that share their first 30 characters) gets the row's number, so
               ' each row keeps its own file.
               If MyFileName.Length > 30 Then
                  .FileName = ConfigurazioniSoftware.PercorsoFilesPdf & MyFileName.Substring(0, 30) & ".pdf"
               Else
                  .FileName = ConfigurazioniSoftware.PercorsoFilesPdf & MyFileName & ".pdf"
               End If
               .FileName = FunzioniFiles.File.GetUnusedName(.FileName, FilePdfScritti)
               'Aggiornamento dati nella griglia
               MyRow("FileName") = .FileName

               .TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.Stampa_da_Foglio_Bianco
               'Visualizzazione Form
               .WindowState = FormWindowState.Minimized
               ' The report runs as a minimized modal form, so the file is written before the next
               ' group is handled. Its controls are then cleared and the form is disposed at once.
               .ShowDialog()
               .Controls.Clear()
               .Dispose()
            End With
         End If
      Next

      'StringaDiFiltro
      Dim StringaFiltro As String = "Show "
      ' Builds a DataView filter on the Boolean columns. Example: ID 0 gives "Show AND NOT
      ' IsSended", ID 1 gives "Show AND IsSended", and ID 2 leaves just "Show ".
      Select Case DirectCast(Me.cmbSelezioneInviate.SelectedValue, Integer)
         Case 0 '	Da 
            StringaFiltro &= "AND NOT IsSended"
         Case 1 '	Solo 
            StringaFiltro &= "AND IsSended"
         Case 2 '	Tutte 
      End Select

      ' The view is replaced and bound again on every Visualizza, with no sort and only current
      ' rows.
      Me.dvFatture = New DataView(Me.dtFatture, StringaFiltro, String.Empty, DataViewRowState.CurrentRows)
      Me.gridFatture.SetDataBinding(Me.dvFatture, String.Empty, True)

      ' Records the selection now in the grid as year text, month number and grouping number
      ' joined by underscores. SavingSended reads them as the year, month and grouping of the rows.
      Me.SendingData_Selection_OLD = Me.panelSelezione_cmbAnno.Text & "_" & Me.panelSelezione_cmbMese.SelectedValue.ToString & "_" & CInt(DirectCast(Me.panelSelezione_cmbRaggruppamento.SelectedValue, FattureRaggruppamentoSelezione))
      ' From here on the grid is visible, which lets SavingSended store these rows on the next
      ' Visualizza or on closing.
      Me.gridFatture.Visible = True

      Me.Cursor = Cursors.Default

   End Sub

#End Region

#Region "Eventi Griglia"

   ''' <summary>
   ''' Gives a floating tip only on the Fatture column, showing its full number list where the
   ''' narrow cell cuts it off. Every other column gets an empty tip, and negative row indexes get
   ''' nothing.
   ''' </summary>
   Private Sub gridFatture_FetchCellTips(ByVal sender As Object, ByVal e As FetchCellTipsEventArgs)
      If e.Row < 0 Then Exit Sub

      If e.Column.DataColumn Is gridFatture_colFatture Then
         ' e.Row indexes the bound view, so the tip is read from dvFatture, not from dtFatture,
         ' whose order and count differ once rows are hidden.
         e.CellTip = Me.dvFatture.Item(e.Row).Item("Fatture").ToString
      Else
         e.CellTip = String.Empty
      End If

   End Sub

   ''' <summary>
   ''' Handles the three button columns, telling them apart by the identity of the clicked column.
   ''' </summary>
   Private Sub gridFatture_ButtonClick(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs)
      ' Flags the current row and runs SendingEmail, which sends every row whose IsSending is set,
      ' not just this one.
      If e.Column.DataColumn Is Me.gridFatture_colSend Then
         'Imposta ad Uno la possibilità di inviare
         gridFatture_colIsSending.Value = True

         'Invia Email
         SendingEmail()

      ElseIf e.Column.DataColumn Is Me.gridFatture_colAllegatiBtn Then
         '--------------------------------------------------
         'SELEZIONE ALLEGATI
         '--------------------------------------------------
         Dim myOpenFile As New OpenFileDialog
         With myOpenFile
            .Title = ConfigurazioniSoftware.DescrizioniInLingua(997)
            ' A file is added only when the dialog returns OK with a non-empty name; cancelling
            ' changes nothing.
            If .ShowDialog = DialogResult.OK Then
               If Not .FileName = String.Empty Then
                  'Richiesta se per tutti o Per uno 
                  If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(247), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                     ' Yes adds the file to every row of dtFatture, shown or hidden.
                     ' AllegatiComplete gets the full path and Allegati the file name, each joined
                     ' with ", " after the first. No, the default button, adds the file only to
                     ' the current row through the bound grid columns.
                     For Each MyRow As DataRow In Me.dtFatture.Rows
                        If MyRow("AllegatiComplete").ToString.Length > 0 Then MyRow("AllegatiComplete") = MyRow("AllegatiComplete").ToString & ", "
                        MyRow("AllegatiComplete") = MyRow("AllegatiComplete").ToString & .FileName
                        If MyRow("Allegati").ToString.Length > 0 Then MyRow("Allegati") = MyRow("Allegati").ToString & ", "
                        MyRow("Allegati") = MyRow("Allegati").ToString & Path.GetFileName(.FileName)
                     Next
                  Else
                     If gridFatture_colAllegatiToSend.Value.ToString.Length > 0 Then gridFatture_colAllegatiToSend.Value = gridFatture_colAllegatiToSend.Value.ToString & ", "
                     gridFatture_colAllegatiToSend.Value = gridFatture_colAllegatiToSend.Value.ToString & .FileName
                     If gridFatture_colAllegati.Value.ToString.Length > 0 Then gridFatture_colAllegati.Value = gridFatture_colAllegati.Value.ToString & ", "
                     gridFatture_colAllegati.Value = gridFatture_colAllegati.Value.ToString & Path.GetFileName(.FileName)
                  End If
               End If
            End If
         End With
         myOpenFile.Dispose()
      ElseIf e.Column.DataColumn Is Me.gridFatture_colAllegatiDelete Then
         '--------------------------------------------------
         'RIMUOVI ALLEGATI
         '--------------------------------------------------
         If gridFatture_colAllegatiToSend.Value.ToString.Length > 0 Then
            ' Asks for confirmation, with No as the default, and then clears both lists of the
            ' current row. A row with no stored paths asks nothing.
            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(246), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
               gridFatture_colAllegatiToSend.Value = String.Empty
               gridFatture_colAllegati.Value = String.Empty
            End If
         End If
      End If
   End Sub

   Private Sub btnSelectAll_Click(sender As System.Object, e As System.EventArgs)
      ' Flags the rows the grid shows. Rows hidden by the current filter have no invoice file
      ' printed, or were sent already. Before the first Visualizza there are none.
      If Me.dvFatture Is Nothing Then Exit Sub
      ' Writing through DataRowView changes the table row, which SendingEmail then reads.
      For Each myRow As DataRowView In Me.dvFatture
         myRow("IsSending") = True
      Next
   End Sub

   Private Sub btnSendToAll_Click(sender As System.Object, e As System.EventArgs)
      ' Sends every flagged row, waiting the set seconds between sends.
      SendingEmail()
   End Sub

   ''' <summary>
   ''' Offers the row headings to the multiple-attachment form and appends each chosen file to the
   ''' row with that heading. With no rows loaded, it does nothing.
   ''' </summary>
   Private Sub btnAllegatiMultipli_Click(sender As System.Object, e As System.EventArgs)
      If Me.dtFatture.Rows.Count = 0 Then Exit Sub
      Dim AllegatiPossibili As New List(Of GenericListClass)
      For Each myRow As DataRow In Me.dtFatture.Rows
         If myRow("Intestazione").ToString.Length > 0 Then
            Dim tmpItemsAllegatiPossibili As New GenericListClass
            ' The heading text is the key the form returns together with the chosen file, and it
            ' is matched back to a row below.
            tmpItemsAllegatiPossibili.Key = myRow("Intestazione").ToString
            AllegatiPossibili.Add(tmpItemsAllegatiPossibili)
         End If
      Next
      'Visualiozza Form Caricamento Allegati
      Dim MyInviaEmail_Allegati As New InviaEmail_Allegati
      With MyInviaEmail_Allegati
         .ConfigurazioniSoftware = ConfigurazioniSoftware
         .VisualizzaPagamenti = Me.VisualizzaPagamenti
         .PossibleSelections = AllegatiPossibili
         Select Case DirectCast(Me.panelSelezione_cmbRaggruppamento.SelectedValue, FattureRaggruppamentoSelezione)
            Case FattureRaggruppamentoSelezione.Famiglia
               ' Famiglia asks for initials selection; the other groupings keep the form's default
               ' behaviour.
               .TipoSelezione = SelezioniMultiple.tTipoSelezione.InitialsSelection
            Case Else
               'Comportamento Standard
         End Select
         .ShowDialog()
      End With
      ' Nothing is applied unless the form reports a selection. Items with a missing or empty
      ' Descrizione, which carries the file path, are skipped.
      If MyInviaEmail_Allegati.bSeleziona Then
         For Each Allegato As GenericListClass In MyInviaEmail_Allegati.ItemsSelected
            If Not Allegato.Descrizione Is Nothing AndAlso Allegato.Descrizione.TrimEnd.Length > 0 Then
               For Each MyRow As DataRow In Me.dtFatture.Rows
                  ' Only the first row whose heading matches the key gets the file, joined with ",
                  ' " as in the single-file handler.
                  If MyRow("Intestazione").ToString = Allegato.Key Then
                     If MyRow("AllegatiComplete").ToString.Length > 0 Then MyRow("AllegatiComplete") = MyRow("AllegatiComplete").ToString & ", "
                     MyRow("AllegatiComplete") = MyRow("AllegatiComplete").ToString & Allegato.Descrizione
                     If MyRow("Allegati").ToString.Length > 0 Then MyRow("Allegati") = MyRow("Allegati").ToString & ", "
                     MyRow("Allegati") = MyRow("Allegati").ToString & Path.GetFileName(Allegato.Descrizione)
                     Exit For
                  End If
               Next
            End If
         Next
      End If
      ' The form is disposed only after its selection has been read.
      MyInviaEmail_Allegati.Dispose()
      MyInviaEmail_Allegati = Nothing
   End Sub

#End Region

#Region "Funzioni Griglia"

   ''' <summary>
   ''' Sends one message per row that is flagged and has a heading, through a single SMTP client set
   ''' up from the panel. For each row it first saves the row's address to the administrator or
   ''' client. It waits the set seconds before every send but the first, builds the message with the
   ''' PDF and the extra files, and records success in IsSended. Failures are collected and shown
   ''' together at the end.
   ''' </summary>
   Private Sub SendingEmail()
      'INVIO EMAIL
      Me.Cursor = Cursors.WaitCursor
      Dim MyEmailError As String = String.Empty
      'Imposta Configurazione Smtp
      Dim mySmtps As New SmtpClientClass
      ' One client object, built once here, serves every row of this call.
      With mySmtps
         .Dominio = Me.panelSmtp_txtDominio.Text
         .Password = Me.panelSmtp_txtPassword.Text.TrimEnd
         ' An empty port or a value of 0 leaves the client's own port untouched, as FormClosing
         ' stores an empty port as 0.
         If Me.panelSmtp_txtPorta.Text.Length > 0 AndAlso Integer.Parse(Me.panelSmtp_txtPorta.Text) > 0 Then
            .Port = Integer.Parse(Me.panelSmtp_txtPorta.Text)
         End If
      End With
      'AGGIORNAMENTO DATAtABLE
      Me.gridFatture.UpdateData()
      ' UpdateData pushes a cell still being edited, such as a ticked IsSending or a changed
      ' Email, into the table before the loop reads it. AcceptChanges then commits the pending row
      ' changes.
      Me.dtFatture.AcceptChanges()
      Dim InAttesa As Boolean = False
      For Each MyRow As DataRow In Me.dtFatture.Rows
         ' Rows without a heading are skipped even when flagged. Visualizza gives IsSending a
         ' non-null Boolean in every row it builds.
         If DirectCast(MyRow("IsSending"), Boolean) AndAlso Not MyRow("Intestazione").ToString.Length = 0 Then
            'Aggiorna Anagrafica
            Select Case DirectCast(Me.panelSelezione_cmbRaggruppamento.SelectedValue, FattureRaggruppamentoSelezione)
               Case FattureRaggruppamentoSelezione.Famiglia
                  ' In Famiglia, only rows with Codice above 0 save the edited address to that
                  ' administrator; other rows update no record here.
                  If DirectCast(MyRow("Codice"), Integer) > 0 Then
                     Dim myAmministratore As AmministratoreClass = GestioneAmministratori.GetAmministratore_ByParameter(DirectCast(MyRow("Codice"), Integer), "", "", "", "", "")
                     myAmministratore.Mail = MyRow("Email").ToString
                     GestioneAmministratori.Save(myAmministratore)
                  End If
               Case Else
                  ' The other groupings look up the client by the heading, set its name and
                  ' invoice address from the row and save it. An address typed in the grid is
                  ' therefore what Visualizza reads in later months.
                  Dim myCliente As ClienteClass = GestioneClienti.GetCliente_ByRagioneSociale(MyRow("Intestazione").ToString)
                  myCliente.RagioneSociale = MyRow("Intestazione").ToString
                  myCliente.MailFatture = MyRow("Email").ToString
                  GestioneClienti.Save(myCliente)
            End Select

            'attesa se non è la prima iterazione
            If Not InAttesa Then
               ' The first send goes out at once. Each later one spins on the clock until the set
               ' seconds have passed, so with 5 seconds every send starts at least 5 seconds after
               ' the previous row finished.
               InAttesa = True
            Else
               Dim myDataAttesa As Date = Now
               Dim myDataPresente As Date
               Do
                  myDataPresente = Now
               Loop While myDataPresente.Subtract(myDataAttesa).TotalSeconds < CInt(Me.txtSendToAll_Waiting.Text)
            End If

            'email da mandare
            Dim MyMail As New MailObjectClass
            With MyMail
               ' The sender address is also used as the display name.
               .FromAddress = Me.panelSmtp_txtSender.Text
               .FromName = Me.panelSmtp_txtSender.Text
               .ToAddress = MyRow("Email").ToString
               .Subject = Me.panelMessage_txtSubject.Text
               .Body = Me.panelMessage_txtBody.Text
               ' The placeholders in the body are replaced for each row. The amount uses the
               ' program's number format.
               .Body = .Body.Replace("<<Fattura-NumeroData>>", MyRow("FattureComplete").ToString)
               .Body = .Body.Replace("<<Fattura-Importo>>", DirectCast(MyRow("FattureImporto"), Double).ToString(ConfigurazioniSoftware.GetFormatoNumeri))
               .BodyIsHtml = ConfigurazioniSoftware.CurrentOptions.InviaFattureHasCorpoHtml

               'aggiunta allegati
               .Attachments.Add(MyRow("FileName").ToString)
               ' The group's PDF is always the first attachment. Extra paths are split at commas
               ' and trimmed, matching the ", " separator the attachment handlers write.
               If Not MyRow("AllegatiComplete").ToString.Length = 0 Then
                  For Each Percorso As String In MyRow("AllegatiComplete").ToString.Split(","c)
                     .Attachments.Add(Percorso.Trim)
                  Next
               End If
            End With

            'Disattiva
            MyRow("IsSending") = False

            'Invio
            Dim EmailError As String = String.Empty
            ' IsSending was cleared just above, so a failed row is not sent again next time unless
            ' it is ticked again. Certified mail goes through its own send function. An exception
            ' becomes an error line that starts with the recipient.
            Try
               If Not Me.panelSmtp_chkIsPostaCertificata.Checked Then
                  EmailError = FunzioniMail.SendMail(mySmtps, MyMail, Me.panelMessage_chkConfermaLettura.Checked)
               Else
                  EmailError = FunzioniMail.SendMailCertified(mySmtps, MyMail, Me.panelMessage_chkConfermaLettura.Checked)
               End If
            Catch ex As Exception
               EmailError = MyMail.ToAddress & ": " & ex.Message
            End Try
            ' An empty result means success and marks the row as sent. Any other text is appended,
            ' on its own line, to the summary.
            If EmailError = String.Empty Then
               MyRow("IsSended") = True
            Else
               MyEmailError &= Environment.NewLine & EmailError
            End If
         End If
      Next
      Me.Cursor = Cursors.Default
      ' One message closes the run: success when no error was collected, even if no row was
      ' flagged, or else the error description followed by every error line.
      If MyEmailError = String.Empty Then
         MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(245), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Information)
      Else
         MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(244) & MyEmailError, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Error)
      End If
   End Sub

   ''' <summary>
   ''' Stores the send state of the loaded rows for the year, month and grouping in the selection
   ''' string. It runs only while the grid is visible, that is after a Visualizza.
   ''' </summary>
   Private Sub SavingSended(ByVal SendingDataSeletionToSave As String)
      ' Does nothing while the grid is hidden. Parts 0, 1 and 2 of the selection string are the
      ' year, month and grouping; for example, "<year>_3_2" saves under month 3 with grouping
      ' value 2.
      If Me.gridFatture.Visible Then
         ' The grouping comes from the string, not from the combo, because the combo may have
         ' changed since the rows were loaded.
         Dim Raggruppamento As FattureRaggruppamentoSelezione = CType(CInt(SendingDataSeletionToSave.Split("_"c)(2)), FattureRaggruppamentoSelezione)
         Dim MyInviiEmail As New List(Of InvioEmailClass)
         For Each myRow As DataRow In Me.dtFatture.Rows
            ' Rows with a DBNull address, or with neither flag set, produce no record.
            If Not myRow("Email").Equals(DBNull.Value) Then
               If DirectCast(myRow("IsSended"), Boolean) OrElse DirectCast(myRow("HasReceived"), Boolean) Then
                  Dim MyInvioEmail As New InvioEmailClass
                  MyInvioEmail.IsSended = DirectCast(myRow("IsSended"), Boolean)
                  MyInvioEmail.HasReceived = DirectCast(myRow("HasReceived"), Boolean)
                  Select Case Raggruppamento
                     ' The record key follows the grouping the rows were loaded with: the number
                     ' in Numero, the trimmed e-mail address in the others.
                     Case FattureRaggruppamentoSelezione.Numero
                        ' Val reads the leading number of the Fatture text, so "12, 15" stores 12,
                        ' and a single number is stored as it is.
                        MyInvioEmail.FatturaNumero = CInt(Val(myRow("Fatture")))
                     Case Else
                        MyInvioEmail.Email = myRow("Email").ToString.TrimEnd
                  End Select
                  ' The collected list is then saved for the year and month in parts 0 and 1 of
                  ' the selection string.
                  MyInviiEmail.Add(MyInvioEmail)
               End If
            End If
         Next
         'SAVE
         GestioneFatture.SaveInvii_Email(CInt(SendingDataSeletionToSave.Split("_"c)(0)), CInt(SendingDataSeletionToSave.Split("_"c)(1)), MyInviiEmail)
      End If
   End Sub

#End Region

End Class
