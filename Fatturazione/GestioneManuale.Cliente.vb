' Fills the customer section of the manual invoice form from the customer archive, opens the
' customer editor, applies a customer's invoice body template, and builds per-customer
' overdue-payment maps. RicercaCliente is gated by bRicercaCliente and either clears the form when
' the code is unknown or copies the customer's fiscal, e-invoicing, VAT, referent and payment
' settings into the controls. Both of its paths then call RiproponiMateriali and RicalcolaImporti,
' in that order. GetSituazionePagamenti fills PagamentiSituazioneList and PagamentiScadutiList,
' both keyed by ClienteID.
Imports Configurazioni

Partial Public Class GestioneManuale
    Inherits MyForm

#Region "Controlli Form"

#End Region

    ''' <summary>
    ''' An empty code only re-shows btnRiferimento, and a lookup runs only when bRicercaCliente is
    ''' set; Int32.Parse throws on text that is not an integer.
    ''' </summary>
    Private Sub RicercaCliente()
        If txtCodiceCliente.Text.Length = 0 Then
            btnRiferimento.Visible = True
        End If

        If txtCodiceCliente.Text.Length > 0 AndAlso bRicercaCliente Then
            Dim oCliente As ClienteClass = GestioneClienti.GetCliente_ByCodice(Int32.Parse(txtCodiceCliente.Text))
            ' A returned customer with Codice 0 is treated as not found.
            If oCliente.Codice = 0 Then
                With ConfigurazioniSoftware
                    MessageBox.Show(.DescrizioniInLingua(130), .DescrizioniInLingua(.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End With

                txtCodiceCliente.Text = String.Empty
                txtRagioneSociale.Text = String.Empty
                txtCodiceFiscale.Text = String.Empty
                txtPartitaIva.Text = String.Empty
                txtIndirizzo.Text = String.Empty
                txtCap.Text = String.Empty
                txtCitta.Text = String.Empty
                txtProvincia.Text = String.Empty
                txtPagamentoDescrizione.Text = String.Empty

                ' With the Forfettario and Agricolo regimes the VAT wording takes the regime text;
                ' every other regime clears it.
                If ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = RegimeFiscaleClass.RegimeFiscaleEnumerator.Forfettario OrElse
                        ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = RegimeFiscaleClass.RegimeFiscaleEnumerator.Agricolo Then
                    txtIvaDicitura.Text = ConfigurazioniSoftware.CurrentOptions.RegimeFiscaleTesto
                Else
                    txtIvaDicitura.Text = String.Empty
                End If

                ' Selecting index 0 on an empty ComboBox throws, so the payment configuration is
                ' reset only when entries exist.
                If cmbPagamentoConfigura.Items.Count > 0 Then
                    cmbPagamentoConfigura.SelectedIndex = 0
                End If

                RiproponiMateriali()

                RicalcolaImporti()

                txtCodiceCliente.Focus()
            Else
                txtRagioneSociale.Text = oCliente.RagioneSociale
                ' For Azienda a PEC address takes precedence over the recipient code,
                ' PubblicaAmministrazione always uses the recipient code, and PersonaFisica sets
                ' neither.
                Select Case oCliente.ClienteTipo
                    Case ClienteTipoClass.Azienda
                        optAnagraficaSoggettoAzienda.Checked = True
                        If oCliente.FatturaElettronicaPec.Length > 0 Then
                            optPecAzienda.Checked = True
                            txtPecAzienda.Text = oCliente.FatturaElettronicaPec
                        Else
                            optCodiceDestinatario.Checked = True
                            txtCodiceDestinatario.Text = oCliente.FatturaElettronicaCodice
                        End If
                        ' The handler is called directly with Nothing arguments to apply the
                        ' control state for the chosen option, so it must not rely on sender or e.
                        optFatturaElettronicaCodice_CheckedChanged(Nothing, Nothing)
                    Case ClienteTipoClass.PersonaFisica
                        optAnagraficaSoggettoPersonaFisica.Checked = True
                    Case ClienteTipoClass.PubblicaAmministrazione
                        optAnagraficaSoggettoPubblicaAmministrazione.Checked = True
                        optCodiceDestinatario.Checked = True
                        txtCodiceDestinatario.Text = oCliente.FatturaElettronicaCodice
                End Select

                txtCodiceFiscale.Text = oCliente.CodiceFiscale
                txtPartitaIva.Text = oCliente.PartitaIVA
                txtIndirizzo.Text = oCliente.Indirizzo
                txtCap.Text = oCliente.CAP
                txtCitta.Text = oCliente.Citta
                txtProvincia.Text = oCliente.Provincia

                If Not oCliente.HasDicituraPagamentiPersonalizzata Then
                    txtPagamentoDescrizione.Text = ConfigurazioniSoftware.CurrentOptions.DicituraPagamentoStandard
                Else
                    txtPagamentoDescrizione.Text = oCliente.PagamentoDescrizione
                End If

                chkRitenuta.Checked = oCliente.HasRitenuta

                ' A custom rate above zero becomes a custom VAT rate; zero or less selects the
                ' exemption, taking its code and wording from the customer.
                If oCliente.HasIvaPersonalizzata Then
                    If oCliente.AliquotaIVA > 0 Then
                        optIvaPersonalizzata.Checked = True
                        txtIvaAliquota.Text = oCliente.AliquotaIVA.ToString
                    Else
                        optIvaEsente.Checked = True
                        cmbIvaEsente.SelectedValue = oCliente.FatturaElettronicaIvaCodice
                        txtIvaDicitura.Text = oCliente.IvaDicitura
                    End If
                Else
                    optIvaStandard.Checked = True
                End If

                ' The referent ID is written even when it is 0, but its description is fetched
                ' only for a positive ID, passing empty strings for the other filters.
                txtRiferimentoID.Text = oCliente.AmministratoreID.ToString
                If oCliente.AmministratoreID > 0 Then
                    txtRiferimento.Text = GestioneAmministratori.GetAmministratore_ByParameter(oCliente.AmministratoreID, "", "", "", "", "").Descrizione
                Else
                    txtRiferimento.Text = String.Empty
                End If
                ' The referent button stays hidden after a load and is shown again only when the
                ' code box is empty.
                btnRiferimento.Visible = False

                cmbPagamentoConfigura.SelectedValue = oCliente.PagamentoConfigurazione
                chkHasStampaPagamenti.Checked = oCliente.HasStampaPagamenti

                RiproponiMateriali()

                RicalcolaImporti()

                txtCorpo.Focus()
            End If

            ' This runs after both branches, so a non-Standard regime overwrites any exempt
            ' wording set above; under Standard the default wording fills the box only when it is
            ' empty.
            If ConfigurazioniSoftware.CurrentOptions.RegimeFiscale <> RegimeFiscaleClass.RegimeFiscaleEnumerator.Standard Then
                txtIvaDicitura.Text = ConfigurazioniSoftware.CurrentOptions.RegimeFiscaleTesto
            Else
                If txtIvaDicitura.TextLength = 0 AndAlso ConfigurazioniSoftware.CurrentOptions.DicituraIvaStandard.Length > 0 Then
                    txtIvaDicitura.Text = ConfigurazioniSoftware.CurrentOptions.DicituraIvaStandard
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' The editor is modal, and the archive is cleared and reloaded afterwards so later
    ''' GetCliente_ByCodice calls see any edits.
    ''' </summary>
    Private Sub btnClienteAnagrafica_Click(sender As Object, e As EventArgs)
        If txtCodiceCliente.Text.Length > 0 Then
            Dim frm As New Clienti.Gestione With {
                .ConfigurazioniSoftware = ConfigurazioniSoftware,
                .VisualizzaPagamenti = VisualizzaPagamenti,
                .VisualizzaDipendenti = False,
                .CodiceClienteSelezionato = CInt(txtCodiceCliente.Text)
            }
            frm.ShowDialog()

            GestioneClienti.dtArchivio.Rows.Clear()
            GestioneClienti.LoadTable()
        End If
    End Sub

    Private Sub btnClienteDatiFatture_Click(sender As Object, e As EventArgs)
        If txtCodiceCliente.Text.Length > 0 Then
            Dim oCliente As ClienteClass = GestioneClienti.GetCliente_ByCodice(Int32.Parse(txtCodiceCliente.Text))

            txtCorpo.Text = oCliente.CorpoFattura
            ' <<K1>> becomes the month name of the invoice date, <<K6>> the month name, a space
            ' and the year (month 3 gives FindMonthName(3) & " " & year), and <<K7>> another
            ' placeholder wrapping localized text.
            txtCorpo.Text = txtCorpo.Text.Replace("<<K1>>", ConfigurazioniSoftware.FindMonthName(txtData.Value.Month))
            txtCorpo.Text = txtCorpo.Text.Replace("<<K6>>", ConfigurazioniSoftware.FindMonthName(txtData.Value.Month) & " " & txtData.Value.Year)
            txtCorpo.Text = txtCorpo.Text.Replace("<<K7>>", "<<" & ConfigurazioniSoftware.DescrizioniInLingua(1285) & ">>")

            ' The fixed monthly amount goes into the ordinary-interventions box, and
            ' RicalcolaImporti then updates the totals from it.
            txtInterventiOrdinari.Text = oCliente.ImportoFissoMensile.ToString

            RicalcolaImporti()
        End If
    End Sub

    Private Sub GetSituazionePagamenti()
        Dim lstAnni As List(Of Integer) = ConfigurazioniSoftware.GetAnniDefiniti
        ' Nothing is loaded when no years are defined.
        If lstAnni.Count > 0 Then

            Dim PagamentiOrdinari As List(Of PagamentoClass)
            Dim DataAnniIniziale As DateTime = DateAdd(DateInterval.Month, -ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamentiPerMesi, Now)
            ' The starting year passed is the last entry of the defined-years list minus 2, and
            ' the current month and year are also passed.
            PagamentiOrdinari = GestionePagamenti.Load(1, lstAnni(lstAnni.Count - 1) - 2, Now.Month, Now.Year, True, 0)
            For Each oPagamento As PagamentoClass In PagamentiOrdinari
                ' Only PagamentiSituazioneList is checked before adding to both maps, so the two
                ' must hold the same keys; each new customer starts with an empty overdue list and
                ' status 0.
                If Not PagamentiSituazioneList.ContainsKey(oPagamento.ClienteID) Then
                    PagamentiScadutiList.Add(oPagamento.ClienteID, New List(Of PagamentoClass))
                    PagamentiSituazioneList.Add(oPagamento.ClienteID, 0)
                End If
                If Not oPagamento.Pagato Then
                    ' An unpaid payment counts as overdue once the days since its due date reach
                    ' Fattura_Pagamenti_GiorniInsoluti: with 30, a payment due 30 days ago matches
                    ' but one due 29 days ago does not. Status 2 is never lowered within this
                    ' loop.
                    If DateDiff(DateInterval.Day, oPagamento.DataScadenza, Now.Date) >= ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_GiorniInsoluti Then
                        PagamentiScadutiList(oPagamento.ClienteID).Add(oPagamento)
                        PagamentiSituazioneList(oPagamento.ClienteID) = 2
                    End If
                End If
            Next
        End If
    End Sub

End Class
