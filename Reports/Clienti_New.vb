Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
Imports Configurazioni
Imports FunzioniComuni

Public Class Clienti_New
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' Used only to repeat "0" when building the decimal part of the amount format.
    ''' </summary>
    Private ReadOnly FunzioniStringhe As New FormattaStringhe()

    ''' <summary>
    ''' Never printed; it holds the shared font, and MeasureText sizes each run-time label to its
    ''' text.
    ''' </summary>
    Private ReadOnly PageStd As New Page()
    ''' <summary>
    ''' Stays 0 until ReportStart computes it, so the right-aligned controls depend on ReportStart
    ''' running first.
    ''' </summary>
    Private PageStdWidth As Single = 0F
    Private ReadOnly lblPage As New Label()

    Private Sub PageFooter1_BeforePrint(sender As Object, e As EventArgs) Handles PageFooter1.BeforePrint
        ' The footer label is rebuilt on every page from the two hidden counters, e.g. "3 / 12".
        Dim str As Label = Me.lblPage
        str.Text = txtPage.Text + " / " + txtPagesTotal.Text
        ' Widening the measured text by 30% leaves room so the text is not clipped; setting Width
        ' before Left keeps the right edge on PageStdWidth.
        str.Width = CSng(PageStd.MeasureText(str.Text).Width * 1.3)
        str.Left = PageStdWidth - str.Width
        str = Nothing
    End Sub

    ''' <summary>
    ''' With SummaryRunning.All the PageCount summary gives the current page number, while
    ''' txtPagesTotal, not running, gives the total page count.
    ''' </summary>
    Private ReadOnly txtPage As New TextBox()
    Private ReadOnly txtPagesTotal As New TextBox()

    Private Sub Clienti_New_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        PageStd.Font = New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point)

        Document.Printer.PaperKind = Drawing.Printing.PaperKind.A4
        PageSettings.Margins.Top = CmToInch(1.5F)
        PageSettings.Margins.Bottom = CmToInch(1.5F)
        PageSettings.Margins.Right = CmToInch(1.5F)
        PageSettings.Margins.Left = CmToInch(1.5F)
        ' For A4 (about 8.27 in) minus two 1.5 cm margins (about 0.59 in each), this leaves
        ' roughly 7.09 in.
        PageStdWidth = PageSettings.PaperWidth - PageSettings.Margins.Right - PageSettings.Margins.Left

        Dim lblNomeUtente As New Label()
        lblNomeUtente.Top = CmToInch(0.2F)
        lblNomeUtente.Left = CmToInch(0.2F)
        lblNomeUtente.Font = PageStd.Font
        lblNomeUtente.Text = ConfigurazioniSoftware.CurrentUser.RagioneSociale
        PageHeader1.Controls.Add(lblNomeUtente)
        ' Width and height come from the measured text, so the label grows with the company name.
        lblNomeUtente.Width = CSng(PageStd.MeasureText(lblNomeUtente.Text).Width * 1.05)
        lblNomeUtente.Height = PageStd.MeasureText(lblNomeUtente.Text).Height

        Dim lblPartitaIva As New Label()
        lblPartitaIva.Top = lblNomeUtente.Top
        ' Sits on the same row, to the right of the name with a 0.2 cm gap.
        lblPartitaIva.Left = lblNomeUtente.Left + lblNomeUtente.Width + CmToInch(0.2F)
        lblPartitaIva.Font = PageStd.Font
        lblPartitaIva.Text = ConfigurazioniSoftware.CurrentUser.PartitaIva
        PageHeader1.Controls.Add(lblPartitaIva)
        lblPartitaIva.Width = CSng(PageStd.MeasureText(lblPartitaIva.Text).Width * 1.05)
        lblPartitaIva.Height = PageStd.MeasureText(lblPartitaIva.Text).Height

        Dim lblRecapiti As New Label()
        ' Starts a second row 0.2 cm below the first.
        lblRecapiti.Top = lblPartitaIva.Top + lblPartitaIva.Height + CmToInch(0.2F)
        lblRecapiti.Left = lblNomeUtente.Left
        lblRecapiti.Font = PageStd.Font
        lblRecapiti.Text = ConfigurazioniSoftware.Constants.Application.NomeSoftware
        PageHeader1.Controls.Add(lblRecapiti)
        lblRecapiti.Width = CSng(PageStd.MeasureText(lblRecapiti.Text).Width * 1.1)
        lblRecapiti.Height = PageStd.MeasureText(lblRecapiti.Text).Height

        Dim lblData As New Label()
        lblData.Top = lblRecapiti.Top
        lblData.Font = PageStd.Font
        lblData.Text = Now.Date.ToShortDateString
        PageHeader1.Controls.Add(lblData)
        lblData.Width = CSng(PageStd.MeasureText(lblData.Text).Width * 1.05)
        lblData.Height = PageStd.MeasureText(lblData.Text).Height
        ' Left is set after Width so that the date's right edge meets the printable width.
        lblData.Left = PageStdWidth - lblData.Width

        Dim lblTitolo As New Label()
        lblTitolo.Top = lblRecapiti.Top
        lblTitolo.Font = PageStd.Font
        lblTitolo.Font = New Font(PageStd.Font.Name, PageStd.Font.Size, FontStyle.Bold, GraphicsUnit.Point)
        lblTitolo.Left = lblRecapiti.Left
        ' The title spans from the software name's left edge to the date's right edge and is
        ' centered in that space.
        lblTitolo.Width = lblData.Left + lblData.Width - lblRecapiti.Left
        lblTitolo.Alignment = TextAlignment.Center
        lblTitolo.Text = ConfigurazioniSoftware.DescrizioniInLingua(128)
        PageHeader1.Controls.Add(lblTitolo)
        ' The header ends at the bottom of the title, the lowest control on it.
        PageHeader1.Height = lblTitolo.Top + lblTitolo.Height


        With txtPage
            .SummaryRunning = SummaryRunning.All
            .SummaryType = SummaryType.PageCount
            .Visible = False
        End With
        PageFooter1.Controls.Add(txtPage)

        With txtPagesTotal
            .SummaryType = SummaryType.PageCount
            .Visible = False
        End With
        PageFooter1.Controls.Add(txtPagesTotal)

        With lblPage
            .Top = CmToInch(0.2F)
            .Left = CmToInch(0.2F)
            .Font = PageStd.Font
            ' "1" is only sample text for measuring the row height; BeforePrint replaces it.
            .Text = "1"
            PageFooter1.Controls.Add(lblPage)
            .Height = PageStd.MeasureText(lblPage.Text).Height
        End With
        PageFooter1.Height = lblPage.Top + lblPage.Height
        ' Groups the detail rows by the Codice column.
        GroupHeader1.DataField = "Codice"

        Me.lblRagioneSociale.Text = ConfigurazioniSoftware.DescrizioniInLingua(702)
        Me.lblCodiceFiscale.Text = ConfigurazioniSoftware.DescrizioniInLingua(703)
        Me.lblPartitaIva.Text = ConfigurazioniSoftware.DescrizioniInLingua(704)
        Me.lblIndirizzo.Text = ConfigurazioniSoftware.DescrizioniInLingua(705)
        Me.lblCap.Text = ConfigurazioniSoftware.DescrizioniInLingua(706)
        Me.lblCitta.Text = ConfigurazioniSoftware.DescrizioniInLingua(707)
        Me.lblProvincia.Text = ConfigurazioniSoftware.DescrizioniInLingua(708)
        Me.lblTelefono.Text = ConfigurazioniSoftware.DescrizioniInLingua(709)
        Me.lblFax.Text = ConfigurazioniSoftware.DescrizioniInLingua(711)
        Me.lblRiferimento.Text = ConfigurazioniSoftware.DescrizioniInLingua(710)
        Me.lblMail.Text = ConfigurazioniSoftware.DescrizioniInLingua(712)
        ' The currency from the options is appended in parentheses, e.g. "label (EUR)".
        Me.lblImportoVisita.Text = ConfigurazioniSoftware.DescrizioniInLingua(714) & " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
        Me.lblImportoFisso.Text = ConfigurazioniSoftware.DescrizioniInLingua(730) & " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
        Me.lblNote.Text = ConfigurazioniSoftware.DescrizioniInLingua(713)
        Me.lblPagamento.Text = ConfigurazioniSoftware.DescrizioniInLingua(752)

        ' With DecimaliArrotondamentoIVA = 2 the format becomes "#,##0.00"; with 0 or less it
        ' stays "#,##0" and the amounts print as whole numbers.
        Dim Decimali As String = "#,##0"
        If ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA > 0 Then
            Decimali &= "." & FunzioniStringhe.String_Repeat("0", ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
        End If

        Me.txtRagioneSociale.DataField = "RagioneSociale"
        Me.txtCodiceFiscale.DataField = "CodiceFiscale"
        Me.txtPartitaIva.DataField = "PartitaIVA"
        Me.txtIndirizzo.DataField = "Indirizzo"
        Me.txtCap.DataField = "CAP"
        Me.txtCitta.DataField = "Citta"
        Me.txtProvincia.DataField = "Provincia"
        Me.txtTelefono.DataField = "Telefono"
        Me.txtFax.DataField = "Fax"
        Me.txtRiferimento.DataField = "AmministratoreID"
        Me.txtMail.DataField = "Mail"
        Me.txtImportoVisita.OutputFormat = Decimali
        Me.txtImportoVisita.DataField = "ImportoVisita"
        Me.txtImportoFisso.OutputFormat = Decimali
        Me.txtImportoFisso.DataField = "ImportoFissoMensile"
        Me.txtNote.DataField = "Note"
        Me.txtPagamento.DataField = "PagamentoDescrizione"

        ' The check box is hidden but bound, so its Checked value reflects TipoCalcolo for each
        ' record.
        chkHasImportoCalcolato.DataField = "TipoCalcolo"
        chkHasImportoCalcolato.Visible = False
        Detail1.Controls.Add(chkHasImportoCalcolato)
    End Sub

    Private ReadOnly chkHasImportoCalcolato As New CheckBox()

    ''' <summary>
    ''' Runs for each detail record after binding: checked shows the visit amount, unchecked shows
    ''' the fixed monthly amount, never both.
    ''' </summary>
    Private Sub Detail1_Format(sender As Object, e As EventArgs) Handles Detail1.Format
        lblImportoVisita.Visible = chkHasImportoCalcolato.Checked
        txtImportoVisita.Visible = chkHasImportoCalcolato.Checked
        lblImportoFisso.Visible = Not chkHasImportoCalcolato.Checked
        txtImportoFisso.Visible = Not chkHasImportoCalcolato.Checked
    End Sub
End Class
