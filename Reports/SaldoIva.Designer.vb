<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SaldoIva
    Inherits DataDynamics.ActiveReports.ActiveReport3

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Active Reports Designer
    Private WithEvents PageHeader1 As DataDynamics.ActiveReports.PageHeader
    Private WithEvents Detail1 As DataDynamics.ActiveReports.Detail
    Private WithEvents PageFooter1 As DataDynamics.ActiveReports.PageFooter

    ' NOTE: The following procedure is required by the Active Reports Designer
    ' It can be modified using the Active Reports Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SaldoIva))
		Me.PageHeader1 = New DataDynamics.ActiveReports.PageHeader
		Me.Detail1 = New DataDynamics.ActiveReports.Detail
		Me.ShapeDettaglio = New DataDynamics.ActiveReports.Shape
		Me.lblImponibile = New DataDynamics.ActiveReports.TextBox
		Me.txtImponibileClienti = New DataDynamics.ActiveReports.TextBox
		Me.lblIva = New DataDynamics.ActiveReports.TextBox
		Me.txtIvaClienti = New DataDynamics.ActiveReports.TextBox
		Me.lblImponibileIva = New DataDynamics.ActiveReports.TextBox
		Me.txtImponibileIvaClienti = New DataDynamics.ActiveReports.TextBox
		Me.lineImponibileIva = New DataDynamics.ActiveReports.Line
		Me.lblRitenuta = New DataDynamics.ActiveReports.TextBox
		Me.txtRitenutaClienti = New DataDynamics.ActiveReports.TextBox
		Me.lineTotale = New DataDynamics.ActiveReports.Line
		Me.lblIRES = New DataDynamics.ActiveReports.TextBox
		Me.txtIRESClienti = New DataDynamics.ActiveReports.TextBox
		Me.lblClienti = New DataDynamics.ActiveReports.TextBox
		Me.lineClienti = New DataDynamics.ActiveReports.Line
		Me.lineFornitori = New DataDynamics.ActiveReports.Line
		Me.txtImponibileFornitori = New DataDynamics.ActiveReports.TextBox
		Me.txtIvaFornitori = New DataDynamics.ActiveReports.TextBox
		Me.txtImponibileIvaFornitori = New DataDynamics.ActiveReports.TextBox
		Me.txtRitenutaFornitori = New DataDynamics.ActiveReports.TextBox
		Me.txtIRESFornitori = New DataDynamics.ActiveReports.TextBox
		Me.txtImponibileSaldo = New DataDynamics.ActiveReports.TextBox
		Me.txtIvaSaldo = New DataDynamics.ActiveReports.TextBox
		Me.txtImponibileIvaSaldo = New DataDynamics.ActiveReports.TextBox
		Me.txtRitenutaSaldo = New DataDynamics.ActiveReports.TextBox
		Me.txtIRESSaldo = New DataDynamics.ActiveReports.TextBox
		Me.lineSaldo = New DataDynamics.ActiveReports.Line
		Me.lblFornitori = New DataDynamics.ActiveReports.TextBox
		Me.lblSaldo = New DataDynamics.ActiveReports.TextBox
		Me.PageFooter1 = New DataDynamics.ActiveReports.PageFooter
		CType(Me.lblImponibile, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtImponibileClienti, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblIva, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtIvaClienti, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblImponibileIva, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtImponibileIvaClienti, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblRitenuta, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtRitenutaClienti, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblIRES, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtIRESClienti, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblClienti, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtImponibileFornitori, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtIvaFornitori, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtImponibileIvaFornitori, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtRitenutaFornitori, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtIRESFornitori, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtImponibileSaldo, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtIvaSaldo, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtImponibileIvaSaldo, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtRitenutaSaldo, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtIRESSaldo, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblFornitori, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblSaldo, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'PageHeader1
		'
		Me.PageHeader1.Height = 0.0!
		Me.PageHeader1.Name = "PageHeader1"
		Me.PageHeader1.Visible = false
		'
		'Detail1
		'
		Me.Detail1.ColumnSpacing = 0!
		Me.Detail1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.ShapeDettaglio, Me.lblImponibile, Me.txtImponibileClienti, Me.lblIva, Me.txtIvaClienti, Me.lblImponibileIva, Me.txtImponibileIvaClienti, Me.lineImponibileIva, Me.lblRitenuta, Me.txtRitenutaClienti, Me.lineTotale, Me.lblIRES, Me.txtIRESClienti, Me.lblClienti, Me.lineClienti, Me.lineFornitori, Me.txtImponibileFornitori, Me.txtIvaFornitori, Me.txtImponibileIvaFornitori, Me.txtRitenutaFornitori, Me.txtIRESFornitori, Me.txtImponibileSaldo, Me.txtIvaSaldo, Me.txtImponibileIvaSaldo, Me.txtRitenutaSaldo, Me.txtIRESSaldo, Me.lineSaldo, Me.lblFornitori, Me.lblSaldo})
		Me.Detail1.Height = 2.9375!
		Me.Detail1.KeepTogether = true
		Me.Detail1.Name = "Detail1"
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
		Me.ShapeDettaglio.Height = 1.375!
		Me.ShapeDettaglio.Left = 0!
		Me.ShapeDettaglio.LineColor = System.Drawing.Color.Gray
		Me.ShapeDettaglio.Name = "ShapeDettaglio"
		Me.ShapeDettaglio.RoundingRadius = 35!
		Me.ShapeDettaglio.Style = DataDynamics.ActiveReports.ShapeType.RoundRect
		Me.ShapeDettaglio.Top = 0.3125!
		Me.ShapeDettaglio.Width = 5.875!
		'
		'lblImponibile
		'
		Me.lblImponibile.Border.BottomColor = System.Drawing.Color.Black
		Me.lblImponibile.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblImponibile.Border.LeftColor = System.Drawing.Color.Black
		Me.lblImponibile.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblImponibile.Border.RightColor = System.Drawing.Color.Black
		Me.lblImponibile.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblImponibile.Border.TopColor = System.Drawing.Color.Black
		Me.lblImponibile.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblImponibile.Height = 0.125!
		Me.lblImponibile.HyperLink = Nothing
		Me.lblImponibile.Left = 0!
		Me.lblImponibile.Name = "lblImponibile"
		Me.lblImponibile.Style = "ddo-char-set: 0; font-size: 11.25pt; "
		Me.lblImponibile.Text = "Imponibile"
		Me.lblImponibile.Top = 0.375!
		Me.lblImponibile.Width = 2.8125!
		'
		'txtImponibileClienti
		'
		Me.txtImponibileClienti.Border.BottomColor = System.Drawing.Color.Black
		Me.txtImponibileClienti.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileClienti.Border.LeftColor = System.Drawing.Color.Black
		Me.txtImponibileClienti.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileClienti.Border.RightColor = System.Drawing.Color.Black
		Me.txtImponibileClienti.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileClienti.Border.TopColor = System.Drawing.Color.Black
		Me.txtImponibileClienti.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileClienti.Height = 0.125!
		Me.txtImponibileClienti.Left = 1.625!
		Me.txtImponibileClienti.Name = "txtImponibileClienti"
		Me.txtImponibileClienti.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
		Me.txtImponibileClienti.Text = Nothing
		Me.txtImponibileClienti.Top = 0.375!
		Me.txtImponibileClienti.Width = 2!
		'
		'lblIva
		'
		Me.lblIva.Border.BottomColor = System.Drawing.Color.Black
		Me.lblIva.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblIva.Border.LeftColor = System.Drawing.Color.Black
		Me.lblIva.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblIva.Border.RightColor = System.Drawing.Color.Black
		Me.lblIva.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblIva.Border.TopColor = System.Drawing.Color.Black
		Me.lblIva.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblIva.Height = 0.125!
		Me.lblIva.HyperLink = Nothing
		Me.lblIva.Left = 0!
		Me.lblIva.Name = "lblIva"
		Me.lblIva.Style = "ddo-char-set: 0; font-size: 11.25pt; "
		Me.lblIva.Text = "Iva"
		Me.lblIva.Top = 0.625!
		Me.lblIva.Width = 2.8125!
		'
		'txtIvaClienti
		'
		Me.txtIvaClienti.Border.BottomColor = System.Drawing.Color.Black
		Me.txtIvaClienti.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIvaClienti.Border.LeftColor = System.Drawing.Color.Black
		Me.txtIvaClienti.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIvaClienti.Border.RightColor = System.Drawing.Color.Black
		Me.txtIvaClienti.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIvaClienti.Border.TopColor = System.Drawing.Color.Black
		Me.txtIvaClienti.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIvaClienti.Height = 0.125!
		Me.txtIvaClienti.Left = 1.625!
		Me.txtIvaClienti.Name = "txtIvaClienti"
		Me.txtIvaClienti.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
		Me.txtIvaClienti.Text = Nothing
		Me.txtIvaClienti.Top = 0.625!
		Me.txtIvaClienti.Width = 2!
		'
		'lblImponibileIva
		'
		Me.lblImponibileIva.Border.BottomColor = System.Drawing.Color.Black
		Me.lblImponibileIva.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblImponibileIva.Border.LeftColor = System.Drawing.Color.Black
		Me.lblImponibileIva.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblImponibileIva.Border.RightColor = System.Drawing.Color.Black
		Me.lblImponibileIva.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblImponibileIva.Border.TopColor = System.Drawing.Color.Black
		Me.lblImponibileIva.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblImponibileIva.Height = 0.125!
		Me.lblImponibileIva.HyperLink = Nothing
		Me.lblImponibileIva.Left = 0!
		Me.lblImponibileIva.Name = "lblImponibileIva"
		Me.lblImponibileIva.Style = "ddo-char-set: 0; font-size: 11.25pt; "
		Me.lblImponibileIva.Text = "Imponibile+IVA"
		Me.lblImponibileIva.Top = 0.9375!
		Me.lblImponibileIva.Width = 2.8125!
		'
		'txtImponibileIvaClienti
		'
		Me.txtImponibileIvaClienti.Border.BottomColor = System.Drawing.Color.Black
		Me.txtImponibileIvaClienti.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileIvaClienti.Border.LeftColor = System.Drawing.Color.Black
		Me.txtImponibileIvaClienti.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileIvaClienti.Border.RightColor = System.Drawing.Color.Black
		Me.txtImponibileIvaClienti.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileIvaClienti.Border.TopColor = System.Drawing.Color.Black
		Me.txtImponibileIvaClienti.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileIvaClienti.Height = 0.125!
		Me.txtImponibileIvaClienti.Left = 1.625!
		Me.txtImponibileIvaClienti.Name = "txtImponibileIvaClienti"
		Me.txtImponibileIvaClienti.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
		Me.txtImponibileIvaClienti.Text = Nothing
		Me.txtImponibileIvaClienti.Top = 0.9375!
		Me.txtImponibileIvaClienti.Width = 2!
		'
		'lineImponibileIva
		'
		Me.lineImponibileIva.Border.BottomColor = System.Drawing.Color.Black
		Me.lineImponibileIva.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineImponibileIva.Border.LeftColor = System.Drawing.Color.Black
		Me.lineImponibileIva.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineImponibileIva.Border.RightColor = System.Drawing.Color.Black
		Me.lineImponibileIva.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineImponibileIva.Border.TopColor = System.Drawing.Color.Black
		Me.lineImponibileIva.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineImponibileIva.Height = 0!
		Me.lineImponibileIva.Left = 0!
		Me.lineImponibileIva.LineColor = System.Drawing.Color.Gray
		Me.lineImponibileIva.LineWeight = 1!
		Me.lineImponibileIva.Name = "lineImponibileIva"
		Me.lineImponibileIva.Top = 0.875!
		Me.lineImponibileIva.Width = 4.0625!
		Me.lineImponibileIva.X1 = 0!
		Me.lineImponibileIva.X2 = 4.0625!
		Me.lineImponibileIva.Y1 = 0.875!
		Me.lineImponibileIva.Y2 = 0.875!
		'
		'lblRitenuta
		'
		Me.lblRitenuta.Border.BottomColor = System.Drawing.Color.Black
		Me.lblRitenuta.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblRitenuta.Border.LeftColor = System.Drawing.Color.Black
		Me.lblRitenuta.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblRitenuta.Border.RightColor = System.Drawing.Color.Black
		Me.lblRitenuta.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblRitenuta.Border.TopColor = System.Drawing.Color.Black
		Me.lblRitenuta.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblRitenuta.Height = 0.125!
		Me.lblRitenuta.HyperLink = Nothing
		Me.lblRitenuta.Left = 0!
		Me.lblRitenuta.Name = "lblRitenuta"
		Me.lblRitenuta.Style = "ddo-char-set: 0; font-size: 11.25pt; "
		Me.lblRitenuta.Text = "Ritenuta"
		Me.lblRitenuta.Top = 1.1875!
		Me.lblRitenuta.Width = 2.8125!
		'
		'txtRitenutaClienti
		'
		Me.txtRitenutaClienti.Border.BottomColor = System.Drawing.Color.Black
		Me.txtRitenutaClienti.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtRitenutaClienti.Border.LeftColor = System.Drawing.Color.Black
		Me.txtRitenutaClienti.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtRitenutaClienti.Border.RightColor = System.Drawing.Color.Black
		Me.txtRitenutaClienti.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtRitenutaClienti.Border.TopColor = System.Drawing.Color.Black
		Me.txtRitenutaClienti.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtRitenutaClienti.Height = 0.125!
		Me.txtRitenutaClienti.Left = 1.625!
		Me.txtRitenutaClienti.Name = "txtRitenutaClienti"
		Me.txtRitenutaClienti.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
		Me.txtRitenutaClienti.Text = Nothing
		Me.txtRitenutaClienti.Top = 1.1875!
		Me.txtRitenutaClienti.Width = 2!
		'
		'lineTotale
		'
		Me.lineTotale.Border.BottomColor = System.Drawing.Color.Black
		Me.lineTotale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineTotale.Border.LeftColor = System.Drawing.Color.Black
		Me.lineTotale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineTotale.Border.RightColor = System.Drawing.Color.Black
		Me.lineTotale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineTotale.Border.TopColor = System.Drawing.Color.Black
		Me.lineTotale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineTotale.Height = 0!
		Me.lineTotale.Left = 0!
		Me.lineTotale.LineColor = System.Drawing.Color.Gray
		Me.lineTotale.LineWeight = 1!
		Me.lineTotale.Name = "lineTotale"
		Me.lineTotale.Top = 1.375!
		Me.lineTotale.Width = 4.0625!
		Me.lineTotale.X1 = 0!
		Me.lineTotale.X2 = 4.0625!
		Me.lineTotale.Y1 = 1.375!
		Me.lineTotale.Y2 = 1.375!
		'
		'lblIRES
		'
		Me.lblIRES.Border.BottomColor = System.Drawing.Color.Black
		Me.lblIRES.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblIRES.Border.LeftColor = System.Drawing.Color.Black
		Me.lblIRES.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblIRES.Border.RightColor = System.Drawing.Color.Black
		Me.lblIRES.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblIRES.Border.TopColor = System.Drawing.Color.Black
		Me.lblIRES.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblIRES.Height = 0.125!
		Me.lblIRES.HyperLink = Nothing
		Me.lblIRES.Left = 0!
		Me.lblIRES.Name = "lblIRES"
		Me.lblIRES.Style = "ddo-char-set: 0; font-weight: normal; font-size: 11.25pt; "
		Me.lblIRES.Text = "Totale"
		Me.lblIRES.Top = 1.4375!
		Me.lblIRES.Width = 2.8125!
		'
		'txtIRESClienti
		'
		Me.txtIRESClienti.Border.BottomColor = System.Drawing.Color.Black
		Me.txtIRESClienti.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIRESClienti.Border.LeftColor = System.Drawing.Color.Black
		Me.txtIRESClienti.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIRESClienti.Border.RightColor = System.Drawing.Color.Black
		Me.txtIRESClienti.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIRESClienti.Border.TopColor = System.Drawing.Color.Black
		Me.txtIRESClienti.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIRESClienti.Height = 0.125!
		Me.txtIRESClienti.Left = 1.625!
		Me.txtIRESClienti.Name = "txtIRESClienti"
		Me.txtIRESClienti.Style = "ddo-char-set: 0; text-align: right; font-weight: normal; font-size: 11.25pt; "
		Me.txtIRESClienti.Text = Nothing
		Me.txtIRESClienti.Top = 1.4375!
		Me.txtIRESClienti.Width = 2!
		'
		'lblClienti
		'
		Me.lblClienti.Border.BottomColor = System.Drawing.Color.Black
		Me.lblClienti.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblClienti.Border.LeftColor = System.Drawing.Color.Black
		Me.lblClienti.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblClienti.Border.RightColor = System.Drawing.Color.Black
		Me.lblClienti.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblClienti.Border.TopColor = System.Drawing.Color.Black
		Me.lblClienti.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblClienti.Height = 0.125!
		Me.lblClienti.HyperLink = Nothing
		Me.lblClienti.Left = 1.489583!
		Me.lblClienti.Name = "lblClienti"
		Me.lblClienti.Style = "ddo-char-set: 0; text-align: center; font-weight: bold; font-size: 11.25pt; "
		Me.lblClienti.Text = "Clienti"
		Me.lblClienti.Top = 0.0625!
		Me.lblClienti.Width = 1.5!
		'
		'lineClienti
		'
		Me.lineClienti.Border.BottomColor = System.Drawing.Color.Black
		Me.lineClienti.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineClienti.Border.LeftColor = System.Drawing.Color.Black
		Me.lineClienti.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineClienti.Border.RightColor = System.Drawing.Color.Black
		Me.lineClienti.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineClienti.Border.TopColor = System.Drawing.Color.Black
		Me.lineClienti.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineClienti.Height = 1.375!
		Me.lineClienti.Left = 4!
		Me.lineClienti.LineColor = System.Drawing.Color.Gray
		Me.lineClienti.LineWeight = 1!
		Me.lineClienti.Name = "lineClienti"
		Me.lineClienti.Top = 0.3125!
		Me.lineClienti.Width = 0!
		Me.lineClienti.X1 = 4!
		Me.lineClienti.X2 = 4!
		Me.lineClienti.Y1 = 0.3125!
		Me.lineClienti.Y2 = 1.6875!
		'
		'lineFornitori
		'
		Me.lineFornitori.Border.BottomColor = System.Drawing.Color.Black
		Me.lineFornitori.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineFornitori.Border.LeftColor = System.Drawing.Color.Black
		Me.lineFornitori.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineFornitori.Border.RightColor = System.Drawing.Color.Black
		Me.lineFornitori.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineFornitori.Border.TopColor = System.Drawing.Color.Black
		Me.lineFornitori.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineFornitori.Height = 1.375!
		Me.lineFornitori.Left = 5!
		Me.lineFornitori.LineColor = System.Drawing.Color.Gray
		Me.lineFornitori.LineWeight = 1!
		Me.lineFornitori.Name = "lineFornitori"
		Me.lineFornitori.Top = 0.3125!
		Me.lineFornitori.Width = 0!
		Me.lineFornitori.X1 = 5!
		Me.lineFornitori.X2 = 5!
		Me.lineFornitori.Y1 = 0.3125!
		Me.lineFornitori.Y2 = 1.6875!
		'
		'txtImponibileFornitori
		'
		Me.txtImponibileFornitori.Border.BottomColor = System.Drawing.Color.Black
		Me.txtImponibileFornitori.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileFornitori.Border.LeftColor = System.Drawing.Color.Black
		Me.txtImponibileFornitori.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileFornitori.Border.RightColor = System.Drawing.Color.Black
		Me.txtImponibileFornitori.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileFornitori.Border.TopColor = System.Drawing.Color.Black
		Me.txtImponibileFornitori.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileFornitori.Height = 0.125!
		Me.txtImponibileFornitori.Left = 2.572917!
		Me.txtImponibileFornitori.Name = "txtImponibileFornitori"
		Me.txtImponibileFornitori.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
		Me.txtImponibileFornitori.Text = Nothing
		Me.txtImponibileFornitori.Top = 0.375!
		Me.txtImponibileFornitori.Width = 2!
		'
		'txtIvaFornitori
		'
		Me.txtIvaFornitori.Border.BottomColor = System.Drawing.Color.Black
		Me.txtIvaFornitori.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIvaFornitori.Border.LeftColor = System.Drawing.Color.Black
		Me.txtIvaFornitori.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIvaFornitori.Border.RightColor = System.Drawing.Color.Black
		Me.txtIvaFornitori.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIvaFornitori.Border.TopColor = System.Drawing.Color.Black
		Me.txtIvaFornitori.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIvaFornitori.Height = 0.125!
		Me.txtIvaFornitori.Left = 2.572917!
		Me.txtIvaFornitori.Name = "txtIvaFornitori"
		Me.txtIvaFornitori.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
		Me.txtIvaFornitori.Text = Nothing
		Me.txtIvaFornitori.Top = 0.625!
		Me.txtIvaFornitori.Width = 2!
		'
		'txtImponibileIvaFornitori
		'
		Me.txtImponibileIvaFornitori.Border.BottomColor = System.Drawing.Color.Black
		Me.txtImponibileIvaFornitori.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileIvaFornitori.Border.LeftColor = System.Drawing.Color.Black
		Me.txtImponibileIvaFornitori.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileIvaFornitori.Border.RightColor = System.Drawing.Color.Black
		Me.txtImponibileIvaFornitori.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileIvaFornitori.Border.TopColor = System.Drawing.Color.Black
		Me.txtImponibileIvaFornitori.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileIvaFornitori.Height = 0.125!
		Me.txtImponibileIvaFornitori.Left = 2.572917!
		Me.txtImponibileIvaFornitori.Name = "txtImponibileIvaFornitori"
		Me.txtImponibileIvaFornitori.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
		Me.txtImponibileIvaFornitori.Text = Nothing
		Me.txtImponibileIvaFornitori.Top = 1!
		Me.txtImponibileIvaFornitori.Width = 2!
		'
		'txtRitenutaFornitori
		'
		Me.txtRitenutaFornitori.Border.BottomColor = System.Drawing.Color.Black
		Me.txtRitenutaFornitori.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtRitenutaFornitori.Border.LeftColor = System.Drawing.Color.Black
		Me.txtRitenutaFornitori.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtRitenutaFornitori.Border.RightColor = System.Drawing.Color.Black
		Me.txtRitenutaFornitori.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtRitenutaFornitori.Border.TopColor = System.Drawing.Color.Black
		Me.txtRitenutaFornitori.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtRitenutaFornitori.Height = 0.125!
		Me.txtRitenutaFornitori.Left = 2.572917!
		Me.txtRitenutaFornitori.Name = "txtRitenutaFornitori"
		Me.txtRitenutaFornitori.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
		Me.txtRitenutaFornitori.Text = Nothing
		Me.txtRitenutaFornitori.Top = 1.25!
		Me.txtRitenutaFornitori.Width = 2!
		'
		'txtIRESFornitori
		'
		Me.txtIRESFornitori.Border.BottomColor = System.Drawing.Color.Black
		Me.txtIRESFornitori.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIRESFornitori.Border.LeftColor = System.Drawing.Color.Black
		Me.txtIRESFornitori.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIRESFornitori.Border.RightColor = System.Drawing.Color.Black
		Me.txtIRESFornitori.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIRESFornitori.Border.TopColor = System.Drawing.Color.Black
		Me.txtIRESFornitori.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIRESFornitori.Height = 0.125!
		Me.txtIRESFornitori.Left = 2.572917!
		Me.txtIRESFornitori.Name = "txtIRESFornitori"
		Me.txtIRESFornitori.Style = "ddo-char-set: 0; text-align: right; font-weight: normal; font-size: 11.25pt; "
		Me.txtIRESFornitori.Text = Nothing
		Me.txtIRESFornitori.Top = 1.5!
		Me.txtIRESFornitori.Width = 2!
		'
		'txtImponibileSaldo
		'
		Me.txtImponibileSaldo.Border.BottomColor = System.Drawing.Color.Black
		Me.txtImponibileSaldo.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileSaldo.Border.LeftColor = System.Drawing.Color.Black
		Me.txtImponibileSaldo.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileSaldo.Border.RightColor = System.Drawing.Color.Black
		Me.txtImponibileSaldo.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileSaldo.Border.TopColor = System.Drawing.Color.Black
		Me.txtImponibileSaldo.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileSaldo.Height = 0.125!
		Me.txtImponibileSaldo.Left = 3.75!
		Me.txtImponibileSaldo.Name = "txtImponibileSaldo"
		Me.txtImponibileSaldo.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
		Me.txtImponibileSaldo.Text = Nothing
		Me.txtImponibileSaldo.Top = 0.375!
		Me.txtImponibileSaldo.Width = 2!
		'
		'txtIvaSaldo
		'
		Me.txtIvaSaldo.Border.BottomColor = System.Drawing.Color.Black
		Me.txtIvaSaldo.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIvaSaldo.Border.LeftColor = System.Drawing.Color.Black
		Me.txtIvaSaldo.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIvaSaldo.Border.RightColor = System.Drawing.Color.Black
		Me.txtIvaSaldo.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIvaSaldo.Border.TopColor = System.Drawing.Color.Black
		Me.txtIvaSaldo.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIvaSaldo.Height = 0.125!
		Me.txtIvaSaldo.Left = 3.75!
		Me.txtIvaSaldo.Name = "txtIvaSaldo"
		Me.txtIvaSaldo.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
		Me.txtIvaSaldo.Text = Nothing
		Me.txtIvaSaldo.Top = 0.625!
		Me.txtIvaSaldo.Width = 2!
		'
		'txtImponibileIvaSaldo
		'
		Me.txtImponibileIvaSaldo.Border.BottomColor = System.Drawing.Color.Black
		Me.txtImponibileIvaSaldo.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileIvaSaldo.Border.LeftColor = System.Drawing.Color.Black
		Me.txtImponibileIvaSaldo.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileIvaSaldo.Border.RightColor = System.Drawing.Color.Black
		Me.txtImponibileIvaSaldo.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileIvaSaldo.Border.TopColor = System.Drawing.Color.Black
		Me.txtImponibileIvaSaldo.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtImponibileIvaSaldo.Height = 0.125!
		Me.txtImponibileIvaSaldo.Left = 3.75!
		Me.txtImponibileIvaSaldo.Name = "txtImponibileIvaSaldo"
		Me.txtImponibileIvaSaldo.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
		Me.txtImponibileIvaSaldo.Text = Nothing
		Me.txtImponibileIvaSaldo.Top = 1!
		Me.txtImponibileIvaSaldo.Width = 2!
		'
		'txtRitenutaSaldo
		'
		Me.txtRitenutaSaldo.Border.BottomColor = System.Drawing.Color.Black
		Me.txtRitenutaSaldo.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtRitenutaSaldo.Border.LeftColor = System.Drawing.Color.Black
		Me.txtRitenutaSaldo.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtRitenutaSaldo.Border.RightColor = System.Drawing.Color.Black
		Me.txtRitenutaSaldo.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtRitenutaSaldo.Border.TopColor = System.Drawing.Color.Black
		Me.txtRitenutaSaldo.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtRitenutaSaldo.Height = 0.125!
		Me.txtRitenutaSaldo.Left = 3.75!
		Me.txtRitenutaSaldo.Name = "txtRitenutaSaldo"
		Me.txtRitenutaSaldo.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
		Me.txtRitenutaSaldo.Text = Nothing
		Me.txtRitenutaSaldo.Top = 1.25!
		Me.txtRitenutaSaldo.Width = 2!
		'
		'txtIRESSaldo
		'
		Me.txtIRESSaldo.Border.BottomColor = System.Drawing.Color.Black
		Me.txtIRESSaldo.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIRESSaldo.Border.LeftColor = System.Drawing.Color.Black
		Me.txtIRESSaldo.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIRESSaldo.Border.RightColor = System.Drawing.Color.Black
		Me.txtIRESSaldo.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIRESSaldo.Border.TopColor = System.Drawing.Color.Black
		Me.txtIRESSaldo.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.txtIRESSaldo.Height = 0.125!
		Me.txtIRESSaldo.Left = 3.75!
		Me.txtIRESSaldo.Name = "txtIRESSaldo"
		Me.txtIRESSaldo.Style = "ddo-char-set: 0; text-align: right; font-weight: normal; font-size: 11.25pt; "
		Me.txtIRESSaldo.Text = Nothing
		Me.txtIRESSaldo.Top = 1.5!
		Me.txtIRESSaldo.Width = 2!
		'
		'lineSaldo
		'
		Me.lineSaldo.Border.BottomColor = System.Drawing.Color.Black
		Me.lineSaldo.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineSaldo.Border.LeftColor = System.Drawing.Color.Black
		Me.lineSaldo.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineSaldo.Border.RightColor = System.Drawing.Color.Black
		Me.lineSaldo.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineSaldo.Border.TopColor = System.Drawing.Color.Black
		Me.lineSaldo.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lineSaldo.Height = 1.375!
		Me.lineSaldo.Left = 5.4375!
		Me.lineSaldo.LineColor = System.Drawing.Color.Gray
		Me.lineSaldo.LineWeight = 1!
		Me.lineSaldo.Name = "lineSaldo"
		Me.lineSaldo.Top = 0.3125!
		Me.lineSaldo.Width = 0!
		Me.lineSaldo.X1 = 5.4375!
		Me.lineSaldo.X2 = 5.4375!
		Me.lineSaldo.Y1 = 0.3125!
		Me.lineSaldo.Y2 = 1.6875!
		'
		'lblFornitori
		'
		Me.lblFornitori.Border.BottomColor = System.Drawing.Color.Black
		Me.lblFornitori.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblFornitori.Border.LeftColor = System.Drawing.Color.Black
		Me.lblFornitori.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblFornitori.Border.RightColor = System.Drawing.Color.Black
		Me.lblFornitori.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblFornitori.Border.TopColor = System.Drawing.Color.Black
		Me.lblFornitori.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblFornitori.Height = 0.125!
		Me.lblFornitori.HyperLink = Nothing
		Me.lblFornitori.Left = 3!
		Me.lblFornitori.Name = "lblFornitori"
		Me.lblFornitori.Style = "ddo-char-set: 0; text-align: center; font-weight: bold; font-size: 11.25pt; "
		Me.lblFornitori.Text = "Fornitori"
		Me.lblFornitori.Top = 0.0625!
		Me.lblFornitori.Width = 1.5!
		'
		'lblSaldo
		'
		Me.lblSaldo.Border.BottomColor = System.Drawing.Color.Black
		Me.lblSaldo.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblSaldo.Border.LeftColor = System.Drawing.Color.Black
		Me.lblSaldo.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblSaldo.Border.RightColor = System.Drawing.Color.Black
		Me.lblSaldo.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblSaldo.Border.TopColor = System.Drawing.Color.Black
		Me.lblSaldo.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
		Me.lblSaldo.Height = 0.125!
		Me.lblSaldo.HyperLink = Nothing
		Me.lblSaldo.Left = 4.375!
		Me.lblSaldo.Name = "lblSaldo"
		Me.lblSaldo.Style = "ddo-char-set: 0; text-align: center; font-weight: bold; font-size: 11.25pt; "
		Me.lblSaldo.Text = "Saldo"
		Me.lblSaldo.Top = 0.0625!
		Me.lblSaldo.Width = 1.5!
		'
		'PageFooter1
		'
		Me.PageFooter1.Height = 0.0!
		Me.PageFooter1.Name = "PageFooter1"
		Me.PageFooter1.Visible = false
		'
		'SaldoIva
		'
		Me.MasterReport = false
		Me.PageSettings.PaperHeight = 11.69!
		Me.PageSettings.PaperWidth = 8.27!
		Me.PrintWidth = 5.947917!
		Me.Sections.Add(Me.PageHeader1)
		Me.Sections.Add(Me.Detail1)
		Me.Sections.Add(Me.PageFooter1)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; fo"& _
					"nt-size: 10pt; color: Black; ", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic; ", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
		CType(Me.lblImponibile, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtImponibileClienti, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblIva, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtIvaClienti, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblImponibileIva, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtImponibileIvaClienti, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblRitenuta, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtRitenutaClienti, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblIRES, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtIRESClienti, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblClienti, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtImponibileFornitori, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtIvaFornitori, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtImponibileIvaFornitori, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtRitenutaFornitori, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtIRESFornitori, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtImponibileSaldo, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtIvaSaldo, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtImponibileIvaSaldo, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtRitenutaSaldo, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtIRESSaldo, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblFornitori, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblSaldo, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub
	Friend WithEvents ShapeDettaglio As DataDynamics.ActiveReports.Shape
	Friend WithEvents lblImponibile As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtImponibileClienti As DataDynamics.ActiveReports.TextBox
	Friend WithEvents lblIva As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtIvaClienti As DataDynamics.ActiveReports.TextBox
	Friend WithEvents lblImponibileIva As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtImponibileIvaClienti As DataDynamics.ActiveReports.TextBox
	Friend WithEvents lineImponibileIva As DataDynamics.ActiveReports.Line
	Friend WithEvents lblRitenuta As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtRitenutaClienti As DataDynamics.ActiveReports.TextBox
	Friend WithEvents lineTotale As DataDynamics.ActiveReports.Line
	Friend WithEvents lblIRES As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtIRESClienti As DataDynamics.ActiveReports.TextBox
	Friend WithEvents lblClienti As DataDynamics.ActiveReports.TextBox
	Friend WithEvents lineClienti As DataDynamics.ActiveReports.Line
	Friend WithEvents lineFornitori As DataDynamics.ActiveReports.Line
	Friend WithEvents txtImponibileFornitori As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtIvaFornitori As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtImponibileIvaFornitori As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtRitenutaFornitori As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtIRESFornitori As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtImponibileSaldo As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtIvaSaldo As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtImponibileIvaSaldo As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtRitenutaSaldo As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtIRESSaldo As DataDynamics.ActiveReports.TextBox
	Friend WithEvents lineSaldo As DataDynamics.ActiveReports.Line
	Friend WithEvents lblFornitori As DataDynamics.ActiveReports.TextBox
	Friend WithEvents lblSaldo As DataDynamics.ActiveReports.TextBox
End Class
