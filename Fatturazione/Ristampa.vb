' Reprints stored documents (invoices, pro formas, delivery notes) for a chosen date range, either
' on screen, to the printer or to PDF files. Load builds the toolbar, two filter panels and the
' cancel button on a row/column grid, then ConfiguraOggetti sizes the form around them.
' ConfigurazioniSoftware must be set before the form loads, because Load dereferences it and hands
' it to every data manager. A toolbar click loads the documents in the range, filters them by type
' and groups them in a dictionary whose key depends on the grouping chosen in the PDF dialog; one
' report is then shown for each non-empty group. When payments are shown and the payment-status
' option is on, GetSituazionePagamenti fills two per-client dictionaries of overdue payments, and
' every report receives them.
Imports Configurazioni
Imports FunzioniComuni

Imports Reports

''' <summary>
''' Form per la ristampa delle fatture
''' </summary>
Public Class Ristampa
    Inherits MyForm
    ''' <summary>
    ''' Shared settings object; Load reads it without a null check and copies it into each Gestione*
    ''' manager, so it has to be assigned before the form is shown.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    ''' <summary>
    ''' File helpers, used to test that the configured invoice folder exists and to build valid,
    ''' unique PDF file names.
    ''' </summary>
    Private ReadOnly FunzioniFiles As GestioneFiles = New GestioneFiles
    ''' <summary>
    ''' When True, reports are asked to show payments; combined with the
    ''' Fattura_Pagamenti_StampaSituazione option it also triggers loading of the payment situation.
    ''' </summary>
    Private _VisualizzaPagamenti As Boolean = False
    ''' <summary>
    ''' Client ID mapped to that client's unpaid payments that are overdue by at least the
    ''' configured number of days; filled only by GetSituazionePagamenti.
    ''' </summary>
    Private ReadOnly PagamentiScadutiList As Dictionary(Of Integer, List(Of PagamentoClass)) = New Dictionary(Of Integer, List(Of PagamentoClass))
    ''' <summary>
    ''' Client ID mapped to a status code: 0 for every client with a loaded payment, raised to 2 as
    ''' soon as one overdue unpaid payment is found. Keys are always added together with
    ''' PagamentiScadutiList.
    ''' </summary>
    Private ReadOnly PagamentiSituazioneList As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)

    ' Gestione dei dati
    Private ReadOnly GestioneClienti As Configurazioni.Clienti = New Configurazioni.Clienti
    ''' <summary>
    ''' Supplies the documents whose dates fall between the two date boxes.
    ''' </summary>
    Private ReadOnly GestioneFatture As Fatture = New Fatture
    Private ReadOnly GestionePagamenti As Configurazioni.Pagamenti = New Configurazioni.Pagamenti
    ''' <summary>
    ''' Looked up for the administrator description and mail used by the AmministratoreCliente and
    ''' Singola groupings.
    ''' </summary>
    Private ReadOnly GestioneAmministratori As Configurazioni.Amministratori = New Configurazioni.Amministratori

    ' Pannelli per la formattazione della form
    Private ReadOnly panelLimiti1 As MyPanel = New MyPanel
    ''' <summary>
    ''' Second row of filters, holding the document type selector.
    ''' </summary>
    Private ReadOnly panelLimiti2 As MyPanel = New MyPanel

    ' Controlli presenti nel pannello dei limiti 
    Private ReadOnly lblDataDa As MyLabel = New MyLabel
    ''' <summary>
    ''' Labels and date boxes for the start and end of the reprint period, laid out on row 1 of
    ''' panelLimiti1.
    ''' </summary>
    Private ReadOnly lblDataA As MyLabel = New MyLabel
    Private ReadOnly txtDataDa As MyDateBox = New MyDateBox
    Private ReadOnly txtDataA As MyDateBox = New MyDateBox

    ' Controlli presenti nel pannello dei limiti 2
    Private ReadOnly panelLimiti_lblTipoDocumento As MyLabel = New MyLabel
    ''' <summary>
    ''' Document type selector; its Key values are the ones tested by the filter in
    ''' tlbStandard_ButtonClick.
    ''' </summary>
    Private ReadOnly panelLimiti_cmbTipoDocumento As MyComboBox = New MyComboBox

    ' Pulsanti per la gestione delle pagine
    Private ReadOnly btnAnnulla As MyButton = New MyButton

    ' Toolbar standard
    Private ReadOnly tlbStandard As MyToolBar = New MyToolBar
    ''' <summary>
    ''' Each button's Tag is the string tlbStandard_ButtonClick switches on, so a Tag change must be
    ''' matched there.
    ''' </summary>
    Private ReadOnly tlbBtnHelp As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnVideo As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnStampante As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnPdf As MyToolBarButton = New MyToolBarButton
    Private ReadOnly tlbBtnOpzioni As MyToolBarButton = New MyToolBarButton
#Region "Proprieta"
    ''' <summary>
    ''' Settings passed in by the caller; see the field for the ordering requirement.
    ''' </summary>
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    ''' <summary>
    ''' Read in Load, in the options handler and by every report built here.
    ''' </summary>
    Public Property VisualizzaPagamenti() As Boolean
        Get
            Return _VisualizzaPagamenti
        End Get
        Set(ByVal value As Boolean)
            _VisualizzaPagamenti = value
        End Set
    End Property
#End Region
#Region "Eventi form"
    ''' <summary>
    ''' Handlers are attached by hand because the controls are created in code, not in a designer.
    ''' </summary>
    Private Sub Ristampa_Load(sender As Object, e As EventArgs) Handles Me.Load
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while controls are created and positioned, and is shown again at
        ' the end once ConfiguraOggetti has sized it.
        Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me)

            ' The title is description 755 followed by the localized word for version and the
            ' application version in parentheses.
            Text = .DescrizioniInLingua(755) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"

        End With

        ' Definisco gli scope dei dati
        GestioneClienti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneFatture.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestionePagamenti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware

        ' Overdue payments are loaded once here; the options handler can load them later if the
        ' option is turned on afterwards.
        If VisualizzaPagamenti AndAlso ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_StampaSituazione Then
            GetSituazionePagamenti()
        End If

        ' Toolbar standard
        With tlbStandard
            With .Buttons
                .Add(tlbBtnHelp)
                .Add(tlbBtnVideo)
                .Add(tlbBtnStampante)
                .Add(tlbBtnPdf)
                .Add(tlbBtnOpzioni)
            End With
            ' Each ImageKey below has to exist in the shared imlStandard image list.
            .ImageList = ConfigurazioniSoftware.imlStandard

            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
            With tlbBtnVideo
                .ImageKey = "VIDEO"
                .IndiceDescrizione = 93
                .Tag = "VIDEO"
            End With
            With tlbBtnStampante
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
        End With
        Controls.Add(tlbStandard)

        ' Controls are placed by PosizioneRiga/PosizioneColonna values rather than pixel
        ' coordinates; the standard configuration call in ConfiguraOggetti works from these.
        With panelLimiti1
            .PosizioneRiga = 1
            .Tag = "NOBORDER-SPACEMIN"
            .BorderStyle = BorderStyle.None
        End With
        Controls.Add(panelLimiti1)

        With lblDataDa
            .IndiceDescrizione = 1216
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelLimiti1.Controls.Add(lblDataDa)
        With txtDataDa
            .PosizioneRiga = lblDataDa.PosizioneRiga
            .PosizioneColonna = lblDataDa.PosizioneColonna + 1
            ' Start date defaults to the first day of the previous month; taking Year and Month
            ' from the same DateAdd result keeps January correct, where the previous month belongs
            ' to the year before.
            .Value = New Date(DateAdd(DateInterval.Month, -1, Now.Date).Year, DateAdd(DateInterval.Month, -1, Now.Date).Month, 1)
        End With
        panelLimiti1.Controls.Add(txtDataDa)

        With lblDataA
            .IndiceDescrizione = 1217
            .PosizioneRiga = lblDataDa.PosizioneRiga
            .PosizioneColonna = txtDataDa.PosizioneColonna + 1
        End With
        panelLimiti1.Controls.Add(lblDataA)
        With txtDataA
            .PosizioneRiga = lblDataA.PosizioneRiga
            .PosizioneColonna = lblDataA.PosizioneColonna + 1
            ' End date is the last day of the start month: for a start in month 2 DaysInMonth
            ' gives 28 or 29, for month 4 it gives 30.
            .Value = New Date(txtDataDa.Value.Year, txtDataDa.Value.Month, Date.DaysInMonth(txtDataDa.Value.Year, txtDataDa.Value.Month))
        End With
        panelLimiti1.Controls.Add(txtDataA)


        With panelLimiti2
            ' Placed one row below the first panel.
            .PosizioneRiga = panelLimiti1.PosizioneRiga + 1
            .Tag = "NOBORDER-SPACEMIN"
            .BorderStyle = BorderStyle.None
        End With
        Controls.Add(panelLimiti2)

        ' Predispongo le opzioni disponibili per il filtro del tipo di documento
        Dim DatasourceTipoDocumento As New List(Of GenericListClass)

        ' Four choices: FATTURA (neither pro forma nor delivery note), PROFORMA, DDT and ALL; the
        ' Key strings must match the comparisons in the print handler.
        Dim GenericClass As GenericListClass
        GenericClass = New GenericListClass
        GenericClass.Key = "FATTURA"
        GenericClass.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1027)
        DatasourceTipoDocumento.Add(GenericClass)

        GenericClass = New GenericListClass
        GenericClass.Key = "PROFORMA"
        GenericClass.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1028)
        DatasourceTipoDocumento.Add(GenericClass)

        GenericClass = New GenericListClass
        GenericClass.Key = "DDT"
        GenericClass.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1413)
        DatasourceTipoDocumento.Add(GenericClass)

        GenericClass = New GenericListClass
        GenericClass.Key = "ALL"
        GenericClass.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1029)
        DatasourceTipoDocumento.Add(GenericClass)

        ' Tipo documento
        With panelLimiti_lblTipoDocumento
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 1026
        End With
        panelLimiti2.Controls.Add(panelLimiti_lblTipoDocumento)
        With panelLimiti_cmbTipoDocumento
            .PosizioneRiga = panelLimiti_lblTipoDocumento.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblTipoDocumento.PosizioneColonna + 1
            ' DropDownList limits the choice to the bound items, so SelectedValue is always one of
            ' the four keys once the list is bound.
            .DropDownStyle = ComboBoxStyle.DropDownList
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            .DataSource = DatasourceTipoDocumento

        End With
        panelLimiti2.Controls.Add(panelLimiti_cmbTipoDocumento)

        With btnAnnulla
            .IndiceDescrizione = 6
            ' The cancel button goes on the row under the second panel; its horizontal position is
            ' set in ConfiguraOggetti.
            .PosizioneRiga = panelLimiti2.PosizioneRiga + 1
        End With

        Controls.Add(btnAnnulla)

        ' Runs after every control has been added, because it measures the panels and the button
        ' to size the form.
        ConfiguraOggetti()


        Visible = True
    End Sub

    Private Sub Ristampa_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        ' Enter is turned into Tab so the user moves to the next field instead of triggering
        ' anything.
        If e.KeyChar = Chr(Keys.Enter) Then SendKeys.Send(vbTab)
    End Sub

    Private Sub Ristampa_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        With ConfigurazioniSoftware
            ' The help key opens the Italian or English help topic depending on the user's
            ' language.
            If e.KeyCode = .Constants.Key.Help Then
                If .CurrentOptions.LinguaUtente = "ITALIANO" Then
                    .Help_Avvia("Ristampa Fatture")
                Else
                    .Help_Avvia("Reprint Invoices")
                End If
            End If
        End With
    End Sub

    Private Sub Ristampa_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' The form disposes itself when closing, so a caller must not reuse the instance after
        ' Close.
        Dispose()
    End Sub

    Private Sub ConfiguraOggetti()
        With ConfigurazioniSoftware
            ' The standard configuration is applied first; the measurements below depend on the
            ' sizes and positions it produces.
            .ConfigurazioneStandardOggetti(Me)

            ' Appends the help key's name to the tooltip, for example the help text followed by
            ' the key name in parentheses.
            tlbBtnHelp.ToolTipText = tlbBtnHelp.ToolTipText & " (" & .Constants.Key.Help.ToString & ")"

            ' Finds the right edge of the wider panel: with panel 1 at Left 10, Width 400 and
            ' panel 2 at Left 10, Width 450 the edge is 460.
            Dim leftcontrol As Integer = panelLimiti1.Left + panelLimiti1.Width
            If panelLimiti2.Left + panelLimiti2.Width > leftcontrol Then leftcontrol = panelLimiti2.Left + panelLimiti2.Width

            ' Right-aligns the cancel button to that edge; a button 100 wide lands at Left 360.
            btnAnnulla.Left = leftcontrol - btnAnnulla.Width

            ' The form is made as wide as the button's right edge plus a 20-unit margin scaled by
            ' the screen factor, and tall enough for the button plus 45 scaled units.
            Width = btnAnnulla.Left + btnAnnulla.Width + 20 * .Constants.Screen.Width_FattoreMoltiplicativo
            Height = btnAnnulla.Top + btnAnnulla.Height + 45 * .Constants.Screen.Height_FattoreMoltiplicativo

            ' Keeps the toolbar tooltip area flush with the right side of the resized form and as
            ' tall as the toolbar.
            tlbStandard.ToolTip.Left = Width - tlbStandard.ToolTip.Width
            tlbStandard.ToolTip.Height = tlbStandard.Height
        End With

        CenterToScreen()
    End Sub

#End Region
#Region "Eventi pulsanti in Form"
    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
#End Region

#Region "Eventi pulsanti in Toolbar"
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        ' VIDEO, STAMPA and PDF share the loading and grouping logic and differ only in the output
        ' type set on each report.
        Select Case e.Button.Tag.ToString
            Case "VIDEO", "STAMPA", "PDF"
                Cursor = Cursors.WaitCursor

                Dim DocumentiToPrintDictionary As New Dictionary(Of String, List(Of DocumentoClass))

                ' Without the PDF dialog the grouping stays NomeFile and every selected document
                ' goes into one report.
                Dim FattureRaggruppamentoSelezione As FattureRaggruppamentoSelezione = FattureRaggruppamentoSelezione.NomeFile
                Dim PercorsoSalvataggio As String = ConfigurazioniSoftware.PercorsoFilesPdf
                ' Email filter: ALL keeps every document, YES only those whose contact has a mail
                ' address, NO only those without one.
                Dim HasEmailSelection As String = "ALL"
                ' PDFs go to the default PDF folder unless the configured invoice folder exists;
                ' the PDF dialog below can replace either.
                If FunzioniFiles.Directory.TestaEsistenza(ConfigurazioniSoftware.CurrentOptions.PathFatture) Then PercorsoSalvataggio = ConfigurazioniSoftware.CurrentOptions.PathFatture

                If e.Button.Tag.ToString = "PDF" Then
                    Dim ParametriStampaPdfForm As New ParametriStampaPdf
                    ParametriStampaPdfForm.ConfigurazioniSoftware = ConfigurazioniSoftware
                    ' The dialog is modal, so path, grouping and email filter are read only after
                    ' it closes.
                    ParametriStampaPdfForm.ShowDialog()
                    PercorsoSalvataggio = ParametriStampaPdfForm.PercorsoSalvataggio
                    FattureRaggruppamentoSelezione = ParametriStampaPdfForm.RaggruppamentoSelezionato
                    HasEmailSelection = ParametriStampaPdfForm.HasEmail
                    ParametriStampaPdfForm.Dispose()
                End If

                ' Carico le fatture da stampare
                For Each documento As DocumentoClass In GestioneFatture.Load(txtDataDa.Value, txtDataA.Value)

                    ' Documents in the date range are kept when the type is ALL, or matches:
                    ' FATTURA accepts only documents that are neither pro forma nor delivery note.
                    If panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "ALL" OrElse (panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "FATTURA" AndAlso Not documento.IsProForma AndAlso Not documento.IsDdt) OrElse (panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "PROFORMA" AndAlso documento.IsProForma) OrElse (panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "DDT" AndAlso documento.IsDdt) Then
                        Dim DictionaryKey As String
                        Select Case FattureRaggruppamentoSelezione
                            Case FattureRaggruppamentoSelezione.NomeFile
                                ' The key uses the period's start date, not the document's, so all
                                ' documents fall into one group, e.g. a start in month 2 gives the
                                ' key year_2.
                                DictionaryKey = txtDataDa.Value.Year.ToString.Trim & "_" & txtDataDa.Value.Month.ToString.Trim

                                If Not DocumentiToPrintDictionary.ContainsKey(DictionaryKey) Then DocumentiToPrintDictionary.Add(DictionaryKey, New List(Of DocumentoClass))

                                DocumentiToPrintDictionary(DictionaryKey).Add(documento)

                            Case FattureRaggruppamentoSelezione.CodiceCliente
                                Dim ClienteStringID As String
                                Dim MailCliente As String

                                ' Documents with a client code are grouped by the code as text;
                                ' the others by the business name stored on the document.
                                If documento.ClienteCodice > 0 Then
                                    ClienteStringID = documento.ClienteCodice.ToString

                                    ' The group is created before the email test, so a client
                                    ' whose documents are all filtered out leaves an empty list,
                                    ' which the report loop skips.
                                    If Not DocumentiToPrintDictionary.ContainsKey(ClienteStringID) Then DocumentiToPrintDictionary.Add(ClienteStringID, New List(Of DocumentoClass))

                                    If HasEmailSelection = "ALL" Then
                                        DocumentiToPrintDictionary(ClienteStringID).Add(documento)
                                    Else
                                        ' In YES/NO mode the client's MailFatture decides:
                                        ' non-empty satisfies YES, empty satisfies NO.
                                        MailCliente = GestioneClienti.GetCliente_ByCodice(documento.ClienteCodice).MailFatture

                                        If (HasEmailSelection = "YES" AndAlso MailCliente.Length > 0) OrElse (HasEmailSelection = "NO" AndAlso MailCliente.Length = 0) Then
                                            DocumentiToPrintDictionary(ClienteStringID).Add(documento)
                                        End If
                                    End If

                                Else
                                    ClienteStringID = documento.ClienteRagioneSociale

                                    If Not DocumentiToPrintDictionary.ContainsKey(ClienteStringID) Then DocumentiToPrintDictionary.Add(ClienteStringID, New List(Of DocumentoClass))

                                    If HasEmailSelection = "ALL" Then
                                        DocumentiToPrintDictionary(ClienteStringID).Add(documento)
                                    Else
                                        MailCliente = GestioneClienti.GetCliente_ByRagioneSociale(documento.ClienteRagioneSociale).MailFatture

                                        If (HasEmailSelection = "YES" AndAlso MailCliente.Length > 0) OrElse (HasEmailSelection = "NO" AndAlso MailCliente.Length = 0) Then
                                            DocumentiToPrintDictionary(ClienteStringID).Add(documento)
                                        End If
                                    End If

                                End If

                            Case FattureRaggruppamentoSelezione.RagioneSocialeCliente
                                Dim ClienteStringID As String
                                Dim MailCliente As String

                                ' Grouped by the business name stored on the document, regardless
                                ' of client code.
                                ClienteStringID = documento.ClienteRagioneSociale
                                If Not DocumentiToPrintDictionary.ContainsKey(ClienteStringID) Then DocumentiToPrintDictionary.Add(ClienteStringID, New List(Of DocumentoClass))

                                If HasEmailSelection = "ALL" Then
                                    DocumentiToPrintDictionary(ClienteStringID).Add(documento)
                                Else
                                    MailCliente = GestioneClienti.GetCliente_ByRagioneSociale(documento.ClienteRagioneSociale).MailFatture

                                    If (HasEmailSelection = "YES" AndAlso MailCliente.Length > 0) OrElse (HasEmailSelection = "NO" AndAlso MailCliente.Length = 0) Then
                                        DocumentiToPrintDictionary(ClienteStringID).Add(documento)
                                    End If
                                End If

                            Case FattureRaggruppamentoSelezione.AmministratoreCliente
                                ' The key starts with the document's year and number, so documents
                                ' differing in either get separate groups; the suffix names the
                                ' administrator or the client.
                                Dim ClienteStringID As String = documento.Data.Year.ToString & "-" & documento.Numero.ToString & "-"

                                Dim AmministratoreDescrizione As String

                                ' The client is looked up by code; a Codice above zero shows it
                                ' was found.
                                Dim ClienteDati As ClienteClass = GestioneClienti.GetCliente_ByCodice(documento.ClienteCodice)


                                If ClienteDati.Codice > 0 Then
                                    ' The administrator's description is used when the client has
                                    ' one and it is not empty; otherwise the client's business
                                    ' name.
                                    If ClienteDati.AmministratoreID > 0 Then
                                        AmministratoreDescrizione = GestioneAmministratori.GetAmministratore_ByParameter(ClienteDati.AmministratoreID, "", "", "", "", "").Descrizione
                                        If AmministratoreDescrizione.Length > 0 Then
                                            ClienteStringID = ClienteStringID & AmministratoreDescrizione
                                        Else
                                            ClienteStringID = ClienteStringID & ClienteDati.RagioneSociale
                                        End If
                                    Else
                                        ClienteStringID = ClienteStringID & ClienteDati.RagioneSociale
                                    End If

                                Else
                                    ' With no client found, the administrator ID stored on the
                                    ' document is tried instead.
                                    If documento.AmministratoreID > 0 Then
                                        AmministratoreDescrizione = GestioneAmministratori.GetAmministratore_ByParameter(documento.AmministratoreID, "", "", "", "", "").Descrizione
                                        If AmministratoreDescrizione.Length > 0 Then
                                            ClienteStringID = ClienteStringID & AmministratoreDescrizione
                                        Else
                                            ClienteStringID = ClienteStringID & ClienteDati.RagioneSociale
                                        End If
                                    Else
                                        ClienteStringID = ClienteStringID & ClienteDati.RagioneSociale
                                    End If

                                End If

                                ' This grouping applies no email filter; every matching document
                                ' is added.
                                If Not DocumentiToPrintDictionary.ContainsKey(ClienteStringID) Then DocumentiToPrintDictionary.Add(ClienteStringID, New List(Of DocumentoClass))

                                DocumentiToPrintDictionary(ClienteStringID).Add(documento)


                            Case FattureRaggruppamentoSelezione.Singola
                                ' Clients with a code are keyed by their administrator's
                                ' description, falling back to the client code as text, so
                                ' documents of one client, or of clients sharing an administrator,
                                ' end up together.
                                If documento.ClienteCodice > 0 Then
                                    Dim TestoEmail As String = String.Empty
                                    Dim Cliente As ClienteClass = GestioneClienti.GetCliente_ByCodice(documento.ClienteCodice)
                                    Dim Amministratore As AmministratoreClass = New AmministratoreClass
                                    If Cliente.AmministratoreID > 0 Then
                                        Amministratore = GestioneAmministratori.GetAmministratore_ByParameter(Cliente.AmministratoreID, "", "", "", "", "")
                                        TestoEmail = Amministratore.Descrizione
                                    End If

                                    If TestoEmail.Length = 0 Then TestoEmail = documento.ClienteCodice.ToString

                                    If Not DocumentiToPrintDictionary.ContainsKey(TestoEmail) Then DocumentiToPrintDictionary.Add(TestoEmail, New List(Of DocumentoClass))

                                    If HasEmailSelection = "ALL" Then
                                        DocumentiToPrintDictionary(TestoEmail).Add(documento)
                                    Else
                                        ' Here the email test uses the administrator's Mail
                                        ' instead of the client's MailFatture; without an
                                        ' administrator the default AmministratoreClass instance
                                        ' is tested.
                                        Dim AmministratoreMail As String = Amministratore.Mail
                                        If (HasEmailSelection = "YES" AndAlso AmministratoreMail.Length > 0) OrElse (HasEmailSelection = "NO" AndAlso AmministratoreMail.Length = 0) Then DocumentiToPrintDictionary(TestoEmail).Add(documento)
                                    End If

                                Else
                                    Dim ClienteStringID As String
                                    Dim MailCliente As String

                                    ' Documents without a client code are keyed by the business
                                    ' name stored on them, and the email test uses the client
                                    ' found by that name.
                                    ClienteStringID = documento.ClienteRagioneSociale

                                    If Not DocumentiToPrintDictionary.ContainsKey(ClienteStringID) Then DocumentiToPrintDictionary.Add(ClienteStringID, New List(Of DocumentoClass))

                                    If HasEmailSelection = "ALL" Then
                                        DocumentiToPrintDictionary(ClienteStringID).Add(documento)
                                    Else
                                        MailCliente = GestioneClienti.GetCliente_ByRagioneSociale(documento.ClienteRagioneSociale).MailFatture

                                        If (HasEmailSelection = "YES" AndAlso MailCliente.Length > 0) OrElse (HasEmailSelection = "NO" AndAlso MailCliente.Length = 0) Then
                                            DocumentiToPrintDictionary(ClienteStringID).Add(documento)
                                        End If
                                    End If

                                End If

                            Case Else
                        End Select
                    End If

                Next

                ' The PDF files written in this run, so that each group keeps its own file.
                Dim FilePdfScritti As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                ' Carico per ogni documento del dictionary il report specifico
                For Each KeyDocumento As String In DocumentiToPrintDictionary.Keys
                    ' Groups emptied by the email filter produce no report.
                    If DocumentiToPrintDictionary(KeyDocumento).Count > 0 Then

                        Dim NomeReport As String = "FATTURE"

                        ' A fresh report object per group; it is disposed after its dialog closes.
                        Dim CurrentReport As New ReportConfig_New
                        ' Each report receives its own copy of the group's list.
                        Dim DocumentiReport As New List(Of DocumentoClass)
                        For Each docToAdd As DocumentoClass In DocumentiToPrintDictionary(KeyDocumento)
                            DocumentiReport.Add(docToAdd)
                        Next
                        With CurrentReport
                            ' Report
                            .ConfigurazioniSoftware = ConfigurazioniSoftware
                            .ReportName = NomeReport
                            .VisualizzaPagamenti = VisualizzaPagamenti
                            .GestionePagamenti = GestionePagamenti
                            .DocumentiToPrint = DocumentiReport

                            ' The same payment dictionaries are passed to every report; they are
                            ' filled once per form, not per report.
                            .PagamentiScadutiList = PagamentiScadutiList
                            .PagamentiSituazioneList = PagamentiSituazioneList

                            Select Case e.Button.Tag.ToString
                                Case "VIDEO"
                                    ' Preparo il Report alla visualizzazione a video
                                    .TipoDiStampa = ReportConfig_New.valTipoDiStampa.Preview
                                Case "PDF"
                                    ' The file name is the group key made valid and cut to 30
                                    ' characters. A key whose first 30 valid characters match an
                                    ' earlier one's gets its number among the files of this run, so no
                                    ' group overwrites another's file. No separator is inserted, so
                                    ' PercorsoSalvataggio is expected to end with one.
                                    Dim NomeFileValido As String = FunzioniFiles.File.GetValidName(KeyDocumento)
                                    ' Worked case: a valid key of 35 characters keeps its first 30
                                    ' before .pdf is added.
                                    If NomeFileValido.Length > 30 Then
                                        .FileName = PercorsoSalvataggio & NomeFileValido.Substring(0, 30) & ".pdf"
                                    Else
                                        .FileName = PercorsoSalvataggio & NomeFileValido & ".pdf"
                                    End If
                                    .FileName = FunzioniFiles.File.GetUnusedName(.FileName, FilePdfScritti)
                                    .TipoDiStampa = ReportConfig_New.valTipoDiStampa.PrintToPdf
                                    ' PDF output runs minimized, since nothing needs to be shown
                                    ' on screen.
                                    .WindowState = FormWindowState.Minimized

                                Case Else
                                    ' Preparo il Report alla stampa
                                    .TipoDiStampa = ReportConfig_New.valTipoDiStampa.PrintToPrinter
                            End Select

                            ' Visualizzo il Report (include il caricamento dei dati)
                            .ShowDialog()


                            ' Controls are cleared and the report disposed before the next group
                            ' is processed.
                            .Controls.Clear()
                            .Dispose()
                        End With
                        CurrentReport = Nothing

                    End If
                Next


                ' The wait cursor set at the start is restored only after all reports have been
                ' produced.
                Cursor = Cursors.Default

                ' After PDF output the user is told where the files were written.
                If e.Button.Tag.ToString = "PDF" Then MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(197) & Environment.NewLine & PercorsoSalvataggio, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Information)


            Case "HELP"
                With ConfigurazioniSoftware
                    If .CurrentOptions.LinguaUtente = "ITALIANO" Then
                        .Help_Avvia("Ristampa Fatture")
                    Else
                        .Help_Avvia("Reprint Invoices")
                    End If
                End With

            Case "OPZIONI"
                Dim OpzioniForm As New Opzioni
                OpzioniForm.ConfigurazioniSoftware = ConfigurazioniSoftware
                OpzioniForm.VisualizzaPagamenti = VisualizzaPagamenti
                OpzioniForm.ShowDialog()

                ' Loads the payment situation if the options dialog has just enabled it and
                ' nothing is loaded yet; an empty dictionary also means an earlier load found no
                ' payments, in which case loading runs again.
                If VisualizzaPagamenti AndAlso ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_StampaSituazione AndAlso PagamentiScadutiList.Count = 0 Then
                    Me.Cursor = Cursors.WaitCursor
                    GetSituazionePagamenti()
                    Me.Cursor = Cursors.Default
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Fills the two per-client payment dictionaries from stored payments; entries are only added,
    ''' never cleared, so calling it twice without emptying them would fail on duplicate client IDs.
    ''' </summary>
    Private Sub GetSituazionePagamenti()
        ' Reperisco gli anni definiti per cercare gli inserimenti non pagati/scaduti
        Dim AnniDefiniti As List(Of Integer) = ConfigurazioniSoftware.GetAnniDefiniti
        ' With no defined years nothing is loaded and both dictionaries stay empty.
        If AnniDefiniti.Count > 0 Then
            DateAdd(DateInterval.Month, -ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamentiPerMesi, Now)
            ' The range runs from the last entry of the defined years minus two up to the current
            ' month and year; the meaning of the remaining arguments lies with
            ' GestionePagamenti.Load.
            Dim PagamentiScadutiTrovati As List(Of PagamentoClass) = GestionePagamenti.Load(1, AnniDefiniti(AnniDefiniti.Count - 1) - 2, Now.Month, Now.Year, True, 0)
            For Each itmSituazione As PagamentoClass In PagamentiScadutiTrovati
                ' Both dictionaries get their entry together, so testing only one of them is
                ' enough; each client starts with status 0 and an empty list.
                If Not PagamentiSituazioneList.ContainsKey(itmSituazione.ClienteID) Then
                    PagamentiScadutiList.Add(itmSituazione.ClienteID, New List(Of PagamentoClass))
                    PagamentiSituazioneList.Add(itmSituazione.ClienteID, 0)
                End If

                If Not itmSituazione.Pagato Then
                    ' A payment counts as overdue when at least GiorniInsoluti days have passed
                    ' since its due date: due 40 days ago with a threshold of 30 gives 40 >= 30,
                    ' so it is added and the client's status becomes 2.
                    If DateDiff(DateInterval.Day, itmSituazione.DataScadenza, Now.Date) >= ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_GiorniInsoluti Then
                        PagamentiScadutiList(itmSituazione.ClienteID).Add(itmSituazione)
                        PagamentiSituazioneList(itmSituazione.ClienteID) = 2
                    End If
                End If
            Next
        End If
    End Sub
#End Region

End Class
