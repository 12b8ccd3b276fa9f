' Lays out the totals block of a document report (taxable amount, VAT, withholding, stamp duty and
' grand total) in an ActiveReports section report. ReportStart picks the mode from the data
' source: a list with exactly one VAT entry switches to a stacked summary layout, and any other
' count shows a per-rate table under a group header. In summary mode Detail1_Format sets the
' captions, hides rows whose amounts are zero, then places each visible row top to bottom using a
' running offset and resizes the detail section to fit. The header and footer BeforePrint handlers
' stretch their rules across the print width and colour them with the configured border colour.
Imports Configurazioni
Imports DataDynamics.ActiveReports
Imports System.Drawing
Public Class Fatture_Totali

    ''' <summary>
    ''' Supplies the number format, localized captions, currency and colours; it must be set before
    ''' the report runs, because ReportStart and every handler read it.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' Running total of printed detail heights; it is reset at report start and grows after each
    ''' detail print.
    ''' </summary>
    Private GroupHeight As Single = 0
    ''' <summary>
    ''' IsPreventivo hides the withholding and total rows; IsNotaCredito switches the
    ''' withholding-total and total captions.
    ''' </summary>
    Public IsPreventivo As Boolean = False
    Public IsNotaCredito As Boolean = False


    ''' <summary>
    ''' True when the data source holds exactly one entry, which selects the summary layout in
    ''' Detail1_Format.
    ''' </summary>
    Private OldPrint As Boolean = False
    ''' <summary>
    ''' Page used only to measure wrapped text height; its font comes from lblImponibile_S, so every
    ''' row is measured with that font.
    ''' </summary>
    Private ReadOnly PageStd As New DataDynamics.ActiveReports.Document.Page

    Private Sub Fatture_Totali_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        ' The cast throws if DataSource is not a List(Of DocumentoImportoClass); an empty list
        ' gives False and so the table layout.
        OldPrint = CType(DataSource, List(Of Configurazioni.DocumentoImportoClass)).Count = 1 'Singolo IVA

        ' The summary layout has no column titles, so the group header is hidden.
        GroupHeader1.Visible = Not OldPrint

        ' All amount boxes share the configured numeric format.
        txtImponibile.OutputFormat = ConfigurazioniSoftware.GetFormatoNumeri
        txtIva.OutputFormat = txtImponibile.OutputFormat
        txtImponibileIva.OutputFormat = txtImponibile.OutputFormat
        txtRitenuta.OutputFormat = txtImponibile.OutputFormat

        GroupHeight = 0
    End Sub

    Private Sub Detail1_AfterPrint(sender As Object, e As EventArgs) Handles Detail1.AfterPrint

        ' AfterPrint runs once the height chosen in Format is final, so this adds the height
        ' actually used by the row.
        GroupHeight += Detail1.Height
    End Sub

    Private Sub GroupFooter1_BeforePrint(sender As Object, e As EventArgs) Handles GroupFooter1.BeforePrint
        ' Flat rule (Y1 = Y2) across the full printable width at the footer's top edge.
        lineTotale.Left = 0
        lineTotale.Width = PrintWidth
        lineTotale.Y1 = 0
        lineTotale.Y2 = lineTotale.Y1
        ' The stored colour is a packed ARGB integer passed to Color.FromArgb.
        lineTotale.LineColor = Color.FromArgb(CType(ConfigurazioniSoftware.CurrentOptions.Documenti_BordiColore, Integer))

    End Sub

    Private Sub Detail1_Format(sender As Object, e As EventArgs) Handles Detail1.Format
        Dim Space As Single
        ' Hidden by default; only the withholding branch shows it.
        lineTotale.Visible = False

        If OldPrint = True Then
            ' Summary mode reads the single entry at index 0.
            Dim D As Configurazioni.DocumentoImportoClass = CType(DataSource, List(Of Configurazioni.DocumentoImportoClass))(0)

            ' Rows with a zero amount are hidden, and the layout code below then skips them.
            If D.Imponibile <> 0 Then
                lblImponibile_S.Text = ConfigurazioniSoftware.DescrizioniInLingua(700 + 21) + " (" + ConfigurazioniSoftware.CurrentOptions.Valuta + ")"
                txtImponibile.Visible = True
                lblImponibile_S.Visible = True
            Else
                lblImponibile_S.Visible = False
                txtImponibile.Visible = False
            End If

            If D.ImportoIVA <> 0 Then
                lblIva_S.Text = ConfigurazioniSoftware.DescrizioniInLingua(700 + 22) + " "
                ' Uses the entry's rate when positive, otherwise the configured default: an
                ' AliquotaIVA of 0 with a nonzero ImportoIVA shows the option rate.
                If D.AliquotaIVA > 0 Then lblIva_S.Text += D.AliquotaIVA & "% " Else lblIva_S.Text += ConfigurazioniSoftware.CurrentOptions.AliquotaIVA & "% "
                lblIva_S.Text += "(" + ConfigurazioniSoftware.CurrentOptions.Valuta + ")"
                lblIva_S.Visible = True
                txtIva.Visible = True
            Else
                lblIva_S.Visible = False
                txtIva.Visible = False
            End If


            ' Withholding rows need a nonzero withholding amount and a document that is not a
            ' quote.
            If D.ImportoRitenuta <> 0 AndAlso IsPreventivo = False Then '(Applico la ritenuta solo se supero il limite o l'ho forzato)
                If IsNotaCredito = False Then
                    lblImponibileIva_S.Text = ConfigurazioniSoftware.DescrizioniInLingua(700 + 56)
                Else
                    lblImponibileIva_S.Text = ConfigurazioniSoftware.DescrizioniInLingua(700 + 81) 'TOTALE NOTA CREDITO
                End If
                lblImponibileIva_S.Text += " (" + ConfigurazioniSoftware.CurrentOptions.Valuta + ")"

                ' Gross amount before withholding: Imponibile 100 and ImportoIVA 22 give 122.
                txtImponibileIva.Value = D.Imponibile + D.ImportoIVA
                txtImponibileIva.Visible = True

                ' A non-empty custom withholding caption replaces the localized one; the rate is
                ' appended in both cases.
                If ConfigurazioniSoftware.CurrentOptions.RitenutaTesto = String.Empty Then
                    lblRitenuta_S.Text = ConfigurazioniSoftware.DescrizioniInLingua(700 + 47) & " " & D.AliquotaRitenuta & "%"
                Else
                    lblRitenuta_S.Text = ConfigurazioniSoftware.CurrentOptions.RitenutaTesto & " " & D.AliquotaRitenuta & "%"
                End If

                lblRitenuta_S.Text += " (" + ConfigurazioniSoftware.CurrentOptions.Valuta + ")"
                lblImponibileIva_S.Visible = True
                lblRitenuta_S.Visible = True
                txtRitenuta.Visible = True
                lineTotale.Visible = True

            Else
                lblImponibileIva_S.Visible = False
                txtImponibileIva.Visible = False

                lblRitenuta_S.Visible = False
                txtRitenuta.Visible = False
            End If


            ' Quotes show no grand total row.
            If IsPreventivo = False Then
                If IsNotaCredito = False Then
                    lblTotale.Text = ConfigurazioniSoftware.DescrizioniInLingua(700 + 23)
                Else
                    lblTotale.Text = ConfigurazioniSoftware.DescrizioniInLingua(700 + 82) 'TOTALE NOTA CREDITO
                End If
                lblTotale.Text += " (" + ConfigurazioniSoftware.CurrentOptions.Valuta + ")"
                lblTotale.Visible = True
                txtTotale.Visible = True
            Else
                lblTotale.Visible = False
                txtTotale.Visible = False
            End If

            ' Space is the running top, in inches, for the next visible row; it starts 0.1 cm
            ' down.
            Space = CmToInch(0.1F)
            PageStd.Font = lblImponibile_S.Font
            If lblImponibile_S.Visible = True Then
                lblImponibile_S.Top = Space
                lblImponibile_S.Left = CmToInch(0.2F)
                ' Captions take 75% of the print width less 0.4 inch, and the amount fills the
                ' rest less 0.1 cm: a PrintWidth of 7.5 gives a caption 5.325 wide.
                lblImponibile_S.Width = CType((PrintWidth - 0.4) * 0.75, Single)
                ' Centres the amount against its caption by shifting it half the height
                ' difference.
                txtImponibile.Top = lblImponibile_S.Top + (txtImponibile.Height - lblImponibile_S.Height) / 2
                txtImponibile.Left = lblImponibile_S.Left + lblImponibile_S.Width
                txtImponibile.Width = CType(PrintWidth - CmToInch(0.1F) - txtImponibile.Left, Single)

                ' The next row starts below the measured wrapped caption height plus a 0.05 cm
                ' gap, so a long caption pushes the following rows down.
                Space = lblImponibile_S.Top + PageStd.MeasureParagraphHeight(lblImponibile_S.Text, lblImponibile_S.Width).Height + CmToInch(0.05F)

            End If
            If lblIva_S.Visible = True Then
                lblIva_S.Top = Space
                ' Later rows copy the first row's columns; when that row is hidden these are
                ' whatever values it last held.
                lblIva_S.Left = lblImponibile_S.Left
                lblIva_S.Width = lblImponibile_S.Width
                txtIva.Top = lblIva_S.Top + (txtIva.Height - lblIva_S.Height) / 2
                txtIva.Left = txtImponibile.Left
                txtIva.Width = txtImponibile.Width

                Space = lblIva_S.Top + PageStd.MeasureParagraphHeight(lblIva_S.Text, lblIva_S.Width).Height + CmToInch(0.05F)
            End If

            lineImponibileIva.Visible = True
            lineImponibileIva.Left = 0
            lineImponibileIva.Width = PrintWidth
            lineImponibileIva.LineColor = Color.FromArgb(CType(ConfigurazioniSoftware.CurrentOptions.Documenti_BordiColore, Integer))

            ' The stamp duty row appears only when its text box already holds text at format time.
            If txtImpostaBollo.Text.Length > 0 Then
                lblImpostaBollo.Top = Space
                lblImpostaBollo.Left = lblImponibile_S.Left
                lblImpostaBollo.Width = lblImponibile_S.Width
                txtImpostaBollo.Left = txtImponibile.Left
                txtImpostaBollo.Width = txtImponibile.Width
                txtImpostaBollo.Top = lblImpostaBollo.Top + (txtImpostaBollo.Height - lblImpostaBollo.Height) / 2

                lblImpostaBollo.Visible = True
                txtImpostaBollo.Visible = True
                Space = lblImpostaBollo.Top + PageStd.MeasureParagraphHeight(lblImpostaBollo.Text, lblImpostaBollo.Width).Height + CmToInch(0.05F)
            Else
                lblImpostaBollo.Visible = False
                txtImpostaBollo.Visible = False
            End If

            ' The separator before the total sits at the current offset, and Space then moves past
            ' it.
            If lblTotale.Visible = True Then
                lineImponibileIva.Y1 = Space
                lineImponibileIva.Y2 = lineImponibileIva.Y1
                Space = lineImponibileIva.Top + lineImponibileIva.Height + CmToInch(0.05F)
            End If

            ' The separator is shown only together with the total.
            lineImponibileIva.Visible = lblTotale.Visible

            If lblImponibileIva_S.Visible = True Then
                With lblImponibileIva_S
                    .Top = Space
                    .Left = lblImponibile_S.Left
                    .Width = lblImponibile_S.Width
                    txtImponibileIva.Top = .Top + (txtImponibileIva.Height - .Height) / 2
                    txtImponibileIva.Left = txtImponibile.Left
                    txtImponibileIva.Width = txtImponibile.Width

                    Space = .Top + PageStd.MeasureParagraphHeight(.Text, .Width).Height + CmToInch(0.05F)
                End With
            End If

            If lblRitenuta_S.Visible = True Then
                With lblRitenuta_S
                    .Top = Space
                    .Left = lblImponibile_S.Left
                    .Width = lblImponibile_S.Width
                    ' Caption and amount are sized to their measured heights so the amount can be
                    ' aligned with the caption's last line.
                    .Height = PageStd.MeasureParagraphHeight(.Text, .Width).Height
                End With
                With txtRitenuta
                    .Height = PageStd.MeasureParagraphHeight(.Text, .Width).Height
                    ' Bottom-aligns the amount with the caption: top equals the caption's bottom
                    ' minus the amount's height.
                    .Top = lblRitenuta_S.Top + lblRitenuta_S.Height - .Height
                    .Left = txtImponibile.Left
                    .Width = txtImponibile.Width
                End With

                Space = lblRitenuta_S.Top + lblRitenuta_S.Height + CmToInch(0.05F)
            Else
                ' Without withholding, an empty visible caption 0.2 cm tall is placed at the
                ' offset so the section always extends below it.
                With lblRitenuta_S
                    .Visible = True
                    .Top = Space
                    .Text = String.Empty
                    .Height = CmToInch(0.2F) 'Per forzare fino al Down di QUESTO

                    Space = .Top + .Height
                End With
            End If

            ' Section height is the final offset plus a 0.05 cm margin.
            Detail1.Height = Space + CmToInch(0.05F)
        Else
            ' Table mode: summary captions are hidden and each detail row shows one rate.
            lblImponibile_S.Visible = False
            txtImponibileIva.Visible = False

            lblIva_S.Visible = False
            lblImponibileIva_S.Visible = False
            lineImponibileIva.Visible = False

            lblRitenuta_S.Visible = False

            ' The rate column joins the code and the description with a dash.
            txtAliquota.Text = txtSigla.Text & "-" & txtIvaDicitura.Text
            ' CType of an empty value to Double gives 0, so a missing amount counts as zero in the
            ' row total.
            txtTotaleFattura.Value = CType(txtImponibile.Value, Double) + CType(txtIva.Value, Double)

        End If
    End Sub

    Private Sub GroupHeader1_BeforePrint(sender As Object, e As EventArgs) Handles GroupHeader1.BeforePrint
        ' The title rule spans the full print width in the same border colour.
        lineTitoli.Left = 0
        lineTitoli.Width = PrintWidth
        lineTitoli.LineColor = Color.FromArgb(CType(ConfigurazioniSoftware.CurrentOptions.Documenti_BordiColore, Integer))
    End Sub

End Class
