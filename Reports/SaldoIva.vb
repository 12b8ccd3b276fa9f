' Builds a report comparing customers (Clienti) with suppliers (Fornitori) across five rows:
' taxable amount, VAT, taxable plus VAT, withholding, and a computed IRES figure, each with a
' balance (Saldo) column. ReportStart runs first: it builds the number format from the configured
' rounding decimals, fills the labels with localized texts, binds the stored amounts to columns of
' SaldoIvaTable, and makes that view the data source. Detail1_Format then runs for each record: it
' derives the remaining values and lays out labels, separator lines and the three value columns
' inside ShapeDettaglio from measured text sizes. ConfigurazioniSoftware and SaldoIvaTable must
' both be set before the report starts.
Imports FunzioniComuni
Imports Configurazioni

Public Class SaldoIva

    ''' <summary>
    ''' Dereferenced in both event handlers with no null check, so it must be assigned before the
    ''' report runs.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    Private ReadOnly FunzioniStringhe As New FormattaStringhe

    ''' <summary>
    ''' Must expose the columns bound below: ClientiImponibile, FornitoriImponibile, ClientiIva,
    ''' FornitoriIva, ClientiRitenuta and FornitoriRitenuta.
    ''' </summary>
    Public Property SaldoIvaTable As DataView

    Private Sub SaldoIva_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' A fractional part after a dot is added only when the decimal count is positive; with
        ' zero the format stays the whole-number "#,##0".
        Dim sFormatoImporto As String = "#,##0"
        If ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA > 0 Then
            sFormatoImporto &= "." & FunzioniStringhe.String_Repeat("0", ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
        End If

        lblImponibile.Text = ConfigurazioniSoftware.DescrizioniInLingua(721)
        txtImponibileClienti.OutputFormat = sFormatoImporto
        ' Only the customer and supplier taxable, VAT and withholding boxes are bound to fields;
        ' the balance, taxable-plus-VAT and IRES boxes get their values in Detail1_Format.
        txtImponibileClienti.DataField = "ClientiImponibile"

        txtImponibileFornitori.OutputFormat = sFormatoImporto
        txtImponibileFornitori.DataField = "FornitoriImponibile"

        txtImponibileSaldo.OutputFormat = sFormatoImporto

        lblIva.Text = ConfigurazioniSoftware.DescrizioniInLingua(722) & " "
        txtIvaClienti.OutputFormat = sFormatoImporto
        txtIvaClienti.DataField = "ClientiIva"

        txtIvaFornitori.OutputFormat = sFormatoImporto
        txtIvaFornitori.DataField = "FornitoriIva"

        txtIvaSaldo.OutputFormat = sFormatoImporto

        lblImponibileIva.Text = ConfigurazioniSoftware.DescrizioniInLingua(756)
        txtImponibileIvaClienti.OutputFormat = sFormatoImporto
        txtImponibileIvaFornitori.OutputFormat = sFormatoImporto
        txtImponibileIvaSaldo.OutputFormat = sFormatoImporto

        lblRitenuta.Text = ConfigurazioniSoftware.DescrizioniInLingua(747)
        txtRitenutaClienti.OutputFormat = sFormatoImporto
        txtRitenutaClienti.DataField = "ClientiRitenuta"

        txtRitenutaFornitori.OutputFormat = sFormatoImporto
        txtRitenutaFornitori.DataField = "FornitoriRitenuta"

        txtRitenutaSaldo.OutputFormat = sFormatoImporto

        lblIRES.Text = ConfigurazioniSoftware.DescrizioniInLingua(1171)
        txtIRESClienti.OutputFormat = sFormatoImporto
        txtIRESFornitori.OutputFormat = sFormatoImporto
        txtIRESSaldo.OutputFormat = sFormatoImporto

        lblClienti.Text = ConfigurazioniSoftware.DescrizioniInLingua(1163)
        lblFornitori.Text = ConfigurazioniSoftware.DescrizioniInLingua(1164)
        lblSaldo.Text = ConfigurazioniSoftware.DescrizioniInLingua(1165)

        ' Assigned last, after every field binding and format is in place.
        Me.DataSource = SaldoIvaTable
    End Sub

    ''' <summary>
    ''' Used only to measure text. It gets lblImponibile's font, so every label is sized with that
    ''' font, and one instance is reused across all detail records.
    ''' </summary>
    Private ReadOnly PageStd As New DataDynamics.ActiveReports.Document.Page
    Private Sub Detail1_Format(sender As Object, e As EventArgs) Handles Detail1.Format
        ' IRES is taxable times AliquotaIRES / 100, minus withholding. With taxable 1000, a rate
        ' of 24 and withholding 40, this gives 240 - 40 = 200. CDbl turns a Nothing value into 0.
        txtIRESClienti.Value = CDbl(txtImponibileClienti.Value) * ConfigurazioniSoftware.CurrentOptions.AliquotaIRES / 100 _
                               - CDbl(txtRitenutaClienti.Value)
        txtIRESFornitori.Value = CDbl(txtImponibileFornitori.Value) * ConfigurazioniSoftware.CurrentOptions.AliquotaIRES / 100 _
                               - CDbl(txtRitenutaFornitori.Value)
        txtIRESSaldo.Value = CDbl(txtIRESClienti.Value) - CDbl(txtIRESFornitori.Value)

        ' Layout starts 0.2 cm below the top edge of the detail frame.
        Dim Top = ShapeDettaglio.Top + CmToInch(0.2)

        PageStd.Font = lblImponibile.Font
        ' The widest of the five labels sets one shared width, so the value columns line up
        ' whatever the language.
        Dim LabelWidth = PageStd.MeasureText(lblImponibile.Text).Width
        If PageStd.MeasureText(lblIva.Text).Width > LabelWidth _
        Then LabelWidth = PageStd.MeasureText(lblIva.Text).Width
        If PageStd.MeasureText(lblImponibileIva.Text).Width > LabelWidth _
        Then LabelWidth = PageStd.MeasureText(lblImponibileIva.Text).Width
        If PageStd.MeasureText(lblRitenuta.Text).Width > LabelWidth _
        Then LabelWidth = PageStd.MeasureText(lblRitenuta.Text).Width
        If PageStd.MeasureText(lblIRES.Text).Width > LabelWidth _
        Then LabelWidth = PageStd.MeasureText(lblIRES.Text).Width

        lblImponibile.Top = Top
        lblImponibile.Width = LabelWidth
        lblImponibile.Left = ShapeDettaglio.Left + CmToInch(0.2)

        ' Each row goes below the previous one at its measured paragraph height for the shared
        ' width, plus a 0.1 cm gap. A translation that wraps onto more lines pushes every later
        ' row down.
        Top = lblImponibile.Top + PageStd.MeasureParagraphHeight(lblImponibile.Text, lblImponibile.Width).Height + CmToInch(0.1)
        lblIva.Top = Top
        lblIva.Left = lblImponibile.Left
        lblIva.Width = lblImponibile.Width

        Top = lblIva.Top + PageStd.MeasureParagraphHeight(lblIva.Text, lblIva.Width).Height + CmToInch(0.1)
        ' Separates the VAT row from the taxable-plus-VAT row. Its horizontal extent is set later,
        ' once the frame width is known.
        lineImponibileIva.Y1 = Top
        lineImponibileIva.Y2 = lineImponibileIva.Y1

        Top = lineImponibileIva.Top + lineImponibileIva.Height + CmToInch(0.1)
        lblImponibileIva.Top = Top
        lblImponibileIva.Left = lblImponibile.Left
        lblImponibileIva.Width = lblImponibile.Width

        Top = lblImponibileIva.Top + PageStd.MeasureParagraphHeight(lblImponibileIva.Text, lblImponibileIva.Width).Height + CmToInch(0.1)
        lblRitenuta.Top = Top
        lblRitenuta.Left = lblImponibile.Left
        lblRitenuta.Width = lblImponibile.Width

        Top = lblRitenuta.Top + PageStd.MeasureParagraphHeight(lblRitenuta.Text, lblRitenuta.Width).Height + CmToInch(0.1)
        lineTotale.Y1 = Top
        lineTotale.Y2 = lineTotale.Y1

        Top = lineTotale.Top + lineTotale.Height + CmToInch(0.1)
        lblIRES.Top = Top
        lblIRES.Left = lblImponibile.Left
        lblIRES.Width = lblImponibile.Width

        ' The first vertical divider sits 0.1 cm right of the label column. Only its X and Y1 are
        ' set here.
        lineClienti.X1 = lblImponibile.Left + lblImponibile.Width + CmToInch(0.1)
        lineClienti.X2 = lineClienti.X1

        ' Shifts the box down from the label top by half the height difference. A 0.25 in box
        ' beside a 0.2 in label gets a top 0.025 in lower than the label.
        txtImponibileClienti.Top = lblImponibile.Top + (txtImponibileClienti.Height - lblImponibile.Height) / 2
        txtImponibileClienti.Left = lineClienti.Left + CmToInch(0.1)
        txtImponibileClienti.Width = CmToInch(2.5)

        txtIvaClienti.Top = lblIva.Top + (txtIvaClienti.Height - lblIva.Height) / 2
        txtIvaClienti.Left = txtImponibileClienti.Left
        txtIvaClienti.Width = txtImponibileClienti.Width

        ' Computed only after both bound values for this record are available.
        txtImponibileIvaClienti.Value = CDbl(txtImponibileClienti.Value) + CDbl(txtIvaClienti.Value)
        txtImponibileIvaClienti.Top = lblImponibileIva.Top + (txtImponibileIvaClienti.Height - lblImponibileIva.Height) / 2
        txtImponibileIvaClienti.Left = txtImponibileClienti.Left
        txtImponibileIvaClienti.Width = txtImponibileClienti.Width

        ' The withholding box is bottom-aligned rather than offset. Its measured text bottom is
        ' set equal to the label's measured bottom, so it stays on the last line when that label
        ' wraps.
        txtRitenutaClienti.Top = lblRitenuta.Top + PageStd.MeasureParagraphHeight(lblRitenuta.Text, lblRitenuta.Width).Height _
                               - PageStd.MeasureParagraphHeight(txtRitenutaClienti.Text, txtRitenutaClienti.Width).Height
        txtRitenutaClienti.Left = txtImponibileClienti.Left
        txtRitenutaClienti.Width = txtImponibileClienti.Width

        txtIRESClienti.Top = lblIRES.Top + (txtIRESClienti.Height - lblIRES.Height) / 2
        txtIRESClienti.Left = txtImponibileClienti.Left
        txtIRESClienti.Width = txtImponibileClienti.Width

        ' Each value column is 2.5 cm wide, with a divider 0.1 cm past its right edge and the next
        ' column starting 0.1 cm after that.
        lineFornitori.X1 = txtImponibileClienti.Left + txtImponibileClienti.Width + CmToInch(0.1)
        lineFornitori.X2 = lineFornitori.X1

        txtImponibileFornitori.Top = txtImponibileClienti.Top
        txtImponibileFornitori.Left = lineFornitori.Left + CmToInch(0.1)
        txtImponibileFornitori.Width = txtImponibileClienti.Width
        ' Supplier and balance boxes copy both position and height from the customer boxes, so all
        ' three columns stay aligned row by row.
        txtImponibileFornitori.Height = txtImponibileClienti.Height

        txtIvaFornitori.Top = txtIvaClienti.Top
        txtIvaFornitori.Left = txtImponibileFornitori.Left
        txtIvaFornitori.Width = txtImponibileFornitori.Width
        txtIvaFornitori.Height = txtImponibileFornitori.Height

        txtImponibileIvaFornitori.Top = txtImponibileIvaClienti.Top
        txtImponibileIvaFornitori.Left = txtImponibileFornitori.Left
        txtImponibileIvaFornitori.Width = txtImponibileFornitori.Width
        txtImponibileIvaFornitori.Height = txtImponibileFornitori.Height
        txtImponibileIvaFornitori.Value = CDbl(txtImponibileFornitori.Value) + CDbl(txtIvaFornitori.Value)

        txtRitenutaFornitori.Top = txtRitenutaClienti.Top
        txtRitenutaFornitori.Left = txtImponibileFornitori.Left
        txtRitenutaFornitori.Width = txtImponibileFornitori.Width
        txtRitenutaFornitori.Height = txtImponibileFornitori.Height

        txtIRESFornitori.Top = txtIRESClienti.Top
        txtIRESFornitori.Left = txtImponibileFornitori.Left
        txtIRESFornitori.Width = txtImponibileFornitori.Width
        txtIRESFornitori.Height = txtImponibileFornitori.Height

        lineSaldo.X1 = txtImponibileFornitori.Left + txtImponibileFornitori.Width + CmToInch(0.1)
        lineSaldo.X2 = lineSaldo.X1

        txtImponibileSaldo.Top = txtImponibileClienti.Top
        txtImponibileSaldo.Left = lineSaldo.Left + CmToInch(0.1)
        txtImponibileSaldo.Width = txtImponibileClienti.Width
        txtImponibileSaldo.Height = txtImponibileClienti.Height
        ' Balance is customers minus suppliers. Taxable 1000 against 600 gives 400, and the result
        ' is negative when supplier amounts are larger.
        txtImponibileSaldo.Value = CDbl(txtImponibileClienti.Value) - CDbl(txtImponibileFornitori.Value)

        txtIvaSaldo.Top = txtIvaClienti.Top
        txtIvaSaldo.Left = txtImponibileSaldo.Left
        txtIvaSaldo.Width = txtImponibileSaldo.Width
        txtIvaSaldo.Height = txtImponibileSaldo.Height
        txtIvaSaldo.Value = CDbl(txtIvaClienti.Value) - CDbl(txtIvaFornitori.Value)

        txtImponibileIvaSaldo.Top = txtImponibileIvaClienti.Top
        txtImponibileIvaSaldo.Left = txtImponibileSaldo.Left
        txtImponibileIvaSaldo.Width = txtImponibileSaldo.Width
        txtImponibileIvaSaldo.Height = txtImponibileSaldo.Height
        ' Uses the two taxable-plus-VAT sums computed earlier in this handler, so those lines must
        ' run first.
        txtImponibileIvaSaldo.Value = CDbl(txtImponibileIvaClienti.Value) - CDbl(txtImponibileIvaFornitori.Value)

        txtRitenutaSaldo.Top = txtRitenutaClienti.Top
        txtRitenutaSaldo.Left = txtImponibileSaldo.Left
        txtRitenutaSaldo.Width = txtImponibileSaldo.Width
        txtRitenutaSaldo.Height = txtImponibileSaldo.Height
        txtRitenutaSaldo.Value = CDbl(txtRitenutaClienti.Value) - CDbl(txtRitenutaFornitori.Value)

        txtIRESSaldo.Top = txtIRESClienti.Top
        txtIRESSaldo.Left = txtImponibileSaldo.Left
        txtIRESSaldo.Width = txtImponibileSaldo.Width
        txtIRESSaldo.Height = txtImponibileSaldo.Height
        txtIRESSaldo.Value = CDbl(txtIRESClienti.Value) - CDbl(txtIRESFornitori.Value)

        ' The frame grows to enclose the last row plus a 0.4 cm bottom margin, and its right edge
        ' sits 0.1 cm past the balance column.
        ShapeDettaglio.Height = txtIRESSaldo.Top + txtIRESSaldo.Height - ShapeDettaglio.Top + CmToInch(0.4)
        ShapeDettaglio.Width = txtIRESSaldo.Left + txtIRESSaldo.Width - ShapeDettaglio.Left + CmToInch(0.1)

        lineClienti.Y1 = ShapeDettaglio.Top
        lineFornitori.Y1 = lineClienti.Y1
        lineSaldo.Y1 = lineClienti.Y1

        ' Horizontal separators span the whole frame, which is why their X positions are set only
        ' after the frame width is computed.
        lineImponibileIva.X1 = ShapeDettaglio.Left
        lineImponibileIva.X2 = ShapeDettaglio.Left + ShapeDettaglio.Width

        lineTotale.X1 = lineImponibileIva.X1
        lineTotale.X2 = lineImponibileIva.X2

        ' Each column header spans from its own divider to the next one, and the balance header
        ' extends to the frame's right edge.
        lblClienti.Left = lineClienti.Left
        lblClienti.Width = lineFornitori.Left - lineClienti.Left

        lblFornitori.Left = lineFornitori.Left
        lblFornitori.Width = lineSaldo.Left - lineFornitori.Left

        lblSaldo.Left = lineSaldo.Left
        lblSaldo.Width = ShapeDettaglio.Left + ShapeDettaglio.Width - lineSaldo.Left
    End Sub
End Class
