' Lays out a payment schedule report in which each row shows an invoice and one of its due dates,
' with rows grouped on the Raggruppamento field. ReportStart runs first: it builds the page header
' and footer in code, sets captions from ConfigurazioniSoftware.DescrizioniInLingua, and binds
' every detail field. The format events then resize sections on the fly. GroupHeight carries the
' printed detail height from the detail events to the group footer, which uses it to size
' ShapeGroup as a box drawn upward around the group's rows. ConfigurazioniSoftware must be
' assigned before the report runs.
Imports Configurazioni
Imports System.Drawing
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

Public Class Pagamenti_New

    ''' <summary>
    ''' Read in ReportStart for the user's company data, the currency, the rounding decimals and the
    ''' caption texts.
    ''' </summary>
    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
    ''' <summary>
    ''' When False, the Cliente column is hidden and the group header frame is narrowed to end at
    ''' the due amount column.
    ''' </summary>
    Public Property VisualizzaClienteOnRow As Boolean = False

    ''' <summary>
    ''' Never printed; it only holds the standard font and measures text for sizing the labels built
    ''' in code.
    ''' </summary>
    Private ReadOnly PageStd As New Page
    ''' <summary>
    ''' Printable width (paper width minus left and right margins), used to right-align the date and
    ''' the page label.
    ''' </summary>
    Private PageStdWidth As Single = 0
    Private ReadOnly lblPage As New Label
    Private ReadOnly txtPage As New TextBox
    Private ReadOnly txtPagesTotal As New TextBox
    Private ReadOnly chkIsNotaCredito As New CheckBox
    ''' <summary>
    ''' Sum of the detail row heights printed since the last group footer or page change. It sets
    ''' the height of ShapeGroup.
    ''' </summary>
    Private GroupHeight As Single = 0
    ''' <summary>
    ''' Compared with PageNumber in Detail1_Format to detect that a new page has started.
    ''' </summary>
    Private LastPageNumber As Integer = 0

    ''' <summary>
    ''' Joins the current and total page counts into "n / total". Because the text length changes,
    ''' the label is re-measured with 30% padding, then right-aligned by setting Left = PageStdWidth
    ''' - Width.
    ''' </summary>
    Private Sub PageFooter1_BeforePrint(sender As Object, e As EventArgs) Handles PageFooter1.BeforePrint
        With lblPage
            .Text = txtPage.Text & " / " & txtPagesTotal.Text
            .Width = PageStd.MeasureText(.Text).Width * 1.3
            .Left = PageStdWidth - .Width
        End With

    End Sub

    Private Sub Pagamenti_New_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
        PageStd.Font = New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point)
        Document.Printer.PaperKind = Drawing.Printing.PaperKind.A4
        Me.PageSettings.Margins.Top = CmToInch(1.5)
        Me.PageSettings.Margins.Bottom = CmToInch(1.5)
        Me.PageSettings.Margins.Right = CmToInch(1.5)
        Me.PageSettings.Margins.Left = CmToInch(1.5)
        ' Computed after the margins are set, so it reflects the 1.5 cm side margins.
        PageStdWidth = Me.PageSettings.PaperWidth - Me.PageSettings.Margins.Right - Me.PageSettings.Margins.Left

        Dim lblSocieta As New Label
        lblSocieta.Top = CmToInch(0.2)
        lblSocieta.Left = CmToInch(0.2)
        lblSocieta.Font = PageStd.Font
        lblSocieta.Text = ConfigurazioniSoftware.CurrentUser.RagioneSociale
        Me.PageHeader1.Controls.Add(lblSocieta)
        ' Width and height are measured after the text is set; the 1.05 factor adds slack so the
        ' text is not clipped.
        lblSocieta.Width = PageStd.MeasureText(lblSocieta.Text).Width * 1.05
        lblSocieta.Height = PageStd.MeasureText(lblSocieta.Text).Height

        Dim lblPiva As New Label
        lblPiva.Top = lblSocieta.Top
        ' The VAT number sits on the same line, 0.2 cm to the right of the company name's measured
        ' width.
        lblPiva.Left = lblSocieta.Left + lblSocieta.Width + CmToInch(0.2)
        lblPiva.Font = PageStd.Font
        lblPiva.Text = ConfigurazioniSoftware.CurrentUser.PartitaIva
        Me.PageHeader1.Controls.Add(lblPiva)
        lblPiva.Width = PageStd.MeasureText(lblPiva.Text).Width * 1.05
        lblPiva.Height = PageStd.MeasureText(lblPiva.Text).Height

        Dim lblNOMEprograma As New Label
        lblNOMEprograma.Top = lblPiva.Top + lblPiva.Height + CmToInch(0.2)
        lblNOMEprograma.Left = lblSocieta.Left
        lblNOMEprograma.Font = PageStd.Font
        lblNOMEprograma.Text = ConfigurazioniSoftware.Constants.Application.NomeSoftware
        Me.PageHeader1.Controls.Add(lblNOMEprograma)
        lblNOMEprograma.Width = PageStd.MeasureText(lblNOMEprograma.Text).Width * 1.1
        lblNOMEprograma.Height = PageStd.MeasureText(lblNOMEprograma.Text).Height

        Dim lblData As New Label
        lblData.Top = lblNOMEprograma.Top
        lblData.Font = PageStd.Font
        lblData.Text = Now.Date.ToShortDateString
        Me.PageHeader1.Controls.Add(lblData)
        lblData.Width = PageStd.MeasureText(lblData.Text).Width * 1.05
        lblData.Height = PageStd.MeasureText(lblData.Text).Height
        ' Left is set after Width is measured, so the date ends exactly at the right printable
        ' edge.
        lblData.Left = PageStdWidth - lblData.Width

        Dim lblTitle As New Label
        lblTitle.Top = lblNOMEprograma.Top
        lblTitle.Font = PageStd.Font
        lblTitle.Font = New Font(PageStd.Font.Name, PageStd.Font.Size, FontStyle.Bold, GraphicsUnit.Point)
        lblTitle.Left = lblNOMEprograma.Left
        ' The bold title spans from the program name's left edge to the date's right edge and is
        ' centred, so it sits between them on the same line.
        lblTitle.Width = (lblData.Left + lblData.Width) - lblNOMEprograma.Left
        lblTitle.Alignment = TextAlignment.Center
        lblTitle.Text = ConfigurazioniSoftware.DescrizioniInLingua(829)
        Me.PageHeader1.Controls.Add(lblTitle)
        ' The header height ends at the title, the lowest of the header labels.
        Me.PageHeader1.Height = lblTitle.Top + lblTitle.Height

        With txtPage
            ' With SummaryRunning All, PageCount gives the running current page number;
            ' txtPagesTotal has no running summary, so it gives the total page count. Both are
            ' hidden and only feed lblPage.
            .SummaryRunning = SummaryRunning.[All]
            .SummaryType = SummaryType.PageCount
            .Visible = False
        End With
        Me.PageFooter1.Controls.Add(txtPage)
        With txtPagesTotal
            .SummaryType = SummaryType.PageCount
            .Visible = False
        End With
        Me.PageFooter1.Controls.Add(txtPagesTotal)
        With lblPage
            .Top = CmToInch(0.2)
            .Left = CmToInch(0.2)
            .Font = PageStd.Font
            ' Placeholder text so a height can be measured; PageFooter1_BeforePrint replaces it on
            ' each page.
            .Text = "1"
        End With
        Me.PageFooter1.Controls.Add(lblPage)
        lblPage.Height = PageStd.MeasureText(lblPage.Text).Height
        Me.PageFooter1.Height = lblPage.Top + lblPage.Height

        ' Groups break on the same field that lblRaggruppamento shows, so the header shows each
        ' group's key.
        GroupHeader1.DataField = "Raggruppamento"
        lblRaggruppamento.DataField = "Raggruppamento"

        lblFatturaData.Text = ConfigurazioniSoftware.DescrizioniInLingua(822)
        lblFatturaNumero.Text = ConfigurazioniSoftware.DescrizioniInLingua(823)
        lblFatturaTotale.Text = ConfigurazioniSoftware.DescrizioniInLingua(824) & " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
        lblScadenzaData.Text = ConfigurazioniSoftware.DescrizioniInLingua(825)
        lblScadenzaImporto.Text = ConfigurazioniSoftware.DescrizioniInLingua(826) & " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
        lblCliente.Text = ConfigurazioniSoftware.DescrizioniInLingua(821)

        lblRaggruppamentoTotale.DataField = lblRaggruppamento.DataField
        lblRaggruppamentoTotale.Font = lblRaggruppamento.Font

        ' Currency mask. For example, DecimaliArrotondamentoIVA = 2 gives "#,##0.00", and 0 leaves
        ' "#,##0".
        Dim FormatValuta As String = "#,##0"
        If ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA > 0 Then
            FormatValuta &= "." & FunzioniStringhe.String_Repeat("0", ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
        End If


        ' Each detail textbox takes its Left and Width from the matching column caption, so values
        ' line up under their headings.
        With txtFatturaData
            .Top = CmToInch(0.05)
            .Left = lblFatturaData.Left
            .Width = lblFatturaData.Width
            .OutputFormat = "Short Date"
            .DataField = "DataFattura"
        End With
        With txtFatturaNumero
            .Top = txtFatturaData.Top
            .Left = lblFatturaNumero.Left
            .Width = lblFatturaNumero.Width
            .DataField = "NumeroFattura"
        End With
        ' A hidden bound checkbox that exposes IsNotaCredito to Detail1_Format for each row.
        With chkIsNotaCredito
            .DataField = "IsNotaCredito"
            .Visible = False
            Detail1.Controls.Add(chkIsNotaCredito)
        End With
        With txtFatturaTotale
            .Top = txtFatturaData.Top
            .Left = lblFatturaTotale.Left
            .Width = lblFatturaTotale.Width
            .OutputFormat = FormatValuta
            .DataField = "TotaleFattura"
        End With
        With txtScadenzaData
            .Top = txtFatturaData.Top
            .Left = lblScadenzaData.Left
            .Width = lblScadenzaData.Width
            .OutputFormat = "Short Date"
            .DataField = "DataScadenza"
        End With
        With txtScadenzaImporto
            .Top = txtFatturaData.Top
            .Left = lblScadenzaImporto.Left
            .Width = lblScadenzaImporto.Width
            .OutputFormat = FormatValuta
            .DataField = "ImportoScadenza"
        End With
        ' The group total reads the same field and uses the same mask as the per-row due amount.
        txtScadenzaImportoTotale.DataField = txtScadenzaImporto.DataField
        txtScadenzaImportoTotale.OutputFormat = txtScadenzaImporto.OutputFormat

        With txtCliente
            .Top = txtFatturaData.Top
            .Left = lblCliente.Left
            .Width = lblCliente.Width
            .DataField = "Cliente"
        End With

        lblRiepilogoIntestazione.Text = ConfigurazioniSoftware.DescrizioniInLingua(816)
        lblRiepilogoNumero.Text = ConfigurazioniSoftware.DescrizioniInLingua(1085)
        ' Reads the same ImportoScadenza field as txtRiepilogoTotale but without decimals.
        With txtRiepilogoNumero
            .OutputFormat = "#,##0"
            .DataField = "ImportoScadenza"
        End With
        lblRiepilogoTotale.Text = ConfigurazioniSoftware.DescrizioniInLingua(1086) & " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
        With txtRiepilogoTotale
            .OutputFormat = FormatValuta
            .DataField = "ImportoScadenza"
        End With


    End Sub

    ''' <summary>
    ''' When the group key is empty, the key label is hidden and the frame moves to the top, so no
    ''' blank gap is left. Otherwise the frame starts 0.1 cm below the key's measured height. The
    ''' captions are then re-aligned 0.1 cm inside the frame, and the header height ends at the
    ''' frame's bottom.
    ''' </summary>
    Private Sub GroupHeader1_Format(sender As Object, e As EventArgs) Handles GroupHeader1.Format
        lblCliente.Visible = VisualizzaClienteOnRow
        txtCliente.Visible = VisualizzaClienteOnRow
        If lblRaggruppamento.Text Is Nothing OrElse lblRaggruppamento.Text.Length = 0 Then
            lblRaggruppamento.Visible = False
            ShapeDettaglio.Top = 0
        Else
            lblRaggruppamento.Visible = True
            ShapeDettaglio.Top = lblRaggruppamento.Top + PageStd.MeasureText(lblRaggruppamento.Text).Height + CmToInch(0.1)
            lblRaggruppamento.Left = ShapeDettaglio.Left
        End If

        If Not VisualizzaClienteOnRow Then
            ShapeDettaglio.Width = lblScadenzaImporto.Left + lblScadenzaImporto.Width + CmToInch(0.05)
        End If
        lblRaggruppamento.Width = ShapeDettaglio.Width
        lblFatturaData.Top = ShapeDettaglio.Top + CmToInch(0.1)
        lblFatturaNumero.Top = lblFatturaData.Top
        lblFatturaTotale.Top = lblFatturaData.Top
        lblScadenzaData.Top = lblFatturaData.Top
        lblScadenzaImporto.Top = lblFatturaData.Top
        lblCliente.Top = lblFatturaData.Top
        GroupHeader1.Height = ShapeDettaglio.Top + ShapeDettaglio.Height

    End Sub

    ''' <summary>
    ''' Runs after each row prints, adding the height that Detail1_Format gave that row.
    ''' </summary>
    Private Sub Detail1_AfterPrint(sender As Object, e As EventArgs) Handles Detail1.AfterPrint
        GroupHeight += Detail1.Height
    End Sub

    Private Sub Detail1_Format(sender As Object, e As EventArgs) Handles Detail1.Format
        ' txtCliente's visibility was set in GroupHeader1_Format, so the row height follows
        ' whichever column layout is active.
        If txtCliente.Visible Then
            Detail1.Height = txtCliente.Height
        Else
            Detail1.Height = txtFatturaTotale.Height
        End If
        ' Starting a new page clears the running height, so ShapeGroup only encloses the rows
        ' printed on the current page.
        If PageNumber <> LastPageNumber Then
            GroupHeight = 0
            LastPageNumber = PageNumber
        End If
        ' Credit notes show their invoice total negated; for example, 100 prints as -100.
        If chkIsNotaCredito.Checked Then
            txtFatturaTotale.Value = -CDbl(txtFatturaTotale.Value)
        End If

    End Sub

    ''' <summary>
    ''' Top is set to minus the height plus 0.05 cm, so the shape extends upward from the footer
    ''' over the rows already printed. For example, three rows of 0.2 in give Height 0.6 and Top of
    ''' about -0.58. The counter is then cleared for the next group.
    ''' </summary>
    Private Sub GroupFooter1_BeforePrint(sender As Object, e As EventArgs) Handles GroupFooter1.BeforePrint
        With ShapeGroup
            .Left = ShapeDettaglio.Left
            .Width = ShapeDettaglio.Left + ShapeDettaglio.Width
            .Height = GroupHeight
            .Top = -.Height + CmToInch(0.05)
        End With
        GroupHeight = 0
    End Sub

    ''' <summary>
    ''' The group total and its key label appear only for non-empty group keys, and both share one
    ''' visibility. The key label stretches from the invoice date column to 0.2 cm past the due date
    ''' column, ending just before the total.
    ''' </summary>
    Private Sub GroupFooter1_Format(sender As Object, e As EventArgs) Handles GroupFooter1.Format
        If lblRaggruppamento.Text Is Nothing OrElse lblRaggruppamento.Text.Length = 0 Then
            txtScadenzaImportoTotale.Visible = False
        Else
            With txtScadenzaImportoTotale
                .Left = txtScadenzaImporto.Left
                .Width = txtScadenzaImporto.Width
                .Visible = True
            End With

            With lblRaggruppamentoTotale
                .Left = txtFatturaData.Left
                .Width = txtScadenzaData.Left + txtScadenzaData.Width - .Left + CmToInch(0.2)
            End With
        End If
        lblRaggruppamentoTotale.Visible = txtScadenzaImportoTotale.Visible
    End Sub
End Class
