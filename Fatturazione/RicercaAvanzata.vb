' A search window over billing documents. Form_Load builds the filter panels, the toolbar and a
' grouped grid. Each search runs AggiornaGrid, which loads the documents in the chosen date range,
' filters them in memory by client, administrator and document type, fills dtFattureGrid and binds
' a sorted DataView to the grid. The client and administrator filters work through hidden ID
' labels: the combo handlers or the search dialogs write a code there, an empty label means no
' limit, and AggiornaGrid parses whatever the label holds. ConfigurazioniSoftware must be set
' before the form loads, and DefinizioneGrid must run before the sort combo is filled, because the
' sort keys are built from the grid columns' DataField values.
Imports DevComponents.DotNetBar
Imports C1.Win.C1TrueDBGrid

''' <summary>
''' Every control is created when the fields initialise. Form_Load then gives each one a row and
''' column position and adds it to a panel or to the form.
''' </summary>
Public Class RicercaAvanzata
    Inherits Configurazioni.MyForm

    ''' <summary>
    ''' Shared configuration object. Form_Load reads it right away through With
    ''' Me.ConfigurazioniSoftware, so it must be assigned before the form is shown.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    ''' <summary>
    ''' The same instance is handed to the four helper classes in Form_Load and to every modal form
    ''' opened from here, so they all work on one configuration.
    ''' </summary>
    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return Me._ConfigurazioniSoftware
        End Get
        Set(ByVal value As Configurazioni.ConfigurazioniSoftware)
            Me._ConfigurazioniSoftware = value
        End Set
    End Property

    'PANELLO DEI LIMITI DI RICERCA
    Dim panelLimiti_Row1 As New Configurazioni.MyPanel
    Dim panelLimiti_Row2 As New Configurazioni.MyPanel
    Dim panelLimiti_lblDataDa As New Configurazioni.MyLabel
    Dim panelLimiti_lblDataA As New Configurazioni.MyLabel
    ''' <summary>
    ''' The text of these two boxes is not used. AggiornaGrid reads only .Value.Date from them, so
    ''' any time of day is ignored.
    ''' </summary>
    Dim panelLimiti_txtDataDa As New Configurazioni.MyDateBox
    Dim panelLimiti_txtDataA As New Configurazioni.MyDateBox

    'LIMITE PER CLIENTE
    Dim panelLimiti_lblCliente As New Configurazioni.MyLabel
    Dim panelLimiti_lblAmministratore As New Configurazioni.MyLabel
    ''' <summary>
    ''' Bound to the client table with Codice as value. The selected value drives
    ''' panelLimiti_cmbClienteSeleziona_SelectedIndexChanged, which treats -2, positive codes and
    ''' every other value differently.
    ''' </summary>
    Dim panelLimiti_cmbClienteSeleziona As New Configurazioni.MyComboBox
    Dim panelLimiti_cmbAmministratoreSeleziona As New Configurazioni.MyComboBox
    ''' <summary>
    ''' Shows the name of a client picked through the search dialog. It is visible only while the
    ''' combo is on -2.
    ''' </summary>
    Dim panelLimiti_txtClienteSelezionato As New Configurazioni.MyLabel
    ''' <summary>
    ''' Hidden label that holds the client code as text. An empty label means no client limit, and
    ''' AggiornaGrid parses it with Integer.Parse when it is not empty.
    ''' </summary>
    Dim panelLimiti_txtClienteSelezionatoID As New Configurazioni.MyLabel
    Dim panelLimiti_txtAmministratoreSelezionato As New Configurazioni.MyLabel
    ''' <summary>
    ''' Hidden label for the administrator code, with the same rule: empty means no limit, otherwise
    ''' AggiornaGrid compares the parsed integer.
    ''' </summary>
    Dim panelLimiti_txtAmministratoreSelezionatoID As New Configurazioni.MyLabel
    Dim panelLimiti_btnClienteSeleziona As New Configurazioni.MyButton
    Dim panelLimiti_btnAmministratoreSeleziona As New Configurazioni.MyButton
    Dim panelLimiti_lblTipoDocumento As New Configurazioni.MyLabel
    ''' <summary>
    ''' Its values are the string keys FATTURA, PROFORMA, DDT and ALL. AggiornaGrid compares them by
    ''' exact text, both in the row filter and in the column visibility switch.
    ''' </summary>
    Dim panelLimiti_cmbTipoDocumento As New Configurazioni.MyComboBox
    Dim panelLimiti_lblFattureSort As New Configurazioni.MyLabel
    ''' <summary>
    ''' The selected value is a comma-separated column list that goes straight into DataView.Sort.
    ''' Each key must therefore name columns that exist in dtFattureGrid.
    ''' </summary>
    Dim panelLimiti_cmbFattureSort As New Configurazioni.MyComboBox

    'GRID DELLE FATTURE
    Dim gridFatture As New Configurazioni.MyDataGrid
    Dim gridFatture_colData As New Configurazioni.MyDataGridTextColumn
    Dim gridFatture_colID As New Configurazioni.MyDataGridNumericColumn
    Dim gridFatture_colNumero As New Configurazioni.MyDataGridNumericColumn
    Dim gridFatture_colTotale As New Configurazioni.MyDataGridNumericColumn
    Dim gridFatture_colImporti As New Configurazioni.MyDataGridNumericColumn
    Dim gridFatture_colImponibile As New Configurazioni.MyDataGridNumericColumn
    Dim gridFatture_colIva As New Configurazioni.MyDataGridNumericColumn
    Dim gridFatture_colRitenuta As New Configurazioni.MyDataGridNumericColumn
    Dim gridFatture_colCliente As New Configurazioni.MyDataGridTextColumn
    Dim gridFatture_colClienteCodice As New Configurazioni.MyDataGridTextColumn
    Dim gridFatture_colOpen As New Configurazioni.MyDataGridTextColumn
    ''' <summary>
    ''' The three check columns show Boolean flags through image ValueItems built in
    ''' DefinizioneGrid, not through real check boxes.
    ''' </summary>
    Dim gridFatture_colIsNotaCredito As New Configurazioni.MyDataGridCheckBoxColumn
    Dim gridFatture_colIsProForma As New Configurazioni.MyDataGridCheckBoxColumn
    Dim gridFatture_colIsDDT As New Configurazioni.MyDataGridCheckBoxColumn
    ''' <summary>
    ''' The only grouped column. It has no DataField, and it carries the aggregate header and footer
    ''' text.
    ''' </summary>
    Dim gridFatture_colGroupBy As New Configurazioni.MyDataGridTextColumn
    Dim gridFatture_colRiferimento As New Configurazioni.MyDataGridTextColumn
    ''' <summary>
    ''' Backing table for the grid. AggiornaGrid creates its columns on the first call and only
    ''' clears its rows on later calls.
    ''' </summary>
    Dim dtFattureGrid As New DataTable

    'PANNELLO SPECIFICO DEL FORM
    Dim tlbStandard As New Configurazioni.MyToolBar
    Dim tlbBtnHelp As New Configurazioni.MyToolBarButton
    Dim tlbBtnOpzioni As New Configurazioni.MyToolBarButton
    Dim tlbBtnExcel As New Configurazioni.MyToolBarButton
    Dim btnVisualizza As New Configurazioni.MyButton
    Dim btnAnnulla As New Configurazioni.MyButton

    'CLASSI UTILIZZATE NELLA GESTIONE
    Dim GestioneClienti As New Configurazioni.Clienti
    Dim GestioneFatture As New Configurazioni.Fatture
    Dim GestioneAmministratori As New Configurazioni.Amministratori

    ''' <summary>
    ''' Not used by this form itself. It is only passed on to GestioneManuale each time a document
    ''' is opened from the grid.
    ''' </summary>
    Private _VisualizzaPagamenti As Boolean = False
    Public Property VisualizzaPagamenti() As Boolean
        Get
            Return Me._VisualizzaPagamenti
        End Get
        Set(ByVal value As Boolean)
            Me._VisualizzaPagamenti = value
        End Set
    End Property
    Dim GestionePagamenti As New Configurazioni.Pagamenti

    ''' <summary>
    ''' Set to True in AggiornaGrid as soon as a listed document has a reference. Together with the
    ''' RicercaAvanzata_RiferimentoShow option it decides whether the Riferimento column is shown.
    ''' </summary>
    Dim HasRiferimento As Boolean = False

#Region " GESTIONE ATTIVAZIONE FORM "
    ''' <summary>
    ''' Builds the whole form in one pass, in a fixed order. Each position is chained from the
    ''' previous control, the grid must be defined before the sort list is built, and the close
    ''' button needs the grid's row. Any reordering has to keep these dependencies.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The handlers are attached before the combos receive their DataSource, so the selection
        ' handlers may already fire while the combos are being bound.
        AddHandler tlbStandard.ButtonClick, AddressOf Me.tlbStandard_ButtonClick
        AddHandler gridFatture.ButtonClick, AddressOf Me.gridFatture_ButtonClick

        'LIMITI PER CLIENTE
        AddHandler panelLimiti_cmbClienteSeleziona.SelectedIndexChanged, AddressOf Me.panelLimiti_cmbClienteSeleziona_SelectedIndexChanged
        AddHandler panelLimiti_btnClienteSeleziona.Click, AddressOf Me.panelLimiti_btnClienteSeleziona_Click

        'LIMITI PER AMMINISTRATORE
        AddHandler panelLimiti_cmbAmministratoreSeleziona.SelectedIndexChanged, AddressOf Me.panelLimiti_cmbAmministratoreSeleziona_SelectedIndexChanged
        AddHandler panelLimiti_btnAmministratoreSeleziona.Click, AddressOf Me.panelLimiti_btnAmministratoreSeleziona_Click

        'PULSANTI FINALI DEL FORM
        AddHandler btnVisualizza.Click, AddressOf Me.btnVisualizza_Click
        AddHandler btnAnnulla.Click, AddressOf Me.btnAnnulla_Click

        ' The form stays hidden while it is being built and becomes visible only at the end of
        ' Load.
        Me.Visible = False
        With Me.ConfigurazioniSoftware
            '------------------------------------------------------------------------------------------------------------------------
            'OGGETTI STANDARD DEL FORM PER LA LORO DEFINIZIONE
            '------------------------------------------------------------------------------------------------------------------------
            Call .DefinizioneObjStd(Me, "")

            ' The title is description 1003, followed in brackets by the version label and the
            ' application version, separated by a space.
            Me.Text = .DescrizioniInLingua.Item(1003) & " (" & .DescrizioniInLingua.Item(.Constants.StandardDescriptions.Versione) & _
                                                           " " & .Constants.Application.Versione & ")"
        End With

        '------------------------------------------------------------------------------------------------------------------------
        'TOOLBAR DEL FORM
        '------------------------------------------------------------------------------------------------------------------------
        With tlbStandard
            ' Buttons appear in the order they are added: help, Excel, options.
            With .Buttons
                .Add(tlbBtnHelp)
                .Add(tlbBtnExcel)
                .Add(tlbBtnOpzioni)
            End With
            ' The ImageKey values below must exist in imlStandard for the icons to show.
            .ImageList = ConfigurazioniSoftware.imlStandard

            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                ' This Tag is what tlbStandard_ButtonClick switches on. The image key and the Tag
                ' are separate values that happen to have the same text.
                .Tag = "HELP"
            End With
            With tlbBtnExcel
                .ImageKey = "EXCEL"
                .IndiceDescrizione = 847
                .Tag = "EXCEL"
            End With
            With tlbBtnOpzioni
                .ImageKey = "OPZIONI"
                .IndiceDescrizione = 54
                .Tag = "OPZIONI"
            End With
        End With
        Me.Controls.Add(tlbStandard)

        '------------------------------------------------------------------------------------------------------------------------
        'CONFIGURAZIONE DELLE CLASSI
        '------------------------------------------------------------------------------------------------------------------------
        GestioneClienti.ConfigurazioniSoftware = ConfigurazioniSoftware
        ' Each helper gets the configuration before any of its Load calls below. Without it they
        ' would load with an unset configuration.
        GestioneFatture.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestionePagamenti.ConfigurazioniSoftware = ConfigurazioniSoftware

        '------------------------------------------------------------------------------------------------------------------------
        'CARICAMENTO DELLE TABELLE DEI CLIENTI E DEGLI AMMINISTRATORI
        '------------------------------------------------------------------------------------------------------------------------
        GestioneClienti.Load("", False, False, False, 0, False)
        ' The client and administrator helpers are loaded here, before the combos further down ask
        ' them for their data sources.
        GestioneAmministratori.Load(False, False)

        '------------------------------------------------------------------------------------------------------------------------
        'LIMITI DELLA RICERCA
        '------------------------------------------------------------------------------------------------------------------------
        'LIMITE PER DATA
        '------------------------------------------------------------------------------------------------------------------------
        panelLimiti_Row1.PosizioneRiga = 1
        ' Row1 is numbered 1, and each later block takes the previous row plus one: Row2 is 2,
        ' btnVisualizza is 3, the grid is 4 and btnAnnulla is 5.
        Me.Controls.Add(panelLimiti_Row1)

        With panelLimiti_lblDataDa
            .IndiceDescrizione = 1216
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelLimiti_Row1.Controls.Add(panelLimiti_lblDataDa)

        With panelLimiti_txtDataDa
            .PosizioneRiga = panelLimiti_lblDataDa.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblDataDa.PosizioneColonna + 1

            ' The default start is 1 January of the current year.
            .Value = New Date(Now.Date.Year, 1, 1)
        End With
        panelLimiti_Row1.Controls.Add(panelLimiti_txtDataDa)

        With panelLimiti_lblDataA
            .IndiceDescrizione = 1217
            .PosizioneRiga = panelLimiti_lblDataDa.PosizioneRiga
            .PosizioneColonna = panelLimiti_txtDataDa.PosizioneColonna + 1
        End With
        panelLimiti_Row1.Controls.Add(panelLimiti_lblDataA)

        With panelLimiti_txtDataA
            .PosizioneRiga = panelLimiti_lblDataA.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblDataA.PosizioneColonna + 1

            ' The default end is the last day of the current month. For example, a February in a
            ' leap year gives DaysInMonth = 29, so the range ends on the 29th.
            .Value = New Date(Now.Date.Year, Now.Date.Month, Date.DaysInMonth(Now.Date.Year, Now.Date.Month))
        End With
        panelLimiti_Row1.Controls.Add(panelLimiti_txtDataA)

        'LIMITE PER CLIENTE
        '------------------------------------------------------------------------------------------------------------------------
        panelLimiti_Row2.PosizioneRiga = panelLimiti_Row1.PosizioneRiga + 1
        ' Row2 takes row 2. The controls inside it restart their own row and column count from 1.
        Me.Controls.Add(panelLimiti_Row2)

        With panelLimiti_lblCliente
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 956
        End With
        panelLimiti_Row2.Controls.Add(panelLimiti_lblCliente)

        With panelLimiti_cmbClienteSeleziona
            .PosizioneRiga = panelLimiti_lblCliente.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblCliente.PosizioneColonna + 1

            .DropDownStyle = ComboBoxStyle.DropDownList
            ' The width is 20% of the screen width. For example, a 1920-pixel screen gives 384
            ' pixels.
            .Width = My.Computer.Screen.Bounds.Width * 0.2
        End With
        panelLimiti_Row2.Controls.Add(panelLimiti_cmbClienteSeleziona)

        With panelLimiti_cmbClienteSeleziona
            .ValueMember = "Codice"
            .DisplayMember = "RagioneSociale"
            ' ValueMember and DisplayMember are set before DataSource, so the binding picks them
            ' up when the list is attached.
            .DataSource = GestioneClienti.Load("RagioneSociale", True, True, False, 0, True)
            ' Selects the entry whose Codice is -2, which the selection handler treats as picking
            ' a client through the search dialog.
            .SelectedValue = -2
        End With
        ' The ID label is added to the panel only so that it exists as a control. It stays hidden
        ' and just carries the code as text.
        panelLimiti_txtClienteSelezionatoID.Visible = False
        panelLimiti_Row2.Controls.Add(panelLimiti_txtClienteSelezionatoID)

        With panelLimiti_txtClienteSelezionato
            ' With AutoSize off, the label keeps the fixed width of 30% of the screen whatever
            ' name it shows.
            .AutoSize = False
            .PosizioneRiga = panelLimiti_cmbClienteSeleziona.PosizioneRiga
            .PosizioneColonna = panelLimiti_cmbClienteSeleziona.PosizioneColonna + 1

            .Width = My.Computer.Screen.Bounds.Width * 0.3
            .BackgroundStyle.Border = eStyleBorderType.Solid

            ' It starts hidden. The call to the selection handler at the end of Load sets its real
            ' visibility from the combo value.
            .Visible = False
        End With
        panelLimiti_Row2.Controls.Add(panelLimiti_txtClienteSelezionato)

        With panelLimiti_btnClienteSeleziona
            .PosizioneRiga = panelLimiti_txtClienteSelezionato.PosizioneRiga
            .PosizioneColonna = panelLimiti_txtClienteSelezionato.PosizioneColonna + 1

            ' A 30-pixel square button scaled by the screen factors. For example, a factor of 1.5
            ' gives 45 × 45.
            .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            .Image = ConfigurazioniSoftware.imlStandard.Images.Item("TROVA")
            .Visible = False
        End With
        panelLimiti_Row2.Controls.Add(panelLimiti_btnClienteSeleziona)

        'LIMITE PER AMMINISTRATORE
        '------------------------------------------------------------------------------------------------------------------------
        With panelLimiti_lblAmministratore
            ' The administrator controls sit on inner row 2 of Row2, directly under the client
            ' controls, with the same four-column layout.
            .PosizioneRiga = panelLimiti_lblCliente.PosizioneRiga + 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 957
        End With
        panelLimiti_Row2.Controls.Add(panelLimiti_lblAmministratore)

        With panelLimiti_cmbAmministratoreSeleziona
            .PosizioneRiga = panelLimiti_lblAmministratore.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblAmministratore.PosizioneColonna + 1

            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = My.Computer.Screen.Bounds.Width * 0.2
        End With
        panelLimiti_Row2.Controls.Add(panelLimiti_cmbAmministratoreSeleziona)

        With panelLimiti_cmbAmministratoreSeleziona
            .ValueMember = "Codice"
            .DisplayMember = "Descrizione"
            ' Bound like the client combo, with Codice as value and Descrizione as text.
            .DataSource = GestioneAmministratori.Load(True, True)
            ' The -2 value again selects the free pick through the administrator search dialog.
            .SelectedValue = -2
        End With
        panelLimiti_txtAmministratoreSelezionatoID.Visible = False
        panelLimiti_Row2.Controls.Add(panelLimiti_txtAmministratoreSelezionatoID)

        With panelLimiti_txtAmministratoreSelezionato
            .AutoSize = False
            .PosizioneRiga = panelLimiti_cmbAmministratoreSeleziona.PosizioneRiga
            .PosizioneColonna = panelLimiti_cmbAmministratoreSeleziona.PosizioneColonna + 1

            .Width = My.Computer.Screen.Bounds.Width * 0.3
            .BackgroundStyle.Border = eStyleBorderType.Solid

            .Visible = False
        End With
        panelLimiti_Row2.Controls.Add(panelLimiti_txtAmministratoreSelezionato)

        With panelLimiti_btnAmministratoreSeleziona
            .PosizioneRiga = panelLimiti_txtAmministratoreSelezionato.PosizioneRiga
            .PosizioneColonna = panelLimiti_txtAmministratoreSelezionato.PosizioneColonna + 1

            .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            .Image = ConfigurazioniSoftware.imlStandard.Images.Item("TROVA")
            .Visible = False
        End With
        panelLimiti_Row2.Controls.Add(panelLimiti_btnAmministratoreSeleziona)

        'TIPO DI DOCUMENTO
        '------------------------------------------------------------------------------------------------------------------------
        Dim GenericList_cmbTipoDocumento As New List(Of Configurazioni.GenericListClass)
        ' The four document-type entries are built one by one. The key is the value compared in
        ' AggiornaGrid, and the description is the text the user sees.
        Dim GenericList_cmbTipoDocumento_Class As Configurazioni.GenericListClass
        GenericList_cmbTipoDocumento_Class = New Configurazioni.GenericListClass
        With GenericList_cmbTipoDocumento_Class
            .Key = "FATTURA"
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua.Item(1027)
        End With
        GenericList_cmbTipoDocumento.Add(GenericList_cmbTipoDocumento_Class)
        GenericList_cmbTipoDocumento_Class = New Configurazioni.GenericListClass
        With GenericList_cmbTipoDocumento_Class
            .Key = "PROFORMA"
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua.Item(1028)
        End With
        GenericList_cmbTipoDocumento.Add(GenericList_cmbTipoDocumento_Class)
        GenericList_cmbTipoDocumento_Class = New Configurazioni.GenericListClass
        With GenericList_cmbTipoDocumento_Class
            .Key = "DDT"
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua.Item(1413)
        End With
        GenericList_cmbTipoDocumento.Add(GenericList_cmbTipoDocumento_Class)
        GenericList_cmbTipoDocumento_Class = New Configurazioni.GenericListClass
        With GenericList_cmbTipoDocumento_Class
            ' ALL skips the type test in AggiornaGrid and leaves all three flag columns visible.
            .Key = "ALL"
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua.Item(1029)
        End With
        GenericList_cmbTipoDocumento.Add(GenericList_cmbTipoDocumento_Class)
        With panelLimiti_lblTipoDocumento
            .PosizioneRiga = panelLimiti_lblDataDa.PosizioneRiga
            ' Continues Row1 after the end date, which sits in column 4, so the type label goes in
            ' column 5 and its combo in column 6.
            .PosizioneColonna = panelLimiti_txtDataA.PosizioneColonna + 1
            .IndiceDescrizione = 1026
        End With
        panelLimiti_Row1.Controls.Add(panelLimiti_lblTipoDocumento)

        With panelLimiti_cmbTipoDocumento
            .PosizioneRiga = panelLimiti_lblTipoDocumento.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblTipoDocumento.PosizioneColonna + 1

            .DropDownStyle = ComboBoxStyle.DropDownList
            ' 12% of the screen width, the same as the sort combo.
            .Width = My.Computer.Screen.Bounds.Width * 0.12

            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            ' Binds to the list, so SelectedValue returns the Key string of the chosen entry.
            .DataSource = GenericList_cmbTipoDocumento
        End With
        panelLimiti_Row1.Controls.Add(panelLimiti_cmbTipoDocumento)

        'ORDINAMENTI DELLE FATTURE
        '------------------------------------------------------------------------------------------------------------------------
        With panelLimiti_lblFattureSort
            .PosizioneRiga = panelLimiti_lblTipoDocumento.PosizioneRiga
            ' The sort label and combo take columns 7 and 8 of Row1.
            .PosizioneColonna = panelLimiti_cmbTipoDocumento.PosizioneColonna + 1
            .IndiceDescrizione = 1147
        End With
        panelLimiti_Row1.Controls.Add(panelLimiti_lblFattureSort)

        With panelLimiti_cmbFattureSort
            .PosizioneRiga = panelLimiti_lblFattureSort.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblFattureSort.PosizioneColonna + 1

            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = My.Computer.Screen.Bounds.Width * 0.12
        End With
        panelLimiti_Row1.Controls.Add(panelLimiti_cmbFattureSort)

        'BOTTONE PER LA VISUALIZZAZIONE DEGLI OGGETTI
        '------------------------------------------------------------------------------------------------------------------------
        With btnVisualizza
            .IndiceDescrizione = 811
            ' The search button goes on the row after Row2, which is row 3. DefinizioneGrid later
            ' places the grid one row below it.
            .PosizioneRiga = panelLimiti_Row2.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnVisualizza)

        '------------------------------------------------------------------------------------------------------------------------
        'DEFINIZIONE DELLA GRIGLIA DELLE FATTURE
        '------------------------------------------------------------------------------------------------------------------------
        Call DefinizioneGrid()

        '------------------------------------------------------------------------------------------------------------------------
        'COMBO DI SELEZIONE DELL'ORDINAMENTO DELLE FATTURE
        '------------------------------------------------------------------------------------------------------------------------
        Dim FattureSort As New List(Of Configurazioni.GenericListClass)
        ' This list is built after DefinizioneGrid because every key and description reads a
        ' DataField or IndiceDescrizione that is set only there.
        Dim FattureSortClass As Configurazioni.GenericListClass

        FattureSortClass = New Configurazioni.GenericListClass
        With FattureSortClass
            ' Produces the key "DataFattura,NumeroFattura", a DataView.Sort string that sorts
            ' ascending by date and then by number.
            .Key = gridFatture_colData.DataField & "," & gridFatture_colNumero.DataField
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua.Item(gridFatture_colData.IndiceDescrizione) & ", " & _
                           ConfigurazioniSoftware.DescrizioniInLingua.Item(gridFatture_colNumero.IndiceDescrizione)
        End With
        FattureSort.Add(FattureSortClass)

        FattureSortClass = New Configurazioni.GenericListClass
        With FattureSortClass
            ' Sorts by client code, with ties broken by date and then by number. Rows whose
            ' ClienteCodice is left null are included in the same sort.
            .Key = gridFatture_colClienteCodice.DataField & "," & gridFatture_colData.DataField & "," & gridFatture_colNumero.DataField
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua.Item(gridFatture_colClienteCodice.IndiceDescrizione)
        End With
        FattureSort.Add(FattureSortClass)

        FattureSortClass = New Configurazioni.GenericListClass
        With FattureSortClass
            .Key = gridFatture_colCliente.DataField & "," & gridFatture_colData.DataField & "," & gridFatture_colNumero.DataField
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua.Item(gridFatture_colCliente.IndiceDescrizione)
        End With
        FattureSort.Add(FattureSortClass)

        FattureSortClass = New Configurazioni.GenericListClass
        With FattureSortClass
            ' A single-field key, so rows sort by taxable amount in ascending order. Credit notes
            ' carry negated amounts, so they come before ordinary documents.
            .Key = gridFatture_colImponibile.DataField
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua.Item(gridFatture_colImponibile.IndiceDescrizione)
        End With
        FattureSort.Add(FattureSortClass)

        FattureSortClass = New Configurazioni.GenericListClass
        With FattureSortClass
            .Key = gridFatture_colTotale.DataField
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua.Item(gridFatture_colTotale.IndiceDescrizione)
        End With
        FattureSort.Add(FattureSortClass)

        With panelLimiti_cmbFattureSort
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            ' The default SelectedValue set next must equal the first entry's key text exactly. If
            ' the DataField names change, that literal no longer matches any entry.
            .DataSource = FattureSort

            'Seleziona l'ordinamento per data e numero
            .SelectedValue = "DataFattura,NumeroFattura"
        End With

        'BOTTONE PER LA CHIUSURA DEL FORM
        '------------------------------------------------------------------------------------------------------------------------
        With btnAnnulla
            .IndiceDescrizione = 6
            ' Placed on the row after the grid. This depends on DefinizioneGrid having already set
            ' gridFatture.PosizioneRiga.
            .PosizioneRiga = gridFatture.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnAnnulla)

        '------------------------------------------------------------------------------------------------------------------------
        'CONFIGURAZIONI STANDARD
        '------------------------------------------------------------------------------------------------------------------------
        Call ConfiguraOggetti()

        '------------------------------------------------------------------------------------------------------------------------
        'CONFIGURA LO STATO INIZIALE DEI LIMITI DI RICERCA
        '------------------------------------------------------------------------------------------------------------------------
        Call panelLimiti_cmbClienteSeleziona_SelectedIndexChanged(Nothing, Nothing)
        ' Both handlers are called directly with Nothing arguments, since they read only the
        ' combos. This brings the hidden ID labels and the visibility of the name labels and
        ' buttons into line with the initial -2 selection.
        Call panelLimiti_cmbAmministratoreSeleziona_SelectedIndexChanged(Nothing, Nothing)
        ' The form is shown only after ConfiguraOggetti has sized and centred it.
        Me.Visible = True
    End Sub
    ''' <summary>
    ''' Turns Enter into Tab, so pressing Enter moves the focus to the next control.
    ''' </summary>
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            ' SendKeys queues a Tab keystroke to the active window rather than setting the focus
            ' directly.
            System.Windows.Forms.SendKeys.Send(ControlChars.Tab)
        End If
    End Sub
    ''' <summary>
    ''' The help key comes from the configuration constants, not from a fixed key.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            ' The comparison is exact. Any language value other than ITALIANO opens the English
            ' help topic.
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Ricerca Avanzata Fatture")
            Else
                ConfigurazioniSoftware.Help_Avvia("Invoices Advanced Search")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Disposes the form while it is closing, so the instance cannot be shown again after it has
    ''' been closed.
    ''' </summary>
    Private Sub Form_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Runs after all controls exist. Sizing and centring use the geometry the controls have once
    ''' the standard configuration call has run.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        Call ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        '------------------------------------------------------------------------------------------------------------------------
        'CONFIGURAZIONE DEL TOOLTIP DELL'HELP
        '------------------------------------------------------------------------------------------------------------------------
        With tlbBtnHelp
            ' Appends the Keys enum name of the help key in brackets to the tooltip the standard
            ' configuration has set.
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        '------------------------------------------------------------------------------------------------------------------------
        'CONFIGURA GLI OGGETTI
        '------------------------------------------------------------------------------------------------------------------------
        btnVisualizza.Width = Configurazioni.MyObjDefinition.WidthStd.Button * 3
        ' The grid stays hidden until the first search. AggiornaGrid makes it visible once it is
        ' bound.
        gridFatture.Visible = False

        '------------------------------------------------------------------------------------------------------------------------
        'CONFIGURA IL FORM
        '------------------------------------------------------------------------------------------------------------------------
        btnAnnulla.Left = gridFatture.Left + gridFatture.Width - btnAnnulla.Width

        ' The form width runs to the right edge of the close button plus a 20-pixel margin scaled
        ' by the width factor.
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        ' The form height runs to the bottom of the close button plus 45 pixels scaled by the
        ' height factor.
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        ' Centres the panel inside the form. For example, a 1000-pixel form and a 600-pixel panel
        ' give Left = 200.
        panelLimiti_Row1.Left = (Me.Width - panelLimiti_Row1.Width) / 2
        panelLimiti_Row2.Left = (Me.Width - panelLimiti_Row2.Width) / 2
        btnVisualizza.Left = (Me.Width - btnVisualizza.Width) / 2
        ' Aligns the toolbar's tooltip area to the right edge of the form and gives it the
        ' toolbar's height.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        ' Centring happens last, after the final width and height are known.
        Me.CenterToScreen()
    End Sub

    ''' <summary>
    ''' Closing the form triggers Form_FormClosing, which disposes it.
    ''' </summary>
    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
#End Region

#Region " GESTIONE GRIGLIA DELLE FATTURE "
    ''' <summary>
    ''' Defines every grid column, adds them in display order and sets up grouping and totals. The
    ''' DataField names must match the columns AggiornaGrid creates in dtFattureGrid.
    ''' </summary>
    Private Sub DefinizioneGrid()
        '------------------------------------------------------------------------------------------------------------------------
        'DEFINIZIONE DELLE COLONNE DELLE FATTURE CON LE DESCRIZIONI DI INTESTAZIONE
        '------------------------------------------------------------------------------------------------------------------------
        With gridFatture_colData
            ' IndiceDescrizione indexes DescrizioniInLingua. The same index is read back to build
            ' the sort descriptions in Form_Load.
            .IndiceDescrizione = 812
            .DataField = "DataFattura"
            ' Shows only the date part. The noon time that AggiornaGrid stores is not displayed.
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centrato
            ' Locked columns make the grid read-only. Documents are changed only through the form
            ' opened by the Open button.
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.07
        End With
        With gridFatture_colID
            .DataField = "ID"
            ' Hidden, but gridFatture_ButtonClick reads its value to find the document to open.
            .Visibile = False
        End With
        With gridFatture_colNumero
            .IndiceDescrizione = 813
            .DataField = "NumeroFattura"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Destra
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.07
        End With
        ' Three ValueItems shared by the three flag columns. They pair the text forms of Null,
        ' True and False with no image, the ON image and the OFF image.
        Dim vi As New C1.Win.C1TrueDBGrid.ValueItem 'record a null
        Dim vi1 As New C1.Win.C1TrueDBGrid.ValueItem
        Dim vi2 As New C1.Win.C1TrueDBGrid.ValueItem
        ' VariantType.Null.ToString gives the enum name "Null". True.ToString and False.ToString
        ' give "True" and "False", which match the text form of the Boolean cells.
        vi.Value = VariantType.Null.ToString
        vi.DisplayValue = Nothing
        vi1.Value = True.ToString
        vi1.DisplayValue = ConfigurazioniSoftware.imlCheck.Images.Item("ON")
        vi2.Value = False.ToString
        vi2.DisplayValue = ConfigurazioniSoftware.imlCheck.Images.Item("OFF")
        With gridFatture_colIsNotaCredito
            .IndiceDescrizione = 1004
            .DataField = "IsNotaCredito"
            .Width = My.Computer.Screen.Bounds.Width * 0.05
            ' The same three item objects are added to each of the three flag columns.
            .ValueItems.Values.Add(vi)
            .ValueItems.Values.Add(vi1)
            .ValueItems.Values.Add(vi2)
            .Locked = True
        End With
        With gridFatture_colRiferimento
            .IndiceDescrizione = 1207
            .DataField = "Riferimento"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Destra
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.04
            ' This visibility is set once here from the option. AggiornaGrid and the OPZIONI
            ' toolbar button set it again later.
            .Visibile = ConfigurazioniSoftware.CurrentOptions.RicercaAvanzata_RiferimentoShow
        End With
        With gridFatture_colIsProForma
            .IndiceDescrizione = 1024
            .DataField = "IsProForma"
            .Width = My.Computer.Screen.Bounds.Width * 0.05
            .ValueItems.Values.Add(vi)
            .ValueItems.Values.Add(vi1)
            .ValueItems.Values.Add(vi2)
            .Locked = True
        End With
        With gridFatture_colIsDDT
            .IndiceDescrizione = 1414
            .DataField = "IsDdt"
            .Width = My.Computer.Screen.Bounds.Width * 0.05
            .ValueItems.Values.Add(vi)
            .ValueItems.Values.Add(vi1)
            .ValueItems.Values.Add(vi2)
            .Locked = True
        End With
        ' Its DataField is also used in the sort key for client code.
        With gridFatture_colClienteCodice
            .IndiceDescrizione = 99
            .DataField = "ClienteCodice"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Destra
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.07
        End With
        With gridFatture_colCliente
            .IndiceDescrizione = 702
            .DataField = "Cliente"
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.2
        End With
        With gridFatture_colImporti
            ' A hidden column that holds the document's list of amounts as an object. It is never
            ' shown or summed.
            .DataField = "Importi"
            .Visibile = False
        End With
        With gridFatture_colImponibile
            .IndiceDescrizione = 1005
            .DataField = "Imponibile"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Destra
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.06
            ' The number format comes from the configuration, so the grid follows the configured
            ' decimal format.
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
        End With
        With gridFatture_colIva
            .IndiceDescrizione = 1006
            .DataField = "Iva"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Destra
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.06
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
        End With
        With gridFatture_colRitenuta
            .IndiceDescrizione = 1007
            .DataField = "Ritenuta"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Destra
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.08
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
        End With
        With gridFatture_colTotale
            .IndiceDescrizione = 827
            .DataField = "TotaleFattura"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Destra
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.08
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
        End With
        With gridFatture_colGroupBy
            ' Has only a header description and no DataField. It exists to be the grouped column.
            .IndiceDescrizione = 1017
            .Visibile = False
        End With

        With gridFatture_colOpen
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centrato
            ' Shown as a button. Clicks on it raise gridFatture.ButtonClick, which is handled in
            ' gridFatture_ButtonClick.
            .ButtonStyle = True
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.03
        End With

        '------------------------------------------------------------------------------------------------------------------------
        'DEFINIZIONE DELLA GRIGLIA
        '------------------------------------------------------------------------------------------------------------------------
        With gridFatture
            .PosizioneColonna = 1
            .MaxRow = 22
            .AllowDelete = False
            .AllowAddNew = False
            ' Row 4, one below the search button.
            .PosizioneRiga = btnVisualizza.PosizioneRiga + 1

            .AllowColSelect = False
            ' Users cannot sort by clicking a header. The order comes only from the sort combo
            ' through DataView.Sort.
            .AllowSort = False

            ' The order of Columns.Add sets the left-to-right column order.
            .Columns.Add(gridFatture_colData)
            .Columns.Add(gridFatture_colID)
            .Columns.Add(gridFatture_colNumero)
            .Columns.Add(gridFatture_colIsNotaCredito)
            .Columns.Add(gridFatture_colRiferimento)
            .Columns.Add(gridFatture_colIsProForma)
            .Columns.Add(gridFatture_colIsDDT)
            .Columns.Add(gridFatture_colClienteCodice)
            .Columns.Add(gridFatture_colCliente)
            .Columns.Add(gridFatture_colImporti)
            .Columns.Add(gridFatture_colImponibile)
            .Columns.Add(gridFatture_colIva)
            .Columns.Add(gridFatture_colRitenuta)
            .Columns.Add(gridFatture_colTotale)
            .Columns.Add(gridFatture_colOpen)
            .Columns.Add(gridFatture_colGroupBy)

            ' ButtonAlways shows the APRI button in every row, not only in the row that has the
            ' focus.
            .Splits(0).DisplayColumns.Item(gridFatture_colOpen).ButtonAlways = True
            .Splits(0).DisplayColumns.Item(gridFatture_colOpen).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images.Item("APRI")
        End With
        Me.Controls.Add(gridFatture)

        '------------------------------------------------------------------------------------------------------------------------
        'RAGGRUPPAMENTO E TOTALI DELLA GRIGLIA
        '------------------------------------------------------------------------------------------------------------------------
        With gridFatture
            ' In GroupBy view, rows are collected under group rows that show the aggregates. The
            ' group area is hidden, so users cannot change the grouping.
            .DataView = C1.Win.C1TrueDBGrid.DataViewEnum.GroupBy
            .GroupByAreaVisible = False
            ' Grouping is fixed to colGroupBy.
            .GroupedColumns.Add(gridFatture_colGroupBy)

            ' The four amount columns are summed per group. Credit notes enter these sums with
            ' negative amounts.
            gridFatture_colImponibile.Aggregate = C1.Win.C1TrueDBGrid.AggregateEnum.Sum
            gridFatture_colIva.Aggregate = C1.Win.C1TrueDBGrid.AggregateEnum.Sum
            gridFatture_colRitenuta.Aggregate = C1.Win.C1TrueDBGrid.AggregateEnum.Sum
            gridFatture_colTotale.Aggregate = C1.Win.C1TrueDBGrid.AggregateEnum.Sum

            ' Totals show in both the group header and the group footer, and the footer repeats
            ' the header text.
            gridFatture_colGroupBy.GroupInfo.Position = GroupPositionEnum.HeaderAndFooter
            gridFatture_colGroupBy.GroupInfo.FooterText = gridFatture_colGroupBy.GroupInfo.HeaderText
        End With
    End Sub
    ''' <summary>
    ''' Opens the document of the current row when its Open button is clicked. When the edit form
    ''' closes, the search runs again so the grid shows any changes.
    ''' </summary>
    Private Sub gridFatture_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs)
        ' Buttons in other columns do nothing.
        If e.Column.DataColumn Is gridFatture_colOpen Then
            '------------------------------------------------------------------------------------------------------------------------
            'NASCONDE IL FORM
            '------------------------------------------------------------------------------------------------------------------------
            Me.Visible = False

            '------------------------------------------------------------------------------------------------------------------------
            'APERTURA DELLA FATTURA SELEZIONATA
            '------------------------------------------------------------------------------------------------------------------------
            Dim GestioneFatture_Form As New Fatturazione.GestioneManuale
            ' The edit form gets the same configuration and is set up fully before ShowDialog.
            GestioneFatture_Form.ConfigurazioniSoftware = ConfigurazioniSoftware
            ' Column Value reads the current row. The casts need a Date and an Integer, which
            ' match the DateTime and Integer types of the DataFattura and ID columns in
            ' dtFattureGrid.
            GestioneFatture_Form.rigaFattura = GestioneFatture.GetFatturaRow(DirectCast(gridFatture_colData.Value, Date), DirectCast(gridFatture_colID.Value, Integer))
            ' The edit form receives both the row and the table that owns it.
            GestioneFatture_Form.dtFatture = GestioneFatture_Form.rigaFattura.Table
            ' IsDdt is read from the loaded row, not from the grid cell.
            GestioneFatture_Form.IsDdt = DirectCast(GestioneFatture_Form.rigaFattura.Item("IsDdt"), Boolean)
            ' Passes this form's VisualizzaPagamenti setting to the edit form.
            GestioneFatture_Form.VisualizzaPagamenti = VisualizzaPagamenti
            GestioneFatture_Form.ShowCompleteToolbar = False
            GestioneFatture_Form.Text = "FORM ACTIVATE!"
            ' Modal: this form stays hidden until the edit form closes, then the form is disposed
            ' and released.
            GestioneFatture_Form.ShowDialog()
            GestioneFatture_Form.Dispose()
            GestioneFatture_Form = Nothing

            '------------------------------------------------------------------------------------------------------------------------
            'AGGIORNA IL CONTENUTO DELLA GRIGLIA
            '------------------------------------------------------------------------------------------------------------------------
            Call AggiornaGrid()

            '------------------------------------------------------------------------------------------------------------------------
            'RIVISUALIZZA IL FORM
            '------------------------------------------------------------------------------------------------------------------------
            Me.Visible = True
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Hides the grid before the search. If AggiornaGrid rejects the date range, the grid stays
    ''' hidden.
    ''' </summary>
    Private Sub btnVisualizza_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' AggiornaGrid hides the grid again itself once the dates are valid.
        gridFatture.Visible = False

        '------------------------------------------------------------------------------------------------------------------------
        'AGGIORNA IL CONTENUTO DELLA GRIGLIA
        '------------------------------------------------------------------------------------------------------------------------
        Call AggiornaGrid()
    End Sub
    ''' <summary>
    ''' Runs one search. It checks the dates, loads the documents in the range, keeps the ones that
    ''' pass every filter, writes one row per document into dtFattureGrid, then binds a sorted view
    ''' and sets the column visibility.
    ''' </summary>
    Private Sub AggiornaGrid()
        ' Only a start after the end is rejected. Equal dates search a single day.
        If panelLimiti_txtDataDa.Value.Date > panelLimiti_txtDataA.Value.Date Then
            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua.Item(200), _
                            ConfigurazioniSoftware.DescrizioniInLingua.Item(ConfigurazioniSoftware.Constants.Messages.Attenzione), _
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Leaves before changing the cursor or the table, so the previous results stay as they
            ' are.
            Exit Sub
        End If

        ' The wait cursor is set back to Default only at the end of the method.
        Me.Cursor = Cursors.WaitCursor
        gridFatture.Visible = False

        '------------------------------------------------------------------------------------------------------------------------
        'PULIZIA DELLA TABELLA
        '------------------------------------------------------------------------------------------------------------------------
        dtFattureGrid.Rows.Clear()
        ' The columns are created only on the first call. Later calls reuse them after Rows.Clear.
        With dtFattureGrid.Columns
            If .Count = 0 Then
                ' These names must match the DataField values set in DefinizioneGrid. Otherwise
                ' those grid columns stay empty.
                .Add("DataFattura", GetType(DateTime))
                .Add("ID", GetType(Integer))
                .Add("NumeroFattura", GetType(Integer))
                .Add("Riferimento", GetType(String))
                .Add("IsNotaCredito", GetType(Boolean))
                .Add("IsProForma", GetType(Boolean))
                .Add("IsDdt", GetType(Boolean))
                .Add("ClienteCodice", GetType(Integer))
                .Add("Cliente", GetType(String))
                ' Holds the document's amounts list as an object, behind the hidden Importi
                ' column.
                .Add("Importi", GetType(List(Of Configurazioni.DocumentoImportoClass)))
                .Add("Imponibile", GetType(Double))
                .Add("Iva", GetType(Double))
                .Add("Ritenuta", GetType(Double))
                .Add("TotaleFattura", GetType(Double))
                .Add("Importo", GetType(Double))
            End If
        End With

        '------------------------------------------------------------------------------------------------------------------------
        'AGGIORNAMENTO DELLE FATTURE
        '------------------------------------------------------------------------------------------------------------------------
        GestioneFatture.dtArchiviList.Clear() 'forzo l'azzeramento della mappa delle date in modo che debba rileggere le fatture

        ' Loads every document in the range. All the other filters are then applied in memory,
        ' document by document.
        Dim lstFatture As List(Of Configurazioni.DocumentoClass) = GestioneFatture.Load(panelLimiti_txtDataDa.Value.Date, panelLimiti_txtDataA.Value.Date)
        Dim Fattura_Class As Configurazioni.DocumentoClass

        Dim Cliente_Class As Configurazioni.ClienteClass
        Dim rowFattureGrid As DataRow
        Dim fatturaRiferimento As Configurazioni.DocumentoClass
        ' For each document, every nested test must pass before a row is written.
        For Each Fattura_Class In lstFatture
            ' Looked up once per document. The administrator test reads its Codice and
            ' AmministratoreID.
            Cliente_Class = GestioneClienti.GetCliente_ByCodice(Fattura_Class.ClienteCodice)

            'controllo che ci sia un rientro nel filtro sulla selezione del cliente
            If DirectCast(panelLimiti_cmbClienteSeleziona.SelectedValue, Integer) <> 0 OrElse Fattura_Class.ClienteCodice = 0 Then 'se è ricerca per cliente specifico o non ha collegato un cliente

                ' An empty ID label means no client limit. Otherwise the codes must be equal. The
                ' next test works the same way for administrators: with ID 5, a document passes if
                ' its client has AmministratoreID 5, or if it has no client (code 0) and its own
                ' AmministratoreID is 5.
                If panelLimiti_txtClienteSelezionatoID.Text.Length = 0 OrElse _
                   Fattura_Class.ClienteCodice = Integer.Parse(panelLimiti_txtClienteSelezionatoID.Text) Then 'controllo che i codici clienti cercati siano nel limite impostato in sede di controllo

                    'controllo che ci sia un rientro nel filtro sulla selezione dell'amministratore
                    If panelLimiti_txtAmministratoreSelezionatoID.Text.Length = 0 OrElse _
                      (Cliente_Class.Codice > 0 AndAlso Integer.Parse(panelLimiti_txtAmministratoreSelezionatoID.Text) = Cliente_Class.AmministratoreID) OrElse _
                      (Cliente_Class.Codice = 0 AndAlso Integer.Parse(panelLimiti_txtAmministratoreSelezionatoID.Text) = Fattura_Class.AmministratoreID) Then
                        'controllo che i il cliente abbia un amministratore pari a quello selezionato per la ricerca

                        'controllo che il tipo documento sia quello presente nell'elenco delle ricerche
                        If panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "ALL" OrElse _
                          (panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "FATTURA" AndAlso Not Fattura_Class.IsProForma AndAlso Not Fattura_Class.IsDdt) OrElse _
                          (panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "PROFORMA" AndAlso Fattura_Class.IsProForma) OrElse _
                          (panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "DDT" AndAlso Fattura_Class.IsDdt) Then

                            ' To get here the type test has passed. FATTURA admits documents that
                            ' are neither pro forma nor DDT, credit notes included. PROFORMA and
                            ' DDT check only their own flag, and ALL admits every document.
                            If Fattura_Class.Numero > 0 Then  'non visualizza le fatture senza un numero specifico
                                ' Rows.Add without arguments appends a row with defaults and
                                ' returns it. Columns not written below stay DBNull.
                                rowFattureGrid = dtFattureGrid.Rows.Add
                                ' Keeps only the date and sets the time to 12:00:00, so all rows
                                ' of one day carry the same value and sort by number within that
                                ' day.
                                rowFattureGrid.Item("DataFattura") = New Date(Fattura_Class.Data.Year, Fattura_Class.Data.Month, Fattura_Class.Data.Day, 12, 0, 0, New System.Globalization.GregorianCalendar)
                                rowFattureGrid.Item("ID") = Fattura_Class.ID
                                rowFattureGrid.Item("NumeroFattura") = Fattura_Class.Numero

                                'carica il riferimento della fattura se questa è associata
                                If Fattura_Class.DocumentoRiferimenti.Count > 0 Then
                                    ' Only the first entry of DocumentoRiferimenti is used, and it
                                    ' is looked up by its date and ID.
                                    fatturaRiferimento = GestioneFatture.GetByID(Fattura_Class.DocumentoRiferimenti(0).DocumentoRiferimentoData, Fattura_Class.DocumentoRiferimenti(0).DocumentoRiferimentoID)

                                    ' The prefix text depends on whether this document is pro
                                    ' forma. It is description 1208 for pro forma documents and
                                    ' 1209 otherwise.
                                    If Fattura_Class.IsProForma Then
                                        rowFattureGrid.Item("Riferimento") = ConfigurazioniSoftware.DescrizioniInLingua.Item(1208)
                                    Else
                                        rowFattureGrid.Item("Riferimento") = ConfigurazioniSoftware.DescrizioniInLingua.Item(1209)
                                    End If
                                    ' Adds a space and the referenced document's trimmed number,
                                    ' for example "<prefix> 12".
                                    rowFattureGrid.Item("Riferimento") = rowFattureGrid.Item("Riferimento").ToString & " " & fatturaRiferimento.Numero.ToString.Trim
                                    ' If the referenced document has a Sigla, it is joined with a
                                    ' hyphen, for example "<prefix> 12-A".
                                    If fatturaRiferimento.Sigla.Length > 0 Then
                                        rowFattureGrid.Item("Riferimento") = rowFattureGrid.Item("Riferimento").ToString & "-" & fatturaRiferimento.Sigla
                                    End If
                                    ' This is what allows the Riferimento column to be shown once
                                    ' the search ends.
                                    HasRiferimento = True
                                End If

                                ' The class property IsNotaAccredito goes into the IsNotaCredito
                                ' column.
                                rowFattureGrid.Item("IsNotaCredito") = Fattura_Class.IsNotaAccredito
                                rowFattureGrid.Item("IsProForma") = Fattura_Class.IsProForma
                                rowFattureGrid.Item("IsDdt") = Fattura_Class.IsDdt

                                ' A client code of 0 is left as DBNull, so the cell is blank
                                ' rather than 0.
                                If Fattura_Class.ClienteCodice > 0 Then
                                    rowFattureGrid.Item("ClienteCodice") = Fattura_Class.ClienteCodice
                                End If
                                rowFattureGrid.Item("Cliente") = Fattura_Class.ClienteRagioneSociale
                                ' Stores the list object itself in the hidden column.
                                rowFattureGrid.Item("Importi") = Fattura_Class.Importi

                                ' Credit notes are stored with negated amounts so that the group
                                ' sums net them. For example, an invoice of 100 and a credit note
                                ' of 30 total 70.
                                If Fattura_Class.IsNotaAccredito Then
                                    rowFattureGrid.Item("Imponibile") = -Fattura_Class.Imponibile
                                    rowFattureGrid.Item("Iva") = -Fattura_Class.ImportoIVA
                                    rowFattureGrid.Item("Ritenuta") = -Fattura_Class.Ritenuta
                                    rowFattureGrid.Item("TotaleFattura") = -Fattura_Class.TotaleFattura
                                Else
                                    rowFattureGrid.Item("Imponibile") = Fattura_Class.Imponibile
                                    rowFattureGrid.Item("Iva") = Fattura_Class.ImportoIVA
                                    rowFattureGrid.Item("Ritenuta") = Fattura_Class.Ritenuta
                                    rowFattureGrid.Item("TotaleFattura") = Fattura_Class.TotaleFattura
                                End If
                                ' Drops the row reference. The row itself stays in dtFattureGrid.
                                rowFattureGrid = Nothing
                            End If
                        End If
                    End If
                End If
            End If
        Next

        '------------------------------------------------------------------------------------------------------------------------
        'ASSOCIO UNA DATAVIEW ALLA GRIGLIA
        '------------------------------------------------------------------------------------------------------------------------
        Dim dvDefaultView As New DataView(dtFattureGrid, String.Empty, String.Empty, DataViewRowState.CurrentRows)
        ' The combo key becomes the sort string, for example "Cliente,DataFattura,NumeroFattura".
        dvDefaultView.Sort = panelLimiti_cmbFattureSort.SelectedValue.ToString
        ' The third argument (holdFields) keeps the columns defined in DefinizioneGrid instead of
        ' generating new ones from the view.
        gridFatture.SetDataBinding(dvDefaultView, String.Empty, True)
        ' Expands the group row at index 0, so its rows are visible without a click.
        gridFatture.ExpandGroupRow(0)

        '------------------------------------------------------------------------------------------------------------------------
        'IN BASE AL TIPO DI DOCUMENTO MODIFICO LA VISIBILITA' DELLE COLONNE
        '------------------------------------------------------------------------------------------------------------------------
        With gridFatture.Splits(0)
            ' All three flag columns are first made visible, then the type switch hides the ones
            ' that carry no information for the chosen type.
            .DisplayColumns(gridFatture_colIsProForma).Visible = True
            .DisplayColumns(gridFatture_colIsNotaCredito).Visible = True
            .DisplayColumns(gridFatture_colIsDDT).Visible = True
            ' Shown only when a row in the current results has a reference and the option allows
            ' it.
            .DisplayColumns(gridFatture_colRiferimento).Visible = HasRiferimento AndAlso ConfigurazioniSoftware.CurrentOptions.RicercaAvanzata_RiferimentoShow

            ' PROFORMA and DDT hide all three flags. FATTURA hides pro forma and DDT but keeps the
            ' credit-note flag. ALL matches no Case and leaves all three visible.
            Select Case panelLimiti_cmbTipoDocumento.SelectedValue.ToString
                Case "PROFORMA", "DDT"
                    .DisplayColumns(gridFatture_colIsProForma).Visible = False
                    .DisplayColumns(gridFatture_colIsNotaCredito).Visible = False
                    .DisplayColumns(gridFatture_colIsDDT).Visible = False
                Case "FATTURA"
                    .DisplayColumns(gridFatture_colIsProForma).Visible = False
                    .DisplayColumns(gridFatture_colIsDDT).Visible = False
            End Select
        End With

        ' The grid is shown again only when the search has finished, together with restoring the
        ' cursor.
        gridFatture.Visible = True
        Me.Cursor = Cursors.Default
    End Sub

#Region " GESTIONE DELLA SELEZIONE DEI LIMITI DEI CLIENTI IN FASE DI RICERCA "
    ''' <summary>
    ''' Also called directly from Form_Load with Nothing arguments. It reads only the combo.
    ''' </summary>
    Private Sub panelLimiti_cmbClienteSeleziona_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Select Case DirectCast(panelLimiti_cmbClienteSeleziona.SelectedValue, Integer)
            ' The -2 value clears the ID and shows the name label and search button. Until a
            ' client is picked through the dialog, the empty ID sets no client limit.
            Case -2
                panelLimiti_txtClienteSelezionatoID.Text = String.Empty
                panelLimiti_txtClienteSelezionato.Visible = True
                panelLimiti_btnClienteSeleziona.Visible = True
            ' A positive code is copied as text into the hidden ID, which AggiornaGrid parses
            ' back. The free-pick controls are hidden.
            Case Is > 0
                panelLimiti_txtClienteSelezionatoID.Text = DirectCast(panelLimiti_cmbClienteSeleziona.SelectedValue, Integer).ToString
                panelLimiti_txtClienteSelezionato.Visible = False
                panelLimiti_btnClienteSeleziona.Visible = False
            ' Any other value (0 or a negative other than -2) clears the ID and hides the
            ' free-pick controls.
            Case Else 'Tutti
                panelLimiti_txtClienteSelezionatoID.Text = String.Empty
                panelLimiti_txtClienteSelezionato.Visible = False
                panelLimiti_btnClienteSeleziona.Visible = False
        End Select
    End Sub
    ''' <summary>
    ''' Opens the client search dialog while this form is hidden. On a confirmed choice, it copies
    ''' the code and name into the labels that AggiornaGrid reads.
    ''' </summary>
    Private Sub panelLimiti_btnClienteSeleziona_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Ricerca_Clienti As New Ricerca.Clienti
        Me.Visible = False
        With Ricerca_Clienti
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .GestioneClienti = GestioneClienti
            .ShowNewButton = False
            ' Modal: the code below runs only after the dialog closes.
            .ShowDialog()
            ' If the dialog closes without a choice, the labels keep their previous values.
            If .bSeleziona Then
                ' The code is stored as text taken from the dialog's selected row. AggiornaGrid
                ' turns it back into an integer with Integer.Parse.
                panelLimiti_txtClienteSelezionatoID.Text = .RowCliente.Item("Codice").ToString
                panelLimiti_txtClienteSelezionato.Text = .RowCliente.Item("RagioneSociale").ToString
            End If
            Me.Visible = True
            ' This form is shown again before the dialog is disposed.
            .Dispose()
        End With
        Ricerca_Clienti = Nothing
    End Sub
#End Region

#Region " GESTIONE DELLA SELEZIONE DEI LIMITI DEGLI AMMINISTRATORI IN FASE DI RICERCA "
    ''' <summary>
    ''' Same three-way rule as the client combo, applied to the administrator ID label and the
    ''' administrator search controls.
    ''' </summary>
    Private Sub panelLimiti_cmbAmministratoreSeleziona_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Select Case DirectCast(panelLimiti_cmbAmministratoreSeleziona.SelectedValue, Integer)
            Case -2
                panelLimiti_txtAmministratoreSelezionatoID.Text = String.Empty
                panelLimiti_txtAmministratoreSelezionato.Visible = True
                panelLimiti_btnAmministratoreSeleziona.Visible = True
            Case Is > 0
                panelLimiti_txtAmministratoreSelezionatoID.Text = DirectCast(panelLimiti_cmbAmministratoreSeleziona.SelectedValue, Integer).ToString
                panelLimiti_txtAmministratoreSelezionato.Visible = False
                panelLimiti_btnAmministratoreSeleziona.Visible = False
            Case Else 'Tutti
                panelLimiti_txtAmministratoreSelezionatoID.Text = String.Empty
                panelLimiti_txtAmministratoreSelezionato.Visible = False
                panelLimiti_btnAmministratoreSeleziona.Visible = False
        End Select
    End Sub
    ''' <summary>
    ''' Same flow as the client search, using Ricerca.Amministratori and its RowRicerca row.
    ''' </summary>
    Private Sub panelLimiti_btnAmministratoreSeleziona_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Ricerca_Amministratori As New Ricerca.Amministratori
        Me.Visible = False
        With Ricerca_Amministratori
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .GestioneAmministratori = GestioneAmministratori
            .ShowNewButton = False
            .ShowDialog()
            If .bSeleziona Then
                ' Codice goes into the hidden ID that the administrator filter parses, and
                ' Descrizione goes into the visible label.
                panelLimiti_txtAmministratoreSelezionatoID.Text = .RowRicerca.Item("Codice").ToString
                panelLimiti_txtAmministratoreSelezionato.Text = .RowRicerca.Item("Descrizione").ToString
            End If
            Me.Visible = True
            .Dispose()
        End With
        Ricerca_Amministratori = Nothing
    End Sub
#End Region

    ''' <summary>
    ''' Switches on the Tag strings set in Form_Load: HELP, EXCEL and OPZIONI.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        ' A button without a Tag would make ToString fail here. All three buttons get one in
        ' Form_Load.
        Select Case e.Button.Tag.ToString
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Ricerca Avanzata Fatture")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Invoices Advanced Search")
                End If
            Case "EXCEL"
                ' Hands the grid itself to the export form, so it works on whatever the grid
                ' currently holds. This form stays hidden while the export form is open.
                Dim Excel_ExportGrid As New Excel.ExportGrid
                Me.Visible = False
                With Excel_ExportGrid
                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    ' The grid is passed by reference, so the export sees the current binding,
                    ' grouping and visible columns.
                    .GridToExport = gridFatture
                    .ShowDialog()
                    .Dispose()
                    Me.Visible = True
                End With
            Case "OPZIONI"
                ' The options form gets the same configuration, so any change it makes is seen
                ' through CurrentOptions.
                Dim RicercaAvanzata_Opzioni_Form As New Fatturazione.RicercaAvanzata_Opzioni
                RicercaAvanzata_Opzioni_Form.ConfigurazioniSoftware = ConfigurazioniSoftware
                RicercaAvanzata_Opzioni_Form.ShowDialog()
                RicercaAvanzata_Opzioni_Form.Dispose()

                ' Applies the possibly changed RiferimentoShow option to the column at once,
                ' without running the search again.
                gridFatture.Splits(0).DisplayColumns(gridFatture_colRiferimento).Visible = HasRiferimento AndAlso ConfigurazioniSoftware.CurrentOptions.RicercaAvanzata_RiferimentoShow
        End Select
    End Sub
End Class
