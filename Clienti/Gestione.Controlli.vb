' Event handlers for the client form. The option buttons and combos show or hide paired input
' fields to match the current choice, and most of them set bModifica to flag unsaved edits. The
' toolbar handler reads each button's Tag. Record and navigation commands go to FunzioniToolbar.
' Print or preview, help and options are handled here. Before printing, it checks that the archive
' file exists, asks before discarding unsaved edits, and reloads the shown record from
' GestioneClienti.
Imports System.IO
Imports System.Data.OleDb
Imports System.ComponentModel
Imports FunzioniComuni.Utili
Imports Configurazioni.StringheComuni

Partial Public Class Gestione
    Inherits Configurazioni.MyForm

#Region "Dichiarazione Controlli"

#End Region

    'Database

#Region "Eventi Opzioni"
    ''' <summary>
    ''' Hides all three amount pairs, then shows the one for the selected index: txtImportoFisso for
    ''' 0, txtImportoVisita for 1, txtImportoOrario for 2. With no selection (-1), visibility is
    ''' left as it was. Any index above 2 leaves all three hidden.
    ''' </summary>
    Private Sub cmbImportoConfigura_SelectedIndexChanged(sender As Object, e As EventArgs)
        If cmbImportoConfigura.SelectedIndex <> -1 Then
            txtImportoFisso.Visible = False
            lblImportoFisso.Visible = False
            lblImportoVisita.Visible = False
            txtImportoVisita.Visible = False
            lblImportoOrario.Visible = False
            txtImportoOrario.Visible = False
            Select Case cmbImportoConfigura.SelectedIndex
                Case 0
                    txtImportoFisso.Visible = True
                    lblImportoFisso.Visible = True
                Case 1
                    lblImportoVisita.Visible = True
                    txtImportoVisita.Visible = True
                Case 2
                    lblImportoOrario.Visible = True
                    txtImportoOrario.Visible = True
            End Select

        End If
    End Sub

    ''' <summary>
    ''' A physical person hides the electronic-invoice panel and relabels the name field. Any other
    ''' subject type shows the panel and adjusts its options. Unlike the other option handlers, this
    ''' one does not set bModifica.
    ''' </summary>
    Private Sub optAnagraficaSoggetto_CheckedChanged(sender As Object, e As EventArgs)
        If optAnagraficaSoggettoPersonaFisica.Checked Then
            panelFatturaElettronica.Visible = False
            lblRagioneSociale.Text = ConfigurazioniSoftware.DescrizioniInLingua(1037) 'Cognome e Nome
        Else
            panelFatturaElettronica.Visible = True
            optPecAzienda.Visible = optAnagraficaSoggettoAzienda.Checked
            ' The PEC text box needs both the company subject type and the PEC option, so
            ' switching to another non-person type hides it.
            txtPecAzienda.Visible = optAnagraficaSoggettoAzienda.Checked AndAlso optPecAzienda.Checked
            lblRagioneSociale.Text = ConfigurazioniSoftware.DescrizioniInLingua(30) 'Ragione Sociale
            ' For a public administration, the recipient-code option is retitled and forced on.
            ' The other types only get their own title back.
            If optAnagraficaSoggettoPubblicaAmministrazione.Checked Then
                optCodiceDestinatario.Text = ConfigurazioniSoftware.DescrizioniInLingua(1450) 'Riferimento Ufficio
                optCodiceDestinatario.Checked = True
            Else
                optCodiceDestinatario.Text = ConfigurazioniSoftware.DescrizioniInLingua(1448)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each text box follows only its own option button. Unlike the company check above, this does
    ''' not look at the subject type.
    ''' </summary>
    Private Sub optFatturaElettronicaCodice_CheckedChanged(sender As Object, e As EventArgs)
        txtCodiceDestinatario.Visible = optCodiceDestinatario.Checked
        txtPecAzienda.Visible = optPecAzienda.Checked
    End Sub

    ''' <summary>
    ''' Custom rate fields appear only for the custom option, and exemption fields only for the
    ''' exempt option. Any other choice hides both groups.
    ''' </summary>
    Private Sub optIva_CheckedChanged(sender As Object, e As EventArgs)
        txtIvaAliquota.Visible = optIvaPersonalizzata.Checked
        lblIvaPerc.Visible = optIvaPersonalizzata.Checked
        lblIvaEsente.Visible = optIvaEsente.Checked
        cmbIvaEsente.Visible = optIvaEsente.Checked
        lblIvaDicitura.Visible = optIvaEsente.Checked
        txtIvaDicitura.Visible = optIvaEsente.Checked
        bModifica = True
    End Sub

    ''' <summary>
    ''' The custom body shows the free-text box and the special-field panel. The standard body shows
    ''' only the options box.
    ''' </summary>
    Private Sub optCorpoFattura_CheckedChanged(sender As Object, e As EventArgs)
        txtCorpoFattura.Visible = optCorpoFatturaPersonalizzato.Checked
        txtCorpoFatturaOpzioni.Visible = optCorpoFatturaStandard.Checked
        panelCampiSpeciali.Visible = optCorpoFatturaPersonalizzato.Checked
        bModifica = True
    End Sub

    ''' <summary>
    ''' Appends the chosen special field's text to the end of the body, then clears the combo so the
    ''' next pick starts fresh.
    ''' </summary>
    Private Sub btnCampiSpeciali_Click(sender As Object, e As EventArgs)
        If cmbCampiSpeciali.SelectedIndex <> -1 Then
            txtCorpoFattura.Text += cmbCampiSpeciali.Text
            cmbCampiSpeciali.SelectedIndex = -1
            With txtCorpoFattura
                .Focus()
                ' The selection length is cleared before moving the caret to the end, so typing
                ' continues after the inserted field.
                .SelectionLength = 0
                .SelectionStart = .Text.Length
            End With
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when the administrator archive is empty. This form stays hidden while the modal
    ''' search is open.
    ''' </summary>
    Private Sub btnRiferimento_Click(sender As Object, e As EventArgs)
        If GestioneAmministratori.dtArchivio.Rows.Count = 0 Then Return
        Dim NewRicerca As New Ricerca.Amministratori
        Visible = False
        With NewRicerca
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .GestioneAmministratori = GestioneAmministratori
            ' Integer.Parse throws if the stored ID is not a whole number.
            If txtRiferimentoID.Text.Length > 0 Then .CodiceEvidenziato = Integer.Parse(txtRiferimentoID.Text)
            .ShowDialog()
            If .bSeleziona Then
                ' A confirmed search with no row opens a new administrator card. The card is
                ' non-modal, so the loop pumps messages until IsOpen turns false. The archive is
                ' then reloaded, but the reference fields stay unchanged.
                If .RowRicerca Is Nothing Then
                    Dim NewScheda As New Amministratori.Scheda
                    With NewScheda
                        .ConfigurazioniSoftware = ConfigurazioniSoftware
                        .IsOpen = True
                        .ShowCompleteTaskbar = False
                        .Show(Me)
                        Do While .IsOpen
                            Application.DoEvents()
                        Loop
                    End With
                    NewScheda = Nothing
                    GestioneAmministratori.LoadTable()
                    GestioneAmministratori.Load(False, False)
                Else
                    ' A chosen row fills both the hidden code and the visible description, and the
                    ' edit is flagged.
                    txtRiferimentoID.Text = .RowRicerca.Item("Codice").ToString
                    txtRiferimento.Text = .RowRicerca.Item("Descrizione").ToString
                    bModifica = True
                End If
            End If
            .Dispose()
        End With
        NewRicerca = Nothing
        Visible = True
    End Sub
    Private Sub btnRiferimentoElimina_Click(sender As System.Object, e As System.EventArgs)
        ' Flags a change only when a reference was actually cleared.
        If txtRiferimentoID.Text.Length = 0 Then Return
        txtRiferimentoID.Text = String.Empty
        txtRiferimento.Text = String.Empty
        bModifica = True
    End Sub

    Private Sub optPagamentoDescrizione_CheckedChanged(sender As Object, e As EventArgs)
        txtPagamentoDescrizione.Visible = optPagamentoDescrizionePersonalizzato.Checked
        txtPagamentoOpzioni.Visible = optPagamentoDescrizioneStandard.Checked
        bModifica = True
    End Sub


#End Region

    ''' <summary>
    ''' Dispatches on the button Tag, so every toolbar button needs a non-null Tag.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs)
        Select Case e.Button.Tag.ToString
            Case "NUOVO" : FunzioniToolbar("NUOVO")
            Case "SALVA" : FunzioniToolbar("SALVA")
            Case "ABBANDONA" : FunzioniToolbar("ABBANDONA")
            Case "ELIMINA" : FunzioniToolbar("ELIMINA")
            Case "PRIMO" : FunzioniToolbar("PRIMO")
            Case "PRECEDENTE" : FunzioniToolbar("PRECEDENTE")
            Case "SUCCESSIVO" : FunzioniToolbar("SUCCESSIVO")
            Case "ULTIMO" : FunzioniToolbar("ULTIMO")
            Case "TROVA" : FunzioniToolbar("TROVA")
            Case "VIDEO", "STAMPA"

                ' If the archive file is missing, it is saved first when bSalvataggioArchivio
                ' allows it. Otherwise printing is abandoned before the wait cursor is set.
                If Not FunzioniFiles.File.TestaEsistenza(GestioneClienti.FileArchivio) Then
                    If bSalvataggioArchivio Then GestioneClienti.SaveTable() Else Return
                End If

                Cursor = Cursors.WaitCursor

                ' The question defaults to No, and No cancels printing. Yes discards the edits by
                ' redisplaying the stored record, so the report never mixes in unsaved data.
                If bModifica Then
                    If MessageBox.Show(
                        ConfigurazioniSoftware.DescrizioniInLingua(112) + Environment.NewLine + ConfigurazioniSoftware.DescrizioniInLingua(113),
                        ConfigurazioniSoftware.DescrizioniInLingua(114),
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Question,
                        MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then

                        Cursor = Cursors.Default
                        Exit Sub
                    Else
                        If txtCodice.Text.Length > 0 Then
                            ' The record is reloaded by the navigation combo's SelectedValue, not
                            ' by txtCodice. DirectCast needs that value to be a boxed Integer.
                            AggiornaVisualizzazione(GestioneClienti.GetCliente_ByCodice(DirectCast(cmbClientiMuovi.SelectedValue, Integer)))
                        Else
                            ' A record that was never saved is replaced by an empty client with a
                            ' blank code.
                            AggiornaVisualizzazione(New Configurazioni.ClienteClass)
                            txtCodice.Text = String.Empty
                        End If
                        bModifica = False
                    End If

                End If

                Dim NewStampa As New Stampe With {.ConfigurazioniSoftware = ConfigurazioniSoftware, .GestioneClienti = GestioneClienti}

                ' Only the VIDEO tag sends the report to screen. STAMPA goes to the printer.
                If e.Button.Tag.ToString = "VIDEO" Then
                    NewStampa.OutputStampa = Reports.ReportConfig_New.valTipoDiStampa.Video
                Else
                    NewStampa.OutputStampa = Reports.ReportConfig_New.valTipoDiStampa.Stampante
                End If
                NewStampa.ShowDialog()
                NewStampa.Dispose()
                NewStampa = Nothing

                Cursor = Cursors.Default
            Case "HELP"
                ' The help topic title is chosen from the user language, with Italian as the only
                ' special case.
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Anagrafica Clienti")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Client File")
                End If

            Case "ALLEGATI" : FunzioniToolbar("ALLEGATI")

            Case "OPZIONI"
                Dim NewOpzioni As New Opzioni With {
                        .ConfigurazioniSoftware = ConfigurazioniSoftware,
                        .VisualizzaPagamenti = VisualizzaPagamenti
                    }
                NewOpzioni.ShowDialog()

                ' The payment situation is loaded only while the list is still empty. Reopening
                ' the options keeps an already-loaded list.
                If ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamenti AndAlso PagamentiList.Count = 0 Then

                    Cursor = Cursors.WaitCursor

                    GetSituazionePagamenti()

                    Cursor = Cursors.Default

                End If

                ' The payments button needs the option switched on and at least one loaded
                ' payment. An empty result keeps it hidden.
                If ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamenti AndAlso PagamentiList.Count > 0 Then
                    btnPagamentiGestione.Visible = True
                Else
                    btnPagamentiGestione.Visible = False
                End If

                ' The router button follows the antenna-system option each time the options dialog
                ' closes.
                tlbBtnRouter.Visible = ConfigurazioniSoftware.CurrentOptions.HasGestioneImpiantiAntenne

            Case "ROUTER" : FunzioniToolbar("ROUTER")
        End Select
    End Sub


End Class
