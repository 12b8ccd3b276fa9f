<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Clienti_New
    Inherits DataDynamics.ActiveReports.ActiveReport3

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private WithEvents PageHeader1 As DataDynamics.ActiveReports.PageHeader
    Private WithEvents Detail1 As DataDynamics.ActiveReports.Detail
    Private WithEvents PageFooter1 As DataDynamics.ActiveReports.PageFooter

    'NOTA: la procedura che segue è richiesta da Progettazione componenti
    'Può essere modificata in Progettazione componenti.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Clienti_New))
        Me.PageHeader1 = New DataDynamics.ActiveReports.PageHeader
        Me.Detail1 = New DataDynamics.ActiveReports.Detail
        Me.PageFooter1 = New DataDynamics.ActiveReports.PageFooter
        Me.lblRagioneSociale = New DataDynamics.ActiveReports.Label
        Me.txtRagioneSociale = New DataDynamics.ActiveReports.TextBox
        Me.lblCodiceFiscale = New DataDynamics.ActiveReports.Label
        Me.txtCodiceFiscale = New DataDynamics.ActiveReports.TextBox
        Me.txtPartitaIva = New DataDynamics.ActiveReports.TextBox
        Me.lblPartitaIva = New DataDynamics.ActiveReports.Label
        Me.lblIndirizzo = New DataDynamics.ActiveReports.Label
        Me.txtIndirizzo = New DataDynamics.ActiveReports.TextBox
        Me.lblCap = New DataDynamics.ActiveReports.Label
        Me.txtCap = New DataDynamics.ActiveReports.TextBox
        Me.lblCitta = New DataDynamics.ActiveReports.Label
        Me.txtCitta = New DataDynamics.ActiveReports.TextBox
        Me.lblProvincia = New DataDynamics.ActiveReports.Label
        Me.txtProvincia = New DataDynamics.ActiveReports.TextBox
        Me.lblTelefono = New DataDynamics.ActiveReports.Label
        Me.txtTelefono = New DataDynamics.ActiveReports.TextBox
        Me.lblFax = New DataDynamics.ActiveReports.Label
        Me.txtFax = New DataDynamics.ActiveReports.TextBox
        Me.lblRiferimento = New DataDynamics.ActiveReports.Label
        Me.txtRiferimento = New DataDynamics.ActiveReports.TextBox
        Me.lblMail = New DataDynamics.ActiveReports.Label
        Me.txtMail = New DataDynamics.ActiveReports.TextBox
        Me.lblImportoVisita = New DataDynamics.ActiveReports.Label
        Me.txtImportoVisita = New DataDynamics.ActiveReports.TextBox
        Me.lblImportoFisso = New DataDynamics.ActiveReports.Label
        Me.txtImportoFisso = New DataDynamics.ActiveReports.TextBox
        Me.lblNote = New DataDynamics.ActiveReports.Label
        Me.txtNote = New DataDynamics.ActiveReports.TextBox
        Me.lblPagamento = New DataDynamics.ActiveReports.Label
        Me.txtPagamento = New DataDynamics.ActiveReports.TextBox
        Me.GroupHeader1 = New DataDynamics.ActiveReports.GroupHeader
        Me.GroupFooter1 = New DataDynamics.ActiveReports.GroupFooter
        Me.LineChiusura = New DataDynamics.ActiveReports.Line
        CType(Me.lblRagioneSociale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRagioneSociale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCodiceFiscale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCodiceFiscale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPartitaIva, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPartitaIva, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblIndirizzo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIndirizzo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCap, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCap, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCitta, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCitta, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblProvincia, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProvincia, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTelefono, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTelefono, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblFax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRiferimento, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRiferimento, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblImportoVisita, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtImportoVisita, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblImportoFisso, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtImportoFisso, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblNote, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNote, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPagamento, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPagamento, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.Height = 0.25!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0!
        Me.Detail1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.lblRagioneSociale, Me.txtRagioneSociale, Me.lblCodiceFiscale, Me.txtCodiceFiscale, Me.txtPartitaIva, Me.lblPartitaIva, Me.lblIndirizzo, Me.txtIndirizzo, Me.lblCap, Me.txtCap, Me.lblCitta, Me.txtCitta, Me.lblProvincia, Me.txtProvincia, Me.lblTelefono, Me.txtTelefono, Me.lblFax, Me.txtFax, Me.lblRiferimento, Me.txtRiferimento, Me.lblMail, Me.txtMail, Me.lblImportoVisita, Me.txtImportoVisita, Me.lblImportoFisso, Me.txtImportoFisso, Me.lblNote, Me.txtNote, Me.lblPagamento, Me.txtPagamento})
        Me.Detail1.Height = 2.489583!
        Me.Detail1.Name = "Detail1"
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0.25!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'lblRagioneSociale
        '
        Me.lblRagioneSociale.Border.BottomColor = System.Drawing.Color.Black
        Me.lblRagioneSociale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRagioneSociale.Border.LeftColor = System.Drawing.Color.Black
        Me.lblRagioneSociale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRagioneSociale.Border.RightColor = System.Drawing.Color.Black
        Me.lblRagioneSociale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRagioneSociale.Border.TopColor = System.Drawing.Color.Black
        Me.lblRagioneSociale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRagioneSociale.Height = 0.1875!
        Me.lblRagioneSociale.HyperLink = Nothing
        Me.lblRagioneSociale.Left = 0.0625!
        Me.lblRagioneSociale.Name = "lblRagioneSociale"
        Me.lblRagioneSociale.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblRagioneSociale.Text = "Ragione Sociale"
        Me.lblRagioneSociale.Top = 0.0625!
        Me.lblRagioneSociale.Width = 1.4!
        '
        'txtRagioneSociale
        '
        Me.txtRagioneSociale.Border.BottomColor = System.Drawing.Color.Black
        Me.txtRagioneSociale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRagioneSociale.Border.LeftColor = System.Drawing.Color.Black
        Me.txtRagioneSociale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRagioneSociale.Border.RightColor = System.Drawing.Color.Black
        Me.txtRagioneSociale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRagioneSociale.Border.TopColor = System.Drawing.Color.Black
        Me.txtRagioneSociale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRagioneSociale.Height = 0.1875!
        Me.txtRagioneSociale.Left = 1.5!
        Me.txtRagioneSociale.Name = "txtRagioneSociale"
        Me.txtRagioneSociale.Style = ""
        Me.txtRagioneSociale.Text = "Ragione Sociale"
        Me.txtRagioneSociale.Top = 0.0625!
        Me.txtRagioneSociale.Width = 5.375!
        '
        'lblCodiceFiscale
        '
        Me.lblCodiceFiscale.Border.BottomColor = System.Drawing.Color.Black
        Me.lblCodiceFiscale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCodiceFiscale.Border.LeftColor = System.Drawing.Color.Black
        Me.lblCodiceFiscale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCodiceFiscale.Border.RightColor = System.Drawing.Color.Black
        Me.lblCodiceFiscale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCodiceFiscale.Border.TopColor = System.Drawing.Color.Black
        Me.lblCodiceFiscale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCodiceFiscale.Height = 0.1875!
        Me.lblCodiceFiscale.HyperLink = Nothing
        Me.lblCodiceFiscale.Left = 0.0625!
        Me.lblCodiceFiscale.Name = "lblCodiceFiscale"
        Me.lblCodiceFiscale.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblCodiceFiscale.Text = "Codice Fiscale"
        Me.lblCodiceFiscale.Top = 0.28125!
        Me.lblCodiceFiscale.Width = 1.4!
        '
        'txtCodiceFiscale
        '
        Me.txtCodiceFiscale.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCodiceFiscale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCodiceFiscale.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCodiceFiscale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCodiceFiscale.Border.RightColor = System.Drawing.Color.Black
        Me.txtCodiceFiscale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCodiceFiscale.Border.TopColor = System.Drawing.Color.Black
        Me.txtCodiceFiscale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCodiceFiscale.Height = 0.1875!
        Me.txtCodiceFiscale.Left = 1.5!
        Me.txtCodiceFiscale.Name = "txtCodiceFiscale"
        Me.txtCodiceFiscale.Style = ""
        Me.txtCodiceFiscale.Text = "Codice Fiscale"
        Me.txtCodiceFiscale.Top = 0.28125!
        Me.txtCodiceFiscale.Width = 1.9!
        '
        'txtPartitaIva
        '
        Me.txtPartitaIva.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPartitaIva.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtPartitaIva.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPartitaIva.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtPartitaIva.Border.RightColor = System.Drawing.Color.Black
        Me.txtPartitaIva.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtPartitaIva.Border.TopColor = System.Drawing.Color.Black
        Me.txtPartitaIva.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtPartitaIva.Height = 0.1875!
        Me.txtPartitaIva.Left = 5.010417!
        Me.txtPartitaIva.Name = "txtPartitaIva"
        Me.txtPartitaIva.Style = ""
        Me.txtPartitaIva.Text = "Partita Iva"
        Me.txtPartitaIva.Top = 0.28125!
        Me.txtPartitaIva.Width = 1.9!
        '
        'lblPartitaIva
        '
        Me.lblPartitaIva.Border.BottomColor = System.Drawing.Color.Black
        Me.lblPartitaIva.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblPartitaIva.Border.LeftColor = System.Drawing.Color.Black
        Me.lblPartitaIva.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblPartitaIva.Border.RightColor = System.Drawing.Color.Black
        Me.lblPartitaIva.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblPartitaIva.Border.TopColor = System.Drawing.Color.Black
        Me.lblPartitaIva.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblPartitaIva.Height = 0.1875!
        Me.lblPartitaIva.HyperLink = Nothing
        Me.lblPartitaIva.Left = 3.572917!
        Me.lblPartitaIva.Name = "lblPartitaIva"
        Me.lblPartitaIva.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblPartitaIva.Text = "Partita Iva"
        Me.lblPartitaIva.Top = 0.28125!
        Me.lblPartitaIva.Width = 1.4!
        '
        'lblIndirizzo
        '
        Me.lblIndirizzo.Border.BottomColor = System.Drawing.Color.Black
        Me.lblIndirizzo.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblIndirizzo.Border.LeftColor = System.Drawing.Color.Black
        Me.lblIndirizzo.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblIndirizzo.Border.RightColor = System.Drawing.Color.Black
        Me.lblIndirizzo.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblIndirizzo.Border.TopColor = System.Drawing.Color.Black
        Me.lblIndirizzo.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblIndirizzo.Height = 0.1875!
        Me.lblIndirizzo.HyperLink = Nothing
        Me.lblIndirizzo.Left = 0.0625!
        Me.lblIndirizzo.Name = "lblIndirizzo"
        Me.lblIndirizzo.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblIndirizzo.Text = "Indirizzo"
        Me.lblIndirizzo.Top = 0.5!
        Me.lblIndirizzo.Width = 1.4!
        '
        'txtIndirizzo
        '
        Me.txtIndirizzo.Border.BottomColor = System.Drawing.Color.Black
        Me.txtIndirizzo.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtIndirizzo.Border.LeftColor = System.Drawing.Color.Black
        Me.txtIndirizzo.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtIndirizzo.Border.RightColor = System.Drawing.Color.Black
        Me.txtIndirizzo.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtIndirizzo.Border.TopColor = System.Drawing.Color.Black
        Me.txtIndirizzo.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtIndirizzo.Height = 0.1875!
        Me.txtIndirizzo.Left = 1.5!
        Me.txtIndirizzo.Name = "txtIndirizzo"
        Me.txtIndirizzo.Style = ""
        Me.txtIndirizzo.Text = "Indirizzo"
        Me.txtIndirizzo.Top = 0.5!
        Me.txtIndirizzo.Width = 3.4375!
        '
        'lblCap
        '
        Me.lblCap.Border.BottomColor = System.Drawing.Color.Black
        Me.lblCap.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCap.Border.LeftColor = System.Drawing.Color.Black
        Me.lblCap.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCap.Border.RightColor = System.Drawing.Color.Black
        Me.lblCap.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCap.Border.TopColor = System.Drawing.Color.Black
        Me.lblCap.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCap.Height = 0.1875!
        Me.lblCap.HyperLink = Nothing
        Me.lblCap.Left = 5.010417!
        Me.lblCap.Name = "lblCap"
        Me.lblCap.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblCap.Text = "Cap"
        Me.lblCap.Top = 0.5!
        Me.lblCap.Width = 1.1875!
        '
        'txtCap
        '
        Me.txtCap.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCap.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCap.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCap.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCap.Border.RightColor = System.Drawing.Color.Black
        Me.txtCap.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCap.Border.TopColor = System.Drawing.Color.Black
        Me.txtCap.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCap.Height = 0.1875!
        Me.txtCap.Left = 6.222917!
        Me.txtCap.Name = "txtCap"
        Me.txtCap.Style = ""
        Me.txtCap.Text = "Cap"
        Me.txtCap.Top = 0.5!
        Me.txtCap.Width = 0.6875!
        '
        'lblCitta
        '
        Me.lblCitta.Border.BottomColor = System.Drawing.Color.Black
        Me.lblCitta.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCitta.Border.LeftColor = System.Drawing.Color.Black
        Me.lblCitta.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCitta.Border.RightColor = System.Drawing.Color.Black
        Me.lblCitta.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCitta.Border.TopColor = System.Drawing.Color.Black
        Me.lblCitta.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblCitta.Height = 0.1875!
        Me.lblCitta.HyperLink = Nothing
        Me.lblCitta.Left = 0.0625!
        Me.lblCitta.Name = "lblCitta"
        Me.lblCitta.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblCitta.Text = "Citta"
        Me.lblCitta.Top = 0.71875!
        Me.lblCitta.Width = 1.4!
        '
        'txtCitta
        '
        Me.txtCitta.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCitta.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCitta.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCitta.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCitta.Border.RightColor = System.Drawing.Color.Black
        Me.txtCitta.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCitta.Border.TopColor = System.Drawing.Color.Black
        Me.txtCitta.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtCitta.Height = 0.1875!
        Me.txtCitta.Left = 1.5!
        Me.txtCitta.Name = "txtCitta"
        Me.txtCitta.Style = ""
        Me.txtCitta.Text = "Citta"
        Me.txtCitta.Top = 0.71875!
        Me.txtCitta.Width = 3.4375!
        '
        'lblProvincia
        '
        Me.lblProvincia.Border.BottomColor = System.Drawing.Color.Black
        Me.lblProvincia.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblProvincia.Border.LeftColor = System.Drawing.Color.Black
        Me.lblProvincia.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblProvincia.Border.RightColor = System.Drawing.Color.Black
        Me.lblProvincia.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblProvincia.Border.TopColor = System.Drawing.Color.Black
        Me.lblProvincia.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblProvincia.Height = 0.1875!
        Me.lblProvincia.HyperLink = Nothing
        Me.lblProvincia.Left = 5.010417!
        Me.lblProvincia.Name = "lblProvincia"
        Me.lblProvincia.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblProvincia.Text = "Provincia"
        Me.lblProvincia.Top = 0.71875!
        Me.lblProvincia.Width = 1.1875!
        '
        'txtProvincia
        '
        Me.txtProvincia.Border.BottomColor = System.Drawing.Color.Black
        Me.txtProvincia.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtProvincia.Border.LeftColor = System.Drawing.Color.Black
        Me.txtProvincia.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtProvincia.Border.RightColor = System.Drawing.Color.Black
        Me.txtProvincia.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtProvincia.Border.TopColor = System.Drawing.Color.Black
        Me.txtProvincia.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtProvincia.Height = 0.1875!
        Me.txtProvincia.Left = 6.222917!
        Me.txtProvincia.Name = "txtProvincia"
        Me.txtProvincia.Style = ""
        Me.txtProvincia.Text = "Provincia"
        Me.txtProvincia.Top = 0.71875!
        Me.txtProvincia.Width = 0.6875!
        '
        'lblTelefono
        '
        Me.lblTelefono.Border.BottomColor = System.Drawing.Color.Black
        Me.lblTelefono.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblTelefono.Border.LeftColor = System.Drawing.Color.Black
        Me.lblTelefono.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblTelefono.Border.RightColor = System.Drawing.Color.Black
        Me.lblTelefono.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblTelefono.Border.TopColor = System.Drawing.Color.Black
        Me.lblTelefono.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblTelefono.Height = 0.1875!
        Me.lblTelefono.HyperLink = Nothing
        Me.lblTelefono.Left = 0.0625!
        Me.lblTelefono.Name = "lblTelefono"
        Me.lblTelefono.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblTelefono.Text = "Telefono"
        Me.lblTelefono.Top = 0.9375!
        Me.lblTelefono.Width = 1.4!
        '
        'txtTelefono
        '
        Me.txtTelefono.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTelefono.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtTelefono.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTelefono.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtTelefono.Border.RightColor = System.Drawing.Color.Black
        Me.txtTelefono.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtTelefono.Border.TopColor = System.Drawing.Color.Black
        Me.txtTelefono.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtTelefono.Height = 0.1875!
        Me.txtTelefono.Left = 1.5!
        Me.txtTelefono.Name = "txtTelefono"
        Me.txtTelefono.Style = ""
        Me.txtTelefono.Text = "Telefono"
        Me.txtTelefono.Top = 0.9375!
        Me.txtTelefono.Width = 1.9!
        '
        'lblFax
        '
        Me.lblFax.Border.BottomColor = System.Drawing.Color.Black
        Me.lblFax.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFax.Border.LeftColor = System.Drawing.Color.Black
        Me.lblFax.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFax.Border.RightColor = System.Drawing.Color.Black
        Me.lblFax.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFax.Border.TopColor = System.Drawing.Color.Black
        Me.lblFax.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblFax.Height = 0.1875!
        Me.lblFax.HyperLink = Nothing
        Me.lblFax.Left = 3.5625!
        Me.lblFax.Name = "lblFax"
        Me.lblFax.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblFax.Text = "Fax"
        Me.lblFax.Top = 0.9375!
        Me.lblFax.Width = 1.4!
        '
        'txtFax
        '
        Me.txtFax.Border.BottomColor = System.Drawing.Color.Black
        Me.txtFax.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFax.Border.LeftColor = System.Drawing.Color.Black
        Me.txtFax.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFax.Border.RightColor = System.Drawing.Color.Black
        Me.txtFax.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFax.Border.TopColor = System.Drawing.Color.Black
        Me.txtFax.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtFax.Height = 0.1875!
        Me.txtFax.Left = 5.0!
        Me.txtFax.Name = "txtFax"
        Me.txtFax.Style = ""
        Me.txtFax.Text = "Fax"
        Me.txtFax.Top = 0.9375!
        Me.txtFax.Width = 1.9!
        '
        'lblRiferimento
        '
        Me.lblRiferimento.Border.BottomColor = System.Drawing.Color.Black
        Me.lblRiferimento.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiferimento.Border.LeftColor = System.Drawing.Color.Black
        Me.lblRiferimento.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiferimento.Border.RightColor = System.Drawing.Color.Black
        Me.lblRiferimento.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiferimento.Border.TopColor = System.Drawing.Color.Black
        Me.lblRiferimento.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblRiferimento.Height = 0.1875!
        Me.lblRiferimento.HyperLink = Nothing
        Me.lblRiferimento.Left = 0.0625!
        Me.lblRiferimento.Name = "lblRiferimento"
        Me.lblRiferimento.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblRiferimento.Text = "Riferimento"
        Me.lblRiferimento.Top = 1.15625!
        Me.lblRiferimento.Width = 1.4!
        '
        'txtRiferimento
        '
        Me.txtRiferimento.Border.BottomColor = System.Drawing.Color.Black
        Me.txtRiferimento.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRiferimento.Border.LeftColor = System.Drawing.Color.Black
        Me.txtRiferimento.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRiferimento.Border.RightColor = System.Drawing.Color.Black
        Me.txtRiferimento.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRiferimento.Border.TopColor = System.Drawing.Color.Black
        Me.txtRiferimento.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtRiferimento.Height = 0.1875!
        Me.txtRiferimento.Left = 1.5!
        Me.txtRiferimento.Name = "txtRiferimento"
        Me.txtRiferimento.Style = ""
        Me.txtRiferimento.Text = "Riferimento"
        Me.txtRiferimento.Top = 1.15625!
        Me.txtRiferimento.Width = 5.375!
        '
        'lblMail
        '
        Me.lblMail.Border.BottomColor = System.Drawing.Color.Black
        Me.lblMail.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMail.Border.LeftColor = System.Drawing.Color.Black
        Me.lblMail.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMail.Border.RightColor = System.Drawing.Color.Black
        Me.lblMail.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMail.Border.TopColor = System.Drawing.Color.Black
        Me.lblMail.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblMail.Height = 0.1875!
        Me.lblMail.HyperLink = Nothing
        Me.lblMail.Left = 0.0625!
        Me.lblMail.Name = "lblMail"
        Me.lblMail.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblMail.Text = "Mail"
        Me.lblMail.Top = 1.375!
        Me.lblMail.Width = 1.4!
        '
        'txtMail
        '
        Me.txtMail.Border.BottomColor = System.Drawing.Color.Black
        Me.txtMail.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMail.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMail.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMail.Border.RightColor = System.Drawing.Color.Black
        Me.txtMail.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMail.Border.TopColor = System.Drawing.Color.Black
        Me.txtMail.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMail.Height = 0.1875!
        Me.txtMail.Left = 1.5!
        Me.txtMail.Name = "txtMail"
        Me.txtMail.Style = ""
        Me.txtMail.Text = "Mail"
        Me.txtMail.Top = 1.375!
        Me.txtMail.Width = 5.375!
        '
        'lblImportoVisita
        '
        Me.lblImportoVisita.Border.BottomColor = System.Drawing.Color.Black
        Me.lblImportoVisita.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImportoVisita.Border.LeftColor = System.Drawing.Color.Black
        Me.lblImportoVisita.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImportoVisita.Border.RightColor = System.Drawing.Color.Black
        Me.lblImportoVisita.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImportoVisita.Border.TopColor = System.Drawing.Color.Black
        Me.lblImportoVisita.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImportoVisita.Height = 0.1875!
        Me.lblImportoVisita.HyperLink = Nothing
        Me.lblImportoVisita.Left = 0.0625!
        Me.lblImportoVisita.Name = "lblImportoVisita"
        Me.lblImportoVisita.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblImportoVisita.Text = "Importo Visita"
        Me.lblImportoVisita.Top = 1.59375!
        Me.lblImportoVisita.Width = 2.3!
        '
        'txtImportoVisita
        '
        Me.txtImportoVisita.Border.BottomColor = System.Drawing.Color.Black
        Me.txtImportoVisita.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImportoVisita.Border.LeftColor = System.Drawing.Color.Black
        Me.txtImportoVisita.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImportoVisita.Border.RightColor = System.Drawing.Color.Black
        Me.txtImportoVisita.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImportoVisita.Border.TopColor = System.Drawing.Color.Black
        Me.txtImportoVisita.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImportoVisita.Height = 0.1875!
        Me.txtImportoVisita.Left = 2.4!
        Me.txtImportoVisita.Name = "txtImportoVisita"
        Me.txtImportoVisita.Style = "text-align: right; "
        Me.txtImportoVisita.Text = "Importo Visita"
        Me.txtImportoVisita.Top = 1.59375!
        Me.txtImportoVisita.Width = 1.0!
        '
        'lblImportoFisso
        '
        Me.lblImportoFisso.Border.BottomColor = System.Drawing.Color.Black
        Me.lblImportoFisso.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImportoFisso.Border.LeftColor = System.Drawing.Color.Black
        Me.lblImportoFisso.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImportoFisso.Border.RightColor = System.Drawing.Color.Black
        Me.lblImportoFisso.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImportoFisso.Border.TopColor = System.Drawing.Color.Black
        Me.lblImportoFisso.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblImportoFisso.Height = 0.1875!
        Me.lblImportoFisso.HyperLink = Nothing
        Me.lblImportoFisso.Left = 0.0625!
        Me.lblImportoFisso.Name = "lblImportoFisso"
        Me.lblImportoFisso.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblImportoFisso.Text = "Importo Fisso"
        Me.lblImportoFisso.Top = 1.8125!
        Me.lblImportoFisso.Width = 2.3!
        '
        'txtImportoFisso
        '
        Me.txtImportoFisso.Border.BottomColor = System.Drawing.Color.Black
        Me.txtImportoFisso.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImportoFisso.Border.LeftColor = System.Drawing.Color.Black
        Me.txtImportoFisso.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImportoFisso.Border.RightColor = System.Drawing.Color.Black
        Me.txtImportoFisso.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImportoFisso.Border.TopColor = System.Drawing.Color.Black
        Me.txtImportoFisso.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtImportoFisso.Height = 0.1875!
        Me.txtImportoFisso.Left = 2.4!
        Me.txtImportoFisso.Name = "txtImportoFisso"
        Me.txtImportoFisso.Style = "text-align: right; "
        Me.txtImportoFisso.Text = "Importo Fisso"
        Me.txtImportoFisso.Top = 1.8125!
        Me.txtImportoFisso.Width = 1.0!
        '
        'lblNote
        '
        Me.lblNote.Border.BottomColor = System.Drawing.Color.Black
        Me.lblNote.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblNote.Border.LeftColor = System.Drawing.Color.Black
        Me.lblNote.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblNote.Border.RightColor = System.Drawing.Color.Black
        Me.lblNote.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblNote.Border.TopColor = System.Drawing.Color.Black
        Me.lblNote.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblNote.Height = 0.1875!
        Me.lblNote.HyperLink = Nothing
        Me.lblNote.Left = 0.0625!
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblNote.Text = "Note"
        Me.lblNote.Top = 2.03125!
        Me.lblNote.Width = 1.4!
        '
        'txtNote
        '
        Me.txtNote.Border.BottomColor = System.Drawing.Color.Black
        Me.txtNote.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtNote.Border.LeftColor = System.Drawing.Color.Black
        Me.txtNote.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtNote.Border.RightColor = System.Drawing.Color.Black
        Me.txtNote.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtNote.Border.TopColor = System.Drawing.Color.Black
        Me.txtNote.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtNote.Height = 0.1875!
        Me.txtNote.Left = 1.5!
        Me.txtNote.Name = "txtNote"
        Me.txtNote.Style = ""
        Me.txtNote.Text = "Note"
        Me.txtNote.Top = 2.03125!
        Me.txtNote.Width = 5.375!
        '
        'lblPagamento
        '
        Me.lblPagamento.Border.BottomColor = System.Drawing.Color.Black
        Me.lblPagamento.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblPagamento.Border.LeftColor = System.Drawing.Color.Black
        Me.lblPagamento.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblPagamento.Border.RightColor = System.Drawing.Color.Black
        Me.lblPagamento.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblPagamento.Border.TopColor = System.Drawing.Color.Black
        Me.lblPagamento.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.lblPagamento.Height = 0.1875!
        Me.lblPagamento.HyperLink = Nothing
        Me.lblPagamento.Left = 0.0625!
        Me.lblPagamento.Name = "lblPagamento"
        Me.lblPagamento.Style = "ddo-char-set: 0; text-align: left; font-weight: bold; font-size: 9.75pt; "
        Me.lblPagamento.Text = "Pagamento"
        Me.lblPagamento.Top = 2.25!
        Me.lblPagamento.Width = 1.4!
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
        Me.txtPagamento.Left = 1.5!
        Me.txtPagamento.Name = "txtPagamento"
        Me.txtPagamento.Style = ""
        Me.txtPagamento.Text = "Pagamento"
        Me.txtPagamento.Top = 2.25!
        Me.txtPagamento.Width = 5.375!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Height = 0!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.Visible = False
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.LineChiusura})
        Me.GroupFooter1.Height = 0.3229167!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'LineChiusura
        '
        Me.LineChiusura.Border.BottomColor = System.Drawing.Color.Black
        Me.LineChiusura.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.LineChiusura.Border.LeftColor = System.Drawing.Color.Black
        Me.LineChiusura.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.LineChiusura.Border.RightColor = System.Drawing.Color.Black
        Me.LineChiusura.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.LineChiusura.Border.TopColor = System.Drawing.Color.Black
        Me.LineChiusura.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.LineChiusura.Height = 0!
        Me.LineChiusura.Left = 0.06!
        Me.LineChiusura.LineWeight = 1.0!
        Me.LineChiusura.Name = "LineChiusura"
        Me.LineChiusura.Top = 0!
        Me.LineChiusura.Width = 6.94!
        Me.LineChiusura.X1 = 0.06!
        Me.LineChiusura.X2 = 7.0!
        Me.LineChiusura.Y1 = 0!
        Me.LineChiusura.Y2 = 0!
        '
        'Clienti_New
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.69!
        Me.PageSettings.PaperWidth = 8.27!
        Me.PrintWidth = 7.03125!
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; font" & _
                    "-size: 10pt; color: Black; ", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ital" & _
                    "ic; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
        CType(Me.lblRagioneSociale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRagioneSociale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCodiceFiscale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCodiceFiscale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPartitaIva, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPartitaIva, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblIndirizzo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtIndirizzo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCap, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCap, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCitta, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCitta, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblProvincia, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProvincia, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTelefono, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTelefono, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblFax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRiferimento, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRiferimento, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblImportoVisita, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtImportoVisita, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblImportoFisso, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtImportoFisso, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblNote, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNote, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPagamento, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPagamento, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents lblRagioneSociale As DataDynamics.ActiveReports.Label
    Friend WithEvents txtRagioneSociale As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblCodiceFiscale As DataDynamics.ActiveReports.Label
    Friend WithEvents txtCodiceFiscale As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtPartitaIva As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblPartitaIva As DataDynamics.ActiveReports.Label
    Friend WithEvents lblIndirizzo As DataDynamics.ActiveReports.Label
    Friend WithEvents txtIndirizzo As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblCap As DataDynamics.ActiveReports.Label
    Friend WithEvents txtCap As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblCitta As DataDynamics.ActiveReports.Label
    Friend WithEvents txtCitta As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblProvincia As DataDynamics.ActiveReports.Label
    Friend WithEvents txtProvincia As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblTelefono As DataDynamics.ActiveReports.Label
    Friend WithEvents txtTelefono As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblFax As DataDynamics.ActiveReports.Label
    Friend WithEvents txtFax As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblRiferimento As DataDynamics.ActiveReports.Label
    Friend WithEvents txtRiferimento As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblMail As DataDynamics.ActiveReports.Label
    Friend WithEvents txtMail As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblImportoVisita As DataDynamics.ActiveReports.Label
    Friend WithEvents txtImportoVisita As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblImportoFisso As DataDynamics.ActiveReports.Label
    Friend WithEvents txtImportoFisso As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblNote As DataDynamics.ActiveReports.Label
    Friend WithEvents txtNote As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblPagamento As DataDynamics.ActiveReports.Label
    Friend WithEvents txtPagamento As DataDynamics.ActiveReports.TextBox
    Friend WithEvents GroupHeader1 As DataDynamics.ActiveReports.GroupHeader
    Friend WithEvents GroupFooter1 As DataDynamics.ActiveReports.GroupFooter
    Friend WithEvents LineChiusura As DataDynamics.ActiveReports.Line
End Class
