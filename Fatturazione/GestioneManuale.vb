' Declares a Windows Forms form class, derived from Configurazioni.MyForm, and its state: a
' designer-style constructor and Dispose, plus fields that create the labels, input boxes, grids,
' toolbar buttons, data tables and Configurazioni helper objects the form uses. VB runs the field
' initializers after the implicit base constructor and before the constructor body, so every
' control and helper already exists when InitializeComponent runs. Three public flag properties
' and the public dtFatture/rigaFattura fields let callers set the form up before showing it.
' Change-tracking flags and dictionaries hold mutable state shared by the class's members.
Imports System.Data.SqlClient
Imports C1.Win.C1TrueDBGrid
Imports FunzioniComuni
Imports DevComponents.DotNetBar
Imports Configurazioni

Partial Public Class GestioneManuale
  Inherits Configurazioni.MyForm

  ''' <summary>
  ''' Stays Nothing until InitializeComponent assigns a new Container, which is why Dispose tests it
  ''' before disposing.
  ''' </summary>
  Private components As System.ComponentModel.IContainer

  ''' <summary>
  ''' By the time InitializeComponent runs, all ReadOnly field controls below are already built, so
  ''' it only needs to create the components container, set font-based autoscaling and set the
  ''' caption.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
  End Sub

  'NOTA: la procedura che segue è richiesta da Progettazione Windows Form 
  'Può essere modificata in Progettazione Windows Form.  
  'Non modificarla mediante l'editor del codice.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' True means an explicit Dispose call, so owned managed objects may be released; False means
    ' the finalizer path, where other managed objects must not be touched.
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    ' Runs for both values of disposing so that MyForm always gets to release its own resources.
    MyBase.Dispose(disposing)
  End Sub

  'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
  'Può essere modificata in Progettazione Windows Form.  
  'Non modificarla mediante l'editor del codice.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    components = New System.ComponentModel.Container()
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Text = "GestioneManuale"
  End Sub

  ''' <summary>
  ''' Auto-implemented with no initializer, so it is Nothing until a caller assigns it.
  ''' </summary>
  Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

  ''' <summary>
  ''' Helper instances are created once per form and shared by every method of the class.
  ''' </summary>
  Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
  Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles

  ''' <summary>
  ''' ReadOnly fixes the reference after construction, while the tab control's pages and contents
  ''' can still change.
  ''' </summary>
  Private ReadOnly tabFattura As New Configurazioni.MyTabControl

  ''' <summary>
  ''' Unlike most controls here these two panels are not ReadOnly, so the class can replace them
  ''' with new instances.
  ''' </summary>
  Private TabItemDescrizioni As New DevComponents.DotNetBar.SuperTabControlPanel
  Private TabItemAltro As New DevComponents.DotNetBar.SuperTabControlPanel

  Private ReadOnly panelRow1 As New Configurazioni.MyPanel
  Private ReadOnly panelRow2 As New Configurazioni.MyPanel
  Private ReadOnly panelRow3 As New Configurazioni.MyPanel
  Private ReadOnly panelRow4 As New Configurazioni.MyPanel
  Private ReadOnly panelRow5 As New Configurazioni.MyPanel
  Private ReadOnly panelRow6 As New Configurazioni.MyPanel
  Private ReadOnly panelRow7 As New Configurazioni.MyPanel

  Private ReadOnly panelFatturazioneRow1 As New Configurazioni.MyPanel
  Private ReadOnly panelInterventi As New Configurazioni.MyPanel
  Private ReadOnly panelAnagraficheCollegate As New Configurazioni.MyPanel

  Private ReadOnly lblData As New Configurazioni.MyLabel
  Private ReadOnly lblNumero As New Configurazioni.MyLabel
  Private ReadOnly lblID As New Configurazioni.MyLabel

  Private ReadOnly lblCodiceCliente As New Configurazioni.MyLabel
  Private ReadOnly lblRagioneSociale As New Configurazioni.MyLabel
  Private ReadOnly lblCodiceFiscale As New Configurazioni.MyLabel
  Private ReadOnly lblPartitaIva As New Configurazioni.MyLabel
  Private ReadOnly lblIndirizzo As New Configurazioni.MyLabel
  Private ReadOnly lblCap As New Configurazioni.MyLabel
  Private ReadOnly lblCitta As New Configurazioni.MyLabel
  Private ReadOnly lblProvincia As New Configurazioni.MyLabel
  Private ReadOnly lblCorpo As New Configurazioni.MyLabel
  Private ReadOnly lblPagamentoDescrizione As New Configurazioni.MyLabel

  Private ReadOnly lblInterventiOrdinari As New Configurazioni.MyLabel

  Private ReadOnly lblTotaleFattura As New Configurazioni.MyLabel

  ''' <summary>
  ''' Header inputs for the document date, number and ID. The number and ID use numeric boxes while
  ''' the date uses a date box.
  ''' </summary>
  Private ReadOnly txtData As New Configurazioni.MyDateBox
  Private ReadOnly txtNumero As New Configurazioni.MyNumericBox
  Private ReadOnly txtID As New Configurazioni.MyNumericBox

  Private ReadOnly lblSigla As New Configurazioni.MyLabel
  Private ReadOnly cmbSigla As New Configurazioni.MyComboBox
  Private ReadOnly lblNotaAccredito As New Configurazioni.MyLabel
  Private ReadOnly lblIsProForma As New Configurazioni.MyLabel
  Private ReadOnly chkNotaAccredito As New Configurazioni.MyCheckBox
  Private ReadOnly chkIsProForma As New Configurazioni.MyCheckBox
  Private ReadOnly btnProForma_to_Fattura As New Configurazioni.MyButton
  Private ReadOnly lblDocumentoRiferimento As New Configurazioni.MyLabel

  Private ReadOnly txtCodiceCliente As New Configurazioni.MyNumericBox
  Private ReadOnly btnCliente As New Configurazioni.MyButton
  Private ReadOnly btnMateriali As New Configurazioni.MyButton

  Private ReadOnly txtRagioneSociale As New Configurazioni.MyTextBox
  Private ReadOnly txtCodiceFiscale As New Configurazioni.MyTextBox
  Private ReadOnly txtPartitaIva As New Configurazioni.MyTextBox
  Private ReadOnly txtIndirizzo As New Configurazioni.MyTextBox
  Private ReadOnly txtCap As New Configurazioni.MyTextBox
  Private ReadOnly txtCitta As New Configurazioni.MyTextBox
  Private ReadOnly txtProvincia As New Configurazioni.MyTextBox

  Private ReadOnly txtCorpo As New Configurazioni.MyTextBox
  Private ReadOnly txtPagamentoDescrizione As New Configurazioni.MyTextBox

  Private ReadOnly txtInterventiOrdinari As New Configurazioni.MyNumericBox

  ''' <summary>
  ''' Despite the txt prefix, txtImponibile, txtRitenuta, txtImportoIVA and txtTotaleFattura are
  ''' labels. Each is paired with an _App text box of the same base name.
  ''' </summary>
  Private ReadOnly txtImponibile As New Configurazioni.MyLabel
  Private ReadOnly txtRitenuta As New Configurazioni.MyLabel
  Private ReadOnly txtImponibile_App As New Configurazioni.MyTextBox
  Private ReadOnly txtRitenuta_App As New Configurazioni.MyTextBox
  Private ReadOnly lblIvaDicitura As New Configurazioni.MyLabel
  Private ReadOnly lblImpostaBolloDicitura As New Configurazioni.MyLabel
  Private ReadOnly txtIvaDicitura As New Configurazioni.MyTextBox
  Private ReadOnly txtImpostaBolloDicitura As New Configurazioni.MyTextBox
  Private ReadOnly txtImportoIVA As New Configurazioni.MyLabel
  Private ReadOnly txtTotaleFattura As New Configurazioni.MyLabel
  Private ReadOnly txtImportoIVA_App As New Configurazioni.MyTextBox
  Private ReadOnly txtTotaleFattura_App As New Configurazioni.MyTextBox

  Private ReadOnly lblRitenutaApplica As New Configurazioni.MyLabel
  Private ReadOnly chkRitenuta As New Configurazioni.MyCheckBox

  Private ReadOnly lblIvaAliquta As New Configurazioni.MyLabel
  Private ReadOnly lblImpostaBollo As New Configurazioni.MyLabel
  Private ReadOnly txtIvaAliquota As New Configurazioni.MyNumericBox
  Private ReadOnly txtImpostaBollo As New Configurazioni.MyNumericBox

  Private ReadOnly btnAnnulla As New Configurazioni.MyButton

  Private ReadOnly btnClienteAnagrafica As New Configurazioni.MyButton
  Private ReadOnly btnClienteDatiFatture As New Configurazioni.MyButton

  Private ReadOnly lblRiferimento As New Configurazioni.MyLabel
  ''' <summary>
  ''' txtRiferimento is a label, while the editable reference ID is the numeric box
  ''' txtRiferimentoID.
  ''' </summary>
  Private ReadOnly txtRiferimento As New Configurazioni.MyLabel
  Private ReadOnly txtRiferimentoID As New Configurazioni.MyNumericBox
  Private ReadOnly btnRiferimento As New Configurazioni.MyButton

  ''' <summary>
  ''' Three radio buttons for the subject type. Whether they exclude each other depends on which
  ''' container they are added to.
  ''' </summary>
  Private ReadOnly optAnagraficaSoggettoAzienda As New Configurazioni.MyRadioButton
  Private ReadOnly optAnagraficaSoggettoPersonaFisica As New Configurazioni.MyRadioButton
  Private ReadOnly optAnagraficaSoggettoPubblicaAmministrazione As New Configurazioni.MyRadioButton

  Private ReadOnly lblCodiciIva As New Configurazioni.MyLabel
  Private ReadOnly btnCodiciIva As New Configurazioni.MyButton

  Private ReadOnly panelIva As New Configurazioni.MyPanel

  ''' <summary>
  ''' Three radio buttons for the VAT mode, grouped with cmbIvaEsente and the percentage label under
  ''' panelIva by name.
  ''' </summary>
  Private ReadOnly optIvaStandard As New Configurazioni.MyRadioButton
  Private ReadOnly optIvaPersonalizzata As New Configurazioni.MyRadioButton
  Private ReadOnly optIvaEsente As New Configurazioni.MyRadioButton

  Private ReadOnly lblIvaEsente As New Configurazioni.MyLabel
  Private ReadOnly lblIvaPerc As New Configurazioni.MyLabel
  Private ReadOnly cmbIvaEsente As New Configurazioni.MyComboBox

  Private ReadOnly panelFatturaElettronica As New Configurazioni.MyPanel

  ''' <summary>
  ''' Radio pair choosing between a recipient code and a PEC address, each with its own text box.
  ''' </summary>
  Private ReadOnly optCodiceDestinatario As New Configurazioni.MyRadioButton
  Private ReadOnly optPecAzienda As New Configurazioni.MyRadioButton

  Private ReadOnly txtCodiceDestinatario As New Configurazioni.MyTextBox
  Private ReadOnly txtPecAzienda As New Configurazioni.MyTextBox

  Private ReadOnly lblInterventi As New Configurazioni.MyLabel
  ''' <summary>
  ''' The materials grid and its nine column objects are created empty here; binding and layout come
  ''' from other members.
  ''' </summary>
  Private ReadOnly gridMateriali As New Configurazioni.MyDataGrid
  Private ReadOnly gridMateriali_colCodice As New Configurazioni.MyDataGridTextColumn
  Private ReadOnly gridMateriali_colDescrizione As New Configurazioni.MyDataGridTextColumn
  Private ReadOnly gridMateriali_colDeleteRow As New Configurazioni.MyDataGridDeleteRowColumn
  Private ReadOnly gridMateriali_colImportoUnitario As New Configurazioni.MyDataGridNumericColumn
  Private ReadOnly gridMateriali_colQuantita As New Configurazioni.MyDataGridNumericColumn
  Private ReadOnly gridMateriali_colImportoTotale As New Configurazioni.MyDataGridNumericColumn
  Private ReadOnly gridMateriali_colSconto As New Configurazioni.MyDataGridNumericColumn
  Private ReadOnly gridMateriali_colImportoNetto As New Configurazioni.MyDataGridNumericColumn
  Private ReadOnly gridMateriali_colCodiceIva As New Configurazioni.MyDataGridTextColumn

  Private ReadOnly panelImporti As New Configurazioni.MyPanel
  ''' <summary>
  ''' Created with no columns. Its schema is whatever other members add before it is bound to
  ''' gridImporti.
  ''' </summary>
  Private ReadOnly dtImportiGrid As New DataTable
  Private ReadOnly gridImporti As New Configurazioni.MyDataGrid
  Private ReadOnly gridImporti_colCodiceIva As New Configurazioni.MyDataGridTextColumn
  Private ReadOnly gridImporti_colIvaAliquota As New Configurazioni.MyDataGridNumericColumn
  Private ReadOnly gridImporti_colRitenutaAliquota As New Configurazioni.MyDataGridNumericColumn
  Private ReadOnly gridImporti_colImponibile As New Configurazioni.MyDataGridNumericColumn
  Private ReadOnly gridImporti_colIva As New Configurazioni.MyDataGridNumericColumn
  Private ReadOnly gridImporti_colRitenuta As New Configurazioni.MyDataGridNumericColumn

  Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
  Private ReadOnly tlbSep1 As New Configurazioni.MyToolBarButton
  Private ReadOnly tlbBtnNuovo As New Configurazioni.MyToolBarButton
  Private ReadOnly tlbBtnClona As New Configurazioni.MyToolBarButton
  Private ReadOnly tlbBtnSalva As New Configurazioni.MyToolBarButton
  Private ReadOnly tlbBtnAbbandona As New Configurazioni.MyToolBarButton
  Private ReadOnly tlbBtnElimina As New Configurazioni.MyToolBarButton
  Private ReadOnly tlbBtnTrova As New Configurazioni.MyToolBarButton
  Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton
  Private ReadOnly tlbBtnStampa As New Configurazioni.MyToolBarButton
  Private ReadOnly tlbBtnVideo As New Configurazioni.MyToolBarButton
  Private ReadOnly tlbBtnPdf As New Configurazioni.MyToolBarButton
  Private ReadOnly tlbBtnOpzioni As New Configurazioni.MyToolBarButton
  Private ReadOnly tlbBtnPrimo As New Configurazioni.MyToolBarButton
  Private ReadOnly tlbBtnPrecedente As New Configurazioni.MyToolBarButton
  Private ReadOnly tlbBtnSuccessivo As New Configurazioni.MyToolBarButton
  Private ReadOnly tlbBtnUltimo As New Configurazioni.MyToolBarButton

  Private ReadOnly tipRicerca As New Configurazioni.MyToolTip

  ''' <summary>
  ''' Starts as String.Empty rather than Nothing, so string members can be called on it without a
  ''' null check.
  ''' </summary>
  Private ClienteOld As String = String.Empty
  ''' <summary>
  ''' Starts False and is only a flag; the class decides when it is set or cleared.
  ''' </summary>
  Private bRicercaCliente As Boolean = False

  ''' <summary>
  ''' One data-access helper per area (clients, invoices, materials, payments, administrators, VAT
  ''' codes), each created with the form and never reassigned.
  ''' </summary>
  Private ReadOnly GestioneClienti As New Configurazioni.Clienti
  Private ReadOnly GestioneFatture As New Configurazioni.Fatture
  Private ReadOnly GestioneMateriali As New Configurazioni.Materiali
  Private ReadOnly GestionePagamenti As New Configurazioni.Pagamenti
  Private ReadOnly GestioneAmministratori As New Configurazioni.Amministratori
  Private ReadOnly GestioneCodiciIva As New Configurazioni.CodiciIva

  ''' <summary>
  ''' Public and not ReadOnly, so callers can replace the whole table. rigaFattura is Nothing until
  ''' something assigns a row.
  ''' </summary>
  Public dtFatture As New DataTable
  Public rigaFattura As DataRow
  ''' <summary>
  ''' Private, ReadOnly table with no columns defined at creation.
  ''' </summary>
  Private ReadOnly dtMaterialiMese_App As New DataTable
  ''' <summary>
  ''' A plain WinForms ComboBox rather than a Configurazioni control, created with the form like the
  ''' other fields.
  ''' </summary>
  Private ReadOnly cmbFattureMuovi As New ComboBox

  Private ReadOnly panelPagamenti As New Configurazioni.MyPanel

  ''' <summary>
  ''' The payment-configuration helper is paired with its combo, a configure button and a generate
  ''' button.
  ''' </summary>
  Private ReadOnly GestionePagamentiConfigura As New Configurazioni.PagamentiConfigura
  Private ReadOnly lblPagamentoConfigura As New Configurazioni.MyLabel
  Private ReadOnly cmbPagamentoConfigura As New Configurazioni.MyComboBox
  Private ReadOnly btnPagamentoConfigura As New Configurazioni.MyButton
  Private ReadOnly btnPagamentiGenera As New Configurazioni.MyButton
  Private ReadOnly lblHasStampaPagamenti As New Configurazioni.MyLabel
  Private ReadOnly chkHasStampaPagamenti As New Configurazioni.MyCheckBox

  ''' <summary>
  ''' Same pattern as dtImportiGrid: an empty table backing gridPagamenti, whose eight column
  ''' objects follow.
  ''' </summary>
  Private ReadOnly dtPagamentiGrid As New DataTable
  Private ReadOnly gridPagamenti As New Configurazioni.MyDataGrid
  Private ReadOnly gridPagamenti_colData As New Configurazioni.MyDataGridTextColumn
  Private ReadOnly gridPagamenti_colDataPagamento As New Configurazioni.MyDataGridTextColumn
  Private ReadOnly gridPagamenti_colDeleteRow As New Configurazioni.MyDataGridTextColumn
  Private ReadOnly gridPagamenti_colImporto As New Configurazioni.MyDataGridNumericColumn
  Private ReadOnly gridPagamenti_colPagato As New Configurazioni.MyDataGridCheckBoxColumn
  Private ReadOnly gridPagamenti_colElimina As New Configurazioni.MyDataGridCheckBoxColumn
  Private ReadOnly gridPagamenti_colLastRow As New Configurazioni.MyDataGridCheckBoxColumn
  Private ReadOnly gridPagamenti_colNote As New Configurazioni.MyDataGridTextColumn

  ''' <summary>
  ''' The setter only stores the value and has no side effects, so changing it after the form is set
  ''' up does not refresh anything by itself.
  ''' </summary>
  Private _IsDdt As Boolean = False
  Public Property IsDdt As Boolean
    Get
      Return _IsDdt
    End Get
    Set(value As Boolean)
      _IsDdt = value
    End Set
  End Property

  ''' <summary>
  ''' Defaults to False. Like IsDdt, setting it only updates the backing field.
  ''' </summary>
  Private _VisualizzaPagamenti As Boolean = False
  Public Property VisualizzaPagamenti As Boolean
    Get
      Return _VisualizzaPagamenti
    End Get
    Set(value As Boolean)
      _VisualizzaPagamenti = value
    End Set
  End Property

  ''' <summary>
  ''' Maps an integer key to a list of PagamentoClass. Dictionary.Add throws on a duplicate key,
  ''' while indexer assignment replaces the existing list.
  ''' </summary>
  Private ReadOnly PagamentiScadutiList As New Dictionary(Of Integer, List(Of Configurazioni.PagamentoClass))
  ''' <summary>
  ''' Integer-to-integer map. A missing key read through the indexer throws KeyNotFoundException, so
  ''' lookups need ContainsKey or TryGetValue.
  ''' </summary>
  Private ReadOnly PagamentiSituazioneList As New Dictionary(Of Integer, Integer)
  ''' <summary>
  ''' Not ReadOnly, so the list can be replaced as well as edited in place.
  ''' </summary>
  Private DocumentoRiferimenti As New List(Of Configurazioni.DocumentoRiferimentoClass)

  ''' <summary>
  ''' Defaults to True, the only one of the three flag properties that starts enabled.
  ''' </summary>
  Private _ShowCompleteToolbar As Boolean = True
  Public Property ShowCompleteToolbar As Boolean
    Get
      Return _ShowCompleteToolbar
    End Get
    Set(value As Boolean)
      _ShowCompleteToolbar = value
    End Set
  End Property

  ''' <summary>
  ''' Starts False when the form is created.
  ''' </summary>
  Private bModifica As Boolean = False

End Class
