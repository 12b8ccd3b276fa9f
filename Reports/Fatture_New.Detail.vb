' Formats each detail record of an invoice-style ActiveReports report just before it is laid out.
' A DocumentoClass is built from the record's hidden fields, with amounts negated for credit notes
' and zeroed for transport documents (DDT), and is handed to the totals subreport along with
' widths and column visibility. The payments subreport is then shown or hidden, loaded and laid
' out, and a payment-status text is appended from PagamentiSituazioneList and
' PagamentiScadutiList. The materials list sets number formats, visible columns, a font size and
' right-to-left column positions. The detail height is worked out last, and PageFooter1 is read
' only after SetPiedeDocumento has been called.
Imports System.Math
Imports System.Drawing
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

Partial Public Class Fatture_New
    Inherits ActiveReport3

#Region "Sezione Dettaglio"
    Private Sub Detail1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.Format

        ' This handler only ever clears VisualizzaPagamenti and never sets it to True. After a DDT
        ' record has been formatted, the payments block and the payment-status block stay off for
        ' the records formatted after it.
        If chkIsDdt.Checked Then VisualizzaPagamenti = False

        FooterMaxHeight = 0

        '##### DOCUMENTO - INIZIO

        Dim Documento As New Configurazioni.DocumentoClass
        ' Documento collects the figures for the totals subreport. Its Importi list becomes that
        ' subreport's data source, and its Ritenuta and ImportoIVA decide which total columns
        ' appear.
        With Documento
            .IsNotaAccredito = chkIsNotaCredito.Checked
            .IsPreventivo = chkIsPreventivo.Checked

            ' The branch order matters. A pro-forma with the totals-only option wins even if the
            ' credit-note or DDT box is also checked. That branch adds no VAT rows, so
            ' Importi.Count is 0 and ImportoIVA is not assigned at all.
            If chkIsProForma.Checked AndAlso ConfigurazioniSoftware.CurrentOptions.ProformaStampaSoloTotale Then
                '##### PROFORMA - SOLO TOTALI - INIZIO
                .Ritenuta = 0
                .TotaleFattura = txtTotale.Value
                '##### PROFORMA - SOLO TOTALI - FINE
            ElseIf chkIsNotaCredito.Checked Then
                '##### NOTA DI CREDITO - INIZIO
                .IsNotaAccredito = True
                ' Each row is rebuilt as a new object. Imponibile, ImportoIVA and ImportoRitenuta
                ' are negated, so a taxable amount of 100 prints as -100. Codes, rates and wording
                ' are copied unchanged.
                For Each NotaCredito_Importo As Configurazioni.DocumentoImportoClass In txtImporti.Value
                    Dim Documento_Importo As New Configurazioni.DocumentoImportoClass
                    Documento_Importo.CodiceIva = NotaCredito_Importo.CodiceIva
                    Documento_Importo.Sigla = NotaCredito_Importo.Sigla
                    Documento_Importo.IvaDicitura = NotaCredito_Importo.IvaDicitura
                    Documento_Importo.Imponibile = -NotaCredito_Importo.Imponibile
                    Documento_Importo.AliquotaIVA = NotaCredito_Importo.AliquotaIVA
                    Documento_Importo.ImportoIVA = -NotaCredito_Importo.ImportoIVA
                    Documento_Importo.AliquotaRitenuta = NotaCredito_Importo.AliquotaRitenuta
                    Documento_Importo.ImportoRitenuta = -NotaCredito_Importo.ImportoRitenuta
                    .Importi.Add(Documento_Importo)
                Next
                ' The document totals get the same sign flip as the rows. A txtTotale of 122
                ' becomes a TotaleFattura of -122, which is later written into the subreport's
                ' txtTotale.
                .ImportoIVA = -txtIva.Value
                .Ritenuta = -txtRitenuta.Value
                .TotaleFattura = -txtTotale.Value
                '##### NOTA DI CREDITO - FINE
            ElseIf chkIsDdt.Checked Then
                '##### DDT - INIZIO
                .Ritenuta = 0
                ' A DDT keeps Importi empty and both totals at zero. Its totals subreport is
                ' hidden further down anyway, when the body section is handled.
                .TotaleFattura = 0
                '##### DDT - FINE
            Else
                '##### FATTURA, PROFORMA - INIZIO
                For Each Fattura_Importo As Configurazioni.DocumentoImportoClass In txtImporti.Value
                    ' Ordinary invoices and pro-formas copy every row with its sign kept as is.
                    Dim Documento_Importo As New Configurazioni.DocumentoImportoClass
                    Documento_Importo.CodiceIva = Fattura_Importo.CodiceIva
                    Documento_Importo.Sigla = Fattura_Importo.Sigla
                    Documento_Importo.IvaDicitura = Fattura_Importo.IvaDicitura
                    Documento_Importo.Imponibile = Fattura_Importo.Imponibile
                    Documento_Importo.AliquotaIVA = Fattura_Importo.AliquotaIVA
                    Documento_Importo.ImportoIVA = Fattura_Importo.ImportoIVA
                    Documento_Importo.AliquotaRitenuta = Fattura_Importo.AliquotaRitenuta
                    Documento_Importo.ImportoRitenuta = Fattura_Importo.ImportoRitenuta
                    .Importi.Add(Documento_Importo)
                Next
                .ImportoIVA = txtIva.Value
                .Ritenuta = txtRitenuta.Value
                .IvaDicitura = Documento.IvaDicitura
                .TotaleFattura = txtTotale.Value
                '##### FATTURA, PROFORMA - FINE
            End If
        End With

        '##### DOCUMENTO - FINE

        '##### SUBREPORT - TOTALI - INIZIO
        With TotaliSubReport
            .IsPreventivo = Documento.IsPreventivo : .IsNotaCredito = Documento.IsNotaAccredito

            ' The width follows the row count and the withholding: one VAT row gives CmToInch(8),
            ' several rows with withholding give 12, and anything else gives 8.5. A totals-only
            ' pro-forma has 0 rows and Ritenuta 0, so it falls through to 8.5.
            If Documento.Importi.Count = 1 Then
                .PrintWidth = CmToInch(8)
            ElseIf Documento.Ritenuta <> 0 Then
                .PrintWidth = CmToInch(12)
            Else
                .PrintWidth = CmToInch(8.5)
            End If
            .DataSource = Documento.Importi
            ' With more than one VAT row, the captions are loaded from the language table and the
            ' withholding pair is switched on. The next block can switch that pair off again.
            If Documento.Importi.Count > 1 Then
                .lblAliquota.Text = ConfigurazioniSoftware.DescrizioniInLingua(1258)
                .lblImponibile.Text = ConfigurazioniSoftware.DescrizioniInLingua(1005)
                .lblIva.Text = ConfigurazioniSoftware.DescrizioniInLingua(722)
                .lblTotaleFattura.Text = ConfigurazioniSoftware.DescrizioniInLingua(1263)
                .lblRitenuta.Text = ConfigurazioniSoftware.DescrizioniInLingua(1259)
                .lblRitenuta.Visible = True
                .txtRitenuta.Visible = True
            End If

            ' The withholding pair and the invoice-total pair depend only on whether Ritenuta is
            ' non-zero. A credit note's negative Ritenuta still counts as present.
            If Documento.Ritenuta = 0 Then
                .lblRitenuta.Visible = False
                .txtRitenuta.Visible = False
                .lblTotaleFattura.Visible = False
                .txtTotaleFattura.Visible = False
            Else
                .lblRitenuta.Visible = True
                .txtRitenuta.Visible = True
                .lblTotaleFattura.Visible = True
                .txtTotaleFattura.Visible = True
            End If

            ' A non-zero VAT amount forces the invoice-total pair back on after the withholding
            ' block may have hidden it, so VAT wins. For example, Ritenuta 0 with ImportoIVA 22
            ' still shows txtTotaleFattura.
            If Documento.ImportoIVA = 0 Then
                .lblIva.Visible = False
                .txtIva.Visible = False
            Else
                .lblIva.Visible = True
                .txtIva.Visible = True
                .lblTotaleFattura.Visible = True
                .txtTotaleFattura.Visible = True
            End If

            ' The grand total is right-aligned to the right edge of lblIva, and its caption sits
            ' to its left with a CmToInch(0.1) gap. lblIva's geometry is used even when lblIva has
            ' just been hidden.
            .txtTotale.Left = .lblIva.Left + .lblIva.Width - .txtTotale.Width
            .lblTotale.Left = .txtTotale.Left - .lblTotale.Width - CmToInch(0.1)

            ' The caption text depends on the credit-note flag. The configured currency is then
            ' appended in brackets.
            If Not Documento.IsNotaAccredito Then
                .lblTotale.Text = ConfigurazioniSoftware.DescrizioniInLingua(723)
            Else
                .lblTotale.Text = ConfigurazioniSoftware.DescrizioniInLingua(782)
            End If
            .lblTotale.Text &= " " & "(" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"

            .txtTotale.OutputFormat = ConfigurazioniSoftware.getFormatoNumeri()
            ' TotaleFattura already carries the credit-note sign, so no further sign handling is
            ' needed here.
            .txtTotale.Value = Documento.TotaleFattura
            .txtTotaleFattura.OutputFormat = ConfigurazioniSoftware.getFormatoNumeri()

            ' The Double is tested as a Boolean, so any non-zero stamp duty, negative included,
            ' shows the pair. Zero clears both texts and hides them.
            Dim ImpostaBollo As Double = txtImpostaBollo.Value
            If ImpostaBollo Then
                .lblImpostaBollo.Text = ConfigurazioniSoftware.DescrizioniInLingua(1427) & " " & "(" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
                .txtImpostaBollo.Text = ImpostaBollo.ToString(ConfigurazioniSoftware.getFormatoNumeri)
                .lblImpostaBollo.Visible = True
                .txtImpostaBollo.Visible = True
            Else
                .lblImpostaBollo.Text = String.Empty
                .txtImpostaBollo.Text = String.Empty
                .lblImpostaBollo.Visible = False
                .txtImpostaBollo.Visible = False
            End If

        End With
        '##### SUBREPORT - TOTALI - FINE

        '##### IVA - DICITURA - INIZIO

        If Me.lblIvaDicitura.Text.Length > 0 Then
            ' The label is shown only when it holds text. Its position and height are set later,
            ' where the notice heights are added to ItemHeight.
            Me.lblIvaDicitura.Visible = True
        Else
            Me.lblIvaDicitura.Visible = False
        End If

        '##### IVA - DICITURA - FINE

        '##### BOLLO - DICITURA - INIZIO

        If Me.lblImpostaBolloDicitura.Text.Length > 0 Then
            ' The stamp-duty notice follows the same rule: visible only when not empty, and
            ' measured later.
            Me.lblImpostaBolloDicitura.Visible = True
        Else
            Me.lblImpostaBolloDicitura.Visible = False
        End If

        '##### BOLLO - DICITURA - FINE

        '##### RITENUTA - DICITURA - INIZIO

        If ConfigurazioniSoftware.CurrentOptions.RitenutaTesto.Length > 0 AndAlso Not Documento.Ritenuta = 0 Then
            Me.lblRitenutaDicitura.Visible = False
        Else
            Me.lblRitenutaDicitura.Visible = False
        End If

        '##### RITENUTA - DICITURA - FINE

        '##### PAGAMENTI - INIZIO
        If VisualizzaPagamenti AndAlso ConfigurazioniSoftware.CurrentOptions.StampaPagamenti Then
            ' The payments subreport needs VisualizzaPagamenti, the global StampaPagamenti option,
            ' a record that is not a credit note, and chkHasStampaPagamenti checked.
            If chkIsNotaCredito.Checked Then
                SubReportPagamenti.Visible = False
            ElseIf Not chkHasStampaPagamenti.Checked Then
                SubReportPagamenti.Visible = False
            Else
                SubReportPagamenti.Visible = True
            End If
        Else
            SubReportPagamenti.Visible = False
        End If

        Dim pagamentiList As New List(Of Configurazioni.PagamentoClass)

        If SubReportPagamenti.Visible Then

            ' Instalments are fetched only when the subreport survived the checks above. Otherwise
            ' pagamentiList stays an empty list.
            pagamentiList = GestionePagamenti.LoadForFattura(txtData.Value, txtID.Value, txtPagamentiRiferimenti.Value)

            If pagamentiList.Count > 0 Then
                ' With exactly one instalment and a payment text holding the
                ' <<Fattura-DataScadenza>> placeholder, the due date is written into the text. The
                ' subreport is then hidden, so the date appears inline rather than as a one-row
                ' table.
                If pagamentiList.Count = 1 AndAlso Me.txtPagamento.Text.Length > 0 AndAlso Me.txtPagamento.Text.Contains("<<Fattura-DataScadenza>>") Then
                    Me.txtPagamento.Text = Me.txtPagamento.Text.Replace("<<Fattura-DataScadenza>>", pagamentiList(0).DataScadenza.ToShortDateString)
                    Me.SubReportPagamenti.CanGrow = False
                    Me.SubReportPagamenti.Visible = False
                Else
                    ' In every other case the placeholder is simply removed, including one
                    ' instalment with no placeholder in the text.
                    Me.txtPagamento.Text = Me.txtPagamento.Text.Replace("<<Fattura-DataScadenza>>", String.Empty)

                    With Me.PagamentiSubReport
                        ' The subreport takes 30% of the body width. A body of 6.5 in gives 1.95
                        ' in, and the border shape spans that whole width.
                        .PrintWidth = CSng(txtCorpoDocumento.Width * 0.3)

                        .ShapeScadenze.Top = 0
                        .ShapeScadenze.Left = 0
                        .ShapeScadenze.Width = .PrintWidth

                        With Me.PagamentiSubReport.lblScadenze
                            .Top = CmToInch(0.1)
                            .Left = CmToInch(0.1)
                            ' The header is inset by CmToInch(0.1) on both sides, so its width is
                            ' PrintWidth minus twice that inset.
                            .Width = PagamentiSubReport.PrintWidth - (.Left * 2)

                            .Text = ConfigurazioniSoftware.DescrizioniInLingua(925)
                            .Alignment = TextAlignment.Center
                            .Font = New Font(txtClienteIndirizzo.Font.FontFamily, txtClienteIndirizzo.Font.Size, FontStyle.Bold, txtClienteIndirizzo.Font.Unit)

                            .BackColor = Color.FromArgb(ConfigurazioniSoftware.CurrentOptions.PagamentiColoreSfondo)
                            .ForeColor = Color.FromArgb(ConfigurazioniSoftware.CurrentOptions.PagamentiColoreTesto)
                        End With

                        With Me.PagamentiSubReport.lblData
                            ' The column captions sit CmToInch(0.2) below the header. The date
                            ' column gets 45% of the header width.
                            .Top = Me.PagamentiSubReport.lblScadenze.Top + Me.PagamentiSubReport.lblScadenze.Height + CmToInch(0.2)
                            .Left = Me.PagamentiSubReport.lblScadenze.Left
                            .Width = Me.PagamentiSubReport.lblScadenze.Width * 0.45

                            .Text = ConfigurazioniSoftware.DescrizioniInLingua(926)
                            .Alignment = TextAlignment.Center
                            .Font = txtClienteIndirizzo.Font

                            .BackColor = Color.FromArgb(ConfigurazioniSoftware.CurrentOptions.PagamentiColoreSfondo)
                            .ForeColor = Color.FromArgb(ConfigurazioniSoftware.CurrentOptions.PagamentiColoreTesto)
                        End With

                        ' The group header ends CmToInch(0.2) below the captions. The detail
                        ' fields at Top 0 then start right under them.
                        .GroupHeader1.Height = Me.PagamentiSubReport.lblData.Top + Me.PagamentiSubReport.lblData.Height + CmToInch(0.2)

                        With .txtScadenzaData
                            .Top = 0
                            .Left = Me.PagamentiSubReport.lblData.Left
                            .Width = Me.PagamentiSubReport.lblData.Width

                            .Font = txtClienteIndirizzo.Font
                            ' DataField binds to the DataScadenza property of each PagamentoClass
                            ' in pagamentiList, printed as a short date.
                            .DataField = "DataScadenza"
                            .OutputFormat = "Short Date"
                            .Alignment = TextAlignment.Center

                            .BackColor = Color.FromArgb(ConfigurazioniSoftware.CurrentOptions.PagamentiColoreSfondo)
                            .ForeColor = Color.FromArgb(ConfigurazioniSoftware.CurrentOptions.PagamentiColoreTesto)
                        End With

                        With Me.PagamentiSubReport.lblImporto
                            .Top = Me.PagamentiSubReport.lblData.Top
                            .Left = Me.PagamentiSubReport.lblData.Left + Me.PagamentiSubReport.lblData.Width
                            ' The amount column starts where the date column ends and finishes at
                            ' x = lblScadenze.Width. For a 2 in header at 0.04 in, the date column
                            ' spans 0.04–0.94 in and the amount column 0.94–2 in.
                            .Width = Me.PagamentiSubReport.lblScadenze.Width - .Left

                            .Text = ConfigurazioniSoftware.DescrizioniInLingua(927)
                            .Alignment = TextAlignment.Right
                            .Font = txtClienteIndirizzo.Font

                            .BackColor = Color.FromArgb(ConfigurazioniSoftware.CurrentOptions.PagamentiColoreSfondo)
                            .ForeColor = Color.FromArgb(ConfigurazioniSoftware.CurrentOptions.PagamentiColoreTesto)
                        End With

                        With Me.PagamentiSubReport.txtScadenzaImporto
                            .Top = Me.PagamentiSubReport.txtScadenzaData.Top
                            .Left = Me.PagamentiSubReport.lblImporto.Left
                            .Width = Me.PagamentiSubReport.lblImporto.Width

                            .Font = Me.PagamentiSubReport.txtScadenzaData.Font
                            .Alignment = TextAlignment.Right
                            .DataField = "Importo"
                            .OutputFormat = ConfigurazioniSoftware.getFormatoNumeri()

                            .BackColor = Color.FromArgb(ConfigurazioniSoftware.CurrentOptions.PagamentiColoreSfondo)
                            .ForeColor = Color.FromArgb(ConfigurazioniSoftware.CurrentOptions.PagamentiColoreTesto)
                        End With

                        .ShapeScadenze.LineColor = Color.FromArgb(ConfigurazioniSoftware.CurrentOptions.Documenti_BordiColore)

                        ' The data source is assigned only after every field has been placed and
                        ' bound.
                        .DataSource = pagamentiList
                    End With

                    ' The host control takes the subreport's width, lines up with ShapeDettaglio's
                    ' left edge and may grow with the number of instalments.
                    SubReportPagamenti.Width = Me.PagamentiSubReport.PrintWidth
                    SubReportPagamenti.Left = ShapeDettaglio.Left
                    SubReportPagamenti.CanGrow = True
                    Me.SubReportPagamenti.Visible = True
                End If
            Else
                ' With no instalments the host is hidden and cannot grow, so it takes no vertical
                ' space.
                Me.SubReportPagamenti.CanGrow = False
                Me.SubReportPagamenti.Visible = False
            End If
        Else
            Me.SubReportPagamenti.CanGrow = False
            Me.SubReportPagamenti.Visible = False
        End If

        '##### PAGAMENTI - FINE

        '##### PAGAMENTI - STAMPA SITUAZIONE DOCUMENTI - INIZIO
        Dim IDCliente As Integer = 0
        With Me.txtClienteCodice
            ' AndAlso makes the late-bound .Value > 0 comparison run only after the null and blank
            ' checks. A missing, blank or non-positive code leaves IDCliente at 0.
            If .Value IsNot Nothing AndAlso .Value.ToString.TrimEnd.Length > 0 AndAlso .Value > 0 Then
                IDCliente = .Value
            End If
        End With

        ' The status text needs the status option and an entry for this customer. A stored value
        ' of 2 selects the overdue wording with its document list, and any other value selects the
        ' OK wording.
        If VisualizzaPagamenti AndAlso ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_StampaSituazione AndAlso PagamentiSituazioneList.Count > 0 AndAlso PagamentiSituazioneList.ContainsKey(IDCliente) Then
            If Me.txtPagamento.Text Is Nothing Then Me.txtPagamento.Text = String.Empty
            ' The status goes on its own line when the payment text already has content.
            If Me.txtPagamento.Text.Length > 0 Then Me.txtPagamento.Text &= Environment.NewLine

            If PagamentiSituazioneList(IDCliente) = 2 Then
                Me.txtPagamento.Text &= ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_DicituraSituazioneInsoluti
                ' The text opens with " (" and a caption, then each overdue document number
                ' followed by " - ". It relies on PagamentiScadutiList having an entry for every
                ' customer marked 2.
                Dim DicituraDocumenti As String = " " & "(" & ConfigurazioniSoftware.DescrizioniInLingua(1372)
                Dim Totale As Double = 0.0
                For Each Pagamento As Configurazioni.PagamentoClass In PagamentiScadutiList(IDCliente)
                    DicituraDocumenti &= Pagamento.DocumentoNumero & " - "
                    Totale += Pagamento.Importo
                Next
                ' Cutting the last three characters drops the trailing " - ". Documents 12 and 15
                ' of 100 and 50 give "12 - 15", followed by the total 150 and a closing bracket.
                DicituraDocumenti = DicituraDocumenti.Substring(0, DicituraDocumenti.Length - 3)
                Me.txtPagamento.Text &= DicituraDocumenti & " " & ConfigurazioniSoftware.DescrizioniInLingua(1373) & " " & ConfigurazioniSoftware.CurrentOptions.Valuta & " " & Totale.ToString(ConfigurazioniSoftware.getFormatoNumeri) & ")"
            Else
                Me.txtPagamento.Text &= ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_DicituraSituazioneOK
            End If
        End If
        '##### PAGAMENTI - STAMPA SITUAZIONE DOCUMENTI - FINE

        '##### CORPO DOCUMENTO - INIZIO
        txtCorpoDocumento.Text = txtCorpoDocumento.Text.Trim
        ' Both bodies are trimmed, so the emptiness test and the <<K7>> split below see no
        ' surrounding whitespace.
        txtCorpoDocumentoOLD.Text = txtCorpoDocumentoOLD.Text.Trim
        'se si tratta di un preventivo allora utilizzo il campo memo
        If chkIsPreventivo.Checked Then
            ' A quote renders its body text as HTML and hides the totals. So does a DDT. Otherwise
            ' the totals subreport is right-aligned inside ShapeDettaglio with a CmToInch(0.1)
            ' inset, using the PrintWidth chosen earlier.
            txtCorpoDocumento.Html = txtCorpoDocumento.Text
            SubReportTotali.Visible = False
        ElseIf chkIsDdt.Checked Then
            SubReportTotali.Visible = False
        Else
            SubReportTotali.Width = TotaliSubReport.PrintWidth
            SubReportTotali.Left = ShapeDettaglio.Left + ShapeDettaglio.Width - TotaliSubReport.PrintWidth - CmToInch(0.1)
            SubReportTotali.Visible = True
        End If
        '##### CORPO DOCUMENTO - FINE

        '##### GESTIONE MATERIALI - INIZIO
        Dim ListMateriali As List(Of Configurazioni.FatturaMaterialeClass) = txtMateriali.Value
        ' These maxima are sample values. Each one is formatted into its column to measure the
        ' widest content when the columns are sized.
        Dim MaxQta As Double = 0
        Dim MaxSconto As Double = 0
        Dim MaxImportoUnitario As Double = 0
        Dim MaxImportoTotale As Double = 0

        ' An empty materials list leaves the free-text body in charge and skips the column layout.
        If ListMateriali.Count > 0 Then

            txtCorpoDocumentoOLD.Visible = True

            Dim ListMaterialiComplete As New List(Of Configurazioni.FatturaMaterialeClass)

            ' The formats start with no decimals. A decimal tail is appended after the scan, once
            ' the longest tail per column is known.
            QuantitaFormat = "0"
            ScontoFormat = "0"
            ImportiFormat = ConfigurazioniSoftware.CurrentOptions.Valuta & " " & ("###,0")
            TotaleFormat = ConfigurazioniSoftware.CurrentOptions.Valuta & " " & ("###,0")

            ' Every column starts hidden and is switched on by the first row with a non-zero value
            ' in it.
            QtaPrint = False
            ScontoPrint = False
            CIvaPrint = False
            ImportoUnitarioPrint = False
            ImportoTotalePrint = False

            'Aggiungo il vecchio corpo ddt alla lista
            If txtCorpoDocumentoOLD.Text.Trim.Length > 0 OrElse CDbl(txtInterventiOrdinari.Value) <> 0 Then
                If txtCorpoDocumentoOLD.Text.Contains("<<K7>>") Then txtCorpoDocumentoOLD.Text = txtCorpoDocumentoOLD.Text.Substring(0, txtCorpoDocumentoOLD.Text.IndexOf("<<K7>>")).TrimEnd
                Dim Old_Material As New Configurazioni.FatturaMaterialeClass
                Old_Material.MaterialeDescrizione = txtCorpoDocumentoOLD.Text
                Old_Material.MaterialeImportoTotale = txtInterventiOrdinari.Value
                ListMaterialiComplete.Add(Old_Material)
                MaxImportoTotale = Old_Material.MaterialeImportoTotale
            End If

            'variabili locali
            Dim Num As String
            ' Format follows the current culture, so the decimal tail is counted after that
            ' culture's separator. A quantity of 2.125 has a 3-digit tail, so QuantitaFormat
            ' becomes "0.000".
            Dim Sep As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Dim NumDec As Integer
            Dim MaxDecNumQta As Integer = 0
            Dim MaxDecNumSconto As Integer = 0
            Dim MaxDecNumImportiUnitari As Integer = 2 'Viene sempre forzato almeno 2
            Dim MaxDecNumTotale As Integer = 2 'Viene sempre forzato almeno 2
            'determino la coda dei decimali più lunga
            For Each item As Configurazioni.FatturaMaterialeClass In ListMateriali
                ' On discounted rows, a zero quantity takes the unit price from the total, and
                ' otherwise the total is rebuilt as unit price times quantity. The discount is
                ' then applied. 3 × 10 at 10% gives 27, and a zero-quantity total of 50 at 20%
                ' gives 40.
                If item.MaterialeSconto <> 0 Then
                    If item.MaterialeQuantita = 0 Then
                        item.MaterialeImportoUnitario = item.MaterialeImportoTotale
                    Else
                        item.MaterialeImportoTotale = item.MaterialeImportoUnitario * item.MaterialeQuantita
                    End If
                    item.MaterialeImportoTotale = item.MaterialeImportoTotale * (1.0R - (item.MaterialeSconto / 100.0R))
                    MaxSconto = Math.Max(MaxSconto, item.MaterialeSconto)
                End If
                ListMaterialiComplete.Add(item)
                ' A Double used as a condition is true when non-zero, so any row with a quantity
                ' shows the quantity column.
                If item.MaterialeQuantita Then QtaPrint = True
                MaxQta = Math.Max(MaxQta, Math.Abs(item.MaterialeQuantita))
                Num = Format(item.MaterialeQuantita, "0.#########################")
                NumDec = 0
                If Num.IndexOf(Sep) > 0 Then
                    NumDec = Num.Substring(Num.IndexOf(Sep) + 1).Length 'recupera la coda dei decimali
                End If
                If NumDec > 0 AndAlso NumDec > MaxDecNumQta Then
                    MaxDecNumQta = NumDec 'mantiene la coda più lunga
                End If
                ' The discount column never appears on a DDT. The decimal tail is still measured
                ' on every row.
                If Not chkIsDdt.Checked AndAlso item.MaterialeSconto Then ScontoPrint = True
                Num = Format(item.MaterialeSconto, "0.#########################")
                NumDec = 0
                If Num.IndexOf(Sep) > 0 Then
                    NumDec = Num.Substring(Num.IndexOf(Sep) + 1).Length 'recupera la coda dei decimali
                End If
                If NumDec > 0 AndAlso NumDec > MaxDecNumSconto Then
                    MaxDecNumSconto = NumDec 'mantiene la coda più lunga
                End If
                ' Prices and totals print on invoices, and on DDTs only for customers with
                ' chkClienteHasDdtStampaImporti checked.
                If Not chkIsDdt.Checked OrElse chkClienteHasDdtStampaImporti.Checked Then If item.MaterialeImportoUnitario Then ImportoUnitarioPrint = True
                MaxImportoUnitario = Math.Max(MaxImportoUnitario, Math.Abs(item.MaterialeImportoUnitario))
                Num = Format(item.MaterialeImportoUnitario, "0.#########################")
                NumDec = 0
                If Num.IndexOf(Sep) > 0 Then
                    NumDec = Num.Substring(Num.IndexOf(Sep) + 1).Length
                End If
                If NumDec > 0 AndAlso NumDec > MaxDecNumImportiUnitari Then
                    MaxDecNumImportiUnitari = NumDec
                End If
                If Not chkIsDdt.Checked OrElse chkClienteHasDdtStampaImporti.Checked Then If item.MaterialeImportoTotale Then ImportoTotalePrint = True
                MaxImportoTotale = Math.Max(MaxImportoTotale, Math.Abs(item.MaterialeImportoTotale))
                Num = Format(item.MaterialeImportoTotale, "0.#########################")
                NumDec = 0
                If Num.IndexOf(Sep) > 0 Then
                    NumDec = Num.Substring(Num.IndexOf(Sep) + 1).Length
                End If
                If NumDec > 0 AndAlso NumDec > MaxDecNumTotale Then
                    MaxDecNumTotale = NumDec
                End If
                ' The VAT-code column appears once any non-DDT row has a MaterialeCodiceIva other
                ' than 1.
                If Not chkIsDdt.Checked AndAlso item.MaterialeCodiceIva <> 1 Then CIvaPrint = True
            Next

            'compila la stringa di formattazione
            If MaxDecNumQta > 0 Then QuantitaFormat &= "." & FunzioniStringhe.String_Repeat("0", MaxDecNumQta)
            ' Each format gains a dot and as many zeros as the longest tail. A unit price with a
            ' 3-digit tail turns ImportiFormat into the currency followed by " ###,0.000".
            If MaxDecNumSconto > 0 Then ScontoFormat &= "." & FunzioniStringhe.String_Repeat("0", MaxDecNumSconto)
            If MaxDecNumImportiUnitari > 0 Then ImportiFormat &= "." & FunzioniStringhe.String_Repeat("0", MaxDecNumImportiUnitari)
            If MaxDecNumTotale > 0 Then TotaleFormat &= "." & FunzioniStringhe.String_Repeat("0", MaxDecNumTotale)

            'assegna la data source
            MaterialiSubReport.DataSource = ListMaterialiComplete
            SubReportMateriali.Visible = True
        Else
            ' Without materials, the description caption and the old free-text body are shown
            ' instead.
            lblDescrizione.Visible = True
            txtCorpoDocumentoOLD.Visible = False
            SubReportMateriali.Visible = False
        End If

        If SubReportMateriali.Visible Then
            'determina quanto layoyt stretto usare
            Dim IntestazioneUp As Integer = 19
            ' The font shrinks as rows increase, and the threshold rises from 19 to 23 when the
            ' header is not printed. With the header printed, 18 rows keep full size, 19–22 use
            ' size minus 2, and 23 or more use size minus 3.
            If Not ConfigurazioniSoftware.CurrentOptions.StampaIntestazioneInFattura Then IntestazioneUp += 4
            Dim charFont As Font
            Select Case ListMateriali.Count
                Case Is < IntestazioneUp
                    charFont = New Font(txtClienteIndirizzo.Font.FontFamily, txtClienteIndirizzo.Font.Size, FontStyle.Regular, txtClienteIndirizzo.Font.Unit)
                Case Is < IntestazioneUp + 4
                    charFont = New Font(txtClienteIndirizzo.Font.FontFamily, txtClienteIndirizzo.Font.Size - 2, FontStyle.Regular, txtClienteIndirizzo.Font.Unit)
                Case Else
                    charFont = New Font(txtClienteIndirizzo.Font.FontFamily, txtClienteIndirizzo.Font.Size - 3, FontStyle.Regular, txtClienteIndirizzo.Font.Unit)
            End Select
            'Sistema il Subreport dei Materiali in base alle informazioni elaborate
            With MaterialiSubReport
                'Setto le larghezze
                .PrintWidth = txtCorpoDocumento.Width
                .GestioneCodiciIva = Me.GestioneCodiciIva

                .txtMaterialeDescrizione.Font = charFont

                ' The two Page objects are used only to measure text: one with the row font, one
                ' with a bold copy for the captions.
                Dim pageTestFont As New Page, pageTitleFont As New Page
                pageTestFont.Font = charFont
                pageTitleFont.Font = New Font(pageTestFont.Font, FontStyle.Bold)

                ' Columns are placed right to left, starting 1% in from PrintWidth. Each column's
                ' width is the larger of its caption and its sample value, and LeftPoint then
                ' moves left by that width plus the margin. At 7 in, a 0.8 in total column sits at
                ' 6.13 and LeftPoint becomes 6.06.
                Dim MarginX As Single = CSng(.PrintWidth * 0.01)
                Dim LeftPoint As Single = .PrintWidth - MarginX
                If CIvaPrint Then
                    With .txtMaterialeCodiceIva
                        ' "STD" is the sample text used to size the VAT-code column.
                        .Text = "STD"
                        .Font = charFont
                        Me.lblMaterialeCodiceIva.Font = pageTitleFont.Font
                        .Width = Math.Max(pageTitleFont.MeasureText(Me.lblMaterialeCodiceIva.Text).Width, pageTestFont.MeasureText(.Text).Width)
                        .Left = LeftPoint - .Width
                        LeftPoint = .Left - MarginX
                        Me.lblMaterialeCodiceIva.Left = .Left
                        Me.lblMaterialeCodiceIva.Width = .Width
                        .Visible = True
                    End With
                    ' The caption's final position is copied into the subreport's matching
                    ' properties.
                    .lblMaterialeCodiceIva_Left = Me.lblMaterialeCodiceIva.Left
                    .lblMaterialeCodiceIva_Width = Me.lblMaterialeCodiceIva.Width
                    Me.lblMaterialeCodiceIva.Visible = True
                Else
                    .txtMaterialeCodiceIva.Visible = False
                    Me.lblMaterialeCodiceIva.Visible = False
                End If

                If ImportoTotalePrint Then
                    With .txtMaterialeImportoTotale
                        .OutputFormat = TotaleFormat
                        ' The largest absolute total, in TotaleFormat, is the sample used to size
                        ' this column.
                        .Value = MaxImportoTotale
                        .Font = charFont
                        Me.lblMaterialeImportoTotale.Font = pageTitleFont.Font
                        'la propria larghezza massima ha uno spazio finale (necessario in 99.9%)
                        .Width = CSng(Math.Max(pageTitleFont.MeasureText(Me.lblMaterialeImportoTotale.Text).Width, pageTestFont.MeasureText(.Text).Width) + 0.1)
                        .Left = LeftPoint - .Width
                        LeftPoint = .Left - MarginX
                        Me.lblMaterialeImportoTotale.Left = .Left
                        Me.lblMaterialeImportoTotale.Width = .Width
                        .Visible = True
                    End With
                    .lblMaterialeImportoTotale_Left = Me.lblMaterialeImportoTotale.Left
                    .lblMaterialeImportoTotale_Width = Me.lblMaterialeImportoTotale.Width
                    Me.lblMaterialeImportoTotale.Visible = True
                Else
                    .txtMaterialeImportoTotale.Visible = False
                    Me.lblMaterialeImportoTotale.Visible = False
                End If

                If ScontoPrint Then
                    With .txtMaterialeSconto
                        .OutputFormat = ScontoFormat
                        ' MaxSconto holds the largest signed discount, not an absolute value.
                        .Value = MaxSconto
                        .Font = charFont
                        Me.lblMaterialeSconto.Font = pageTitleFont.Font
                        .Width = Math.Max(pageTitleFont.MeasureText(Me.lblMaterialeSconto.Text).Width, pageTestFont.MeasureText(.Text).Width)
                        .Left = LeftPoint - .Width
                        LeftPoint = .Left - MarginX
                        Me.lblMaterialeSconto.Left = .Left
                        Me.lblMaterialeSconto.Width = .Width
                        .Visible = True
                    End With
                    .lblMaterialeSconto_Left = Me.lblMaterialeSconto.Left
                    .lblMaterialeSconto_Width = Me.lblMaterialeSconto.Width
                    Me.lblMaterialeSconto.Visible = True
                Else
                    .txtMaterialeSconto.Visible = False
                    Me.lblMaterialeSconto.Visible = False
                End If


                If ImportoUnitarioPrint Then
                    '###################### IMPORTO UNITARIO - INIZIO
                    With .txtMaterialeImportoUnitario
                        .OutputFormat = ImportiFormat
                        .Value = MaxImportoUnitario
                        .Font = charFont
                        Me.lblMaterialeImportoUnitario.Font = pageTitleFont.Font
                        'la propria larghezza massima ha uno spazio finale (necessario in 99.9%)
                        .Width = CSng(Math.Max(pageTitleFont.MeasureText(Me.lblMaterialeImportoUnitario.Text).Width, pageTestFont.MeasureText(.Text).Width) + 0.1)
                        .Left = LeftPoint - .Width
                        LeftPoint = .Left - MarginX
                        Me.lblMaterialeImportoUnitario.Left = .Left
                        Me.lblMaterialeImportoUnitario.Width = .Width
                        .Visible = True
                    End With
                    .lblMaterialeImportoUnitario_Left = Me.lblMaterialeImportoUnitario.Left
                    .lblMaterialeImportoUnitario_Width = Me.lblMaterialeImportoUnitario.Width
                    Me.lblMaterialeImportoUnitario.Visible = True
                Else
                    .txtMaterialeImportoUnitario.Visible = False
                    Me.lblMaterialeImportoUnitario.Visible = False
                End If


                If QtaPrint Then
                    '###################### QUANTITA - INIZIO
                    With .txtMaterialeQuantita
                        .OutputFormat = QuantitaFormat
                        ' The largest absolute quantity in QuantitaFormat sizes the quantity
                        ' column. It is the last numeric column placed, just right of the
                        ' description.
                        .Value = MaxQta
                        .Font = charFont

                        Me.lblMaterialeQuantita.Font = pageTitleFont.Font

                        .Width = Math.Max(pageTitleFont.MeasureText(Me.lblMaterialeQuantita.Text).Width, pageTestFont.MeasureText(.Text).Width)
                        .Left = LeftPoint - .Width
                        LeftPoint = .Left - MarginX

                        Me.lblMaterialeQuantita.Left = .Left
                        Me.lblMaterialeQuantita.Width = .Width
                        .Visible = True
                    End With
                    '###################### QUANTITA - FINE
                    .lblMaterialeQuantita_Left = Me.lblMaterialeQuantita.Left
                    .lblMaterialeQuantita_Width = Me.lblMaterialeQuantita.Width
                    Me.lblMaterialeQuantita.Visible = True
                Else
                    .txtMaterialeQuantita.Visible = False
                    Me.lblMaterialeQuantita.Visible = False
                End If

                ' The description field and its caption take everything from 0 up to the LeftPoint
                ' left by the numeric columns.
                .txtMaterialeDescrizione.Width = LeftPoint
                Me.lblMaterialeDescrizione.Width = LeftPoint

            End With
            ' With materials shown, both free-text bodies are emptied, so their text is not
            ' printed alongside the subreport.
            txtCorpoDocumentoOLD.Text = String.Empty
            txtCorpoDocumento.Text = String.Empty
        End If
        ' The captions follow the materials subreport. A quote always shows its HTML body instead
        ' of the old body.
        lblMaterialeDescrizione.Visible = SubReportMateriali.Visible
        If Not SubReportMateriali.Visible Then lblMaterialeQuantita.Visible = False
        If Not SubReportMateriali.Visible Then lblMaterialeImportoUnitario.Visible = False
        lblDescrizione.Visible = Not SubReportMateriali.Visible
        If chkIsPreventivo.Checked Then
            txtCorpoDocumento.Visible = True
            txtCorpoDocumentoOLD.Visible = False
        Else
            txtCorpoDocumento.Visible = SubReportMateriali.Visible
            txtCorpoDocumentoOLD.Visible = Not SubReportMateriali.Visible
        End If

        '##### GESTIONE MATERIALI - FINE
        If Not SubReportMateriali.Visible AndAlso txtCorpoDocumentoOLD.Text.Contains("<<K7>>") Then
            ' The text before <<K7>> is kept, along with the first line after it, skipping the
            ' marker's 6 characters. Spaces are then added between the two parts while the
            ' paragraph stays no taller than a txtDataDocumento line measured with PageStd.
            Dim K7OLD As String = txtCorpoDocumentoOLD.Text
            Dim K7Testo As String = K7OLD.Substring(0, K7OLD.IndexOf("<<K7>>")).TrimEnd
            Dim K7Numeri As String = K7OLD.Substring(K7OLD.IndexOf("<<K7>>") + 6).Trim
            If K7Numeri.Contains(ControlChars.CrLf) Then K7Numeri = K7Numeri.Substring(0, K7Numeri.IndexOf(ControlChars.CrLf)).TrimEnd
            Dim i As Integer = 0
            txtCorpoDocumentoOLD.Text = K7Testo & Space(i) & K7Numeri
            Dim pCorpoDet As New Page
            pCorpoDet.Font = txtCorpoDocumentoOLD.Font
            While pCorpoDet.MeasureParagraphHeight(txtCorpoDocumentoOLD.Text, txtCorpoDocumentoOLD.Width).Height <= PageStd.MeasureParagraphHeight(txtDataDocumento.Text, txtDataDocumento.Width).Height
                i += 1
                txtCorpoDocumentoOLD.Text = K7Testo & Space(i) & K7Numeri
                ' The loop stops after 101 attempts, even if the text never wraps.
                If i > 100 Then Exit While
            End While
            ' i is backed off to the last count that fitted: if 5 spaces first cause a wrap, 4 are
            ' used. If even zero spaces exceed the reference height, 1 space is used.
            If i = 0 Then
                i = 1
            Else
                i -= 1
            End If
            txtCorpoDocumentoOLD.Text = K7Testo & Space(i) & K7Numeri
            ' Any lines after the first CRLF in the original text are appended again unchanged.
            If K7OLD.Contains(ControlChars.CrLf) Then txtCorpoDocumentoOLD.Text &= K7OLD.Substring(K7OLD.IndexOf(ControlChars.CrLf))
        End If

        '##### DETAIL - INIZIO

        txtDimensioningDetail.Visible = True
        ' The invisible dimensioning control starts at the top and later receives the full detail
        ' height, which stretches the detail section.
        txtDimensioningDetail.Top = 0

        'Base Detail

        Dim DetailHeight As Single = Me.PageSettings.PaperHeight - GroupHeader1.Height - Me.PageSettings.Margins.Top - Me.PageSettings.Margins.Bottom - txtDimensioningDetail.Top
        ' The available height is paper height minus group header, top and bottom margins, and
        ' page header. For example, 11.69 in paper, a 1 in group header and 0.4 in margins leave
        ' 9.89 in.
        If PageHeader1.Visible Then DetailHeight -= PageHeader1.Height

        ' The footer's visibility and height are read only after SetPiedeDocumento has run.
        Me.SetPiedeDocumento()

        If PageFooter1.Visible Then
            ' The footer is padded by CmToInch(0.3), and the padded height is subtracted from the
            ' space left for the detail.
            PageFooter1.Height = PageFooter1.Height + CmToInch(0.3)
            DetailHeight -= PageFooter1.Height
        End If

        'Configura gli elementi in base all'oggetto

        GroupFooter1.NewPage = NewPage.None
        ' All page-break settings are reset first, so a previous record's choice does not carry
        ' over.
        GroupHeader1.NewPage = NewPage.None
        Detail1.NewPage = NewPage.None

        GroupFooter1.Visible = False
        ' A DDT prints its group footer and breaks the page after it, and that footer's height is
        ' subtracted. Other documents break after the detail, and without a page footer
        ' CmToInch(2) is reserved as well.
        If chkIsDdt.Checked Then
            GroupFooter1.NewPage = NewPage.After
            GroupFooter1.Visible = True
            DetailHeight -= GroupFooter1.Height
        ElseIf PageFooter1.Visible Then
            Detail1.NewPage = NewPage.After
        Else
            Detail1.NewPage = NewPage.After
            DetailHeight -= CmToInch(2)
        End If

        '### RITENUTA - DICITURA - INIZIO
        Dim ItemHeight As Single = 0
        With lblRitenutaDicitura
            If .Visible Then
                PageStd.Font = lblRitenutaDicitura.Font
                ' Each visible notice is sized to its measured paragraph height times 1.3. That
                ' height plus a CmToInch(0.1) gap is added to ItemHeight.
                .Height = PageStd.MeasureParagraphHeight(.Text, .Width).Height * 1.3
                ItemHeight += .Height + CmToInch(0.1)
            End If
        End With
        '### RITENUTA - DICITURA - FINE

        '### IVA - DICITURA - INIZIO
        With lblIvaDicitura
            If .Visible Then
                .Alignment = TextAlignment.Center
                PageStd.Font = .Font
                ' A notice that fits on one line within the totals width is centred under the
                ' totals. A longer one spans the whole ShapeDettaglio.
                If PageStd.MeasureText(.Text).Width <= SubReportTotali.Width Then
                    .Left = SubReportTotali.Left
                    .Width = SubReportTotali.Width
                Else
                    .Left = ShapeDettaglio.Left
                    .Width = ShapeDettaglio.Width
                End If
                .Height = PageStd.MeasureParagraphHeight(.Text, .Width).Height * 1.3
                ItemHeight += .Height + CmToInch(0.1)
            End If
        End With
        '### IVA - DICITURA - FINE

        '### BOLLO - DICITURA - INIZIO
        With lblImpostaBolloDicitura
            If .Visible Then
                .Alignment = TextAlignment.Center
                PageStd.Font = .Font
                If PageStd.MeasureText(.Text).Width <= SubReportTotali.Width Then
                    .Left = SubReportTotali.Left
                    .Width = SubReportTotali.Width
                Else
                    .Left = ShapeDettaglio.Left
                    .Width = ShapeDettaglio.Width
                End If
                .Height = PageStd.MeasureParagraphHeight(.Text, .Width).Height * 1.3
                ItemHeight += .Height + CmToInch(0.1)
            End If
        End With
        '### BOLLO - DICITURA - FINE

        'Scorciatoia per escludere PageFooter dal PageStd
        If PageFooter1.Visible Then
            ' FooterMaxHeight was reset at the start of this handler, so it only holds this page
            ' footer's height. If the detail's design height is below the footer's, the footer
            ' height is added back. Otherwise the difference is removed: a 4 in detail with a 1 in
            ' footer takes 3 in off DetailHeight. The design height is read, not Detail1.Height,
            ' which still holds the previous record's height set below.
            FooterMaxHeight += PageFooter1.Height
            If Detail1DesignHeight - FooterMaxHeight < 0 Then
                DetailHeight += FooterMaxHeight
            Else
                DetailHeight -= Detail1DesignHeight - FooterMaxHeight
            End If
        End If
        ' The detail is sized to the computed page space plus the notice heights. Detail1.Height
        ' is set to match, and the next record's footer calculation reads the design height rather
        ' than this value.
        txtDimensioningDetail.Height = DetailHeight + ItemHeight
        Detail1.Height = txtDimensioningDetail.Height

        '##### DETAIL - FINE

    End Sub
#End Region

End Class
