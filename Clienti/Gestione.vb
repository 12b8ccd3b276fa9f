' Builds the whole client maintenance form in code when it loads. Event handlers are wired first.
' The shared ConfigurazioniSoftware object is then handed to the client, administrator,
' GestioneAntenneImpianti, GlobalGestione and payment helpers, and the client and administrator
' tables are loaded. Next come the toolbar, the identification rows and three tabs (Anagrafica,
' Fatturazione, Descrizioni), all placed on a 1-based row/column grid; most input controls carry a
' DataField naming the record column they edit, and their texts come from DescrizioniInLingua by
' numeric index. After ConfiguraOggetti, the load either posts a client search, opens the client
' given by CodiceClienteSelezionato, or starts a new record through FunzioniToolbar("NUOVO").
' bModifica and HasLoad are set last, after every load-time step, including the CheckedChanged
' handlers fired by default option selections.
Partial Public Class Gestione
    Inherits Configurazioni.MyForm

    ''' <summary>
    ''' Runs once when the form loads and creates every control in code, so the layout and data
    ''' binding depend on the order of the steps below. Controls are placed with PosizioneRiga and
    ''' PosizioneColonna, counted from 1 inside their parent panel. Most controls take their column
    ''' from their left neighbour plus one, so inserting a control into a row means updating the
    ''' references of the controls to its right.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Handlers are attached with AddHandler before any control is configured. Each option
        ' group routes to one shared method: the three subject-type options, the two
        ' electronic-invoice options, the two payment-description options, the two invoice-body
        ' options and the three VAT options. Any default selection made further down therefore
        ' already runs its group's handler during load.
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick 'Gestione clic del menu a barra degli strumenti
        AddHandler optAnagraficaSoggettoAzienda.CheckedChanged, AddressOf optAnagraficaSoggetto_CheckedChanged
        AddHandler optAnagraficaSoggettoPersonaFisica.CheckedChanged, AddressOf optAnagraficaSoggetto_CheckedChanged
        AddHandler optAnagraficaSoggettoPubblicaAmministrazione.CheckedChanged, AddressOf optAnagraficaSoggetto_CheckedChanged
        AddHandler optCodiceDestinatario.CheckedChanged, AddressOf optFatturaElettronicaCodice_CheckedChanged
        AddHandler optPecAzienda.CheckedChanged, AddressOf optFatturaElettronicaCodice_CheckedChanged
        AddHandler btnInterventiStandard.Click, AddressOf btnInterventiStandard_Click
        AddHandler btnPagamentoConfigura.Click, AddressOf btnPagamentoConfigura_Click
        AddHandler btnPagamentiGestione.Click, AddressOf btnPagamentiGestione_Click
        AddHandler optPagamentoDescrizioneStandard.CheckedChanged, AddressOf optPagamentoDescrizione_CheckedChanged
        AddHandler optPagamentoDescrizionePersonalizzato.CheckedChanged, AddressOf optPagamentoDescrizione_CheckedChanged
        AddHandler btnCampiSpeciali.Click, AddressOf btnCampiSpeciali_Click
        AddHandler optCorpoFatturaStandard.CheckedChanged, AddressOf optCorpoFattura_CheckedChanged
        AddHandler optCorpoFatturaPersonalizzato.CheckedChanged, AddressOf optCorpoFattura_CheckedChanged
        AddHandler btnCorpoIngrandisci.Click, AddressOf btnCorpoIngrandisci_Click
        ' Both grids get ButtonClick handlers; gridVisite also supplies cell tips and goes through
        ' BeforeColUpdate, which runs before an edited cell value is stored.
        AddHandler gridMesiFatturazione.ButtonClick, AddressOf gridMesiFatturazione_ButtonClick
        AddHandler gridVisite.FetchCellTips, AddressOf gridVisite_FetchCellTips
        AddHandler gridVisite.BeforeColUpdate, AddressOf gridVisite_BeforeColUpdate
        AddHandler gridVisite.ButtonClick, AddressOf gridVisite_ButtonClick
        AddHandler btnRiferimento.Click, AddressOf btnRiferimento_Click
        AddHandler btnRiferimentoElimina.Click, AddressOf btnRiferimentoElimina_Click
        AddHandler optIvaStandard.CheckedChanged, AddressOf optIva_CheckedChanged
        AddHandler optIvaPersonalizzata.CheckedChanged, AddressOf optIva_CheckedChanged
        AddHandler optIvaEsente.CheckedChanged, AddressOf optIva_CheckedChanged
        ' These four check boxes share chkHasChanged; chkHasDdtStampaImporti, created later with
        ' its own DataField, gets no CheckedChanged handler in this method.
        AddHandler chkHasProforma.CheckedChanged, AddressOf chkHasChanged
        AddHandler chkHasStampaPagamenti.CheckedChanged, AddressOf chkHasChanged
        AddHandler chkIsNotAttivo.CheckedChanged, AddressOf chkHasChanged
        AddHandler chkRitenuta.CheckedChanged, AddressOf chkHasChanged
        ' Attached before the combo receives its three items; Items.Add does not change
        ' SelectedIndex, so building the list does not fire this handler.
        AddHandler cmbImportoConfigura.SelectedIndexChanged, AddressOf cmbImportoConfigura_SelectedIndexChanged
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while it is built; it is made visible at the end only on the
        ' direct-open and new-record path, while the search path leaves Visible False when this
        ' method returns.
        Me.Visible = False

        With ConfigurazioniSoftware
            ' Applies the standard setup for this form through the shared configuration before any
            ' control below is created.
            .DefinizioneObjStd(Me, "")
            ' The caption is description 28 followed, in parentheses, by the translated version
            ' label and the application version, giving '<title> (<version label> <version>)'.
            Me.Text = .DescrizioniInLingua(28) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        ' The same configuration instance is given to every helper before any of them loads data,
        ' so the LoadTable calls and every later Load or Get call in this method run with it
        ' already assigned.
        GestioneClienti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneAntenneImpianti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GlobalGestione.ConfigurazioniSoftware = ConfigurazioniSoftware

        Me.GestionePagamenti.ConfigurazioniSoftware = ConfigurazioniSoftware
        ' Both tables are loaded before any control exists; GestioneClienti.dtArchivio is tested
        ' for rows near the end to decide whether the search is started.
        GestioneClienti.LoadTable()
        GestioneAmministratori.LoadTable()

        ' Runs only when ClientiVisualizzaSituazionePagamenti is set; the same option, together
        ' with VisualizzaPagamenti, later decides whether btnPagamentiGestione is shown.
        If ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamenti Then GetSituazionePagamenti()

        'Definizione del gruppo Toolbar Standard
        With tlbStandard
            ' Buttons appear in the order they are added, not in the order their With blocks below
            ' set them up: help, new, save, abandon, delete, a separator, then first, previous,
            ' next, last, find, video, print, attachments, options and router.
            .Buttons.Add(tlbBtnHelp)
            .Buttons.Add(tlbBtnNuovo)
            .Buttons.Add(tlbBtnSalva)
            .Buttons.Add(tlbBtnAbbandona)
            .Buttons.Add(tlbBtnElimina)
            .Buttons.Add(tlbSep1)
            .Buttons.Add(tlbBtnPrimo)
            .Buttons.Add(tlbBtnPrecedente)
            .Buttons.Add(tlbBtnSuccessivo)
            .Buttons.Add(tlbBtnUltimo)
            .Buttons.Add(tlbBtnTrova)
            .Buttons.Add(tlbBtnVideo)
            .Buttons.Add(tlbBtnStampa)
            .Buttons.Add(tlbBtnAllegati)
            .Buttons.Add(tlbBtnOpzioni)
            .Buttons.Add(tlbBtnRouter)

            ' Every ImageKey set below must exist in imlStandard; the same list also supplies the
            ' TROVA, CANCELLA and APRI images for the small buttons further down.
            .ImageList = ConfigurazioniSoftware.imlStandard

            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                ' Each Tag is the command word identifying the button; the same word is what this
                ' method passes to FunzioniToolbar, as with NUOVO at the end of the load.
                .Tag = "HELP"
            End With
            With tlbBtnNuovo
                .ImageKey = "NUOVO"
                .IndiceDescrizione = 41
                .Tag = "NUOVO"
            End With
            With tlbBtnSalva
                .ImageKey = "SALVA"
                .IndiceDescrizione = 42
                .Tag = "SALVA"
            End With
            With tlbBtnAbbandona
                .ImageKey = "ABBANDONA"
                .IndiceDescrizione = 43
                .Tag = "ABBANDONA"
            End With
            With tlbBtnElimina
                .ImageKey = "ELIMINA"
                .IndiceDescrizione = 44
                .Tag = "ELIMINA"
            End With
            ' The separator gets only its style, with no image, text or tag; it sits between the
            ' record commands and the navigation buttons because of its place in the Add sequence.
            tlbSep1.Style = ToolBarButtonStyle.Separator
            With tlbBtnTrova
                .ImageKey = "TROVA"
                .IndiceDescrizione = 45
                .Tag = "TROVA"
            End With
            With tlbBtnVideo
                .ImageKey = "VIDEO"
                .IndiceDescrizione = 93
                .Tag = "VIDEO"
            End With
            With tlbBtnStampa
                .ImageKey = "STAMPA"
                .IndiceDescrizione = 46
                .Tag = "STAMPA"
            End With
            With tlbBtnPrimo
                .ImageKey = "PRIMO"
                .IndiceDescrizione = 774
                .Tag = "PRIMO"
            End With
            With tlbBtnPrecedente
                .ImageKey = "PRECEDENTE"
                .IndiceDescrizione = 775
                .Tag = "PRECEDENTE"
            End With
            With tlbBtnSuccessivo
                .ImageKey = "SUCCESSIVO"
                .IndiceDescrizione = 776
                .Tag = "SUCCESSIVO"
            End With
            With tlbBtnUltimo
                .ImageKey = "ULTIMO"
                .IndiceDescrizione = 777
                .Tag = "ULTIMO"
            End With
            With tlbBtnAllegati
                .ImageKey = "ATTACH"
                .IndiceDescrizione = 1008
                ' The Tag ALLEGATI differs from the ImageKey ATTACH here, so anything matching on
                ' Tag must use ALLEGATI.
                .Tag = "ALLEGATI"
            End With
            With tlbBtnOpzioni
                .ImageKey = "OPZIONI"
                .IndiceDescrizione = 54
                .Tag = "OPZIONI"
            End With
            ' Unlike the other buttons, the router button gets no IndiceDescrizione; it is added
            ' either way but visible only when HasGestioneImpiantiAntenne is enabled.
            With tlbBtnRouter
                .ImageKey = "ROUTER"
                .Tag = "ROUTER"
                .Visible = ConfigurazioniSoftware.CurrentOptions.HasGestioneImpiantiAntenne
            End With
        End With
        ' The toolbar is added to the form only after its buttons, image list and properties are
        ' complete.
        Me.Controls.Add(tlbStandard)

        '---------------------------------------------------------------
        'Campi identificativi
        '---------------------------------------------------------------
        With panelAnagraficaRow0
            ' Row 1 of the form; panelAnagraficaSoggettoTipo takes the same row number, so the
            ' identification fields and the subject-type choice sit side by side.
            .PosizioneRiga = 1

        End With
        Me.Controls.Add(panelAnagraficaRow0)

        'Codice fisso identificativo
        With lblCodice
            .IndiceDescrizione = 29
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelAnagraficaRow0.Controls.Add(lblCodice)

        ' Codice is bound but disabled, so the user cannot edit it. Its width is 3% of the screen:
        ' on a 1920-pixel screen 1920 × 0.03 = 57.6, which the conversion to the integer Width
        ' rounds to 58.
        With txtCodice
            .PosizioneRiga = lblCodice.PosizioneRiga
            .PosizioneColonna = lblCodice.PosizioneColonna + 1
            .DataField = "Codice"
            .Definisci_Limiti(9999999, 0, 0)
            .Width = My.Computer.Screen.Bounds.Width * 0.03
            .Enabled = False
        End With
        panelAnagraficaRow0.Controls.Add(txtCodice)

        'Codice alternativo
        With lblCodiceAlternativo
            .IndiceDescrizione = 1335
            .PosizioneRiga = lblCodice.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna + 1
        End With
        panelAnagraficaRow0.Controls.Add(lblCodiceAlternativo)

        With txtCodiceAlternativo
            .PosizioneRiga = lblCodiceAlternativo.PosizioneRiga
            .PosizioneColonna = lblCodiceAlternativo.PosizioneColonna + 1
            .DataField = "CodiceAlternativo"
            ' At most 15 characters, turned to upper case as typed.
            .MaxLength = 15
            .CharacterCasing = CharacterCasing.Upper
        End With
        panelAnagraficaRow0.Controls.Add(txtCodiceAlternativo)

        '-----------------------------------------
        With lblIsNotAttivo
            .IndiceDescrizione = 1030
            .PosizioneRiga = lblCodice.PosizioneRiga
            .PosizioneColonna = txtCodiceAlternativo.PosizioneColonna + 1
            .BackgroundStyle.TextColor = Color.Red
        End With
        panelAnagraficaRow0.Controls.Add(lblIsNotAttivo)

        ' Bound to IsNotAttivo, with a red label next to it; changes also go to chkHasChanged.
        With chkIsNotAttivo
            .PosizioneRiga = lblIsNotAttivo.PosizioneRiga
            .PosizioneColonna = lblIsNotAttivo.PosizioneColonna + 1
            .DataField = "IsNotAttivo"
        End With
        panelAnagraficaRow0.Controls.Add(chkIsNotAttivo)

        With panelAnagraficaSoggettoTipo
            ' Copies panelAnagraficaRow0's row number so both panels share row 1; its caption is
            ' description 1433.
            .PosizioneRiga = panelAnagraficaRow0.PosizioneRiga
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(1433)
        End With
        Me.Controls.Add(panelAnagraficaSoggettoTipo)

        ' The three subject-type options sit in one panel, so checking one unchecks the others.
        With optAnagraficaSoggettoAzienda
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 1434
        End With
        panelAnagraficaSoggettoTipo.Controls.Add(optAnagraficaSoggettoAzienda)

        With optAnagraficaSoggettoPersonaFisica
            .PosizioneRiga = optAnagraficaSoggettoAzienda.PosizioneRiga
            .PosizioneColonna = optAnagraficaSoggettoAzienda.PosizioneColonna + 1
            .IndiceDescrizione = 1435
            ' PersonaFisica is the default. Its handler was attached at the start, so this
            ' assignment already runs optAnagraficaSoggetto_CheckedChanged while the rest of the
            ' form is unbuilt and before this method sets HasLoad.
            .Checked = True
        End With
        panelAnagraficaSoggettoTipo.Controls.Add(optAnagraficaSoggettoPersonaFisica)

        With optAnagraficaSoggettoPubblicaAmministrazione
            .PosizioneRiga = optAnagraficaSoggettoAzienda.PosizioneRiga
            .PosizioneColonna = optAnagraficaSoggettoPersonaFisica.PosizioneColonna + 1
            .IndiceDescrizione = 1436
        End With
        panelAnagraficaSoggettoTipo.Controls.Add(optAnagraficaSoggettoPubblicaAmministrazione)

        'Ragione sociale
        With panelAnagraficaRow1
            ' Row 2 of the form, directly under the identification row; every borderless row panel
            ' in this method gets the same NOBORDER-SPACEMIN Tag.
            .PosizioneRiga = panelAnagraficaRow0.PosizioneRiga + 1
            .Style.Border = DevComponents.DotNetBar.eStyleBorderType.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        Me.Controls.Add(panelAnagraficaRow1)

        'Codice AZIENDA
        With lblRagioneSociale
            .IndiceDescrizione = 1037
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelAnagraficaRow1.Controls.Add(lblRagioneSociale)

        With txtRagioneSociale
            .PosizioneRiga = lblRagioneSociale.PosizioneRiga
            .PosizioneColonna = lblRagioneSociale.PosizioneColonna + 1
            .DataField = "RagioneSociale"
            .Definisci_MaxLenght(100)
            ' Widths are fractions of the whole screen, not of the form: 25% here, 12% for the tax
            ' code and VAT number.
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        panelAnagraficaRow1.Controls.Add(txtRagioneSociale)

        'Codice Fiscale
        With lblCodiceFiscale
            .IndiceDescrizione = 123
            .PosizioneRiga = lblRagioneSociale.PosizioneRiga
            .PosizioneColonna = txtRagioneSociale.PosizioneColonna + 1
        End With
        panelAnagraficaRow1.Controls.Add(lblCodiceFiscale)

        With txtCodiceFiscale
            .PosizioneRiga = lblCodiceFiscale.PosizioneRiga
            .PosizioneColonna = lblCodiceFiscale.PosizioneColonna + 1
            .DataField = "CodiceFiscale"
            .Definisci_MaxLenght(20)
            .Width = My.Computer.Screen.Bounds.Width * 0.12
            ' The tax code is upper-cased on input; the VAT number below is not.
            .CharacterCasing = CharacterCasing.Upper
        End With
        panelAnagraficaRow1.Controls.Add(txtCodiceFiscale)

        'Partita Iva
        With lblPartitaIva
            .IndiceDescrizione = 31
            .PosizioneRiga = lblCodiceFiscale.PosizioneRiga
            .PosizioneColonna = txtCodiceFiscale.PosizioneColonna + 1
        End With
        panelAnagraficaRow1.Controls.Add(lblPartitaIva)

        With txtPartitaIva
            .PosizioneRiga = lblPartitaIva.PosizioneRiga
            .PosizioneColonna = lblPartitaIva.PosizioneColonna + 1
            .DataField = "PartitaIVA"
            .Definisci_MaxLenght(20)
            .Width = My.Computer.Screen.Bounds.Width * 0.12
        End With
        panelAnagraficaRow1.Controls.Add(txtPartitaIva)

        'TppItemAnagrafica
        tabScheda.PosizioneRiga = panelAnagraficaRow1.PosizioneRiga + 1
        TabItemAnagrafica = tabScheda.AddTab(ConfigurazioniSoftware.DescrizioniInLingua(1431))
        TabItemFatturazione = tabScheda.AddTab(ConfigurazioniSoftware.DescrizioniInLingua(1432))
        TabItemDescrizioni = tabScheda.AddTab(ConfigurazioniSoftware.DescrizioniInLingua(1447))
        Me.Controls.Add(tabScheda)

        '-- Indirizzo -- Telefono -- Fax
        With panelAnagraficaRow2
            .PosizioneRiga = 1
            .Style.Border = DevComponents.DotNetBar.eStyleBorderType.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        ' This panel goes into TabItemAnagrafica rather than onto the form, so its row 1 is the
        ' first row of the tab: address, postal code, city and province.
        TabItemAnagrafica.Controls.Add(panelAnagraficaRow2)

        'Indirizzo
        With lblIndirizzo
            .IndiceDescrizione = 32
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelAnagraficaRow2.Controls.Add(lblIndirizzo)

        With txtIndirizzo
            .PosizioneRiga = lblIndirizzo.PosizioneRiga
            .PosizioneColonna = lblIndirizzo.PosizioneColonna + 1
            .DataField = "Indirizzo"
            .Definisci_MaxLenght(100)
            .Width = My.Computer.Screen.Bounds.Width * 0.2
        End With
        panelAnagraficaRow2.Controls.Add(txtIndirizzo)

        'Cap
        With lblCap
            .IndiceDescrizione = 33
            .PosizioneRiga = lblIndirizzo.PosizioneRiga
            .PosizioneColonna = txtIndirizzo.PosizioneColonna + 1
        End With
        panelAnagraficaRow2.Controls.Add(lblCap)

        With txtCap
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = lblCap.PosizioneColonna + 1
            .DataField = "Cap"
            .Definisci_MaxLenght(10)
            .Width = My.Computer.Screen.Bounds.Width * 0.08
        End With
        panelAnagraficaRow2.Controls.Add(txtCap)

        'Citta
        With lblCitta
            .IndiceDescrizione = 34
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = txtCap.PosizioneColonna + 1
        End With
        panelAnagraficaRow2.Controls.Add(lblCitta)

        With txtCitta
            .PosizioneRiga = lblCitta.PosizioneRiga
            .PosizioneColonna = lblCitta.PosizioneColonna + 1
            .DataField = "Citta"
            .Definisci_MaxLenght(55)
            .Width = My.Computer.Screen.Bounds.Width * 0.2
        End With
        panelAnagraficaRow2.Controls.Add(txtCitta)

        'Provincia
        With lblProvincia
            .IndiceDescrizione = 35
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = txtCitta.PosizioneColonna + 1
        End With
        panelAnagraficaRow2.Controls.Add(lblProvincia)

        With txtProvincia
            ' Uses lblCap's row, which is this line's row anyway, since every control in the panel
            ' chains back to lblIndirizzo.
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = lblProvincia.PosizioneColonna + 1
            .DataField = "Provincia"
            .Definisci_MaxLenght(5)
            .Width = My.Computer.Screen.Bounds.Width * 0.08
            .CharacterCasing = CharacterCasing.Upper
        End With
        panelAnagraficaRow2.Controls.Add(txtProvincia)

        '------------------
        'Telefono e fax
        '-----------------
        With panelAnagraficaRow3
            ' Row 2 of the tab; phone and fax fill its first inner row and the two mail fields its
            ' second.
            .PosizioneRiga = panelAnagraficaRow2.PosizioneRiga + 1
            .Style.Border = DevComponents.DotNetBar.eStyleBorderType.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        TabItemAnagrafica.Controls.Add(panelAnagraficaRow3)

        'Telefono
        With lblTelefono
            .IndiceDescrizione = 36
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelAnagraficaRow3.Controls.Add(lblTelefono)

        With txtTelefono
            .PosizioneRiga = lblTelefono.PosizioneRiga
            .PosizioneColonna = lblTelefono.PosizioneColonna + 1
            .DataField = "Telefono"
            .Definisci_MaxLenght(100)
            .Width = My.Computer.Screen.Bounds.Width * 0.3
        End With
        panelAnagraficaRow3.Controls.Add(txtTelefono)

        'Fax
        With lblFax
            .IndiceDescrizione = 38
            .PosizioneRiga = lblTelefono.PosizioneRiga
            .PosizioneColonna = txtTelefono.PosizioneColonna + 1
        End With
        panelAnagraficaRow3.Controls.Add(lblFax)

        With txtFax
            .PosizioneRiga = lblFax.PosizioneRiga
            .PosizioneColonna = lblFax.PosizioneColonna + 1
            .DataField = "Fax"
            .Definisci_MaxLenght(100)
            ' Fax, Mail and MailFatture copy txtTelefono's width (30% of the screen), so the two
            ' columns of this panel line up.
            .Width = txtTelefono.Width
        End With
        panelAnagraficaRow3.Controls.Add(txtFax)

        'Mail
        With lblMail
            .IndiceDescrizione = 39
            ' One row below the phone line and back at column 1, so Mail sits under Telefono and
            ' MailFatture under Fax.
            .PosizioneRiga = lblFax.PosizioneRiga + 1
            .PosizioneColonna = 1
        End With
        panelAnagraficaRow3.Controls.Add(lblMail)

        With txtMail
            .PosizioneRiga = lblMail.PosizioneRiga
            .PosizioneColonna = lblMail.PosizioneColonna + 1
            .DataField = "Mail"
            .Definisci_MaxLenght(100)
            .Width = txtTelefono.Width
        End With
        panelAnagraficaRow3.Controls.Add(txtMail)

        With lblMailFatture
            .IndiceDescrizione = 998
            .PosizioneRiga = lblMail.PosizioneRiga
            .PosizioneColonna = txtMail.PosizioneColonna + 1
        End With
        panelAnagraficaRow3.Controls.Add(lblMailFatture)

        With txtMailFatture
            .PosizioneRiga = lblMailFatture.PosizioneRiga
            .PosizioneColonna = lblMailFatture.PosizioneColonna + 1
            .DataField = "MailFatture"
            .Definisci_MaxLenght(100)
            .Width = txtTelefono.Width
        End With
        panelAnagraficaRow3.Controls.Add(txtMailFatture)

        With panelAnagraficaRow4
            ' Row 3 of the tab holds the Riferimento display with its hidden key field and two
            ' buttons.
            .PosizioneRiga = panelAnagraficaRow3.PosizioneRiga + 1
            .Style.Border = DevComponents.DotNetBar.eStyleBorderType.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        TabItemAnagrafica.Controls.Add(panelAnagraficaRow4)

        'Riferimento
        With lblRiferimento
            .IndiceDescrizione = 37
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelAnagraficaRow4.Controls.Add(lblRiferimento)

        'Codice Amministratore
        With txtRiferimentoID
            ' Hidden field bound to AmministratoreID. txtRiferimento has no DataField, so the
            ' bound value lives only in this hidden box, while txtRiferimento just shows text.
            .DataField = "AmministratoreID"
            .Visible = False
        End With
        panelAnagraficaRow4.Controls.Add(txtRiferimentoID)

        '
        'txtRiferimento
        '
        With txtRiferimento
            .PosizioneRiga = lblRiferimento.PosizioneRiga
            .PosizioneColonna = lblRiferimento.PosizioneColonna + 1
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
            .AutoSize = False
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
            .Width = My.Computer.Screen.Bounds.Width * 0.6
        End With
        panelAnagraficaRow4.Controls.Add(txtRiferimento)

        'Button Cerca Riferimento
        With btnRiferimento
            .PosizioneRiga = txtRiferimento.PosizioneRiga
            .PosizioneColonna = txtRiferimento.PosizioneColonna + 1
            ' Icon buttons are 30 units scaled by the screen factors; with a factor of 1.25 the
            ' side is 37.5, stored as 38 in the integer size.
            .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Image = ConfigurazioniSoftware.imlStandard.Images("TROVA")
        End With
        panelAnagraficaRow4.Controls.Add(btnRiferimento)

        'Button cancella riferimento
        With btnRiferimentoElimina
            ' Both buttons act only through btnRiferimento_Click and btnRiferimentoElimina_Click,
            ' wired at the start of the load.
            .PosizioneRiga = txtRiferimento.PosizioneRiga
            .PosizioneColonna = btnRiferimento.PosizioneColonna + 1
            .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Image = ConfigurazioniSoftware.imlStandard.Images("CANCELLA")
        End With
        panelAnagraficaRow4.Controls.Add(btnRiferimentoElimina)

        'Note
        With lblNote
            .IndiceDescrizione = 40
            ' The notes label and box go directly into the tab, on the row after
            ' panelAnagraficaRow4, not inside a row panel.
            .PosizioneRiga = panelAnagraficaRow4.PosizioneRiga + 1
            .PosizioneColonna = 1
        End With
        TabItemAnagrafica.Controls.Add(lblNote)

        With txtNote
            .PosizioneRiga = lblNote.PosizioneRiga
            .PosizioneColonna = lblNote.PosizioneColonna + 1
            .DataField = "Note"
            .Multiline = True
            .Definisci_MaxLenght(5000)
            .Width = My.Computer.Screen.Bounds.Width * 0.75
            ' Height is derived from the box's own height after Multiline is set, so a 20-pixel
            ' box becomes 100 pixels.
            .Height = txtNote.Height * 5
        End With
        TabItemAnagrafica.Controls.Add(txtNote)

        '-------------------------------------------------------------------------------------------------------
        'TabItemFatturazione
        '-------------------------------------------------------------------------------------------------------
        With panelFatturazioneRow1
            ' First invoicing row, holding the Ritenuta and HasProforma check boxes; panelIva uses
            ' the same row number, so the VAT options sit beside them.
            .PosizioneRiga = 1
            .Style.Border = DevComponents.DotNetBar.eStyleBorderType.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        TabItemFatturazione.Controls.Add(panelFatturazioneRow1)

        'Ritenuta di acconto
        With lblRitenuta
            ' The label includes the configured Ritenuta percentage: with Ritenuta 20 it reads
            ' '<description 745> (20%)'. IsMultiLine False keeps it on one line.
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(745) & " (" & ConfigurazioniSoftware.CurrentOptions.Ritenuta & "%)"
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .BackgroundStyle.TextColor = Color.Red
            .IsMultiLine = False
        End With
        panelFatturazioneRow1.Controls.Add(lblRitenuta)

        With chkRitenuta
            .PosizioneRiga = lblRitenuta.PosizioneRiga
            .PosizioneColonna = lblRitenuta.PosizioneColonna + 1
            .DataField = "Ritenuta"
        End With
        panelFatturazioneRow1.Controls.Add(chkRitenuta)

        'Se il cliente deve risedere in prima nota e nei quadratini
        With lblHasProforma
            .IndiceDescrizione = 1038
            ' HasProforma goes one row under Ritenuta in the same panel, again with a red label.
            .PosizioneRiga = lblRitenuta.PosizioneRiga + 1
            .PosizioneColonna = 1
            .BackgroundStyle.TextColor = Color.Red
        End With
        panelFatturazioneRow1.Controls.Add(lblHasProforma)

        With chkHasProforma
            .PosizioneRiga = lblHasProforma.PosizioneRiga
            .PosizioneColonna = lblHasProforma.PosizioneColonna + 1
            .DataField = "HasProforma"
        End With
        panelFatturazioneRow1.Controls.Add(chkHasProforma)

        With panelIva
            .PosizioneRiga = panelFatturazioneRow1.PosizioneRiga
            ' The VAT panel is hidden when RegimeFiscale is 1 or 2 and shown for any other value;
            ' its controls are still created and bound either way.
            .Visible = (ConfigurazioniSoftware.CurrentOptions.RegimeFiscale <> 1) AndAlso (ConfigurazioniSoftware.CurrentOptions.RegimeFiscale <> 2)
        End With
        TabItemFatturazione.Controls.Add(panelIva)

        'Standard
        With optIvaStandard
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            ' Shows the configured rate, trimmed: AliquotaIVA 22 gives '<description 772> (22 %)'.
            ' Checking it by default fires optIva_CheckedChanged during load.
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(772) & " (" & ConfigurazioniSoftware.CurrentOptions.AliquotaIVA.ToString.Trim & " %)"
            .Checked = True
        End With
        panelIva.Controls.Add(optIvaStandard)

        With optIvaPersonalizzata
            .PosizioneRiga = optIvaStandard.PosizioneRiga + 1
            .PosizioneColonna = optIvaStandard.PosizioneColonna
            .IndiceDescrizione = 773
        End With
        panelIva.Controls.Add(optIvaPersonalizzata)

        'Percentuale personalizzata
        With txtIvaAliquota
            ' The custom-rate field, bound to IvaAliquota, starts hidden on the custom option's
            ' row, as does the % label; nothing in this method shows either again.
            .PosizioneRiga = optIvaPersonalizzata.PosizioneRiga
            .PosizioneColonna = optIvaPersonalizzata.PosizioneColonna + 1
            .DataField = "IvaAliquota"
            .Definisci_Limiti(99, 0, 2)
            .Visible = False
        End With
        panelIva.Controls.Add(txtIvaAliquota)

        'Percentuale
        With lblIvaPerc
            ' No column is set for the % label, so it keeps its default column rather than
            ' following txtIvaAliquota.
            .PosizioneRiga = txtIvaAliquota.PosizioneRiga
            .Text = "%"
            .Visible = False
        End With
        panelIva.Controls.Add(lblIvaPerc)

        With optIvaEsente
            ' The exemption option takes the third inner row; its label, the exemption combo, the
            ' wording label and the wording box continue across that row.
            .PosizioneRiga = optIvaPersonalizzata.PosizioneRiga + 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 1437
        End With
        panelIva.Controls.Add(optIvaEsente)

        With lblIvaEsente
            .IndiceDescrizione = 1438
            .PosizioneRiga = optIvaEsente.PosizioneRiga
            .PosizioneColonna = optIvaEsente.PosizioneColonna + 1
        End With
        panelIva.Controls.Add(lblIvaEsente)

        ' The drop-down list style accepts only entries from the exemption list; this combo has no
        ' DataField in this method.
        With cmbIvaEsente
            .PosizioneRiga = lblIvaEsente.PosizioneRiga
            .PosizioneColonna = lblIvaEsente.PosizioneColonna + 1
            .Width = My.Computer.Screen.Bounds.Width * 0.12
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        panelIva.Controls.Add(cmbIvaEsente)

        ' DisplayMember and ValueMember are set before DataSource, so GlobalIvaEsenzioni is bound
        ' once with the right columns instead of being rebound when the members change afterwards.
        cmbIvaEsente.DisplayMember = "Descrizione"
        cmbIvaEsente.ValueMember = "Key"
        cmbIvaEsente.DataSource = ConfigurazioniSoftware.GlobalIvaEsenzioni

        With lblIvaDicitura
            .IndiceDescrizione = 1045
            .PosizioneRiga = optIvaEsente.PosizioneRiga
            .PosizioneColonna = cmbIvaEsente.PosizioneColonna + 1
        End With
        panelIva.Controls.Add(lblIvaDicitura)

        With txtIvaDicitura
            .PosizioneRiga = lblIvaDicitura.PosizioneRiga
            .PosizioneColonna = lblIvaDicitura.PosizioneColonna + 1
            .DataField = "IvaDicitura"
            .Definisci_MaxLenght(80)
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        panelIva.Controls.Add(txtIvaDicitura)

        With panelFatturazioneGiorni
            ' Visit days and billing months use the same row number, so their two panels sit side
            ' by side under the first invoicing row.
            .PosizioneRiga = panelFatturazioneRow1.PosizioneRiga + 1
            .Style.Border = DevComponents.DotNetBar.eStyleBorderType.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        TabItemFatturazione.Controls.Add(panelFatturazioneGiorni)

        'Etichetta dei giorni
        With lblGiorniVisita
            .IndiceDescrizione = 62
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelFatturazioneGiorni.Controls.Add(lblGiorniVisita)

        'Giorni di visita
        With gridVisite
            .PosizioneRiga = lblGiorniVisita.PosizioneRiga
            .PosizioneColonna = lblGiorniVisita.PosizioneColonna + 1
        End With
        panelFatturazioneGiorni.Controls.Add(gridVisite)

        With panelFatturazioneMesi
            .PosizioneRiga = panelFatturazioneGiorni.PosizioneRiga
            .Style.Border = DevComponents.DotNetBar.eStyleBorderType.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        TabItemFatturazione.Controls.Add(panelFatturazioneMesi)

        'Etichetta dei mesi
        With lblMesiFatturazione
            .IndiceDescrizione = 1446
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelFatturazioneMesi.Controls.Add(lblMesiFatturazione)

        With gridMesiFatturazione
            .PosizioneRiga = lblMesiFatturazione.PosizioneRiga
            .PosizioneColonna = lblMesiFatturazione.PosizioneColonna + 1
        End With
        panelFatturazioneMesi.Controls.Add(gridMesiFatturazione)

        ' Runs only after both grids have been placed in their panels.
        DefinizioneGrid()

        With panelImporti
            ' The amounts panel goes on the row below the two grids.
            .PosizioneRiga = panelFatturazioneGiorni.PosizioneRiga + 1
        End With
        TabItemFatturazione.Controls.Add(panelImporti)

        'Campo configura
        With lblImportoConfigura
            .IndiceDescrizione = 1308
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelImporti.Controls.Add(lblImportoConfigura)

        With cmbImportoConfigura
            .DropDownStyle = ComboBoxStyle.DropDownList
            .PosizioneRiga = lblImportoConfigura.PosizioneRiga
            .PosizioneColonna = lblImportoConfigura.PosizioneColonna + 1
            .Width = My.Computer.Screen.Bounds.Width * 0.15
        End With
        panelImporti.Controls.Add(cmbImportoConfigura)

        ' Three fixed choices in this order, so SelectedIndex reports 0, 1 or 2 for them; no
        ' selection is made here.
        With cmbImportoConfigura.Items
            .Add(ConfigurazioniSoftware.DescrizioniInLingua(729))
            .Add(ConfigurazioniSoftware.DescrizioniInLingua(728))
            .Add(ConfigurazioniSoftware.DescrizioniInLingua(1261))
        End With

        'Importo Visita
        With lblImportoVisita
            ' The visit, fixed and hourly amount labels share one row and column, and so do their
            ' three fields, so they overlap in a single cell. Each label shows the configured
            ' currency in parentheses. The upper limits differ: 9999 for the visit amount, 99999
            ' for the fixed amount and 999 for the hourly amount.
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(82) & " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
            .PosizioneRiga = lblImportoConfigura.PosizioneRiga
            .PosizioneColonna = cmbImportoConfigura.PosizioneColonna + 1
            .IsMultiLine = False
        End With
        panelImporti.Controls.Add(lblImportoVisita)

        With txtImportoVisita
            .PosizioneRiga = lblImportoVisita.PosizioneRiga
            .PosizioneColonna = lblImportoVisita.PosizioneColonna + 1
            .DataField = "ImportoVisita"
            .Definisci_Limiti(9999, 0, 2)
        End With
        panelImporti.Controls.Add(txtImportoVisita)

        'Importo fisso
        With lblImportoFisso
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(727) & " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
            .PosizioneRiga = lblImportoVisita.PosizioneRiga
            .PosizioneColonna = lblImportoVisita.PosizioneColonna
            .IsMultiLine = False
        End With
        panelImporti.Controls.Add(lblImportoFisso)

        With txtImportoFisso
            .PosizioneRiga = txtImportoVisita.PosizioneRiga
            .PosizioneColonna = txtImportoVisita.PosizioneColonna
            .DataField = "ImportoFisso"
            .Definisci_Limiti(99999, 0, 2)
        End With
        panelImporti.Controls.Add(txtImportoFisso)

        'Importo Orario
        With lblImportoOrario
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(1262) & " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
            .PosizioneRiga = lblImportoVisita.PosizioneRiga
            .PosizioneColonna = lblImportoVisita.PosizioneColonna
            .IsMultiLine = False
        End With
        panelImporti.Controls.Add(lblImportoOrario)

        With txtImportoOrario
            .PosizioneRiga = txtImportoVisita.PosizioneRiga
            .PosizioneColonna = txtImportoVisita.PosizioneColonna
            .DataField = "ImportoOrario"
            .Definisci_Limiti(999, 0, 2)
        End With
        panelImporti.Controls.Add(txtImportoOrario)

        'Button interventi standard
        With btnInterventiStandard
            .PosizioneRiga = lblImportoConfigura.PosizioneRiga
            ' Placed after the shared amount column, which txtImportoOrario takes from
            ' txtImportoVisita.
            .PosizioneColonna = txtImportoOrario.PosizioneColonna + 1
            .IndiceDescrizione = 963
            .Width = My.Computer.Screen.Bounds.Width * 0.15
        End With
        panelImporti.Controls.Add(btnInterventiStandard)

        'Giorno fatturazione
        With lblGiornoFatturazione
            .IndiceDescrizione = 50
            .PosizioneRiga = btnInterventiStandard.PosizioneRiga
            .PosizioneColonna = btnInterventiStandard.PosizioneColonna + 1
        End With
        panelImporti.Controls.Add(lblGiornoFatturazione)

        With cmbGiornoFatturazione
            .DropDownStyle = ComboBoxStyle.DropDownList
            .PosizioneRiga = lblGiornoFatturazione.PosizioneRiga
            .PosizioneColonna = lblGiornoFatturazione.PosizioneColonna + 1
            .Width = My.Computer.Screen.Bounds.Width * 0.12
        End With
        panelImporti.Controls.Add(cmbGiornoFatturazione)

        With cmbGiornoFatturazione
            .DisplayMember = "Descrizione"
            .ValueMember = "Key"
            ' Day choices come from GlobalGestione.LoadGiorniFatturazione(True), again with the
            ' members set before the data source.
            .DataSource = GlobalGestione.LoadGiorniFatturazione(True)
        End With


        '----------------
        'Fattuazione ELETTRONICA
        '----------------
        With panelFatturaElettronica
            ' Boxed group below the amounts: one option with txtCodiceDestinatario and one with
            ' txtPecAzienda, all on a single row.
            .PosizioneRiga = panelImporti.PosizioneRiga + 1
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(1451)

        End With
        TabItemFatturazione.Controls.Add(panelFatturaElettronica)

        'Codice Destinatario
        With optCodiceDestinatario
            ' Neither option in this group is checked in this method, so
            ' optFatturaElettronicaCodice_CheckedChanged is not fired by construction.
            .IndiceDescrizione = 1448
            .PosizioneRiga = 1
            .PosizioneColonna = 1

        End With
        panelFatturaElettronica.Controls.Add(optCodiceDestinatario)

        With txtCodiceDestinatario
            .PosizioneRiga = optCodiceDestinatario.PosizioneRiga
            .PosizioneColonna = optCodiceDestinatario.PosizioneColonna + 1
            ' The recipient code is limited to 10 characters; PecAzienda below is limited to 50.
            .DataField = "CodiceDestinatario"
            .Definisci_MaxLenght(10)
            .Width = My.Computer.Screen.Bounds.Width * 0.07
        End With
        panelFatturaElettronica.Controls.Add(txtCodiceDestinatario)


        'Pec Azienda
        With optPecAzienda
            .IndiceDescrizione = 1449
            .PosizioneRiga = optCodiceDestinatario.PosizioneRiga
            .PosizioneColonna = txtCodiceDestinatario.PosizioneColonna + 1


        End With
        panelFatturaElettronica.Controls.Add(optPecAzienda)


        With txtPecAzienda
            .PosizioneRiga = optPecAzienda.PosizioneRiga
            .PosizioneColonna = optPecAzienda.PosizioneColonna + 1
            .DataField = "PecAzienda"
            .Definisci_MaxLenght(50)
            .Width = My.Computer.Screen.Bounds.Width * 0.3
        End With
        panelFatturaElettronica.Controls.Add(txtPecAzienda)


        'Panel pagamento
        With panelPagamento
            ' The payment panel takes the row below the electronic-invoice group.
            .PosizioneRiga = panelFatturaElettronica.PosizioneRiga + 1
            .Style.Border = DevComponents.DotNetBar.eStyleBorderType.None
        End With
        TabItemFatturazione.Controls.Add(panelPagamento)

        'Visualizzazione del DDT
        With lblHasDdtStampaImporti
            .IndiceDescrizione = 1420
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelPagamento.Controls.Add(lblHasDdtStampaImporti)

        With chkHasDdtStampaImporti
            .PosizioneRiga = lblHasDdtStampaImporti.PosizioneRiga
            .PosizioneColonna = lblHasDdtStampaImporti.PosizioneColonna + 1
            ' Bound to HasDdtStampaImporti; unlike the four check boxes wired at the start, it has
            ' no CheckedChanged handler.
            .DataField = "HasDdtStampaImporti"
        End With
        panelPagamento.Controls.Add(chkHasDdtStampaImporti)

        With lblPagamentoConfigura
            .IndiceDescrizione = 951
            ' The payment label, combo, configure button, print label and print check box are all
            ' visible only when VisualizzaPagamenti is True.
            .Visible = VisualizzaPagamenti
            .PosizioneRiga = lblHasDdtStampaImporti.PosizioneRiga
            .PosizioneColonna = chkHasDdtStampaImporti.PosizioneColonna + 1
        End With
        panelPagamento.Controls.Add(lblPagamentoConfigura)

        With cmbPagamentoConfigura
            .PosizioneRiga = lblPagamentoConfigura.PosizioneRiga
            .PosizioneColonna = lblPagamentoConfigura.PosizioneColonna + 1
            ' The width is copied from cmbGiornoFatturazione, so that combo must be sized first,
            ' as it is in the amounts panel above.
            .Width = cmbGiornoFatturazione.Width
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Visible = VisualizzaPagamenti
        End With
        panelPagamento.Controls.Add(cmbPagamentoConfigura)

        With GestionePagamentiConfigura
            ' The payment-configuration helper gets the shared configuration before its Load(True)
            ' result becomes the data source. This combo uses ID as its value column, where the
            ' other bound combos use Key.
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            cmbPagamentoConfigura.DisplayMember = "Descrizione"
            cmbPagamentoConfigura.ValueMember = "ID"
            cmbPagamentoConfigura.DataSource = .Load(True)
        End With


        'Pulsante di configurazione del pagamento
        With btnPagamentoConfigura
            .PosizioneRiga = lblPagamentoConfigura.PosizioneRiga
            .PosizioneColonna = cmbPagamentoConfigura.PosizioneColonna + 1
            .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Image = ConfigurazioniSoftware.imlStandard.Images("APRI")
            .Visible = VisualizzaPagamenti
        End With
        panelPagamento.Controls.Add(btnPagamentoConfigura)

        'Stampa pagamenti
        With lblHasStampaPagamenti
            .IndiceDescrizione = 1201
            .PosizioneRiga = btnPagamentoConfigura.PosizioneRiga
            .PosizioneColonna = btnPagamentoConfigura.PosizioneColonna + 1
            .Visible = VisualizzaPagamenti
        End With
        panelPagamento.Controls.Add(lblHasStampaPagamenti)

        With chkHasStampaPagamenti
            .PosizioneRiga = lblHasStampaPagamenti.PosizioneRiga
            .PosizioneColonna = lblHasStampaPagamenti.PosizioneColonna + 1
            .DataField = "HasStampaPagamenti"
            .Visible = VisualizzaPagamenti
        End With
        panelPagamento.Controls.Add(chkHasStampaPagamenti)

        With btnPagamentiGestione
            .PosizioneRiga = lblHasStampaPagamenti.PosizioneRiga
            .PosizioneColonna = chkHasStampaPagamenti.PosizioneColonna + 1
            .IndiceDescrizione = 786
            With btnPagamentiGestione
                .Width = My.Computer.Screen.Bounds.Width * 0.14

            End With
            .ImageAlign = ContentAlignment.MiddleRight
            .TextAlign = ContentAlignment.MiddleLeft

            ' btnPagamentiGestione needs both VisualizzaPagamenti and
            ' ClientiVisualizzaSituazionePagamenti; the second is the option that made
            ' GetSituazionePagamenti run near the start.
            If VisualizzaPagamenti AndAlso ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamenti Then
                .Visible = True
            Else
                .Visible = False
            End If
        End With
        panelPagamento.Controls.Add(btnPagamentiGestione)

        '-------------------------------------------------------------------------------------------------------
        'TppItemScheda
        '-------------------------------------------------------------------------------------------------------
        'Corpo della fattura
        'Panel corpo da fattura
        panelCorpoFattura.PosizioneRiga = 1
        ' The descriptions tab holds two panels: the invoice body on row 1 and the payment wording
        ' on row 2.
        TabItemDescrizioni.Controls.Add(panelCorpoFattura)


        With optCorpoFatturaStandard
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 848
            ' The standard body is the default, so this assignment runs
            ' optCorpoFattura_CheckedChanged during load; the Personalizzato option below gets no
            ' column.
            .Checked = True
        End With
        panelCorpoFattura.Controls.Add(optCorpoFatturaStandard)

        'Personalizzato
        With optCorpoFatturaPersonalizzato
            .PosizioneRiga = optCorpoFatturaStandard.PosizioneRiga
            .IndiceDescrizione = 849
        End With
        panelCorpoFattura.Controls.Add(optCorpoFatturaPersonalizzato)

        'Testo corpo della fattura
        With txtCorpoFattura
            .PosizioneRiga = optCorpoFatturaPersonalizzato.PosizioneRiga + 1
            .PosizioneColonna = 1
            .DataField = "CorpoFatturaTesto"
            ' Lucida Console is fixed-width, so characters in the custom body text stay aligned in
            ' columns.
            .Font = New System.Drawing.Font("Lucida Console", 10, FontStyle.Regular, GraphicsUnit.Point)
            .Multiline = True
            .Definisci_MaxLenght(5000)
            .Width = My.Computer.Screen.Bounds.Width * 0.7
            ' Ten times its own height after Multiline is set. The box starts hidden, and
            ' txtCorpoFatturaOpzioni takes exactly its cell and size.
            .Height = txtCorpoFattura.Height * 10
            .Visible = False
        End With
        panelCorpoFattura.Controls.Add(txtCorpoFattura)

        Dim strTestoInFattura As String
        Dim tmpClass As Configurazioni.GenericListClass
        Dim lngValoreRif As Integer

        'Recupera l'elenco delle variabili da utilizzare in fattura
        GlobalParametriCorpoFattura = GlobalGestione.LoadParametriCorpoFattura(False)

        'stringa di testo da modificare
        strTestoInFattura = ConfigurazioniSoftware.CurrentOptions.TestoInFattura

        ' Each parameter's Key is replaced by its Descrizione throughout the configured text, one
        ' parameter after another. Replace is case-sensitive and replaces every occurrence: with
        ' Key 'K' and Descrizione 'D', 'A K B K' becomes 'A D B D'. Because the replacements run
        ' in list order, a Descrizione that contains a later Key is replaced again.
        For Each tmpClass In GlobalParametriCorpoFattura
            strTestoInFattura = strTestoInFattura.Replace(tmpClass.Key, tmpClass.Descrizione)
        Next

        'terminato di modificare la strina viene smebolrat la label
        With txtCorpoFatturaOpzioni
            ' The label previews the standard body with the parameters filled in. It copies
            ' txtCorpoFattura's size, which must therefore be set first.
            .Text = strTestoInFattura
            .PosizioneRiga = txtCorpoFattura.PosizioneRiga
            .PosizioneColonna = txtCorpoFattura.PosizioneColonna
            .Width = txtCorpoFattura.Width
            .Height = txtCorpoFattura.Height
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
            .AutoSize = False
        End With
        panelCorpoFattura.Controls.Add(txtCorpoFatturaOpzioni)

        ' The special-fields panel shares the body text's row and starts hidden, together with the
        ' enlarge button inside it.
        With panelCampiSpeciali
            .PosizioneRiga = txtCorpoFattura.PosizioneRiga
            .BorderStyle = BorderStyle.None
            .Visible = False
        End With
        panelCorpoFattura.Controls.Add(panelCampiSpeciali)

        With lblCampiSpeciali
            .IndiceDescrizione = 134
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelCampiSpeciali.Controls.Add(lblCampiSpeciali)

        With cmbCampiSpeciali
            .PosizioneRiga = lblCampiSpeciali.PosizioneRiga + 1
            .PosizioneColonna = lblCampiSpeciali.PosizioneColonna
            lngValoreRif = 0
            ' The items are the parameter descriptions in list order, so an item's index matches
            ' the parameter's position in GlobalParametriCorpoFattura.
            For Each tmpClass In GlobalParametriCorpoFattura
                .Items.Add(tmpClass.Descrizione)
                If tmpClass.Descrizione.Trim.Length > lngValoreRif Then lngValoreRif = tmpClass.Descrizione.Trim.Length
            Next
            .Definisci_MaxLenght(15)
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        panelCampiSpeciali.Controls.Add(cmbCampiSpeciali)

        With btnCampiSpeciali
            .IndiceDescrizione = 135
            .PosizioneRiga = cmbCampiSpeciali.PosizioneRiga + 1
            ' The insert button goes under the combo in the same column.
            .PosizioneColonna = lblCampiSpeciali.PosizioneColonna
        End With
        panelCampiSpeciali.Controls.Add(btnCampiSpeciali)

        'BtnCorpoIngrandisci
        With btnCorpoIngrandisci
            .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Image = ConfigurazioniSoftware.imlStandard.Images("TROVA")
            .PosizioneRiga = btnCampiSpeciali.PosizioneRiga
            ' Shares btnCampiSpeciali's row but gets no column here, and stays hidden inside an
            ' already hidden panel.
            .Visible = False
        End With
        panelCampiSpeciali.Controls.Add(btnCorpoIngrandisci)

        'Descrizione per il pagamento
        'Pannello pagamento
        With panelPagamentoDescrizione
            .PosizioneRiga = panelCorpoFattura.PosizioneRiga + 1
        End With
        TabItemDescrizioni.Controls.Add(panelPagamentoDescrizione)

        ' The standard payment wording is the default, so this assignment runs
        ' optPagamentoDescrizione_CheckedChanged during load.
        With optPagamentoDescrizioneStandard
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 1239
            .Checked = True
        End With
        panelPagamentoDescrizione.Controls.Add(optPagamentoDescrizioneStandard)

        'Personalizzato
        With optPagamentoDescrizionePersonalizzato
            .PosizioneRiga = optPagamentoDescrizioneStandard.PosizioneRiga
            .IndiceDescrizione = 1235
        End With
        panelPagamentoDescrizione.Controls.Add(optPagamentoDescrizionePersonalizzato)

        With txtPagamentoDescrizione
            .PosizioneRiga = optPagamentoDescrizioneStandard.PosizioneRiga + 1
            .PosizioneColonna = 1
            .DataField = "PagamentoDescrizione"
            .Multiline = True
            .Definisci_MaxLenght(200)
            ' The width follows txtCorpoFattura, so both description panels line up; the height is
            ' five times the box's own height.
            .Width = txtCorpoFattura.Width
            .Height = txtPagamentoDescrizione.Height * 5
        End With
        panelPagamentoDescrizione.Controls.Add(txtPagamentoDescrizione)

        ' Shows DicituraPagamentoStandard in the same cell and at the same size as
        ' txtPagamentoDescrizione.
        With txtPagamentoOpzioni
            .PosizioneRiga = txtPagamentoDescrizione.PosizioneRiga
            .PosizioneColonna = txtPagamentoDescrizione.PosizioneColonna
            .Text = ConfigurazioniSoftware.CurrentOptions.DicituraPagamentoStandard
            .Width = txtPagamentoDescrizione.Width
            .Height = txtPagamentoDescrizione.Height
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
            .AutoSize = False
        End With
        panelPagamentoDescrizione.Controls.Add(txtPagamentoOpzioni)

        'Archivio di riferimento
        With lblArchivioRiferimento
            ' Placed directly on the form with no row or column set here; both the label and the
            ' combo appear only when ClientiGestioneMultiArchivio is enabled.
            .IndiceDescrizione = 1234
            .Visible = ConfigurazioniSoftware.CurrentOptions.ClientiGestioneMultiArchivio
        End With
        Me.Controls.Add(lblArchivioRiferimento)

        With cmbArchivioRiferimento
            .DataField = "ArchivioRiferimento"
            .Definisci_MaxLenght(100)
            ' Auto-completion draws on the combo's own items, and Sorted keeps the archive names
            ' added further down in alphabetical order.
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            .Sorted = True
            .Visible = ConfigurazioniSoftware.CurrentOptions.ClientiGestioneMultiArchivio
        End With
        Me.Controls.Add(cmbArchivioRiferimento)

        ' Moved far off-screen and hidden; this combo serves only as the list of client codes
        ' through which a record is selected by Codice.
        With cmbClientiMuovi
            .Top = -1000
            .Left = -1000
            .Visible = False
        End With
        Me.Controls.Add(cmbClientiMuovi)

        With btnAnnulla
            .IndiceDescrizione = 6
            ' Placed on the row below the tab strip.
            .PosizioneRiga = tabScheda.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnAnnulla)

        '-----------------------------------------------------------------------
        'Inizializza l'oggetto
        '-----------------------------------------------------------------------
        ConfiguraOggetti()

        ' Runs after ConfiguraOggetti. Both lists are filled only when the client archive file
        ' exists; otherwise cmbClientiMuovi keeps no data source and the archive combo stays
        ' empty.
        If FunzioniFiles.File.TestaEsistenza(GestioneClienti.FileArchivio) Then
            ' Codice is both the display and the value column; GestioneClienti.Load supplies the
            ' rows.
            cmbClientiMuovi.DisplayMember = "Codice" : cmbClientiMuovi.ValueMember = "Codice" : cmbClientiMuovi.DataSource = GestioneClienti.Load(String.Empty, False, False, True, 0, False)
            For Each str As String In GestioneClienti.GetArchiviRiferimento(False)
                cmbArchivioRiferimento.Items.Add(str)
            Next
        End If

        ' The search path is taken only when the form was opened from the menu and the loaded
        ' archive has at least one row; AndAlso skips the row count when RicercaDaMenu is False.
        If RicercaDaMenu AndAlso GestioneClienti.dtArchivio.Rows.Count > 0 Then 'Ricerca il cliente selezionato
            ' Posted: the search runs once the form is shown, so that cancelling it can close the form.
            BeginInvoke(New MethodInvoker(AddressOf RicercaCliente))
        Else
            ' A positive CodiceClienteSelezionato opens that record directly; zero or a negative
            ' value starts a new record instead.
            If CodiceClienteSelezionato > 0 Then 'Gestione cliente immediata
                ' The first row is selected before the value is set, then SelectedValue moves the
                ' selection to the row whose Codice matches; the code read back from the combo is
                ' what goes to GetCliente_ByCodice.
                cmbClientiMuovi.SelectedIndex = 0
                cmbClientiMuovi.SelectedValue = CodiceClienteSelezionato

                AggiornaVisualizzazione(GestioneClienti.GetCliente_ByCodice(CInt(cmbClientiMuovi.SelectedValue)))
            Else
                ' Same command word as the Tag of the NUOVO toolbar button.
                FunzioniToolbar("NUOVO")
            End If

            ' Shown only on this path, once the record or the empty form is ready.
            Me.Visible = True

        End If

        ' Focus goes to the company-name field on every path.
        txtRagioneSociale.Focus()

        ' Cleared after every load-time step, so whatever the handlers and calls above left here
        ' is discarded and the record starts out unmodified.
        bModifica = False
        ' Set last, after the CheckedChanged handlers fired by the default selections; a
        ' RicercaCliente posted with BeginInvoke runs only after this method returns.
        HasLoad = True
    End Sub

End Class
