<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Fatture_Totali
    Inherits DataDynamics.ActiveReports.ActiveReport3

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private WithEvents Detail1 As DataDynamics.ActiveReports.Detail

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Fatture_Totali))
        Me.Detail1 = New DataDynamics.ActiveReports.Detail()
        Me.txtImponibile = New DataDynamics.ActiveReports.TextBox()
        Me.txtIva = New DataDynamics.ActiveReports.TextBox()
        Me.txtAliquota = New DataDynamics.ActiveReports.TextBox()
        Me.txtRitenuta = New DataDynamics.ActiveReports.TextBox()
        Me.txtSigla = New DataDynamics.ActiveReports.TextBox()
        Me.txtIvaDicitura = New DataDynamics.ActiveReports.TextBox()
        Me.txtTotaleFattura = New DataDynamics.ActiveReports.TextBox()
        Me.lblImponibile_S = New DataDynamics.ActiveReports.TextBox()
        Me.lblImponibileIva_S = New DataDynamics.ActiveReports.TextBox()
        Me.lblIva_S = New DataDynamics.ActiveReports.TextBox()
        Me.lblRitenuta_S = New DataDynamics.ActiveReports.TextBox()
        Me.lineImponibileIva = New DataDynamics.ActiveReports.Line()
        Me.txtImponibileIva = New DataDynamics.ActiveReports.TextBox()
        Me.txtImpostaBollo = New DataDynamics.ActiveReports.TextBox()
        Me.lblImpostaBollo = New DataDynamics.ActiveReports.TextBox()
        Me.GroupHeader1 = New DataDynamics.ActiveReports.GroupHeader()
        Me.lblIva = New DataDynamics.ActiveReports.TextBox()
        Me.lblImponibile = New DataDynamics.ActiveReports.TextBox()
        Me.lblAliquota = New DataDynamics.ActiveReports.TextBox()
        Me.lblRitenuta = New DataDynamics.ActiveReports.TextBox()
        Me.lineTitoli = New DataDynamics.ActiveReports.Line()
        Me.lblTotaleFattura = New DataDynamics.ActiveReports.TextBox()
        Me.GroupFooter1 = New DataDynamics.ActiveReports.GroupFooter()
        Me.lblTotale = New DataDynamics.ActiveReports.TextBox()
        Me.txtTotale = New DataDynamics.ActiveReports.TextBox()
        Me.lineTotale = New DataDynamics.ActiveReports.Line()
        CType(Me.txtImponibile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIva, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAliquota, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRitenuta, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSigla, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIvaDicitura, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotaleFattura, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblImponibile_S, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblImponibileIva_S, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblIva_S, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRitenuta_S, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtImponibileIva, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtImpostaBollo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblImpostaBollo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblIva, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblImponibile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAliquota, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRitenuta, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotaleFattura, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0.0!
        Me.Detail1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.txtImponibile, Me.txtIva, Me.txtAliquota, Me.txtRitenuta, Me.txtSigla, Me.txtIvaDicitura, Me.txtTotaleFattura, Me.lblImponibile_S, Me.lblImponibileIva_S, Me.lblIva_S, Me.lblRitenuta_S, Me.lineImponibileIva, Me.txtImponibileIva, Me.txtImpostaBollo, Me.lblImpostaBollo})
        Me.Detail1.Height = 0.15625!
        Me.Detail1.KeepTogether = True
        Me.Detail1.Name = "Detail1"
        '
        'txtImponibile
        '
        Me.txtImponibile.Border.BottomColor = System.Drawing.Color.Black
        Me.txtImponibile.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImponibile.Border.LeftColor = System.Drawing.Color.Black
        Me.txtImponibile.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImponibile.Border.RightColor = System.Drawing.Color.Black
        Me.txtImponibile.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImponibile.Border.TopColor = System.Drawing.Color.Black
        Me.txtImponibile.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImponibile.DataField = "Imponibile"
        Me.txtImponibile.Height = 0.125!
        Me.txtImponibile.Left = 1.458333!
        Me.txtImponibile.Name = "txtImponibile"
        Me.txtImponibile.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
        Me.txtImponibile.Text = Nothing
        Me.txtImponibile.Top = 0.0!
        Me.txtImponibile.Width = 0.85!
        '
        'txtIva
        '
        Me.txtIva.Border.BottomColor = System.Drawing.Color.Black
        Me.txtIva.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtIva.Border.LeftColor = System.Drawing.Color.Black
        Me.txtIva.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtIva.Border.RightColor = System.Drawing.Color.Black
        Me.txtIva.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtIva.Border.TopColor = System.Drawing.Color.Black
        Me.txtIva.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtIva.DataField = "ImportoIVA"
        Me.txtIva.Height = 0.125!
        Me.txtIva.Left = 2.34375!
        Me.txtIva.Name = "txtIva"
        Me.txtIva.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
        Me.txtIva.Text = Nothing
        Me.txtIva.Top = 0.0!
        Me.txtIva.Width = 0.75!
        '
        'txtAliquota
        '
        Me.txtAliquota.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAliquota.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtAliquota.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAliquota.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtAliquota.Border.RightColor = System.Drawing.Color.Black
        Me.txtAliquota.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtAliquota.Border.TopColor = System.Drawing.Color.Black
        Me.txtAliquota.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtAliquota.DataField = "AliquotaIVA"
        Me.txtAliquota.Height = 0.125!
        Me.txtAliquota.Left = 0.0!
        Me.txtAliquota.Name = "txtAliquota"
        Me.txtAliquota.Style = "ddo-char-set: 0; text-align: left; font-size: 11.25pt; "
        Me.txtAliquota.Text = Nothing
        Me.txtAliquota.Top = 0.0!
        Me.txtAliquota.Width = 1.4375!
        '
        'txtRitenuta
        '
        Me.txtRitenuta.Border.BottomColor = System.Drawing.Color.Black
        Me.txtRitenuta.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRitenuta.Border.LeftColor = System.Drawing.Color.Black
        Me.txtRitenuta.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRitenuta.Border.RightColor = System.Drawing.Color.Black
        Me.txtRitenuta.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRitenuta.Border.TopColor = System.Drawing.Color.Black
        Me.txtRitenuta.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRitenuta.DataField = "ImportoRitenuta"
        Me.txtRitenuta.Height = 0.125!
        Me.txtRitenuta.Left = 4.083333!
        Me.txtRitenuta.Name = "txtRitenuta"
        Me.txtRitenuta.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
        Me.txtRitenuta.Text = Nothing
        Me.txtRitenuta.Top = 0.0!
        Me.txtRitenuta.Width = 0.65!
        '
        'txtSigla
        '
        Me.txtSigla.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSigla.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSigla.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSigla.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSigla.Border.RightColor = System.Drawing.Color.Black
        Me.txtSigla.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSigla.Border.TopColor = System.Drawing.Color.Black
        Me.txtSigla.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSigla.DataField = "Sigla"
        Me.txtSigla.Height = 0.125!
        Me.txtSigla.Left = 0.3125!
        Me.txtSigla.Name = "txtSigla"
        Me.txtSigla.Style = "ddo-char-set: 0; text-align: left; font-size: 11.25pt; "
        Me.txtSigla.Text = Nothing
        Me.txtSigla.Top = 0.0!
        Me.txtSigla.Visible = False
        Me.txtSigla.Width = 0.1875!
        '
        'txtIvaDicitura
        '
        Me.txtIvaDicitura.Border.BottomColor = System.Drawing.Color.Black
        Me.txtIvaDicitura.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtIvaDicitura.Border.LeftColor = System.Drawing.Color.Black
        Me.txtIvaDicitura.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtIvaDicitura.Border.RightColor = System.Drawing.Color.Black
        Me.txtIvaDicitura.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtIvaDicitura.Border.TopColor = System.Drawing.Color.Black
        Me.txtIvaDicitura.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtIvaDicitura.DataField = "IvaDicitura"
        Me.txtIvaDicitura.Height = 0.125!
        Me.txtIvaDicitura.Left = 0.0!
        Me.txtIvaDicitura.Name = "txtIvaDicitura"
        Me.txtIvaDicitura.Style = "ddo-char-set: 0; text-align: left; font-size: 11.25pt; "
        Me.txtIvaDicitura.Text = Nothing
        Me.txtIvaDicitura.Top = 0.0!
        Me.txtIvaDicitura.Visible = False
        Me.txtIvaDicitura.Width = 0.1875!
        '
        'txtTotaleFattura
        '
        Me.txtTotaleFattura.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotaleFattura.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtTotaleFattura.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotaleFattura.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtTotaleFattura.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotaleFattura.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtTotaleFattura.Border.TopColor = System.Drawing.Color.Black
        Me.txtTotaleFattura.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtTotaleFattura.DataField = "Imponibile"
        Me.txtTotaleFattura.Height = 0.125!
        Me.txtTotaleFattura.Left = 3.114583!
        Me.txtTotaleFattura.Name = "txtTotaleFattura"
        Me.txtTotaleFattura.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
        Me.txtTotaleFattura.Text = Nothing
        Me.txtTotaleFattura.Top = 0.0!
        Me.txtTotaleFattura.Width = 0.95!
        '
        'lblImponibile_S
        '
        Me.lblImponibile_S.Border.BottomColor = System.Drawing.Color.Black
        Me.lblImponibile_S.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImponibile_S.Border.LeftColor = System.Drawing.Color.Black
        Me.lblImponibile_S.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImponibile_S.Border.RightColor = System.Drawing.Color.Black
        Me.lblImponibile_S.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImponibile_S.Border.TopColor = System.Drawing.Color.Black
        Me.lblImponibile_S.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImponibile_S.Height = 0.125!
        Me.lblImponibile_S.HyperLink = Nothing
        Me.lblImponibile_S.Left = 0.0!
        Me.lblImponibile_S.Name = "lblImponibile_S"
        Me.lblImponibile_S.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
        Me.lblImponibile_S.Text = "Imponibile"
        Me.lblImponibile_S.Top = 0.01041667!
        Me.lblImponibile_S.Width = 0.85!
        '
        'lblImponibileIva_S
        '
        Me.lblImponibileIva_S.Border.BottomColor = System.Drawing.Color.Black
        Me.lblImponibileIva_S.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImponibileIva_S.Border.LeftColor = System.Drawing.Color.Black
        Me.lblImponibileIva_S.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImponibileIva_S.Border.RightColor = System.Drawing.Color.Black
        Me.lblImponibileIva_S.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImponibileIva_S.Border.TopColor = System.Drawing.Color.Black
        Me.lblImponibileIva_S.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImponibileIva_S.Height = 0.125!
        Me.lblImponibileIva_S.HyperLink = Nothing
        Me.lblImponibileIva_S.Left = 1.65625!
        Me.lblImponibileIva_S.Name = "lblImponibileIva_S"
        Me.lblImponibileIva_S.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
        Me.lblImponibileIva_S.Text = "Imponibile"
        Me.lblImponibileIva_S.Top = 0.01041667!
        Me.lblImponibileIva_S.Width = 0.95!
        '
        'lblIva_S
        '
        Me.lblIva_S.Border.BottomColor = System.Drawing.Color.Black
        Me.lblIva_S.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblIva_S.Border.LeftColor = System.Drawing.Color.Black
        Me.lblIva_S.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblIva_S.Border.RightColor = System.Drawing.Color.Black
        Me.lblIva_S.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblIva_S.Border.TopColor = System.Drawing.Color.Black
        Me.lblIva_S.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblIva_S.Height = 0.125!
        Me.lblIva_S.HyperLink = Nothing
        Me.lblIva_S.Left = 0.885417!
        Me.lblIva_S.Name = "lblIva_S"
        Me.lblIva_S.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
        Me.lblIva_S.Text = "Iva"
        Me.lblIva_S.Top = 0.01041667!
        Me.lblIva_S.Width = 0.75!
        '
        'lblRitenuta_S
        '
        Me.lblRitenuta_S.Border.BottomColor = System.Drawing.Color.Black
        Me.lblRitenuta_S.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRitenuta_S.Border.LeftColor = System.Drawing.Color.Black
        Me.lblRitenuta_S.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRitenuta_S.Border.RightColor = System.Drawing.Color.Black
        Me.lblRitenuta_S.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRitenuta_S.Border.TopColor = System.Drawing.Color.Black
        Me.lblRitenuta_S.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRitenuta_S.Height = 0.125!
        Me.lblRitenuta_S.HyperLink = Nothing
        Me.lblRitenuta_S.Left = 2.625!
        Me.lblRitenuta_S.Name = "lblRitenuta_S"
        Me.lblRitenuta_S.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
        Me.lblRitenuta_S.Text = "Ritenuta"
        Me.lblRitenuta_S.Top = 0.01041667!
        Me.lblRitenuta_S.Width = 0.65!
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
        Me.lineImponibileIva.Height = 0.0!
        Me.lineImponibileIva.Left = 0.0!
        Me.lineImponibileIva.LineWeight = 1.0!
        Me.lineImponibileIva.Name = "lineImponibileIva"
        Me.lineImponibileIva.Top = 0.0!
        Me.lineImponibileIva.Visible = False
        Me.lineImponibileIva.Width = 1.0!
        Me.lineImponibileIva.X1 = 0.0!
        Me.lineImponibileIva.X2 = 1.0!
        Me.lineImponibileIva.Y1 = 0.0!
        Me.lineImponibileIva.Y2 = 0.0!
        '
        'txtImponibileIva
        '
        Me.txtImponibileIva.Border.BottomColor = System.Drawing.Color.Black
        Me.txtImponibileIva.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImponibileIva.Border.LeftColor = System.Drawing.Color.Black
        Me.txtImponibileIva.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImponibileIva.Border.RightColor = System.Drawing.Color.Black
        Me.txtImponibileIva.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImponibileIva.Border.TopColor = System.Drawing.Color.Black
        Me.txtImponibileIva.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImponibileIva.DataField = "ImportoRitenuta"
        Me.txtImponibileIva.Height = 0.125!
        Me.txtImponibileIva.Left = 4.1875!
        Me.txtImponibileIva.Name = "txtImponibileIva"
        Me.txtImponibileIva.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
        Me.txtImponibileIva.Text = Nothing
        Me.txtImponibileIva.Top = 0.0!
        Me.txtImponibileIva.Width = 0.65!
        '
        'txtImpostaBollo
        '
        Me.txtImpostaBollo.Border.BottomColor = System.Drawing.Color.Black
        Me.txtImpostaBollo.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImpostaBollo.Border.LeftColor = System.Drawing.Color.Black
        Me.txtImpostaBollo.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImpostaBollo.Border.RightColor = System.Drawing.Color.Black
        Me.txtImpostaBollo.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImpostaBollo.Border.TopColor = System.Drawing.Color.Black
        Me.txtImpostaBollo.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImpostaBollo.Height = 0.125!
        Me.txtImpostaBollo.Left = 0.0!
        Me.txtImpostaBollo.Name = "txtImpostaBollo"
        Me.txtImpostaBollo.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
        Me.txtImpostaBollo.Text = Nothing
        Me.txtImpostaBollo.Top = 0.0!
        Me.txtImpostaBollo.Width = 0.65!
        '
        'lblImpostaBollo
        '
        Me.lblImpostaBollo.Border.BottomColor = System.Drawing.Color.Black
        Me.lblImpostaBollo.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImpostaBollo.Border.LeftColor = System.Drawing.Color.Black
        Me.lblImpostaBollo.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImpostaBollo.Border.RightColor = System.Drawing.Color.Black
        Me.lblImpostaBollo.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImpostaBollo.Border.TopColor = System.Drawing.Color.Black
        Me.lblImpostaBollo.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImpostaBollo.Height = 0.125!
        Me.lblImpostaBollo.HyperLink = Nothing
        Me.lblImpostaBollo.Left = 0.0!
        Me.lblImpostaBollo.Name = "lblImpostaBollo"
        Me.lblImpostaBollo.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
        Me.lblImpostaBollo.Text = "ImpostaBollo"
        Me.lblImpostaBollo.Top = 0.0!
        Me.lblImpostaBollo.Width = 0.95!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.lblIva, Me.lblImponibile, Me.lblAliquota, Me.lblRitenuta, Me.lineTitoli, Me.lblTotaleFattura})
        Me.GroupHeader1.Height = 0.2708333!
        Me.GroupHeader1.Name = "GroupHeader1"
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
        Me.lblIva.Left = 2.34375!
        Me.lblIva.Name = "lblIva"
        Me.lblIva.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
        Me.lblIva.Text = "Iva"
        Me.lblIva.Top = 0.0!
        Me.lblIva.Width = 0.75!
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
        Me.lblImponibile.Left = 1.458333!
        Me.lblImponibile.Name = "lblImponibile"
        Me.lblImponibile.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
        Me.lblImponibile.Text = "Imponibile"
        Me.lblImponibile.Top = 0.0!
        Me.lblImponibile.Width = 0.85!
        '
        'lblAliquota
        '
        Me.lblAliquota.Border.BottomColor = System.Drawing.Color.Black
        Me.lblAliquota.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblAliquota.Border.LeftColor = System.Drawing.Color.Black
        Me.lblAliquota.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblAliquota.Border.RightColor = System.Drawing.Color.Black
        Me.lblAliquota.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblAliquota.Border.TopColor = System.Drawing.Color.Black
        Me.lblAliquota.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblAliquota.Height = 0.125!
        Me.lblAliquota.HyperLink = Nothing
        Me.lblAliquota.Left = 0.0!
        Me.lblAliquota.Name = "lblAliquota"
        Me.lblAliquota.Style = "ddo-char-set: 0; text-align: center; font-size: 11.25pt; "
        Me.lblAliquota.Text = "Aliquota"
        Me.lblAliquota.Top = 0.0!
        Me.lblAliquota.Width = 1.4375!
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
        Me.lblRitenuta.Left = 4.083333!
        Me.lblRitenuta.Name = "lblRitenuta"
        Me.lblRitenuta.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
        Me.lblRitenuta.Text = "Ritenuta"
        Me.lblRitenuta.Top = 0.0!
        Me.lblRitenuta.Width = 0.65!
        '
        'lineTitoli
        '
        Me.lineTitoli.Border.BottomColor = System.Drawing.Color.Black
        Me.lineTitoli.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lineTitoli.Border.LeftColor = System.Drawing.Color.Black
        Me.lineTitoli.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lineTitoli.Border.RightColor = System.Drawing.Color.Black
        Me.lineTitoli.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lineTitoli.Border.TopColor = System.Drawing.Color.Black
        Me.lineTitoli.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lineTitoli.Height = 0.0!
        Me.lineTitoli.Left = 1.0!
        Me.lineTitoli.LineWeight = 1.0!
        Me.lineTitoli.Name = "lineTitoli"
        Me.lineTitoli.Top = 0.22!
        Me.lineTitoli.Width = 1.0!
        Me.lineTitoli.X1 = 1.0!
        Me.lineTitoli.X2 = 2.0!
        Me.lineTitoli.Y1 = 0.22!
        Me.lineTitoli.Y2 = 0.22!
        '
        'lblTotaleFattura
        '
        Me.lblTotaleFattura.Border.BottomColor = System.Drawing.Color.Black
        Me.lblTotaleFattura.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblTotaleFattura.Border.LeftColor = System.Drawing.Color.Black
        Me.lblTotaleFattura.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblTotaleFattura.Border.RightColor = System.Drawing.Color.Black
        Me.lblTotaleFattura.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblTotaleFattura.Border.TopColor = System.Drawing.Color.Black
        Me.lblTotaleFattura.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblTotaleFattura.Height = 0.125!
        Me.lblTotaleFattura.HyperLink = Nothing
        Me.lblTotaleFattura.Left = 3.114583!
        Me.lblTotaleFattura.Name = "lblTotaleFattura"
        Me.lblTotaleFattura.Style = "ddo-char-set: 0; text-align: right; font-size: 11.25pt; "
        Me.lblTotaleFattura.Text = "Imponibile"
        Me.lblTotaleFattura.Top = 0.0!
        Me.lblTotaleFattura.Width = 0.95!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.lblTotale, Me.txtTotale, Me.lineTotale})
        Me.GroupFooter1.Height = 0.2291667!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'lblTotale
        '
        Me.lblTotale.Border.BottomColor = System.Drawing.Color.Black
        Me.lblTotale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblTotale.Border.LeftColor = System.Drawing.Color.Black
        Me.lblTotale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblTotale.Border.RightColor = System.Drawing.Color.Black
        Me.lblTotale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblTotale.Border.TopColor = System.Drawing.Color.Black
        Me.lblTotale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblTotale.Height = 0.125!
        Me.lblTotale.HyperLink = Nothing
        Me.lblTotale.Left = 0.1875!
        Me.lblTotale.Name = "lblTotale"
        Me.lblTotale.Style = "ddo-char-set: 0; text-align: right; font-weight: bold; font-size: 14.25pt; "
        Me.lblTotale.Text = "Totale"
        Me.lblTotale.Top = 0.0625!
        Me.lblTotale.Width = 2.625!
        '
        'txtTotale
        '
        Me.txtTotale.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtTotale.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtTotale.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtTotale.Border.TopColor = System.Drawing.Color.Black
        Me.txtTotale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtTotale.Height = 0.125!
        Me.txtTotale.Left = 2.875!
        Me.txtTotale.Name = "txtTotale"
        Me.txtTotale.Style = "ddo-char-set: 0; text-align: right; font-weight: bold; font-size: 14.25pt; "
        Me.txtTotale.Text = Nothing
        Me.txtTotale.Top = 0.0625!
        Me.txtTotale.Width = 1.25!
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
        Me.lineTotale.Height = 0.0!
        Me.lineTotale.Left = 0.4375!
        Me.lineTotale.LineWeight = 1.0!
        Me.lineTotale.Name = "lineTotale"
        Me.lineTotale.Top = 0.01041667!
        Me.lineTotale.Visible = False
        Me.lineTotale.Width = 1.0!
        Me.lineTotale.X1 = 0.4375!
        Me.lineTotale.X2 = 1.4375!
        Me.lineTotale.Y1 = 0.01041667!
        Me.lineTotale.Y2 = 0.01041667!
        '
        'Fatture_Totali
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.69!
        Me.PageSettings.PaperWidth = 8.27!
        Me.PrintWidth = 4.84375!
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.GroupFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weig" & _
                    "ht: normal; font-size: 10pt; color: Black; ", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-s" & _
                    "tyle: italic; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
        CType(Me.txtImponibile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtIva, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAliquota, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRitenuta, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSigla, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtIvaDicitura, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotaleFattura, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblImponibile_S, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblImponibileIva_S, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblIva_S, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRitenuta_S, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtImponibileIva, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtImpostaBollo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblImpostaBollo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblIva, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblImponibile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAliquota, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRitenuta, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotaleFattura, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents txtImponibile As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtIva As DataDynamics.ActiveReports.TextBox
    Friend WithEvents GroupHeader1 As DataDynamics.ActiveReports.GroupHeader
    Friend WithEvents lblIva As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblImponibile As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblAliquota As DataDynamics.ActiveReports.TextBox
    Friend WithEvents GroupFooter1 As DataDynamics.ActiveReports.GroupFooter
    Friend WithEvents lblTotale As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtTotale As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtAliquota As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblRitenuta As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtRitenuta As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtSigla As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtIvaDicitura As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lineTitoli As DataDynamics.ActiveReports.Line
    Friend WithEvents lblTotaleFattura As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtTotaleFattura As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblImponibile_S As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblImponibileIva_S As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblIva_S As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblRitenuta_S As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lineImponibileIva As DataDynamics.ActiveReports.Line
    Friend WithEvents txtImponibileIva As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lineTotale As DataDynamics.ActiveReports.Line
    Friend WithEvents txtImpostaBollo As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblImpostaBollo As DataDynamics.ActiveReports.TextBox
End Class
