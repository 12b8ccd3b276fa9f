<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Pagamenti_New
#Region "ActiveReport Designer generated code"
    Inherits DataDynamics.ActiveReports.ActiveReport3
	Public Sub New()
	MyBase.New()
		'This call is required by the ActiveReports Designer.
		InitializeComponent()
	End Sub
	'ActiveReports overrides Dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)
	End Sub
    Private WithEvents PageHeader1 As DataDynamics.ActiveReports.PageHeader
    Private WithEvents Detail1 As DataDynamics.ActiveReports.Detail
    Private WithEvents PageFooter1 As DataDynamics.ActiveReports.PageFooter
    'ActiveReports Designer required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Pagamenti_New))
        Me.PageHeader1 = New DataDynamics.ActiveReports.PageHeader
        Me.Detail1 = New DataDynamics.ActiveReports.Detail
        Me.txtFatturaData = New DataDynamics.ActiveReports.TextBox
        Me.txtFatturaNumero = New DataDynamics.ActiveReports.TextBox
        Me.txtFatturaTotale = New DataDynamics.ActiveReports.TextBox
        Me.txtScadenzaData = New DataDynamics.ActiveReports.TextBox
        Me.txtScadenzaImporto = New DataDynamics.ActiveReports.TextBox
        Me.txtCliente = New DataDynamics.ActiveReports.TextBox
        Me.PageFooter1 = New DataDynamics.ActiveReports.PageFooter
        Me.GroupHeader1 = New DataDynamics.ActiveReports.GroupHeader
        Me.lblRaggruppamento = New DataDynamics.ActiveReports.Label
        Me.ShapeDettaglio = New DataDynamics.ActiveReports.Shape
        Me.lblFatturaNumero = New DataDynamics.ActiveReports.Label
        Me.lblFatturaData = New DataDynamics.ActiveReports.Label
        Me.lblFatturaTotale = New DataDynamics.ActiveReports.Label
        Me.lblScadenzaData = New DataDynamics.ActiveReports.Label
        Me.lblScadenzaImporto = New DataDynamics.ActiveReports.Label
        Me.lblCliente = New DataDynamics.ActiveReports.Label
        Me.GroupFooter1 = New DataDynamics.ActiveReports.GroupFooter
        Me.txtScadenzaImportoTotale = New DataDynamics.ActiveReports.TextBox
        Me.lblRaggruppamentoTotale = New DataDynamics.ActiveReports.Label
        Me.ShapeGroup = New DataDynamics.ActiveReports.Shape
        Me.ReportHeader1 = New DataDynamics.ActiveReports.ReportHeader
        Me.ReportFooter1 = New DataDynamics.ActiveReports.ReportFooter
        Me.lblRiepilogoTotale = New DataDynamics.ActiveReports.Label
        Me.lblRiepilogoNumero = New DataDynamics.ActiveReports.Label
        Me.lblRiepilogoIntestazione = New DataDynamics.ActiveReports.Label
        Me.txtRiepilogoNumero = New DataDynamics.ActiveReports.TextBox
        Me.txtRiepilogoTotale = New DataDynamics.ActiveReports.TextBox
        Me.shapeRiepilogo = New DataDynamics.ActiveReports.Shape
        Me.lineRiepilogo = New DataDynamics.ActiveReports.Line
        CType(Me.txtFatturaData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFatturaNumero, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFatturaTotale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtScadenzaData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtScadenzaImporto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCliente, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRaggruppamento, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblFatturaNumero, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblFatturaData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblFatturaTotale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblScadenzaData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblScadenzaImporto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCliente, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtScadenzaImportoTotale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRaggruppamentoTotale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRiepilogoTotale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRiepilogoNumero, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRiepilogoIntestazione, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRiepilogoNumero, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRiepilogoTotale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.Height = 0.25!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0.0!
        Me.Detail1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.txtFatturaData, Me.txtFatturaNumero, Me.txtFatturaTotale, Me.txtScadenzaData, Me.txtScadenzaImporto, Me.txtCliente})
        Me.Detail1.Height = 0.2395833!
        Me.Detail1.Name = "Detail1"
        '
        'txtFatturaData
        '
        Me.txtFatturaData.Border.BottomColor = System.Drawing.Color.Black
        Me.txtFatturaData.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFatturaData.Border.LeftColor = System.Drawing.Color.Black
        Me.txtFatturaData.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFatturaData.Border.RightColor = System.Drawing.Color.Black
        Me.txtFatturaData.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFatturaData.Border.TopColor = System.Drawing.Color.Black
        Me.txtFatturaData.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFatturaData.Height = 0.1875!
        Me.txtFatturaData.Left = 0.4375!
        Me.txtFatturaData.Name = "txtFatturaData"
        Me.txtFatturaData.Style = "text-align: center; "
        Me.txtFatturaData.Text = "Data"
        Me.txtFatturaData.Top = 0.0625!
        Me.txtFatturaData.Width = 0.625!
        '
        'txtFatturaNumero
        '
        Me.txtFatturaNumero.Border.BottomColor = System.Drawing.Color.Black
        Me.txtFatturaNumero.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFatturaNumero.Border.LeftColor = System.Drawing.Color.Black
        Me.txtFatturaNumero.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFatturaNumero.Border.RightColor = System.Drawing.Color.Black
        Me.txtFatturaNumero.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFatturaNumero.Border.TopColor = System.Drawing.Color.Black
        Me.txtFatturaNumero.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFatturaNumero.Height = 0.1875!
        Me.txtFatturaNumero.Left = 1.3125!
        Me.txtFatturaNumero.Name = "txtFatturaNumero"
        Me.txtFatturaNumero.Style = "text-align: right; "
        Me.txtFatturaNumero.Text = "Numero"
        Me.txtFatturaNumero.Top = 0.0625!
        Me.txtFatturaNumero.Width = 0.625!
        '
        'txtFatturaTotale
        '
        Me.txtFatturaTotale.Border.BottomColor = System.Drawing.Color.Black
        Me.txtFatturaTotale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFatturaTotale.Border.LeftColor = System.Drawing.Color.Black
        Me.txtFatturaTotale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFatturaTotale.Border.RightColor = System.Drawing.Color.Black
        Me.txtFatturaTotale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFatturaTotale.Border.TopColor = System.Drawing.Color.Black
        Me.txtFatturaTotale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFatturaTotale.Height = 0.1875!
        Me.txtFatturaTotale.Left = 2.1875!
        Me.txtFatturaTotale.Name = "txtFatturaTotale"
        Me.txtFatturaTotale.Style = "text-align: right; "
        Me.txtFatturaTotale.Text = "Totale"
        Me.txtFatturaTotale.Top = 0.0625!
        Me.txtFatturaTotale.Width = 0.625!
        '
        'txtScadenzaData
        '
        Me.txtScadenzaData.Border.BottomColor = System.Drawing.Color.Black
        Me.txtScadenzaData.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtScadenzaData.Border.LeftColor = System.Drawing.Color.Black
        Me.txtScadenzaData.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtScadenzaData.Border.RightColor = System.Drawing.Color.Black
        Me.txtScadenzaData.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtScadenzaData.Border.TopColor = System.Drawing.Color.Black
        Me.txtScadenzaData.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtScadenzaData.Height = 0.1875!
        Me.txtScadenzaData.Left = 3.125!
        Me.txtScadenzaData.Name = "txtScadenzaData"
        Me.txtScadenzaData.Style = "text-align: center; "
        Me.txtScadenzaData.Text = "Data"
        Me.txtScadenzaData.Top = 0.0625!
        Me.txtScadenzaData.Width = 0.625!
        '
        'txtScadenzaImporto
        '
        Me.txtScadenzaImporto.Border.BottomColor = System.Drawing.Color.Black
        Me.txtScadenzaImporto.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtScadenzaImporto.Border.LeftColor = System.Drawing.Color.Black
        Me.txtScadenzaImporto.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtScadenzaImporto.Border.RightColor = System.Drawing.Color.Black
        Me.txtScadenzaImporto.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtScadenzaImporto.Border.TopColor = System.Drawing.Color.Black
        Me.txtScadenzaImporto.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtScadenzaImporto.Height = 0.1875!
        Me.txtScadenzaImporto.Left = 4.3125!
        Me.txtScadenzaImporto.Name = "txtScadenzaImporto"
        Me.txtScadenzaImporto.Style = "text-align: right; "
        Me.txtScadenzaImporto.Text = "Importo"
        Me.txtScadenzaImporto.Top = 0.0625!
        Me.txtScadenzaImporto.Width = 0.625!
        '
        'txtCliente
        '
        Me.txtCliente.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCliente.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCliente.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCliente.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCliente.Border.RightColor = System.Drawing.Color.Black
        Me.txtCliente.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCliente.Border.TopColor = System.Drawing.Color.Black
        Me.txtCliente.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCliente.Height = 0.1875!
        Me.txtCliente.Left = 5.8125!
        Me.txtCliente.Name = "txtCliente"
        Me.txtCliente.Style = "text-align: left; "
        Me.txtCliente.Text = "Cliente"
        Me.txtCliente.Top = 0.0625!
        Me.txtCliente.Width = 0.625!
        '
        'PageFooter1
        '
        Me.PageFooter1.CanShrink = True
        Me.PageFooter1.Height = 0.04166667!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.lblRaggruppamento, Me.ShapeDettaglio, Me.lblFatturaNumero, Me.lblFatturaData, Me.lblFatturaTotale, Me.lblScadenzaData, Me.lblScadenzaImporto, Me.lblCliente})
        Me.GroupHeader1.Height = 0.9675!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.OnPage
        '
        'lblRaggruppamento
        '
        Me.lblRaggruppamento.Border.BottomColor = System.Drawing.Color.Black
        Me.lblRaggruppamento.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRaggruppamento.Border.LeftColor = System.Drawing.Color.Black
        Me.lblRaggruppamento.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRaggruppamento.Border.RightColor = System.Drawing.Color.Black
        Me.lblRaggruppamento.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRaggruppamento.Border.TopColor = System.Drawing.Color.Black
        Me.lblRaggruppamento.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRaggruppamento.Height = 0.1875!
        Me.lblRaggruppamento.HyperLink = Nothing
        Me.lblRaggruppamento.Left = 0.625!
        Me.lblRaggruppamento.Name = "lblRaggruppamento"
        Me.lblRaggruppamento.Style = "ddo-char-set: 0; text-align: center; font-weight: bold; font-size: 9.75pt; "
        Me.lblRaggruppamento.Text = "Raggruppamento"
        Me.lblRaggruppamento.Top = 0.2291667!
        Me.lblRaggruppamento.Width = 1.5625!
        '
        'ShapeDettaglio
        '
        Me.ShapeDettaglio.Border.BottomColor = System.Drawing.Color.Black
        Me.ShapeDettaglio.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeDettaglio.Border.LeftColor = System.Drawing.Color.Black
        Me.ShapeDettaglio.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeDettaglio.Border.RightColor = System.Drawing.Color.Black
        Me.ShapeDettaglio.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeDettaglio.Border.TopColor = System.Drawing.Color.Black
        Me.ShapeDettaglio.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeDettaglio.Height = 0.28!
        Me.ShapeDettaglio.Left = 0!
        Me.ShapeDettaglio.Name = "ShapeDettaglio"
        Me.ShapeDettaglio.RoundingRadius = 35.0!
        Me.ShapeDettaglio.Style = DataDynamics.ActiveReports.ShapeType.RoundRect
        Me.ShapeDettaglio.Top = 0.4375!
        Me.ShapeDettaglio.Width = 6.875!
        '
        'lblFatturaNumero
        '
        Me.lblFatturaNumero.Border.BottomColor = System.Drawing.Color.Black
        Me.lblFatturaNumero.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFatturaNumero.Border.LeftColor = System.Drawing.Color.Black
        Me.lblFatturaNumero.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFatturaNumero.Border.RightColor = System.Drawing.Color.Black
        Me.lblFatturaNumero.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFatturaNumero.Border.TopColor = System.Drawing.Color.Black
        Me.lblFatturaNumero.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFatturaNumero.Height = 0.1875!
        Me.lblFatturaNumero.HyperLink = Nothing
        Me.lblFatturaNumero.Left = 0.96875!
        Me.lblFatturaNumero.Name = "lblFatturaNumero"
        Me.lblFatturaNumero.Style = "ddo-char-set: 0; text-align: right; font-weight: bold; font-size: 9.75pt; "
        Me.lblFatturaNumero.Text = "Numero"
        Me.lblFatturaNumero.Top = 0.48!
        Me.lblFatturaNumero.Width = 0.6!
        '
        'lblFatturaData
        '
        Me.lblFatturaData.Border.BottomColor = System.Drawing.Color.Black
        Me.lblFatturaData.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFatturaData.Border.LeftColor = System.Drawing.Color.Black
        Me.lblFatturaData.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFatturaData.Border.RightColor = System.Drawing.Color.Black
        Me.lblFatturaData.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFatturaData.Border.TopColor = System.Drawing.Color.Black
        Me.lblFatturaData.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFatturaData.Height = 0.1875!
        Me.lblFatturaData.HyperLink = Nothing
        Me.lblFatturaData.Left = 0.05!
        Me.lblFatturaData.Name = "lblFatturaData"
        Me.lblFatturaData.Style = "ddo-char-set: 0; text-align: center; font-weight: bold; font-size: 9.75pt; "
        Me.lblFatturaData.Text = "Data"
        Me.lblFatturaData.Top = 0.48!
        Me.lblFatturaData.Width = 0.875!
        '
        'lblFatturaTotale
        '
        Me.lblFatturaTotale.Border.BottomColor = System.Drawing.Color.Black
        Me.lblFatturaTotale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFatturaTotale.Border.LeftColor = System.Drawing.Color.Black
        Me.lblFatturaTotale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFatturaTotale.Border.RightColor = System.Drawing.Color.Black
        Me.lblFatturaTotale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFatturaTotale.Border.TopColor = System.Drawing.Color.Black
        Me.lblFatturaTotale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFatturaTotale.Height = 0.1875!
        Me.lblFatturaTotale.HyperLink = Nothing
        Me.lblFatturaTotale.Left = 1.604167!
        Me.lblFatturaTotale.Name = "lblFatturaTotale"
        Me.lblFatturaTotale.Style = "ddo-char-set: 0; text-align: right; font-weight: bold; font-size: 9.75pt; "
        Me.lblFatturaTotale.Text = "Totale"
        Me.lblFatturaTotale.Top = 0.48!
        Me.lblFatturaTotale.Width = 1.3125!
        '
        'lblScadenzaData
        '
        Me.lblScadenzaData.Border.BottomColor = System.Drawing.Color.Black
        Me.lblScadenzaData.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblScadenzaData.Border.LeftColor = System.Drawing.Color.Black
        Me.lblScadenzaData.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblScadenzaData.Border.RightColor = System.Drawing.Color.Black
        Me.lblScadenzaData.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblScadenzaData.Border.TopColor = System.Drawing.Color.Black
        Me.lblScadenzaData.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblScadenzaData.Height = 0.1875!
        Me.lblScadenzaData.HyperLink = Nothing
        Me.lblScadenzaData.Left = 2.947917!
        Me.lblScadenzaData.Name = "lblScadenzaData"
        Me.lblScadenzaData.Style = "ddo-char-set: 0; text-align: center; font-weight: bold; font-size: 9.75pt; "
        Me.lblScadenzaData.Text = "Data"
        Me.lblScadenzaData.Top = 0.48!
        Me.lblScadenzaData.Width = 0.8125!
        '
        'lblScadenzaImporto
        '
        Me.lblScadenzaImporto.Border.BottomColor = System.Drawing.Color.Black
        Me.lblScadenzaImporto.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblScadenzaImporto.Border.LeftColor = System.Drawing.Color.Black
        Me.lblScadenzaImporto.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblScadenzaImporto.Border.RightColor = System.Drawing.Color.Black
        Me.lblScadenzaImporto.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblScadenzaImporto.Border.TopColor = System.Drawing.Color.Black
        Me.lblScadenzaImporto.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblScadenzaImporto.Height = 0.1875!
        Me.lblScadenzaImporto.HyperLink = Nothing
        Me.lblScadenzaImporto.Left = 3.791667!
        Me.lblScadenzaImporto.Name = "lblScadenzaImporto"
        Me.lblScadenzaImporto.Style = "ddo-char-set: 0; text-align: right; font-weight: bold; font-size: 9.75pt; "
        Me.lblScadenzaImporto.Text = "Importo"
        Me.lblScadenzaImporto.Top = 0.48!
        Me.lblScadenzaImporto.Width = 0.9375!
        '
        'lblCliente
        '
        Me.lblCliente.Border.BottomColor = System.Drawing.Color.Black
        Me.lblCliente.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCliente.Border.LeftColor = System.Drawing.Color.Black
        Me.lblCliente.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCliente.Border.RightColor = System.Drawing.Color.Black
        Me.lblCliente.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCliente.Border.TopColor = System.Drawing.Color.Black
        Me.lblCliente.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCliente.Height = 0.1875!
        Me.lblCliente.HyperLink = Nothing
        Me.lblCliente.Left = 4.760417!
        Me.lblCliente.Name = "lblCliente"
        Me.lblCliente.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblCliente.Text = "Cliente"
        Me.lblCliente.Top = 0.48!
        Me.lblCliente.Width = 2.1!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.txtScadenzaImportoTotale, Me.lblRaggruppamentoTotale, Me.ShapeGroup})
        Me.GroupFooter1.Height = 0.25!
        Me.GroupFooter1.Name = "GroupFooter1"
        Me.GroupFooter1.NewPage = DataDynamics.ActiveReports.NewPage.After
        '
        'txtScadenzaImportoTotale
        '
        Me.txtScadenzaImportoTotale.Border.BottomColor = System.Drawing.Color.Black
        Me.txtScadenzaImportoTotale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtScadenzaImportoTotale.Border.LeftColor = System.Drawing.Color.Black
        Me.txtScadenzaImportoTotale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtScadenzaImportoTotale.Border.RightColor = System.Drawing.Color.Black
        Me.txtScadenzaImportoTotale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtScadenzaImportoTotale.Border.TopColor = System.Drawing.Color.Black
        Me.txtScadenzaImportoTotale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtScadenzaImportoTotale.Height = 0.1875!
        Me.txtScadenzaImportoTotale.Left = 4.3125!
        Me.txtScadenzaImportoTotale.Name = "txtScadenzaImportoTotale"
        Me.txtScadenzaImportoTotale.Style = "text-align: right; "
        Me.txtScadenzaImportoTotale.SummaryGroup = "GroupHeader1"
        Me.txtScadenzaImportoTotale.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.Group
        Me.txtScadenzaImportoTotale.SummaryType = DataDynamics.ActiveReports.SummaryType.SubTotal
        Me.txtScadenzaImportoTotale.Text = "Importo"
        Me.txtScadenzaImportoTotale.Top = 0.02083333!
        Me.txtScadenzaImportoTotale.Width = 0.625!
        '
        'lblRaggruppamentoTotale
        '
        Me.lblRaggruppamentoTotale.Border.BottomColor = System.Drawing.Color.Black
        Me.lblRaggruppamentoTotale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRaggruppamentoTotale.Border.LeftColor = System.Drawing.Color.Black
        Me.lblRaggruppamentoTotale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRaggruppamentoTotale.Border.RightColor = System.Drawing.Color.Black
        Me.lblRaggruppamentoTotale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRaggruppamentoTotale.Border.TopColor = System.Drawing.Color.Black
        Me.lblRaggruppamentoTotale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRaggruppamentoTotale.Height = 0.1875!
        Me.lblRaggruppamentoTotale.HyperLink = Nothing
        Me.lblRaggruppamentoTotale.Left = 0.1875!
        Me.lblRaggruppamentoTotale.Name = "lblRaggruppamentoTotale"
        Me.lblRaggruppamentoTotale.Style = "ddo-char-set: 0; text-align: right; font-weight: bold; font-size: 9.75pt; "
        Me.lblRaggruppamentoTotale.Text = "Raggruppamento"
        Me.lblRaggruppamentoTotale.Top = 0.02083333!
        Me.lblRaggruppamentoTotale.Width = 3.5625!
        '
        'ShapeGroup
        '
        Me.ShapeGroup.Border.BottomColor = System.Drawing.Color.Black
        Me.ShapeGroup.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeGroup.Border.LeftColor = System.Drawing.Color.Black
        Me.ShapeGroup.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeGroup.Border.RightColor = System.Drawing.Color.Black
        Me.ShapeGroup.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeGroup.Border.TopColor = System.Drawing.Color.Black
        Me.ShapeGroup.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeGroup.Height = 0.125!
        Me.ShapeGroup.Left = 5.8125!
        Me.ShapeGroup.Name = "ShapeGroup"
        Me.ShapeGroup.RoundingRadius = 5.0!
        Me.ShapeGroup.Style = DataDynamics.ActiveReports.ShapeType.RoundRect
        Me.ShapeGroup.Top = 0.0625!
        Me.ShapeGroup.Width = 0.9375!
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Height = 0.0!
        Me.ReportHeader1.Name = "ReportHeader1"
        Me.ReportHeader1.Visible = False
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.lblRiepilogoTotale, Me.lblRiepilogoNumero, Me.lblRiepilogoIntestazione, Me.txtRiepilogoNumero, Me.txtRiepilogoTotale, Me.shapeRiepilogo, Me.lineRiepilogo})
        Me.ReportFooter1.Height = 0.84375!
        Me.ReportFooter1.Name = "ReportFooter1"
        Me.ReportFooter1.NewPage = DataDynamics.ActiveReports.NewPage.Before
        '
        'lblRiepilogoTotale
        '
        Me.lblRiepilogoTotale.Border.BottomColor = System.Drawing.Color.Black
        Me.lblRiepilogoTotale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiepilogoTotale.Border.LeftColor = System.Drawing.Color.Black
        Me.lblRiepilogoTotale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiepilogoTotale.Border.RightColor = System.Drawing.Color.Black
        Me.lblRiepilogoTotale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiepilogoTotale.Border.TopColor = System.Drawing.Color.Black
        Me.lblRiepilogoTotale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiepilogoTotale.Height = 0.1875!
        Me.lblRiepilogoTotale.HyperLink = Nothing
        Me.lblRiepilogoTotale.Left = 0.25!
        Me.lblRiepilogoTotale.Name = "lblRiepilogoTotale"
        Me.lblRiepilogoTotale.Style = "ddo-char-set: 0; font-weight: bold; font-size: 9.75pt; "
        Me.lblRiepilogoTotale.Text = "Totale"
        Me.lblRiepilogoTotale.Top = 0.5625!
        Me.lblRiepilogoTotale.Width = 1.5625!
        '
        'lblRiepilogoNumero
        '
        Me.lblRiepilogoNumero.Border.BottomColor = System.Drawing.Color.Black
        Me.lblRiepilogoNumero.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiepilogoNumero.Border.LeftColor = System.Drawing.Color.Black
        Me.lblRiepilogoNumero.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiepilogoNumero.Border.RightColor = System.Drawing.Color.Black
        Me.lblRiepilogoNumero.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiepilogoNumero.Border.TopColor = System.Drawing.Color.Black
        Me.lblRiepilogoNumero.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiepilogoNumero.Height = 0.1875!
        Me.lblRiepilogoNumero.HyperLink = Nothing
        Me.lblRiepilogoNumero.Left = 0.25!
        Me.lblRiepilogoNumero.Name = "lblRiepilogoNumero"
        Me.lblRiepilogoNumero.Style = "ddo-char-set: 0; font-weight: bold; font-size: 9.75pt; "
        Me.lblRiepilogoNumero.Text = "Numero"
        Me.lblRiepilogoNumero.Top = 0.3125!
        Me.lblRiepilogoNumero.Width = 1.5625!
        '
        'lblRiepilogoIntestazione
        '
        Me.lblRiepilogoIntestazione.Border.BottomColor = System.Drawing.Color.Black
        Me.lblRiepilogoIntestazione.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiepilogoIntestazione.Border.LeftColor = System.Drawing.Color.Black
        Me.lblRiepilogoIntestazione.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiepilogoIntestazione.Border.RightColor = System.Drawing.Color.Black
        Me.lblRiepilogoIntestazione.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiepilogoIntestazione.Border.TopColor = System.Drawing.Color.Black
        Me.lblRiepilogoIntestazione.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiepilogoIntestazione.Height = 0.1875!
        Me.lblRiepilogoIntestazione.HyperLink = Nothing
        Me.lblRiepilogoIntestazione.Left = 0.25!
        Me.lblRiepilogoIntestazione.Name = "lblRiepilogoIntestazione"
        Me.lblRiepilogoIntestazione.Style = "ddo-char-set: 0; text-align: center; font-weight: bold; font-size: 9.75pt; "
        Me.lblRiepilogoIntestazione.Text = "Riepilogo"
        Me.lblRiepilogoIntestazione.Top = 0.0625!
        Me.lblRiepilogoIntestazione.Width = 2.9375!
        '
        'txtRiepilogoNumero
        '
        Me.txtRiepilogoNumero.Border.BottomColor = System.Drawing.Color.Black
        Me.txtRiepilogoNumero.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRiepilogoNumero.Border.LeftColor = System.Drawing.Color.Black
        Me.txtRiepilogoNumero.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRiepilogoNumero.Border.RightColor = System.Drawing.Color.Black
        Me.txtRiepilogoNumero.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRiepilogoNumero.Border.TopColor = System.Drawing.Color.Black
        Me.txtRiepilogoNumero.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRiepilogoNumero.Height = 0.1875!
        Me.txtRiepilogoNumero.Left = 1.875!
        Me.txtRiepilogoNumero.Name = "txtRiepilogoNumero"
        Me.txtRiepilogoNumero.Style = "text-align: right; "
        Me.txtRiepilogoNumero.SummaryFunc = DataDynamics.ActiveReports.SummaryFunc.Count
        Me.txtRiepilogoNumero.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.[All]
        Me.txtRiepilogoNumero.SummaryType = DataDynamics.ActiveReports.SummaryType.GrandTotal
        Me.txtRiepilogoNumero.Text = "Numero"
        Me.txtRiepilogoNumero.Top = 0.3125!
        Me.txtRiepilogoNumero.Width = 1.3125!
        '
        'txtRiepilogoTotale
        '
        Me.txtRiepilogoTotale.Border.BottomColor = System.Drawing.Color.Black
        Me.txtRiepilogoTotale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRiepilogoTotale.Border.LeftColor = System.Drawing.Color.Black
        Me.txtRiepilogoTotale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRiepilogoTotale.Border.RightColor = System.Drawing.Color.Black
        Me.txtRiepilogoTotale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRiepilogoTotale.Border.TopColor = System.Drawing.Color.Black
        Me.txtRiepilogoTotale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRiepilogoTotale.Height = 0.1875!
        Me.txtRiepilogoTotale.Left = 1.875!
        Me.txtRiepilogoTotale.Name = "txtRiepilogoTotale"
        Me.txtRiepilogoTotale.Style = "text-align: right; "
        Me.txtRiepilogoTotale.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.[All]
        Me.txtRiepilogoTotale.SummaryType = DataDynamics.ActiveReports.SummaryType.GrandTotal
        Me.txtRiepilogoTotale.Text = "Totale"
        Me.txtRiepilogoTotale.Top = 0.5625!
        Me.txtRiepilogoTotale.Width = 1.3125!
        '
        'shapeRiepilogo
        '
        Me.shapeRiepilogo.Border.BottomColor = System.Drawing.Color.Black
        Me.shapeRiepilogo.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapeRiepilogo.Border.LeftColor = System.Drawing.Color.Black
        Me.shapeRiepilogo.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapeRiepilogo.Border.RightColor = System.Drawing.Color.Black
        Me.shapeRiepilogo.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapeRiepilogo.Border.TopColor = System.Drawing.Color.Black
        Me.shapeRiepilogo.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapeRiepilogo.Height = 0.8125!
        Me.shapeRiepilogo.Left = 0.125!
        Me.shapeRiepilogo.Name = "shapeRiepilogo"
        Me.shapeRiepilogo.RoundingRadius = 35.0!
        Me.shapeRiepilogo.Style = DataDynamics.ActiveReports.ShapeType.RoundRect
        Me.shapeRiepilogo.Top = 0.0!
        Me.shapeRiepilogo.Width = 3.1875!
        '
        'lineRiepilogo
        '
        Me.lineRiepilogo.Border.BottomColor = System.Drawing.Color.Black
        Me.lineRiepilogo.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lineRiepilogo.Border.LeftColor = System.Drawing.Color.Black
        Me.lineRiepilogo.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lineRiepilogo.Border.RightColor = System.Drawing.Color.Black
        Me.lineRiepilogo.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lineRiepilogo.Border.TopColor = System.Drawing.Color.Black
        Me.lineRiepilogo.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lineRiepilogo.Height = 0.001249999!
        Me.lineRiepilogo.Left = 0.125!
        Me.lineRiepilogo.LineWeight = 1.0!
        Me.lineRiepilogo.Name = "lineRiepilogo"
        Me.lineRiepilogo.Top = 0.28!
        Me.lineRiepilogo.Width = 3.175!
        Me.lineRiepilogo.X1 = 0.125!
        Me.lineRiepilogo.X2 = 3.3!
        Me.lineRiepilogo.Y1 = 0.28125!
        Me.lineRiepilogo.Y2 = 0.28!
        '
        'Pagamenti_New
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.69!
        Me.PageSettings.PaperWidth = 8.27!
        Me.PrintWidth = 6.958333!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; fon" & _
                    "t-size: 10pt; color: Black; ", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
        CType(Me.txtFatturaData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFatturaNumero, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFatturaTotale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtScadenzaData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtScadenzaImporto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCliente, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRaggruppamento, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblFatturaNumero, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblFatturaData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblFatturaTotale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblScadenzaData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblScadenzaImporto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCliente, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtScadenzaImportoTotale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRaggruppamentoTotale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRiepilogoTotale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRiepilogoNumero, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRiepilogoIntestazione, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRiepilogoNumero, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRiepilogoTotale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents GroupHeader1 As DataDynamics.ActiveReports.GroupHeader
    Friend WithEvents GroupFooter1 As DataDynamics.ActiveReports.GroupFooter
    Friend WithEvents lblRaggruppamento As DataDynamics.ActiveReports.Label
    Friend WithEvents ShapeDettaglio As DataDynamics.ActiveReports.Shape
    Friend WithEvents txtFatturaData As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtFatturaNumero As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblFatturaNumero As DataDynamics.ActiveReports.Label
    Friend WithEvents lblFatturaData As DataDynamics.ActiveReports.Label
    Friend WithEvents lblFatturaTotale As DataDynamics.ActiveReports.Label
    Friend WithEvents txtFatturaTotale As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtScadenzaData As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblScadenzaData As DataDynamics.ActiveReports.Label
    Friend WithEvents lblScadenzaImporto As DataDynamics.ActiveReports.Label
    Friend WithEvents txtCliente As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblCliente As DataDynamics.ActiveReports.Label
    Friend WithEvents ReportHeader1 As DataDynamics.ActiveReports.ReportHeader
    Friend WithEvents ReportFooter1 As DataDynamics.ActiveReports.ReportFooter
    Friend WithEvents lblRiepilogoTotale As DataDynamics.ActiveReports.Label
    Friend WithEvents lblRiepilogoNumero As DataDynamics.ActiveReports.Label
    Friend WithEvents lblRiepilogoIntestazione As DataDynamics.ActiveReports.Label
    Friend WithEvents txtRiepilogoNumero As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtRiepilogoTotale As DataDynamics.ActiveReports.TextBox
    Friend WithEvents shapeRiepilogo As DataDynamics.ActiveReports.Shape
    Friend WithEvents lineRiepilogo As DataDynamics.ActiveReports.Line
    Friend WithEvents txtScadenzaImporto As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblRaggruppamentoTotale As DataDynamics.ActiveReports.Label
    Friend WithEvents txtScadenzaImportoTotale As DataDynamics.ActiveReports.TextBox
    Friend WithEvents ShapeGroup As DataDynamics.ActiveReports.Shape
#End Region

End Class
