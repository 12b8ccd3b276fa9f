' Builds the manual invoicing form when it loads. It wires the event handlers and passes the
' shared ConfigurazioniSoftware object to the helper modules, then loads the customer and
' administrator lookups and creates the toolbar. It lays out the fields in row panels and two
' tabs, each with a PosizioneRiga/PosizioneColonna cell and usually a DataField naming the
' document column it shows. The IsDdt flag, the FattureNumerazioneSeparata option and the
' RegimeFiscale option decide which controls are shown or even created. Finally the form either
' loads the document in rigaFattura and locks its identifying fields, or starts a new document
' through FunzioniToolbar("NUOVO"), and only then becomes visible.
Imports System.Data.SqlClient
Imports Configurazioni
Imports Ricerca
Imports FunzioniComuni
Imports Reports
Imports DevComponents.DotNetBar
Imports Amministratori
Imports StampeAggiuntive

Partial Public Class GestioneManuale
    Inherits Configurazioni.MyForm

#Region "Load Form"
    ''' <summary>
    ''' Runs once when the form loads, before the user can touch it, so every control the other
    ''' partial-class handlers rely on is created and placed here.
    ''' </summary>
    Private Sub GestioneManuale_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Handlers are attached at the start of Load, before the controls are configured. Later
        ' assignments in this method, such as setting Checked on the option buttons or Text on the
        ' boxes, can therefore raise these events while the form is still being built.
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler txtCodiceCliente.GotFocus, AddressOf txtCodiceCliente_GotFocus
        AddHandler txtCodiceCliente.LostFocus, AddressOf txtCodiceCliente_LostFocus
        ' The three subject-type options share one CheckedChanged handler, so that handler must
        ' work out which option fired from the sender or from the Checked states.
        AddHandler optAnagraficaSoggettoAzienda.CheckedChanged, AddressOf optAnagraficaSoggetto_CheckedChanged
        AddHandler optAnagraficaSoggettoPersonaFisica.CheckedChanged, AddressOf optAnagraficaSoggetto_CheckedChanged
        AddHandler optAnagraficaSoggettoPubblicaAmministrazione.CheckedChanged, AddressOf optAnagraficaSoggetto_CheckedChanged
        ' The recipient-code and PEC options share one handler in the same way as the subject-type
        ' options.
        AddHandler optCodiceDestinatario.CheckedChanged, AddressOf optFatturaElettronicaCodice_CheckedChanged
        AddHandler optPecAzienda.CheckedChanged, AddressOf optFatturaElettronicaCodice_CheckedChanged
        AddHandler txtInterventiOrdinari.LostFocus, AddressOf txtInterventiOrdinari_LostFocus
        AddHandler btnClienteAnagrafica.Click, AddressOf btnClienteAnagrafica_Click
        AddHandler btnClienteDatiFatture.Click, AddressOf btnClienteDatiFatture_Click
        AddHandler chkNotaAccredito.CheckedChanged, AddressOf chkNotaAccredito_CheckedChanged
        AddHandler btnProForma_to_Fattura.Click, AddressOf btnProForma_to_Fattura_Click
        AddHandler btnCliente.Click, AddressOf btnCliente_Click
        AddHandler btnMateriali.Click, AddressOf btnMateriali_Click
        AddHandler btnCodiciIva.Click, AddressOf btnCodiciIva_Click
        AddHandler chkRitenuta.CheckedChanged, AddressOf chkRitenuta_CheckedChanged
        ' The three VAT options share optIva_CheckedChanged, whichever of them changes.
        AddHandler optIvaStandard.CheckedChanged, AddressOf optIva_CheckedChanged
        AddHandler optIvaPersonalizzata.CheckedChanged, AddressOf optIva_CheckedChanged
        AddHandler optIvaEsente.CheckedChanged, AddressOf optIva_CheckedChanged
        AddHandler txtIvaAliquota.LostFocus, AddressOf txtIvaAliquota_LostFocus
        AddHandler btnPagamentoConfigura.Click, AddressOf btnPagamentoConfigura_Click
        AddHandler btnPagamentiGenera.Click, AddressOf btnPagamentiGenera_Click
        AddHandler gridPagamenti.AfterColUpdate, AddressOf gridPagamenti_AfterColUpdate
        AddHandler gridPagamenti.ButtonClick, AddressOf gridPagamenti_ButtonClick
        AddHandler btnRiferimento.Click, AddressOf btnRiferimento_Click
        AddHandler gridMateriali.BeforeColUpdate, AddressOf gridMateriali_BeforeColUpdate
        AddHandler gridMateriali.AfterColEdit, AddressOf gridMateriali_AfterColEdit
        AddHandler gridMateriali.ButtonClick, AddressOf gridMateriali_ButtonClick
        AddHandler gridImporti.BeforeColUpdate, AddressOf gridImporti_BeforeColUpdate
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form is hidden while controls are added and sized, and made visible again as the
        ' last step of this method.
        Me.Visible = False
        With ConfigurazioniSoftware
            ' DefinizioneObjStd is called with the form before any control is added, so whatever
            ' it sets up applies to the empty form. The title is built from description index 96
            ' plus the localized version label and the application version in brackets.
            .DefinizioneObjStd(Me, "")
            Me.Text = .descrizioniInLingua.Item(96) & " (" & .descrizioniInLingua.Item(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        ' Each helper module gets the same configuration object before it is used.
        ' ConfigurazioniSoftware must be assigned before LoadTable and Load are called, because
        ' those calls come straight after the assignment.
        GestioneFatture.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneMateriali.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestionePagamenti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestionePagamentiConfigura.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneClienti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneClienti.LoadTable()
        GestioneAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware
        ' Loads the administrator data up front, with both flags False, so the reference lookup
        ' behind btnRiferimento has data to work with.
        GestioneAmministratori.Load(False, False)
        GestioneCodiciIva.ConfigurazioniSoftware = ConfigurazioniSoftware
        ' The payment situation is fetched only when the caller asked to show payments and the
        ' options enable it on the printout. The IsDdt check further down runs after this point,
        ' so it does not affect this call.
        If VisualizzaPagamenti = True AndAlso ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_StampaSituazione = True Then
            GetSituazionePagamenti()
        End If

        'pulsanti della toolbar
        With tlbStandard
            ' Buttons appear in the order they are added. New, Clone and the four navigation
            ' buttons plus Find are added only when ShowCompleteToolbar is True, so a reduced
            ' toolbar keeps Help, Save, Abandon, Delete, the separator and the output buttons.
            .Buttons.Add(tlbBtnHelp)
            If ShowCompleteToolbar = True Then
                .Buttons.Add(tlbBtnNuovo)
            End If
            If ShowCompleteToolbar = True Then
                .Buttons.Add(tlbBtnClona)
            End If
            .Buttons.Add(tlbBtnSalva)
            .Buttons.Add(tlbBtnAbbandona)
            .Buttons.Add(tlbBtnElimina)
            .Buttons.Add(tlbSep1)
            If ShowCompleteToolbar = True Then
                .Buttons.Add(tlbBtnPrimo)
            End If
            If ShowCompleteToolbar = True Then
                .Buttons.Add(tlbBtnPrecedente)
            End If
            If ShowCompleteToolbar = True Then
                .Buttons.Add(tlbBtnSuccessivo)
            End If
            If ShowCompleteToolbar = True Then
                .Buttons.Add(tlbBtnUltimo)
            End If
            If ShowCompleteToolbar = True Then
                .Buttons.Add(tlbBtnTrova)
            End If
            .Buttons.Add(tlbBtnVideo)
            .Buttons.Add(tlbBtnStampa)
            .Buttons.Add(tlbBtnPdf)
            .Buttons.Add(tlbBtnOpzioni)
            ' ImageKey values on the buttons are looked up in this shared image list, so each key
            ' set below must exist in imlStandard.
            .ImageList = ConfigurazioniSoftware.imlStandard
        End With
        ' Each button gets an image key, a description index for its caption or tooltip, and a
        ' Tag. The Tag is the same kind of string later passed to FunzioniToolbar, for example
        ' "NUOVO" for a new document at the end of this method.
        With tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = 146
            .Tag = "HELP"
        End With
        With tlbBtnNuovo
            .ImageKey = "NUOVO"
            .IndiceDescrizione = 41
            .Tag = "NUOVO"
        End With
        With tlbBtnClona
            .ImageKey = "CLONA"
            .IndiceDescrizione = 1137
            .Tag = "CLONA"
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
        ' The separator needs only its style; it has no tag or image.
        With tlbSep1
            .Style = ToolBarButtonStyle.Separator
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
            .IndiceDescrizione = 94
            .Tag = "STAMPA"
        End With
        With tlbBtnPdf
            .ImageKey = "PDF"
            .IndiceDescrizione = 783
            .Tag = "PDF"
        End With
        With tlbBtnOpzioni
            .ImageKey = "OPZIONI"
            .IndiceDescrizione = 54
            .Tag = "OPZIONI"
        End With
        ' The toolbar is added to the form only after all of its buttons are configured.
        Me.Controls.Add(tlbStandard)


        ' A DDT document never shows payments. This override comes after the payment-situation
        ' check above, so only later code sees the forced False.
        If IsDdt = True Then
            VisualizzaPagamenti = False
        End If

        'ROW 1 - Numero + Data
        With panelRow1
            ' Row panels are numbered from 1 down the form. Controls inside a panel restart their
            ' own grid at row 1, column 1.
            .PosizioneRiga = 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        Me.Controls.Add(panelRow1)

        With lblData
            .IndiceDescrizione = 1409
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelRow1.Controls.Add(lblData)

        ' Most positions are chained from the previous control (column + 1). Inserting or removing
        ' a control in a row means updating the next control's reference so the chain still lines
        ' up.
        With txtData
            .PosizioneRiga = lblData.PosizioneRiga
            .PosizioneColonna = lblData.PosizioneColonna + 1
            .DataField = "Data"
        End With
        panelRow1.Controls.Add(txtData)

        ' The record ID is bound to a hidden, disabled box placed on the form itself, so it takes
        ' part in data binding without taking a grid cell.
        With txtID
            .DataField = "ID"
            .Visible = False
            .Enabled = False
        End With
        Me.Controls.Add(txtID)

        With lblNumero
            .IndiceDescrizione = 98
            .PosizioneRiga = lblData.PosizioneRiga
            .PosizioneColonna = txtData.PosizioneColonna + 1
        End With
        panelRow1.Controls.Add(lblNumero)

        With txtNumero
            .PosizioneRiga = lblNumero.PosizioneRiga
            .PosizioneColonna = lblNumero.PosizioneColonna + 1
            .DataField = "Numero"
            ' The number is bounded by Definisci_Limiti and disabled, so the user cannot type it.
            .Definisci_Limiti(999999, 0, 0)
            .Enabled = False
        End With
        panelRow1.Controls.Add(txtNumero)

        With lblSigla
            .IndiceDescrizione = 1276
            .PosizioneRiga = lblNumero.PosizioneRiga
            ' The series (Sigla) label and combo exist always but are visible only when the
            ' options enable separate numbering.
            .Visible = ConfigurazioniSoftware.CurrentOptions.FattureNumerazioneSeparata
        End With
        panelRow1.Controls.Add(lblSigla)

        With cmbSigla
            .PosizioneRiga = lblSigla.PosizioneRiga
            .DataField = "Sigla"
            ' The series code is capped at 5 characters. Autocomplete suggests and appends from
            ' the combo's own sorted items.
            .Definisci_MaxLenght(5)
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            .Sorted = True
            ' The width scales with the screen factor: with a factor of 1.5 the combo is 50 × 1.5
            ' = 75 wide.
            .Width = 50 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Visible = ConfigurazioniSoftware.CurrentOptions.FattureNumerazioneSeparata
        End With
        panelRow1.Controls.Add(cmbSigla)

        ' iPosizione tracks the last used column so the credit-note controls follow either the
        ' number or the series combo. With lblData 1, txtData 2, lblNumero 3 and txtNumero 4, the
        ' credit-note label goes to column 5 without separate numbering. With it, lblSigla is 5
        ' and cmbSigla 6, which pushes the credit-note label to 7.
        Dim iPosizione As Integer = txtNumero.PosizioneColonna
        If ConfigurazioniSoftware.CurrentOptions.FattureNumerazioneSeparata = True Then
            ' Sigla columns are set only in this branch. Without separate numbering the two
            ' controls keep their default column but are invisible anyway.
            lblSigla.PosizioneColonna = iPosizione + 1
            cmbSigla.PosizioneColonna = lblSigla.PosizioneColonna + 1
            iPosizione = cmbSigla.PosizioneColonna
        End If


        With lblNotaAccredito
            .IndiceDescrizione = 779
            .PosizioneRiga = lblNumero.PosizioneRiga
            .PosizioneColonna = iPosizione + 1
            .ForeColor = Color.DarkRed
            ' Credit-note and pro-forma controls are hidden for DDT documents.
            .Visible = Not IsDdt
        End With
        panelRow1.Controls.Add(lblNotaAccredito)


        With chkNotaAccredito
            .PosizioneRiga = lblNotaAccredito.PosizioneRiga
            .PosizioneColonna = lblNotaAccredito.PosizioneColonna + 1
            .DataField = "NotaAccredito"
            .Visible = Not IsDdt
        End With
        panelRow1.Controls.Add(chkNotaAccredito)

        With lblIsProForma
            .IndiceDescrizione = 1021
            .PosizioneRiga = lblNumero.PosizioneRiga
            .PosizioneColonna = chkNotaAccredito.PosizioneColonna + 1
            .ForeColor = Color.DarkRed
            .Visible = Not IsDdt
        End With
        panelRow1.Controls.Add(lblIsProForma)

        With chkIsProForma
            .PosizioneRiga = lblIsProForma.PosizioneRiga
            .PosizioneColonna = lblIsProForma.PosizioneColonna + 1
            .DataField = "IsProForma"
            .Visible = Not IsDdt
        End With
        panelRow1.Controls.Add(chkIsProForma)


        ' The pro-forma conversion button takes the next column but starts hidden.
        With btnProForma_to_Fattura
            .PosizioneRiga = lblIsProForma.PosizioneRiga
            .PosizioneColonna = chkIsProForma.PosizioneColonna + 1
            .IndiceDescrizione = 1025
            .Visible = False
        End With
        panelRow1.Controls.Add(btnProForma_to_Fattura)

        ' The reference-document label gets a row but no column and starts hidden.
        With lblDocumentoRiferimento
            .PosizioneRiga = lblIsProForma.PosizioneRiga
            .ForeColor = Color.DarkRed
            .AutoSize = False
            .Visible = False
        End With
        panelRow1.Controls.Add(lblDocumentoRiferimento)


        'ROW 2 - Codice Cliente
        With panelRow2
            ' Form-level rows follow one another: panelRow1 is row 1, panelRow2 row 2, panelRow3
            ' row 3, and the tab control row 4.
            .PosizioneRiga = panelRow1.PosizioneRiga + 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        Me.Controls.Add(panelRow2)

        With lblCodiceCliente
            .IndiceDescrizione = 99
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelRow2.Controls.Add(lblCodiceCliente)

        With txtCodiceCliente
            .PosizioneRiga = lblCodiceCliente.PosizioneRiga
            .PosizioneColonna = lblCodiceCliente.PosizioneColonna + 1
            .DataField = "CodiceCliente"
            ' The customer code is numeric, bounded through Definisci_Limiti with a maximum of
            ' 9999999.
            .Definisci_Limiti(9999999, 0, 0)
        End With
        panelRow2.Controls.Add(txtCodiceCliente)

        With btnCliente
            .PosizioneRiga = txtCodiceCliente.PosizioneRiga
            .PosizioneColonna = txtCodiceCliente.PosizioneColonna + 1
            ' The search button is a square scaled by the screen factors in each direction,
            ' showing the shared "TROVA" image.
            .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Image = ConfigurazioniSoftware.imlStandard.Images("TROVA")
        End With
        panelRow2.Controls.Add(btnCliente)

        ' The two customer buttons size themselves to their text and have a row but no explicit
        ' column.
        With btnClienteAnagrafica
            .AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
            .Text = "AAA"
            .PosizioneRiga = txtCodiceCliente.PosizioneRiga
        End With
        panelRow2.Controls.Add(btnClienteAnagrafica)

        With btnClienteDatiFatture
            .AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
            .Text = "AAA"
            .PosizioneRiga = btnClienteAnagrafica.PosizioneRiga

        End With
        panelRow2.Controls.Add(btnClienteDatiFatture)

        'ROW 3 - Ragione Sociale + Soggetto
        With panelRow3
            .PosizioneRiga = panelRow2.PosizioneRiga + 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        Me.Controls.Add(panelRow3)

        With lblRagioneSociale
            .IndiceDescrizione = 30
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelRow3.Controls.Add(lblRagioneSociale)

        With txtRagioneSociale
            .PosizioneRiga = lblRagioneSociale.PosizioneRiga
            .PosizioneColonna = lblRagioneSociale.PosizioneColonna + 1
            .DataField = "RagioneSociale"
            .Definisci_MaxLenght(100)
            ' Widths taken from the screen are fractions of the full screen width. On a 1920-pixel
            ' screen this box is 1920 × 0.25 = 480 wide.
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        panelRow3.Controls.Add(txtRagioneSociale)

        With optAnagraficaSoggettoAzienda
            .PosizioneRiga = lblRagioneSociale.PosizioneRiga
            .PosizioneColonna = txtRagioneSociale.PosizioneColonna + 1
            .IndiceDescrizione = 1434
        End With
        panelRow3.Controls.Add(optAnagraficaSoggettoAzienda)

        With optAnagraficaSoggettoPersonaFisica
            .PosizioneRiga = optAnagraficaSoggettoAzienda.PosizioneRiga
            .PosizioneColonna = optAnagraficaSoggettoAzienda.PosizioneColonna + 1
            .IndiceDescrizione = 1435
            ' Natural person is the option selected by default. This assignment can already raise
            ' optAnagraficaSoggetto_CheckedChanged, because the handler is attached.
            .Checked = True
        End With
        panelRow3.Controls.Add(optAnagraficaSoggettoPersonaFisica)

        With optAnagraficaSoggettoPubblicaAmministrazione
            .PosizioneRiga = optAnagraficaSoggettoAzienda.PosizioneRiga
            .PosizioneColonna = optAnagraficaSoggettoPersonaFisica.PosizioneColonna + 1
            .IndiceDescrizione = 1436
        End With
        panelRow3.Controls.Add(optAnagraficaSoggettoPubblicaAmministrazione)


        'TABs
        With tabFattura
            .PosizioneRiga = panelRow3.PosizioneRiga + 1
            ' AddTab returns the tab items stored in TabItemDescrizioni and TabItemAltro. Later
            ' panels are added to these items, not to the form, and their row numbers restart at 1
            ' inside each tab.
            TabItemDescrizioni = .AddTab(ConfigurazioniSoftware.descrizioniInLingua.Item(1452))
            TabItemAltro = .AddTab(ConfigurazioniSoftware.descrizioniInLingua.Item(1453))
        End With
        Me.Controls.Add(tabFattura)

        'TAB Altro - Row 4 - Codice Fiscale + Partita Iva + Riferimento
        With panelRow4
            .PosizioneRiga = 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        TabItemAltro.Controls.Add(panelRow4)

        With lblCodiceFiscale
            .IndiceDescrizione = 123
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelRow4.Controls.Add(lblCodiceFiscale)

        With txtCodiceFiscale
            .PosizioneRiga = lblCodiceFiscale.PosizioneRiga
            .PosizioneColonna = lblCodiceFiscale.PosizioneColonna + 1
            .DataField = "CodiceFiscale"
            .Definisci_MaxLenght(20)
            ' On a 1920-pixel screen the fiscal code box is 1920 × 0.18 = 345.6, which VB rounds
            ' to 346 when converting to Integer.
            .Width = My.Computer.Screen.Bounds.Width * 0.18
        End With
        panelRow4.Controls.Add(txtCodiceFiscale)

        With lblPartitaIva
            .IndiceDescrizione = 31
            .PosizioneRiga = lblCodiceFiscale.PosizioneRiga
            .PosizioneColonna = txtCodiceFiscale.PosizioneColonna + 1
        End With
        panelRow4.Controls.Add(lblPartitaIva)

        With txtPartitaIva
            .PosizioneRiga = lblPartitaIva.PosizioneRiga
            .PosizioneColonna = lblPartitaIva.PosizioneColonna + 1
            .DataField = "PartitaIVA"
            .Definisci_MaxLenght(20)
            .Width = My.Computer.Screen.Bounds.Width * 0.12
        End With
        panelRow4.Controls.Add(txtPartitaIva)

        With lblRiferimento
            .IndiceDescrizione = 37
            .PosizioneRiga = txtPartitaIva.PosizioneRiga
            .PosizioneColonna = txtPartitaIva.PosizioneColonna + 1
        End With
        panelRow4.Controls.Add(lblRiferimento)

        ' Only the hidden box is bound, to AmministratoreID. txtRiferimento below has no
        ' DataField, so it only displays the reference.
        With txtRiferimentoID
            .DataField = "AmministratoreID"
            .Visible = False
        End With
        panelRow4.Controls.Add(txtRiferimentoID)

        With txtRiferimento
            .AutoSize = False
            .PosizioneRiga = lblRiferimento.PosizioneRiga
            .PosizioneColonna = lblRiferimento.PosizioneColonna + 1
            ' The reference display gets a solid border so it looks like an input box, although it
            ' is not bound.
            .BackgroundStyle.Border = eStyleBorderType.Solid
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        panelRow4.Controls.Add(txtRiferimento)

        With btnRiferimento
            .PosizioneRiga = txtRiferimento.PosizioneRiga
            .PosizioneColonna = txtRiferimento.PosizioneColonna + 1
            .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Image = ConfigurazioniSoftware.imlStandard.Images("TROVA")
        End With
        panelRow4.Controls.Add(btnRiferimento)

        'TAB Altro - Row 5 - Indirizzo + CAP + Città + Provincia
        With panelRow5
            ' Inside the "Altro" tab the rows run 1 (fiscal data), 2 (address), 3
            ' (withholding/VAT), and 4 (electronic invoice).
            .PosizioneRiga = panelRow4.PosizioneRiga + 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        TabItemAltro.Controls.Add(panelRow5)

        With lblIndirizzo
            .IndiceDescrizione = 32
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelRow5.Controls.Add(lblIndirizzo)

        With txtIndirizzo
            .PosizioneRiga = lblIndirizzo.PosizioneRiga
            .PosizioneColonna = lblIndirizzo.PosizioneColonna + 1
            .DataField = "Indirizzo"
            .Definisci_MaxLenght(100)
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        panelRow5.Controls.Add(txtIndirizzo)

        With lblCap
            .IndiceDescrizione = 33
            .PosizioneRiga = lblIndirizzo.PosizioneRiga
            .PosizioneColonna = txtIndirizzo.PosizioneColonna + 1
        End With
        panelRow5.Controls.Add(lblCap)

        With txtCap
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = lblCap.PosizioneColonna + 1
            .DataField = "Cap"
            ' The postal code allows 10 characters and the province 5; widths are small fractions
            ' of the screen width.
            .Definisci_MaxLenght(10)
            .Width = My.Computer.Screen.Bounds.Width * 0.05
        End With
        panelRow5.Controls.Add(txtCap)

        With lblCitta
            .IndiceDescrizione = 34
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = txtCap.PosizioneColonna + 1
        End With
        panelRow5.Controls.Add(lblCitta)

        With txtCitta
            .PosizioneRiga = lblCitta.PosizioneRiga
            .PosizioneColonna = lblCitta.PosizioneColonna + 1
            .DataField = "Citta"
            .Definisci_MaxLenght(55)
            .Width = My.Computer.Screen.Bounds.Width * 0.2
        End With
        panelRow5.Controls.Add(txtCitta)

        With lblProvincia
            .IndiceDescrizione = 35
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = txtCitta.PosizioneColonna + 1
        End With
        panelRow5.Controls.Add(lblProvincia)

        With txtProvincia
            .PosizioneRiga = lblProvincia.PosizioneRiga
            .PosizioneColonna = lblProvincia.PosizioneColonna + 1
            .DataField = "Provincia"
            .Definisci_MaxLenght(5)
            .Width = My.Computer.Screen.Bounds.Width * 0.04
        End With
        panelRow5.Controls.Add(txtProvincia)

        'TAB Altro - Row 6 - Ritenuta + Iva + ImpostaBollo
        With panelFatturazioneRow1
            .PosizioneRiga = panelRow5.PosizioneRiga + 1
            .Style.Border = eStyleBorderType.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        TabItemAltro.Controls.Add(panelFatturazioneRow1)

        With lblRitenutaApplica
            .Text = ConfigurazioniSoftware.descrizioniInLingua.Item(1257)
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IsMultiLine = False
        End With
        panelFatturazioneRow1.Controls.Add(lblRitenutaApplica)

        ' The withholding checkbox is bound to HasRitenuta and is created under every
        ' RegimeFiscale setting.
        With chkRitenuta
            .PosizioneRiga = lblRitenutaApplica.PosizioneRiga
            .PosizioneColonna = lblRitenutaApplica.PosizioneColonna + 1
            .DataField = "HasRitenuta"
        End With
        panelFatturazioneRow1.Controls.Add(chkRitenuta)

        ' RegimeFiscale 0 builds a separate panelIva on the same row as the withholding panel,
        ' with standard, custom and exempt VAT options. Any other value puts only the VAT wording,
        ' and possibly the stamp duty fields, on the withholding row. The stamp duty controls are
        ' therefore added to the form only in the non-zero branch.
        If ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 0 Then

            With panelIva
                .PosizioneRiga = panelFatturazioneRow1.PosizioneRiga
            End With
            TabItemAltro.Controls.Add(panelIva)

            With optIvaStandard
                .PosizioneRiga = 1
                .PosizioneColonna = 1
                .Text = ConfigurazioniSoftware.descrizioniInLingua.Item(772)
                ' Standard VAT is the default choice, set while the shared optIva handler is
                ' already attached.
                .Checked = True
            End With
            panelIva.Controls.Add(optIvaStandard)


            With optIvaPersonalizzata
                .PosizioneRiga = optIvaStandard.PosizioneRiga + 1
                .PosizioneColonna = optIvaStandard.PosizioneColonna
                .IndiceDescrizione = 773
            End With
            panelIva.Controls.Add(optIvaPersonalizzata)

            With txtIvaAliquota
                .PosizioneRiga = optIvaPersonalizzata.PosizioneRiga
                .PosizioneColonna = optIvaPersonalizzata.PosizioneColonna + 1
                .DataField = "IvaAliquota"
                ' The custom rate is bounded through Definisci_Limiti with a maximum of 99. It
                ' starts hidden together with its % label, so it is not visible while the standard
                ' option is selected.
                .Definisci_Limiti(99, 0, 2)
                .Visible = False
            End With
            panelIva.Controls.Add(txtIvaAliquota)

            ' The % label gets a row but no explicit column.
            With lblIvaPerc
                .PosizioneRiga = txtIvaAliquota.PosizioneRiga
                .Text = "%"
                .Visible = False
            End With
            panelIva.Controls.Add(lblIvaPerc)

            With optIvaEsente
                ' The exempt option sits on row 3 of panelIva, below the custom option, and its
                ' label and combo follow in columns 2 and 3.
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
            With cmbIvaEsente
                .PosizioneRiga = lblIvaEsente.PosizioneRiga
                .PosizioneColonna = lblIvaEsente.PosizioneColonna + 1
                .Width = My.Computer.Screen.Bounds.Width * 0.12
                ' DropDownList keeps the user to the listed exemptions with no free text.
                .DropDownStyle = ComboBoxStyle.DropDownList
            End With
            panelIva.Controls.Add(cmbIvaEsente)
            ' DisplayMember and ValueMember are set before DataSource, so the combo binds to the
            ' global exemption list with the right properties at once. Items show Descrizione, and
            ' SelectedValue returns Key.
            With cmbIvaEsente
                .DisplayMember = "Descrizione"
                .ValueMember = "Key"
                .DataSource = ConfigurazioniSoftware.GlobalIvaEsenzioni
            End With

            ' In this branch the VAT wording and its label start hidden.
            With lblIvaDicitura
                .IndiceDescrizione = 1045
                .PosizioneRiga = optIvaEsente.PosizioneRiga
                .PosizioneColonna = cmbIvaEsente.PosizioneColonna + 1
                .Visible = False
            End With
            panelIva.Controls.Add(lblIvaDicitura)

            With txtIvaDicitura
                .PosizioneRiga = lblIvaDicitura.PosizioneRiga
                .PosizioneColonna = lblIvaDicitura.PosizioneColonna + 1
                .DataField = "IvaDicitura"
                .Definisci_MaxLenght(250)
                .Width = My.Computer.Screen.Bounds.Width * 0.25
                .Visible = False
            End With
            panelIva.Controls.Add(txtIvaDicitura)

        Else

            ' With a non-zero RegimeFiscale the wording is always visible, placed right after the
            ' withholding checkbox and wider (0.4 of the screen instead of 0.25).
            With lblIvaDicitura
                .IndiceDescrizione = 1045
                .PosizioneRiga = lblRitenutaApplica.PosizioneRiga
                .PosizioneColonna = chkRitenuta.PosizioneColonna + 1
            End With
            panelFatturazioneRow1.Controls.Add(lblIvaDicitura)

            With txtIvaDicitura
                .PosizioneRiga = lblIvaDicitura.PosizioneRiga
                .PosizioneColonna = lblIvaDicitura.PosizioneColonna + 1
                .DataField = "IvaDicitura"
                .Definisci_MaxLenght(250)
                .Width = My.Computer.Screen.Bounds.Width * 0.4
            End With
            panelFatturazioneRow1.Controls.Add(txtIvaDicitura)

            With lblImpostaBollo
                .Text = ConfigurazioniSoftware.descrizioniInLingua.Item(1427) & " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
                .IsMultiLine = False
                .PosizioneRiga = lblRitenutaApplica.PosizioneRiga + 1
                .PosizioneColonna = 1
                ' The stamp duty fields go on the second row of the withholding panel. They are
                ' shown only for non-DDT documents when RegimeFiscale is 1 or 2, so any other
                ' non-zero value keeps them hidden.
                .Visible = (Not IsDdt) AndAlso (ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 2 OrElse ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 1)
            End With
            panelFatturazioneRow1.Controls.Add(lblImpostaBollo)

            With txtImpostaBollo
                .PosizioneRiga = lblImpostaBollo.PosizioneRiga
                .PosizioneColonna = lblImpostaBollo.PosizioneColonna + 1
                .Definisci_Limiti(99, 0, 2)
                .DataField = "ImpostaBollo"
                .Visible = False
            End With
            If Not IsDdt Then
                If ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 2 OrElse ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 1 Then
                    txtImpostaBollo.Visible = True
                    ' Shown stamp duty starts at the configured default amount, formatted with the
                    ' application's number format.
                    txtImpostaBollo.Text = ConfigurazioniSoftware.CurrentOptions.ImpostaBollo.ToString(ConfigurazioniSoftware.GetFormatoNumeri)
                End If
            End If
            panelFatturazioneRow1.Controls.Add(txtImpostaBollo)

            With lblImpostaBolloDicitura
                .IndiceDescrizione = 1484
                .PosizioneRiga = lblImpostaBollo.PosizioneRiga
                .PosizioneColonna = txtImpostaBollo.PosizioneColonna + 1
                .Visible = False
            End With
            If Not IsDdt Then
                If ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 2 OrElse ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 1 Then
                    lblImpostaBolloDicitura.Visible = True
                End If
            End If
            panelFatturazioneRow1.Controls.Add(lblImpostaBolloDicitura)

            With txtImpostaBolloDicitura
                .PosizioneRiga = lblImpostaBolloDicitura.PosizioneRiga
                .PosizioneColonna = lblImpostaBolloDicitura.PosizioneColonna + 1
                .DataField = "ImpostaBolloDicitura"
                .Definisci_MaxLenght(200)
                ' This copies txtIvaDicitura's width, which was set just above in this same
                ' branch, so both text fields line up at 0.4 of the screen.
                .Width = txtIvaDicitura.Width
                .Visible = False
            End With
            If Not IsDdt Then
                If ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 2 OrElse ConfigurazioniSoftware.CurrentOptions.RegimeFiscale = 1 Then
                    txtImpostaBolloDicitura.Visible = True
                End If
            End If
            panelFatturazioneRow1.Controls.Add(txtImpostaBolloDicitura)

        End If
        ' This runs after both branches. A non-zero regime selects the standard VAT option and
        ' fills the wording with the regime text. Regime 0 uses DicituraIvaStandard only when it
        ' has at least one character, so an empty setting leaves the box as it is.
        If ConfigurazioniSoftware.CurrentOptions.RegimeFiscale <> 0 Then
            optIvaStandard.Checked = True
            txtIvaDicitura.Text = ConfigurazioniSoftware.CurrentOptions.RegimeFiscaleTesto
        Else
            If ConfigurazioniSoftware.CurrentOptions.DicituraIvaStandard.Length > 0 Then
                txtIvaDicitura.Text = ConfigurazioniSoftware.CurrentOptions.DicituraIvaStandard
            End If
        End If


        'TAB Altro - Row 7 - Fattura Elettronica
        With panelFatturaElettronica
            ' The electronic invoice group is the last row of the "Altro" tab. Its recipient-code
            ' and PEC options share the handler attached at the top.
            .PosizioneRiga = panelFatturazioneRow1.PosizioneRiga + 1
            .Text = ConfigurazioniSoftware.descrizioniInLingua.Item(1451)
        End With
        TabItemAltro.Controls.Add(panelFatturaElettronica)

        With optCodiceDestinatario
            .IndiceDescrizione = 1448
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelFatturaElettronica.Controls.Add(optCodiceDestinatario)

        With txtCodiceDestinatario
            .PosizioneRiga = optCodiceDestinatario.PosizioneRiga
            .PosizioneColonna = optCodiceDestinatario.PosizioneColonna + 1
            .DataField = "CodiceDestinatario"
            .Definisci_MaxLenght(10)
            ' The recipient code allows 10 characters and the PEC address 50.
            .Width = My.Computer.Screen.Bounds.Width * 0.07
        End With
        panelFatturaElettronica.Controls.Add(txtCodiceDestinatario)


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


        'ROW DESCRIZIONI 1 - CORPO FATTURA
        With panelRow6
            .PosizioneRiga = 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        TabItemDescrizioni.Controls.Add(panelRow6)

        With lblCorpo
            .IndiceDescrizione = 117
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelRow6.Controls.Add(lblCorpo)

        With txtCorpo
            .PosizioneRiga = lblCorpo.PosizioneRiga
            .PosizioneColonna = lblCorpo.PosizioneColonna + 1
            ' The invoice body uses a fixed-width font, so text aligned with spaces keeps its
            ' columns.
            .Font = New Font("Lucida Console", 10, FontStyle.Regular, GraphicsUnit.Point)
            .DataField = "CorpoFattura"
            .Multiline = True
            ' The body allows up to 5000 characters. Its height is four times the box's default
            ' single-line height.
            .Definisci_MaxLenght(5000)
            .Width = My.Computer.Screen.Bounds.Width * 0.75
            .Height *= 4
        End With
        panelRow6.Controls.Add(txtCorpo)


        'ROW DESCRIZIONI 2 - INTERVENTI ORDINARI + DESCRIZIONE PAGAMENTO
        With panelRow7
            .PosizioneRiga = panelRow6.PosizioneRiga + 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        TabItemDescrizioni.Controls.Add(panelRow7)

        With lblInterventiOrdinari
            ' The label shows the currency from the options in brackets, so the amount entered
            ' next to it is read in that currency.
            .Text = ConfigurazioniSoftware.descrizioniInLingua.Item(762) & " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
            .IsMultiLine = False
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelRow7.Controls.Add(lblInterventiOrdinari)

        With txtInterventiOrdinari
            .PosizioneRiga = lblInterventiOrdinari.PosizioneRiga
            .PosizioneColonna = lblInterventiOrdinari.PosizioneColonna + 1
            .DataField = "InterventiOrdinari"
            ' The amount is bounded through Definisci_Limiti with a maximum of 999999. A handler
            ' on LostFocus reacts when the user leaves the box.
            .Definisci_Limiti(999999, 0, 3)
        End With
        panelRow7.Controls.Add(txtInterventiOrdinari)

        With lblPagamentoDescrizione
            .IndiceDescrizione = 743
            .PosizioneRiga = lblInterventiOrdinari.PosizioneRiga
            .PosizioneColonna = txtInterventiOrdinari.PosizioneColonna + 1
            .Visible = Not IsDdt
        End With
        panelRow7.Controls.Add(lblPagamentoDescrizione)

        With txtPagamentoDescrizione
            .PosizioneRiga = lblPagamentoDescrizione.PosizioneRiga
            .PosizioneColonna = lblPagamentoDescrizione.PosizioneColonna + 1
            ' The payment wording uses the font name and size from the options. The size is
            ' converted to Single because the Font constructor requires it.
            .Font = New Font(ConfigurazioniSoftware.CurrentOptions.DicituraPagamentoStandardFontName, CType(ConfigurazioniSoftware.CurrentOptions.DicituraPagamentoStandardFontSize, Single), FontStyle.Regular, GraphicsUnit.Point)
            .DataField = "PagamentoDescrizione"
            .Multiline = True
            .Definisci_MaxLenght(200)
            ' For non-DDT documents the payment description is shown at twice its default height.
            ' For DDT documents it is hidden and keeps its default height.
            If Not IsDdt Then
                .Height *= 2
                .Visible = True
            Else
                .Visible = False
            End If
            .Width = My.Computer.Screen.Bounds.Width * 0.5
        End With
        panelRow7.Controls.Add(txtPagamentoDescrizione)


        'riga Interventi
        With panelInterventi
            ' In the "Descrizioni" tab the rows are 1 (body), 2 (interventions and payment text),
            ' 3 (interventions grid with the linked-records panel), and 4 (amounts and payments).
            .PosizioneRiga = panelRow7.PosizioneRiga + 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        TabItemDescrizioni.Controls.Add(panelInterventi)

        'Definizione Griglia Materiali/Articoli
        DefinizioneGrid_Materiali()

        'pannello anagrafiche collegate
        panelAnagraficheCollegate.PosizioneRiga = panelInterventi.PosizioneRiga
        ' The linked-records panel shares row 3 with panelInterventi, so the two sit side by side.
        TabItemDescrizioni.Controls.Add(panelAnagraficheCollegate)

        '---------------------
        'Materiali
        '---------------------
        With lblInterventi
            .IndiceDescrizione = 757
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelAnagraficheCollegate.Controls.Add(lblInterventi)

        With btnMateriali
            .PosizioneRiga = lblInterventi.PosizioneRiga
            .PosizioneColonna = lblInterventi.PosizioneColonna + 1
            .Width = My.Computer.Screen.Bounds.Width * 0.03
            ' The button is square: on a 1920-pixel screen the width is 1920 × 0.03 = 57.6,
            ' rounded to 58, and the height copies it.
            .Height = .Width
            .Image = ConfigurazioniSoftware.imlStandard.Images("APRI")
        End With
        panelAnagraficheCollegate.Controls.Add(btnMateriali)

        '---------------------
        'Codici Iva
        '---------------------
        With lblCodiciIva
            .IndiceDescrizione = 1254
            .PosizioneRiga = lblInterventi.PosizioneRiga + 1
            .PosizioneColonna = lblInterventi.PosizioneColonna
        End With
        panelAnagraficheCollegate.Controls.Add(lblCodiciIva)

        With btnCodiciIva
            .PosizioneRiga = lblCodiciIva.PosizioneRiga
            .PosizioneColonna = lblCodiciIva.PosizioneColonna + 1
            ' The VAT-codes button copies the materials button's size so the two match.
            .Width = btnMateriali.Width
            .Height = .Width
            .Image = ConfigurazioniSoftware.imlStandard.Images("APRI")
        End With
        panelAnagraficheCollegate.Controls.Add(btnCodiciIva)

        'Griglia Importi
        panelImporti.PosizioneRiga = panelInterventi.PosizioneRiga + 1
        ' The amounts grid is defined and then filled right away, so totals show before any
        ' document is loaded.
        TabItemDescrizioni.Controls.Add(panelImporti)

        DefinizioneGrid_Importi()
        AggiornaGrid_Importi()


        ' The document total is bound through a hidden box on the form, so Totale is read and
        ' written without a visible control.
        With txtTotaleFattura_App
            .DataField = "Totale"
            .Visible = False
        End With
        Me.Controls.Add(txtTotaleFattura_App)

        'Griglia Pagamenti
        panelPagamenti.PosizioneRiga = panelImporti.PosizioneRiga
        ' The payments panel shares the amounts row, so the two grids sit side by side.
        TabItemDescrizioni.Controls.Add(panelPagamenti)

        DefinizioneGrid_Pagamenti()

        'pulsante annulla
        cmbFattureMuovi.Visible = False
        ' The document combo is hidden. It is filled only when an existing document is opened.
        Me.Controls.Add(cmbFattureMuovi)

        btnAnnulla.IndiceDescrizione = 6
        Me.Controls.Add(btnAnnulla)

        ' ConfiguraOggetti runs after every control has been created and added, so it sees the
        ' complete control tree.
        ConfiguraOggetti()

        ' bModifica starts False so opening the form does not count as an unsaved change.
        bModifica = False
        If Not rigaFattura Is Nothing Then
            ' When a row is passed in, the combo is filled with the documents from the first to
            ' the last day of that document's month. DaysInMonth gives the last day, for example
            ' 29 for month 2 of a leap year. The current document is then selected in it.
            Dim Fattura As Configurazioni.DocumentoClass = GestioneFatture.GetFattura_FromDataRow(rigaFattura)
            With cmbFattureMuovi
                .DisplayMember = "ID"
                .ValueMember = "ID"
                .DataSource = GestioneFatture.Load(New Date(Fattura.Data.Year, Fattura.Data.Month, 1), New Date(Fattura.Data.Year, Fattura.Data.Month, Date.DaysInMonth(Fattura.Data.Year, Fattura.Data.Month)))
            End With
            cmbFattureMuovi.SelectedValue = Fattura.ID
            ' Fills the controls from the row. Date, series, credit-note and pro-forma flags are
            ' then locked, so an existing document keeps these identifying values.
            UpdateForm_FromRigaFattura()
            txtData.Enabled = False
            cmbSigla.Enabled = False
            chkNotaAccredito.Enabled = False
            chkIsProForma.Enabled = False
            ' The flag is reset again after the controls are filled, so the form starts unmodified
            ' whatever filling them did.
            bModifica = False
        Else
            ' With no row passed in, the form starts a new document through the same toolbar
            ' routine used for the "NUOVO" button tag.
            FunzioniToolbar("NUOVO")
        End If

        Me.Visible = True

    End Sub
#End Region

End Class
