Imports System.ComponentModel
Imports C1.Win.C1TrueDBGrid
Imports DevComponents.DotNetBar
Imports Configurazioni
Imports FunzioniComuni

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated>
Partial Public Class Gestione
    Inherits MyForm

    Private components As IContainer

    Private _ConfigurazioniSoftware As ConfigurazioniSoftware

    Private ReadOnly FunzioniStringhe As FormattaStringhe = New FormattaStringhe
    Private ReadOnly FunzioniFiles As GestioneFiles = New GestioneFiles

    Private _RicercaDaMenu As Boolean = False

    'tab
    Private ReadOnly tabScheda As MyTabControl = New MyTabControl
    Private TabItemAnagrafica As SuperTabControlPanel = New SuperTabControlPanel
    Private TabItemFatturazione As SuperTabControlPanel = New SuperTabControlPanel
    Private TabItemDescrizioni As SuperTabControlPanel = New SuperTabControlPanel

    'anagrafica
    Private ReadOnly panelAnagraficaRow0 As MyPanel = New MyPanel
    Private ReadOnly lblCodice As MyLabel = New MyLabel
    Private ReadOnly lblCodiceAlternativo As MyLabel = New MyLabel
    Private ReadOnly txtCodice As MyNumericBox = New MyNumericBox
    Private ReadOnly txtCodiceAlternativo As MyTextBox = New MyTextBox

    Private ReadOnly panelAnagraficaRow1 As MyPanel = New MyPanel
    Private ReadOnly panelAnagraficaRow2 As MyPanel = New MyPanel
    Private ReadOnly panelAnagraficaRow3 As MyPanel = New MyPanel
    Private ReadOnly panelAnagraficaRow4 As MyPanel = New MyPanel
    Private ReadOnly lblRagioneSociale As MyLabel = New MyLabel
    Private ReadOnly lblCodiceFiscale As MyLabel = New MyLabel
    Private ReadOnly lblPartitaIva As MyLabel = New MyLabel
    Private ReadOnly txtRagioneSociale As MyTextBox = New MyTextBox
    Private ReadOnly txtCodiceFiscale As MyTextBox = New MyTextBox
    Private ReadOnly txtPartitaIva As MyTextBox = New MyTextBox
    Private ReadOnly lblIndirizzo As MyLabel = New MyLabel
    Private ReadOnly lblCap As MyLabel = New MyLabel
    Private ReadOnly lblCitta As MyLabel = New MyLabel
    Private ReadOnly lblProvincia As MyLabel = New MyLabel
    Private ReadOnly txtIndirizzo As MyTextBox = New MyTextBox
    Private ReadOnly txtCap As MyTextBox = New MyTextBox
    Private ReadOnly txtCitta As MyTextBox = New MyTextBox
    Private ReadOnly txtProvincia As MyTextBox = New MyTextBox
    Private ReadOnly lblTelefono As MyLabel = New MyLabel
    Private ReadOnly lblFax As MyLabel = New MyLabel
    Private ReadOnly lblMail As MyLabel = New MyLabel
    Private ReadOnly txtTelefono As MyTextBox = New MyTextBox
    Private ReadOnly txtFax As MyTextBox = New MyTextBox
    Private ReadOnly txtMail As MyTextBox = New MyTextBox

    Private ReadOnly lblRiferimento As MyLabel = New MyLabel
    Private ReadOnly txtRiferimento As MyLabel = New MyLabel
    Private ReadOnly txtRiferimentoID As MyNumericBox = New MyNumericBox
    Private ReadOnly btnRiferimento As MyButton = New MyButton
    Private ReadOnly btnRiferimentoElimina As MyButton = New MyButton


    Private ReadOnly lblNote As MyLabel = New MyLabel
    Private ReadOnly txtNote As MyTextBox = New MyTextBox

    ' fatturazione
    Private ReadOnly panelFatturazioneRow1 As MyPanel = New MyPanel
    Private ReadOnly panelFatturazioneGiorni As MyPanel = New MyPanel
    Private ReadOnly panelFatturazioneMesi As MyPanel = New MyPanel
    Private ReadOnly lblIvaDicitura As MyLabel = New MyLabel
    Private ReadOnly txtIvaDicitura As MyTextBox = New MyTextBox

    Private ReadOnly lblGiorniVisita As MyLabel = New MyLabel
    Private ReadOnly lblMesiFatturazione As MyLabel = New MyLabel

    Private ReadOnly panelImporti As MyPanel = New MyPanel
    Private ReadOnly lblImportoConfigura As MyLabel = New MyLabel
    Private ReadOnly cmbImportoConfigura As MyComboBox = New MyComboBox
    Private ReadOnly lblImportoVisita As MyLabel = New MyLabel
    Private ReadOnly lblImportoFisso As MyLabel = New MyLabel
    Private ReadOnly lblImportoOrario As MyLabel = New MyLabel
    Private ReadOnly txtImportoVisita As MyNumericBox = New MyNumericBox
    Private ReadOnly txtImportoFisso As MyNumericBox = New MyNumericBox
    Private ReadOnly txtImportoOrario As MyNumericBox = New MyNumericBox

    Private ReadOnly panelIva As MyPanel = New MyPanel
    Private ReadOnly optIvaStandard As MyRadioButton = New MyRadioButton
    Private ReadOnly optIvaPersonalizzata As MyRadioButton = New MyRadioButton
    Private ReadOnly optIvaEsente As MyRadioButton = New MyRadioButton
    Private ReadOnly lblIvaEsente As MyLabel = New MyLabel
    Private ReadOnly lblIvaPerc As MyLabel = New MyLabel
    Private ReadOnly cmbIvaEsente As MyComboBox = New MyComboBox
    Private ReadOnly txtIvaAliquota As MyNumericBox = New MyNumericBox

    Private ReadOnly lblRitenuta As MyLabel = New MyLabel
    Private ReadOnly chkRitenuta As MyCheckBox = New MyCheckBox

    Private ReadOnly panelAnagraficaSoggettoTipo As MyPanel = New MyPanel
    Private ReadOnly optAnagraficaSoggettoAzienda As MyRadioButton = New MyRadioButton
    Private ReadOnly optAnagraficaSoggettoPersonaFisica As MyRadioButton = New MyRadioButton
    Private ReadOnly optAnagraficaSoggettoPubblicaAmministrazione As MyRadioButton = New MyRadioButton

    Private ReadOnly lblHasProforma As MyLabel = New MyLabel
    Private ReadOnly chkHasProforma As MyCheckBox = New MyCheckBox

    Private ReadOnly lblIsNotAttivo As MyLabel = New MyLabel
    Private ReadOnly chkIsNotAttivo As MyCheckBox = New MyCheckBox

    Private ReadOnly lblArchivioRiferimento As MyLabel = New MyLabel
    Private ReadOnly cmbArchivioRiferimento As MyComboBox = New MyComboBox

    Private ReadOnly lblMailFatture As MyLabel = New MyLabel
    Private ReadOnly txtMailFatture As MyTextBox = New MyTextBox

    Private ReadOnly panelFatturaElettronica As MyPanel = New MyPanel
    Private ReadOnly optCodiceDestinatario As MyRadioButton = New MyRadioButton
    Private ReadOnly optPecAzienda As MyRadioButton = New MyRadioButton
    Private ReadOnly txtCodiceDestinatario As MyTextBox = New MyTextBox
    Private ReadOnly txtPecAzienda As MyTextBox = New MyTextBox

    Private ReadOnly panelPagamento As MyPanel = New MyPanel
    Private ReadOnly GestionePagamentiConfigura As PagamentiConfigura = New PagamentiConfigura
    Private ReadOnly lblPagamentoConfigura As MyLabel = New MyLabel
    Private ReadOnly cmbPagamentoConfigura As MyComboBox = New MyComboBox
    Private ReadOnly btnPagamentoConfigura As MyButton = New MyButton
    Private ReadOnly lblHasDdtStampaImporti As MyLabel = New MyLabel
    Private ReadOnly chkHasDdtStampaImporti As MyCheckBox = New MyCheckBox
    Private ReadOnly lblHasStampaPagamenti As MyLabel = New MyLabel
    Private ReadOnly chkHasStampaPagamenti As MyCheckBox = New MyCheckBox

    Private ReadOnly GestionePagamenti As Configurazioni.Pagamenti = New Configurazioni.Pagamenti
    Private ReadOnly btnPagamentiGestione As MyButton = New MyButton
    Private PagamentiList As Dictionary(Of Integer, List(Of PagamentoClass)) = New Dictionary(Of Integer, List(Of PagamentoClass))
    Private PagamentiSituazioneList As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)

    Private ReadOnly lblGiornoFatturazione As MyLabel = New MyLabel
    Private ReadOnly cmbGiornoFatturazione As MyComboBox = New MyComboBox
    Private ReadOnly btnInterventiStandard As MyButton = New MyButton
    Private MaterialiStandardList As List(Of MaterialeStandardClass) = New List(Of MaterialeStandardClass)
    Private VisiteStandardList As List(Of VisitaStandardClass) = New List(Of VisitaStandardClass)
    Private ReadOnly GlobalGestione As GlobalCollections = New GlobalCollections

    Private ReadOnly panelCorpoFattura As MyPanel = New MyPanel
    Private ReadOnly optCorpoFatturaStandard As MyRadioButton = New MyRadioButton
    Private ReadOnly optCorpoFatturaPersonalizzato As MyRadioButton = New MyRadioButton
    Private ReadOnly txtCorpoFattura As MyTextBox = New MyTextBox
    Private ReadOnly txtCorpoFatturaOpzioni As MyLabel = New MyLabel
    Private ReadOnly panelCampiSpeciali As MyPanel = New MyPanel
    Private ReadOnly lblCampiSpeciali As MyLabel = New MyLabel
    Private ReadOnly cmbCampiSpeciali As MyComboBox = New MyComboBox
    Private ReadOnly btnCampiSpeciali As MyButton = New MyButton
    Private ReadOnly btnCorpoIngrandisci As MyButton = New MyButton
    Private GlobalParametriCorpoFattura As List(Of GenericListClass) = New List(Of GenericListClass)

    Private ReadOnly dtVisite As DataTable = New DataTable
    Private ReadOnly gridVisite As MyDataGrid = New MyDataGrid
    Private ReadOnly gridVisite_colGiorno As MyDataGridTextColumn = New MyDataGridTextColumn
    Private ReadOnly gridVisite_colAdvanced As MyDataGridTextColumn = New MyDataGridTextColumn

    Private ReadOnly dtMesiFatturazione As DataTable = New DataTable
    Private ReadOnly gridMesiFatturazione As MyDataGrid = New MyDataGrid
    Private ReadOnly gridMesiFatturazione_colIDMese1 As MyDataGridNumericColumn = New MyDataGridNumericColumn
    Private ReadOnly gridMesiFatturazione_colIDMese2 As MyDataGridNumericColumn = New MyDataGridNumericColumn
    Private ReadOnly gridMesiFatturazione_colMese1 As MyDataGridTextColumn = New MyDataGridTextColumn
    Private ReadOnly gridMesiFatturazione_colMese2 As MyDataGridTextColumn = New MyDataGridTextColumn
    Private ReadOnly gridMesiFatturazione_colConsidera1 As MyDataGridCheckBoxColumn = New MyDataGridCheckBoxColumn
    Private ReadOnly gridMesiFatturazione_colConsidera2 As MyDataGridCheckBoxColumn = New MyDataGridCheckBoxColumn
    Private ReadOnly gridMesiFatturazione_colEmetti1 As MyDataGridCheckBoxColumn = New MyDataGridCheckBoxColumn
    Private ReadOnly gridMesiFatturazione_colEmetti2 As MyDataGridCheckBoxColumn = New MyDataGridCheckBoxColumn

    Private ReadOnly panelPagamentoDescrizione As MyPanel = New MyPanel
    Private ReadOnly optPagamentoDescrizioneStandard As MyRadioButton = New MyRadioButton
    Private ReadOnly optPagamentoDescrizionePersonalizzato As MyRadioButton = New MyRadioButton
    Private ReadOnly txtPagamentoDescrizione As MyTextBox = New MyTextBox
    Private ReadOnly txtPagamentoOpzioni As MyLabel = New MyLabel

    Private AllegatiList As List(Of AllegatoClienteClass) = New List(Of AllegatoClienteClass)
    Private AccontiList As List(Of AccontoClienteClass) = New List(Of AccontoClienteClass)

    Private AntennaImpianto As AntennaImpiantoClass = New AntennaImpiantoClass

    'toolbar
    Private ReadOnly tlbStandard As MyToolBar = New MyToolBar
    Private ReadOnly tlbSep1 As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnNuovo As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnSalva As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnAbbandona As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnElimina As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnTrova As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnVideo As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnStampa As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnHelp As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnPrimo As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnPrecedente As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnSuccessivo As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnUltimo As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnAllegati As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnOpzioni As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnRouter As MyToolBarButton = New MyToolBarButton

    Private ReadOnly btnAnnulla As MyButton = New MyButton

    Private ReadOnly GestioneClienti As Configurazioni.Clienti = New Configurazioni.Clienti
    Private ReadOnly GestioneAmministratori As Configurazioni.Amministratori = New Configurazioni.Amministratori
    Private ReadOnly GestioneAntenneImpianti As AntenneImpianti = New AntenneImpianti

    Private ReadOnly cmbClientiMuovi As ComboBox = New ComboBox

    Private _VisualizzaDipendenti As Boolean = False
    Private _VisualizzaPagamenti As Boolean = False
    Private _CodiceClienteSelezionato As Integer = 0

    Private bSalvataggioArchivio As Boolean = False

    Private bModifica As Boolean = False
    Private HasLoad As Boolean = False
    Public IsOpen As Boolean = True

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    <DebuggerStepThrough>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If (disposing AndAlso components IsNot Nothing) Then
            components.Dispose()
        End If

        MyBase.Dispose(disposing)
    End Sub

    <DebuggerStepThrough>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container
        AutoScaleMode = AutoScaleMode.Font
        Text = "Gestione"
    End Sub

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
        Set(value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
        Get
            Return _ConfigurazioniSoftware
        End Get
    End Property

    Public Property RicercaDaMenu As Boolean
        Set(value As Boolean)
            _RicercaDaMenu = value
        End Set
        Get
            Return _RicercaDaMenu
        End Get
    End Property

    Public Property VisualizzaDipendenti As Boolean
        Set(value As Boolean)
            _VisualizzaDipendenti = value
        End Set
        Get
            Return _VisualizzaDipendenti
        End Get
    End Property

    Public Property VisualizzaPagamenti As Boolean
        Set(value As Boolean)
            _VisualizzaPagamenti = value
        End Set
        Get
            Return _VisualizzaPagamenti
        End Get
    End Property

    Public Property CodiceClienteSelezionato As Integer
        Set(value As Integer)
            _CodiceClienteSelezionato = value
        End Set
        Get
            Return _CodiceClienteSelezionato
        End Get
    End Property

End Class
