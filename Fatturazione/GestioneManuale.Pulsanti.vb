' Event handlers for the manual invoice form: rebuilding the payment schedule, picking a reference
' from a search dialog, switching credit-note mode, and running toolbar commands. Navigation and
' editing commands go straight to FunzioniToolbar. Preview, print and PDF build one document from
' rigaFattura and pass it to ReportConfig_New. The handlers share the bModifica flag: they set it
' when the user changes data, and the print path checks it so unsaved edits can be discarded
' before printing. Payment rows stay in dtPagamentiGrid and are hidden through their Elimina flag
' rather than removed.
Imports FunzioniComuni
Imports Configurazioni
Imports Reports

Partial Public Class GestioneManuale
    Inherits MyForm

#Region "DICHIARAZIONI"

#End Region

#Region "GESTIONEPAGAMENTI"

    ''' <summary>
    ''' Runs only in credit-note mode or when a non-zero payment method is selected, and returns
    ''' with nothing changed when the invoice total is empty.
    ''' </summary>
    Private Sub btnPagamentiGenera_Click(sender As Object, e As EventArgs)

        If Me.chkNotaAccredito.Checked OrElse (Me.cmbPagamentoConfigura.SelectedValue IsNot Nothing AndAlso CInt(Me.cmbPagamentoConfigura.SelectedValue) <> 0) Then
            ' Only empty text is screened here; the total is later read with Double.Parse, which
            ' throws on text that is not a number in the current culture.
            If Me.txtTotaleFattura.Text.Length = 0 Then Return

            ' The grid stays hidden from here until the new view is bound near the end of the
            ' method.
            Me.gridPagamenti.Visible = False

            ' Old rows are kept in the table but flagged, so the "NOT Elimina" view bound below no
            ' longer shows them.
            For Each RowPagamenti As DataRow In Me.dtPagamentiGrid.Rows
                RowPagamenti("Elimina") = True
            Next

            If Me.chkNotaAccredito.Checked = False Then
                ' Each entry returned for the selected method, based on the invoice date and
                ' total, becomes one visible, unpaid row.
                Dim Pagamenti As List(Of PagamentoClass) = Me.GestionePagamentiConfigura.GetScadenzeConfigura(CInt(Me.cmbPagamentoConfigura.SelectedValue), Me.txtData.Value.Date, Double.Parse(Me.txtTotaleFattura.Text))
                For Each Pagamento In Pagamenti
                    Dim row As DataRow
                    row = Me.dtPagamentiGrid.Rows.Add()
                    row("Data") = Pagamento.DataScadenza
                    row("Importo") = Pagamento.Importo
                    row("Pagato") = False
                    row("Elimina") = False
                    row("LastRow") = False
                Next
            Else
                ' A credit note gets a single row dated on the invoice date with the total
                ' negated, so a total of 150 gives an Importo of -150.
                Dim row As DataRow
                row = Me.dtPagamentiGrid.Rows.Add()
                row("Data") = Me.txtData.Value
                row("Importo") = -Double.Parse(Me.txtTotaleFattura.Text)
                row("Pagato") = False
                row("Elimina") = False
                row("LastRow") = False
            End If

            ' A trailing row flagged LastRow, with no date or amount, is appended after the
            ' generated rows; its Elimina is False so the filter keeps it.
            Dim LastRowPagamenti As DataRow = Me.dtPagamentiGrid.Rows.Add()
            LastRowPagamenti("LastRow") = True
            LastRowPagamenti("Pagato") = False
            LastRowPagamenti("Elimina") = False

            ' Only rows whose Elimina is False among the current rows are shown.
            Dim Data As New DataView(Me.dtPagamentiGrid, "NOT Elimina", String.Empty, DataViewRowState.CurrentRows)
            Me.gridPagamenti.SetDataBinding(Data, String.Empty, True)

            ' Marks the form as changed, which the print commands check before printing.
            bModifica = True

            Me.gridPagamenti.Visible = True
        End If
    End Sub

#End Region

#Region "COME DA CLIENTE"

    ''' <summary>
    ''' Hides this form while the administrator search is open. A selection without a row opens a
    ''' new card. Otherwise the chosen code and description are copied into the reference fields.
    ''' </summary>
    Private Sub btnRiferimento_Click(sender As Object, e As EventArgs)
        Dim RicercaAmministratori As New Ricerca.Amministratori
        Me.Visible = False
        With RicercaAmministratori
            .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
            .GestioneAmministratori = Me.GestioneAmministratori
            ' Preselects the current code; Integer.Parse throws if the field holds text that is
            ' not an integer.
            If Me.txtRiferimentoID.Text.Length > 0 Then .CodiceEvidenziato = Integer.Parse(Me.txtRiferimentoID.Text)
            .ShowDialog()
            If .bSeleziona Then
                If .RowRicerca Is Nothing Then
                    Dim OpenScheda As New Amministratori.Scheda
                    OpenScheda.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                    OpenScheda.IsOpen = True
                    OpenScheda.ShowCompleteTaskbar = False
                    OpenScheda.Show(Me)
                    ' The card is shown modelessly, so this loop pumps messages until the card
                    ' clears IsOpen; without it the reload below would run while the card is still
                    ' open.
                    Do While OpenScheda.IsOpen
                        Application.DoEvents()
                    Loop
                    OpenScheda = Nothing

                    ' Reloads the administrators so a record created in the card becomes
                    ' available; the reference fields are left unchanged in this branch.
                    Me.GestioneAmministratori.LoadTable()
                    Me.GestioneAmministratori.Load(False, False)
                Else
                    Me.txtRiferimentoID.Text = .RowRicerca("Codice").ToString
                    Me.txtRiferimento.Text = .RowRicerca("Descrizione").ToString

                    Me.bModifica = True
                End If
            End If
            ' The form is shown again in both branches before the dialog is disposed.
            Me.Visible = True
            .Dispose()
        End With
    End Sub

#End Region

#Region "NOTA DI ACCREDITO"

    ''' <summary>
    ''' The payment-method controls and the print-payments option are hidden in credit-note mode.
    ''' The generate button and grid follow VisualizzaPagamenti whatever the checkbox state.
    ''' </summary>
    Private Sub chkNotaAccredito_CheckedChanged(sender As Object, e As EventArgs)
        Me.lblPagamentoConfigura.Visible = Not Me.chkNotaAccredito.Checked
        Me.cmbPagamentoConfigura.Visible = Not Me.chkNotaAccredito.Checked
        Me.btnPagamentoConfigura.Visible = Not Me.chkNotaAccredito.Checked

        Me.btnPagamentiGenera.Visible = Me.VisualizzaPagamenti

        Me.lblHasStampaPagamenti.Visible = Not Me.chkNotaAccredito.Checked
        Me.chkHasStampaPagamenti.Visible = Not Me.chkNotaAccredito.Checked

        Me.gridPagamenti.Visible = Me.VisualizzaPagamenti
        Me.bModifica = True
    End Sub

#End Region

#Region "GESTIONE TOOLBAR"

    Private Sub tlbStandard_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs)
        Select Case e.Button.Tag.ToString
            Case "NUOVO"
                Me.FunzioniToolbar("NUOVO")
            Case "CLONA"
                Me.FunzioniToolbar("CLONA")
            Case "SALVA"
                Me.FunzioniToolbar("SALVA")
            Case "ABBANDONA"
                Me.FunzioniToolbar("ABBANDONA")
            Case "ELIMINA"
                Me.FunzioniToolbar("ELIMINA")
            Case "PRIMO"
                Me.FunzioniToolbar("PRIMO")
            Case "PRECEDENTE"
                Me.FunzioniToolbar("PRECEDENTE")
            Case "SUCCESSIVO"
                Me.FunzioniToolbar("SUCCESSIVO")
            Case "ULTIMO"
                Me.FunzioniToolbar("ULTIMO")
            Case "TROVA"
                Me.FunzioniToolbar("TROVA")
            Case "VIDEO", "STAMPA", "PDF"
                ' Output needs a loaded document with an ID and does nothing while txtNumero is
                ' enabled.
                If Me.txtID.Text.Length = 0 OrElse Me.txtNumero.Enabled Then Return
                ' With unsaved changes the user must confirm, with No as the default. Yes discards
                ' the edits: the form is reloaded from rigaFattura when it has a number, or else
                ' cleared with the taxable amount emptied and the VAT rate reset to the default.
                If Me.bModifica Then
                    Dim Message As String = ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine &
                        ConfigurazioniSoftware.DescrizioniInLingua(113)
                    Dim Result As DialogResult = MessageBox.Show(Message, ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    If Result = DialogResult.No Then Return

                    If Me.txtNumero.Text.Length > 0 Then
                        Me.UpdateForm_FromRigaFattura()
                    Else
                        ConfigurazioniSoftware.AzzeraForm(Me)
                        Me.txtNumero.Text = String.Empty
                        Me.txtCodiceCliente.Text = String.Empty

                        Me.txtImponibile.Text = String.Empty
                        Me.txtIvaAliquota.Text = ConfigurazioniSoftware.CurrentOptions.AliquotaIVA.ToString
                    End If

                    Me.bModifica = False
                End If

                Me.Cursor = Cursors.WaitCursor

                Dim GestioneReport As New ReportConfig_New

                ' The configured invoice folder replaces the default PDF folder when it exists.
                ' The folder text is joined without a separator, so it must already end with one.
                ' A prefix is added in the order pro forma, credit note, DDT; credit note number
                ' 15 gives NC_<year>-15.pdf.
                Dim FileName As String = ConfigurazioniSoftware.PercorsoFilesPdf
                If Me.FunzioniFiles.Directory.TestaEsistenza(ConfigurazioniSoftware.CurrentOptions.PathFatture) Then FileName = ConfigurazioniSoftware.CurrentOptions.PathFatture
                If Me.chkIsProForma.Checked Then
                    FileName &= "PF_"
                ElseIf Me.chkNotaAccredito.Checked Then
                    FileName &= "NC_"
                ElseIf IsDdt Then
                    FileName &= "DDT_"
                End If
                FileName &= Me.txtData.Value.Year & "-" & Me.txtNumero.Text & ".pdf"

                Dim DocumentiToPrint As New List(Of DocumentoClass)
                ' The document's type flag follows the same priority as the file prefix, so only
                ' one of the three flags is set.
                DocumentiToPrint.Add(Me.GestioneFatture.GetFattura_FromDataRow(Me.rigaFattura))
                If Me.chkIsProForma.Checked Then
                    DocumentiToPrint(0).IsProForma = True
                ElseIf Me.chkNotaAccredito.Checked Then
                    DocumentiToPrint(0).IsNotaAccredito = True
                ElseIf IsDdt Then
                    DocumentiToPrint(0).IsDdt = True
                End If

                With GestioneReport
                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .ReportName = "FATTURE"

                    .VisualizzaPagamenti = VisualizzaPagamenti
                    .GestionePagamenti = GestionePagamenti

                    .DocumentiToPrint = DocumentiToPrint

                    .PagamentiScadutiList = Me.PagamentiScadutiList
                    .PagamentiSituazioneList = PagamentiSituazioneList

                    ' Only the PDF case passes the file name; any tag other than VIDEO or PDF
                    ' prints to the printer.
                    Select Case e.Button.Tag.ToString
                        Case "VIDEO"
                            .TipoDiStampa = ReportConfig_New.valTipoDiStampa.STAMPA_VIDEO
                        Case "PDF"
                            .FileName = FileName
                            .TipoDiStampa = ReportConfig_New.valTipoDiStampa.STAMPA_PDF
                        Case Else
                            .TipoDiStampa = ReportConfig_New.valTipoDiStampa.STAMPA_VERA
                    End Select
                    .ShowDialog()
                    .Dispose()
                End With

                GestioneReport = Nothing

                Me.Cursor = Cursors.Default
                ' The saved path is reported only after the report dialog has closed.
                If e.Button.Tag.ToString = "PDF" Then
                    MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(197) & Environment.NewLine &
                         FileName, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Case "HELP"
                With ConfigurazioniSoftware
                    ' The help topic is chosen by the user's language, and any language other than
                    ' ITALIANO gets the English topic.
                    If .CurrentOptions.LinguaUtente = "ITALIANO" Then .Help_Avvia("Fatture Manuali") Else .Help_Avvia("Manual Invoices")
                End With

            Case "OPZIONI"
                Dim OpenOpzioni As New Opzioni
                OpenOpzioni.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                OpenOpzioni.VisualizzaPagamenti = VisualizzaPagamenti
                OpenOpzioni.ShowDialog()

                ' When the payment situation is to be printed, it is loaded only if no overdue
                ' payments are already listed; an existing list is kept as it is.
                If Me.VisualizzaPagamenti Then
                    If Me.ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_StampaSituazione Then
                        'TROVA SE LA FATTURA HA PAGAMENTI SCADUTI
                        If Me.PagamentiScadutiList.Count = 0 Then
                            Me.Cursor = Cursors.WaitCursor
                            Me.GetSituazionePagamenti()
                            Me.Cursor = Cursors.Default
                        End If
                    End If
                End If

        End Select
    End Sub

#End Region

End Class
