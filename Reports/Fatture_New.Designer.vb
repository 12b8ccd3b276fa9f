Partial Public Class Fatture_New
    Inherits DataDynamics.ActiveReports.ActiveReport3

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Fatture_New))
        Me.PageHeader1 = New DataDynamics.ActiveReports.PageHeader
        Me.Detail1 = New DataDynamics.ActiveReports.Detail
        Me.ShapeDettaglio = New DataDynamics.ActiveReports.Shape
        Me.txtCorpoDocumentoOLD = New DataDynamics.ActiveReports.TextBox
        Me.txtCorpoDocumento = New DataDynamics.ActiveReports.RichTextBox
        Me.lblDescrizione = New DataDynamics.ActiveReports.Label
        Me.lblMaterialeDescrizione = New DataDynamics.ActiveReports.Label
        Me.lblMaterialeQuantita = New DataDynamics.ActiveReports.Label
        Me.lblMaterialeImportoUnitario = New DataDynamics.ActiveReports.Label
        Me.lblMaterialeImportoTotale = New DataDynamics.ActiveReports.Label
        Me.lblMaterialeSconto = New DataDynamics.ActiveReports.Label
        Me.ShapeChiusura = New DataDynamics.ActiveReports.Shape
        Me.LinePagamentoTop = New DataDynamics.ActiveReports.Line
        Me.txtPagamento = New DataDynamics.ActiveReports.TextBox
        Me.shapePagamenti = New DataDynamics.ActiveReports.Shape
        Me.ShapeTotali = New DataDynamics.ActiveReports.Shape
        Me.lblRitenutaDicitura = New DataDynamics.ActiveReports.TextBox
        Me.txtDimensioningDetail = New DataDynamics.ActiveReports.TextBox
        Me.lblMaterialeCodiceIva = New DataDynamics.ActiveReports.Label
        Me.txtDataDocumento = New DataDynamics.ActiveReports.TextBox
        Me.txtNumeroDocumento = New DataDynamics.ActiveReports.TextBox
        Me.PageFooter1 = New DataDynamics.ActiveReports.PageFooter
        Me.GroupHeader1 = New DataDynamics.ActiveReports.GroupHeader
        Me.ShapeCliente = New DataDynamics.ActiveReports.Shape
        Me.txtClienteRagioneSociale = New DataDynamics.ActiveReports.TextBox
        Me.txtClienteIndirizzo = New DataDynamics.ActiveReports.TextBox
        Me.txtClienteCittaComplete = New DataDynamics.ActiveReports.TextBox
        Me.txtClientePartitaIvaComplete = New DataDynamics.ActiveReports.TextBox
        Me.txtClienteCodiceFiscaleComplete = New DataDynamics.ActiveReports.TextBox
        Me.txtSocietaRagioneSociale = New DataDynamics.ActiveReports.TextBox
        Me.txtSocietaCitta = New DataDynamics.ActiveReports.TextBox
        Me.txtSocietaPartitaIva = New DataDynamics.ActiveReports.TextBox
        Me.txtSocietaCodiceFiscale = New DataDynamics.ActiveReports.TextBox
        Me.txtSocietaIndirizzo = New DataDynamics.ActiveReports.TextBox
        Me.txtSocietaRecapiti = New DataDynamics.ActiveReports.TextBox
        Me.txtSocietaEmail = New DataDynamics.ActiveReports.TextBox
        Me.txtSocietaSitoWeb = New DataDynamics.ActiveReports.TextBox
        Me.shapeDocumento = New DataDynamics.ActiveReports.Shape
        Me.GroupFooter1 = New DataDynamics.ActiveReports.GroupFooter
        Me.shapeDdtTrasporto = New DataDynamics.ActiveReports.Shape
        Me.txtConducente = New DataDynamics.ActiveReports.TextBox
        Me.txtDestinatario = New DataDynamics.ActiveReports.TextBox
        Me.txtClienteCodiceDestinatario = New DataDynamics.ActiveReports.TextBox
        CType(Me.txtCorpoDocumentoOLD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDescrizione, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMaterialeDescrizione, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMaterialeQuantita, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMaterialeImportoUnitario, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMaterialeImportoTotale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMaterialeSconto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPagamento, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRitenutaDicitura, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDimensioningDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMaterialeCodiceIva, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDataDocumento, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNumeroDocumento, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClienteRagioneSociale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClienteIndirizzo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClienteCittaComplete, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientePartitaIvaComplete, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClienteCodiceFiscaleComplete, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSocietaRagioneSociale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSocietaCitta, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSocietaPartitaIva, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSocietaCodiceFiscale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSocietaIndirizzo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSocietaRecapiti, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSocietaEmail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSocietaSitoWeb, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConducente, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDestinatario, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClienteCodiceDestinatario, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.Height = 0
        Me.PageHeader1.Name = "PageHeader1"
        Me.PageHeader1.Visible = False
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0
        Me.Detail1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.ShapeDettaglio, Me.txtCorpoDocumentoOLD, Me.txtCorpoDocumento, Me.lblDescrizione, Me.lblMaterialeDescrizione, Me.lblMaterialeQuantita, Me.lblMaterialeImportoUnitario, Me.lblMaterialeImportoTotale, Me.lblMaterialeSconto, Me.ShapeChiusura, Me.LinePagamentoTop, Me.txtPagamento, Me.shapePagamenti, Me.ShapeTotali, Me.lblRitenutaDicitura, Me.txtDimensioningDetail, Me.lblMaterialeCodiceIva})
        Me.Detail1.Height = 1.5625!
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
        Me.ShapeDettaglio.Height = 0.375!
        Me.ShapeDettaglio.Left = 0.0!
        Me.ShapeDettaglio.LineColor = System.Drawing.Color.Gray
        Me.ShapeDettaglio.Name = "ShapeDettaglio"
        Me.ShapeDettaglio.RoundingRadius = 35.0!
        Me.ShapeDettaglio.Style = DataDynamics.ActiveReports.ShapeType.RoundRect
        Me.ShapeDettaglio.Top = 0.0!
        Me.ShapeDettaglio.Width = 7.5625!
        '
        'txtCorpoDocumentoOLD
        '
        Me.txtCorpoDocumentoOLD.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCorpoDocumentoOLD.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCorpoDocumentoOLD.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCorpoDocumentoOLD.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCorpoDocumentoOLD.Border.RightColor = System.Drawing.Color.Black
        Me.txtCorpoDocumentoOLD.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCorpoDocumentoOLD.Border.TopColor = System.Drawing.Color.Black
        Me.txtCorpoDocumentoOLD.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCorpoDocumentoOLD.Height = 0.1875!
        Me.txtCorpoDocumentoOLD.Left = 0.25!
        Me.txtCorpoDocumentoOLD.Name = "txtCorpoDocumentoOLD"
        Me.txtCorpoDocumentoOLD.Style = "ddo-char-set: 0; font-size: 11.25pt; font-family: Lucida Console; "
        Me.txtCorpoDocumentoOLD.Text = "Corpo Standard"
        Me.txtCorpoDocumentoOLD.Top = 0.5!
        Me.txtCorpoDocumentoOLD.Visible = False
        Me.txtCorpoDocumentoOLD.Width = 1.75!
        '
        'txtCorpoDocumento
        '
        Me.txtCorpoDocumento.AutoReplaceFields = True
        Me.txtCorpoDocumento.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCorpoDocumento.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCorpoDocumento.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCorpoDocumento.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCorpoDocumento.Border.RightColor = System.Drawing.Color.Black
        Me.txtCorpoDocumento.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCorpoDocumento.Border.TopColor = System.Drawing.Color.Black
        Me.txtCorpoDocumento.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCorpoDocumento.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.txtCorpoDocumento.Height = 0.2!
        Me.txtCorpoDocumento.Left = 2.6875!
        Me.txtCorpoDocumento.Name = "txtCorpoDocumento"
        Me.txtCorpoDocumento.RTF = resources.GetString("txtCorpoDocumento.RTF")
        Me.txtCorpoDocumento.Top = 0.4375!
        Me.txtCorpoDocumento.Width = 3.0!
        '
        'lblDescrizione
        '
        Me.lblDescrizione.Border.BottomColor = System.Drawing.Color.Black
        Me.lblDescrizione.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblDescrizione.Border.LeftColor = System.Drawing.Color.Black
        Me.lblDescrizione.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblDescrizione.Border.RightColor = System.Drawing.Color.Black
        Me.lblDescrizione.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblDescrizione.Border.TopColor = System.Drawing.Color.Black
        Me.lblDescrizione.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblDescrizione.Height = 0.1875!
        Me.lblDescrizione.HyperLink = Nothing
        Me.lblDescrizione.Left = 2.6875!
        Me.lblDescrizione.Name = "lblDescrizione"
        Me.lblDescrizione.Style = "ddo-char-set: 0; text-align: center; font-weight: bold; font-size: 11.25pt; "
        Me.lblDescrizione.Text = "Descrizione"
        Me.lblDescrizione.Top = 0.08333334!
        Me.lblDescrizione.Width = 0.75!
        '
        'lblMaterialeDescrizione
        '
        Me.lblMaterialeDescrizione.Border.BottomColor = System.Drawing.Color.Black
        Me.lblMaterialeDescrizione.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeDescrizione.Border.LeftColor = System.Drawing.Color.Black
        Me.lblMaterialeDescrizione.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeDescrizione.Border.RightColor = System.Drawing.Color.Black
        Me.lblMaterialeDescrizione.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeDescrizione.Border.TopColor = System.Drawing.Color.Black
        Me.lblMaterialeDescrizione.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeDescrizione.Height = 0.1875!
        Me.lblMaterialeDescrizione.HyperLink = Nothing
        Me.lblMaterialeDescrizione.Left = 0.0625!
        Me.lblMaterialeDescrizione.Name = "lblMaterialeDescrizione"
        Me.lblMaterialeDescrizione.Style = "ddo-char-set: 0; text-align: center; font-weight: bold; font-size: 11.25pt; "
        Me.lblMaterialeDescrizione.Text = "M. Descr."
        Me.lblMaterialeDescrizione.Top = 0.125!
        Me.lblMaterialeDescrizione.Width = 0.75!
        '
        'lblMaterialeQuantita
        '
        Me.lblMaterialeQuantita.Border.BottomColor = System.Drawing.Color.Black
        Me.lblMaterialeQuantita.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeQuantita.Border.LeftColor = System.Drawing.Color.Black
        Me.lblMaterialeQuantita.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeQuantita.Border.RightColor = System.Drawing.Color.Black
        Me.lblMaterialeQuantita.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeQuantita.Border.TopColor = System.Drawing.Color.Black
        Me.lblMaterialeQuantita.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeQuantita.Height = 0.1875!
        Me.lblMaterialeQuantita.HyperLink = Nothing
        Me.lblMaterialeQuantita.Left = 3.8125!
        Me.lblMaterialeQuantita.Name = "lblMaterialeQuantita"
        Me.lblMaterialeQuantita.Style = "ddo-char-set: 0; text-align: center; font-weight: bold; font-size: 11.25pt; "
        Me.lblMaterialeQuantita.Text = "M. q.tà"
        Me.lblMaterialeQuantita.Top = 0.0625!
        Me.lblMaterialeQuantita.Width = 0.75!
        '
        'lblMaterialeImportoUnitario
        '
        Me.lblMaterialeImportoUnitario.Border.BottomColor = System.Drawing.Color.Black
        Me.lblMaterialeImportoUnitario.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeImportoUnitario.Border.LeftColor = System.Drawing.Color.Black
        Me.lblMaterialeImportoUnitario.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeImportoUnitario.Border.RightColor = System.Drawing.Color.Black
        Me.lblMaterialeImportoUnitario.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeImportoUnitario.Border.TopColor = System.Drawing.Color.Black
        Me.lblMaterialeImportoUnitario.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeImportoUnitario.Height = 0.1875!
        Me.lblMaterialeImportoUnitario.HyperLink = Nothing
        Me.lblMaterialeImportoUnitario.Left = 4.6875!
        Me.lblMaterialeImportoUnitario.Name = "lblMaterialeImportoUnitario"
        Me.lblMaterialeImportoUnitario.Style = "ddo-char-set: 0; text-align: center; font-weight: bold; font-size: 11.25pt; "
        Me.lblMaterialeImportoUnitario.Text = "M. Imp.U."
        Me.lblMaterialeImportoUnitario.Top = 0.125!
        Me.lblMaterialeImportoUnitario.Width = 0.75!
        '
        'lblMaterialeImportoTotale
        '
        Me.lblMaterialeImportoTotale.Border.BottomColor = System.Drawing.Color.Black
        Me.lblMaterialeImportoTotale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeImportoTotale.Border.LeftColor = System.Drawing.Color.Black
        Me.lblMaterialeImportoTotale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeImportoTotale.Border.RightColor = System.Drawing.Color.Black
        Me.lblMaterialeImportoTotale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeImportoTotale.Border.TopColor = System.Drawing.Color.Black
        Me.lblMaterialeImportoTotale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeImportoTotale.Height = 0.1875!
        Me.lblMaterialeImportoTotale.HyperLink = Nothing
        Me.lblMaterialeImportoTotale.Left = 6.0625!
        Me.lblMaterialeImportoTotale.Name = "lblMaterialeImportoTotale"
        Me.lblMaterialeImportoTotale.Style = "ddo-char-set: 0; text-align: center; font-weight: bold; font-size: 11.25pt; "
        Me.lblMaterialeImportoTotale.Text = "M. Imp.T."
        Me.lblMaterialeImportoTotale.Top = 0.1875!
        Me.lblMaterialeImportoTotale.Width = 0.875!
        '
        'lblMaterialeSconto
        '
        Me.lblMaterialeSconto.Border.BottomColor = System.Drawing.Color.Black
        Me.lblMaterialeSconto.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeSconto.Border.LeftColor = System.Drawing.Color.Black
        Me.lblMaterialeSconto.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeSconto.Border.RightColor = System.Drawing.Color.Black
        Me.lblMaterialeSconto.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeSconto.Border.TopColor = System.Drawing.Color.Black
        Me.lblMaterialeSconto.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeSconto.Height = 0.1875!
        Me.lblMaterialeSconto.HyperLink = Nothing
        Me.lblMaterialeSconto.Left = 5.5!
        Me.lblMaterialeSconto.Name = "lblMaterialeSconto"
        Me.lblMaterialeSconto.Style = "ddo-char-set: 0; text-align: center; font-weight: bold; font-size: 11.25pt; "
        Me.lblMaterialeSconto.Text = "M. Sc%"
        Me.lblMaterialeSconto.Top = 0.0625!
        Me.lblMaterialeSconto.Width = 0.625!
        '
        'ShapeChiusura
        '
        Me.ShapeChiusura.Border.BottomColor = System.Drawing.Color.Black
        Me.ShapeChiusura.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeChiusura.Border.LeftColor = System.Drawing.Color.Black
        Me.ShapeChiusura.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeChiusura.Border.RightColor = System.Drawing.Color.Black
        Me.ShapeChiusura.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeChiusura.Border.TopColor = System.Drawing.Color.Black
        Me.ShapeChiusura.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeChiusura.Height = 0.3125!
        Me.ShapeChiusura.Left = 0.0!
        Me.ShapeChiusura.LineColor = System.Drawing.Color.Gray
        Me.ShapeChiusura.Name = "ShapeChiusura"
        Me.ShapeChiusura.RoundingRadius = 5.0!
        Me.ShapeChiusura.Style = DataDynamics.ActiveReports.ShapeType.RoundRect
        Me.ShapeChiusura.Top = 0.0!
        Me.ShapeChiusura.Width = 3.0!
        '
        'LinePagamentoTop
        '
        Me.LinePagamentoTop.Border.BottomColor = System.Drawing.Color.Black
        Me.LinePagamentoTop.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.LinePagamentoTop.Border.LeftColor = System.Drawing.Color.Black
        Me.LinePagamentoTop.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.LinePagamentoTop.Border.RightColor = System.Drawing.Color.Black
        Me.LinePagamentoTop.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.LinePagamentoTop.Border.TopColor = System.Drawing.Color.Black
        Me.LinePagamentoTop.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.LinePagamentoTop.Height = 0.0!
        Me.LinePagamentoTop.Left = 6.6875!
        Me.LinePagamentoTop.LineColor = System.Drawing.Color.Gray
        Me.LinePagamentoTop.LineWeight = 1.0!
        Me.LinePagamentoTop.Name = "LinePagamentoTop"
        Me.LinePagamentoTop.Top = 0.4375!
        Me.LinePagamentoTop.Width = 0.625!
        Me.LinePagamentoTop.X1 = 6.6875!
        Me.LinePagamentoTop.X2 = 7.3125!
        Me.LinePagamentoTop.Y1 = 0.4375!
        Me.LinePagamentoTop.Y2 = 0.4375!
        '
        'txtPagamento
        '
        Me.txtPagamento.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPagamento.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtPagamento.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPagamento.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtPagamento.Border.RightColor = System.Drawing.Color.Black
        Me.txtPagamento.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtPagamento.Border.TopColor = System.Drawing.Color.Black
        Me.txtPagamento.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtPagamento.Height = 0.1875!
        Me.txtPagamento.Left = 5.0!
        Me.txtPagamento.Name = "txtPagamento"
        Me.txtPagamento.Style = "ddo-char-set: 0; font-size: 11.25pt; font-family: Lucida Console; "
        Me.txtPagamento.Text = Nothing
        Me.txtPagamento.Top = 0.5!
        Me.txtPagamento.Width = 1.75!
        '
        'shapePagamenti
        '
        Me.shapePagamenti.Border.BottomColor = System.Drawing.Color.Black
        Me.shapePagamenti.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapePagamenti.Border.LeftColor = System.Drawing.Color.Black
        Me.shapePagamenti.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapePagamenti.Border.RightColor = System.Drawing.Color.Black
        Me.shapePagamenti.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapePagamenti.Border.TopColor = System.Drawing.Color.Black
        Me.shapePagamenti.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapePagamenti.Height = 0.1!
        Me.shapePagamenti.Left = 0.25!
        Me.shapePagamenti.LineColor = System.Drawing.Color.Gray
        Me.shapePagamenti.Name = "shapePagamenti"
        Me.shapePagamenti.RoundingRadius = 35.0!
        Me.shapePagamenti.Style = DataDynamics.ActiveReports.ShapeType.RoundRect
        Me.shapePagamenti.Top = 0.9375!
        Me.shapePagamenti.Visible = False
        Me.shapePagamenti.Width = 2.4!
        '
        'ShapeTotali
        '
        Me.ShapeTotali.Border.BottomColor = System.Drawing.Color.Black
        Me.ShapeTotali.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeTotali.Border.LeftColor = System.Drawing.Color.Black
        Me.ShapeTotali.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeTotali.Border.RightColor = System.Drawing.Color.Black
        Me.ShapeTotali.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeTotali.Border.TopColor = System.Drawing.Color.Black
        Me.ShapeTotali.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeTotali.Height = 0.1!
        Me.ShapeTotali.Left = 5.0!
        Me.ShapeTotali.LineColor = System.Drawing.Color.Gray
        Me.ShapeTotali.Name = "ShapeTotali"
        Me.ShapeTotali.RoundingRadius = 35.0!
        Me.ShapeTotali.Style = DataDynamics.ActiveReports.ShapeType.RoundRect
        Me.ShapeTotali.Top = 0.9375!
        Me.ShapeTotali.Visible = False
        Me.ShapeTotali.Width = 2.4!
        '
        'lblRitenutaDicitura
        '
        Me.lblRitenutaDicitura.Border.BottomColor = System.Drawing.Color.Black
        Me.lblRitenutaDicitura.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRitenutaDicitura.Border.LeftColor = System.Drawing.Color.Black
        Me.lblRitenutaDicitura.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRitenutaDicitura.Border.RightColor = System.Drawing.Color.Black
        Me.lblRitenutaDicitura.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRitenutaDicitura.Border.TopColor = System.Drawing.Color.Black
        Me.lblRitenutaDicitura.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRitenutaDicitura.Height = 0.125!
        Me.lblRitenutaDicitura.Left = 2.875!
        Me.lblRitenutaDicitura.Name = "lblRitenutaDicitura"
        Me.lblRitenutaDicitura.Style = "ddo-char-set: 0; font-size: 11.25pt; "
        Me.lblRitenutaDicitura.Text = "RitenutaDicitura"
        Me.lblRitenutaDicitura.Top = 1.25!
        Me.lblRitenutaDicitura.Width = 2.6875!
        '
        'txtDimensioningDetail
        '
        Me.txtDimensioningDetail.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDimensioningDetail.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtDimensioningDetail.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDimensioningDetail.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtDimensioningDetail.Border.RightColor = System.Drawing.Color.Black
        Me.txtDimensioningDetail.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtDimensioningDetail.Border.TopColor = System.Drawing.Color.Black
        Me.txtDimensioningDetail.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtDimensioningDetail.Height = 0.125!
        Me.txtDimensioningDetail.Left = 3.0625!
        Me.txtDimensioningDetail.Name = "txtDimensioningDetail"
        Me.txtDimensioningDetail.Style = "ddo-char-set: 0; font-size: 11.25pt; "
        Me.txtDimensioningDetail.Text = "DimensioningDetail"
        Me.txtDimensioningDetail.Top = 0.875!
        Me.txtDimensioningDetail.Visible = False
        Me.txtDimensioningDetail.Width = 1.8125!
        '
        'lblMaterialeCodiceIva
        '
        Me.lblMaterialeCodiceIva.Border.BottomColor = System.Drawing.Color.Black
        Me.lblMaterialeCodiceIva.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeCodiceIva.Border.LeftColor = System.Drawing.Color.Black
        Me.lblMaterialeCodiceIva.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeCodiceIva.Border.RightColor = System.Drawing.Color.Black
        Me.lblMaterialeCodiceIva.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeCodiceIva.Border.TopColor = System.Drawing.Color.Black
        Me.lblMaterialeCodiceIva.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMaterialeCodiceIva.Height = 0.1875!
        Me.lblMaterialeCodiceIva.HyperLink = Nothing
        Me.lblMaterialeCodiceIva.Left = 6.8125!
        Me.lblMaterialeCodiceIva.Name = "lblMaterialeCodiceIva"
        Me.lblMaterialeCodiceIva.Style = "ddo-char-set: 0; text-align: center; font-weight: bold; font-size: 11.25pt; "
        Me.lblMaterialeCodiceIva.Text = "M. C.Iva"
        Me.lblMaterialeCodiceIva.Top = 0.0625!
        Me.lblMaterialeCodiceIva.Width = 0.75!
        '
        'txtDataDocumento
        '
        Me.txtDataDocumento.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDataDocumento.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtDataDocumento.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDataDocumento.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtDataDocumento.Border.RightColor = System.Drawing.Color.Black
        Me.txtDataDocumento.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtDataDocumento.Border.TopColor = System.Drawing.Color.Black
        Me.txtDataDocumento.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtDataDocumento.CanGrow = False
        Me.txtDataDocumento.Height = 0.25!
        Me.txtDataDocumento.Left = 3.541666!
        Me.txtDataDocumento.Name = "txtDataDocumento"
        Me.txtDataDocumento.Style = "ddo-char-set: 0; text-align: center; font-size: 12pt; "
        Me.txtDataDocumento.Text = "Data Documento"
        Me.txtDataDocumento.Top = 0.2708333!
        Me.txtDataDocumento.Width = 3.4375!
        '
        'txtNumeroDocumento
        '
        Me.txtNumeroDocumento.Border.BottomColor = System.Drawing.Color.Black
        Me.txtNumeroDocumento.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtNumeroDocumento.Border.LeftColor = System.Drawing.Color.Black
        Me.txtNumeroDocumento.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtNumeroDocumento.Border.RightColor = System.Drawing.Color.Black
        Me.txtNumeroDocumento.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtNumeroDocumento.Border.TopColor = System.Drawing.Color.Black
        Me.txtNumeroDocumento.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtNumeroDocumento.CanGrow = False
        Me.txtNumeroDocumento.Height = 0.25!
        Me.txtNumeroDocumento.Left = 3.541666!
        Me.txtNumeroDocumento.Name = "txtNumeroDocumento"
        Me.txtNumeroDocumento.Style = "ddo-char-set: 0; text-align: center; font-weight: bold; font-size: 12pt; "
        Me.txtNumeroDocumento.Text = "Numero Documento"
        Me.txtNumeroDocumento.Top = 0.0!
        Me.txtNumeroDocumento.Width = 3.4375!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0.0!
        Me.PageFooter1.Name = "PageFooter1"
        Me.PageFooter1.Visible = False
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.ShapeCliente, Me.txtNumeroDocumento, Me.txtDataDocumento, Me.txtClienteRagioneSociale, Me.txtClienteIndirizzo, Me.txtClienteCittaComplete, Me.txtClientePartitaIvaComplete, Me.txtClienteCodiceFiscaleComplete, Me.txtSocietaRagioneSociale, Me.txtSocietaCitta, Me.txtSocietaPartitaIva, Me.txtSocietaCodiceFiscale, Me.txtSocietaIndirizzo, Me.txtSocietaRecapiti, Me.txtSocietaEmail, Me.txtSocietaSitoWeb, Me.shapeDocumento, Me.txtClienteCodiceDestinatario})
        Me.GroupHeader1.Height = 3.854167!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.OnPage
        '
        'ShapeCliente
        '
        Me.ShapeCliente.Border.BottomColor = System.Drawing.Color.Black
        Me.ShapeCliente.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeCliente.Border.LeftColor = System.Drawing.Color.Black
        Me.ShapeCliente.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeCliente.Border.RightColor = System.Drawing.Color.Black
        Me.ShapeCliente.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeCliente.Border.TopColor = System.Drawing.Color.Black
        Me.ShapeCliente.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.ShapeCliente.Height = 1.375!
        Me.ShapeCliente.Left = 3.6875!
        Me.ShapeCliente.LineColor = System.Drawing.Color.Gray
        Me.ShapeCliente.Name = "ShapeCliente"
        Me.ShapeCliente.RoundingRadius = 35.0!
        Me.ShapeCliente.Style = DataDynamics.ActiveReports.ShapeType.RoundRect
        Me.ShapeCliente.Top = 1.1875!
        Me.ShapeCliente.Width = 3.6875!
        '
        'txtClienteRagioneSociale
        '
        Me.txtClienteRagioneSociale.Border.BottomColor = System.Drawing.Color.Black
        Me.txtClienteRagioneSociale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteRagioneSociale.Border.LeftColor = System.Drawing.Color.Black
        Me.txtClienteRagioneSociale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteRagioneSociale.Border.RightColor = System.Drawing.Color.Black
        Me.txtClienteRagioneSociale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteRagioneSociale.Border.TopColor = System.Drawing.Color.Black
        Me.txtClienteRagioneSociale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteRagioneSociale.Height = 0.4375!
        Me.txtClienteRagioneSociale.Left = 3.75!
        Me.txtClienteRagioneSociale.Name = "txtClienteRagioneSociale"
        Me.txtClienteRagioneSociale.Style = "ddo-char-set: 0; font-weight: bold; font-size: 11.25pt; "
        Me.txtClienteRagioneSociale.Text = "Ragione Sociale"
        Me.txtClienteRagioneSociale.Top = 1.3125!
        Me.txtClienteRagioneSociale.Width = 3.5625!
        '
        'txtClienteIndirizzo
        '
        Me.txtClienteIndirizzo.Border.BottomColor = System.Drawing.Color.Black
        Me.txtClienteIndirizzo.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteIndirizzo.Border.LeftColor = System.Drawing.Color.Black
        Me.txtClienteIndirizzo.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteIndirizzo.Border.RightColor = System.Drawing.Color.Black
        Me.txtClienteIndirizzo.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteIndirizzo.Border.TopColor = System.Drawing.Color.Black
        Me.txtClienteIndirizzo.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteIndirizzo.Height = 0.125!
        Me.txtClienteIndirizzo.Left = 3.75!
        Me.txtClienteIndirizzo.Name = "txtClienteIndirizzo"
        Me.txtClienteIndirizzo.Style = "ddo-char-set: 0; text-align: left; font-weight: normal; font-size: 11.25pt; "
        Me.txtClienteIndirizzo.Text = "Indirizzo"
        Me.txtClienteIndirizzo.Top = 1.6875!
        Me.txtClienteIndirizzo.Width = 3.5625!
        '
        'txtClienteCittaComplete
        '
        Me.txtClienteCittaComplete.Border.BottomColor = System.Drawing.Color.Black
        Me.txtClienteCittaComplete.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteCittaComplete.Border.LeftColor = System.Drawing.Color.Black
        Me.txtClienteCittaComplete.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteCittaComplete.Border.RightColor = System.Drawing.Color.Black
        Me.txtClienteCittaComplete.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteCittaComplete.Border.TopColor = System.Drawing.Color.Black
        Me.txtClienteCittaComplete.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteCittaComplete.Height = 0.125!
        Me.txtClienteCittaComplete.Left = 3.75!
        Me.txtClienteCittaComplete.Name = "txtClienteCittaComplete"
        Me.txtClienteCittaComplete.Style = "ddo-char-set: 0; text-align: left; font-weight: normal; font-size: 11.25pt; "
        Me.txtClienteCittaComplete.Text = "Città"
        Me.txtClienteCittaComplete.Top = 1.875!
        Me.txtClienteCittaComplete.Width = 3.5625!
        '
        'txtClientePartitaIvaComplete
        '
        Me.txtClientePartitaIvaComplete.Border.BottomColor = System.Drawing.Color.Black
        Me.txtClientePartitaIvaComplete.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClientePartitaIvaComplete.Border.LeftColor = System.Drawing.Color.Black
        Me.txtClientePartitaIvaComplete.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClientePartitaIvaComplete.Border.RightColor = System.Drawing.Color.Black
        Me.txtClientePartitaIvaComplete.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClientePartitaIvaComplete.Border.TopColor = System.Drawing.Color.Black
        Me.txtClientePartitaIvaComplete.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClientePartitaIvaComplete.Height = 0.125!
        Me.txtClientePartitaIvaComplete.Left = 3.75!
        Me.txtClientePartitaIvaComplete.Name = "txtClientePartitaIvaComplete"
        Me.txtClientePartitaIvaComplete.Style = "ddo-char-set: 0; text-align: left; font-weight: normal; font-size: 11.25pt; "
        Me.txtClientePartitaIvaComplete.Text = "Partita Iva"
        Me.txtClientePartitaIvaComplete.Top = 2.125!
        Me.txtClientePartitaIvaComplete.Width = 3.5625!
        '
        'txtClienteCodiceFiscaleComplete
        '
        Me.txtClienteCodiceFiscaleComplete.Border.BottomColor = System.Drawing.Color.Black
        Me.txtClienteCodiceFiscaleComplete.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteCodiceFiscaleComplete.Border.LeftColor = System.Drawing.Color.Black
        Me.txtClienteCodiceFiscaleComplete.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteCodiceFiscaleComplete.Border.RightColor = System.Drawing.Color.Black
        Me.txtClienteCodiceFiscaleComplete.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteCodiceFiscaleComplete.Border.TopColor = System.Drawing.Color.Black
        Me.txtClienteCodiceFiscaleComplete.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteCodiceFiscaleComplete.Height = 0.125!
        Me.txtClienteCodiceFiscaleComplete.Left = 3.75!
        Me.txtClienteCodiceFiscaleComplete.Name = "txtClienteCodiceFiscaleComplete"
        Me.txtClienteCodiceFiscaleComplete.Style = "ddo-char-set: 0; text-align: left; font-weight: normal; font-size: 11.25pt; "
        Me.txtClienteCodiceFiscaleComplete.Text = "CodiceFiscale"
        Me.txtClienteCodiceFiscaleComplete.Top = 2.3125!
        Me.txtClienteCodiceFiscaleComplete.Width = 3.5625!
        '
        'txtSocietaRagioneSociale
        '
        Me.txtSocietaRagioneSociale.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSocietaRagioneSociale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaRagioneSociale.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSocietaRagioneSociale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaRagioneSociale.Border.RightColor = System.Drawing.Color.Black
        Me.txtSocietaRagioneSociale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaRagioneSociale.Border.TopColor = System.Drawing.Color.Black
        Me.txtSocietaRagioneSociale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaRagioneSociale.Height = 0.375!
        Me.txtSocietaRagioneSociale.Left = 0.0!
        Me.txtSocietaRagioneSociale.Name = "txtSocietaRagioneSociale"
        Me.txtSocietaRagioneSociale.Style = "ddo-char-set: 0; font-weight: bold; font-size: 11.25pt; "
        Me.txtSocietaRagioneSociale.Text = "Ragione Sociale"
        Me.txtSocietaRagioneSociale.Top = 0.0!
        Me.txtSocietaRagioneSociale.Visible = False
        Me.txtSocietaRagioneSociale.Width = 3.375!
        '
        'txtSocietaCitta
        '
        Me.txtSocietaCitta.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSocietaCitta.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaCitta.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSocietaCitta.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaCitta.Border.RightColor = System.Drawing.Color.Black
        Me.txtSocietaCitta.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaCitta.Border.TopColor = System.Drawing.Color.Black
        Me.txtSocietaCitta.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaCitta.Height = 0.18!
        Me.txtSocietaCitta.Left = 0.0!
        Me.txtSocietaCitta.Name = "txtSocietaCitta"
        Me.txtSocietaCitta.Style = "ddo-char-set: 0; text-align: left; font-weight: normal; font-size: 11.25pt; "
        Me.txtSocietaCitta.Text = "Città"
        Me.txtSocietaCitta.Top = 0.5625003!
        Me.txtSocietaCitta.Visible = False
        Me.txtSocietaCitta.Width = 3.375!
        '
        'txtSocietaPartitaIva
        '
        Me.txtSocietaPartitaIva.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSocietaPartitaIva.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaPartitaIva.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSocietaPartitaIva.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaPartitaIva.Border.RightColor = System.Drawing.Color.Black
        Me.txtSocietaPartitaIva.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaPartitaIva.Border.TopColor = System.Drawing.Color.Black
        Me.txtSocietaPartitaIva.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaPartitaIva.Height = 0.18!
        Me.txtSocietaPartitaIva.Left = 0.0!
        Me.txtSocietaPartitaIva.Name = "txtSocietaPartitaIva"
        Me.txtSocietaPartitaIva.Style = "ddo-char-set: 0; text-align: left; font-weight: normal; font-size: 11.25pt; "
        Me.txtSocietaPartitaIva.Text = "Partita Iva"
        Me.txtSocietaPartitaIva.Top = 1.0625!
        Me.txtSocietaPartitaIva.Visible = False
        Me.txtSocietaPartitaIva.Width = 3.375!
        '
        'txtSocietaCodiceFiscale
        '
        Me.txtSocietaCodiceFiscale.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSocietaCodiceFiscale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaCodiceFiscale.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSocietaCodiceFiscale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaCodiceFiscale.Border.RightColor = System.Drawing.Color.Black
        Me.txtSocietaCodiceFiscale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaCodiceFiscale.Border.TopColor = System.Drawing.Color.Black
        Me.txtSocietaCodiceFiscale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaCodiceFiscale.Height = 0.18!
        Me.txtSocietaCodiceFiscale.Left = 0.0!
        Me.txtSocietaCodiceFiscale.Name = "txtSocietaCodiceFiscale"
        Me.txtSocietaCodiceFiscale.Style = "ddo-char-set: 0; text-align: left; font-weight: normal; font-size: 11.25pt; "
        Me.txtSocietaCodiceFiscale.Text = "CodiceFiscale"
        Me.txtSocietaCodiceFiscale.Top = 1.25!
        Me.txtSocietaCodiceFiscale.Visible = False
        Me.txtSocietaCodiceFiscale.Width = 3.375!
        '
        'txtSocietaIndirizzo
        '
        Me.txtSocietaIndirizzo.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSocietaIndirizzo.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaIndirizzo.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSocietaIndirizzo.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaIndirizzo.Border.RightColor = System.Drawing.Color.Black
        Me.txtSocietaIndirizzo.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaIndirizzo.Border.TopColor = System.Drawing.Color.Black
        Me.txtSocietaIndirizzo.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaIndirizzo.Height = 0.18!
        Me.txtSocietaIndirizzo.Left = 0.0!
        Me.txtSocietaIndirizzo.Name = "txtSocietaIndirizzo"
        Me.txtSocietaIndirizzo.Style = "ddo-char-set: 0; text-align: left; font-weight: normal; font-size: 11.25pt; "
        Me.txtSocietaIndirizzo.Text = "Indirizzo"
        Me.txtSocietaIndirizzo.Top = 0.375!
        Me.txtSocietaIndirizzo.Visible = False
        Me.txtSocietaIndirizzo.Width = 3.375!
        '
        'txtSocietaRecapiti
        '
        Me.txtSocietaRecapiti.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSocietaRecapiti.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaRecapiti.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSocietaRecapiti.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaRecapiti.Border.RightColor = System.Drawing.Color.Black
        Me.txtSocietaRecapiti.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaRecapiti.Border.TopColor = System.Drawing.Color.Black
        Me.txtSocietaRecapiti.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaRecapiti.Height = 0.18!
        Me.txtSocietaRecapiti.Left = 0.0!
        Me.txtSocietaRecapiti.Name = "txtSocietaRecapiti"
        Me.txtSocietaRecapiti.Style = "ddo-char-set: 0; text-align: left; font-weight: normal; font-size: 11.25pt; "
        Me.txtSocietaRecapiti.Text = "Recapiti"
        Me.txtSocietaRecapiti.Top = 0.8125003!
        Me.txtSocietaRecapiti.Visible = False
        Me.txtSocietaRecapiti.Width = 3.375!
        '
        'txtSocietaEmail
        '
        Me.txtSocietaEmail.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSocietaEmail.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaEmail.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSocietaEmail.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaEmail.Border.RightColor = System.Drawing.Color.Black
        Me.txtSocietaEmail.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaEmail.Border.TopColor = System.Drawing.Color.Black
        Me.txtSocietaEmail.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaEmail.Height = 0.18!
        Me.txtSocietaEmail.Left = 0.0!
        Me.txtSocietaEmail.Name = "txtSocietaEmail"
        Me.txtSocietaEmail.Style = "ddo-char-set: 0; text-align: left; font-weight: normal; font-size: 11.25pt; "
        Me.txtSocietaEmail.Text = "Email"
        Me.txtSocietaEmail.Top = 1.4925!
        Me.txtSocietaEmail.Visible = False
        Me.txtSocietaEmail.Width = 3.4!
        '
        'txtSocietaSitoWeb
        '
        Me.txtSocietaSitoWeb.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSocietaSitoWeb.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaSitoWeb.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSocietaSitoWeb.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaSitoWeb.Border.RightColor = System.Drawing.Color.Black
        Me.txtSocietaSitoWeb.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaSitoWeb.Border.TopColor = System.Drawing.Color.Black
        Me.txtSocietaSitoWeb.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtSocietaSitoWeb.Height = 0.18!
        Me.txtSocietaSitoWeb.Left = 0.0!
        Me.txtSocietaSitoWeb.Name = "txtSocietaSitoWeb"
        Me.txtSocietaSitoWeb.Style = "ddo-char-set: 0; text-align: left; font-weight: normal; font-size: 11.25pt; "
        Me.txtSocietaSitoWeb.Text = "Sito Web"
        Me.txtSocietaSitoWeb.Top = 1.682917!
        Me.txtSocietaSitoWeb.Visible = False
        Me.txtSocietaSitoWeb.Width = 3.375!
        '
        'shapeDocumento
        '
        Me.shapeDocumento.Border.BottomColor = System.Drawing.Color.Black
        Me.shapeDocumento.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapeDocumento.Border.LeftColor = System.Drawing.Color.Black
        Me.shapeDocumento.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapeDocumento.Border.RightColor = System.Drawing.Color.Black
        Me.shapeDocumento.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapeDocumento.Border.TopColor = System.Drawing.Color.Black
        Me.shapeDocumento.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapeDocumento.Height = 0.75!
        Me.shapeDocumento.Left = 3.6875!
        Me.shapeDocumento.LineColor = System.Drawing.Color.Gray
        Me.shapeDocumento.Name = "shapeDocumento"
        Me.shapeDocumento.RoundingRadius = 35.0!
        Me.shapeDocumento.Style = DataDynamics.ActiveReports.ShapeType.RoundRect
        Me.shapeDocumento.Top = 0.0!
        Me.shapeDocumento.Width = 3.6875!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.shapeDdtTrasporto, Me.txtConducente, Me.txtDestinatario})
        Me.GroupFooter1.Height = 0.65625!
        Me.GroupFooter1.Name = "GroupFooter1"
        Me.GroupFooter1.Visible = False
        '
        'shapeDdtTrasporto
        '
        Me.shapeDdtTrasporto.Border.BottomColor = System.Drawing.Color.Black
        Me.shapeDdtTrasporto.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapeDdtTrasporto.Border.LeftColor = System.Drawing.Color.Black
        Me.shapeDdtTrasporto.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapeDdtTrasporto.Border.RightColor = System.Drawing.Color.Black
        Me.shapeDdtTrasporto.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapeDdtTrasporto.Border.TopColor = System.Drawing.Color.Black
        Me.shapeDdtTrasporto.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.shapeDdtTrasporto.Height = 0.625!
        Me.shapeDdtTrasporto.Left = 0.0!
        Me.shapeDdtTrasporto.LineColor = System.Drawing.Color.Gray
        Me.shapeDdtTrasporto.Name = "shapeDdtTrasporto"
        Me.shapeDdtTrasporto.RoundingRadius = 35.0!
        Me.shapeDdtTrasporto.Style = DataDynamics.ActiveReports.ShapeType.RoundRect
        Me.shapeDdtTrasporto.Top = 0.0!
        Me.shapeDdtTrasporto.Width = 7.5625!
        '
        'txtConducente
        '
        Me.txtConducente.Border.BottomColor = System.Drawing.Color.Black
        Me.txtConducente.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtConducente.Border.LeftColor = System.Drawing.Color.Black
        Me.txtConducente.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtConducente.Border.RightColor = System.Drawing.Color.Black
        Me.txtConducente.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtConducente.Border.TopColor = System.Drawing.Color.Black
        Me.txtConducente.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtConducente.Height = 0.1875!
        Me.txtConducente.Left = 0.1875!
        Me.txtConducente.Name = "txtConducente"
        Me.txtConducente.Style = "ddo-char-set: 0; text-align: left; font-weight: normal; font-size: 11.25pt; "
        Me.txtConducente.Text = "Firma Conducente"
        Me.txtConducente.Top = 0.0625!
        Me.txtConducente.Width = 1.5!
        '
        'txtDestinatario
        '
        Me.txtDestinatario.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDestinatario.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtDestinatario.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDestinatario.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtDestinatario.Border.RightColor = System.Drawing.Color.Black
        Me.txtDestinatario.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtDestinatario.Border.TopColor = System.Drawing.Color.Black
        Me.txtDestinatario.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtDestinatario.Height = 0.1875!
        Me.txtDestinatario.Left = 5.1875!
        Me.txtDestinatario.Name = "txtDestinatario"
        Me.txtDestinatario.Style = "ddo-char-set: 0; text-align: left; font-weight: normal; font-size: 11.25pt; "
        Me.txtDestinatario.Text = "Firma Destinatario"
        Me.txtDestinatario.Top = 0.0625!
        Me.txtDestinatario.Width = 1.5!
        '
        'txtClienteCodiceDestinatario
        '
        Me.txtClienteCodiceDestinatario.Border.BottomColor = System.Drawing.Color.Black
        Me.txtClienteCodiceDestinatario.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteCodiceDestinatario.Border.LeftColor = System.Drawing.Color.Black
        Me.txtClienteCodiceDestinatario.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteCodiceDestinatario.Border.RightColor = System.Drawing.Color.Black
        Me.txtClienteCodiceDestinatario.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteCodiceDestinatario.Border.TopColor = System.Drawing.Color.Black
        Me.txtClienteCodiceDestinatario.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtClienteCodiceDestinatario.Height = 0.125!
        Me.txtClienteCodiceDestinatario.Left = 3.75!
        Me.txtClienteCodiceDestinatario.Name = "txtClienteCodiceDestinatario"
        Me.txtClienteCodiceDestinatario.Style = "ddo-char-set: 0; text-align: left; font-weight: normal; font-size: 11.25pt; "
        Me.txtClienteCodiceDestinatario.Text = "CodiceDestinatario"
        Me.txtClienteCodiceDestinatario.Top = 2.53125!
        Me.txtClienteCodiceDestinatario.Width = 3.5625!
        '
        'Fatture_New
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.69!
        Me.PageSettings.PaperWidth = 8.27!
        Me.PrintWidth = 7.604167!
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: nor" & _
                    "mal; font-size: 10pt; color: Black; ", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: itali" & _
                    "c; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
        CType(Me.txtCorpoDocumentoOLD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDescrizione, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMaterialeDescrizione, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMaterialeQuantita, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMaterialeImportoUnitario, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMaterialeImportoTotale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMaterialeSconto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPagamento, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRitenutaDicitura, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDimensioningDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMaterialeCodiceIva, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDataDocumento, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNumeroDocumento, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClienteRagioneSociale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClienteIndirizzo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClienteCittaComplete, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientePartitaIvaComplete, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClienteCodiceFiscaleComplete, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSocietaRagioneSociale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSocietaCitta, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSocietaPartitaIva, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSocietaCodiceFiscale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSocietaIndirizzo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSocietaRecapiti, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSocietaEmail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSocietaSitoWeb, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConducente, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDestinatario, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClienteCodiceDestinatario, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
