' Holds the layout and working state of a report built on ActiveReport3. Sections and controls
' placed by the designer are held in WithEvents fields, which InitializeComponent fills. Other
' controls, pictures, subreports and helper objects are created by field initializers as read-only
' instances. The constructor runs InitializeComponent first and only then captures Detail1's
' design height. The flags, format strings, page counters and page lists below start empty or at
' zero and are left for the report's event code to fill in.
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Fatture_New
  Inherits ActiveReport3

  ''' <summary>
  ''' The three section fields are Private, while the controls below are Friend and so can be
  ''' reached from anywhere in the same assembly. WithEvents lets handlers attach to their events
  ''' through Handles clauses.
  ''' </summary>
  Private WithEvents PageHeader1 As PageHeader
  Private WithEvents Detail1 As Detail
  Private WithEvents PageFooter1 As PageFooter
  ''' <summary>
  ''' Each designer control field stays Nothing until InitializeComponent assigns it, so none of
  ''' them can be read from a field initializer.
  ''' </summary>
  Friend WithEvents txtNumeroDocumento As DataDynamics.ActiveReports.TextBox
  Friend WithEvents txtDataDocumento As DataDynamics.ActiveReports.TextBox
  ''' <summary>
  ''' Both this TextBox and the RichTextBox txtCorpoDocumento are declared, as two separate controls
  ''' with different types.
  ''' </summary>
  Friend WithEvents txtCorpoDocumentoOLD As DataDynamics.ActiveReports.TextBox
  Friend WithEvents GroupHeader1 As GroupHeader
  Friend WithEvents GroupFooter1 As GroupFooter
  Friend WithEvents ShapeCliente As Shape
  Friend WithEvents txtClienteRagioneSociale As DataDynamics.ActiveReports.TextBox
  Friend WithEvents txtClienteIndirizzo As DataDynamics.ActiveReports.TextBox
  Friend WithEvents txtClienteCittaComplete As DataDynamics.ActiveReports.TextBox
  Friend WithEvents txtClientePartitaIvaComplete As DataDynamics.ActiveReports.TextBox
  Friend WithEvents txtClienteCodiceFiscaleComplete As DataDynamics.ActiveReports.TextBox
  Friend WithEvents txtSocietaRagioneSociale As DataDynamics.ActiveReports.TextBox
  Friend WithEvents txtSocietaCitta As DataDynamics.ActiveReports.TextBox
  Friend WithEvents txtSocietaPartitaIva As DataDynamics.ActiveReports.TextBox
  Friend WithEvents txtSocietaCodiceFiscale As DataDynamics.ActiveReports.TextBox
  Friend WithEvents txtSocietaIndirizzo As DataDynamics.ActiveReports.TextBox
  Friend WithEvents txtSocietaRecapiti As DataDynamics.ActiveReports.TextBox
  Friend WithEvents ShapeDettaglio As Shape
  Friend WithEvents lblDescrizione As DataDynamics.ActiveReports.Label
  ''' <summary>
  ''' This field is a RichTextBox, unlike its TextBox namesake above, so its content goes through
  ''' RichTextBox members, not through TextBox text.
  ''' </summary>
  Friend WithEvents txtCorpoDocumento As DataDynamics.ActiveReports.RichTextBox
  Friend WithEvents lblMaterialeDescrizione As DataDynamics.ActiveReports.Label
  Friend WithEvents lblMaterialeQuantita As DataDynamics.ActiveReports.Label
  Friend WithEvents lblMaterialeImportoUnitario As DataDynamics.ActiveReports.Label
  Friend WithEvents lblMaterialeImportoTotale As DataDynamics.ActiveReports.Label
  Friend WithEvents txtSocietaEmail As DataDynamics.ActiveReports.TextBox
  Friend WithEvents txtSocietaSitoWeb As DataDynamics.ActiveReports.TextBox
  Friend WithEvents shapeDocumento As Shape
  Friend WithEvents lblMaterialeSconto As DataDynamics.ActiveReports.Label
  Friend WithEvents ShapeChiusura As Shape
  Friend WithEvents LinePagamentoTop As Line
  Friend WithEvents txtPagamento As DataDynamics.ActiveReports.TextBox
  Friend WithEvents shapePagamenti As Shape
  Friend WithEvents ShapeTotali As Shape
  Friend WithEvents lblRitenutaDicitura As DataDynamics.ActiveReports.TextBox
  Friend WithEvents txtDimensioningDetail As DataDynamics.ActiveReports.TextBox
  Friend WithEvents lblMaterialeCodiceIva As DataDynamics.ActiveReports.Label
  Friend WithEvents shapeDdtTrasporto As Shape
  Friend WithEvents txtConducente As DataDynamics.ActiveReports.TextBox
  Friend WithEvents txtDestinatario As DataDynamics.ActiveReports.TextBox
  Friend WithEvents txtClienteCodiceDestinatario As DataDynamics.ActiveReports.TextBox

  ''' <summary>
  ''' Created once per report instance and never reassigned, because it is ReadOnly.
  ''' </summary>
  Private ReadOnly FunzioniStringhe As FunzioniComuni.FormattaStringhe = New FunzioniComuni.FormattaStringhe

  'Private _VisualizzaPagamenti As Boolean = False
  'Private _PagamentiSituazioneList As New Generic.Dictionary(Of Integer, Integer)
  ''' <summary>
  ''' Each integer key maps to its own list of PagamentoClass entries, not to a single payment.
  ''' </summary>
  'Private _PagamentiScadutiList As New Generic.Dictionary(Of Integer, Generic.List(Of Configurazioni.PagamentoClass))

  Private ReadOnly GestioneClienti As New Configurazioni.Clienti
  ''' <summary>
  ''' These Configurazioni helpers, together with GestioneClienti above, are built when the report
  ''' object is constructed. Each report instance gets its own set.
  ''' </summary>
  Private ReadOnly GestioneAmministratori As New Configurazioni.Amministratori
  Private ReadOnly GestionePagamentiConfigura As New Configurazioni.PagamentiConfigura
  Private ReadOnly GestioneCodiciIva As New Configurazioni.CodiciIva
  Private ReadOnly GestioneAntenneImpianti As New Configurazioni.AntenneImpianti

  'Private _DocumentiToPrint As New Generic.List(Of Configurazioni.DocumentoClass)
  ''' <summary>
  ''' This defaults to True, so extra pages are removed unless it is switched off.
  ''' </summary>
  'Private _RemoveMultiPages As Boolean = True

  Public TipoDiStampa As ReportConfig_New.valTipoDiStampa

  ''' <summary>
  ''' From here on, controls are created in code and not by the designer. They are not WithEvents,
  ''' so no Handles clause can bind to them. ReadOnly fixes only the reference: their properties can
  ''' still change.
  ''' </summary>
  Private ReadOnly picImage As New Picture
  Private ReadOnly chkIsDdt As New DataDynamics.ActiveReports.CheckBox
  Private ReadOnly chkIsPreventivo As New DataDynamics.ActiveReports.CheckBox
  Private ReadOnly chkIsNotaCredito As New DataDynamics.ActiveReports.CheckBox
  Private ReadOnly chkIsProForma As New DataDynamics.ActiveReports.CheckBox
  Private ReadOnly chkClienteHasDdtStampaImporti As New DataDynamics.ActiveReports.CheckBox
  Private ReadOnly txtID As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtReportPages As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtNumero As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtNumeroPreventivo As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtSigla As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtData As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtClienteCodice As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtClienteCap As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtClienteCitta As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtClienteProvincia As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtClientePartitaIva As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtClienteCodiceFiscale As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtClienteRiferimento As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtClienteTipo As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtClienteFatturaElettronicaCodice As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtClienteFatturaElettronicaPec As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly lblPiede As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly picPiede As New Picture
  ''' <summary>
  ''' A SubReport control shows content only once a report object is assigned to its Report
  ''' property. The control and its report are kept as separate fields, for example
  ''' SubReportMateriali with MaterialiSubReport.
  ''' </summary>
  Private ReadOnly SubReportMateriali As New SubReport
  Private ReadOnly MaterialiSubReport As New Fatture_Materiali
  Private ReadOnly txtMateriali As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly chkHasStampaPagamenti As New DataDynamics.ActiveReports.CheckBox
  Private ReadOnly SubReportPagamenti As New SubReport
  Private ReadOnly PagamentiSubReport As New Fatture_Pagamenti
  Private ReadOnly SubReportTotali As New SubReport
  Private ReadOnly TotaliSubReport As New Fatture_Totali
  Private ReadOnly txtInterventiOrdinari As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtImponibile As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtRitenuta As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtAliquotaIva As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtIva As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly lblIvaDicitura As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly lblImpostaBolloDicitura As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtImporti As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtImpostaBollo As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtTotale As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtPagamentiRiferimenti As New DataDynamics.ActiveReports.TextBox
  ''' <summary>
  ''' A Page object owned by this report, kept apart from the pages the report itself produces.
  ''' </summary>
  Private ReadOnly PageStd As New Page
  ''' <summary>
  ''' Starts at 0 and is not read-only, so it stays 0 until other code of this class assigns it.
  ''' </summary>
  Private PageStdWidth As Single = 0
  Private FooterMaxHeight As Single = 0
  ''' <summary>
  ''' Detail1's height from the designer. Detail1_Format sets Detail1.Height for each record, so it
  ''' reads this one where it needs the section's own height.
  ''' </summary>
  Private ReadOnly Detail1DesignHeight As Single
  ''' <summary>
  ''' Each column-printing flag starts False, and stays False until some code of this class sets it.
  ''' </summary>
  Private QtaPrint As Boolean = False
  Private ScontoPrint As Boolean = False
  Private CIvaPrint As Boolean = False
  Private ImportoUnitarioPrint As Boolean = False
  Private ImportoTotalePrint As Boolean = False
  ''' <summary>
  ''' These four strings have no initializer, so each is Nothing until it is assigned.
  ''' </summary>
  Private QuantitaFormat, ScontoFormat, ImportiFormat, TotaleFormat As String
  Private ReadOnly ShapeImpiantoAntenna As New Shape
  Private ReadOnly lblDatiFornitura As New DataDynamics.ActiveReports.Label
  Private ReadOnly lblContrattoCodice As New DataDynamics.ActiveReports.Label
  ''' <summary>
  ''' Despite the txt prefix this is a Label, as are the other contract fields around it.
  ''' </summary>
  Private ReadOnly txtContrattoCodice As New DataDynamics.ActiveReports.Label
  Private ReadOnly lblLineaTipo As New DataDynamics.ActiveReports.Label
  Private ReadOnly txtLineaTipo As New DataDynamics.ActiveReports.Label
  Private ReadOnly lblDataAttivazione As New DataDynamics.ActiveReports.Label
  Private ReadOnly txtDataAttivazione As New DataDynamics.ActiveReports.Label
  Private ReadOnly lblDataScadenza As New DataDynamics.ActiveReports.Label
  Private ReadOnly txtDataScadenza As New DataDynamics.ActiveReports.Label
  ''' <summary>
  ''' Starts as String.Empty, so comparing it with any non-empty ID reads as a change on the first
  ''' check.
  ''' </summary>
  Private LastID As String = String.Empty
  ''' <summary>
  ''' Integer fields without an initializer start at 0, and so does DocumentPage below.
  ''' </summary>
  Private lastPage As Integer
  ''' <summary>
  ''' Only the list reference is fixed. Page numbers can still be added to it and removed from it.
  ''' </summary>
  Private ReadOnly PagesToRemove As New Generic.List(Of Integer)

  ''' <summary>
  ''' Unlike PagesToRemove, this field is not ReadOnly, so the dictionary itself can be replaced and
  ''' not just emptied.
  ''' </summary>
  Private _DocumentsToReprint As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
  Private DocumentPage As Integer

  ''' <summary>
  ''' Field initializers run before this body, so every ReadOnly New field already exists when
  ''' InitializeComponent runs.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
    ' Read only after InitializeComponent, because Detail1 is Nothing until the designer code
    ' assigns it. Reading it earlier would throw NullReferenceException. Being ReadOnly, this
    ' field can be set only here in the constructor.
    Detail1DesignHeight = Detail1.Height
  End Sub

  ''' <summary>
  ''' Passes disposing straight to the ActiveReport3 implementation and does nothing else.
  ''' </summary>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)
  End Sub

End Class
