' Displays the stock movements of one chosen article or one chosen employee between a start
' month/year and an end month/year, with a running total on each row. From the grid the user can
' open a movement for editing, delete it, or export the grid to Excel. Form_Load builds the filter
' panel, the view button, the grid and the close button as stacked rows, and ConfiguraOggetti then
' sizes and centres them. Both steps read VisualizzazioneTipo and VisualizzaDipendenti, so those
' and ConfigurazioniSoftware must be set before the form is shown. btnVisualizza_Click turns the
' filter into a date range, asks MaterialiMovimenti for the movements, fills a DataTable and binds
' it; the grid's edit and delete buttons act on the current row and then rerun btnVisualizza_Click
' so the totals are recomputed.
Imports Configurazioni
Imports C1.Win.C1TrueDBGrid
Public Class MovimentiVisualizza

    Inherits MyForm

#Region " DICHIARA  OGGETTI "

    'OGGETTO CONFIGURAZIONI SOFTWARE
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    ''' <summary>
    ''' Must be assigned before the form loads. Form_Load uses it at once for layout, texts and
    ''' images, and the same instance is passed on to the three module objects, the edit dialog and
    ''' the Excel export.
    ''' </summary>
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            ConfigurazioniSoftware = _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property


    'PANEL LIMITI
    Private ReadOnly panelLimiti As New MyPanel
    'Label
    Private ReadOnly panelLimiti_lblMeseDal As New MyLabel
    Private ReadOnly panelLimiti_lblAnnoDal As New MyLabel
    Private ReadOnly panelLimiti_lblMeseAl As New MyLabel
    Private ReadOnly panelLimiti_lblAnnoAl As New MyLabel
    Private ReadOnly panelLimiti_cmbMeseDal As New MyComboBox
    Private ReadOnly panelLimiti_cmbMeseAl As New MyComboBox
    Private ReadOnly panelLimiti_txtAnnoDal As New MyNumericBox
    Private ReadOnly panelLimiti_txtAnnoAl As New MyNumericBox
    Private ReadOnly panelLimiti_lblFiltro As New MyLabel
    ''' <summary>
    ''' Holds either articles or employees depending on VisualizzazioneTipo. Its SelectedValue is
    ''' the code passed to the movement query.
    ''' </summary>
    Private ReadOnly panelLimiti_cmbFiltro As New MyComboBox


    Private ReadOnly btnVisualizza As New MyButton


    'BUTTON BAR
    Private ReadOnly btnAnnulla As New MyButton

    ''' <summary>
    ''' The columns are fields so that DefinizioneGrid can configure them.
    ''' gridVisualizza_ButtonClick can then compare the clicked column by reference and read the
    ''' current row through the hidden ID and article-code columns.
    ''' </summary>
    Private ReadOnly gridVisualizza As New MyDataGrid
    Private ReadOnly gridVisualizza_colID As New MyDataGridNumericColumn
    Private ReadOnly gridVisualizza_colData As New MyDataGridNumericColumn
    Private ReadOnly gridVisualizza_colTipo As New MyDataGridTextColumn
    Private ReadOnly gridVisualizza_colDescrizione As New MyDataGridTextColumn
    Private ReadOnly gridVisualizza_colArticoloCodice As New MyDataGridNumericColumn
    Private ReadOnly gridVisualizza_colArticolo As New MyDataGridTextColumn
    Private ReadOnly gridVisualizza_colDipendente As New MyDataGridTextColumn
    Private ReadOnly gridVisualizza_colQuantita As New MyDataGridNumericColumn
    Private ReadOnly gridVisualizza_colProgressivo As New MyDataGridNumericColumn
    Private ReadOnly gridVisualizza_colModifica As New MyDataGridTextColumn
    Private ReadOnly gridVisualizza_colDeleteRow As New MyDataGridTextColumn

    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    Private ReadOnly tlbBtnExcel As New MyToolBarButton

    'DICHIARAZIONE AREE MODULARI
    Private ReadOnly GestioneMovimenti As New MaterialiMovimenti
    ''' <summary>
    ''' Each module object receives the form's ConfigurazioniSoftware in Form_Load before any of
    ''' them is used. GestioneMateriali is also lent to the edit dialog.
    ''' </summary>
    Private ReadOnly GestioneMateriali As New Configurazioni.Materiali
    Private ReadOnly GestioneDipendenti As New Dipendenti
#End Region


#Region " DICHIARA PROPERTY PERSONALIZZATE "

    'DETERMINA SE VISUALIZZARE DIPENDENTI
    Private _VisualizzaDipendenti As Boolean = False
    ''' <summary>
    ''' DefinizioneGrid reads this once to decide whether the employee column exists, so for the
    ''' grid it only matters if set before the form loads. It is also forwarded to the edit dialog
    ''' on every edit.
    ''' </summary>
    Public Property VisualizzaDipendenti() As Boolean
        Get
            VisualizzaDipendenti = _VisualizzaDipendenti
        End Get
        Set(ByVal value As Boolean)
            If value <> _VisualizzaDipendenti Then
                _VisualizzaDipendenti = value
            End If
        End Set
    End Property


    'Tipo Visualizzazione
    Private _VisualizzazioneTipo As MovimentiVisualizzazioneTipo = MovimentiVisualizzazioneTipo.Articolo
    ''' <summary>
    ''' Chooses between article view and employee view. Form_Load, DefinizioneGrid and
    ''' ConfiguraOggetti read it once to build the filter and the columns, while btnVisualizza_Click
    ''' reads it on every load to pick the query and the running-total rules. Set it before showing
    ''' the form and leave it unchanged.
    ''' </summary>
    Public Property VisualizzazioneTipo() As MovimentiVisualizzazioneTipo
        Get
            VisualizzazioneTipo = _VisualizzazioneTipo
        End Get
        Set(ByVal Value As MovimentiVisualizzazioneTipo)
            _VisualizzazioneTipo = Value
        End Set
    End Property


#End Region

#Region "AZIONI FORM"

    'FORM LOAD
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Imposta eventi su oggetti
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        ' The controls are plain ReadOnly fields, not WithEvents, so their events are wired here
        ' instead of with Handles clauses.
        AddHandler gridVisualizza.ButtonClick, AddressOf gridVisualizza_ButtonClick
        AddHandler btnVisualizza.Click, AddressOf btnVisualizza_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        'Nasconde la maschera durante il caricamento
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            ' The title is the localized form name followed, in parentheses, by the localized word
            ' for version and the application version.
            Me.Text = .DescrizioniInLingua(MessaggiDefinizione.GestioneMovimenti) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        'ASSEGNA VALORE AREE MODULARI
        GestioneMovimenti.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        GestioneMateriali.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        GestioneDipendenti.ConfigurazioniSoftware = Me.ConfigurazioniSoftware


        'TOOL BAR
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .Buttons.Add(tlbBtnExcel)
            ' Images are looked up by ImageKey in this shared image list, so the keys set below
            ' must exist in it.
            .ImageList = ConfigurazioniSoftware.imlStandard
        End With

        'Pulsante ?
        With tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = Messaggi.StandardMessaggi.Comune_Help
            ' tlbStandard_ButtonClick switches on this Tag, so it must match the Case strings
            ' there exactly.
            .Tag = "HELP"
        End With

        'Pulsante Excel
        With tlbBtnExcel
            .ImageKey = "EXCEL"
            .IndiceDescrizione = 847
            .Tag = "EXCEL"
        End With

        'Aggiunge toolbar al form
        Controls.Add(tlbStandard)

        'Dichiarazione e Istanze Controlli.../

        'PANEL LIMITI
        'panel panelLimiti
        With panelLimiti
            ' PosizioneRiga stacks the rows: the panel is row 1, and btnVisualizza, the grid and
            ' btnAnnulla each take the row below the previous one.
            .PosizioneRiga = 1
            ' This offset is provisional; ConfiguraOggetti recentres the panel once the form width
            ' is known.
            .Left = 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            Me.Controls.Add(panelLimiti)
        End With

        'Label
        With panelLimiti_lblMeseDal
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = MessaggiProgramma.GestioneMovimenti.MeseDal
            panelLimiti.Controls.Add(panelLimiti_lblMeseDal)
        End With

        'COMBO DAL MESE
        With panelLimiti_cmbMeseDal
            ' Controls in the panel share the label's row and are placed left to right by
            ' PosizioneColonna 1 to 8.
            .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga
            .PosizioneColonna = 2
            .DropDownStyle = ComboBoxStyle.DropDownList
            panelLimiti.Controls.Add(panelLimiti_cmbMeseDal)
        End With

        With panelLimiti_cmbMeseDal
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .DataSource = ConfigurazioniSoftware.GlobalMesi
            ' The start month defaults to month 1, because this ID is later used directly as the
            ' month number of the start date.
            .SelectedValue = 1
        End With

        'LABEL DALL'ANNO
        With panelLimiti_lblAnnoDal
            .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga
            .PosizioneColonna = 3
            .IndiceDescrizione = MessaggiProgramma.GestioneMovimenti.AnnoDal
            panelLimiti.Controls.Add(panelLimiti_lblAnnoDal)
        End With

        'TESTO DALL'ANNO
        With panelLimiti_txtAnnoDal
            .PosizioneRiga = panelLimiti_lblAnnoDal.PosizioneRiga
            .PosizioneColonna = 4
            .Definisci_Limiti(9999, 2000, 0)
            ' Both year boxes start at the current year, so the default range runs from the first
            ' of January of this year to the last day of the current month.
            .Text = CType(Now, DateTime).Date.Year.ToString
            panelLimiti.Controls.Add(panelLimiti_txtAnnoDal)
        End With

        'LABEL AL MESE
        With panelLimiti_lblMeseAl
            .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga
            .PosizioneColonna = 5
            .IndiceDescrizione = MessaggiProgramma.GestioneMovimenti.MeseAl
            panelLimiti.Controls.Add(panelLimiti_lblMeseAl)
        End With

        'COMBO AL MESE
        With panelLimiti_cmbMeseAl
            .PosizioneRiga = panelLimiti_lblMeseAl.PosizioneRiga
            .PosizioneColonna = 6
            .DropDownStyle = ComboBoxStyle.DropDownList
            panelLimiti.Controls.Add(panelLimiti_cmbMeseAl)
        End With


        With panelLimiti_cmbMeseAl
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            ' The end combo is bound to GlobalMesi2 rather than GlobalMesi. Two ComboBoxes bound
            ' to the same list object share one CurrencyManager, which would keep their selections
            ' in step.
            .DataSource = ConfigurazioniSoftware.GlobalMesi2
            .SelectedValue = DateTime.Now.Date.Month
        End With


        'LABEL ALL'ANNO
        With panelLimiti_lblAnnoAl
            .PosizioneRiga = panelLimiti_lblMeseAl.PosizioneRiga
            .PosizioneColonna = 7
            .IndiceDescrizione = MessaggiProgramma.GestioneMovimenti.AnnoAl
            panelLimiti.Controls.Add(panelLimiti_lblAnnoAl)
        End With

        'TESTO ALL'ANNO
        With panelLimiti_txtAnnoAl
            .PosizioneRiga = panelLimiti_lblAnnoAl.PosizioneRiga
            .PosizioneColonna = 8
            .Definisci_Limiti(9999, 2000, 0)
            .Text = CType(Now, DateTime).Date.Year.ToString
            panelLimiti.Controls.Add(panelLimiti_txtAnnoAl)
        End With

        ' Only the article and employee views get a filter row, one row below the month/year
        ' controls. It lists articles keyed by Codice showing Descrizione, or employees keyed by
        ' Codice showing NomeCompleto.
        Select Case VisualizzazioneTipo
            Case MovimentiVisualizzazioneTipo.Articolo
                With panelLimiti_lblFiltro
                    .PosizioneRiga = panelLimiti_lblAnnoAl.PosizioneRiga + 1
                    .IndiceDescrizione = MessaggiProgramma.GestioneMovimenti.ArticoloCodice
                    panelLimiti.Controls.Add(panelLimiti_lblFiltro)
                End With

                With panelLimiti_cmbFiltro
                    .PosizioneRiga = panelLimiti_lblFiltro.PosizioneRiga
                    .DropDownStyle = ComboBoxStyle.DropDownList
                    panelLimiti.Controls.Add(panelLimiti_cmbFiltro)
                End With

                With panelLimiti_cmbFiltro
                    .ValueMember = "Codice"
                    .DisplayMember = "Descrizione"
                    .DataSource = GestioneMateriali.Load(0)
                    ' No article is preselected, and btnVisualizza_Click returns without loading
                    ' until the user picks one.
                    .SelectedIndex = -1
                End With
            Case MovimentiVisualizzazioneTipo.Dipendente
                With panelLimiti_lblFiltro
                    .PosizioneRiga = panelLimiti_lblAnnoAl.PosizioneRiga + 1
                    .IndiceDescrizione = MessaggiProgramma.GestioneMovimenti.DipendenteCodice
                    panelLimiti.Controls.Add(panelLimiti_lblFiltro)
                End With

                With panelLimiti_cmbFiltro
                    .PosizioneRiga = panelLimiti_lblFiltro.PosizioneRiga
                    .DropDownStyle = ComboBoxStyle.DropDownList
                    panelLimiti.Controls.Add(panelLimiti_cmbFiltro)
                End With

                With panelLimiti_cmbFiltro
                    .ValueMember = "Codice"
                    .DisplayMember = "NomeCompleto"
                    .DataSource = GestioneDipendenti.Load("")
                    ' As in article view, nothing is preselected, so no load happens until an
                    ' employee is chosen.
                    .SelectedIndex = -1
                End With
        End Select

        With btnVisualizza
            .IndiceDescrizione = Messaggi.StandardMessaggi.Comune_Visualizza
            ' DefinizioneGrid places the grid one row below this button, so this row must be set
            ' before DefinizioneGrid runs.
            .PosizioneRiga = panelLimiti.PosizioneRiga + 1
            Me.Controls.Add(btnVisualizza)
        End With


        ' The grid must exist and have its row before btnAnnulla is placed, because the close
        ' button takes the row below the grid's.
        DefinizioneGrid()

        'annulla
        With btnAnnulla
            .IndiceDescrizione = Messaggi.StandardMessaggi.Comune_Chiudi
            .PosizioneRiga = gridVisualizza.PosizioneRiga + 1
            Me.Controls.Add(btnAnnulla)
        End With


        ' ConfiguraOggetti runs only after every control has been added, because it sizes the form
        ' from the grid, panel and button dimensions.
        ConfiguraOggetti()


        ' The grid stays hidden until the first load in btnVisualizza_Click.
        gridVisualizza.Visible = False
        'Visualizza maschera
        Me.Visible = True

    End Sub

    'GESTIONE AZIONI KEYPRESS/KEYDOWN - KEYPRESS DETERMINA IL PASSAGGIO AUTOMATICO ALL'ELEMENTO SUCCESSIVO UTILIZZANDO IL TASTO INVIO
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Enter is turned into Tab, so pressing Enter moves focus to the next control in tab
        ' order.
        If e.KeyChar = ChrW(Keys.Return) Then SendKeys.Send(vbTab)
    End Sub


    'GESTIONE AZIONI KEYDOWN - GESTIONE CODICI ESTERNI E CODICI STANDARD (F1 - HELP)
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        With ConfigurazioniSoftware.Constants.Key

            If e.KeyCode = .Help Then
                ' The help topic depends on an exact match of the language string; any other value
                ' opens the English topic. tlbStandard_ButtonClick repeats this same choice for
                ' the toolbar button.
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Visualizzazione Movimenti Magazzino")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Stock Movements View")
                End If

            End If

        End With

    End Sub

#End Region

#Region "CONFIGURRAZIONE OGGETTI"
    ''' <summary>
    ''' Sizes are read only after ConfigurazioneStandardOggetti has been applied. The steps must
    ''' keep their order, because each position below is computed from values set earlier.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        'Richiama funzione esterna che configura tutti gli oggetti standard
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        'VISUALIZZAZIONE TOOL TIP CTRL+TASTO PER ATTIVAZIONE SEQUENZA
        With tlbBtnHelp
            ' Appends the help key's name to the existing tooltip. For example, a tooltip "Help"
            ' with key F1 becomes "Help (F1)".
            .ToolTipText = .ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        Dim LarghezzaForm As Integer

        Select Case VisualizzazioneTipo
            ' The filter label lines up with the month label above. The combo starts after the
            ' label plus a scaled 20-unit gap and stretches to the right edge of the start-year
            ' box. With factor 1, a label at 10 and 80 wide puts the combo at 110, and a year box
            ' ending at 400 makes it 290 wide.
            Case MovimentiVisualizzazioneTipo.Articolo, MovimentiVisualizzazioneTipo.Dipendente
                panelLimiti_lblFiltro.Left = panelLimiti_lblMeseDal.Left
                panelLimiti_cmbFiltro.Left = panelLimiti_lblFiltro.Left + panelLimiti_lblFiltro.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                panelLimiti_cmbFiltro.Width = panelLimiti_txtAnnoDal.Left + panelLimiti_txtAnnoDal.Width - panelLimiti_cmbFiltro.Left


        End Select

        ' The view button is three standard button widths wide.
        btnVisualizza.Width = MyObjDefinition.WidthStd.Button * 3

        ' The content width is the wider of the grid and the panel. btnAnnulla is right-aligned to
        ' it with a scaled margin of 20, and the form width adds the same margin again.
        LarghezzaForm = gridVisualizza.Width
        If panelLimiti.Width > LarghezzaForm Then LarghezzaForm = panelLimiti.Width
        btnAnnulla.Left = LarghezzaForm - btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        'LARGHEZZA FORM
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' The form height ends 45 scaled units below the close button.
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        ' Worked case with factor 1, a 900 grid, a 700 panel and a 100 close button: LarghezzaForm
        ' is 900, btnAnnulla.Left is 820, the form is 940 wide, the panel left is 120 and the grid
        ' left is 20.
        panelLimiti.Left = (Me.Width - panelLimiti.Width) / 2
        btnVisualizza.Left = (Me.Width - btnVisualizza.Width) / 2

        gridVisualizza.Left = (Me.Width - gridVisualizza.Width) / 2

        'TOOLTIP INFORMAZIONI
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        ' The toolbar's information tooltip is pinned to the form's right edge and given the
        ' toolbar's height.
        tlbStandard.ToolTip.Height = tlbStandard.Height


        ' Centring on screen happens last, once the final size is set.
        CenterToScreen()

    End Sub


#End Region

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Configures the column objects and adds them in display order. The Articolo and Dipendente
    ''' columns are configured and added under identical conditions. Every DataField must match a
    ''' column name created in btnVisualizza_Click.
    ''' </summary>
    Private Sub DefinizioneGrid()

        'DEFINISCE COLONNE
        With gridVisualizza_colID
            .DataField = "ID"
            ' ID is hidden but read from the current row by the edit and delete buttons.
            .Visibile = False
        End With


        With gridVisualizza_colData
            .IndiceDescrizione = MessaggiProgramma.GestioneMovimenti.MovimentoData
            .DataField = "Data"
            .NumberFormat = "Short Date"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centrale
            ' Widths are fractions of the primary screen's width. On a 1920-pixel screen, 0.07
            ' gives CInt(134.4) = 134.
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.07)
            .Locked = True
        End With


        With gridVisualizza_colTipo
            .IndiceDescrizione = MessaggiProgramma.GestioneMovimenti.MovimentoTipo
            .DataField = "Tipo"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.15)
            .Locked = True
        End With

        With gridVisualizza_colDescrizione
            .IndiceDescrizione = MessaggiProgramma.GestioneMovimenti.MovimentoDescrizione
            .DataField = "Descrizione"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.3)
            .Locked = True
        End With

        ' Hidden; it carries the movement's article code, which the edit and delete buttons need.
        With gridVisualizza_colArticoloCodice
            .DataField = "ArticoloCodice"
            .Visibile = False
        End With


        ' In article view every row belongs to the chosen article, so the article column is shown
        ' only in the other views.
        If VisualizzazioneTipo <> MovimentiVisualizzazioneTipo.Articolo Then

            With gridVisualizza_colArticolo
                .IndiceDescrizione = MessaggiProgramma.GestioneMovimenti.ArticoloCodice
                .DataField = "Articolo"
                .Width = CInt(My.Computer.Screen.Bounds.Width * 0.2)
                .Locked = True
            End With
        End If

        With gridVisualizza_colQuantita
            .IndiceDescrizione = MessaggiProgramma.GestioneMovimenti.Quantita
            .DataField = "Quantita"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.06)
            .Locked = True
        End With

        ' The employee column appears only outside employee view and only when
        ' VisualizzaDipendenti is True.
        If (VisualizzazioneTipo <> MovimentiVisualizzazioneTipo.Dipendente) AndAlso VisualizzaDipendenti Then


            With gridVisualizza_colDipendente
                .IndiceDescrizione = MessaggiProgramma.GestioneDipendente.NomeCompleto
                .DataField = "Dipendente"
                .Width = CInt(My.Computer.Screen.Bounds.Width * 0.2)
                .Locked = True
            End With
        End If
        With gridVisualizza_colProgressivo
            ' The running-total header reads as stock availability in article view and as employee
            ' assignments in employee view. Any other view leaves it unset.
            Select Case VisualizzazioneTipo
                Case MovimentiVisualizzazioneTipo.Articolo
                    .IndiceDescrizione = MessaggiProgramma.GestioneMovimenti.DisponibilitaMagazzino
                Case MovimentiVisualizzazioneTipo.Dipendente
                    .IndiceDescrizione = MessaggiProgramma.GestioneMovimenti.AssegnazioniDipendente
            End Select

            .DataField = "Progressivo"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.06)
            .Locked = True
        End With

        With gridVisualizza_colModifica
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centrale
            ' Modifica and DeleteRow have no DataField, so they are pure button columns. Their
            ' images are set below, and clicks go to gridVisualizza_ButtonClick.
            .ButtonStyle = True
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.03)
        End With

        With gridVisualizza_colDeleteRow
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centrale
            .ButtonStyle = True
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.03)
        End With

        'DEFINISCE GRID
        With gridVisualizza
            .AllowAddNew = False
            .AllowDelete = False
            .MaxRow = 25
            .PosizioneRiga = btnVisualizza.PosizioneRiga + 1

            .Columns.Add(gridVisualizza_colID)
            .Columns.Add(gridVisualizza_colData)
            .Columns.Add(gridVisualizza_colTipo)
            .Columns.Add(gridVisualizza_colDescrizione)
            .Columns.Add(gridVisualizza_colArticoloCodice)
            If VisualizzazioneTipo <> MovimentiVisualizzazioneTipo.Articolo Then .Columns.Add(gridVisualizza_colArticolo)
            .Columns.Add(gridVisualizza_colQuantita)
            If (VisualizzazioneTipo <> MovimentiVisualizzazioneTipo.Dipendente) AndAlso VisualizzaDipendenti Then .Columns.Add(gridVisualizza_colDipendente)
            .Columns.Add(gridVisualizza_colProgressivo)
            .Columns.Add(gridVisualizza_colModifica)

            .Columns.Add(gridVisualizza_colDeleteRow)

            ' ButtonAlways shows these buttons on every row, not only in the current cell.
            .Splits(0).DisplayColumns(gridVisualizza_colModifica).ButtonAlways = True
            .Splits(0).DisplayColumns(gridVisualizza_colModifica).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("APRI")

            .Splits(0).DisplayColumns(gridVisualizza_colDeleteRow).ButtonAlways = True
            .Splits(0).DisplayColumns(gridVisualizza_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")

        End With

        Me.Controls.Add(gridVisualizza)

    End Sub

    ''' <summary>
    ''' Does nothing at all while no filter item is selected.
    ''' </summary>
    Private Sub btnVisualizza_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        'INIZIO MOVIMENTI

        If VisualizzazioneTipo = MovimentiVisualizzazioneTipo.Articolo AndAlso _
            panelLimiti_cmbFiltro.SelectedIndex = -1 Then
            Exit Sub
        End If

        If VisualizzazioneTipo = MovimentiVisualizzazioneTipo.Dipendente AndAlso _
            panelLimiti_cmbFiltro.SelectedIndex = -1 Then
            Exit Sub
        End If

        ' Both year boxes are limited to 2000-9999 by Definisci_Limiti, but either can be left
        ' empty. An empty year shows the invalid-range warning and nothing is loaded.
        Dim IntAnnoDal As Integer
        Dim IntAnnoAl As Integer
        If Not Integer.TryParse(panelLimiti_txtAnnoDal.Text, IntAnnoDal) OrElse Not Integer.TryParse(panelLimiti_txtAnnoAl.Text, IntAnnoAl) Then
            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(200), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The grid is hidden and unbound while the table is rebuilt, and shown again only after
        ' the new binding.
        Me.Cursor = Cursors.WaitCursor

        gridVisualizza.Visible = False
        gridVisualizza.DataSource = Nothing

        ' All nine columns are always created, including those the grid doesn't show, so every
        ' DataField set in DefinizioneGrid resolves.
        Dim MovimentiDataTable As New DataTable
        Dim MovimentiDataView = New DataView

        'Definisce la struttura del datatable
        With MovimentiDataTable.Columns

            .Add("ID", GetType(Integer))
            .Add("Data", GetType(DateTime))
            .Add("Tipo", GetType(String))
            .Add("Descrizione", GetType(String))
            .Add("ArticoloCodice", GetType(Integer))
            .Add("Articolo", GetType(String))
            .Add("Quantita", GetType(Double))
            .Add("Dipendente", GetType(String))
            .Add("Progressivo", GetType(Double))
        End With


        ' DirectCast requires SelectedValue to be a boxed Integer. These month IDs are used
        ' directly as month numbers in the dates below.
        Dim IntMeseDal As Integer = DirectCast(panelLimiti_cmbMeseDal.SelectedValue, Integer)
        Dim IntMeseAl As Integer = DirectCast(panelLimiti_cmbMeseAl.SelectedValue, Integer)

        Dim MovimentiColl As List(Of MaterialeMovimentoClass)


        If VisualizzazioneTipo = MovimentiVisualizzazioneTipo.Articolo Then

            ' The range runs from the first day of the start month to the last day of the end
            ' month. Start 1/2023 and end 2/2024 give 2023-01-01 to 2024-02-29, because
            ' DaysInMonth accounts for the leap year. Both ends are midnight values.
            MovimentiColl = GestioneMovimenti.GetMovimentiForMateriale(DirectCast(panelLimiti_cmbFiltro.SelectedValue, Integer), New DateTime(IntAnnoDal, IntMeseDal, 1), New DateTime(IntAnnoAl, IntMeseAl, DateTime.DaysInMonth(IntAnnoAl, IntMeseAl)))

        Else

            ' Any view other than Articolo queries by employee code.
            MovimentiColl = GestioneMovimenti.GetMovimentiForDipendente(DirectCast(panelLimiti_cmbFiltro.SelectedValue, Integer), New DateTime(IntAnnoDal, IntMeseDal, 1), New DateTime(IntAnnoAl, IntMeseAl, DateTime.DaysInMonth(IntAnnoAl, IntMeseAl)))

        End If

        ' The running total starts at zero and is carried through the rows in the order the query
        ' returns them. Nothing here or in the DataView sorts them, so that order decides each
        ' row's total.
        Dim Progressivo As Double = 0

        For Each MovimentoRow In MovimentiColl
            With MovimentiDataTable.Rows.Add
                .Item("ID") = MovimentoRow.ID
                .Item("Data") = MovimentoRow.MovimentoData
                Select Case (MovimentoRow.MovimentoTipo)
                    ' In article view a purchase resets the total to its own quantity instead of
                    ' adding to it. In employee view a purchase leaves the total unchanged.
                    Case EnumMovimentoTipo.Acquisto
                        .Item("Tipo") = ConfigurazioniSoftware.DescrizioniInLingua(MessaggiProgramma.GestioneMovimenti.Acquisto)
                        If VisualizzazioneTipo = MovimentiVisualizzazioneTipo.Articolo Then
                            Progressivo = MovimentoRow.Quantita
                        End If
                    ' Carico adds to article stock but subtracts from the employee's total, and
                    ' Scarico does the opposite. Article example: Acquisto 10, Scarico 3, Carico 5
                    ' gives 10, 7, 12. Employee example: Scarico 4, Carico 1 gives 4, 3.
                    Case EnumMovimentoTipo.Carico
                        .Item("Tipo") = ConfigurazioniSoftware.DescrizioniInLingua(MessaggiProgramma.GestioneMovimenti.MovimentoCarico)
                        If VisualizzazioneTipo = MovimentiVisualizzazioneTipo.Articolo Then
                            Progressivo += MovimentoRow.Quantita
                        ElseIf VisualizzazioneTipo = MovimentiVisualizzazioneTipo.Dipendente Then
                            Progressivo -= MovimentoRow.Quantita
                        End If
                    Case EnumMovimentoTipo.Scarico
                        .Item("Tipo") = ConfigurazioniSoftware.DescrizioniInLingua(MessaggiProgramma.GestioneMovimenti.MovimentoScarico)
                        If VisualizzazioneTipo = MovimentiVisualizzazioneTipo.Articolo Then
                            Progressivo -= MovimentoRow.Quantita
                        ElseIf VisualizzazioneTipo = MovimentiVisualizzazioneTipo.Dipendente Then
                            Progressivo += MovimentoRow.Quantita
                        End If
                End Select

                ' A movement type not handled above gets no Tipo text and repeats the previous
                ' total.
                .Item("Progressivo") = Progressivo
                .Item("Descrizione") = MovimentoRow.MovimentoDescrizione
                .Item("ArticoloCodice") = MovimentoRow.MaterialeCodice

                ' The article description and the employee name are looked up once per movement.
                ' Each lookup must return an object for every code, since its property is read
                ' without a check.
                .Item("Articolo") = GestioneMateriali.GetMateriale_ByID(MovimentoRow.MaterialeCodice).Descrizione
                .Item("Quantita") = MovimentoRow.Quantita
                .Item("Dipendente") = GestioneDipendenti.GetDipendente_ByID(MovimentoRow.DipendenteCodice).NomeCompleto

            End With

        Next


        ' An empty filter and an empty sort keep the table's insertion order, and with it the
        ' order of the running totals.
        MovimentiDataView = New DataView(MovimentiDataTable, String.Empty, String.Empty, DataViewRowState.CurrentRows)
        ' Passing True for holdFields keeps the columns defined in DefinizioneGrid instead of
        ' generating them from the table, so table columns the grid doesn't define stay out of
        ' view.
        gridVisualizza.SetDataBinding(MovimentiDataView, String.Empty, True)
        gridVisualizza.Visible = True
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Handles clicks on the two button columns. gridVisualizza.Col identifies the clicked column,
    ''' and the hidden ID and article-code columns give that row's values.
    ''' </summary>
    Private Sub gridVisualizza_ButtonClick(ByVal sender As Object, ByVal e As ColEventArgs)


        If gridVisualizza.Columns(gridVisualizza.Col) Is gridVisualizza_colModifica Then
            'Procedura Aggiornamento
            Dim GestioneMovimentiDetails = New Movimenti()
            ' The edit dialog receives the movement's ID and article code, plus the shared
            ' configuration and materials module.
            With GestioneMovimentiDetails
                .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                .GestioneMateriali = Me.GestioneMateriali
                .ArticoloID = DirectCast(gridVisualizza_colArticoloCodice.Value, Integer)
                .MovimentoID = DirectCast(gridVisualizza_colID.Value, Integer)
                .VisualizzaDipendenti = Me.VisualizzaDipendenti
                .ShowDialog()
            End With
            ' The list reloads after the dialog closes, whatever the user did in it. It uses the
            ' filter values now in the panel, which may differ from those of the previous load.
            btnVisualizza_Click(Nothing, Nothing)
        ElseIf gridVisualizza.Columns(gridVisualizza.Col) Is gridVisualizza_colDeleteRow Then
            ' The current marquee style is saved and the whole row is highlighted while
            ' confirmation is asked. The saved style is restored whether or not the user confirms.
            Dim intMarqueeStyle As MarqueeEnum = gridVisualizza.MarqueeStyle
            gridVisualizza.MarqueeStyle = MarqueeEnum.HighlightRow

            ' The default button is No, so pressing Enter alone doesn't delete.
            If (MessageBox.Show(gridVisualizza.MsgElimina, String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes) Then
                Dim Movimenti = New List(Of MaterialeMovimentoClass)
                Dim Movimento = New MaterialeMovimentoClass()
                Movimento.ID = DirectCast(gridVisualizza_colID.Value, Integer)
                Movimento.MaterialeCodice = DirectCast(gridVisualizza_colArticoloCodice.Value, Integer)
                ' Deletion goes through Save with a one-item list. The item carries only the ID,
                ' the article code and Elimina set to True.
                Movimento.Elimina = True
                Movimenti.Add(Movimento)
                GestioneMovimenti.Save(Movimenti)
                ' Reloading drops the deleted movement and recomputes the running totals of the
                ' rows after it.
                btnVisualizza_Click(Nothing, Nothing)
            End If
            gridVisualizza.MarqueeStyle = intMarqueeStyle
        End If
    End Sub


    ''' <summary>
    ''' Dispatches on the Tag values assigned to the toolbar buttons in Form_Load.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)

        'Pulsante di Help
        Select Case e.Button.Tag.ToString

            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Visualizzazione Movimenti Magazzino")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Stock Movements View")
                End If

            Case "EXCEL"

                ' This form is hidden while the modal export dialog is open and shown again after
                ' the dialog is disposed. The dialog works directly on gridVisualizza.
                Dim EsportaExcel = New Excel.ExportGrid()

                Me.Visible = False
                EsportaExcel.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                EsportaExcel.GridToExport = gridVisualizza
                EsportaExcel.ShowDialog()
                EsportaExcel.Dispose()
                Me.Visible = True
        End Select

    End Sub

End Class
