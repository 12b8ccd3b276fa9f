' Fills a client-editing form from a ClienteClass and opens the child dialogs for payments,
' payment templates, the invoice body and standard materials. AggiornaVisualizzazione rebuilds the
' in-memory tables behind the visits and billing-months grids, copies each client field into its
' control, loads per-client lists when the client code is positive, and binds the grids last.
' GetSituazionePagamenti groups recent payments by client into PagamentiList and a 0/1/2 state in
' PagamentiSituazioneList. The payment button icon and the list given to the payments dialog
' reflect payments only if that method has already filled both dictionaries. Each dialog's values
' are taken back, and bModifica set, only when its bSeleziona is true.
Imports Configurazioni
Imports FunzioniComuni

Partial Public Class Gestione
    Inherits MyForm

    'Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    'Public Property VisualizzaPagamenti As Boolean

#Region "Controlli"

#End Region

#Region "Utility"
#End Region

#Region "Methods"
    ''' <summary>
    ''' The code box is always disabled. A code of zero or less is treated as a new client: the code
    ''' text stays empty, the per-client lists are replaced by new empty ones and payment printing
    ''' is checked by default.
    ''' </summary>
    Private Sub AggiornaVisualizzazione(Cliente As ClienteClass)

        Me.txtCodice.Enabled = False
        If Cliente.Codice > 0 Then
            Dim Codice As Integer = Cliente.Codice
            Me.txtCodice.Text = Codice.ToString()
        Else
            Me.txtCodice.Text = String.Empty
        End If

        ' Both grids stay hidden while their tables are cleared and refilled, and are shown again
        ' only after rebinding at the end.
        Me.gridVisite.Visible = False
        Me.gridMesiFatturazione.Visible = False

        With Me.dtVisite
            .Rows.Clear()
            With .Columns
                ' Columns are added only when the table has none, so later calls keep the same
                ' schema and only replace the rows.
                If .Count = 0 Then
                    .Add("Giorno", GetType(System.String))
                    .Add("HasVisite", GetType(System.Boolean))
                End If
            End With

            Me.VisiteStandardList = GestioneClienti.LoadVisiteStandard(Cliente.Codice)
            With Me.gridVisite_colGiorno
                ' One row is added per value item of the day column. HasVisite becomes true when
                ' any standard visit's Giorno equals the number formed by the value's text from
                ' its second character onward, so CInt needs that remainder to be numeric.
                For Each VI As C1.Win.C1TrueDBGrid.ValueItem In .ValueItems.Values
                    Dim nRow As DataRow
                    nRow = Me.dtVisite.Rows.Add
                    nRow("Giorno") = VI.Value
                    nRow("HasVisite") = False
                    For Each visita As VisitaStandardClass In Me.VisiteStandardList
                        If visita.Giorno = CInt(VI.Value.Substring(1)) Then
                            nRow("HasVisite") = True
                            Exit For
                        End If
                    Next
                Next
            End With
        End With

        With Me.dtMesiFatturazione
            .Rows.Clear()
            With .Columns
                If .Count = 0 Then
                    .Add("IDMese1", GetType(System.Int32))
                    .Add("IDMese2", GetType(System.Int32))
                    .Add("Mese1", GetType(System.String))
                    .Add("Mese2", GetType(System.String))
                    .Add("Considera1", GetType(System.Boolean))
                    .Add("Considera2", GetType(System.Boolean))
                    .Add("Emetti1", GetType(System.Boolean))
                    .Add("Emetti2", GetType(System.Boolean))
                End If
            End With

            For I As Integer = 1 To 6
                Dim nRow As DataRow
                nRow = .Rows.Add
                nRow("IDMese1") = I
                nRow("IDMese2") = I + 6
                nRow("Mese1") = Me.ConfigurazioniSoftware.FindMonthName(I)
                nRow("Mese2") = Me.ConfigurazioniSoftware.FindMonthName(I + 6)
                nRow("Considera1") = False
                nRow("Considera2") = False
                nRow("Emetti1") = False
                nRow("Emetti2") = False
            Next
        End With

        Me.txtCodiceDestinatario.Text = String.Empty
        Me.txtPecAzienda.Text = String.Empty

        'associo i dati
        With Cliente
            Me.txtCodiceAlternativo.Text = .CodiceAlternativo
            Me.chkIsNotAttivo.Checked = Not .IsAttivo

            Select Case .ClienteTipo
                Case ClienteTipoClass.Azienda
                    optAnagraficaSoggettoAzienda.Checked = True
                    ' A company with a non-empty PEC uses the PEC option; otherwise it uses the
                    ' recipient code.
                    If .FatturaElettronicaPec.Length > 0 Then
                        optPecAzienda.Checked = True
                        Me.txtPecAzienda.Text = .FatturaElettronicaPec
                    Else
                        optCodiceDestinatario.Checked = True
                        Me.txtCodiceDestinatario.Text = .FatturaElettronicaCodice
                    End If
                    ' The handler is called directly because setting Checked to the value it
                    ' already has raises no CheckedChanged event, so the controls it drives would
                    ' otherwise not be updated.
                    optFatturaElettronicaCodice_CheckedChanged(Nothing, Nothing)
                Case ClienteTipoClass.PersonaFisica
                    Me.optAnagraficaSoggettoPersonaFisica.Checked = True
                Case ClienteTipoClass.PubblicaAmministrazione
                    optAnagraficaSoggettoPubblicaAmministrazione.Checked = True
                    ' A public administration always uses the recipient code, never a PEC.
                    optCodiceDestinatario.Checked = True
                    Me.txtCodiceDestinatario.Text = .FatturaElettronicaCodice
            End Select

            Me.txtRagioneSociale.Text = .RagioneSociale
            Me.txtCodiceFiscale.Text = .CodiceFiscale
            Me.txtPartitaIva.Text = .PartitaIVA
            Me.txtIndirizzo.Text = .Indirizzo
            Me.txtCap.Text = .CAP
            Me.txtCitta.Text = .Citta
            Me.txtProvincia.Text = .Provincia
            Me.txtTelefono.Text = .Telefono
            Me.txtFax.Text = .Fax
            Me.txtMail.Text = .Mail
            Me.txtMailFatture.Text = .MailFatture

            ' Only a positive AmministratoreID triggers a lookup, whose Descrizione fills the
            ' reference name.
            If .AmministratoreID > 0 Then
                Me.txtRiferimentoID.Text = .AmministratoreID.ToString
                Me.txtRiferimento.Text = GestioneAmministratori.GetAmministratore_ByParameter(.AmministratoreID, "", "", "", "", "").Descrizione
            Else
                Me.txtRiferimentoID.Text = String.Empty
                Me.txtRiferimento.Text = String.Empty
            End If

            ' Combo index 0 is the fixed monthly amount, 1 the per-visit amount and 2 the hourly
            ' amount. Only the matching amount box is filled; the other two are not cleared here.
            Select Case .TipoCalcolo
                Case TipoCalcolo.ImportoVisita
                    Me.cmbImportoConfigura.SelectedIndex = 1
                    txtImportoVisita.Text = .ImportoVisita.ToString
                Case TipoCalcolo.ImportoOrario
                    Me.cmbImportoConfigura.SelectedIndex = 2
                    txtImportoOrario.Text = .ImportoOrario.ToString
                Case Else
                    'default con importo fisso mensile
                    Me.cmbImportoConfigura.SelectedIndex = 0
                    txtImportoFisso.Text = .ImportoFissoMensile.ToString
            End Select

            ' A custom VAT rate above zero shows that rate; a custom rate of zero or less is
            ' treated as exempt and selects the exemption code and wording.
            If .HasIvaPersonalizzata Then
                If .AliquotaIVA > 0 Then
                    optIvaPersonalizzata.Checked = True
                    txtIvaAliquota.Text = .AliquotaIVA.ToString
                Else
                    optIvaEsente.Checked = True
                    Me.cmbIvaEsente.SelectedValue = .FatturaElettronicaIvaCodice
                    Me.txtIvaDicitura.Text = .IvaDicitura
                End If
            Else
                optIvaStandard.Checked = True
            End If

            Me.chkRitenuta.Checked = .HasRitenuta

            'mesi da emettere
            Dim MDE As String = .MesiFatturazione
            ' The string is read as consecutive two-digit month numbers, so an even length is
            ' expected. For example, "0107" gives N = 0 and 1, parsing 01 and 07: 01 matches
            ' IDMese1 of row 1 and sets Emetti1, and 07 matches IDMese2 of row 1 and sets Emetti2.
            ' A blank string marks every month.
            If MDE.Trim.Length > 0 Then
                ' Each month number sits in exactly one row, as IDMese1 or IDMese2, so Exit For
                ' ends the row scan once it is found.
                For N As Integer = 0 To CInt(MDE.Length / 2) - 1
                    For Each Riga As DataRow In Me.dtMesiFatturazione.Rows
                        If DirectCast(Riga("IDMese1"), Integer) = Integer.Parse(MDE.Substring(N * 2, 2)) Then
                            Riga("Emetti1") = True
                            Exit For
                        End If
                        If DirectCast(Riga("IDMese2"), Integer) = Integer.Parse(MDE.Substring(N * 2, 2)) Then
                            Riga("Emetti2") = True
                            Exit For
                        End If
                    Next
                Next
            Else
                For Each Riga As DataRow In Me.dtMesiFatturazione.Rows
                    Riga("Emetti1") = True
                    Riga("Emetti2") = True
                Next
            End If
            MDE = Nothing

            'mesi da considera
            Dim MDC As String = .MesiDaFatturare
            ' Same two-digit encoding as above, setting the Considera flags; a blank string marks
            ' all twelve months.
            If MDC.Trim.Length > 0 Then
                For N As Integer = 0 To CInt(MDC.Length / 2) - 1
                    For Each Riga As DataRow In Me.dtMesiFatturazione.Rows
                        If DirectCast(Riga("IDMese1"), Integer) = Integer.Parse(MDC.Substring(N * 2, 2)) Then
                            Riga("Considera1") = True
                            Exit For
                        End If
                        If DirectCast(Riga("IDMese2"), Integer) = Integer.Parse(MDC.Substring(N * 2, 2)) Then
                            Riga("Considera2") = True
                            Exit For
                        End If
                    Next
                Next
            Else
                For Each Riga As DataRow In Me.dtMesiFatturazione.Rows
                    Riga("Considera1") = True
                    Riga("Considera2") = True
                Next
            End If
            MDC = Nothing

            If .HasCorpoFatturaPersonalizzato Then
                Me.optCorpoFatturaPersonalizzato.Checked = True
                ' An empty stored body leaves the text box as it was. Otherwise each
                ' GlobalParametriCorpoFattura key found in the body is replaced by its Descrizione
                ' before display.
                If .CorpoFattura.Length > 0 Then
                    Dim CorpoFattura As String = .CorpoFattura
                    For Each ParametroCorpoFattura As GenericListClass In GlobalParametriCorpoFattura
                        CorpoFattura = CorpoFattura.Replace(ParametroCorpoFattura.Key, ParametroCorpoFattura.Descrizione)
                    Next
                    Me.txtCorpoFattura.Text = CorpoFattura
                End If
            Else
                Me.optCorpoFatturaStandard.Checked = True
            End If


            If .HasDicituraPagamentiPersonalizzata Then
                Me.optPagamentoDescrizionePersonalizzato.Checked = True
                Me.txtPagamentoDescrizione.Text = .PagamentoDescrizione
            Else
                Me.optPagamentoDescrizioneStandard.Checked = True
            End If

            Me.txtNote.Text = .Note

            ' The payment template and billing day combos are set only for a positive value or a
            ' non-blank day; otherwise they keep their current selection.
            If .PagamentoConfigurazione > 0 Then
                Me.cmbPagamentoConfigura.SelectedValue = .PagamentoConfigurazione
            End If

            If .GiornoFatturazione.Trim.Length > 0 Then
                Me.cmbGiornoFatturazione.SelectedValue = .GiornoFatturazione
            End If

            Me.AccontiList = .Acconti

            Me.chkHasDdtStampaImporti.Checked = .HasDdtStampaImporti
            Me.chkHasStampaPagamenti.Checked = .HasStampaPagamenti
            Me.chkHasProforma.Checked = .HasProforma

            Me.cmbArchivioRiferimento.Text = .ArchivioRiferimento

        End With

        If Cliente.Codice > 0 Then
            Me.MaterialiStandardList = GestioneClienti.LoadMaterialiStandard(Cliente.Codice, True)
            Me.AllegatiList = GestioneClienti.LoadAllegati(Cliente.Codice)

            ' The antenna lookup runs only with the option enabled. With it disabled, an existing
            ' client leaves AntennaImpianto at its earlier value.
            If Me.ConfigurazioniSoftware.CurrentOptions.HasGestioneImpiantiAntenne Then
                Me.AntennaImpianto = GestioneAntenneImpianti.GetAntennaImpianto_ByParameter(0, Cliente.Codice)
            End If

            If Me.VisualizzaPagamenti Then
                ' A state of 0, 1 or 2 picks the green, orange or red icon. A client with no
                ' loaded payments gets no image, and any other state leaves the image unchanged.
                If Me.PagamentiSituazioneList.ContainsKey(Cliente.Codice) Then
                    Select Case Me.PagamentiSituazioneList(Cliente.Codice)
                        Case 0
                            Me.btnPagamentiGestione.Image = Me.ConfigurazioniSoftware.imlStandard.Images.Item("PAGAMENTIGREEN")
                        Case 1
                            Me.btnPagamentiGestione.Image = Me.ConfigurazioniSoftware.imlStandard.Images.Item("PAGAMENTIORANGE")
                        Case 2
                            Me.btnPagamentiGestione.Image = Me.ConfigurazioniSoftware.imlStandard.Images.Item("PAGAMENTIRED")
                    End Select
                Else
                    Me.btnPagamentiGestione.Image = Nothing
                End If
            End If
        Else
            Me.MaterialiStandardList = New List(Of MaterialeStandardClass)
            Me.AllegatiList = New List(Of AllegatoClienteClass)
            Me.AccontiList = New List(Of AccontoClienteClass)
            Me.AntennaImpianto = New AntennaImpiantoClass
            Me.chkHasStampaPagamenti.Checked = True
        End If

        ' Binding happens only after both tables are fully filled.
        Me.gridVisite.SetDataBinding(Me.dtVisite, String.Empty, True)
        Me.gridMesiFatturazione.SetDataBinding(Me.dtMesiFatturazione, String.Empty, True)

        Me.gridVisite.Visible = True
        Me.gridMesiFatturazione.Visible = True

    End Sub

    ''' <summary>
    ''' Opens the template editor, which shares this form's configuration and
    ''' GestionePagamentiConfigura instance, and then reloads the combo from it.
    ''' </summary>
    Private Sub btnPagamentoConfigura_Click(sender As Object, e As EventArgs)
        Dim GesPagamenti As New Pagamenti.Configura
        GesPagamenti.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        GesPagamenti.GestionePagamentiConfigura = GestionePagamentiConfigura
        GesPagamenti.ShowDialog()
        ' Rebound so that the templates saved in Configura can be chosen at once.
        Dim PagamentoScelto As Object = cmbPagamentoConfigura.SelectedValue
        cmbPagamentoConfigura.DataSource = GestionePagamentiConfigura.Load(True)
        If PagamentoScelto IsNot Nothing Then cmbPagamentoConfigura.SelectedValue = PagamentoScelto
    End Sub

    ''' <summary>
    ''' Expects txtCodice to hold the client code as an integer. The grouped payments are passed
    ''' only when GetSituazionePagamenti has loaded some for this client. The advances are taken
    ''' back only on confirmation.
    ''' </summary>
    Private Sub btnPagamentiGestione_Click(sender As Object, e As EventArgs)
        Dim GestionePagamenti As New GestionePagamenti
        GestionePagamenti.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        If Me.PagamentiList.ContainsKey(Integer.Parse(Me.txtCodice.Text)) Then
            GestionePagamenti.PagamentiList = Me.PagamentiList.Item(Integer.Parse(Me.txtCodice.Text))
        End If
        GestionePagamenti.AccontiList = Me.AccontiList
        GestionePagamenti.lblCliente.Text = Me.txtRagioneSociale.Text
        GestionePagamenti.ShowDialog()
        If GestionePagamenti.bSeleziona Then
            Me.AccontiList = GestionePagamenti.AccontiList
            Me.bModifica = True
        End If
        GestionePagamenti = Nothing
    End Sub

    ''' <summary>
    ''' Edits the invoice body in a larger dialog, copies the text back only on confirmation, and
    ''' disposes the dialog afterwards.
    ''' </summary>
    Private Sub btnCorpoIngrandisci_Click(sender As Object, e As EventArgs)
        Dim CorpoDettaglio As New CorpoFattura_Advanced
        With CorpoDettaglio
            .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
            .txtTestoFattura.Text = Me.txtCorpoFattura.Text
            .ShowDialog()
            If .bSeleziona Then
                Me.txtCorpoFattura.Text = .txtTestoFattura.Text
                Me.bModifica = True
            End If
            .Dispose()
        End With
        CorpoDettaglio = Nothing
    End Sub

    ''' <summary>
    ''' Passes the client's code, name and standard materials to the dialog. The edited list
    ''' replaces the current one only when the user confirms.
    ''' </summary>
    Private Sub btnInterventiStandard_Click(sender As Object, e As EventArgs)
        Dim objMaterialiStandard As New MaterialiStandard
        objMaterialiStandard.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        objMaterialiStandard.txtCodice.Text = Me.txtCodice.Text
        objMaterialiStandard.txtRagioneSociale.Text = Me.txtRagioneSociale.Text
        objMaterialiStandard.MaterialiList = Me.MaterialiStandardList
        objMaterialiStandard.ShowDialog()
        If objMaterialiStandard.bSeleziona Then
            Me.MaterialiStandardList = objMaterialiStandard.MaterialiList
            Me.bModifica = True
        End If
        objMaterialiStandard.Dispose()
        objMaterialiStandard = Nothing
    End Sub

    ''' <summary>
    ''' Does nothing unless payments are shown and at least one year is defined. Both dictionaries
    ''' are appended to and never cleared here, so each call adds the loaded payments again.
    ''' </summary>
    Private Sub GetSituazionePagamenti()
        Dim AnniDefiniti As List(Of Integer)
        AnniDefiniti = Me.ConfigurazioniSoftware.GetAnniDefiniti

        If Me.VisualizzaPagamenti AndAlso AnniDefiniti.Count > 0 Then

            ' With 3 months configured and today in May, AData falls in February of the same year;
            ' with today in January, it falls in October of the previous year.
            Dim AData As DateTime = DateAdd(DateInterval.Month, -Me.ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamentiPerMesi, Now)
            ' The call gets the month and year of AData as its first pair, and the current
            ' month and year as its second, so loading covers the configured number of months.
            Dim PagTmp As List(Of PagamentoClass) = Me.GestionePagamenti.Load(AData.Month, AData.Year, Now.Month, Now.Year, True, 0)
            For Each Pagamento As PagamentoClass In PagTmp
                ' A client's first payment creates both its list and a starting state of 0.
                If Not Me.PagamentiList.ContainsKey(Pagamento.ClienteID) Then
                    Me.PagamentiList.Add(Pagamento.ClienteID, New List(Of PagamentoClass))
                    Me.PagamentiSituazioneList.Add(Pagamento.ClienteID, 0)
                End If
                Me.PagamentiList.Item(Pagamento.ClienteID).Add(Pagamento)
                ' Paid items never change the state, and once a client reaches 2 the state is not
                ' re-evaluated for the rest of the loop.
                If Not Pagamento.Pagato Then
                    If Me.PagamentiSituazioneList.Item(Pagamento.ClienteID) <> 2 Then
                        ' With GiorniInsoluti 30 and ClientiPagamentiOrange 10: an item due 40
                        ' days ago sets 2, one due 20 days ago sets 1, and one due 5 days ago or
                        ' not yet due leaves the state as it is. Nothing here lowers a state, so 1
                        ' never returns to 0.
                        If DateDiff(DateInterval.Day, Pagamento.DataScadenza, Now.Date) >= Me.ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_GiorniInsoluti Then
                            Me.PagamentiSituazioneList.Item(Pagamento.ClienteID) = 2
                        ElseIf DateDiff(DateInterval.Day, Pagamento.DataScadenza, Now.Date) >= Me.ConfigurazioniSoftware.CurrentOptions.ClientiPagamentiOrange Then
                            Me.PagamentiSituazioneList.Item(Pagamento.ClienteID) = 1
                        End If
                    End If
                End If
            Next

        End If

    End Sub
#End Region

End Class
