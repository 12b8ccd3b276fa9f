' Builds and refreshes two sections of the invoice form: a read-only grid of VAT and withholding
' amounts with a red invoice total below it, and an optional payments section with a payment-setup
' combo and a grid of due dates. Data goes from rigaFattura into two in-memory DataTables,
' dtImportiGrid and dtPagamentiGrid. Each refresh clears and refills its table before binding it
' again. The payments grid always ends with a blank row flagged LastRow; entering its date turns
' it into a normal row and appends a new blank one. Deleting a payment only flags it Elimina, and
' the grid's view filter then hides it.
Imports C1.Win.C1TrueDBGrid
Imports Configurazioni

Partial Public Class GestioneManuale
    Inherits Configurazioni.MyForm

#Region "PROCEDURE"

    ''' <summary>
    ''' Widths are fractions of the screen width, so a 1920-pixel screen gives the VAT code column
    ''' about 77 pixels and the VAT amount about 134. Only the two rate columns are left unlocked.
    ''' Columns are added to the grid in a different order from these blocks, with the taxable
    ''' amount placed before the VAT rate.
    ''' </summary>
    Private Sub DefinizioneGrid_Importi()
        With gridImporti_colCodiceIva
            .IndiceDescrizione = 1256
            .DataField = "CodiceIva"
            .MaxLength = 3
            .Width = My.Computer.Screen.Bounds.Width * 0.04
            .Locked = True
        End With
        With gridImporti_colIvaAliquota
            .IndiceDescrizione = 1269
            .DataField = "AliquotaIva"
            .Width = My.Computer.Screen.Bounds.Width * 0.03
            .Definisci_Limiti(99, 0, 1)
        End With
        With gridImporti_colImponibile
            .IndiceDescrizione = 118
            .DataField = "Imponibile"
            .Width = My.Computer.Screen.Bounds.Width * 0.06
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
            .Locked = True
        End With
        With gridImporti_colIva
            .IndiceDescrizione = 119
            .DataField = "ImportoIva"
            .Width = My.Computer.Screen.Bounds.Width * 0.07
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
            .Locked = True
        End With
        With gridImporti_colRitenutaAliquota
            .IndiceDescrizione = 1269
            .DataField = "AliquotaRitenuta"
            .Width = My.Computer.Screen.Bounds.Width * 0.03
            .Definisci_Limiti(99, 0, 1)
        End With
        With gridImporti_colRitenuta
            .IndiceDescrizione = 746
            .DataField = "ImportoRitenuta"
            .Width = My.Computer.Screen.Bounds.Width * 0.07
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
            .Locked = True
        End With
        ' With adding and deleting disabled, the grid's rows come only from dtImportiGrid as
        ' filled by AggiornaGrid_Importi.
        With gridImporti
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .AllowAddNew = False
            .AllowDelete = False
            .MaxRow = 2
            .Columns.Add(gridImporti_colCodiceIva)
            .Columns.Add(gridImporti_colImponibile)
            .Columns.Add(gridImporti_colIvaAliquota)
            .Columns.Add(gridImporti_colIva)
            .Columns.Add(gridImporti_colRitenutaAliquota)
            .Columns.Add(gridImporti_colRitenuta)
            panelImporti.Controls.Add(gridImporti)
        End With
        'In questa riga inserisco l'intestazione dei due dei caselle di testo dei totali fattura

        With lblTotaleFattura
            ' The caption is a localized description followed by the configured currency in
            ' brackets.
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(120) & " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
            .IsMultiLine = False
            ' Panel layout uses row and column positions, so the total line sits one row under the
            ' amounts grid.
            .PosizioneRiga = gridImporti.PosizioneRiga + 1
            .PosizioneColonna = 1
            panelImporti.Controls.Add(lblTotaleFattura)
        End With
        With txtTotaleFattura
            .PosizioneRiga = lblTotaleFattura.PosizioneRiga
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Far
            .AutoSize = False
            ' Copies the width of txtImponibile, so that box must already have its final width
            ' when this runs.
            .Width = txtImponibile.Width
            .ForeColor = System.Drawing.Color.Red
            panelImporti.Controls.Add(txtTotaleFattura)
        End With

    End Sub
    ''' <summary>
    ''' Rebuilds dtImportiGrid from the list in rigaFattura("Importi"), sums taxable, VAT and
    ''' withholding amounts, and writes the formatted invoice total. The grid is hidden while the
    ''' table is cleared and refilled, then bound again and shown.
    ''' </summary>
    Private Sub AggiornaGrid_Importi()
        Dim totaleImponibile As Double
        Dim totaleIva As Double
        Dim totaleRitenuta As Double
        Dim totaleOmaggio As Double
        Dim rw As DataRow
        Dim riga As DocumentoImportoClass

        gridImporti.Visible = False
        'Pulisco la tabella temporanea su cui cade la GRID
        dtImportiGrid.Rows.Clear()
        'Aggiorno la situazione degl importi
        txtTotaleFattura.Text = "0"
        ' The table's columns are created only on the first call; later calls reuse them. Sigla
        ' and IvaDicitura are kept in the table although no grid column shows them.
        If dtImportiGrid.Columns.Count = 0 Then
            With dtImportiGrid.Columns
                .Add("CodiceIva", GetType(Integer))
                .Add("Sigla", GetType(String))
                .Add("Imponibile", GetType(Double))
                .Add("AliquotaIva", GetType(Double))
                .Add("ImportoIva", GetType(Double))
                .Add("IvaDicitura", GetType(String))
                .Add("AliquotaRitenuta", GetType(Double))
                .Add("ImportoRitenuta", GetType(Double))
            End With
        End If
        ' With no invoice row, the total stays "0" and the grid is bound to the empty table.
        If Not (rigaFattura Is Nothing) Then
            totaleImponibile = 0
            totaleIva = 0
            totaleRitenuta = 0
            ' A DBNull Importi field adds no rows, but the total is still computed from zero sums
            ' plus the stamp duty.
            If rigaFattura("Importi") IsNot DBNull.Value Then
                For Each riga In CType(rigaFattura("Importi"), List(Of DocumentoImportoClass))
                    rw = dtImportiGrid.Rows.Add
                    rw("CodiceIva") = riga.CodiceIva
                    rw("Sigla") = riga.Sigla
                    rw("Imponibile") = riga.Imponibile
                    rw("AliquotaIva") = riga.AliquotaIVA
                    rw("ImportoIva") = riga.ImportoIVA
                    rw("IvaDicitura") = riga.IvaDicitura
                    rw("AliquotaRitenuta") = riga.AliquotaRitenuta
                    rw("ImportoRitenuta") = riga.ImportoRitenuta
                    totaleImponibile += riga.Imponibile
                    totaleIva += riga.ImportoIVA
                    totaleRitenuta += riga.ImportoRitenuta
                Next
            End If
            totaleOmaggio = 0
            ' The stamp duty text is parsed with the current culture into totaleOmaggio. An empty
            ' box counts as zero, and text that is not a number makes Double.Parse throw.
            If txtImpostaBollo.Text.Length > 0 Then totaleOmaggio = Double.Parse(txtImpostaBollo.Text)
            ' The option decides whether withholding is subtracted or added. Example: taxable
            ' 1000, VAT 220, withholding 200, stamp 2 gives 1022 with "-" and 1422 otherwise.
            If ConfigurazioniSoftware.CurrentOptions.RitenutaFunzione = "-" Then
                txtTotaleFattura.Text = (totaleImponibile + totaleIva - totaleRitenuta + totaleOmaggio).ToString(ConfigurazioniSoftware.GetFormatoNumeri)
            Else
                txtTotaleFattura.Text = (totaleImponibile + totaleIva + totaleRitenuta + totaleOmaggio).ToString(ConfigurazioniSoftware.GetFormatoNumeri)
            End If
        End If

        gridImporti.SetDataBinding(dtImportiGrid, String.Empty, True)
        gridImporti.Visible = True

    End Sub
    ''' <summary>
    ''' Does nothing unless VisualizzaPagamenti is set. The first layout row holds the payment-setup
    ''' combo with its open button, the next row holds the generate button and the print checkbox,
    ''' and the grid goes on the row after that.
    ''' </summary>
    Private Sub DefinizioneGrid_Pagamenti()
        If VisualizzaPagamenti Then
            With lblPagamentoConfigura
                .IndiceDescrizione = 951
                .PosizioneRiga = 1
                .PosizioneColonna = 1
                panelPagamenti.Controls.Add(lblPagamentoConfigura)
            End With
            With cmbPagamentoConfigura
                .DropDownStyle = ComboBoxStyle.DropDownList
                .PosizioneRiga = lblPagamentoConfigura.PosizioneRiga
                .PosizioneColonna = 2
                .Definisci_MaxLenght(30)
                panelPagamenti.Controls.Add(cmbPagamentoConfigura)
            End With
            ' DisplayMember and ValueMember are set before DataSource, so the combo shows
            ' Descrizione and returns ID as its value from the start.
            With cmbPagamentoConfigura
                .DisplayMember = "Descrizione"
                .ValueMember = "ID"
                .DataSource = GestionePagamentiConfigura.Load(True)
            End With
            With btnPagamentoConfigura
                .PosizioneRiga = lblPagamentoConfigura.PosizioneRiga
                .PosizioneColonna = cmbPagamentoConfigura.PosizioneColonna + 1
                ' The button is a 30-by-30 square scaled by the screen's height and width factors.
                .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
                .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                .Image = ConfigurazioniSoftware.imlStandard.Images("APRI")
                panelPagamenti.Controls.Add(btnPagamentoConfigura)
            End With

            btnPagamentiGenera.PosizioneRiga = cmbPagamentoConfigura.PosizioneRiga + 1
            panelPagamenti.Controls.Add(btnPagamentiGenera)

            With lblHasStampaPagamenti
                .IndiceDescrizione = 1202
                .PosizioneRiga = btnPagamentiGenera.PosizioneRiga
                panelPagamenti.Controls.Add(lblHasStampaPagamenti)
            End With

            With chkHasStampaPagamenti
                .DataField = "HasStampaPagamenti"
                .PosizioneRiga = lblHasStampaPagamenti.PosizioneRiga
                panelPagamenti.Controls.Add(chkHasStampaPagamenti)
            End With

            With gridPagamenti_colData
                .IndiceDescrizione = 804
                .DataField = "Data"
                .NumberFormat = "Short Date"
                .EnableDateTimeEditor = True
                .Allineamento = MyDataGridTextColumn.valAllineamento.A_Destra
                .Width = My.Computer.Screen.Bounds.Width * 0.07
            End With

            With gridPagamenti_colImporto
                .IndiceDescrizione = 805
                .DataField = "Importo"
                ' The amount limits use the configured VAT rounding decimals as their third
                ' argument.
                .Definisci_Limiti(999999, 0, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
                .Width = My.Computer.Screen.Bounds.Width * 0.06
            End With

            ' The Pagato cell shows images instead of text: the string forms of True and False map
            ' to the ON and OFF images, and the null item shows nothing.
            With gridPagamenti_colPagato
                Dim vlNo As New ValueItem()
                Dim vlSi As New ValueItem()
                Dim vlNull As New ValueItem()

                vlNull.Value = VariantType.Null.ToString
                vlNull.DisplayValue = Nothing

                vlSi.Value = True.ToString
                vlSi.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("ON")
                vlNo.Value = False.ToString
                vlNo.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("OFF")

                .IndiceDescrizione = 806
                .DataField = "Pagato"
                .Width = 50 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                .ValueItems.Values.Add(vlNull)
                .ValueItems.Values.Add(vlSi)
                .ValueItems.Values.Add(vlNo)
            End With

            With gridPagamenti_colDataPagamento
                .IndiceDescrizione = 1016
                .DataField = "DataPagamento"
                .NumberFormat = "Short Date"
                .EnableDateTimeEditor = True
                .Allineamento = MyDataGridTextColumn.valAllineamento.A_Destra
                .Width = My.Computer.Screen.Bounds.Width * 0.07
            End With

            With gridPagamenti_colNote
                .IndiceDescrizione = 1083
                .DataField = "Note"
                .Width = My.Computer.Screen.Bounds.Width * 0.1
            End With

            ' Has no DataField; it is an always-visible button with the ELIMINA image, and its
            ' clicks reach gridPagamenti_ButtonClick.
            With gridPagamenti_colDeleteRow
                .Allineamento = MyDataGridTextColumn.valAllineamento.A_Destra
                .ButtonStyle = True
                .Locked = True
                .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            End With

            ' Elimina and LastRow stay hidden. They drive the view filter and the blank-row
            ' handling in the event handlers.
            With gridPagamenti_colElimina
                .DataField = "Elimina"
                .Visibile = False
            End With

            With gridPagamenti_colLastRow
                .DataField = "LastRow"
                .Visibile = False
            End With

            With gridPagamenti
                .MaxRow = 2
                .AllowAddNew = False
                .AllowDelete = False
                .PosizioneRiga = lblHasStampaPagamenti.PosizioneRiga + 1
                .PosizioneColonna = 1
                .Columns.Add(gridPagamenti_colData)
                .Columns.Add(gridPagamenti_colImporto)
                .Columns.Add(gridPagamenti_colPagato)
                .Columns.Add(gridPagamenti_colDataPagamento)
                .Columns.Add(gridPagamenti_colNote)
                .Columns.Add(gridPagamenti_colDeleteRow)
                .Columns.Add(gridPagamenti_colElimina)
                .Columns.Add(gridPagamenti_colLastRow)
                .Splits(0).DisplayColumns(gridPagamenti_colDeleteRow).ButtonAlways = True
                .Splits(0).DisplayColumns(gridPagamenti_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
                panelPagamenti.Controls.Add(gridPagamenti)
            End With
            ' Fills the grid at once, so it is populated as soon as it is defined.
            AggiornaGrid_Pagamenti()
        End If

    End Sub

#End Region

#Region "EVENTI"

    ''' <summary>
    ''' A private person hides the e-invoice panel and changes the name caption. Any other subject
    ''' shows the panel, offers the PEC option only for a company, and relabels the recipient-code
    ''' option. For a public administration it also selects that option.
    ''' </summary>
    Private Sub optAnagraficaSoggetto_CheckedChanged(sender As System.Object, e As System.EventArgs)
        If optAnagraficaSoggettoPersonaFisica.Checked Then
            panelFatturaElettronica.Visible = False
            lblRagioneSociale.Text = ConfigurazioniSoftware.DescrizioniInLingua(1037)
        Else
            panelFatturaElettronica.Visible = True
            optPecAzienda.Visible = optAnagraficaSoggettoAzienda.Checked
            txtPecAzienda.Visible = optAnagraficaSoggettoAzienda.Checked
            lblRagioneSociale.Text = ConfigurazioniSoftware.DescrizioniInLingua(30)
            If optAnagraficaSoggettoPubblicaAmministrazione.Checked Then
                optCodiceDestinatario.Text = ConfigurazioniSoftware.DescrizioniInLingua(1450)
                optCodiceDestinatario.Checked = True
            Else
                optCodiceDestinatario.Text = ConfigurazioniSoftware.DescrizioniInLingua(1448)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only the text box that belongs to the selected delivery option, recipient code or PEC, stays
    ''' visible.
    ''' </summary>
    Private Sub optFatturaElettronicaCodice_CheckedChanged(sender As System.Object, e As System.EventArgs)
        txtCodiceDestinatario.Visible = optCodiceDestinatario.Checked
        txtPecAzienda.Visible = optPecAzienda.Checked
    End Sub
    ''' <summary>
    ''' Shows the custom rate box for a personalised rate and the exemption combo for exempt VAT.
    ''' The exemption wording is shown only under the ordinary tax regime. If a rate has been typed,
    ''' amounts are recalculated through txtImponibile_LostFocus.
    ''' </summary>
    Private Sub optIva_CheckedChanged(sender As Object, e As EventArgs)
        txtIvaAliquota.Visible = optIvaPersonalizzata.Checked
        lblIvaPerc.Visible = optIvaPersonalizzata.Checked
        lblIvaEsente.Visible = optIvaEsente.Checked
        cmbIvaEsente.Visible = optIvaEsente.Checked
        If ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = Constants.RegimiFiscali.Ordinario Then
            lblIvaDicitura.Visible = optIvaEsente.Checked
            txtIvaDicitura.Visible = optIvaEsente.Checked
        End If
        If txtIvaAliquota.TextLength > 0 Then
            txtImponibile_LostFocus(True)
        End If
        bModifica = True

    End Sub
    ''' <summary>
    ''' The setup dialog is modal and gets this form's configuration and payment-setup objects.
    ''' </summary>
    Private Sub btnPagamentoConfigura_Click(sender As System.Object, e As System.EventArgs)
        Dim frmPagamentoConfigura As Form = New Pagamenti.Configura
        With CType(frmPagamentoConfigura, Pagamenti.Configura)
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .GestionePagamentiConfigura = GestionePagamentiConfigura
        End With
        frmPagamentoConfigura.ShowDialog()
    End Sub
    ''' <summary>
    ''' Runs only when the date of the blank last row is edited. The row loses its LastRow flag,
    ''' pending cell edits are pushed into the table and accepted, and a new blank row is appended
    ''' and selected. Because of AcceptChanges, the row states no longer show which rows were added
    ''' or edited.
    ''' </summary>
    Private Sub gridPagamenti_AfterColUpdate(sender As Object, e As ColEventArgs)
        If CType(gridPagamenti_colLastRow.Value, Boolean) AndAlso e.Column.DataColumn Is gridPagamenti_colData Then
            Dim rw As DataRow

            'Dall'inserimento di riga vuota alla selezione dell'ultima colonna compilata con i dati
            gridPagamenti_colLastRow.Value = False
            gridPagamenti.UpdateData()
            dtPagamentiGrid.AcceptChanges()

            rw = dtPagamentiGrid.Rows.Add
            rw("LastRow") = True
            rw("Pagato") = False
            rw("Elimina") = False

            gridPagamenti.MoveLast()
        End If
        ' Any column edit marks the form as modified, whether or not the blank-row branch ran.
        bModifica = True
    End Sub
    ''' <summary>
    ''' Clicking the Pagato cell's button also stamps today's date, with no time part, into the
    ''' payment date.
    ''' </summary>
    Private Sub gridPagamenti_ButtonClick(sender As Object, e As ColEventArgs)
        If e.Column.DataColumn Is gridPagamenti_colDeleteRow Then
            DeleteRowPagamenti()
        ElseIf e.Column.DataColumn Is gridPagamenti_colPagato Then
            gridPagamenti_colDataPagamento.Value = Now.Date
        End If
    End Sub
    ''' <summary>
    ''' Ignored on the blank last row or an empty grid. The whole row is highlighted while the
    ''' question is shown, and No is the default button. Yes only sets Elimina. Because the bound
    ''' view filters on NOT Elimina, the row leaves the grid but stays in dtPagamentiGrid. The
    ''' previous marquee style is restored and the form is marked modified whatever the answer.
    ''' </summary>
    Private Sub DeleteRowPagamenti()
        Dim marquee As MarqueeEnum
        Dim result As DialogResult

        If Not CType(gridPagamenti_colLastRow.Value, Boolean) AndAlso gridPagamenti.RowCount > 0 Then
            marquee = gridPagamenti.MarqueeStyle
            gridPagamenti.MarqueeStyle = MarqueeEnum.HighlightRow
            result = MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.EliminaRigaGrid), String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If result = Windows.Forms.DialogResult.Yes Then
                'Imposto verifica della messa in pagamento per inviarla a cancellazione
                gridPagamenti_colElimina.Value = True
            End If
            gridPagamenti.MarqueeStyle = marquee
            gridPagamenti.UpdateData()
            bModifica = True
        End If

    End Sub
    ''' <summary>
    ''' Payments are loaded only when the invoice has a number, an invoice row exists, and that row
    ''' has a non-null PagamentiRiferimenti column. Otherwise the grid shows just the blank row.
    ''' </summary>
    Private Sub AggiornaGrid_Pagamenti()
        If VisualizzaPagamenti Then
            Dim dw As DataView
            Dim rw As DataRow
            Dim pagamenti As List(Of PagamentoClass)

            gridPagamenti.Visible = False

            'Pulisco la tabella temporanea su cui cade la GRID
            dtPagamentiGrid.Rows.Clear()
            If dtPagamentiGrid.Columns.Count = 0 Then
                'Aggiorno la situazione delle scadenze
                With dtPagamentiGrid.Columns
                    .Add("ID", GetType(Integer))
                    .Add("Data_Old", GetType(Date))
                    .Add("Data", GetType(Date))
                    .Add("Importo", GetType(Double))
                    .Add("Pagato", GetType(Boolean))
                    .Add("DataPagamento", GetType(Date))
                    .Add("Note", GetType(String))
                    .Add("Elimina", GetType(Boolean))
                    .Add("LastRow", GetType(Boolean))
                End With
            End If
            ' txtID must hold an integer here, or Integer.Parse throws before any payment is
            ' loaded.
            If txtNumero.Text.Length > 0 AndAlso Not rigaFattura Is Nothing AndAlso rigaFattura.Table.Columns.Contains("PagamentiRiferimenti") Then
                If rigaFattura("PagamentiRiferimenti") IsNot DBNull.Value Then
                    'Fatture che sono collegate alla presenza dei pagamenti in database
                    pagamenti = New List(Of PagamentoClass)
                    'Questa chamata viene utilizzata per togliere dall'elenco delle scadenze quelle che pur avendo il riferimento non sono collegate perchè la data fattura è superiore alla data pagamento
                    'Nella funzione in Load c'è l'Where che applica il criterio
                    pagamenti = GestionePagamenti.LoadForFattura(txtData.Value, Integer.Parse(txtID.Text), CType(rigaFattura("PagamentiRiferimenti"), List(Of String)))
                    For Each pagamento As PagamentoClass In pagamenti
                        Dim rw1 As DataRow = dtPagamentiGrid.Rows.Add
                        rw1("ID") = pagamento.ID
                        rw1("Data") = pagamento.DataScadenza
                        rw1("Importo") = pagamento.Importo
                        rw1("Pagato") = pagamento.Pagato
                        ' The payment date is copied only for paid entries with a real date.
                        ' Otherwise the cell stays DBNull, and the Pagato image column shows
                        ' nothing for it.
                        If pagamento.Pagato AndAlso pagamento.DataPagamento <> Date.MinValue Then
                            rw1("DataPagamento") = pagamento.DataPagamento
                        End If
                        rw1("Note") = pagamento.Note
                        ' Data_Old keeps the loaded due date, so a later edit of Data can be
                        ' compared with the stored value.
                        rw1("Data_Old") = rw1("Data")
                        rw1("Elimina") = False
                        rw1("LastRow") = False
                    Next
                End If
            End If

            'Inserisco la riga vuota per l'inserimento di una nuova scadenza 
            rw = dtPagamentiGrid.Rows.Add
            rw("LastRow") = True
            rw("Pagato") = False
            rw("Elimina") = False

            ' The view shows current rows not flagged for deletion, and the grid is bound to this
            ' view rather than to the table itself.
            dw = New DataView(dtPagamentiGrid, "NOT Elimina", String.Empty, DataViewRowState.CurrentRows)
            gridPagamenti.SetDataBinding(dw, String.Empty, True)
            gridPagamenti.Visible = True
        End If
    End Sub

#End Region

End Class
