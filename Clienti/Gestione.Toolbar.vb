' Drives the toolbar of a customer-record form. One dispatcher switches on a command code to start
' a blank record, build a ClienteClass from the form's controls and save it with its related
' lists, revert, delete, step through records, search, or open the attachment and
' antenna-installation dialogs. The state these commands share is bModifica for unsaved edits,
' txtCodice.Enabled for a record not yet saved, and cmbClientiMuovi, whose SelectedValue picks the
' record that is loaded. RicercaCliente shows the search dialog with this form hidden and either
' loads the chosen customer, starts a new one, or closes the form on cancel.
Imports System.Data.SqlClient
Imports Configurazioni
Imports FunzioniComuni
Imports C1.Win.C1TrueDBGrid
Imports System.Drawing.Drawing2D

Partial Public Class Gestione
	Inherits Configurazioni.MyForm

#Region "Funzioni toolbar"

	''' <summary>
	''' A code that matches no Case does nothing. ELIMINA and RicercaCliente call back into this
	''' method with PRIMO and NUOVO.
	''' </summary>
	Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)
		Dim cliente As ClienteClass

		Select Case CodiceFunzione
			Case "NUOVO"
				' The discard prompt appears only once the form has loaded and there are unsaved
				' edits. Answering No leaves the current record untouched.
				If HasLoad AndAlso bModifica Then
					If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
						Exit Sub
					End If
				End If

				Cursor = Cursors.WaitCursor
				txtCodice.Text = String.Empty
				' These lists are written to the database on SALVA under the saved code, so they
				' are emptied here to keep the previous customer's materials, attachments,
				' deposits and visits off the new record.
				MaterialiStandardList.Clear()
				AllegatiList.Clear()
				AccontiList.Clear()
				VisiteStandardList.Clear()
				AggiornaVisualizzazione(New ClienteClass)
				' An enabled code box marks the record as new. SALVA relies on it to run the
				' duplicate checks and disables it again after saving.
				txtCodice.Enabled = True
				txtRagioneSociale.Focus()
				bModifica = False
				Cursor = Cursors.Default

			Case "SALVA"
				' Duplicate checks run only for a new record (code box enabled) or one with no
				' code, and only when the archive already has rows. Existing records go straight
				' to saving.
				If txtCodice.Enabled OrElse txtCodice.Text.Trim.Length = 0 Then
					If GestioneClienti.dtArchivio.Rows.Count > 0 Then
						If txtPartitaIva.Text.Trim.Length > 0 Then
							Dim _cliente As ClienteClass
							_cliente = GestioneClienti.GetCliente_ByPartitaIva(txtPartitaIva.Text.TrimEnd)
							If _cliente.Codice <> 0 Then
								If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(150) & Environment.NewLine & _cliente.Codice.ToString & " - " & _cliente.RagioneSociale & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(151), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
									Exit Sub
								End If
							End If
						End If

						If txtRagioneSociale.Text.Trim.Length > 0 Then
							Dim _cliente As ClienteClass
							_cliente = GestioneClienti.GetCliente_ByRagioneSociale(txtRagioneSociale.Text.TrimEnd)
							If _cliente.Codice > 0 Then
								If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(152) & Environment.NewLine & _cliente.Codice.ToString & " - " & _cliente.RagioneSociale & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(151), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
									Exit Sub
								End If
							End If
						End If

						' A clash on the code is a hard stop with an OK-only message. The VAT
						' number, name and tax-code checks instead let the user carry on by
						' answering Yes.
						If txtCodice.Enabled AndAlso txtCodice.Text.Trim.Length > 0 Then
							Dim _cliente As ClienteClass
							_cliente = GestioneClienti.GetCliente_ByCodice(CInt(txtCodice.Text.TrimEnd))
							If _cliente.Codice > 0 Then
								MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(259) & Environment.NewLine & _cliente.RagioneSociale & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(139), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

								Exit Sub
							End If
						End If

						If txtCodiceFiscale.Text.TrimEnd.Length > 0 Then
							Dim _cliente As ClienteClass
							_cliente = GestioneClienti.GetCliente_ByCodiceFiscale(txtCodiceFiscale.Text.TrimEnd)
							If _cliente.Codice > 0 Then
								If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(264) & Environment.NewLine & _cliente.Codice.ToString & " - " & _cliente.RagioneSociale & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(151), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
									Exit Sub
								End If
							End If
						End If
					End If
				End If

				Cursor = Cursors.WaitCursor
				cliente = New ClienteClass
				' With an empty code box, Codice keeps the ClienteClass default. The value read
				' back from cliente after Save is what fills txtCodice and keys the related lists.
				If txtCodice.TextLength > 0 Then cliente.Codice = CInt(txtCodice.Text)

				With cliente
					.CodiceAlternativo = txtCodiceAlternativo.Text.Trim
					.IsAttivo = Not chkIsNotAttivo.Checked

					If optAnagraficaSoggettoAzienda.Checked Then
						.ClienteTipo = ClienteTipoClass.Azienda
					ElseIf optAnagraficaSoggettoPersonaFisica.Checked Then
						.ClienteTipo = ClienteTipoClass.PersonaFisica
					ElseIf optAnagraficaSoggettoPubblicaAmministrazione.Checked Then
						.ClienteTipo = ClienteTipoClass.PubblicaAmministrazione
					End If

					.RagioneSociale = txtRagioneSociale.Text.Trim
					.CodiceFiscale = txtCodiceFiscale.Text.Trim
					.PartitaIVA = txtPartitaIva.Text.Trim
					.Indirizzo = txtIndirizzo.Text.Trim
					.CAP = txtCap.Text.Trim
					.Citta = txtCitta.Text.Trim
					.Provincia = txtProvincia.Text.Trim
					.Telefono = txtTelefono.Text.Trim
					.Fax = txtFax.Text.Trim
					.Mail = txtMail.Text.Trim
					.MailFatture = txtMailFatture.Text.Trim
					If txtRiferimentoID.TextLength > 0 Then .AmministratoreID = CInt(txtRiferimentoID.Text)
					.FatturaElettronicaCodice = txtCodiceDestinatario.Text.Trim
					.FatturaElettronicaPec = txtPecAzienda.Text.Trim

					' Index 1 selects a per-visit amount and index 2 an hourly one. Any other
					' index, including -1 for no selection, selects the fixed monthly amount. Only
					' the amount for the chosen mode is copied.
					Select Case cmbImportoConfigura.SelectedIndex
						Case 1
							.TipoCalcolo = TipoCalcolo.ConImportoVisita
							If txtImportoVisita.TextLength > 0 Then .ImportoVisita = CDbl(txtImportoVisita.Text)

						Case 2
							.TipoCalcolo = TipoCalcolo.ConImportoOrario
							If txtImportoOrario.TextLength > 0 Then .ImportoOrario = CDbl(txtImportoOrario.Text)

						Case Else
							.TipoCalcolo = TipoCalcolo.ConImportoForfettario
							If txtImportoFisso.TextLength > 0 Then .ImportoFissoMensile = CDbl(txtImportoFisso.Text)
					End Select

					' There are three VAT modes. A custom rate is read from the text box. Exempt
					' also stores rate 0, the wording and the e-invoice code picked in
					' cmbIvaEsente. Otherwise the custom flag is off with rate 0.
					If optIvaPersonalizzata.Checked Then
						.HasIvaPersonalizzata = True
						If txtIvaAliquota.TextLength > 0 Then .AliquotaIVA = CDbl(txtIvaAliquota.Text)

					ElseIf optIvaEsente.Checked Then
						.HasIvaPersonalizzata = True
						.AliquotaIVA = 0.0
						.IvaDicitura = txtIvaDicitura.Text.Trim
						.FatturaElettronicaIvaCodice = cmbIvaEsente.SelectedValue.ToString

					Else
						.HasIvaPersonalizzata = False
						.AliquotaIVA = 0.0
					End If

					.HasRitenuta = chkRitenuta.Checked

					' UpdateData pushes any cell still being edited into dtMesiFatturazione before
					' the rows are read, so a just-ticked box is not lost.
					Me.gridMesiFatturazione.UpdateData()
					Me.dtMesiFatturazione.AcceptChanges()
					Dim MesiDaFatturare As String = String.Empty
					Dim MesiDaEmettere As String = String.Empty
					Dim drMese As DataRow

					' Each grid row carries two months in columns 1 and 2. This loop gathers all
					' first-column months and the next loop all second-column months, each as a
					' two-digit number. For example, rows with IDMese1/IDMese2 of 1/7 and 2/8,
					' with Considera ticked for 1, 2 and 8, give "01" + "02" + "08" = "010208".
					For Each drMese In dtMesiFatturazione.Rows
						If CBool(drMese("Considera1")) Then MesiDaFatturare += CInt(drMese("IDMese1")).ToString.Trim.PadLeft(2, "0"c)
						If CBool(drMese("Emetti1")) Then MesiDaEmettere += CInt(drMese("IDMese1")).ToString.Trim.PadLeft(2, "0"c)
					Next

					For Each drMese In dtMesiFatturazione.Rows
						If CBool(drMese("Considera2")) Then MesiDaFatturare += CInt(drMese("IDMese2")).ToString.Trim.PadLeft(2, "0"c)
						If CBool(drMese("Emetti2")) Then MesiDaEmettere += CInt(drMese("IDMese2")).ToString.Trim.PadLeft(2, "0"c)
					Next

					' The Emetti ticks go to MesiFatturazione and the Considera ticks to
					' MesiDaFatturare.
					.MesiFatturazione = MesiDaEmettere
					.MesiDaFatturare = MesiDaFatturare

					If optCorpoFatturaPersonalizzato.Checked Then
						.HasCorpoFatturaPersonalizzato = True
						Dim TestoDaSalvare As String
						TestoDaSalvare = txtCorpoFattura.Text
						' Each placeholder's readable Descrizione is replaced by its Key, so the
						' stored text holds keys rather than display labels. Replacements run in
						' list order.
						For Each Parametro As GenericListClass In GlobalParametriCorpoFattura
							TestoDaSalvare = TestoDaSalvare.Replace(Parametro.Descrizione, Parametro.Key)
						Next
						.CorpoFattura = TestoDaSalvare
					Else
						.HasCorpoFatturaPersonalizzato = False
						.CorpoFattura = String.Empty
					End If

					If optPagamentoDescrizionePersonalizzato.Checked Then
						.HasDicituraPagamentiPersonalizzata = True
						.PagamentoDescrizione = txtPagamentoDescrizione.Text.Trim
					Else
						.HasDicituraPagamentiPersonalizzata = False
					End If

					.Note = txtNote.Text.Trim

					' When nothing is selected (-1), PagamentoConfigurazione and
					' GiornoFatturazione keep their defaults.
					If cmbPagamentoConfigura.SelectedIndex <> -1 Then .PagamentoConfigurazione = CInt(cmbPagamentoConfigura.SelectedValue)
					If cmbGiornoFatturazione.SelectedIndex <> -1 Then .GiornoFatturazione = cmbGiornoFatturazione.SelectedValue.ToString

					' The form's own AccontiList object is handed to cliente, not a copy.
					.Acconti = AccontiList
					.HasDdtStampaImporti = chkHasDdtStampaImporti.Checked
					.HasStampaPagamenti = chkHasStampaPagamenti.Checked
					.HasProforma = chkHasProforma.Checked
					.ArchivioRiferimento = cmbArchivioRiferimento.Text.Trim
				End With

				' The customer is saved first, and its code then keys the materials, visits and
				' attachments, converted to Double as these methods take it.
				GestioneClienti.Save(cliente)
				GestioneClienti.SaveMaterialiStandard(CDbl(cliente.Codice), MaterialiStandardList)
				GestioneClienti.SaveVisiteStandard(CDbl(cliente.Codice), VisiteStandardList)
				GestioneClienti.SaveAllegati(CDbl(cliente.Codice), AllegatiList)

				' The antenna installation is saved only when that option is on, and after the
				' customer so that ClienteID carries the saved code.
				If ConfigurazioniSoftware.CurrentOptions.HasGestioneImpiantiAntenne Then
					AntennaImpianto.ClienteID = cliente.Codice
					GestioneAntenneImpianti.Save(AntennaImpianto)
				End If

				txtCodice.Text = cliente.Codice.ToString.Trim

				' A typed archive name that is not yet in the list is added, so later entries can
				' autocomplete it.
				With cmbArchivioRiferimento
					' FindStringExact matches whole items only. A name that is a prefix of an
					' existing entry is therefore still added.
					If .FindStringExact(.Text.Trim) = -1 Then
						.Items.Add(.Text.Trim)
						.AutoCompleteSource = AutoCompleteSource.ListItems
					End If
				End With

				bModifica = False

				' DisplayMember and ValueMember are set only before the first binding. The combo
				' is then rebound to a fresh list so a newly saved code appears, and setting Text
				' selects it.
				If cmbClientiMuovi.DataSource Is Nothing Then
					cmbClientiMuovi.DisplayMember = "Codice"
					cmbClientiMuovi.ValueMember = "Codice"
				End If
				cmbClientiMuovi.DataSource = GestioneClienti.Load(String.Empty, False, False, True, 0, False)
				cmbClientiMuovi.Text = txtCodice.Text

				txtCodice.Enabled = False
				' This flag is raised here and again in ELIMINA whenever the archive has been
				' written.
				bSalvataggioArchivio = True

				Cursor = Cursors.Default

			Case "ABBANDONA"
				Cursor = Cursors.WaitCursor
				' Reverting reloads whatever cmbClientiMuovi has selected, not the code in
				' txtCodice, which discards all edits. With no code, the form is reset to a blank
				' customer.
				If txtCodice.Text.Length > 0 Then
					AggiornaVisualizzazione(GestioneClienti.GetCliente_ByCodice(CInt(cmbClientiMuovi.SelectedValue)))
				Else
					txtCodice.Text = String.Empty
					AggiornaVisualizzazione(New ClienteClass)
				End If
				txtCodice.Enabled = False
				bModifica = False
				Cursor = Cursors.Default

			Case "ELIMINA"
				' Any answer other than No goes ahead with the delete.
				If txtCodice.Text.Trim.Length > 0 AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(115) & " '" & txtRagioneSociale.Text.Trim & "'?", ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.No Then

					Cursor = Cursors.WaitCursor
					Dim Codice As Integer = CInt(txtCodice.Text)
					' The visits, materials and attachments are deleted before the customer record
					' itself.
					GestioneClienti.DeleteVisiteStandard(Codice)
					GestioneClienti.DeleteMaterialiStandard(CDbl(Codice))
					GestioneClienti.DeleteAllegati(CDbl(Codice))
					GestioneClienti.Delete(Codice)
					If cmbClientiMuovi.DataSource Is Nothing Then
						cmbClientiMuovi.DisplayMember = "Codice"
						cmbClientiMuovi.ValueMember = "Codice"
					End If
					cmbClientiMuovi.DataSource = GestioneClienti.Load(String.Empty, False, False, True, 0, False)
					txtCodice.Text = String.Empty
					bModifica = False
					bSalvataggioArchivio = True

					' bModifica is already False, so PRIMO opens the first remaining record
					' without prompting.
					FunzioniToolbar("PRIMO")
					Cursor = Cursors.Default
				End If

			Case "PRIMO"
				' Navigation guard: the archive must be non-empty, and OrElse short-circuits so
				' the discard prompt is shown only when there are unsaved edits.
				If GestioneClienti.dtArchivio.Rows.Count <> 0 AndAlso (Not bModifica OrElse MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.No) Then
					Cursor = Cursors.WaitCursor
					cmbClientiMuovi.SelectedIndex = 0
					AggiornaVisualizzazione(GestioneClienti.GetCliente_ByCodice(CInt(cmbClientiMuovi.SelectedValue)))
					bModifica = False
					Cursor = Cursors.Default
				End If

			Case "PRECEDENTE"
				' Stepping back is refused at index 0 and when the combo shows no code. For
				' example, from index 5 the record at index 4 is loaded.
				If GestioneClienti.dtArchivio.Rows.Count <> 0 AndAlso cmbClientiMuovi.SelectedIndex <> 0 AndAlso cmbClientiMuovi.Text.Trim.Length <> 0 AndAlso (Not bModifica OrElse MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.No) Then
					Cursor = Cursors.WaitCursor
					Dim cliClientiIndex As Integer = cmbClientiMuovi.SelectedIndex
					' The selection passes through index 0 before landing on the target index.
					cmbClientiMuovi.SelectedIndex = 0
					cmbClientiMuovi.SelectedIndex = cliClientiIndex - 1
					AggiornaVisualizzazione(GestioneClienti.GetCliente_ByCodice(CInt(cmbClientiMuovi.SelectedValue)))
					bModifica = False
					Cursor = Cursors.Default
				End If

			Case "SUCCESSIVO"
				' Stepping forward is refused at the last item. For example, with 10 items and
				' index 8 selected, index 9 is loaded and a further SUCCESSIVO does nothing.
				If GestioneClienti.dtArchivio.Rows.Count <> 0 AndAlso cmbClientiMuovi.SelectedIndex <> cmbClientiMuovi.Items.Count - 1 AndAlso cmbClientiMuovi.Text.Trim.Length <> 0 AndAlso (Not bModifica OrElse MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.No) Then
					Cursor = Cursors.WaitCursor
					Dim cliClientiIndex As Integer = cmbClientiMuovi.SelectedIndex
					cmbClientiMuovi.SelectedIndex = 0
					cmbClientiMuovi.SelectedIndex = cliClientiIndex + 1
					AggiornaVisualizzazione(GestioneClienti.GetCliente_ByCodice(CInt(cmbClientiMuovi.SelectedValue)))
					bModifica = False
					Cursor = Cursors.Default
				End If

			Case "ULTIMO"
				If GestioneClienti.dtArchivio.Rows.Count <> 0 AndAlso (Not bModifica OrElse MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.No) Then
					Cursor = Cursors.WaitCursor
					cmbClientiMuovi.SelectedIndex = cmbClientiMuovi.Items.Count - 1
					AggiornaVisualizzazione(GestioneClienti.GetCliente_ByCodice(CInt(cmbClientiMuovi.SelectedValue)))
					bModifica = False
					Cursor = Cursors.Default
				End If

			Case "TROVA"
				' There is no empty-archive check here because RicercaCliente makes it itself.
				If Not bModifica OrElse MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.No Then
					RicercaCliente()
					bModifica = False
				End If

			Case "ALLEGATI"
				Dim FormAllegati As New Allegati
				FormAllegati.ConfigurazioniSoftware = ConfigurazioniSoftware
				FormAllegati.txtRagioneSociale.Text = txtRagioneSociale.Text
				' The dialog works on the current list. Only when the user confirms (bSeleziona)
				' is its list taken back and the record marked modified, and it reaches the
				' database on the next SALVA.
				FormAllegati.AllegatiList = AllegatiList
				FormAllegati.ShowDialog()
				If FormAllegati.bSeleziona Then
					AllegatiList = FormAllegati.AllegatiList
					bModifica = True
				End If
				FormAllegati.Dispose()
				FormAllegati = Nothing

			Case "ROUTER"
				Dim FormGestioneAntennaImpianto As New GestioneAntennaImpianto
				FormGestioneAntennaImpianto.ConfigurazioniSoftware = ConfigurazioniSoftware
				FormGestioneAntennaImpianto.txtCliente.Text = txtRagioneSociale.Text
				' As with attachments, the returned installation is kept, and the record marked
				' modified, only when the dialog reports HasSaved.
				FormGestioneAntennaImpianto.AntennaImpianto = AntennaImpianto
				FormGestioneAntennaImpianto.ShowDialog()
				If FormGestioneAntennaImpianto.HasSaved Then
					AntennaImpianto = FormGestioneAntennaImpianto.AntennaImpianto
					bModifica = True
				End If
				FormGestioneAntennaImpianto.Dispose()
				FormGestioneAntennaImpianto = Nothing
		End Select
	End Sub


	''' <summary>
	''' With an empty archive it returns at once, leaving the form as it is.
	''' </summary>
	Private Sub RicercaCliente()
		If GestioneClienti.dtArchivio.Rows.Count = 0 Then Exit Sub

		Dim FormRicerca As Ricerca.Clienti
		FormRicerca = New Ricerca.Clienti
		' This form stays hidden for as long as the search dialog is open.
		Visible = False
		With FormRicerca
			.ConfigurazioniSoftware = ConfigurazioniSoftware
			.ShowIfNotAttivo = True
			.GestioneClienti = GestioneClienti
			.PagamentiSituazioneList = PagamentiSituazioneList
			' The current code is passed in so the search can highlight it.
			If txtCodice.Text.Length > 0 Then .CodiceEvidenziato = CInt(txtCodice.Text)
			.ShowDialog()
			If .bSeleziona Then
				If Not .RowCliente Is Nothing Then
					txtCodice.Text = String.Empty
					cmbClientiMuovi.Text = txtCodice.Text
					' Clearing the code and the combo text first means the chosen customer loads
					' with no old code left in the boxes.
					AggiornaVisualizzazione(GestioneClienti.GetCliente_ByCodice(CInt(.RowCliente("Codice"))))
				Else
					' Confirming without a row starts a blank customer through NUOVO.
					FunzioniToolbar("NUOVO")
				End If
				bModifica = False
				Visible = True
			Else
				bModifica = False
				' Cancelling the search closes this management form itself and does not return to
				' the current record.
				Me.Close()
			End If
		End With
		FormRicerca.Dispose()
		FormRicerca = Nothing
	End Sub

#End Region

End Class
