' Edits one customer's antenna and router installation record in a dialog. Form_Load reads
' ConfigurazioniSoftware and AntennaImpianto, so the caller must set both before the form loads.
' It then builds the controls panel by panel, fills them from the record, and calls
' ConfiguraOggetti to size and centre the window. The visual order comes from the PosizioneRiga
' values, not from the panel names: panelRow1, 6, 4, 3, 2, 5, 7, then the notes and the buttons.
' OK rebuilds AntennaImpianto from the controls, sets HasSaved and closes, while Annulla only
' closes. An all-default Date (New Date()) stands for "no date" when the form loads and, for the
' IP TV and VoIP dates, when it saves.
Imports Configurazioni

Public Class GestioneAntennaImpianto
    Inherits Configurazioni.MyForm
#Region "Dichiarazioni"
    ''' <summary>
    ''' Must be assigned before the form loads. Form_Load uses it at once for the title, the
    ''' descriptions and the layout, and passes it to GestioneAntenneImpianti.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

#Region "Oggetti principali"
    ''' <summary>
    ''' Because the declaration uses As New with a list of names, each panel gets its own instance.
    ''' The names do not set the on-screen order. Form_Load chains PosizioneRiga so that panelRow1
    ''' is row 1, panelRow6 row 2, panelRow4 row 3, panelRow3 row 4, panelRow2 row 5, panelRow5 row
    ''' 6 and panelRow7 row 7. The last three panels listed are nested inside panelRow7.
    ''' </summary>
    Private ReadOnly panelRow1, panelRow2, panelRow3, panelRow4, panelRow5, panelRow6, panelRow7, panelRow7_1, panelRow7_1_Portabilita, panelRow7_2 As New MyPanel
#End Region

#Region "panelRow1"
    ''' <summary>
    ''' txtID is a hidden label. It carries the record ID as text from Form_Load to btnOK_Click,
    ''' where Integer.Parse turns it back into a number.
    ''' </summary>
    Private ReadOnly txtID, lblCliente As New MyLabel
    ''' <summary>
    ''' Public so the caller can supply the customer text. Form_Load never assigns its Text; it only
    ''' places and sizes it.
    ''' </summary>
    Public ReadOnly txtCliente As New MyLabel
#End Region

#Region "panelRow6"
    Private ReadOnly lblIndirizzo, lblCap, lblCitta, lblProvincia As New MyLabel
    Private ReadOnly txtIndirizzo, txtCap, txtCitta, txtProvincia As New MyTextBox
#End Region

#Region "panelRow2"
    ''' <summary>
    ''' Antenna controls go on the first line of panelRow2 and router controls on the second; the
    ''' router widths copy the antenna widths so the columns line up.
    ''' </summary>
    Private ReadOnly lblAntennaModello, lblAntennaMac, lblAntennaSeriale, lblAntennaBts As New MyLabel
    Private ReadOnly txtAntennaMac, txtAntennaSeriale As New MyTextBox
    Private ReadOnly cmbAntennaModello, cmbAntennaBts As New MyComboBox
    Private ReadOnly lblRouterModello, lblRouterMac, lblRouterSeriale, lblRouterSeriale2, lblRouterCella As New MyLabel
    Private ReadOnly txtRouterMac, txtRouterSeriale, txtRouterSeriale2 As New MyTextBox
    Private ReadOnly cmbRouterModello, cmbRouterCella As New MyComboBox
#End Region

#Region "panelRow3"
    ''' <summary>
    ''' Installation, activation and expiry pickers in panelRow3; changing the activation date
    ''' recomputes the expiry through txtDataAttivazione_TextChanged.
    ''' </summary>
    Private ReadOnly lblDataInstallazione, lblDataAttivazione, lblDataScadenza As New MyLabel
    Private ReadOnly txtDataInstallazione, txtDataAttivazione, txtDataScadenza As New MyDateBox
#End Region

#Region "panelRow4"
    Private ReadOnly lblDataContratto As New MyLabel
    Private ReadOnly txtDataContratto As New MyDateBox

    Private ReadOnly lblContrattoTipo, lblLineaTipo As New MyLabel
    Private ReadOnly txtContrattoTipo As New MyTextBox
    Private ReadOnly cmbLineaTipo As New MyComboBox

#End Region

#Region "panelRow5"
    ''' <summary>
    ''' In panelRow5 only the two IP TV date pickers use the empty custom format; the IP TV serial
    ''' and the static IP are plain text.
    ''' </summary>
    Private ReadOnly lblIpStatico, lblHasIpTv, lblIpTvSeriale, lblIpTvDataAttivazione, lblIpTvDataScadenza As New MyLabel
    Private ReadOnly chkHasIpTv As New MyCheckBox
    Private ReadOnly txtIpTvSeriale As New MyTextBox
    Private ReadOnly cmbIpStatico As New MyComboBox
    Private ReadOnly txtIpTvDataAttivazione, txtIpTvDataScadenza As New MyDateBox
#End Region

#Region "panelRow7"
    ''' <summary>
    ''' Number-porting fields, placed in panelRow7_1_Portabilita.
    ''' </summary>
    Private ReadOnly lblHasVoip, lblVoipNumeroProvenienza, lblVoipOperatoreProvenienza, lblVoipCodiceMigrazione As New MyLabel
    Private ReadOnly txtVoipNumeroProvenienza, txtVoipCodiceMigrazione As New MyTextBox
    Private ReadOnly cmbVoipOperatoreProvenienza As New MyComboBox

    ''' <summary>
    ''' VoIP account fields, placed in panelRow7_2 on the second line of the VoIP group.
    ''' </summary>
    Private ReadOnly lblVoipUserID, lblVoipPassword, lblVoipDataAttivazione As New MyLabel
    Private ReadOnly txtVoipUserID, txtVoipPassword As New MyTextBox
    Private ReadOnly txtVoipDataAttivazione As New MyDateBox
    Private ReadOnly lblVoipTipoApparecchio As New MyLabel
    Private ReadOnly cmbVoipTipoApparecchio As New MyComboBox
#End Region

    Private ReadOnly lblNote As New MyLabel
    Private ReadOnly txtNote As New MyTextBox

    Private ReadOnly tlbStandard As New MyToolBar, tlbBtnHelp As New MyToolBarButton
    Private ReadOnly btnOK, btnAnnulla As New MyButton

    ''' <summary>
    ''' Gets ConfigurazioniSoftware in Form_Load, before any GetValoriPresenti call fills the combo
    ''' boxes.
    ''' </summary>
    Private ReadOnly GestioneAntenneImpianti As New AntenneImpianti
    ''' <summary>
    ''' Stays False unless btnOK_Click runs. After the dialog closes, this flag is what separates a
    ''' saved edit from Annulla or a plain window close.
    ''' </summary>
    Public Property HasSaved As Boolean = False
    ''' <summary>
    ''' Serves as both input and output. Form_Load fills the controls from it, and btnOK_Click
    ''' replaces it with a new instance built from the controls.
    ''' </summary>
    Public Property AntennaImpianto As New AntennaImpiantoClass
#End Region

#Region "Routine evento"
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Handlers are attached here rather than with Handles clauses. The activation TextChanged
        ' handler is hooked before the saved dates are loaded, which is why txtDataScadenza is
        ' filled after txtDataAttivazione further down.
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler txtDataAttivazione.TextChanged, AddressOf txtDataAttivazione_TextChanged

        ' These three pickers are the only ones that can show the empty custom format. Picking a
        ' value in any of them switches it back to Short, and Short is what btnOK_Click checks
        ' before it saves the date.
        AddHandler txtIpTvDataAttivazione.ValueChanged, AddressOf txtDate_Selecting
        AddHandler txtIpTvDataScadenza.ValueChanged, AddressOf txtDate_Selecting
        AddHandler txtVoipDataAttivazione.ValueChanged, AddressOf txtDate_Selecting

        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' Keeps the form hidden while the controls are created and while ConfiguraOggetti sizes
        ' and centres it. The form is shown again at the end of this method.
        Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            ' The title is description 1345 followed, in brackets, by the version label and the
            ' application version.
            Text = .DescrizioniInLingua(1345) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        ' Must come before the GetValoriPresenti calls below, which run on this object.
        GestioneAntenneImpianti.ConfigurazioniSoftware = ConfigurazioniSoftware

        #Region "tlb Standard"
        ' The toolbar holds a single Help button. tlbStandard_ButtonClick dispatches on its Tag,
        ' "HELP".
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)

            .ImageList = ConfigurazioniSoftware.imlStandard

            ' The image key is looked up in ConfigurazioniSoftware.imlStandard, which was assigned
            ' as the toolbar's ImageList just above.
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With

            Controls.Add(tlbStandard)
        End With
        #End Region

        #Region "panelRow1"
        panelRow1.PosizioneRiga = 1
        Controls.Add(panelRow1)

        ' Hidden, and its text is the only place the ID is kept until btnOK_Click builds the new
        ' record.
        With txtID
            .Text = AntennaImpianto.ID.ToString()
            .Visible = False
            panelRow1.Controls.Add(txtID)
        End With

        With lblCliente
            .IndiceDescrizione = 68 'Cliente
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelRow1.Controls.Add(lblCliente)
        End With

        With txtCliente
            .PosizioneRiga = lblCliente.PosizioneRiga
            .PosizioneColonna = lblCliente.PosizioneColonna + 1
            .AutoSize = False
            ' Widths are fractions of the screen width. For example, 1920 × 0.4 gives 768 pixels;
            ' the other fields use the same scheme with smaller fractions.
            .Width = My.Computer.Screen.Bounds.Width * 0.4
            panelRow1.Controls.Add(txtCliente)
        End With
#End Region

        #Region "panelRow6"
        ' Each top-level panel's row is the previous panel's row plus one, so panelRow6 becomes
        ' row 2, directly under panelRow1.
        panelRow6.PosizioneRiga = panelRow1.PosizioneRiga + 1
        Controls.Add(panelRow6)

        With lblIndirizzo
            .IndiceDescrizione = 1363 'Indirizzo
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelRow6.Controls.Add(lblIndirizzo)
        End With

        With txtIndirizzo
            .PosizioneRiga = lblIndirizzo.PosizioneRiga
            .PosizioneColonna = lblIndirizzo.PosizioneColonna + 1
            .Definisci_MaxLenght(300)
            .Width = My.Computer.Screen.Bounds.Width * 0.3
            .Text = AntennaImpianto.Indirizzo
            panelRow6.Controls.Add(txtIndirizzo)
        End With

        With lblCap
            .IndiceDescrizione = 13 'Cap
            .PosizioneRiga = lblIndirizzo.PosizioneRiga
            ' Inside a panel, each column follows the control to its left. Here that gives the
            ' address label and box columns 1 and 2, Cap 3 and 4, Città 5 and 6, and Provincia 7
            ' and 8.
            .PosizioneColonna = txtIndirizzo.PosizioneColonna + 1
            panelRow6.Controls.Add(lblCap)
        End With

        With txtCap
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = lblCap.PosizioneColonna + 1
            .Definisci_MaxLenght(10)
            .Width = My.Computer.Screen.Bounds.Width * 0.08
            .Text = AntennaImpianto.Cap
            panelRow6.Controls.Add(txtCap)
        End With

        With lblCitta
            .IndiceDescrizione = 14 'Città
            .PosizioneRiga = lblIndirizzo.PosizioneRiga
            .PosizioneColonna = txtCap.PosizioneColonna + 1
            panelRow6.Controls.Add(lblCitta)
        End With

        With txtCitta
            .PosizioneRiga = lblCitta.PosizioneRiga
            .PosizioneColonna = lblCitta.PosizioneColonna + 1
            .Definisci_MaxLenght(100)
            .Width = My.Computer.Screen.Bounds.Width * 0.15
            .Text = AntennaImpianto.Citta
            panelRow6.Controls.Add(txtCitta)
        End With

        With lblProvincia
            .IndiceDescrizione = 15 'Provincia
            .PosizioneRiga = lblIndirizzo.PosizioneRiga
            .PosizioneColonna = txtCitta.PosizioneColonna + 1
            panelRow6.Controls.Add(lblProvincia)
        End With

        With txtProvincia
            .PosizioneRiga = lblProvincia.PosizioneRiga
            .PosizioneColonna = lblProvincia.PosizioneColonna + 1
            .Definisci_MaxLenght(10)
            .Width = My.Computer.Screen.Bounds.Width * 0.08
            .Text = AntennaImpianto.Provincia
            panelRow6.Controls.Add(txtProvincia)
        End With
        #End Region

        #Region "panelRow4"
        panelRow4.PosizioneRiga = panelRow6.PosizioneRiga + 1
        Controls.Add(panelRow4)

        With lblDataContratto
            .IndiceDescrizione = 1364 'Data Contratto
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelRow4.Controls.Add(lblDataContratto)
        End With

        With txtDataContratto
            .PosizioneRiga = lblDataContratto.PosizioneRiga
            .PosizioneColonna = lblDataContratto.PosizioneColonna + 1
            ' New Date() is 1 January 0001 and is read as "no date", so only a real date replaces
            ' the picker's starting value. This picker and the three in panelRow3 are always saved
            ' from Value on OK, unlike the IP TV and VoIP pickers. A record loaded without one of
            ' these dates is therefore saved with whatever the picker shows.
            If Not (AntennaImpianto.DataContratto = New Date()) Then
                .Value = AntennaImpianto.DataContratto
            End If
        End With
        panelRow4.Controls.Add(txtDataContratto)

        With lblContrattoTipo
            .IndiceDescrizione = 1354
            .PosizioneRiga = txtDataContratto.PosizioneRiga
            .PosizioneColonna = txtDataContratto.PosizioneColonna + 1
            panelRow4.Controls.Add(lblContrattoTipo)
        End With

        With txtContrattoTipo
            .PosizioneRiga = lblContrattoTipo.PosizioneRiga
            .PosizioneColonna = lblContrattoTipo.PosizioneColonna + 1
            .Definisci_MaxLenght(100)
            .Width = My.Computer.Screen.Bounds.Width * 0.2
            .Text = AntennaImpianto.ContrattoCodice
            panelRow4.Controls.Add(txtContrattoTipo)
        End With

        With lblLineaTipo
            .IndiceDescrizione = 1355 'Linea Tipo
            .PosizioneRiga = lblContrattoTipo.PosizioneRiga
            .PosizioneColonna = txtContrattoTipo.PosizioneColonna + 1
            panelRow4.Controls.Add(lblLineaTipo)
        End With

        With cmbLineaTipo
            .PosizioneRiga = lblLineaTipo.PosizioneRiga
            .PosizioneColonna = lblLineaTipo.PosizioneColonna + 1
            .Definisci_MaxLenght(100)
            .Width = My.Computer.Screen.Bounds.Width * 0.2
            .Text = AntennaImpianto.LineaTipo
            ' Text is set from the record before the list is filled. The list items come from
            ' GetValoriPresenti with the key "LineaTipo", and they drive the suggest-and-append
            ' completion as the user types. Every other combo on the form follows this pattern
            ' with its own key.
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            For Each Valore As String In GestioneAntenneImpianti.GetValoriPresenti("LineaTipo")
                .Items.Add(Valore)
            Next
            panelRow4.Controls.Add(cmbLineaTipo)
        End With
        #End Region

        #Region "panelRow3"
        panelRow3.PosizioneRiga = panelRow4.PosizioneRiga + 1
        Controls.Add(panelRow3)

        With lblDataInstallazione
            .IndiceDescrizione = 1361 'Data Installazione
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelRow3.Controls.Add(lblDataInstallazione)
        End With
        With txtDataInstallazione
            .PosizioneRiga = lblDataInstallazione.PosizioneRiga
            .PosizioneColonna = lblDataInstallazione.PosizioneColonna + 1
            If Not (AntennaImpianto.DataInstallazione = New Date()) Then
                .Value = AntennaImpianto.DataInstallazione
            End If
            panelRow3.Controls.Add(txtDataInstallazione)
        End With
        With lblDataAttivazione
            .IndiceDescrizione = 1352 'Data Attivazione
            .PosizioneRiga = lblDataInstallazione.PosizioneRiga
            .PosizioneColonna = txtDataInstallazione.PosizioneColonna + 1
            panelRow3.Controls.Add(lblDataAttivazione)
        End With
        With txtDataAttivazione
            .PosizioneRiga = lblDataAttivazione.PosizioneRiga
            .PosizioneColonna = lblDataAttivazione.PosizioneColonna + 1
            ' Setting this Value can raise txtDataAttivazione_TextChanged, which sets
            ' txtDataScadenza to 24 months later. Because txtDataScadenza is loaded afterwards, a
            ' stored expiry takes priority over the computed one.
            If Not (AntennaImpianto.DataAttivazione = New Date()) Then
                .Value = AntennaImpianto.DataAttivazione
            End If
            panelRow3.Controls.Add(txtDataAttivazione)
        End With
        With lblDataScadenza
            .IndiceDescrizione = 1353 'Data Scadenza
            .PosizioneRiga = lblDataAttivazione.PosizioneRiga
            .PosizioneColonna = txtDataAttivazione.PosizioneColonna + 1
            panelRow3.Controls.Add(lblDataScadenza)
        End With
        With txtDataScadenza
            .PosizioneRiga = lblDataScadenza.PosizioneRiga
            .PosizioneColonna = lblDataScadenza.PosizioneColonna + 1
            ' When the record has no expiry, the picker keeps the value it already holds. That
            ' value is activation plus 24 months if an activation date was just loaded.
            If Not (AntennaImpianto.DataScadenza = New Date()) Then
                .Value = AntennaImpianto.DataScadenza
            End If
            panelRow3.Controls.Add(txtDataScadenza)
        End With
#End Region

        #Region "panelRow2"
        ' panelRow2 is row 5 of the form and holds two lines: the antenna fields on its row 1 and
        ' the router fields on its row 2.
        panelRow2.PosizioneRiga = panelRow3.PosizioneRiga + 1
        Controls.Add(panelRow2)

        With lblAntennaModello
            .IndiceDescrizione = 1346 'Modello
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelRow2.Controls.Add(lblAntennaModello)
        End With

        With cmbAntennaModello
            .PosizioneRiga = lblAntennaModello.PosizioneRiga
            .PosizioneColonna = lblAntennaModello.PosizioneColonna + 1
            .Definisci_MaxLenght(100)
            .Width = My.Computer.Screen.Bounds.Width * 0.12
            .Text = AntennaImpianto.AntennaModello
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            For Each Valore As String In GestioneAntenneImpianti.GetValoriPresenti("AntennaModello")
                .Items.Add(Valore)
            Next
            panelRow2.Controls.Add(cmbAntennaModello)
        End With

        With lblAntennaMac
            .IndiceDescrizione = 1347 'Mac
            .PosizioneRiga = lblAntennaModello.PosizioneRiga
            .PosizioneColonna = cmbAntennaModello.PosizioneColonna + 1
            panelRow2.Controls.Add(lblAntennaMac)
        End With

        With txtAntennaMac
            .PosizioneRiga = lblAntennaMac.PosizioneRiga
            .PosizioneColonna = lblAntennaMac.PosizioneColonna + 1
            .Definisci_MaxLenght(100)
            ' Uses the model combo's width so the MAC, serial and BTS boxes form equal columns;
            ' the router line below reuses these widths to stay aligned.
            .Width = cmbAntennaModello.Width
            .Text = AntennaImpianto.AntennaMac
            ' Typed characters are converted to upper case, as in the other MAC and serial boxes.
            .CharacterCasing = CharacterCasing.Upper
            panelRow2.Controls.Add(txtAntennaMac)
        End With

        With lblAntennaSeriale
            .IndiceDescrizione = 1348 'Seriale
            .PosizioneRiga = lblAntennaModello.PosizioneRiga
            .PosizioneColonna = txtAntennaMac.PosizioneColonna + 1
            panelRow2.Controls.Add(lblAntennaSeriale)
        End With
        With txtAntennaSeriale
            .PosizioneRiga = lblAntennaSeriale.PosizioneRiga
            .PosizioneColonna = lblAntennaSeriale.PosizioneColonna + 1
            .Definisci_MaxLenght(100)
            .Width = cmbAntennaModello.Width
            .Text = AntennaImpianto.AntennaSeriale
            .CharacterCasing = CharacterCasing.Upper
            panelRow2.Controls.Add(txtAntennaSeriale)
        End With

        With lblAntennaBts
            .IndiceDescrizione = 1398 'Bts
            .PosizioneRiga = lblAntennaSeriale.PosizioneRiga
            .PosizioneColonna = txtAntennaSeriale.PosizioneColonna + 1
            panelRow2.Controls.Add(lblAntennaBts)
        End With
        With cmbAntennaBts
            .PosizioneRiga = lblAntennaBts.PosizioneRiga
            .PosizioneColonna = lblAntennaBts.PosizioneColonna + 1
            .Definisci_MaxLenght(25)
            .Width = cmbAntennaModello.Width
            .Text = AntennaImpianto.AntennaBts
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            For Each Valore As String In GestioneAntenneImpianti.GetValoriPresenti("AntennaBts")
                .Items.Add(Valore)
            Next
            panelRow2.Controls.Add(cmbAntennaBts)
        End With
#End Region

        #Region "panelRow2"
        With lblRouterModello
            .IndiceDescrizione = 1349 'Modello Router
            ' One row below the antenna model, in the same column 1, so the router fields start a
            ' second line inside panelRow2.
            .PosizioneRiga = lblAntennaModello.PosizioneRiga + 1
            .PosizioneColonna = lblAntennaModello.PosizioneColonna
            panelRow2.Controls.Add(lblRouterModello)
        End With

        With cmbRouterModello
            .PosizioneRiga = lblRouterModello.PosizioneRiga
            .PosizioneColonna = lblRouterModello.PosizioneColonna + 1
            .Definisci_MaxLenght(100)
            .Width = cmbAntennaModello.Width
            .Text = AntennaImpianto.RouterModello
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            For Each Valore As String In GestioneAntenneImpianti.GetValoriPresenti("RouterModello")
                .Items.Add(Valore)
            Next
            panelRow2.Controls.Add(cmbRouterModello)
        End With

        With lblRouterMac
            .IndiceDescrizione = 1350 'MAC Router
            .PosizioneRiga = lblRouterModello.PosizioneRiga
            .PosizioneColonna = cmbRouterModello.PosizioneColonna + 1
            panelRow2.Controls.Add(lblRouterMac)
        End With
        With txtRouterMac
            .PosizioneRiga = lblRouterMac.PosizioneRiga
            .PosizioneColonna = lblRouterMac.PosizioneColonna + 1
            .Definisci_MaxLenght(100)
            .Width = cmbRouterModello.Width
            .Text = AntennaImpianto.RouterMac
            .CharacterCasing = CharacterCasing.Upper
            panelRow2.Controls.Add(txtRouterMac)
        End With
        With lblRouterSeriale
            .IndiceDescrizione = 1351 'Seriale Router
            .PosizioneRiga = lblRouterModello.PosizioneRiga
            .PosizioneColonna = txtRouterMac.PosizioneColonna + 1
            panelRow2.Controls.Add(lblRouterSeriale)
        End With
        With txtRouterSeriale
            .PosizioneRiga = lblRouterSeriale.PosizioneRiga
            .PosizioneColonna = lblRouterSeriale.PosizioneColonna + 1
            .Definisci_MaxLenght(100)
            .Width = cmbRouterModello.Width
            .Text = AntennaImpianto.RouterSeriale
            .CharacterCasing = CharacterCasing.Upper
            panelRow2.Controls.Add(txtRouterSeriale)
        End With

        With lblRouterCella
            .IndiceDescrizione = 1399
            .PosizioneRiga = lblRouterSeriale.PosizioneRiga
            .PosizioneColonna = txtRouterSeriale.PosizioneColonna + 1
            panelRow2.Controls.Add(lblRouterCella)
        End With
        With cmbRouterCella
            .PosizioneRiga = lblRouterCella.PosizioneRiga
            .PosizioneColonna = lblRouterCella.PosizioneColonna + 1
            .Definisci_MaxLenght(20)
            ' Copies cmbAntennaBts's width so the cell box sits directly under the BTS box.
            .Width = cmbAntennaBts.Width
            .Text = AntennaImpianto.RouterCella
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            For Each Valore As String In GestioneAntenneImpianti.GetValoriPresenti("RouterCella")
                .Items.Add(Valore)
            Next
            panelRow2.Controls.Add(cmbRouterCella)
        End With
#End Region

        #Region "panelRow5"
        panelRow5.PosizioneRiga = panelRow2.PosizioneRiga + 1
        Controls.Add(panelRow5)

        ' panelRow5 is row 6 and holds the static IP and IP TV fields on a single line.
        With lblIpStatico
            .IndiceDescrizione = 1358 '  IP Statico
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelRow5.Controls.Add(lblIpStatico)
        End With
        With cmbIpStatico
            .PosizioneRiga = lblIpStatico.PosizioneRiga
            .PosizioneColonna = lblIpStatico.PosizioneColonna + 1
            .Definisci_MaxLenght(20)
            .Width = My.Computer.Screen.Bounds.Width * 0.12
            .Text = AntennaImpianto.IpStatico
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            For Each Valore As String In GestioneAntenneImpianti.GetValoriPresenti("IpStatico")
                .Items.Add(Valore)
            Next
            panelRow5.Controls.Add(cmbIpStatico)
        End With

        With lblHasIpTv
            .IndiceDescrizione = 1359 '  Ha IP TV
            .PosizioneRiga = lblIpStatico.PosizioneRiga
            .PosizioneColonna = cmbIpStatico.PosizioneColonna + 1
            panelRow5.Controls.Add(lblHasIpTv)
        End With
        With chkHasIpTv
            .PosizioneRiga = lblHasIpTv.PosizioneRiga
            .PosizioneColonna = lblHasIpTv.PosizioneColonna + 1
            .Checked = AntennaImpianto.HasIpTv
            panelRow5.Controls.Add(chkHasIpTv)
        End With

        With lblIpTvSeriale
            .IndiceDescrizione = 1400 'IP TV Seriale
            .PosizioneRiga = lblIpStatico.PosizioneRiga
            .PosizioneColonna = chkHasIpTv.PosizioneColonna + 1
            panelRow5.Controls.Add(lblIpTvSeriale)
        End With
        With txtIpTvSeriale
            .PosizioneRiga = lblIpTvSeriale.PosizioneRiga
            ' The column comes from lblRouterSeriale, which is column 5 just like lblIpTvSeriale.
            ' The box therefore lands in column 6, right after its own label.
            .PosizioneColonna = lblRouterSeriale.PosizioneColonna + 1
            .Definisci_MaxLenght(100)
            .Width = txtAntennaSeriale.Width
            .Text = AntennaImpianto.IpTvSeriale
            panelRow5.Controls.Add(txtIpTvSeriale)
        End With

        With lblIpTvDataAttivazione
            .IndiceDescrizione = 1391 ' Data Attivazione IP TV
            .PosizioneRiga = lblIpStatico.PosizioneRiga
            .PosizioneColonna = txtIpTvSeriale.PosizioneColonna + 1
            panelRow5.Controls.Add(lblIpTvDataAttivazione)
        End With
        With txtIpTvDataAttivazione
            .PosizioneRiga = lblIpTvDataAttivazione.PosizioneRiga
            .PosizioneColonna = lblIpTvDataAttivazione.PosizioneColonna + 1
            ' A real date switches the picker to Short format. Otherwise the picker shows
            ' NoDataValue through a custom format. The picker still holds a Value underneath, but
            ' OK saves it only when the picker is in Short format.
            If Not (AntennaImpianto.IpTvDataAttivazione = New Date()) Then
                .Format = DateTimePickerFormat.Short
                .Value = AntennaImpianto.IpTvDataAttivazione
            Else
                .Text = String.Empty
                .Format = DateTimePickerFormat.Custom
                .CustomFormat = .NoDataValue
            End If
            ' 7% of the screen width; for example, 1920 × 0.07 = 134.4, stored as a whole number
            ' of pixels. txtIpTvDataScadenza copies this width.
            .Width = My.Computer.Screen.Bounds.Width * 0.07
            panelRow5.Controls.Add(txtIpTvDataAttivazione)
        End With

        With lblIpTvDataScadenza
            .IndiceDescrizione = 1360 '  Data Scadenza IP TV
            .PosizioneRiga = lblIpTvDataAttivazione.PosizioneRiga
            .PosizioneColonna = txtIpTvDataAttivazione.PosizioneColonna + 1
            panelRow5.Controls.Add(lblIpTvDataScadenza)
        End With
        With txtIpTvDataScadenza
            .PosizioneRiga = lblIpTvDataScadenza.PosizioneRiga
            .PosizioneColonna = lblIpTvDataScadenza.PosizioneColonna + 1
            ' Same empty-date handling as txtIpTvDataAttivazione above.
            If Not (AntennaImpianto.IpTvDataScadenza = New Date()) Then
                .Format = DateTimePickerFormat.Short
                .Value = AntennaImpianto.IpTvDataScadenza
            Else
                .Text = String.Empty
                .Format = DateTimePickerFormat.Custom
                .CustomFormat = .NoDataValue
            End If
            .Width = txtIpTvDataAttivazione.Width
            panelRow5.Controls.Add(txtIpTvDataScadenza)
        End With
#End Region

        #Region "panelRow7"
        ' panelRow7 (row 7) holds the VoIP group: lblHasVoip on the left, panelRow7_1 and
        ' panelRow7_1_Portabilita on the first line, and panelRow7_2 below. ConfiguraOggetti
        ' positions these inner panels horizontally rather than by column.
        panelRow7.PosizioneRiga = panelRow5.PosizioneRiga + 1
        Controls.Add(panelRow7)

        With lblHasVoip
            .IndiceDescrizione = 1375
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelRow7.Controls.Add(lblHasVoip)
        End With

        With panelRow7_1
            .PosizioneRiga = 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
            panelRow7.Controls.Add(panelRow7_1)
        End With

        With panelRow7_1_Portabilita
            .PosizioneRiga = 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
            panelRow7.Controls.Add(panelRow7_1_Portabilita)
        End With
        ' The porting fields chain their columns from left to right inside
        ' panelRow7_1_Portabilita, as in the other panels.
        With lblVoipNumeroProvenienza
            .IndiceDescrizione = 1392 'Numero Provenienza
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelRow7_1_Portabilita.Controls.Add(lblVoipNumeroProvenienza)
        End With
        With txtVoipNumeroProvenienza
            .PosizioneRiga = lblVoipNumeroProvenienza.PosizioneRiga
            .PosizioneColonna = lblVoipNumeroProvenienza.PosizioneColonna + 1
            .Definisci_MaxLenght(15)
            .Width = My.Computer.Screen.Bounds.Width * 0.08
            .Text = AntennaImpianto.VoipNumeroProvenienza
            panelRow7_1_Portabilita.Controls.Add(txtVoipNumeroProvenienza)
        End With
        With lblVoipOperatoreProvenienza
            .IndiceDescrizione = 1393 'Operatore Provenienza
            .PosizioneRiga = lblVoipNumeroProvenienza.PosizioneRiga
            .PosizioneColonna = txtVoipNumeroProvenienza.PosizioneColonna + 1
            panelRow7_1_Portabilita.Controls.Add(lblVoipOperatoreProvenienza)
        End With
        With cmbVoipOperatoreProvenienza
            .PosizioneRiga = lblVoipOperatoreProvenienza.PosizioneRiga
            .PosizioneColonna = lblVoipOperatoreProvenienza.PosizioneColonna + 1
            .Definisci_MaxLenght(20)
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            .Text = AntennaImpianto.VoipOperatoreProvenienza
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            For Each Valore As String In GestioneAntenneImpianti.GetValoriPresenti("VoipOperatoreProvenienza")
                .Items.Add(Valore)
            Next
            panelRow7_1_Portabilita.Controls.Add(cmbVoipOperatoreProvenienza)
        End With
        With lblVoipCodiceMigrazione
            .IndiceDescrizione = 1394 'Codice Migrazione
            .PosizioneRiga = lblVoipOperatoreProvenienza.PosizioneRiga
            .PosizioneColonna = cmbVoipOperatoreProvenienza.PosizioneColonna + 1
            panelRow7_1_Portabilita.Controls.Add(lblVoipCodiceMigrazione)
        End With
        With txtVoipCodiceMigrazione
            .PosizioneRiga = lblVoipCodiceMigrazione.PosizioneRiga
            .PosizioneColonna = lblVoipCodiceMigrazione.PosizioneColonna + 1
            .Definisci_MaxLenght(20)
            .Width = txtVoipNumeroProvenienza.Width
            .Text = AntennaImpianto.VoipCodiceMigrazione
            panelRow7_1_Portabilita.Controls.Add(txtVoipCodiceMigrazione)
        End With

        #Region "panelRow7_2"
        With panelRow7_2
            ' The row is panelRow7_1's row plus one, so this line sits below the porting fields
            ' inside panelRow7.
            .PosizioneRiga = panelRow7_1.PosizioneRiga + 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
            panelRow7.Controls.Add(panelRow7_2)

            With lblVoipDataAttivazione
                .IndiceDescrizione = 1352 'Data Attivazione
                .PosizioneRiga = 1
                .PosizioneColonna = 1
                panelRow7_2.Controls.Add(lblVoipDataAttivazione)
            End With
            With txtVoipDataAttivazione
                .PosizioneRiga = lblVoipDataAttivazione.PosizioneRiga
                .PosizioneColonna = lblVoipDataAttivazione.PosizioneColonna + 1
                .Width = My.Computer.Screen.Bounds.Width * 0.07
                ' Same empty-date handling as the IP TV pickers. An absent date shows NoDataValue
                ' and is saved back as New Date() unless the user picks a date.
                If Not (AntennaImpianto.VoipDataAttivazione = New Date()) Then
                    .Format = DateTimePickerFormat.Short
                    .Value = AntennaImpianto.VoipDataAttivazione
                Else
                    .Text = String.Empty
                    .Format = DateTimePickerFormat.Custom
                    .CustomFormat = .NoDataValue
                End If
                panelRow7_2.Controls.Add(txtVoipDataAttivazione)
            End With

            With lblVoipUserID
                .IndiceDescrizione = 1377 'User ID
                .PosizioneRiga = lblVoipDataAttivazione.PosizioneRiga
                .PosizioneColonna = txtVoipDataAttivazione.PosizioneColonna + 1
                panelRow7_2.Controls.Add(lblVoipUserID)
            End With
            With txtVoipUserID
                .PosizioneRiga = lblVoipUserID.PosizioneRiga
                .PosizioneColonna = lblVoipUserID.PosizioneColonna + 1
                .Definisci_MaxLenght(10)
                .Width = My.Computer.Screen.Bounds.Width * 0.08
                .Text = AntennaImpianto.VoipUserID
                panelRow7_2.Controls.Add(txtVoipUserID)
            End With
            With lblVoipPassword
                .IndiceDescrizione = 1378 'Password
                .PosizioneRiga = lblVoipUserID.PosizioneRiga
                .PosizioneColonna = txtVoipUserID.PosizioneColonna + 1
                panelRow7_2.Controls.Add(lblVoipPassword)
            End With
            With txtVoipPassword
                .PosizioneRiga = lblVoipPassword.PosizioneRiga
                .PosizioneColonna = lblVoipPassword.PosizioneColonna + 1
                .Definisci_MaxLenght(10)
                .Width = txtVoipUserID.Width
                .Text = AntennaImpianto.VoipPassword
                panelRow7_2.Controls.Add(txtVoipPassword)
            End With

            With lblVoipTipoApparecchio
            .IndiceDescrizione = 1379 'Tipo Apparecchio
            .PosizioneRiga = lblVoipPassword.PosizioneRiga
            .PosizioneColonna = txtVoipPassword.PosizioneColonna + 1
                panelRow7_2.Controls.Add(lblVoipTipoApparecchio)
            End With
            With cmbVoipTipoApparecchio
                .PosizioneRiga = lblVoipTipoApparecchio.PosizioneRiga
                .PosizioneColonna = lblVoipTipoApparecchio.PosizioneColonna + 1
                .Definisci_MaxLenght(20)
                .Width = My.Computer.Screen.Bounds.Width * 0.13
                .Text = AntennaImpianto.VoipTipoApparecchio
                .AutoCompleteSource = AutoCompleteSource.ListItems
                .AutoCompleteMode = AutoCompleteMode.SuggestAppend
                For Each Valore As String In GestioneAntenneImpianti.GetValoriPresenti("VoipTipoApparecchio")
                    .Items.Add(Valore)
                Next
                panelRow7_2.Controls.Add(cmbVoipTipoApparecchio)
            End With
        End With
#End Region
#End Region

#Region "Note"
        With lblNote
            .IndiceDescrizione = 40
            ' The notes row follows panelRow7, so it is row 8. The notes controls are added to the
            ' form directly rather than to a panel.
            .PosizioneRiga = panelRow7.PosizioneRiga + 1
            .PosizioneColonna = 1
            Controls.Add(lblNote)
        End With

        With txtNote
            .PosizioneRiga = lblNote.PosizioneRiga
            .PosizioneColonna = lblNote.PosizioneColonna + 1
            .DataField = "Note"
            ' Multiline, so Enter inserts a line break here. Form_KeyPress excludes this box from
            ' its Enter-to-Tab handling.
            .Multiline = True
            .Definisci_MaxLenght(2000)
            ' Five times the single-line height the box has at this point.
            .Height = .Height * 5
            .Text = AntennaImpianto.Note
            Controls.Add(txtNote)
        End With

#End Region

        #Region "btnOK - btnAnnulla"
        With btnOK
            ' OK and Annulla share row 9. ConfiguraOggetti sets their Left so they sit
            ' right-aligned under the notes box.
            .PosizioneRiga = Me.txtNote.PosizioneRiga + 1
            .IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.OK
            Controls.Add(btnOK)
        End With

        With btnAnnulla
            .PosizioneRiga = btnOK.PosizioneRiga
            .IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla
            Controls.Add(btnAnnulla)
        End With
#End Region

        ' Called only after every control has been added, because it measures the panels and moves
        ' the notes box and buttons.
        ConfiguraOggetti()

        Me.Visible = True

    End Sub

    Private Sub Form_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
        ' Everywhere except the notes box, Enter is turned into a Tab keystroke that moves focus
        ' to the next control.
        If (Not (ActiveControl Is txtNote)) Then
            If e.KeyChar = Chr(Keys.Return) Then
                System.Windows.Forms.SendKeys.Send(Chr(Keys.Tab))
            End If
        End If
    End Sub

    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            ' Opens the same help topics as the toolbar's Help button: the Italian topic when the
            ' user language is "ITALIANO", otherwise the English one.
            Case ConfigurazioniSoftware.Constants.Key.Help
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Gestione Antenne/Impianti")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Facilities Management")
                End If
        End Select
    End Sub

    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' OK and Annulla both call Close, so this runs on every exit. The outcome stays in the
        ' HasSaved and AntennaImpianto properties of the form, not in its controls.
        Dispose()
    End Sub
#End Region

#Region "Routine e function"
    Private Sub ConfiguraOggetti()

        ' Runs first. The arithmetic below relies on the Left, Width, Top and Height values the
        ' panels and controls have after this call.
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        ' Every margin is multiplied by a screen factor. For example, with
        ' Width_FattoreMoltiplicativo at 1.5 the 20-unit margin becomes 30.
        panelRow1.Left = 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        panelRow2.Left = panelRow1.Left
        panelRow3.Left = panelRow1.Left
        panelRow4.Left = panelRow1.Left
        panelRow5.Left = panelRow1.Left
        panelRow6.Left = panelRow1.Left

        panelRow7.Left = panelRow1.Left
        ' panelRow7_1 starts 10 scaled units to the right of lblHasVoip. panelRow7_1_Portabilita
        ' follows it on the same line, and panelRow7_2 is aligned under panelRow7_1.
        panelRow7_1.Left = lblHasVoip.Left + lblHasVoip.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        panelRow7_1_Portabilita.Left = panelRow7_1.Left + panelRow7_1.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        panelRow7_2.Left = panelRow7_1.Left
        ' panelRow7 is made wide enough for the longer of its two inner lines, measured from
        ' lblHasVoip's left offset.
        panelRow7.Width = lblHasVoip.Left + Math.Max(panelRow7_1_Portabilita.Left + panelRow7_1_Portabilita.Width, panelRow7_2.Left + panelRow7_2.Width)
        ' Centres lblHasVoip vertically between the panel top and the bottom of panelRow7_2. For
        ' example, a bottom at 60 and a label height of 16 give Top = (60 − 16) / 2 = 22.
        lblHasVoip.Top = (panelRow7_2.Top + panelRow7_2.Height - lblHasVoip.Height) / 2

        #Region "Larghezza giusta per note"
        ' Larghezza is the rightmost edge of panels 1 to 6; panelRow7 is not included. The notes
        ' box stretches to it, and Annulla's right edge lines up with it. For example, Larghezza
        ' 900 and an 80-wide Annulla give Left 820, and with a factor of 1 an 80-wide OK gets Left
        ' 820 − 80 − 30 = 710.
        Dim Larghezza As Integer = panelRow1.Left + panelRow1.Width
        Larghezza = Math.Max(Larghezza, panelRow2.Left + panelRow2.Width)
        Larghezza = Math.Max(Larghezza, panelRow3.Left + panelRow3.Width)
        Larghezza = Math.Max(Larghezza, panelRow4.Left + panelRow4.Width)
        Larghezza = Math.Max(Larghezza, panelRow5.Left + panelRow5.Width)
        Larghezza = Math.Max(Larghezza, panelRow6.Left + panelRow6.Width)
        txtNote.Width = Larghezza - txtNote.Left
        btnAnnulla.Left = Larghezza - btnAnnulla.Width
        btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        #End Region

        ' The window ends 20 scaled units to the right of Annulla and 45 below it.
        Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' Only panelRow1 is centred, and only after Width is final. For example, a 1000-wide form
        ' and a 400-wide panel give Left 300. Larghezza was measured before this move, so the
        ' notes box and buttons stay where they are.
        panelRow1.Left = (Me.Width - panelRow1.Width) / 2

        #Region "tlb Standard"
        ' Puts the toolbar tooltip at the right edge of the resized window and gives it the
        ' toolbar's height.
        tlbStandard.ToolTip.Left = Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height
        #End Region

        ' Runs last, so the window is centred using its final size.
        CenterToScreen()

    End Sub

    ''' <summary>
    ''' Attached only to the three optional date pickers. Switching to Short shows the chosen date
    ''' and also marks it as set for btnOK_Click.
    ''' </summary>
    Private Sub txtDate_Selecting(sender As Object, e As EventArgs)
        CType(sender, MyDateBox).Format = DateTimePickerFormat.Short
    End Sub
#End Region

#Region "Routine e function per pannello Comandi"
    Private Sub txtDataAttivazione_TextChanged(sender As Object, e As EventArgs)
        ' Computes expiry as activation plus 24 months with DateAdd, which clamps to the end of
        ' the month: 29/02/2024 gives 28/02/2026, and 15/03/2023 gives 15/03/2025. It runs on
        ' every text change of the activation picker, so a later activation edit overwrites an
        ' expiry typed by hand.
        txtDataScadenza.Value = DateAdd(DateInterval.Month, 24, txtDataAttivazione.Value)
    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        ' Closes without touching HasSaved, so it stays False and AntennaImpianto keeps the record
        ' as loaded.
        Close()
    End Sub

    Private Sub tlbStandard_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs)
        ' Reads e.Button.Tag as text; the only case handled is "HELP".
        Select Case e.Button.Tag.ToString
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Gestione Antenne/Impianti")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Facilities Management")
                End If
        End Select
    End Sub
#End Region

#Region "btnOK_Click"
    Private Sub btnOK_Click(sender As Object, e As EventArgs)

        ' The wait cursor is reset to the default just before Close.
        Me.Cursor = Cursors.WaitCursor

        ' Creates a fresh instance, so any property of AntennaImpiantoClass that is not assigned
        ' below does not carry over from the loaded record.
        AntennaImpianto = New AntennaImpiantoClass

        With AntennaImpianto
            ' The ID comes back from the hidden txtID. Its text was set from the loaded record's
            ' ID in Form_Load, so Integer.Parse reads a number it wrote itself.
            .ID = Integer.Parse(txtID.Text)
            .Indirizzo = txtIndirizzo.Text.Trim()
            .Cap = txtCap.Text.Trim()
            .Citta = txtCitta.Text.Trim()
            .Provincia = txtProvincia.Text.Trim()

            .AntennaModello = cmbAntennaModello.Text.Trim()
            .AntennaMac = txtAntennaMac.Text.Trim()
            .AntennaSeriale = txtAntennaSeriale.Text.Trim()
            .AntennaBts = cmbAntennaBts.Text.Trim()
            .RouterModello = cmbRouterModello.Text.Trim()
            .RouterMac = txtRouterMac.Text.Trim()
            .RouterSeriale = txtRouterSeriale.Text.Trim()
            .RouterCella = cmbRouterCella.Text.Trim()

            ' These four dates are read from Value whatever the picker's format, so they are
            ' always saved as real dates.
            .DataInstallazione = txtDataInstallazione.Value.Date
            .DataAttivazione = txtDataAttivazione.Value.Date
            .DataScadenza = txtDataScadenza.Value.Date
            .DataContratto = txtDataContratto.Value.Date
            ' ContrattoCodice, LineaTipo, IpStatico, IpTvSeriale and Note are stored as typed,
            ' without the Trim applied to the other text fields.
            .ContrattoCodice = txtContrattoTipo.Text
            .LineaTipo = cmbLineaTipo.Text

            .IpStatico = cmbIpStatico.Text
            .HasIpTv = chkHasIpTv.Checked
            .IpTvSeriale = txtIpTvSeriale.Text
            ' A picker still in the custom empty format saves New Date(), the same value Form_Load
            ' treats as "no date". Short format means the picker was loaded with, or set to, a
            ' real date.
            .IpTvDataAttivazione = If(txtIpTvDataAttivazione.Format = DateTimePickerFormat.Short, txtIpTvDataAttivazione.Value.Date, New Date())
            .IpTvDataScadenza = If(txtIpTvDataScadenza.Format = DateTimePickerFormat.Short, txtIpTvDataScadenza.Value.Date, New Date())

            .VoipUserID = txtVoipUserID.Text.Trim
            .VoipPassword = txtVoipPassword.Text.Trim
            .VoipDataAttivazione = If(txtVoipDataAttivazione.Format = DateTimePickerFormat.Short, txtVoipDataAttivazione.Value.Date, New Date())
            .VoipTipoApparecchio = cmbVoipTipoApparecchio.Text.Trim
            .VoipNumeroProvenienza = txtVoipNumeroProvenienza.Text.Trim
            .VoipOperatoreProvenienza = cmbVoipOperatoreProvenienza.Text.Trim
            .VoipCodiceMigrazione = txtVoipCodiceMigrazione.Text.Trim

            .Note = txtNote.Text
        End With

        ' Set before Close, so the flag is already in place when FormClosing runs and the caller
        ' regains control.
        HasSaved = True
        Me.Cursor = Cursors.Default
        Close()

    End Sub
#End Region

End Class
