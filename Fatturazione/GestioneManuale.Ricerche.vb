' Handles the parts of the invoice form that load or reshape a document: turning a pro-forma into
' a new invoice, opening the materials and VAT-code archives, searching for an existing document,
' and refilling every control from a stored one. RicercaFattura replaces dtFatture and rigaFattura
' with the ones picked in the search dialog and binds cmbFattureMuovi to the month's documents.
' UpdateForm_FromRigaFattura then finds the selected ID in dtFatture, reloads the full document
' and rebuilds the materials grid, dtImportiGrid and DocumentoRiferimenti from it. The client-code
' focus handlers share ClienteOld and bRicercaCliente.
Partial Public Class GestioneManuale
    Inherits Configurazioni.MyForm

    Private Sub btnProForma_to_Fattura_Click(sender As Object, e As EventArgs)
        ' With the reference label hidden the conversion runs without asking; when it is shown, a
        ' Yes/No prompt defaulting to No appears and only a Yes answer lets it continue.
        If Not lblDocumentoRiferimento.Visible OrElse MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(260) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(188), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.No Then
            lblIsProForma.Visible = False
            chkIsProForma.Visible = False

            ' Built from the current number and date before lines further down clear them, so this
            ' step must stay ahead of that reset.
            lblDocumentoRiferimento.Text = ConfigurazioniSoftware.DescrizioniInLingua(1154) & " - " & ConfigurazioniSoftware.CurrentOptions.ProFormaTesto & " " & txtNumero.Text.Trim() & " " & ConfigurazioniSoftware.DescrizioniInLingua(717) & " " & txtData.Value.ToShortDateString()

            lblDocumentoRiferimento.Left = lblIsProForma.Left
            ' Stretches the label to the right edge of panelRow1, leaving a margin of five times
            ' Width_FattoreMoltiplicativo.
            lblDocumentoRiferimento.Width = panelRow1.Width - lblDocumentoRiferimento.Left - (ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo * 5)

            ' Records the pro-forma being converted; Integer.Parse throws if txtID is empty or not
            ' numeric, so a saved document must be loaded first.
            Dim DocumentoRiferimento = New Configurazioni.DocumentoRiferimentoClass With {
                    .DocumentoRiferimentoData = txtData.Value,
                    .DocumentoRiferimentoID = Integer.Parse(txtID.Text)
                }
            DocumentoRiferimenti.Add(DocumentoRiferimento)

            ' The note ends up in only one place: as a new material row when materials exist,
            ' otherwise appended to the body text.
            If dtMaterialiMese_App.Rows.Count > 0 Then 'Se ci sono materiali apro anche una riga con il numero e la data di emissione
                Dim newRow = dtMaterialiMese_App.Rows.Add()
                ' <<K1>> takes the trimmed number and <<K2>> the short date; with number 12, a
                ' template "N. <<K1>>" becomes "N. 12". The new row gets only Descrizione.
                newRow("Descrizione") = ConfigurazioniSoftware.CurrentOptions.ProFormaTestoSuFattura.Replace("<<K1>>", txtNumero.Text.Trim())
                newRow("Descrizione") = newRow("Descrizione").ToString().Replace("<<K2>>", txtData.Value.ToShortDateString())
            Else
                txtCorpo.Text &= Environment.NewLine & ConfigurazioniSoftware.CurrentOptions.ProFormaTestoSuFattura.Replace("<<K1>>", txtNumero.Text.Trim())
                ' The Replace runs over the whole body, so any other <<K2>> already in the text is
                ' also turned into the date.
                txtCorpo.Text = txtCorpo.Text.Replace("<<K2>>", txtData.Value.ToShortDateString())
            End If
            ' Number cleared, pro-forma unchecked and date reset to now and made editable, so the
            ' form now holds an invoice that still needs its own number and date.
            txtNumero.Text = String.Empty
            chkIsProForma.Checked = False

            txtData.Value = Now
            txtData.Enabled = True

            btnProForma_to_Fattura.Visible = False
            lblDocumentoRiferimento.Visible = True

            ' The amounts grid is emptied before RicalcolaImporti so the recomputation does not
            ' start from the pro-forma's rows.
            dtImportiGrid.Rows.Clear()

            RicalcolaImporti()
        End If
    End Sub
    Private Sub btnMateriali_Click(sender As Object, e As EventArgs)
        ' The form stays hidden while the modal archive is open; RiproponiMateriali runs after it
        ' closes so changes made there are offered again.
        Me.Visible = False
        Dim m = New Materiali.Archivio() With {
            .ConfigurazioniSoftware = ConfigurazioniSoftware,
            .GestioneMateriali = GestioneMateriali
        }
        m.ShowDialog()
        RiproponiMateriali()
        Me.Visible = True
    End Sub
    Private Sub btnCodiciIva_Click(sender As Object, e As EventArgs)
        Me.Visible = False
        Dim m = New CodiciIva.Archivio() With {
            .ConfigurazioniSoftware = ConfigurazioniSoftware
        }
        m.ShowDialog()
        ' The VAT-code table is emptied and reloaded before RiproponiCodiciIva, so edits made in
        ' the archive are seen by this form.
        GestioneCodiciIva.dtArchivio.Rows.Clear()
        GestioneCodiciIva.LoadTable()
        RiproponiCodiciIva()
        Me.Visible = True
    End Sub
    Private Sub RicercaMaterialiFattura()
        txtCorpo.Focus()

        'Pulisco e preparo la griglia nell'eventualità che non siano presenti materiali transitati nella gridMateriali
        With dtMaterialiMese_App.Columns
            ' Columns are added only on the first call; later calls reuse the same schema and just
            ' drop the rows.
            If (.Count = 0) Then
                .Add("Codice", GetType(Integer))
                .Add("Descrizione", GetType(String))
                .Add("ImportoUnitario", GetType(Double))
                .Add("Quantita", GetType(Double))
                .Add("ImportoTotale", GetType(Double))
                .Add("Sconto", GetType(Double))
                .Add("ImportoNetto", GetType(Double))
                .Add("CodiceIva", GetType(Integer))
            End If
        End With
        dtMaterialiMese_App.Rows.Clear()

        Dim Materiali = New List(Of Configurazioni.FatturaMaterialeClass)
        ' Materials are read only when a number is present and the cell is not DBNull; the cell
        ' must hold a List(Of FatturaMaterialeClass) or DirectCast throws.
        If txtNumero.Text.Length > 0 AndAlso (rigaFattura("Materiali") IsNot DBNull.Value) Then
            Materiali = DirectCast(rigaFattura("Materiali"), List(Of Configurazioni.FatturaMaterialeClass))
        End If
        For Each m In Materiali
            Dim dRow = dtMaterialiMese_App.Rows.Add()
            With m
                dRow("Codice") = .MaterialeCodice
                dRow("Descrizione") = .MaterialeDescrizione
                dRow("ImportoUnitario") = .MaterialeImportoUnitario
                dRow("Quantita") = .MaterialeQuantita
                dRow("ImportoTotale") = .MaterialeImportoTotale
                dRow("Sconto") = .MaterialeSconto
                ' Net amount is total × (1 − discount/100): a total of 200 with Sconto 10 gives
                ' 180.
                dRow("ImportoNetto") = .MaterialeImportoTotale * (1 - (.MaterialeSconto / 100))
                dRow("CodiceIva") = .MaterialeCodiceIva
            End With
        Next

        ' Rebinds the grid to the whole table (empty data member) after it has been refilled.
        gridMateriali.SetDataBinding(dtMaterialiMese_App, String.Empty, True)

        RiproponiMateriali()
        RiproponiCodiciIva()
    End Sub
    Private Sub RicercaFattura()
        Dim f = New ParametriRicerca()

        Me.Visible = False
        With f
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            ' The search opens on the month and year of the current date and, if a number was
            ' typed, on that number; non-numeric text makes Integer.Parse throw.
            .MeseVisualizzato = txtData.Value.Month
            .AnnoVisualizzato = txtData.Value.Year
            If txtNumero.Text.Length > 0 Then .NumeroDocumento = Integer.Parse(txtNumero.Text)
            .IsDdt = IsDdt
            .ShowDialog()
            ' Only a confirmed selection changes anything; cancelling leaves dtFatture and
            ' rigaFattura untouched.
            If .bSeleziona Then
                ' The current table is disposed, not emptied (after a save it is the month table
                ' that GestioneFatture keeps in its cache), then replaced by the one chosen in the
                ' search dialog. rigaFattura must come from that same table.
                dtFatture.Dispose()
                dtFatture = .dtFatture
                rigaFattura = .rigaFattura

                ' A selected row with a null Numero still replaces the table and row but leaves
                ' the controls as they were.
                If rigaFattura("Numero") IsNot DBNull.Value Then
                    Dim DocumentoModifica = GestioneFatture.GetFattura_FromDataRow(rigaFattura)

                    ' Date, number and sigla are locked because an existing document is being
                    ' edited.
                    txtData.Enabled = False
                    txtNumero.Enabled = False
                    cmbSigla.Enabled = False

                    txtData.Value = DocumentoModifica.Data
                    txtID.Text = DocumentoModifica.ID.ToString()
                    txtNumero.Text = DocumentoModifica.Numero.ToString()
                    chkIsProForma.Checked = DocumentoModifica.IsProForma
                    chkNotaAccredito.Checked = DocumentoModifica.IsNotaAccredito

                    'Non posso modificare NotaAccredito/ProForma in questa maschera
                    chkNotaAccredito.Enabled = False
                    chkIsProForma.Enabled = False

                    ' <<K7>> in the body is swapped for a localized label wrapped in << >>.
                    txtCorpo.Text = txtCorpo.Text.Replace("<<K7>>", "<<" & ConfigurazioniSoftware.DescrizioniInLingua(1285) & ">>")

                    ' Display and value members are set only when the combo has no source yet.
                    If cmbFattureMuovi.DataSource Is Nothing Then
                        cmbFattureMuovi.DisplayMember = "ID"
                        cmbFattureMuovi.ValueMember = "ID"
                    End If

                    ' Loads every document from day 1 to the last day of the current date's month,
                    ' so a 30-day month loads days 1 to 30.
                    cmbFattureMuovi.DataSource = GestioneFatture.Load(New Date(txtData.Value.Year, txtData.Value.Month, 1), New Date(txtData.Value.Year, txtData.Value.Month, Date.DaysInMonth(txtData.Value.Year, txtData.Value.Month)))
                    cmbFattureMuovi.SelectedValue = DocumentoModifica.ID 'Deve essere chiesto così perchè nella riga, l'ID può essere inteso anche limitatamente al mese
                End If
            End If
            ' The dialog is disposed after dtFatture and rigaFattura have been taken from it.
            .Dispose()
        End With
        Me.Visible = True
    End Sub
    Private Sub UpdateForm_FromRigaFattura()
        If cmbFattureMuovi.SelectedValue Is Nothing Then Exit Sub 'Se non c'è alcuna fattura nel mese esco e non ripropongo i dati
        ' Builds a row filter such as "ID = 37" from the combo's selected value.
        Dim GetFatture As String = "ID = " & cmbFattureMuovi.SelectedValue.ToString()

        ' Only current rows are searched; no match leaves the form unchanged.
        Dim dtvFattureExisting = New DataView(dtFatture, GetFatture, String.Empty, DataViewRowState.CurrentRows)
        If dtvFattureExisting.Count = 0 Then Exit Sub
        rigaFattura = dtvFattureExisting(0).Row
        dtvFattureExisting.Dispose()

        If rigaFattura Is Nothing Then Exit Sub

        ' The full document is reloaded by date and ID; the row's Data and ID cells must be Date
        ' and Integer for DirectCast.
        Dim Documento = GestioneFatture.GetByID(DirectCast(rigaFattura("Data"), Date), DirectCast(rigaFattura("ID"), Integer))
        With Documento
            txtData.Value = .Data
            txtID.Text = .ID.ToString()
            txtNumero.Text = .Numero.ToString()
            cmbSigla.Text = .Sigla
            chkIsProForma.Checked = .IsProForma
            chkNotaAccredito.Checked = .IsNotaAccredito
            chkRitenuta.Checked = .HasRitenuta
            If .ClienteCodice = 0 Then
                'Proviene da Amministratore
                txtCodiceCliente.Text = String.Empty
                ' The administrator description is shown only for a positive ID; btnRiferimento
                ' stays visible only in this branch, where the reference comes from the document.
                If .AmministratoreID > 0 Then
                    txtRiferimentoID.Text = .AmministratoreID.ToString()
                    txtRiferimento.Text = GestioneAmministratori.GetAmministratore_ByParameter(.AmministratoreID, "", "", "", "", "").Descrizione
                Else
                    txtRiferimentoID.Text = String.Empty
                    txtRiferimento.Text = String.Empty
                End If
                btnRiferimento.Visible = True
            Else
                txtCodiceCliente.Text = .ClienteCodice.ToString()
                Dim ClienteReferente = GestioneClienti.GetCliente_ByCodice(.ClienteCodice)
                ' The reference comes from the client record; with AmministratoreID 0 the ID box
                ' shows "0" and the description stays empty.
                txtRiferimentoID.Text = ClienteReferente.AmministratoreID.ToString()
                If ClienteReferente.AmministratoreID > 0 Then
                    txtRiferimento.Text = GestioneAmministratori.GetAmministratore_ByParameter(ClienteReferente.AmministratoreID, "", "", "", "", "").Descrizione
                Else
                    txtRiferimento.Text = String.Empty
                End If
                btnRiferimento.Visible = False
            End If

            Select Case .ClienteTipo
                Case Configurazioni.ClienteTipoClass.Azienda
                    optAnagraficaSoggettoAzienda.Checked = True
                    ' A company with a non-empty PEC uses the PEC option, otherwise the recipient
                    ' code; the handler is then called directly with Nothing arguments to refresh
                    ' the related controls.
                    If .FatturaElettronicaPec.Length > 0 Then
                        optPecAzienda.Checked = True
                        txtPecAzienda.Text = .FatturaElettronicaPec
                    Else
                        optCodiceDestinatario.Checked = True
                        txtCodiceDestinatario.Text = .FatturaElettronicaCodice
                    End If
                    optFatturaElettronicaCodice_CheckedChanged(Nothing, Nothing)
                Case Configurazioni.ClienteTipoClass.PersonaFisica
                    optAnagraficaSoggettoPersonaFisica.Checked = True
                Case Configurazioni.ClienteTipoClass.PubblicaAmministrazione
                    optAnagraficaSoggettoPubblicaAmministrazione.Checked = True
                    ' Public administration always uses the recipient code; other client types set
                    ' no electronic-invoice option.
                    optCodiceDestinatario.Checked = True
                    txtCodiceDestinatario.Text = .FatturaElettronicaCodice
            End Select
            txtRagioneSociale.Text = .ClienteRagioneSociale
            txtCodiceFiscale.Text = .ClienteCodiceFiscale
            txtPartitaIva.Text = .ClientePartitaIVA

            txtIndirizzo.Text = .ClienteIndirizzo
            txtCap.Text = .ClienteCAP
            txtCitta.Text = .ClienteCitta
            txtProvincia.Text = .ClienteProvincia

            ' Overwrites the body with the stored text, applying the same <<K7>> substitution as
            ' the search.
            txtCorpo.Text = .CorpoFattura.Replace("<<K7>>", "<<" & ConfigurazioniSoftware.DescrizioniInLingua(1285) & ">>")

            cmbPagamentoConfigura.SelectedValue = .PagamentoConfigurazione
            txtPagamentoDescrizione.Text = .PagamentoDescrizione

            txtInterventiOrdinari.Text = .InterventiOrdinari.ToString()

            txtIvaDicitura.Text = .IvaDicitura

            txtImpostaBollo.Text = .ImpostaBollo.ToString()
            txtImpostaBolloDicitura.Text = .ImpostaBolloDicitura

            cmbPagamentoConfigura.SelectedValue = .PagamentoConfigurazione

            txtData.Enabled = False
            ' The conversion button is shown only for a pro-forma.
            btnProForma_to_Fattura.Visible = chkIsProForma.Checked

            ' Without personalized VAT the standard option is used; a personalized rate of 0 means
            ' exempt with its code, any other rate is typed into txtIvaAliquota.
            If Not .ClienteHasIvaPers Then
                optIvaStandard.Checked = True
            Else
                If .ClienteIvaAliquota = 0 Then
                    optIvaEsente.Checked = True
                    cmbIvaEsente.SelectedValue = .ClienteFatturaElettronicaIvaCodice
                    txtIvaDicitura.Text = .IvaDicitura 'Altrimenti perde il riferimento
                Else
                    optIvaPersonalizzata.Checked = True
                    txtIvaAliquota.Text = .ClienteIvaAliquota.ToString()
                End If
            End If
        End With

        ' Materials are rebuilt from the row just found, so this must follow the assignment of
        ' rigaFattura.
        RicercaMaterialiFattura()
        AggiornaGrid_Pagamenti()
        ' An empty ordinary-interventions box defaults to txtImponibile as it stands after the
        ' materials and payments refresh.
        If txtInterventiOrdinari.Text.Length = 0 Then
            txtInterventiOrdinari.Text = txtImponibile.Text
        End If
        dtImportiGrid.Rows.Clear()
        ' The stored amounts must be a List(Of DocumentoImportoClass); each entry becomes one grid
        ' row before AggiornaGrid_Importi.
        If rigaFattura("Importi") IsNot DBNull.Value Then
            For Each i In DirectCast(rigaFattura("Importi"), List(Of Configurazioni.DocumentoImportoClass))
                Dim newRow = dtImportiGrid.Rows.Add()
                newRow("CodiceIva") = i.CodiceIva
                newRow("Sigla") = i.Sigla
                newRow("Imponibile") = i.Imponibile
                newRow("AliquotaIva") = i.AliquotaIVA
                newRow("ImportoIva") = i.ImportoIVA
                newRow("IvaDicitura") = i.IvaDicitura
                newRow("AliquotaRitenuta") = i.AliquotaRitenuta
                newRow("ImportoRitenuta") = i.ImportoRitenuta
            Next
        End If
        AggiornaGrid_Importi()

        ' The label describes only the first reference, as pro-forma, DDT or other document;
        ' number 15 with sigla "A" is shown as "15-A".
        DocumentoRiferimenti = Documento.DocumentoRiferimenti
        If DocumentoRiferimenti.Count > 0 Then
            Dim DocumentoRiferimento = GestioneFatture.GetByID(DocumentoRiferimenti(0).DocumentoRiferimentoData, DocumentoRiferimenti(0).DocumentoRiferimentoID)
            If DocumentoRiferimento.IsProForma Then
                lblDocumentoRiferimento.Text = ConfigurazioniSoftware.DescrizioniInLingua(1154) & " - " & ConfigurazioniSoftware.CurrentOptions.ProFormaTesto & " " & DocumentoRiferimento.Numero.ToString().Trim()
                If DocumentoRiferimento.Sigla.Length > 0 Then lblDocumentoRiferimento.Text &= "-" & DocumentoRiferimento.Sigla
                lblDocumentoRiferimento.Text &= " " & ConfigurazioniSoftware.DescrizioniInLingua(717) & " " & DocumentoRiferimento.Data.ToShortDateString()
            ElseIf DocumentoRiferimento.IsDdt Then
                lblDocumentoRiferimento.Text = ConfigurazioniSoftware.DescrizioniInLingua(1154) & " - " & ConfigurazioniSoftware.DescrizioniInLingua(1412) & " " & DocumentoRiferimento.Numero.ToString().Trim()
                If DocumentoRiferimento.Sigla.Length > 0 Then lblDocumentoRiferimento.Text &= "-" & DocumentoRiferimento.Sigla
                lblDocumentoRiferimento.Text &= " " & ConfigurazioniSoftware.DescrizioniInLingua(717) & " " & DocumentoRiferimento.Data.ToShortDateString()
                ' Only the DDT case adds the extra text when there is more than one reference.
                If DocumentoRiferimenti.Count > 1 Then lblDocumentoRiferimento.Text &= " " & ConfigurazioniSoftware.DescrizioniInLingua(1423) 'e successive
            Else
                lblDocumentoRiferimento.Text = ConfigurazioniSoftware.DescrizioniInLingua(1154) & " - " & ConfigurazioniSoftware.DescrizioniInLingua(716) & " " & DocumentoRiferimento.Numero.ToString().Trim()
                If DocumentoRiferimento.Sigla.Length > 0 Then lblDocumentoRiferimento.Text &= "-" & DocumentoRiferimento.Sigla
                lblDocumentoRiferimento.Text &= " " & ConfigurazioniSoftware.DescrizioniInLingua(717) & " " & DocumentoRiferimento.Data.ToShortDateString()
            End If
            lblDocumentoRiferimento.Visible = True
        Else
            lblDocumentoRiferimento.Visible = False
        End If

        ' All four flags are hidden first and then re-shown according to the mode below.
        lblNotaAccredito.Visible = False
        chkNotaAccredito.Visible = False
        lblIsProForma.Visible = False
        chkIsProForma.Visible = False

        ' L is the running left edge: after the number box, or after the sigla when it is visible.
        Dim L = txtNumero.Left + txtNumero.Width
        If cmbSigla.Visible Then L = cmbSigla.Left + cmbSigla.Width

        ' The gap is 0.5% of the screen width: 1920 pixels gives CInt(9.6) = 10.
        L += CInt(My.Computer.Screen.Bounds.Width * 0.005)

        'Mostro NotaAccredito / IsProForma solo se sono in inserimento
        If txtID.Text.Length = 0 Then
            ' With no ID both flags are laid out in sequence, with 0.5% gaps inside a pair and 1%
            ' between pairs.
            lblNotaAccredito.Left = L
            chkNotaAccredito.Left = lblNotaAccredito.Left + lblNotaAccredito.Width + (My.Computer.Screen.Bounds.Width * 0.005)

            lblIsProForma.Left = chkNotaAccredito.Left + chkNotaAccredito.Width + (My.Computer.Screen.Bounds.Width * 0.01)
            chkIsProForma.Left = lblIsProForma.Left + lblIsProForma.Width + (My.Computer.Screen.Bounds.Width * 0.005)

            lblNotaAccredito.Visible = True
            chkNotaAccredito.Visible = True

            lblIsProForma.Visible = True
            chkIsProForma.Visible = True

            L = chkIsProForma.Left + chkIsProForma.Width + (My.Computer.Screen.Bounds.Width * 0.01)
        Else
            ' When editing, only the flag that is checked is shown, pro-forma first together with
            ' its conversion button; with neither checked, L is left where it was.
            If chkIsProForma.Checked Then
                lblIsProForma.Left = L
                chkIsProForma.Left = lblIsProForma.Left + lblIsProForma.Width + (My.Computer.Screen.Bounds.Width * 0.005)
                btnProForma_to_Fattura.Left = chkIsProForma.Left + chkIsProForma.Width + (My.Computer.Screen.Bounds.Width * 0.01)

                lblIsProForma.Visible = True
                chkIsProForma.Visible = True

                L = btnProForma_to_Fattura.Left + btnProForma_to_Fattura.Width + (My.Computer.Screen.Bounds.Width * 0.01)
            ElseIf chkNotaAccredito.Checked Then
                lblNotaAccredito.Left = L
                chkNotaAccredito.Left = lblNotaAccredito.Left + lblNotaAccredito.Width + (My.Computer.Screen.Bounds.Width * 0.005)

                lblNotaAccredito.Visible = True
                chkNotaAccredito.Visible = True

                L = chkNotaAccredito.Left + chkNotaAccredito.Width + (My.Computer.Screen.Bounds.Width * 0.01)
            End If
        End If
        If DocumentoRiferimenti.Count > 0 Then
            ' The reference label starts at L and stretches to the panel edge with the same margin
            ' as in the conversion.
            lblDocumentoRiferimento.Left = L
            lblDocumentoRiferimento.Width = panelRow1.Width - lblDocumentoRiferimento.Left - (ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo * 5)
        End If
    End Sub
    Private Sub txtCodiceCliente_GotFocus(sender As Object, e As EventArgs)
        ' Stores the trimmed code on entry so LostFocus can tell whether it was changed.
        bRicercaCliente = False
        ClienteOld = txtCodiceCliente.Text.Trim()
    End Sub
    Private Sub txtCodiceCliente_LostFocus(sender As Object, e As EventArgs)
        ' The flag is raised only when the code differs from the one stored on entry, but
        ' RicercaCliente is called either way.
        If txtCodiceCliente.Text.Trim() <> ClienteOld Then bRicercaCliente = True
        RicercaCliente()
    End Sub
    Private Sub btnCliente_Click(sender As Object, e As EventArgs)
        TrovaCodiceCliente()
    End Sub
End Class
