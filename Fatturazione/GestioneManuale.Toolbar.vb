' Runs the invoice form's toolbar commands, picked by a text code: start a new document, clone the
' current one, save, abandon edits, delete, move through the month's documents, and search. The
' commands share form state: bModifica marks unsaved edits, rigaFattura is the stored row being
' shown, dtFatture is the table for the month on the form, and DocumentoRiferimenti lists the
' documents this one points to. Saving reads the number, ID, materials, payments and totals from
' the controls into a DocumentoClass. It then writes the payments and the document, rewrites the
' back-links in each referenced document and reloads the month list. Navigation moves the
' selection in cmbFattureMuovi and then calls UpdateForm_FromRigaFattura to refill the controls
' from it.
Imports System.Data.SqlClient
Imports C1.Win.C1TrueDBGrid
Imports Configurazioni
Imports DevComponents.DotNetBar.Controls
Imports FunzioniComuni


Partial Public Class GestioneManuale
    Inherits Configurazioni.MyForm

    ''' <summary>
    ''' A code that matches no Case does nothing. Most branches that replace the shown document
    ''' first ask for confirmation when bModifica is True, and every branch that runs to its end
    ''' clears bModifica, because the changes it makes to the controls are not user edits.
    ''' </summary>
    Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)
        Select Case CodiceFunzione
            ' Resets the form to an empty document. It takes its defaults from CurrentOptions and
            ' keeps nothing from the document shown before.
            Case "NUOVO"
                If bModifica Then
                    ' The question box defaults to Button2 (No), so pressing Enter keeps the
                    ' pending edits and leaves the command at once.
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                        Exit Sub
                    End If
                End If

                Me.Cursor = Windows.Forms.Cursors.WaitCursor

                ' The lines after AzzeraForm set each field they touch explicitly, so these values
                ' hold whatever AzzeraForm leaves behind.
                ConfigurazioniSoftware.AzzeraForm(Me)
                Me.txtNumero.Text = String.Empty
                Me.txtCodiceCliente.Text = String.Empty
                Me.optAnagraficaSoggettoAzienda.Checked = True
                Me.optIvaStandard.Checked = True
                Me.txtImponibile.Text = String.Empty
                ' The VAT rate box starts from the configured default rate, not from the previous
                ' document's rate.
                Me.txtIvaAliquota.Text = ConfigurazioniSoftware.CurrentOptions.AliquotaIVA.ToString
                Me.txtImportoIVA.Text = String.Empty
                Me.txtRitenuta.Text = String.Empty
                Me.chkRitenuta.Checked = False
                Me.txtTotaleFattura.Text = String.Empty

                Me.txtData.Value = Now

                ' The number box is left empty and disabled, so that SALVA takes its automatic
                ' numbering branch and proposes the next free number.
                Me.txtNumero.Enabled = False
                ' The date, sigla, credit-note and pro-forma controls are the fields that decide
                ' numbering. They stay editable only until a save, which disables them again.
                Me.cmbSigla.Enabled = True
                Me.txtData.Enabled = True
                Me.chkNotaAccredito.Enabled = True
                Me.chkIsProForma.Enabled = True
                Me.btnProForma_to_Fattura.Visible = False

                ' Fiscal regimes 1 and 2 put their own regime wording into the VAT text. Other
                ' regimes use the standard wording, but only when it is not empty; otherwise the
                ' box keeps whatever AzzeraForm left in it.
                If ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 1 OrElse ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 2 Then
                    Me.txtIvaDicitura.Text = ConfigurazioniSoftware.CurrentOptions.RegimeFiscaleTesto
                ElseIf ConfigurazioniSoftware.CurrentOptions.DicituraIvaStandard.Length > 0 Then
                    Me.txtIvaDicitura.Text = ConfigurazioniSoftware.CurrentOptions.DicituraIvaStandard
                End If
                ' Stamp duty amount and wording are filled in only when the stamp duty box is
                ' shown on this form.
                If Me.txtImpostaBollo.Visible Then
                    ' The amount is formatted with the program's number format, because SALVA
                    ' later reads it back with Double.Parse.
                    Me.txtImpostaBollo.Text = ConfigurazioniSoftware.CurrentOptions.ImpostaBollo.ToString(ConfigurazioniSoftware.GetFormatoNumeri)
                    Me.txtImpostaBolloDicitura.Text = ConfigurazioniSoftware.CurrentOptions.ImpostaBolloDicitura
                End If
                Me.chkHasStampaPagamenti.Checked = ConfigurazioniSoftware.CurrentOptions.StampaPagamenti

                Me.txtRiferimento.Text = String.Empty
                ' The reference code and its hidden ID are both cleared, so SALVA stores no
                ' AmministratoreID until a new reference is picked.
                txtRiferimentoID.Text = String.Empty
                btnRiferimento.Visible = True

                ' With no stored row the form is tied to no saved document. SALVA's numbering
                ' branches assign a fresh row from the month table.
                rigaFattura = Nothing
                ' The materials, payments and amounts grids are refreshed after the row is
                ' cleared.
                RicercaMaterialiFattura()
                AggiornaGrid_Pagamenti()
                AggiornaGrid_Importi()

                ' A new empty list, so that references of the previous document are not carried
                ' over. SALVA and ELIMINA walk this list to update the documents it points to.
                DocumentoRiferimenti = New List(Of DocumentoRiferimentoClass)

                Me.txtCodiceCliente.Focus()

                bModifica = False
                Me.Cursor = Windows.Forms.Cursors.Default

            ' Copies the document shown: customer, materials, amounts and body text stay in the
            ' controls. The number is dropped so that SALVA allocates a new one, and the date
            ' moves to now.
            Case "CLONA"
                If bModifica Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                        Exit Sub
                    End If
                End If

                Me.Cursor = Windows.Forms.Cursors.WaitCursor

                ' Only the number is cleared, not txtID. SALVA's automatic-numbering branch
                ' overwrites txtID with a free ID before it is used.
                Me.txtNumero.Text = String.Empty

                Me.txtData.Enabled = True
                Me.txtData.Value = Now
                Me.cmbSigla.Enabled = True
                Me.chkNotaAccredito.Enabled = True
                Me.chkIsProForma.Enabled = True
                Me.btnProForma_to_Fattura.Visible = False

                ' Only the customer lookup and the payments grid are rerun. The materials and
                ' amounts grids are not refreshed here, so their rows go into the clone as they
                ' are.
                RicercaCliente()
                AggiornaGrid_Pagamenti()

                ' The clone starts with no document references, so saving it does not rewrite
                ' back-links in the original's referenced documents.
                DocumentoRiferimenti = New List(Of DocumentoRiferimentoClass)

                Me.txtCodiceCliente.Focus()

                bModifica = False
                Me.Cursor = Windows.Forms.Cursors.Default

            ' The steps run in a fixed order: choose the row, number and ID; total the materials;
            ' save the payments; build the document; check the payments against the total; save
            ' the document; rewrite the back-links; lock the identity fields; reload the month
            ' list.
            Case "SALVA"
                Me.Cursor = Windows.Forms.Cursors.WaitCursor

                Dim isNotaAccredito As Boolean = Me.chkNotaAccredito.Checked
                Dim isProForma As Boolean = Me.chkIsProForma.Checked

                ' Reloads the table for the month of the date on the form, so that a row added
                ' below belongs to the month the document is saved into, even if the date was
                ' changed.
                Me.dtFatture = GestioneFatture.LoadTable(Me.txtData.Value.Month, Me.txtData.Value.Year)

                ' Manual numbering path. The number box is enabled only after the user refuses the
                ' proposed number, or by NUOVO/CLONA leaving it disabled otherwise, and it must
                ' hold text that Integer.Parse accepts.
                If Me.txtNumero.Enabled AndAlso Me.txtNumero.Text.Length > 0 Then
                    ' The check looks at date, number, trimmed sigla and document kind. The codes
                    ' it returns are handled below; any code other than 1, 2 or 3 lets the save
                    ' add a new row.
                    Select Case GestioneFatture.FattureConDataNumeroSuperiore(Me.txtData.Value, Integer.Parse(Me.txtNumero.Text), Me.cmbSigla.Text.TrimEnd, isNotaAccredito, isProForma, Me.IsDdt)

                        Case 1 'Fattura con data/numero superiore presente
                            ' The box offers OK only, so Case Else catches every result and the
                            ' save is always dropped when a later document exists.
                            Select Case MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(138) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(145), ConfigurazioniSoftware.DescrizioniInLingua(Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Case Else
                                    Me.Cursor = Windows.Forms.Cursors.Default
                                    Exit Sub
                            End Select

                        Case 2, 3 'Numero Fattura già inserito
                            ' The rejected number is shown in the message, and focus returns to
                            ' the number box so the user can type another one.
                            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(144) & " " & Me.txtNumero.Text & " !", ConfigurazioniSoftware.DescrizioniInLingua(Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Me.txtNumero.Focus()
                            Me.Cursor = Windows.Forms.Cursors.Default
                            Exit Sub

                        Case Else 'Fattura da inserire
                            rigaFattura = dtFatture.Rows.Add
                    End Select

                Else
                    ' An empty number means a new document that needs numbering. A filled,
                    ' disabled number means an already stored document being saved again.
                    If Me.txtNumero.Text.Trim.Length = 0 Then

                        ' A missing year folder under PercorsoFilesDB is created. In that case the
                        ' check for later documents is skipped, and the code goes straight to
                        ' numbering.
                        If FunzioniFiles.Directory.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesDB & Me.txtData.Value.Year) = False Then
                            FunzioniFiles.Directory.Create(ConfigurazioniSoftware.PercorsoFilesDB & Me.txtData.Value.Year)
                        Else
                            ' Number 0 asks only whether a later document exists for this date,
                            ' sigla and kind. Only result 1 blocks the save here.
                            If GestioneFatture.FattureConDataNumeroSuperiore(Me.txtData.Value, 0, Me.cmbSigla.Text.TrimEnd, isNotaAccredito, isProForma, Me.IsDdt) = 1 Then
                                Select Case MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(138) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(139), ConfigurazioniSoftware.DescrizioniInLingua(Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Case Else
                                        Me.Cursor = Windows.Forms.Cursors.Default
                                        Exit Sub
                                End Select
                            End If
                        End If

                        ' The row is added before the number is chosen. Number and ID come from
                        ' separate calls: TrovaPrimoNumero is keyed by sigla and kind, while
                        ' GetFreeID is keyed by year and month only.
                        rigaFattura = dtFatture.Rows.Add()
                        Me.txtNumero.Text = GestioneFatture.TrovaPrimoNumero(Me.txtData.Value.Year, Me.txtData.Value.Month, Me.cmbSigla.Text.TrimEnd, isNotaAccredito, isProForma, Me.IsDdt).ToString
                        Me.txtID.Text = GestioneFatture.GetFreeID(Me.txtData.Value.Year, Me.txtData.Value.Month).ToString.Trim

                        ' Shows the proposed number. Only No stops the save: it opens the number
                        ' and sigla for manual entry, so the next SALVA goes through the
                        ' manual-number branch. Yes continues with the proposed number.
                        Select Case MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(169) & " " & Me.txtNumero.Text & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(143) & Environment.NewLine & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(278), ConfigurazioniSoftware.DescrizioniInLingua(Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                            Case DialogResult.No
                                Me.txtNumero.Enabled = True
                                Me.cmbSigla.Enabled = True
                                Me.txtNumero.Focus()
                                Me.Cursor = Windows.Forms.Cursors.Default
                                Exit Sub
                        End Select

                    Else
                        ' An existing document is found by the form's date and its internal ID.
                        ' When none is found, a free ID for that month replaces the one in the
                        ' box.
                        rigaFattura = GestioneFatture.GetFatturaRow(Me.txtData.Value, Integer.Parse(Me.txtID.Text))

                        If rigaFattura Is Nothing Then
                            Me.txtID.Text = GestioneFatture.GetFreeID(Me.txtData.Value.Year, Me.txtData.Value.Month).ToString.Trim
                        Else
                            Me.txtID.Text = rigaFattura("ID").ToString.Trim
                        End If
                    End If
                End If

                ' UpdateData commits a cell still being edited in the grid into its table. Without
                ' it, the last edit would be missing from the totals and the saved materials.
                Me.gridMateriali.UpdateData()
                dtMaterialiMese_App.AcceptChanges()

                ' An empty interventions box is written back as "0" so that Double.Parse succeeds.
                ' The box then keeps that value on screen.
                If Me.txtInterventiOrdinari.Text.Trim.Length = 0 Then Me.txtInterventiOrdinari.Text = "0"
                ' The taxable total is the interventions amount plus each material line net of its
                ' percentage discount. For example, interventions 50 plus a line of 200 with
                ' Sconto 10 gives 50 + 200 × (1 − 10/100) = 230.
                Dim TotImponibile As Double = Double.Parse(Me.txtInterventiOrdinari.Text)
                Dim Materiali As New List(Of FatturaMaterialeClass)
                For Each _RowMateriali As DataRow In dtMaterialiMese_App.Rows
                    ' Blank or null amount and discount cells are set to 0 in the grid table
                    ' itself, so the sum and the material objects read a value from every row.
                    If _RowMateriali("ImportoTotale") Is DBNull.Value OrElse _RowMateriali("ImportoTotale").ToString.Trim.Length = 0 Then _RowMateriali("ImportoTotale") = 0
                    If _RowMateriali("Sconto") Is DBNull.Value OrElse _RowMateriali("Sconto").ToString.Trim.Length = 0 Then _RowMateriali("Sconto") = 0
                    TotImponibile += DirectCast(_RowMateriali("ImportoTotale"), Double) * (1 - DirectCast(_RowMateriali("Sconto"), Double) / 100)

                    Dim objMateriale As New FatturaMaterialeClass
                    With objMateriale
                        ' Optional columns are copied only when not null, and otherwise keep the
                        ' class defaults. ImportoTotale is copied without a check because the
                        ' lines above have just filled it.
                        If _RowMateriali("Codice") IsNot DBNull.Value Then .MaterialeCodice = DirectCast(_RowMateriali("Codice"), Integer)
                        If _RowMateriali("Descrizione") IsNot DBNull.Value Then .MaterialeDescrizione = _RowMateriali("Descrizione").ToString
                        If _RowMateriali("ImportoUnitario") IsNot DBNull.Value Then .MaterialeImportoUnitario = DirectCast(_RowMateriali("ImportoUnitario"), Double)
                        If _RowMateriali("Quantita") IsNot DBNull.Value Then .MaterialeQuantita = DirectCast(_RowMateriali("Quantita"), Double)
                        If _RowMateriali("Sconto") IsNot DBNull.Value Then .MaterialeSconto = DirectCast(_RowMateriali("Sconto"), Double)
                        If _RowMateriali("CodiceIva") IsNot DBNull.Value Then .MaterialeCodiceIva = DirectCast(_RowMateriali("CodiceIva"), Integer)
                        .MaterialeImportoTotale = DirectCast(_RowMateriali("ImportoTotale"), Double)
                    End With
                    Materiali.Add(objMateriale)
                Next

                ' The total is shown with the program's number format, so it can be parsed back
                ' with Double.Parse.
                Me.txtImponibile.Text = TotImponibile.ToString(ConfigurazioniSoftware.GetFormatoNumeri)
                ' Calls the taxable box's lost-focus handler directly with the new total. This is
                ' done before the form's total box is read into the document further down.
                Me.txtImponibile_LostFocus(False)

                ' Collects a "year-month" key for each kept payment's due date, with no zero
                ' padding: a due date in March gives the year, a dash and 3. The same list is
                ' passed to DeleteForFattura and stored on the document, and ELIMINA later reads
                ' it back.
                Dim AnnoMeseFattureSearch As New List(Of String)
                Dim TotImportoFattura As Double = 0
                ' Payments are handled only when the option is on and the grid is visible.
                ' Otherwise TotImportoFattura stays 0, and the payments-versus-total check below
                ' is skipped because it tests the same condition.
                If VisualizzaPagamenti AndAlso Me.gridPagamenti.Visible = True Then
                    Me.gridPagamenti.UpdateData()
                    dtPagamentiGrid.AcceptChanges()

                    ' The view is sorted by Data over current rows, so the payments are built and
                    ' saved in due-date order.
                    Dim TableView As New DataView(dtPagamentiGrid, String.Empty, "Data", DataViewRowState.CurrentRows)
                    Dim Pagamenti As New List(Of PagamentoClass)
                    For Each rowView As DataRowView In TableView
                        ' A row with no due date is ignored entirely: it is neither saved nor
                        ' counted in the total.
                        If rowView("Data") IsNot DBNull.Value Then
                            Dim objPagamento As New PagamentoClass
                            With objPagamento
                                ' A payment that already has an ID keeps that ID and its earlier
                                ' due date (Data_Old), so that it is passed to the store as an
                                ' update of an existing record.
                                If rowView("ID") IsNot DBNull.Value Then
                                    .DataScadenzaOld = DirectCast(rowView("Data_Old"), Date)
                                    .ID = DirectCast(rowView("ID"), Integer)
                                End If
                                .DataFattura = Me.txtData.Value
                                ' txtID is filled by this point on every path that gets here, so
                                ' each payment is tied to this document's date and ID.
                                .DocumentoID = Integer.Parse(Me.txtID.Text)
                                .DataScadenza = DirectCast(rowView("Data"), Date)
                                If rowView("Importo") IsNot DBNull.Value Then .Importo = DirectCast(rowView("Importo"), Double)
                                If rowView("Pagato") IsNot DBNull.Value Then .Pagato = DirectCast(rowView("Pagato"), Boolean)
                                If rowView("DataPagamento") IsNot DBNull.Value Then .DataPagamento = DirectCast(rowView("DataPagamento"), Date)
                                If rowView("Note") IsNot DBNull.Value Then .Note = rowView("Note").ToString
                                If rowView("Elimina") IsNot DBNull.Value Then .Elimina = DirectCast(rowView("Elimina"), Boolean)
                            End With
                            ' Payments marked Elimina still count towards the total compared
                            ' below. They are left out only of the month keys.
                            TotImportoFattura += objPagamento.Importo
                            Pagamenti.Add(objPagamento)

                            If objPagamento.Elimina = False Then
                                AnnoMeseFattureSearch.Add(objPagamento.DataScadenza.Year.ToString.TrimEnd & "-" & objPagamento.DataScadenza.Month.ToString.TrimEnd)
                            End If
                        End If
                    Next
                    ' Payments for this document are deleted first, using the kept months, and the
                    ' new list is saved after. This order keeps payments that were removed or
                    ' moved to another month from surviving in the store.
                    GestionePagamenti.DeleteForFattura(Me.txtData.Value, Integer.Parse(Me.txtID.Text), AnnoMeseFattureSearch)
                    GestionePagamenti.Save(Pagamenti)
                End If

                Dim dtDocumento As New DocumentoClass
                With dtDocumento
                    ' The stored time is fixed at 12:00 on the picked day, built with the
                    ' Gregorian calendar, so any time part in the date picker is dropped.
                    .Data = New DateTime(Me.txtData.Value.Year, Me.txtData.Value.Month, Me.txtData.Value.Day, 12, 0, 0, New System.Globalization.GregorianCalendar)
                    .ID = Integer.Parse(Me.txtID.Text)
                    .Numero = Integer.Parse(Me.txtNumero.Text)
                    .Sigla = Me.cmbSigla.Text
                    .IsDdt = Me.IsDdt
                    .IsProForma = Me.chkIsProForma.Checked
                    .IsNotaAccredito = Me.chkNotaAccredito.Checked
                    .HasRitenuta = Me.chkRitenuta.Checked
                    If Me.txtCodiceCliente.TextLength > 0 Then .ClienteCodice = Integer.Parse(Me.txtCodiceCliente.Text)
                    If Me.txtRiferimentoID.TextLength > 0 Then .AmministratoreID = Integer.Parse(Me.txtRiferimentoID.Text)
                    ' The customer type sets the e-invoicing channel. A company uses either the
                    ' recipient code or its PEC address, depending on the option chosen. A public
                    ' administration always uses the recipient code. A private person gets
                    ' neither.
                    If Me.optAnagraficaSoggettoAzienda.Checked Then
                        .ClienteTipo = ClienteTipoClass.Azienda
                        If Me.optCodiceDestinatario.Checked Then
                            .FatturaElettronicaCodice = Me.txtCodiceDestinatario.Text
                        Else
                            .FatturaElettronicaPec = Me.txtPecAzienda.Text
                        End If
                    ElseIf Me.optAnagraficaSoggettoPersonaFisica.Checked Then
                        .ClienteTipo = ClienteTipoClass.PersonaFisica
                    ElseIf Me.optAnagraficaSoggettoPubblicaAmministrazione.Checked Then
                        .ClienteTipo = ClienteTipoClass.PubblicaAmministrazione
                        .FatturaElettronicaCodice = Me.txtCodiceDestinatario.Text
                    End If
                    .ClienteRagioneSociale = Me.txtRagioneSociale.Text
                    .ClienteCodiceFiscale = Me.txtCodiceFiscale.Text
                    .ClientePartitaIVA = Me.txtPartitaIva.Text
                    .ClienteIndirizzo = Me.txtIndirizzo.Text
                    .ClienteCAP = Me.txtCap.Text
                    .ClienteCitta = Me.txtCitta.Text
                    .ClienteProvincia = Me.txtProvincia.Text
                    ' VAT handling: the standard option uses no customer-specific VAT. The exempt
                    ' option forces rate 0 and stores the exemption code chosen in the combo. Any
                    ' other choice stores the rate typed in the box.
                    If Me.optIvaStandard.Checked Then
                        .ClienteHasIvaPers = False
                    ElseIf Me.optIvaEsente.Checked Then
                        .ClienteIvaAliquota = 0
                        .ClienteHasIvaPers = True
                        .ClienteFatturaElettronicaIvaCodice = Me.cmbIvaEsente.SelectedValue.ToString
                    Else
                        .ClienteHasIvaPers = True
                        .ClienteIvaAliquota = Double.Parse(Me.txtIvaAliquota.Text)
                    End If
                    ' Stamp duty amount and trimmed wording are set only when their boxes are not
                    ' blank.
                    If Me.txtImpostaBollo.Text.Trim.Length > 0 Then .ImpostaBollo = Double.Parse(Me.txtImpostaBollo.Text)
                    If Me.txtImpostaBolloDicitura.Text.Trim.Length > 0 Then _
                        .ImpostaBolloDicitura = Me.txtImpostaBolloDicitura.Text.Trim
                    ' The placeholder written in the current interface language, between << and
                    ' >>, is stored as the fixed token <<K7>>, so the saved body does not depend
                    ' on the language setting.
                    .CorpoFattura = Me.txtCorpo.Text.Replace("<<" & ConfigurazioniSoftware.DescrizioniInLingua(1285) & ">>", "<<K7>>")
                    ' A payment configuration is stored only when its combo is visible and has a
                    ' selected value.
                    If Me.cmbPagamentoConfigura.Visible AndAlso Me.cmbPagamentoConfigura.SelectedValue IsNot Nothing Then
                        .PagamentoConfigurazione = DirectCast(Me.cmbPagamentoConfigura.SelectedValue, Integer)
                    End If
                    .PagamentoDescrizione = Me.txtPagamentoDescrizione.Text
                    If Me.txtInterventiOrdinari.TextLength = 0 Then
                        .InterventiOrdinari = Double.Parse(Me.txtImponibile.Text)
                    Else
                        .InterventiOrdinari = Double.Parse(Me.txtInterventiOrdinari.Text)
                    End If
                    .Materiali = Materiali
                    .IvaDicitura = Me.txtIvaDicitura.Text
                    ' These month keys are saved in the document's PagamentiRiferimenti column.
                    ' ELIMINA reads that column to find which payments to delete.
                    .PagamentiRiferimenti = AnnoMeseFattureSearch
                    .HasStampaPagamenti = Me.chkHasStampaPagamenti.Checked
                    ' The form's own reference list is stored on the document. After the save, the
                    ' same list drives the back-link update.
                    .DocumentoRiferimenti = DocumentoRiferimenti
                    Dim DocumentoImporti As New List(Of DocumentoImportoClass)
                    ' An amounts row is stored only if at least one of its taxable, VAT or
                    ' withholding amounts is non-zero. Each amount column must hold a Double for
                    ' DirectCast to succeed.
                    For Each rowImporto As DataRow In dtImportiGrid.Rows
                        If DirectCast(rowImporto("Imponibile"), Double) <> 0 OrElse
                            DirectCast(rowImporto("ImportoIva"), Double) <> 0 OrElse
                            DirectCast(rowImporto("ImportoRitenuta"), Double) <> 0 Then
                            Dim docImporto As New DocumentoImportoClass
                            docImporto.CodiceIva = DirectCast(rowImporto("CodiceIva"), Integer)
                            docImporto.Sigla = rowImporto("Sigla").ToString
                            docImporto.Imponibile = DirectCast(rowImporto("Imponibile"), Double)
                            docImporto.AliquotaIVA = DirectCast(rowImporto("AliquotaIva"), Double)
                            docImporto.ImportoIVA = DirectCast(rowImporto("ImportoIva"), Double)
                            docImporto.IvaDicitura = rowImporto("IvaDicitura").ToString
                            docImporto.AliquotaRitenuta = DirectCast(rowImporto("AliquotaRitenuta"), Double)
                            docImporto.ImportoRitenuta = DirectCast(rowImporto("ImportoRitenuta"), Double)
                            DocumentoImporti.Add(docImporto)
                        End If
                    Next
                    .Importi = DocumentoImporti
                    ' When the stamp box has any text, the amount and the untrimmed wording are
                    ' assigned again, replacing the values set earlier.
                    If Me.txtImpostaBollo.TextLength > 0 Then
                        .ImpostaBollo = Double.Parse(Me.txtImpostaBollo.Text)
                        .ImpostaBolloDicitura = Me.txtImpostaBolloDicitura.Text
                    End If
                    .TotaleFattura = Double.Parse(Me.txtTotaleFattura.Text)
                End With

                ' The payments are compared to the document total after rounding both to 2
                ' decimals. For example, 100.004 against 100.00 passes, while 99.99 against 100.00
                ' asks the question. Only No stops the save of the document.
                If VisualizzaPagamenti AndAlso Me.gridPagamenti.Visible AndAlso Math.Round(TotImportoFattura, 2) <> Math.Round(dtDocumento.TotaleFattura, 2) Then
                    Select Case MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(281) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(188), ConfigurazioniSoftware.DescrizioniInLingua(Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                        Case DialogResult.No
                            Me.Cursor = Windows.Forms.Cursors.Default
                            Exit Sub
                    End Select
                End If

                Dim Documenti As New List(Of DocumentoClass)
                Documenti.Add(dtDocumento)
                ' GestioneFatture.Save takes a list, so the single document is wrapped in one.
                GestioneFatture.Save(Documenti)

                ' The payments grid is reloaded after the save, so it shows what was stored rather
                ' than the edited rows.
                AggiornaGrid_Pagamenti()

                ' Each document this one references gets its DocumentoRiferimenti column replaced
                ' by a one-item list pointing back to this document's date and ID. The list it
                ' held before is overwritten, and its month table is then saved.
                Dim dtDocumentoRiferimento As New DocumentoRiferimentoClass
                dtDocumentoRiferimento.DocumentoRiferimentoData = Me.txtData.Value
                dtDocumentoRiferimento.DocumentoRiferimentoID = Integer.Parse(Me.txtID.Text)
                Dim DocumentiRiferimenti As New List(Of DocumentoRiferimentoClass)
                DocumentiRiferimenti.Add(dtDocumentoRiferimento)
                For Each docRiferimento As DocumentoRiferimentoClass In DocumentoRiferimenti
                    Dim row As DataRow = GestioneFatture.GetFatturaRow(docRiferimento.DocumentoRiferimentoData, docRiferimento.DocumentoRiferimentoID)
                    row("DocumentoRiferimenti") = DocumentiRiferimenti
                    GestioneFatture.SaveTable(row.Table, docRiferimento.DocumentoRiferimentoData.Month, docRiferimento.DocumentoRiferimentoData.Year)
                Next

                ' The date, number, sigla and kind controls are locked after a save. ELIMINA
                ' refuses to run while the date is enabled, so a document can be deleted only in
                ' this state.
                Me.txtData.Enabled = False
                Me.txtNumero.Enabled = False
                Me.cmbSigla.Enabled = False
                Me.chkNotaAccredito.Enabled = False
                Me.chkIsProForma.Enabled = False

                bModifica = False

                'Aggiorno il datasource delle Fatture
                With Me.cmbFattureMuovi
                    ' BeginUpdate and EndUpdate stop the combo from redrawing while its source is
                    ' swapped. Display and value members are set only the first time, when it has
                    ' no source yet.
                    .BeginUpdate()
                    If .DataSource Is Nothing Then
                        .DisplayMember = "ID"
                        .ValueMember = "ID"
                    End If
                    ' The list covers the whole month of the saved date, from day 1 to
                    ' DateTime.DaysInMonth, so February and leap years get their true last day.
                    .DataSource = GestioneFatture.Load(New DateTime(Me.txtData.Value.Year, Me.txtData.Value.Month, 1), New DateTime(Me.txtData.Value.Year, Me.txtData.Value.Month, DateTime.DaysInMonth(Me.txtData.Value.Year, Me.txtData.Value.Month)))
                    ' Selects the saved document by its ID, which is what the refresh below shows.
                    .SelectedValue = Integer.Parse(Me.txtID.Text)
                    .EndUpdate()
                End With

                ' The month as saved, so that the saved row is found below (a month's first
                ' document was added to a table of its own).
                Me.dtFatture = GestioneFatture.LoadTable(Me.txtData.Value.Month, Me.txtData.Value.Year)
                ' Refills all controls from the document just selected, so the form shows the
                ' stored values.
                UpdateForm_FromRigaFattura()

                bModifica = False
                Me.Cursor = Windows.Forms.Cursors.Default

            ' Discards edits without asking. A document with a number is refilled from
            ' rigaFattura; a form with no number goes back to blank defaults.
            Case "ABBANDONA"
                Me.Cursor = Windows.Forms.Cursors.WaitCursor

                If Me.txtNumero.Text.Length > 0 Then
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    ConfigurazioniSoftware.RiempiForm(Me, rigaFattura)
                Else
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    Me.txtNumero.Text = String.Empty
                    Me.txtCodiceCliente.Text = String.Empty
                    Me.txtImponibile.Text = String.Empty
                    Me.txtIvaAliquota.Text = ConfigurazioniSoftware.CurrentOptions.AliquotaIVA.ToString
                End If

                Me.txtData.Enabled = False
                Me.txtNumero.Enabled = False
                Me.cmbSigla.Enabled = False
                Me.chkNotaAccredito.Enabled = False
                Me.chkIsProForma.Enabled = False
                ' The pro-forma conversion button reappears only if the restored document is a
                ' pro-forma.
                Me.btnProForma_to_Fattura.Visible = Me.chkIsProForma.Checked

                ' All three grids are reloaded, so unsaved changes in materials, payments and
                ' amounts are dropped too.
                RicercaMaterialiFattura()
                AggiornaGrid_Pagamenti()
                AggiornaGrid_Importi()

                bModifica = False

                Me.Cursor = Windows.Forms.Cursors.Default

            Case "ELIMINA"
                ' Nothing happens for a document with no number, or while the date is still
                ' editable, which means a new or cloned document that has not been saved.
                If Me.txtNumero.Text.Trim.Length = 0 OrElse Me.txtData.Enabled Then Exit Sub

                ' Pro-formas and transport documents only need the user to confirm. An invoice can
                ' be deleted only when the numbering check returns 3; any other result shows a
                ' message and refuses.
                If Me.chkIsProForma.Checked Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(265) & " '" & Me.txtNumero.Text & " " & ConfigurazioniSoftware.DescrizioniInLingua(141) & " " & Me.txtData.Value.ToShortDateString & "'?", ConfigurazioniSoftware.DescrizioniInLingua(Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                        Exit Sub
                    End If

                ElseIf Me.IsDdt Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(277) & " '" & Me.txtNumero.Text & " " & ConfigurazioniSoftware.DescrizioniInLingua(141) & " " & Me.txtData.Value.ToShortDateString & "'?", ConfigurazioniSoftware.DescrizioniInLingua(Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                        Exit Sub
                    End If

                Else
                    Select Case GestioneFatture.FattureConDataNumeroSuperiore(Me.txtData.Value, Integer.Parse(Me.txtNumero.Text), Me.cmbSigla.Text, Me.chkNotaAccredito.Checked, Me.chkIsProForma.Checked, Me.IsDdt)
                        Case 3 'Fattura errata
                            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(140) & " '" & Me.txtNumero.Text & " " & ConfigurazioniSoftware.DescrizioniInLingua(141) & " " & Me.txtData.Value.ToShortDateString & "'?", ConfigurazioniSoftware.DescrizioniInLingua(Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then Exit Sub
                        Case Else
                            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(148) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(149), ConfigurazioniSoftware.DescrizioniInLingua(Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                    End Select
                End If

                Me.Cursor = Windows.Forms.Cursors.WaitCursor

                ' Pending grid edits are committed first. The payments are then deleted using the
                ' month keys stored on the document's row, but only when the row has that column
                ' and it is not null.
                If VisualizzaPagamenti AndAlso Me.gridPagamenti.Visible Then
                    Me.gridPagamenti.UpdateData()
                    dtPagamentiGrid.AcceptChanges()

                    If rigaFattura IsNot Nothing AndAlso _
                        rigaFattura.Table.Columns.Contains("PagamentiRiferimenti") AndAlso _
                        rigaFattura("PagamentiRiferimenti") IsNot DBNull.Value Then

                        GestionePagamenti.DeleteForFattura(Me.txtData.Value, Integer.Parse(Me.txtID.Text), CType(rigaFattura("PagamentiRiferimenti"), List(Of String)))

                    End If
                End If

                Dim XMLFatt As String
                Dim XMLMate As String
                ' When other documents remain in the month, only this row is removed and the table
                ' is saved. When it is the month's last document, both monthly XML files are
                ' deleted instead. Their names end in the two-digit month, so month 3 gives "03".
                If dtFatture.Rows.Count > 1 Then
                    dtFatture.Rows.Remove(rigaFattura)
                    GestioneFatture.SaveTable(dtFatture, Me.txtData.Value.Month, Me.txtData.Value.Year)
                Else
                    XMLFatt = ConfigurazioniSoftware.PercorsoFilesDB & Me.txtData.Value.Year & "\GestioneFatture " & Me.txtData.Value.Month.ToString.PadLeft(2, "0"c) & ".xml"
                    XMLMate = ConfigurazioniSoftware.PercorsoFilesDB & Me.txtData.Value.Year & "\GestioneMateriali " & Me.txtData.Value.Month.ToString.PadLeft(2, "0"c) & ".xml"
                    FunzioniFiles.File.Delete(XMLFatt)
                    FunzioniFiles.File.Delete(XMLMate)
                End If

                ' For each document this one references, its back-link list is rebuilt without
                ' entries matching this document's ID and date (compared by day only), and its
                ' month table is saved.
                For Each dtDocumentoRiferimento As DocumentoRiferimentoClass In DocumentoRiferimenti
                    Dim row As DataRow = GestioneFatture.GetFatturaRow(dtDocumentoRiferimento.DocumentoRiferimentoData, dtDocumentoRiferimento.DocumentoRiferimentoID)
                    Dim DocumentiRiferimenti As New List(Of DocumentoRiferimentoClass)
                    For Each dtDocumentoRiferimentoToCheck As DocumentoRiferimentoClass In CType(row("DocumentoRiferimenti"), List(Of DocumentoRiferimentoClass))
                        If dtDocumentoRiferimentoToCheck.DocumentoRiferimentoID = Integer.Parse(txtID.Text) AndAlso _
                            dtDocumentoRiferimentoToCheck.DocumentoRiferimentoData.Date = txtData.Value.Date Then
                            Continue For
                        End If
                        DocumentiRiferimenti.Add(dtDocumentoRiferimentoToCheck)
                    Next
                    row("DocumentoRiferimenti") = DocumentiRiferimenti
                    GestioneFatture.SaveTable(row.Table, dtDocumentoRiferimento.DocumentoRiferimentoData.Month, dtDocumentoRiferimento.DocumentoRiferimentoData.Year)
                Next
                ' The references are cleared once their back-links are removed, so the NUOVO run
                ' below starts with none.
                DocumentoRiferimenti.Clear()

                bModifica = False

                ' With the full toolbar the form moves on to a new empty document. NUOVO asks
                ' nothing here because bModifica has just been cleared. Otherwise the form closes.
                If ShowCompleteToolbar Then
                    FunzioniToolbar("NUOVO")
                Else
                    Me.Close()
                End If

                Me.Cursor = Windows.Forms.Cursors.Default

            Case "PRIMO"
                ' With no documents loaded for the month, the command shows a message and does
                ' nothing else.
                If dtFatture.Rows.Count = 0 Then
                    MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(243), ConfigurazioniSoftware.DescrizioniInLingua(Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                If bModifica Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                        Exit Sub
                    End If
                End If

                Me.Cursor = Windows.Forms.Cursors.WaitCursor

                'Vado al primo record
                Me.cmbFattureMuovi.SelectedIndex = 0
                UpdateForm_FromRigaFattura()

                bModifica = False

                Me.Cursor = Windows.Forms.Cursors.Default

            Case "PRECEDENTE"
                If dtFatture.Rows.Count = 0 Then
                    MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(243), ConfigurazioniSoftware.DescrizioniInLingua(Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                ' Going back is allowed only when the selection is not the first item and the
                ' combo shows text. The nested If asks about unsaved edits only when bModifica is
                ' set.
                If Me.cmbFattureMuovi.SelectedIndex <> 0 AndAlso Me.cmbFattureMuovi.Text.Trim.Length > 0 Then
                    If bModifica Then If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then Exit Sub
                Else
                    Exit Sub
                End If

                Me.Cursor = Windows.Forms.Cursors.WaitCursor

                ' The current position is saved before the combo is moved to item 0, and the
                ' target is then set to one less than that saved position.
                Dim index As Integer = Me.cmbFattureMuovi.SelectedIndex
                Me.cmbFattureMuovi.SelectedIndex = 0
                Me.cmbFattureMuovi.SelectedIndex = index - 1
                UpdateForm_FromRigaFattura()

                bModifica = False

                Me.Cursor = Windows.Forms.Cursors.Default

            Case "SUCCESSIVO"
                If dtFatture.Rows.Count = 0 Then
                    MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(243), ConfigurazioniSoftware.DescrizioniInLingua(Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                ' Going forward is allowed only when the selection is not the last item and the
                ' combo shows text. Unsaved edits are confirmed the same way as for going back.
                If Me.cmbFattureMuovi.SelectedIndex <> Me.cmbFattureMuovi.Items.Count - 1 AndAlso Me.cmbFattureMuovi.Text.Trim.Length > 0 Then
                    If bModifica Then If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then Exit Sub
                Else
                    Exit Sub
                End If

                Me.Cursor = Windows.Forms.Cursors.WaitCursor

                ' Same pattern as going back: the position is saved, the combo is moved to item 0,
                ' and then to the next item.
                Dim index As Integer = Me.cmbFattureMuovi.SelectedIndex
                Me.cmbFattureMuovi.SelectedIndex = 0
                Me.cmbFattureMuovi.SelectedIndex = index + 1
                UpdateForm_FromRigaFattura()

                bModifica = False

                Me.Cursor = Windows.Forms.Cursors.Default

            Case "ULTIMO"
                If dtFatture.Rows.Count = 0 Then
                    MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(243), ConfigurazioniSoftware.DescrizioniInLingua(Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                If bModifica Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                        Exit Sub
                    End If
                End If

                Me.Cursor = Windows.Forms.Cursors.WaitCursor

                'Vado all'ultimo record caricato
                Me.cmbFattureMuovi.SelectedIndex = Me.cmbFattureMuovi.Items.Count - 1
                UpdateForm_FromRigaFattura()

                bModifica = False

                Me.Cursor = Windows.Forms.Cursors.Default

            ' Search has no empty-table check and does not change the cursor. It confirms unsaved
            ' edits, runs RicercaFattura and then refills the form from the result.
            Case "TROVA"
                If bModifica Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                        Exit Sub
                    End If
                End If

                RicercaFattura()

                UpdateForm_FromRigaFattura()

                bModifica = False
        End Select
    End Sub
End Class
