' Lets the user choose a month and year range, a customer or administrator, a document type and a
' sort order, then lists the matching payment due dates in a grid they can edit and save.
' Form_Load builds every control, DefinizioneGrid configures the grid columns, and
' ConfiguraOggetti lays them out. btnVisualizza_Click saves the filter options and calls
' AggiornaGrid, which rebuilds dtPagamentiGrid and the DocumentiAperti document cache, then groups
' the grid by the ticked tree nodes. Grid edits adjust each document's remaining amount through
' DocumentiAperti and set bModifica. FunzioniToolbar("SALVA") writes the rows back, records
' payment months on each invoice and reloads. AccontiList carries each customer's advances between
' the grid load, the per-invoice dialog and the save.
Imports Microsoft.VisualBasic.Strings
Imports C1.Win.C1TrueDBGrid
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls
Imports Configurazioni

''' <summary>
''' ConfigurazioniSoftware must be assigned before the form is shown, because Form_Load uses it on
''' its first statement and every later method reads descriptions, images and options from it.
''' </summary>
Public Class Gestione : Inherits MyForm

#Region " Variabili Oggetti del Form "
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
#End Region

#Region " Properties Oggetti del Form "
    ''' <summary>
    ''' Holds the configuration object that Form_Load copies into the four Gestione helper objects.
    ''' All of them, and this form, therefore read the same options and description tables.
    ''' </summary>
    Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property
#End Region

#Region " Controlli Standard della Form "
    ''' <summary>
    ''' Handlers are attached with AddHandler here rather than with Handles clauses. The order of
    ''' the steps below matters: the helper objects get the configuration before their Load calls,
    ''' DefinizioneGrid runs before ConfiguraOggetti because the layout reads the grid's Top and
    ''' Height, and the two selection handlers run last so that they see the combos' initial values.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler gridPagamenti.BeforeColUpdate, AddressOf gridPagamenti_BeforeColUpdate
        AddHandler gridPagamenti.ButtonClick, AddressOf gridPagamenti_ButtonClick
        AddHandler panelLimiti_cmbClienteSeleziona.SelectedIndexChanged, AddressOf panelLimiti_cmbClienteSeleziona_SelectedIndexChanged
        AddHandler panelLimiti_btnClienteSeleziona.Click, AddressOf panelLimiti_btnClienteSeleziona_Click
        AddHandler panelLimiti_cmbAmministratoreSeleziona.SelectedIndexChanged, AddressOf panelLimiti_cmbAmministratoreSeleziona_SelectedIndexChanged
        AddHandler panelLimiti_btnAmministratoreSeleziona.Click, AddressOf panelLimiti_btnAmministratoreSeleziona_Click
        AddHandler btnPagamentoNew.Click, AddressOf btnPagamentoNew_Click
        AddHandler btnVisualizza.Click, AddressOf btnVisualizza_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick

        ' Keeps the form hidden while controls are created and placed. The last statement of this
        ' method shows it again.
        Me.Visible = False

        '------------------------------------------------------------------------
        ' Definizione degli oggetti standard: Font per l applicazione
        ' Titolo della finestra
        '------------------------------------------------------------------------
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")

            ' The title is description 1062 followed by the version label and number in
            ' parentheses.
            Me.Text = .DescrizioniInLingua(1062) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With
        '------------------------------------------------------------------------

        '------------------------------------------------------------------------
        ' Definisco le classi Gestione da utilizzare
        '------------------------------------------------------------------------
        GestioneClienti.ConfigurazioniSoftware = ConfigurazioniSoftware
        ' Each helper gets the same configuration object, so it must be set before any helper
        ' method is called further down.
        GestioneAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneFatture.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestionePagamenti.ConfigurazioniSoftware = ConfigurazioniSoftware
        '------------------------------------------------------------------------

        '------------------------------------------------------------------------
        ' Definizione dell oggetto Clienti
        ' Definizione dell oggetto Amministratori
        '------------------------------------------------------------------------
        GestioneClienti.Load("", False, False, False, 0, False)
        ' Administrators are loaded here with both flags False. A second Load(True, True) call
        ' supplies the data source of the administrator combo later in this method.
        GestioneAmministratori.Load(False, False)
        '------------------------------------------------------------------------

        '--------------------------------------------------------------------------
        ' Definizione della ToolBar standard
        '--------------------------------------------------------------------------
        With tlbStandard
            ' Buttons are added in this order, which is the order they appear on the toolbar.
            With .Buttons
                .Add(tlbBtnHelp)
                .Add(tlbBtnSalva)
                .Add(tlbBtnAbbandona)
                .Add(tlbBtnExcel)
                .Add(tlbBtnOpzioni)
            End With
            ' The ImageKey values set below must exist in imlStandard for the buttons to show an
            ' image.
            .ImageList = ConfigurazioniSoftware.imlStandard

            ' The Tag strings given to these buttons are the values tlbStandard_ButtonClick
            ' switches on. Changing one here means changing the matching Case there.
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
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

            Me.Controls.Add(tlbStandard)
        End With
        '--------------------------------------------------------------------------

        '--------------------------------------------------------------------------
        ' Panel Limiti di Ricerca
        '--------------------------------------------------------------------------
        panelLimiti.PosizioneRiga = 1 : Me.Controls.Add(panelLimiti)

        With panelLimiti_lblMeseDal
            ' The filter panel uses a grid of PosizioneRiga and PosizioneColonna values. The start
            ' month and year sit in columns 1 to 4 of row 1, the end month and year in columns 5
            ' to 8.
            .PosizioneRiga = 1 : .PosizioneColonna = 1 : .IndiceDescrizione = 808
            panelLimiti.Controls.Add(panelLimiti_lblMeseDal)

            With panelLimiti_cmbMeseDal
                .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga : .PosizioneColonna = 2
                .DropDownStyle = ComboBoxStyle.DropDownList
                panelLimiti.Controls.Add(panelLimiti_cmbMeseDal)

                With panelLimiti_cmbMeseDal
                    .ValueMember = "ID" : .DisplayMember = "Descrizione"
                    .DataSource = ConfigurazioniSoftware.GlobalMesi
                    ' The start month defaults to the entry whose ID is 1.
                    .SelectedValue = 1
                End With
            End With

            With panelLimiti_lblAnnoDa
                .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga : .PosizioneColonna = 3 : .IndiceDescrizione = 810
                panelLimiti.Controls.Add(panelLimiti_lblAnnoDa)
            End With

            ' Fills the start year combo from GetAnniDefiniti and makes sure the current year is
            ' present and selected. The current year is inserted just before the first larger
            ' year, or appended at the end if no year is larger. Example: defined years Y-1 and
            ' Y+1 with current year Y give the items Y-1, Y, Y+1, and index 1 is selected. An
            ' empty year list yields only Y.
            With panelLimiti_cmbAnnoDa
                .PosizioneRiga = panelLimiti_lblAnnoDa.PosizioneRiga : .PosizioneColonna = 4
                .Definisci_MaxLenght(4) : .Width = 50 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                Dim index As Integer = -1

                For Each AnnoRow As Integer In ConfigurazioniSoftware.GetAnniDefiniti
                    ' A year equal to the current one is added once and remembered. The index = -1
                    ' test on the next branch stops the current year from being inserted a second
                    ' time.
                    If AnnoRow = Now.Date.Year Then
                        .Items.Add(AnnoRow)
                        index = .Items.Count - 1
                    ElseIf AnnoRow > Now.Date.Year AndAlso index = -1 Then
                        .Items.Add(Now.Date.Year.ToString)
                        index = .Items.Count - 1

                        .Items.Add(AnnoRow.ToString)
                    Else
                        .Items.Add(AnnoRow.ToString)
                    End If
                Next

                ' index stays -1 only when no defined year is equal to or greater than the current
                ' year. In that case the current year is appended and selected.
                If index >= 0 Then
                    .SelectedIndex = index
                Else
                    .Items.Add(Now.Date.Year.ToString)
                    .SelectedIndex = .Items.Count - 1
                End If

                panelLimiti.Controls.Add(panelLimiti_cmbAnnoDa)
            End With

            ' The end of the default range is three months ahead of today. Example: in November,
            ' refDate falls in February, so the end month is February and the end year is the
            ' following year.
            Dim refDate As Date = DateAdd(DateInterval.Month, +3, Now.Date)

            With panelLimiti_lblMeseAl
                .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga : .PosizioneColonna = 5 : .IndiceDescrizione = 809
                panelLimiti.Controls.Add(panelLimiti_lblMeseAl)

                With panelLimiti_cmbMeseAl
                    .PosizioneRiga = panelLimiti_lblMeseAl.PosizioneRiga : .PosizioneColonna = 6
                    .DropDownStyle = ComboBoxStyle.DropDownList
                    panelLimiti.Controls.Add(panelLimiti_cmbMeseAl)

                    With panelLimiti_cmbMeseAl
                        .ValueMember = "ID" : .DisplayMember = "Descrizione"
                        ' The end month combo is bound to GlobalMesi2. Binding the same list
                        ' object to both month combos would make them share one position in the
                        ' form's BindingContext, so they would move together.
                        .DataSource = ConfigurazioniSoftware.GlobalMesi2
                        .SelectedValue = refDate.Month
                    End With
                End With
            End With

            With panelLimiti_lblAnnoA
                .PosizioneRiga = panelLimiti_lblMeseAl.PosizioneRiga : .PosizioneColonna = 7 : .IndiceDescrizione = 810
                panelLimiti.Controls.Add(panelLimiti_lblAnnoA)
            End With

            ' Uses the same fill and insert logic as the start year combo, keyed on refDate.Year
            ' instead of the current year. With refDate crossing into the next year, that year is
            ' inserted if the defined years lack it.
            With panelLimiti_cmbAnnoA
                .PosizioneRiga = panelLimiti_lblAnnoA.PosizioneRiga : .PosizioneColonna = 8
                .Definisci_MaxLenght(4) : .Width = 50 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                Dim index As Integer = -1

                For Each AnnoRow As Integer In ConfigurazioniSoftware.GetAnniDefiniti
                    If AnnoRow = refDate.Year Then
                        .Items.Add(AnnoRow)
                        index = .Items.Count - 1
                    ElseIf AnnoRow > refDate.Year AndAlso index = -1 Then
                        .Items.Add(refDate.Year.ToString)
                        index = .Items.Count - 1

                        .Items.Add(AnnoRow.ToString)
                    Else
                        .Items.Add(AnnoRow.ToString)
                    End If
                Next

                If index >= 0 Then
                    .SelectedIndex = index
                Else
                    .Items.Add(refDate.Year.ToString)
                    .SelectedIndex = .Items.Count - 1
                End If

                panelLimiti.Controls.Add(panelLimiti_cmbAnnoA)
            End With

            ' Row1 is a nested panel placed one row below the year combos. Its children use their
            ' own row and column numbering, starting at 1.
            With panelLimiti_Row1
                .BorderStyle = BorderStyle.None : .PosizioneRiga = panelLimiti_cmbAnnoA.PosizioneRiga + 1
                .Left = 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                panelLimiti.Controls.Add(panelLimiti_Row1)
            End With

            With panelLimiti_lblCliente
                .PosizioneRiga = 1 : .PosizioneColonna = 1 : .IndiceDescrizione = 956
                panelLimiti_Row1.Controls.Add(panelLimiti_lblCliente)
            End With

            ' The customer combo's value is a customer Codice. Selecting -2 makes
            ' panelLimiti_cmbClienteSeleziona_SelectedIndexChanged show the search text box and
            ' button. A value above 0 filters directly on that code. Any other value leaves the ID
            ' filter empty.
            With panelLimiti_cmbClienteSeleziona
                .PosizioneRiga = panelLimiti_lblCliente.PosizioneRiga : .PosizioneColonna = panelLimiti_lblCliente.PosizioneColonna + 1
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Width = Screen.PrimaryScreen.Bounds.Width * 0.2
                panelLimiti_Row1.Controls.Add(panelLimiti_cmbClienteSeleziona)

                With panelLimiti_cmbClienteSeleziona
                    .ValueMember = "Codice" : .DisplayMember = "RagioneSociale"
                    .DataSource = GestioneClienti.Load("RagioneSociale", True, True, False, 0, True)
                    ' The combo starts on -2. Form_Load later calls the selection handler directly
                    ' so that the search controls match this initial choice.
                    .SelectedValue = -2
                End With
            End With

            ' This hidden text box holds the selected customer code as text. AggiornaGrid parses
            ' it for filtering and treats an empty text as no customer filter. btnVisualizza_Click
            ' uses it to pick the default grouping.
            With panelLimiti_txtClienteSelezionatoID
                .Visible = False
                panelLimiti_Row1.Controls.Add(panelLimiti_txtClienteSelezionatoID)
            End With

            ' Shows the name returned by the customer search dialog. It is visible only while the
            ' combo is on -2.
            With panelLimiti_txtClienteSelezionato
                .AutoSize = False : .PosizioneRiga = panelLimiti_cmbClienteSeleziona.PosizioneRiga : .PosizioneColonna = panelLimiti_cmbClienteSeleziona.PosizioneColonna + 1
                .Width = Screen.PrimaryScreen.Bounds.Width * 0.15 : .BackgroundStyle.Border = eStyleBorderType.Solid : .Visible = False
                panelLimiti_Row1.Controls.Add(panelLimiti_txtClienteSelezionato)
            End With

            With panelLimiti_btnClienteSeleziona
                .PosizioneRiga = panelLimiti_txtClienteSelezionato.PosizioneRiga : .PosizioneColonna = panelLimiti_txtClienteSelezionato.PosizioneColonna + 1
                .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo : .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                .Image = ConfigurazioniSoftware.imlStandard.Images("TROVA") : .Visible = False
                panelLimiti_Row1.Controls.Add(panelLimiti_btnClienteSeleziona)
            End With

            With panelLimiti_lblOrdinamento
                .PosizioneRiga = panelLimiti_lblCliente.PosizioneRiga : .PosizioneColonna = panelLimiti_btnClienteSeleziona.PosizioneColonna + 1
                .IndiceDescrizione = 1307
                panelLimiti_Row1.Controls.Add(panelLimiti_lblOrdinamento)
            End With

            ' Each sort Key is lowercased and matched in AggiornaGrid's Select Case. The first
            ' key, "DATA SCADENZA + DATA FATTURA", has no Case of its own and takes the Case Else
            ' ordering. Renaming a key here without changing that Select Case silently changes the
            ' sort.
            Dim SortList As New List(Of GenericListClass), GenerItem As GenericListClass
            panelLimiti_cmbOrdinamento.Visible = True

            GenerItem = New GenericListClass
            GenerItem.Key = "DATA SCADENZA + DATA FATTURA" : GenerItem.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1306)
            SortList.Add(GenerItem)

            GenerItem = New GenericListClass
            GenerItem.Key = "CLIENTE RagioneSociale" : GenerItem.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1203)
            SortList.Add(GenerItem)

            GenerItem = New GenericListClass
            GenerItem.Key = "AMMINISTRATORE + CLIENTE Ragione Sociale" : GenerItem.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(955)
            SortList.Add(GenerItem)

            GenerItem = New GenericListClass
            GenerItem.Key = "DATA FATTURA + DATA SCADENZA" : GenerItem.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1317)
            SortList.Add(GenerItem)

            With panelLimiti_cmbOrdinamento
                .PosizioneRiga = panelLimiti_lblOrdinamento.PosizioneRiga : .PosizioneColonna = panelLimiti_lblOrdinamento.PosizioneColonna + 1
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Width = Screen.PrimaryScreen.Bounds.Width * 0.2

                .ValueMember = "Key" : .DisplayMember = "Descrizione"
                .DataSource = SortList
                ' The initial sort is the one saved in the options by the last
                ' btnVisualizza_Click.
                .SelectedValue = ConfigurazioniSoftware.CurrentOptions.GestionePagamentiClienti_Sort

                panelLimiti_Row1.Controls.Add(panelLimiti_cmbOrdinamento)
            End With

            With panelLimiti_Row2
                .BorderStyle = BorderStyle.None : .PosizioneRiga = panelLimiti_Row1.PosizioneRiga + 1
                .Left = 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                panelLimiti.Controls.Add(panelLimiti_Row2)
            End With

            With panelLimiti_lblAmministratore
                .PosizioneRiga = 1 : .PosizioneColonna = 1 : .IndiceDescrizione = 957
                panelLimiti_Row2.Controls.Add(panelLimiti_lblAmministratore)
            End With

            With panelLimiti_cmbAmministratoreSeleziona
                .PosizioneRiga = panelLimiti_lblAmministratore.PosizioneRiga : .PosizioneColonna = panelLimiti_lblAmministratore.PosizioneColonna + 1
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Width = Screen.PrimaryScreen.Bounds.Width * 0.2
                panelLimiti_Row2.Controls.Add(panelLimiti_cmbAmministratoreSeleziona)

                With panelLimiti_cmbAmministratoreSeleziona
                    ' Works like the customer combo: -2 shows the search controls, a value above 0
                    ' filters on that administrator's code, and other values clear the filter.
                    .ValueMember = "Codice" : .DisplayMember = "Descrizione"
                    .DataSource = GestioneAmministratori.Load(True, True)
                    .SelectedValue = -2
                End With
            End With

            ' Holds the administrator code as text. AggiornaGrid compares it with the customer's
            ' or the document's AmministratoreID. It takes precedence over the customer ID when
            ' btnVisualizza_Click picks the default grouping.
            With panelLimiti_txtAmministratoreSelezionatoID
                .Visible = False
                panelLimiti_Row2.Controls.Add(panelLimiti_txtAmministratoreSelezionatoID)
            End With

            With panelLimiti_txtAmministratoreSelezionato
                .AutoSize = False : .PosizioneRiga = panelLimiti_cmbAmministratoreSeleziona.PosizioneRiga : .PosizioneColonna = panelLimiti_cmbAmministratoreSeleziona.PosizioneColonna + 1
                .Width = Screen.PrimaryScreen.Bounds.Width * 0.15 : .BackgroundStyle.Border = eStyleBorderType.Solid : .Visible = False
                panelLimiti_Row2.Controls.Add(panelLimiti_txtAmministratoreSelezionato)
            End With

            With panelLimiti_btnAmministratoreSeleziona
                .PosizioneRiga = panelLimiti_txtAmministratoreSelezionato.PosizioneRiga : .PosizioneColonna = panelLimiti_txtAmministratoreSelezionato.PosizioneColonna + 1
                .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo : .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                .Image = ConfigurazioniSoftware.imlStandard.Images("TROVA") : .Visible = False
                panelLimiti_Row2.Controls.Add(panelLimiti_btnAmministratoreSeleziona)
            End With

            ' The keys FATTURA, PROFORMA and ALL are compared literally in AggiornaGrid's document
            ' type filter. ALL is also compared in btnVisualizza_Click when grouping by invoice
            ' number.
            Dim DocumentList As New List(Of GenericListClass)
            GenerItem = New GenericListClass
            GenerItem.Key = "FATTURA" : GenerItem.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1027)
            DocumentList.Add(GenerItem)

            GenerItem = New GenericListClass
            GenerItem.Key = "PROFORMA" : GenerItem.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1028)
            DocumentList.Add(GenerItem)

            GenerItem = New GenericListClass
            GenerItem.Key = "ALL" : GenerItem.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1029)
            DocumentList.Add(GenerItem)

            With panelLimiti_lblTipoDocumento
                .PosizioneRiga = panelLimiti_lblAmministratore.PosizioneRiga : .PosizioneColonna = panelLimiti_btnAmministratoreSeleziona.PosizioneColonna + 1
                .IndiceDescrizione = 1026
                panelLimiti_Row2.Controls.Add(panelLimiti_lblTipoDocumento)
            End With

            With panelLimiti_cmbTipoDocumento
                .PosizioneRiga = panelLimiti_lblTipoDocumento.PosizioneRiga : .PosizioneColonna = panelLimiti_lblTipoDocumento.PosizioneColonna + 1
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Width = Screen.PrimaryScreen.Bounds.Width * 0.1
                .ValueMember = "Key" : .DisplayMember = "Descrizione"
                .DataSource = DocumentList
                ' The initial document type comes from the saved options, which
                ' btnVisualizza_Click writes on every search.
                .SelectedValue = ConfigurazioniSoftware.CurrentOptions.GestionePagamentiClienti_TipoDocumento
                panelLimiti_Row2.Controls.Add(panelLimiti_cmbTipoDocumento)
            End With

            ' Row3 shares the row of the year combos. ConfiguraOggetti sets its Left just past the
            ' end year combo, so it sits to the right of the date range.
            With panelLimiti_Row3
                .BorderStyle = BorderStyle.None : .PosizioneRiga = panelLimiti_cmbAnnoDa.PosizioneRiga
                panelLimiti.Controls.Add(panelLimiti_Row3)
            End With

            With panelLimiti_lblPagati
                .IndiceDescrizione = 815 : .PosizioneRiga = 1 : .PosizioneColonna = 1
                panelLimiti_Row3.Controls.Add(panelLimiti_lblPagati)
            End With

            With panelLimiti_chkPagati
                .PosizioneRiga = panelLimiti_lblPagati.PosizioneRiga : .PosizioneColonna = panelLimiti_lblPagati.PosizioneColonna + 1
                ' The paid checkbox starts from the saved option. Its value is passed to
                ' GestionePagamenti.Load in AggiornaGrid.
                .Checked = ConfigurazioniSoftware.CurrentOptions.GestionePagamentiClienti_ShowPagati
                panelLimiti_Row3.Controls.Add(panelLimiti_chkPagati)
            End With
        End With

        ' The grouping panel sits on the same row as the filter panel. ConfiguraOggetti places it
        ' to the right of panelLimiti.
        panelRaggruppamenti.PosizioneRiga = panelLimiti.PosizioneRiga : Me.Controls.Add(panelRaggruppamenti)
        With lblRaggruppamenti
            .IndiceDescrizione = 1018 : .PosizioneRiga = 1 : .PosizioneColonna = 1
            panelRaggruppamenti.Controls.Add(lblRaggruppamenti)
        End With
        ' Each node's Tag is one of the grid column objects. btnVisualizza_Click casts the Tag to
        ' MyDataGridTextColumn and groups by every node whose ImageKey is "ON", so node order is
        ' also grouping order: administrator, then customer, then invoice number.
        With tvwRaggruppamenti
            .PosizioneRiga = lblRaggruppamenti.PosizioneRiga + 1
            .PosizioneColonna = 1
            .ImageList = ConfigurazioniSoftware.imlCheck
            panelRaggruppamenti.Controls.Add(tvwRaggruppamenti)

            Dim GenerNode As MyTreeViewNodeCheck

            GenerNode = New MyTreeViewNodeCheck()
            ' The Tag refers to the column object itself. The column is configured later in
            ' DefinizioneGrid, and the node stays valid because it points to the same instance.
            GenerNode.Tag = gridPagamenti_colAmministratore
            GenerNode.Text = ConfigurazioniSoftware.DescrizioniInLingua(1019)
            .Nodes.Add(GenerNode)

            GenerNode = New MyTreeViewNodeCheck()
            GenerNode.Tag = gridPagamenti_colCliente
            GenerNode.Text = ConfigurazioniSoftware.DescrizioniInLingua(814)
            .Nodes.Add(GenerNode)

            GenerNode = New MyTreeViewNodeCheck()
            GenerNode.Tag = gridPagamenti_colNumeroFattura
            GenerNode.Text = ConfigurazioniSoftware.DescrizioniInLingua(813)
            .Nodes.Add(GenerNode)
        End With

        '--------------------------------------------------------------------------
        ' Definizione della Classi per la Griglia Pagamento
        '--------------------------------------------------------------------------
        DefinizioneGrid()
        '--------------------------------------------------------------------------

        With btnVisualizza
            ' The view button sits on the row below the filter panel. Its width and centering are
            ' set in ConfiguraOggetti.
            .IndiceDescrizione = 811 : .PosizioneRiga = panelLimiti.PosizioneRiga + 1
            Me.Controls.Add(btnVisualizza)
        End With

        With btnPagamentoNew
            ' The new payment button stays hidden. Its text is overwritten with description 1035
            ' in ConfiguraOggetti.
            .Text = "ABC" : .PosizioneRiga = btnVisualizza.PosizioneRiga : .Visible = False
            Me.Controls.Add(btnPagamentoNew)
        End With

        btnAnnulla.IndiceDescrizione = 6 : Me.Controls.Add(btnAnnulla)
        '--------------------------------------------------------------------------

        '--------------------------------------------------------------------------
        ' Definizione delle dimensione degli oggetti e realtivo posizionamento
        '--------------------------------------------------------------------------
        ConfiguraOggetti()
        '--------------------------------------------------------------------------

        panelLimiti_cmbClienteSeleziona_SelectedIndexChanged(Nothing, Nothing)
        ' Both selection handlers are called directly so that the hidden ID boxes and the search
        ' controls match the combos' initial -2 selection. The handlers read only the combos, so
        ' passing Nothing for sender and e is enough.
        panelLimiti_cmbAmministratoreSeleziona_SelectedIndexChanged(Nothing, Nothing)

        Me.Visible = True
    End Sub
    ''' <summary>
    ''' Turns Enter into Tab, so pressing Enter moves focus to the next control instead of doing
    ''' nothing.
    ''' </summary>
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = ChrW(13) Then
            SendKeys.Send(ChrW(9))
        End If
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' The Help, Save and Abandon keys come from the configuration constants. Save and Abandon
        ' go through the same FunzioniToolbar path as the toolbar buttons.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            ' The help topic name depends on the user's language setting. Any value other than
            ' "ITALIANO" opens the English topic.
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Gestione Pagamenti")
            Else
                ConfigurazioniSoftware.Help_Avvia("Payment Management")
            End If
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Salva Then
            Me.FunzioniToolbar("SALVA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Abbandona Then
            Me.FunzioniToolbar("ABBANDONA")
        End If
    End Sub
    ''' <summary>
    ''' Unsaved edits (bModifica) prompt for confirmation, with No as the default button. Answering
    ''' No cancels the close and keeps the edits. Otherwise the form disposes itself here.
    ''' </summary>
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If bModifica Then
            If System.Windows.Forms.MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & System.Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If

        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Sizes and positions are computed from each other in sequence, so the order of these
    ''' assignments matters. The filter panel, then the grid and the cancel button, then the form
    ''' size, and last the centered view button. FattoreH and FattoreV are both 1.0, so they leave
    ''' the screen-scaled values unchanged.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        Const FattoreH As Single = 1.0
        Const FattoreV As Single = 1.0

        ' Runs before any measurement below, which reads control sizes and positions as they stand
        ' after this call.
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            ' Appends the shortcut key name to each tooltip, so the tooltip also shows the key
            ' that triggers the same action in Form_KeyDown.
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With
        With tlbBtnSalva
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Salva.ToString & ")"
        End With
        With tlbBtnAbbandona
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Abbandona.ToString & ")"
        End With

        With panelLimiti_Row3
            ' Row3 is placed 10 scaled pixels to the right of the end year combo's right edge.
            .Left = panelLimiti_cmbAnnoA.Left + panelLimiti_cmbAnnoA.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With

        ' The filter panel's width is the widest right edge among its three row panels, plus
        ' Row1.Left as a right margin. Example: right edges 400, 380 and 420 with Row1.Left 5 give
        ' a width of 425.
        Dim Width As Integer
        Width = panelLimiti_Row1.Left + panelLimiti_Row1.Width

        Width = Math.Max(Width, (panelLimiti_Row2.Left + panelLimiti_Row2.Width))

        Width = Math.Max(Width, (panelLimiti_Row3.Left + panelLimiti_Row3.Width))

        panelLimiti.Width = Width + panelLimiti_Row1.Left

        ' The view button is three standard button widths wide, and the new payment button copies
        ' that width.
        btnVisualizza.Width = MyObjDefinition.WidthStd.Button * 3

        btnPagamentoNew.Text = ConfigurazioniSoftware.DescrizioniInLingua(1035)
        btnPagamentoNew.Width = btnVisualizza.Width

        ' The grid stays hidden until AggiornaGrid fills and shows it. Its Top is placed 20 scaled
        ' pixels below the view button.
        gridPagamenti.Visible = False
        gridPagamenti.Top = btnVisualizza.Top + btnVisualizza.Height + (FattoreV * 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        panelLimiti.Left = FattoreH * 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' The grouping panel starts 5 scaled pixels to the right of the filter panel.
        panelRaggruppamenti.Left = panelLimiti.Left + panelLimiti.Width + (FattoreH * 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        ' The cancel button is placed under the grid and right-aligned with the grouping panel.
        ' The form's width and height then follow from that button's position plus margins.
        btnAnnulla.Top = gridPagamenti.Top + gridPagamenti.Height + (20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        btnAnnulla.Left = panelRaggruppamenti.Left + panelRaggruppamenti.Width - btnAnnulla.Width

        Me.Width = btnAnnulla.Left + btnAnnulla.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + (FattoreV * 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        ' Centers the view button under the filter panel. Example: panel Left 10, panel width 600
        ' and button width 150 give Left = 10 + 225 = 235.
        btnVisualizza.Left = panelLimiti.Left + CInt((panelLimiti.Width - btnVisualizza.Width) / 2)
        btnPagamentoNew.Left = btnVisualizza.Left + btnVisualizza.Width + (FattoreH * 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        ' Moves the toolbar's tooltip area to the right edge of the form and matches its height to
        ' the toolbar.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        ' Centered last, after the final width and height are known.
        Me.CenterToScreen()
    End Sub
    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
#End Region

#Region " Oggetti del Form "
    ''' <summary>
    ''' The in-memory table behind the grid. Its columns are created on the first AggiornaGrid call
    ''' and its rows are rebuilt on every call. Data_Old keeps the due date as loaded. Together with
    ''' ID and DocumentoID, it identifies a payment when rows are matched with the invoice dialog
    ''' and when they are saved after the Data column has been edited.
    ''' </summary>
    Private dtPagamentiGrid As New DataTable

    Private ReadOnly GestioneClienti As New Configurazioni.Clienti
    Private ReadOnly GestioneAmministratori As New Configurazioni.Amministratori
    ''' <summary>
    ''' GestioneFatture reloads documents by invoice date and ID. It also supplies and saves the
    ''' invoice rows whose PagamentiRiferimenti list FunzioniToolbar updates.
    ''' </summary>
    Private ReadOnly GestioneFatture As New Fatture
    Private ReadOnly GestionePagamenti As New Configurazioni.Pagamenti
#End Region

#Region " Variabili del Form "
    ''' <summary>
    ''' Set by grid edits, row deletion and the invoice dialog path, and cleared after a reload.
    ''' When True, btnVisualizza_Click and Form_FormClosing ask before discarding changes.
    ''' </summary>
    Private bModifica As Boolean
    ''' <summary>
    ''' Caches each document shown in the grid under the key year-month-ID, where month is two
    ''' digits. Example: document 57 dated in March of year Y gets the key "Y-03-57". AggiornaGrid
    ''' clears and fills it. Grid edits read and update each document's ResiduoAPagare through the
    ''' same key, so the key format must match everywhere.
    ''' </summary>
    Private ReadOnly DocumentiAperti As New Dictionary(Of String, DocumentoClass)()
    ''' <summary>
    ''' Maps a customer code to that customer's advance payments. AggiornaGrid adds a customer the
    ''' first time one is met. The invoice dialog can replace the list. SALVA writes each list back
    ''' to the customer row.
    ''' </summary>
    Private ReadOnly AccontiList As New Dictionary(Of Integer, List(Of AccontoClienteClass))

    ''' <summary>
    ''' Becomes True in AggiornaGrid when any loaded document has a reference document. Only ever
    ''' set to True in this form. It and the RiferimentoShow option both control the visibility of
    ''' the Riferimento column.
    ''' </summary>
    Private HasRiferimento As Boolean = False
#End Region

#Region " Definizione della Grid Pagamento "
    ''' <summary>
    ''' Configures each grid column's data field, caption index, width and lock state, then adds
    ''' them to the grid in display order. Only Data, Importo, Pagato, DataPagamento and Note are
    ''' left editable. The button columns have no DataField and are handled in
    ''' gridPagamenti_ButtonClick.
    ''' </summary>
    Private Sub DefinizioneGrid()
        With gridPagamenti_colDataFattura
            .IndiceDescrizione = 812 : .DataField = "DataFattura"
            .NumberFormat = "Short Date" : .EnableDateTimeEditor = True
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro : .Locked = True
            .Width = Screen.PrimaryScreen.Bounds.Width * 0.06
        End With

        With gridPagamenti_colDocumentoID
            .DataField = "DocumentoID" : .Visibile = False
        End With

        With gridPagamenti_colNumeroFattura
            .IndiceDescrizione = 813 : .DataField = "NumeroFattura"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Destra : .Locked = True
            .Width = Screen.PrimaryScreen.Bounds.Width * 0.05
        End With

        ' These three value items map stored Boolean text to check images. "True" shows the ON
        ' image, "False" the OFF image, and the text of VariantType.Null shows nothing. The same
        ' three instances are added to the IsNotaCredito, IsProForma and Pagato columns.
        Dim ValoreNull As New ValueItem, ValoreTrue As New ValueItem, ValoreFalse As New ValueItem
        ValoreNull.Value = VariantType.Null.ToString : ValoreNull.DisplayValue = Nothing
        ValoreTrue.Value = Boolean.TrueString : ValoreTrue.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("ON")
        ValoreFalse.Value = Boolean.FalseString : ValoreFalse.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("OFF")

        With gridPagamenti_colIsNotaCredito
            .IndiceDescrizione = 1004 : .DataField = "IsNotaCredito"
            .Width = Screen.PrimaryScreen.Bounds.Width * 0.05
            .ValueItems.Values.Add(ValoreNull) : .ValueItems.Values.Add(ValoreTrue) : .ValueItems.Values.Add(ValoreFalse)
            .Locked = True
        End With

        With gridPagamenti_colIsProForma
            .IndiceDescrizione = 1024 : .DataField = "IsProForma"
            .Width = Screen.PrimaryScreen.Bounds.Width * 0.04
            .ValueItems.Values.Add(ValoreNull) : .ValueItems.Values.Add(ValoreTrue) : .ValueItems.Values.Add(ValoreFalse)
            .Locked = True
        End With

        With gridPagamenti_colRiferimento
            .IndiceDescrizione = 1207 : .DataField = "Riferimento"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Destra : .Locked = True
            .Width = Screen.PrimaryScreen.Bounds.Width * 0.04
            ' The initial visibility comes from the option alone. AggiornaGrid and the options
            ' dialog later also require HasRiferimento.
            .Visibile = ConfigurazioniSoftware.CurrentOptions.GestionePagamentiClienti_RiferimentoShow
        End With

        With gridPagamenti_colAmministratore
            .IndiceDescrizione = 1019 : .DataField = "Amministratore" : .Locked = True
            .Width = Screen.PrimaryScreen.Bounds.Width * 0.12
        End With

        With gridPagamenti_colCliente
            .IndiceDescrizione = 814 : .DataField = "Cliente" : .Locked = True
            .Width = Screen.PrimaryScreen.Bounds.Width * 0.16
        End With

        With gridPagamenti_colClienteID
            .DataField = "ClienteID" : .Visibile = False
        End With

        With gridPagamenti_colTotaleFattura
            .IndiceDescrizione = 827 : .DataField = "TotaleFattura"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Destra : .Locked = True
            .Width = Screen.PrimaryScreen.Bounds.Width * 0.06
        End With

        ' The AccontoResiduo column is configured and added to the grid only when the payment
        ' situation option is on. The DataTable always has an AccontoResiduo column, and
        ' AggiornaGrid fills it only under the same option.
        If ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamenti Then
            With gridPagamenti_colAccontoResiduo
                .IndiceDescrizione = 1380 : .DataField = "AccontoResiduo"
                .Allineamento = MyDataGridTextColumn.valAllineamento.Destra : .Locked = True
                .Width = Screen.PrimaryScreen.Bounds.Width * 0.05
            End With
        End If

        With gridPagamenti_colResiduo
            .IndiceDescrizione = 1339 : .DataField = "Residuo"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Destra : .Locked = True
            .Width = Screen.PrimaryScreen.Bounds.Width * 0.05
        End With

        ' A button column with no DataField that is kept hidden. gridPagamenti_ButtonClick has no
        ' branch for it.
        With gridPagamenti_colFatturaSearch
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro : .ButtonStyle = True : .Locked = True : .Visibile = False
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With

        With gridPagamenti_colData
            .IndiceDescrizione = 804 : .DataField = "Data"
            .NumberFormat = "Short Date" : .EnableDateTimeEditor = True
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .Width = Screen.PrimaryScreen.Bounds.Width * 0.05
        End With

        ' Importo is editable. gridPagamenti_BeforeColUpdate recomputes the document's remaining
        ' amount whenever this column changes.
        With gridPagamenti_colImporto
            .IndiceDescrizione = 805 : .DataField = "Importo"
            .Definisci_Limiti(999999, 0, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            .Width = Screen.PrimaryScreen.Bounds.Width * 0.04
        End With

        ' Clicking this button opens the per-invoice payment dialog in gridPagamenti_ButtonClick.
        With gridPagamenti_colFatturaApri
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro : .ButtonStyle = True : .Locked = True
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With

        ' Pagato is editable. gridPagamenti_ButtonClick adjusts the remaining amount and the
        ' payment date when the event reports this column.
        With gridPagamenti_colPagato
            .IndiceDescrizione = 806 : .DataField = "Pagato"
            .Width = Screen.PrimaryScreen.Bounds.Width * 0.04
            .ValueItems.Values.Add(ValoreNull) : .ValueItems.Values.Add(ValoreTrue) : .ValueItems.Values.Add(ValoreFalse)
        End With

        With gridPagamenti_colDataPagamento
            .IndiceDescrizione = 1016 : .DataField = "DataPagamento"
            .NumberFormat = "Short Date" : .EnableDateTimeEditor = True
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .Width = Screen.PrimaryScreen.Bounds.Width * 0.06
        End With

        With gridPagamenti_colNote
            .IndiceDescrizione = 1083 : .DataField = "Note"
            .Width = Screen.PrimaryScreen.Bounds.Width * 0.1
        End With

        ' Clicking this button calls DeleteRowPagamenti, which marks the row's Elimina flag
        ' instead of removing the row.
        With gridPagamenti_colDeleteRow
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro : .ButtonStyle = True : .Locked = True
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With

        ' Elimina is hidden. AggiornaGrid's view filter starts with NOT Elimina, and a DataView
        ' re-applies its filter as rows change, so marking a row removes it from the visible grid
        ' while it stays in dtPagamentiGrid for SALVA.
        With gridPagamenti_colElimina
            .DataField = "Elimina" : .Visibile = False
        End With

        With gridPagamenti
            ' Built-in add and delete are turned off. New rows come only from
            ' btnPagamentoNew_Click or from the invoice dialog, and deletion only marks Elimina.
            .PosizioneColonna = 1 : .MaxRow = 22
            .AllowDelete = False : .AllowAddNew = False

            .Columns.Add(gridPagamenti_colDataFattura)
            .Columns.Add(gridPagamenti_colDocumentoID)
            .Columns.Add(gridPagamenti_colNumeroFattura)
            .Columns.Add(gridPagamenti_colIsNotaCredito)
            .Columns.Add(gridPagamenti_colIsProForma)
            .Columns.Add(gridPagamenti_colRiferimento)
            .Columns.Add(gridPagamenti_colAmministratore)
            .Columns.Add(gridPagamenti_colCliente)
            .Columns.Add(gridPagamenti_colClienteID)
            .Columns.Add(gridPagamenti_colTotaleFattura)
            ' This condition must match the one that configures colAccontoResiduo above. Otherwise
            ' a column would be added without its settings, or configured but never shown.
            If ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamenti Then .Columns.Add(gridPagamenti_colAccontoResiduo)
            .Columns.Add(gridPagamenti_colResiduo)
            .Columns.Add(gridPagamenti_colFatturaSearch)
            .Columns.Add(gridPagamenti_colData)
            .Columns.Add(gridPagamenti_colImporto)
            .Columns.Add(gridPagamenti_colFatturaApri)
            .Columns.Add(gridPagamenti_colPagato)
            .Columns.Add(gridPagamenti_colDataPagamento)
            .Columns.Add(gridPagamenti_colNote)
            .Columns.Add(gridPagamenti_colDeleteRow)
            .Columns.Add(gridPagamenti_colElimina)

            ' ButtonAlways shows the search, open and delete buttons in every row, not only in the
            ' current cell.
            With .Splits(0)
                .DisplayColumns(gridPagamenti_colFatturaSearch).ButtonAlways = True
                .DisplayColumns(gridPagamenti_colFatturaSearch).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("TROVA")
                .DisplayColumns(gridPagamenti_colFatturaApri).ButtonAlways = True
                .DisplayColumns(gridPagamenti_colFatturaApri).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("APRI")
                .DisplayColumns(gridPagamenti_colDeleteRow).ButtonAlways = True
                .DisplayColumns(gridPagamenti_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
            End With
        End With

        Me.Controls.Add(gridPagamenti)
    End Sub
    ''' <summary>
    ''' Fires before an edited cell is committed. Rows without an invoice number only get a warning
    ''' and return before bModifica is set. Rows added by btnPagamentoNew_Click have no
    ''' NumeroFattura, so they stop here and never reach the DataFattura cast and key lookup below.
    ''' </summary>
    Private Sub gridPagamenti_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs)
        If gridPagamenti_colNumeroFattura.Value Is DBNull.Value Then
            System.Windows.Forms.MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(205), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            Exit Sub
        Else
            ' Example for an Importo change with the document's remaining amount at 300, an old
            ' amount of 100 and a new one of 150. If the row is marked paid, 300 + 100 - 150 =
            ' 250. If not, 300 + 150 - 100 = 350.
            If e.Column.DataColumn Is gridPagamenti_colImporto Then
                ' Aggiorno il residuo da pagare
                Dim Key As String = DirectCast(gridPagamenti_colDataFattura.Value, Date).Year.ToString & "-" & DirectCast(gridPagamenti_colDataFattura.Value, Date).Month.ToString.PadLeft(2, "0"c) & "-" & CType(gridPagamenti_colDocumentoID.Value, Integer).ToString.Trim()
                Dim Totale As Double = DocumentiAperti(Key).ResiduoAPagare

                If gridPagamenti_colPagato.Value Then
                    Totale += e.OldValue - Double.Parse(gridPagamenti_colImporto.Text)
                Else
                    Totale += Double.Parse(gridPagamenti_colImporto.Text) - e.OldValue
                End If

                ' Both the current row's Residuo cell and the cached document are updated, so a
                ' later edit on any row of the same document starts from the new total. Other rows
                ' of that document keep their old Residuo cell until the next reload.
                gridPagamenti_colResiduo.Value = Totale
                DocumentiAperti(Key).ResiduoAPagare = Totale
            End If
        End If

        bModifica = True
    End Sub
    ''' <summary>
    ''' Dispatches on the clicked column. The delete button marks the row. The open button edits all
    ''' payments of the row's document in a dialog and merges them back into dtPagamentiGrid. A
    ''' click reported on the Pagato column moves that payment's amount in or out of the remaining
    ''' amount.
    ''' </summary>
    Private Sub gridPagamenti_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs)
        If e.Column.DataColumn Is gridPagamenti_colDeleteRow Then
            DeleteRowPagamenti()
        Else
            If e.Column.DataColumn Is gridPagamenti_colFatturaApri Then
                Dim DocumentoCliente As DocumentoClass, SearchStr As String, FilterRowView As DataView, PagamentiList As New List(Of PagamentoClass)
                ' The document is reloaded by the row's invoice date and ID. Everything below,
                ' including the acconti lookup and the rows merged back, uses this reloaded
                ' object.
                DocumentoCliente = GestioneFatture.GetByID(DirectCast(gridPagamenti_colDataFattura.Value, Date), gridPagamenti_colDocumentoID.Value)
                ' Filters the grid table by a whole-day range, from the invoice date at midnight
                ' up to but excluding midnight of the next day. AggiornaGrid stores DataFattura at
                ' 12:00, so an exact date comparison would miss those rows. Dates are formatted
                ' with the invariant culture because DataView expressions read #...# literals that
                ' way.
                SearchStr = String.Format(System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat, "DataFattura >= #{0}# AND DataFattura < #{1}#", New Date(DocumentoCliente.Data.Year, DocumentoCliente.Data.Month, DocumentoCliente.Data.Day, New System.Globalization.GregorianCalendar), New Date(DocumentoCliente.Data.Year, DocumentoCliente.Data.Month, DocumentoCliente.Data.Day, New System.Globalization.GregorianCalendar).AddDays(1))
                SearchStr &= " AND DocumentoID = " & DocumentoCliente.ID.ToString
                FilterRowView = New DataView(dtPagamentiGrid, SearchStr, String.Empty, DataViewRowState.CurrentRows)
                ' Collects every current row of this document, including edited rows and rows
                ' marked Elimina, so the dialog starts from the unsaved state shown in the grid.
                For Each rowView As DataRowView In FilterRowView
                    Dim Pagamento As New PagamentoClass

                    With Pagamento
                        .DataScadenzaOld = rowView("Data_Old")
                        .DataScadenza = rowView("Data")
                        .ID = rowView("ID")
                        .Importo = rowView("Importo")
                        .Pagato = rowView("Pagato")
                        If rowView("DataPagamento") IsNot DBNull.Value Then .DataPagamento = rowView("DataPagamento")
                        If rowView("Note") IsNot DBNull.Value Then .Note = rowView("Note").ToString
                        .Elimina = rowView("Elimina")
                    End With

                    PagamentiList.Add(Pagamento)
                Next

                ' Adds stored payments of the document that are not in dtPagamentiGrid. A stored
                ' payment matches a grid row when its due date equals the row's Data_Old and the
                ' IDs are equal, so a due date edited in the grid still matches its original
                ' payment.
                Dim PagList As List(Of PagamentoClass) = GestionePagamenti.LoadForFattura(DocumentoCliente.Data, DocumentoCliente.ID, DocumentoCliente.PagamentiRiferimenti)

                For Each pagInFattura As PagamentoClass In PagList
                    Dim Trovato As Boolean = False

                    For Each pagInGrid As PagamentoClass In PagamentiList
                        If pagInFattura.DataScadenza = pagInGrid.DataScadenzaOld AndAlso pagInFattura.ID = pagInGrid.ID Then
                            Trovato = True : Exit For
                        End If
                    Next

                    If Not Trovato Then
                        Dim Pagamento As New PagamentoClass

                        With Pagamento
                            .DataScadenzaOld = pagInFattura.DataScadenza
                            .DataScadenza = pagInFattura.DataScadenza
                            .ID = pagInFattura.ID
                            .Importo = pagInFattura.Importo
                            .Pagato = pagInFattura.Pagato
                            ' #12:00:00 AM# is Date's default value. Here and elsewhere in this
                            ' form it is treated as no payment date.
                            If pagInFattura.DataPagamento <> #12:00:00 AM# Then .DataPagamento = pagInFattura.DataPagamento
                            .Note = pagInFattura.Note
                            .Elimina = pagInFattura.Elimina
                        End With

                        PagamentiList.Add(Pagamento)
                    End If
                Next

                ' The form is hidden while the modal dialog is open and shown again after the
                ' dialog is disposed.
                With New GestioneSuFattura
                    Me.Visible = False

                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .Documento = DocumentoCliente : .DocumentoPagamenti = PagamentiList

                    ' Customers with code 0 or with no entry in AccontiList get an empty list, so
                    ' the dialog always receives a non-null list.
                    If DocumentoCliente.ClienteCodice > 0 AndAlso AccontiList.ContainsKey(DocumentoCliente.ClienteCodice) Then
                        .AccontiList = AccontiList(DocumentoCliente.ClienteCodice)
                    Else
                        .AccontiList = New List(Of AccontoClienteClass)
                    End If

                    .ShowDialog()

                    ' Only a confirmed dialog changes anything. The customer's advance list is
                    ' replaced with the dialog's list, and every payment the dialog returns is
                    ' written into dtPagamentiGrid.
                    If .bSeleziona Then
                        If DocumentoCliente.ClienteCodice > 0 Then
                            If AccontiList.ContainsKey(DocumentoCliente.ClienteCodice) Then AccontiList.Remove(DocumentoCliente.ClienteCodice)
                            AccontiList.Add(DocumentoCliente.ClienteCodice, .AccontiList)
                        End If

                        ' Aggiorno la Griglia dei Pagamenti
                        For Each Pagamento As Configurazioni.PagamentoClass In .DocumentoPagamenti
                            Dim rowView As DataView, rowDoc As DataRow
                            ' Finds the existing row by document, original due date and payment
                            ' ID. Payments with no matching row become new rows filled with the
                            ' document's data.
                            SearchStr = "DocumentoID = " & DocumentoCliente.ID.ToString
                            SearchStr &= " AND " & String.Format(System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat, "Data_Old = #{0}#", New Date(Pagamento.DataScadenzaOld.Year, Pagamento.DataScadenzaOld.Month, Pagamento.DataScadenzaOld.Day, New System.Globalization.GregorianCalendar))
                            SearchStr &= " AND ID = " & Pagamento.ID.ToString
                            rowView = New DataView(dtPagamentiGrid, SearchStr, String.Empty, DataViewRowState.CurrentRows)
                            If rowView.Count > 0 Then
                                rowDoc = rowView(0).Row
                            Else
                                rowDoc = dtPagamentiGrid.Rows.Add()
                                With rowDoc
                                    .Item("ID") = Pagamento.ID
                                    ' A payment created in the dialog has no original due date.
                                    ' Its current due date is used for Data_Old, so later searches
                                    ' and SALVA can identify the row.
                                    If Pagamento.DataScadenzaOld <> #12:00:00 AM# Then
                                        .Item("Data_Old") = Pagamento.DataScadenzaOld
                                    Else
                                        .Item("Data_Old") = Pagamento.DataScadenza
                                    End If
                                    .Item("DataFattura") = DocumentoCliente.Data
                                    .Item("DocumentoID") = DocumentoCliente.ID
                                    .Item("NumeroFattura") = DocumentoCliente.Numero
                                    .Item("FatturaSigla") = DocumentoCliente.Sigla
                                    .Item("IsNotaCredito") = DocumentoCliente.IsNotaAccredito
                                    .Item("IsProForma") = DocumentoCliente.IsProForma

                                    ' Credit notes store their total as a negative number, as
                                    ' AggiornaGrid does.
                                    If DocumentoCliente.IsNotaAccredito Then
                                        .Item("TotaleFattura") = -DocumentoCliente.TotaleFattura
                                    Else
                                        .Item("TotaleFattura") = DocumentoCliente.TotaleFattura
                                    End If

                                    If DocumentoCliente.AmministratoreID > 0 Then .Item("Amministratore") = GestioneAmministratori.GetAmministratore_ByParameter(DocumentoCliente.AmministratoreID, "", "", "", "", "").Descrizione
                                    .Item("Cliente") = DocumentoCliente.ClienteRagioneSociale
                                End With
                            End If

                            With rowDoc
                                ' Fields the dialog can change are written to both found and new
                                ' rows. Residuo comes from the reloaded document's ResiduoAPagare,
                                ' and a payment date is kept only when the payment is marked paid.
                                .Item("Data") = Pagamento.DataScadenza : .Item("Importo") = Pagamento.Importo : .Item("Pagato") = Pagamento.Pagato : .Item("Residuo") = DocumentoCliente.ResiduoAPagare
                                If Pagamento.Pagato AndAlso Pagamento.DataPagamento <> #12:00:00 AM# Then .Item("DataPagamento") = Pagamento.DataPagamento
                                .Item("Note") = Pagamento.Note : .Item("Elimina") = Pagamento.Elimina
                            End With
                        Next
                    End If

                    .Dispose()
                End With

                Me.Visible = True
            ElseIf e.Column.DataColumn Is gridPagamenti_colPagato Then
                ' Builds the same DocumentiAperti key as gridPagamenti_BeforeColUpdate. Example: a
                ' remaining amount of 500 and a row amount of 200 give 300 when the cell reads
                ' paid, and the payment date becomes today. When it reads unpaid, the amount is
                ' added back and the date is cleared.
                Dim Key As String = DirectCast(gridPagamenti_colDataFattura.Value, Date).Year.ToString & "-" & DirectCast(gridPagamenti_colDataFattura.Value, Date).Month.ToString.PadLeft(2, "0"c) & "-" & CType(gridPagamenti_colDocumentoID.Value, Integer).ToString.Trim()
                Dim Totale As Double = DocumentiAperti(Key).ResiduoAPagare

                If gridPagamenti_colPagato.Value Then
                    Totale -= Double.Parse(gridPagamenti_colImporto.Text) : gridPagamenti_colDataPagamento.Value = Now.Date
                Else
                    Totale += Double.Parse(gridPagamenti_colImporto.Text) : gridPagamenti_colDataPagamento.Value = DBNull.Value
                End If

                gridPagamenti_colResiduo.Value = Totale
                DocumentiAperti(Key).ResiduoAPagare = Totale
            End If
        End If
    End Sub
    ''' <summary>
    ''' Does nothing on an empty grid. The whole row is highlighted during the question and the
    ''' previous marquee style is restored afterwards. Elimina is set only on Yes, but the grid is
    ''' committed and bModifica is set either way.
    ''' </summary>
    Private Sub DeleteRowPagamenti()
        If gridPagamenti.RowCount > 0 Then
            Dim MarqueeStyle As C1.Win.C1TrueDBGrid.MarqueeEnum = gridPagamenti.MarqueeStyle
            gridPagamenti.MarqueeStyle = MarqueeEnum.HighlightRow

            If System.Windows.Forms.MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.EliminaRigaGrid), String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                gridPagamenti_colElimina.Value = True
            End If

            gridPagamenti.MarqueeStyle = MarqueeStyle : gridPagamenti.UpdateData() : bModifica = True
        End If
    End Sub
    ''' <summary>
    ''' Adds a blank row only when the grid is showing. Pagato and Elimina get False so that the
    ''' Boolean columns are not null. AcceptChanges marks the row as unchanged right away.
    ''' </summary>
    Private Sub btnPagamentoNew_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If gridPagamenti.Visible Then
            Dim RowDoc As DataRow = dtPagamentiGrid.Rows.Add()
            RowDoc("Pagato") = False : RowDoc("Elimina") = False
            gridPagamenti.UpdateData() : dtPagamentiGrid.AcceptChanges()
        End If
    End Sub
    ''' <summary>
    ''' Continues if there are no unsaved edits, or if the user answers Yes to discarding them,
    ''' since the test is for anything other than No. The chosen document type, sort and paid flag
    ''' are saved as options before reloading, so the next Form_Load starts from them.
    ''' </summary>
    Private Sub btnVisualizza_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Controllo se ci sono dei dati inseriti
        If Not bModifica OrElse System.Windows.Forms.MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & System.Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.No Then
            gridPagamenti.Visible = False

            With ConfigurazioniSoftware.CurrentOptions
                .GestionePagamentiClienti_TipoDocumento = panelLimiti_cmbTipoDocumento.SelectedValue.ToString
                .GestionePagamentiClienti_Sort = panelLimiti_cmbOrdinamento.SelectedValue.ToString
                .GestionePagamentiClienti_ShowPagati = panelLimiti_chkPagati.Checked
                .Save()
            End With

            AggiornaGrid()

            ' aggiorno il raggruppamento della griglia
            gridPagamenti.DataView = DataViewEnum.GroupBy
            gridPagamenti.GroupByAreaVisible = False
            ' The loop bound is read once, so removing index 0 that many times empties the
            ' grouping. A For Each over the collection would fail because the collection changes
            ' while it is being enumerated.
            For i As Integer = 1 To gridPagamenti.GroupedColumns.Count
                gridPagamenti.GroupedColumns.RemoveAt(0)
            Next

            ' When an administrator or customer filter is set, the tree's ticks are overwritten so
            ' the grid groups by that column alone, with the administrator taking precedence. With
            ' neither set, the user's own ticks are kept.
            If panelLimiti_txtAmministratoreSelezionatoID.Text.Length > 0 Then
                ' Seleziono l'amministratore
                For Each tvwNode As MyTreeViewNodeCheck In tvwRaggruppamenti.Nodes
                    Dim ColNome As String = DirectCast(tvwNode.Tag, MyDataGridTextColumn).DataField.ToLower
                    If ColNome = "amministratore" Then
                        tvwNode.ImageKey = "ON"
                    Else
                        tvwNode.ImageKey = "OFF"
                    End If
                Next
            ElseIf panelLimiti_txtClienteSelezionatoID.Text.Length > 0 Then
                ' Seleziono il cliente
                For Each tvwNode As MyTreeViewNodeCheck In tvwRaggruppamenti.Nodes
                    Dim ColNome As String = DirectCast(tvwNode.Tag, MyDataGridTextColumn).DataField.ToLower
                    If ColNome = "cliente" Then
                        tvwNode.ImageKey = "ON"
                    Else
                        tvwNode.ImageKey = "OFF"
                    End If
                Next
            End If

            For Each Node As MyTreeViewNodeCheck In tvwRaggruppamenti.Nodes
                If Node.ImageKey = "ON" Then
                    Dim Colonna As MyDataGridTextColumn = Node.Tag
                    gridPagamenti.GroupedColumns.Add(Colonna)
                    ' With ALL document types, grouping by invoice number adds IsProForma as a
                    ' further level, so an invoice and a pro forma with the same number fall into
                    ' separate groups.
                    If panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "ALL" AndAlso Colonna Is gridPagamenti_colNumeroFattura Then gridPagamenti.GroupedColumns.Add(gridPagamenti_colIsProForma)
                    ' Each grouped column shows its group footer at the top, with the column
                    ' caption as the footer text.
                    Colonna.GroupInfo.Position = GroupPositionEnum.TopFooter : Colonna.GroupInfo.FooterText = Colonna.GroupInfo.HeaderText
                End If
            Next
            ' Group footers show the sums of Residuo and Importo. The grid groups and expands its
            ' first group row only when a customer or administrator filter is set.
            gridPagamenti_colResiduo.Aggregate = AggregateEnum.Sum
            gridPagamenti_colImporto.Aggregate = AggregateEnum.Sum
            If panelLimiti_txtClienteSelezionatoID.Text.Length > 0 OrElse panelLimiti_txtAmministratoreSelezionatoID.Text.Length > 0 Then gridPagamenti.ExpandGroupRow(0)

            bModifica = False
        End If
    End Sub
    ''' <summary>
    ''' Validates the range, rebuilds dtPagamentiGrid from GestionePagamenti.Load and refills the
    ''' DocumentiAperti cache. Each loaded payment must pass the customer, administrator and
    ''' document type filters to get a row. A DataView then hides rows marked Elimina or falling
    ''' outside the range, and applies the chosen sort.
    ''' </summary>
    Private Sub AggiornaGrid()
        Dim AnnoDa As Integer, AnnoA As Integer
        ' Months are compared by SelectedIndex, not by value, so GlobalMesi and GlobalMesi2 must
        ' list the months in the same order. A start after the end, in the same year or across
        ' years, only shows a warning and leaves the grid as it was. An empty or non-numeric year
        ' text gets the same warning.
        If Not Integer.TryParse(panelLimiti_cmbAnnoDa.Text, AnnoDa) OrElse Not Integer.TryParse(panelLimiti_cmbAnnoA.Text, AnnoA) OrElse (panelLimiti_cmbMeseDal.SelectedIndex > panelLimiti_cmbMeseAl.SelectedIndex AndAlso AnnoDa = AnnoA) OrElse _
            AnnoDa > AnnoA Then
            System.Windows.Forms.MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(200), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
        Else
            ' The wait cursor and the hidden grid are both reset at the end of the success branch
            ' only.
            Me.Cursor = Cursors.WaitCursor : gridPagamenti.Visible = False

            ' Rows are cleared on every call. Columns are created only the first time, when the
            ' table has none.
            dtPagamentiGrid.Rows.Clear()
            With dtPagamentiGrid.Columns
                If .Count = 0 Then
                    .Add("ID", GetType(Integer))
                    .Add("Data_Old", GetType(Date))
                    .Add("DataFattura", GetType(Date))
                    .Add("DocumentoID", GetType(Integer))
                    .Add("NumeroFattura", GetType(Integer))
                    .Add("FatturaSigla", GetType(String))
                    .Add("IsNotaCredito", GetType(Boolean))
                    .Add("IsProForma", GetType(Boolean))
                    .Add("Riferimento", GetType(String))
                    .Add("Amministratore", GetType(String))
                    .Add("Cliente", GetType(String))
                    .Add("ClienteID", GetType(Integer))
                    .Add("TotaleFattura", GetType(Double))
                    .Add("Residuo", GetType(Double))
                    .Add("AccontoResiduo", GetType(Double))
                    .Add("Data", GetType(Date))
                    .Add("Importo", GetType(Double))
                    .Add("Pagato", GetType(Boolean))
                    .Add("DataPagamento", GetType(Date))
                    .Add("Note", GetType(String))
                    .Add("Elimina", GetType(Boolean))
                End If
            End With

            ' The cache is rebuilt from scratch, so ResiduoAPagare changes made by earlier grid
            ' edits are dropped.
            DocumentiAperti.Clear()
            Dim PagamentiList As List(Of PagamentoClass)
            ' The start and end month values come from the combos' ID values. Passing 0 as the
            ' last argument is the only form used in this class.
            PagamentiList = GestionePagamenti.Load(panelLimiti_cmbMeseDal.SelectedValue, AnnoDa, panelLimiti_cmbMeseAl.SelectedValue, AnnoA, panelLimiti_chkPagati.Checked, 0)

            Dim ContieneProForma As Boolean = False
            For Each Pagamento As PagamentoClass In PagamentiList
                ' Builds the same key format used by the grid event handlers, with the month
                ' padded to two digits. Each document is fetched once per reload, however many of
                ' its payments are loaded.
                Dim key As String = Pagamento.DataFattura.Year.ToString & "-" & Pagamento.DataFattura.Month.ToString.PadLeft(2, "0"c) & "-" & Pagamento.DocumentoID
                Dim Documento As DocumentoClass

                If DocumentiAperti.ContainsKey(key) Then
                    Documento = DocumentiAperti(key)
                Else
                    Documento = GestioneFatture.GetByID(Pagamento.DataFattura, Pagamento.DocumentoID)
                    DocumentiAperti.Add(key, Documento)
                End If

                ' The customer object is used below without a null check, including for payments
                ' with ClienteID 0, whose Codice is tested against 0.
                Dim ClienteClass As ClienteClass = GestioneClienti.GetCliente_ByCodice(Pagamento.ClienteID)

                ' When the customer combo's value is 0, only payments without a customer
                ' (ClienteID 0) pass. Any other combo value lets every payment through to the ID
                ' test below.
                If panelLimiti_cmbClienteSeleziona.SelectedValue <> 0 OrElse Pagamento.ClienteID = 0 Then
                    ' An empty ID box means no customer filter. Otherwise the payment's customer
                    ' must equal the parsed code.
                    If panelLimiti_txtClienteSelezionatoID.Text.Length = 0 OrElse Pagamento.ClienteID = Integer.Parse(panelLimiti_txtClienteSelezionatoID.Text) Then
                        ' For a payment with a customer, the administrator is the customer's
                        ' AmministratoreID. Without a customer, the document's AmministratoreID is
                        ' compared instead.
                        If panelLimiti_txtAmministratoreSelezionatoID.Text.Length = 0 OrElse _
                            (ClienteClass.Codice > 0 AndAlso Integer.Parse(panelLimiti_txtAmministratoreSelezionatoID.Text) = ClienteClass.AmministratoreID) OrElse _
                            (ClienteClass.Codice = 0 AndAlso Integer.Parse(panelLimiti_txtAmministratoreSelezionatoID.Text) = Documento.AmministratoreID) Then
                            ' FATTURA keeps only documents that are not pro forma, PROFORMA keeps
                            ' only pro forma documents, and ALL keeps both.
                            If panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "ALL" OrElse (panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "FATTURA" AndAlso Not Documento.IsProForma) OrElse (panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "PROFORMA" AndAlso Documento.IsProForma) Then
                                Dim rowPagamento As DataRow = dtPagamentiGrid.Rows.Add()

                                rowPagamento("ID") = Pagamento.ID
                                rowPagamento("Data_Old") = Pagamento.DataScadenza
                                ' The invoice date is stored at 12:00. gridPagamenti_ButtonClick
                                ' searches DataFattura by whole-day range for this reason.
                                rowPagamento("DataFattura") = New Date(Pagamento.DataFattura.Year, Pagamento.DataFattura.Month, Pagamento.DataFattura.Day, 12, 0, 0, New System.Globalization.GregorianCalendar)
                                rowPagamento("DocumentoID") = Pagamento.DocumentoID : rowPagamento("NumeroFattura") = Documento.Numero
                                rowPagamento("FatturaSigla") = Documento.Sigla
                                rowPagamento("IsNotaCredito") = Documento.IsNotaAccredito
                                rowPagamento("IsProForma") = Documento.IsProForma
                                If Documento.IsProForma Then ContieneProForma = True

                                ' Only the first reference document is shown. Example: a non pro
                                ' forma document referring to number 12 with sigla "A" shows
                                ' description 1209 followed by " 12-A". Without a sigla, the "-"
                                ' part is omitted.
                                If Documento.DocumentoRiferimenti.Count > 0 Then
                                    Dim docRiferimento As DocumentoClass = GestioneFatture.GetByID(Documento.DocumentoRiferimenti(0).DocumentoRiferimentoData, Documento.DocumentoRiferimenti(0).DocumentoRiferimentoID)

                                    If Documento.IsProForma Then
                                        rowPagamento("Riferimento") = ConfigurazioniSoftware.DescrizioniInLingua(1208)
                                    Else
                                        rowPagamento("Riferimento") = ConfigurazioniSoftware.DescrizioniInLingua(1209)
                                    End If

                                    rowPagamento("Riferimento") &= " " & docRiferimento.Numero.ToString.Trim

                                    If docRiferimento.Sigla.Length > 0 Then
                                        rowPagamento("Riferimento") = rowPagamento("Riferimento").ToString & "-" & docRiferimento.Sigla
                                    End If

                                    HasRiferimento = True
                                End If

                                ' The Amministratore column shows the customer's administrator
                                ' description when there is one, otherwise the payment's
                                ' ClienteRiferimento.
                                If ClienteClass.AmministratoreID > 0 Then
                                    rowPagamento("Amministratore") = GestioneAmministratori.GetAmministratore_ByParameter(ClienteClass.AmministratoreID, "", "", "", "", "").Descrizione
                                Else
                                    rowPagamento("Amministratore") = Pagamento.ClienteRiferimento
                                End If

                                rowPagamento("Cliente") = Pagamento.Cliente : rowPagamento("ClienteID") = Pagamento.ClienteID

                                ' Credit notes show a negative total, as in the invoice dialog
                                ' path.
                                If Documento.IsNotaAccredito Then
                                    rowPagamento("TotaleFattura") = -Pagamento.TotaleFattura
                                Else
                                    rowPagamento("TotaleFattura") = Pagamento.TotaleFattura
                                End If

                                rowPagamento("Data") = Pagamento.DataScadenza : rowPagamento("Importo") = Pagamento.Importo : rowPagamento("Pagato") = Pagamento.Pagato

                                ' The remaining amount counts all stored payments of the document,
                                ' not only those in the date range, by summing the amounts not yet
                                ' paid. Example: instalments of 100 paid, 150 unpaid and 50 unpaid
                                ' give 200. The value is recomputed for each row of the same
                                ' document, and the cached document's ResiduoAPagare is
                                ' overwritten with it.
                                Dim Residuo As Double = 0
                                ' Calcolo il Residuo del Pagamento
                                Dim PagamentiDocList As List(Of PagamentoClass) = GestionePagamenti.LoadForFattura(Documento.Data, Documento.ID, Documento.PagamentiRiferimenti)
                                For Each pagamentoDoc As PagamentoClass In PagamentiDocList
                                    If Not pagamentoDoc.Pagato Then
                                        Residuo += pagamentoDoc.Importo
                                    End If
                                Next

                                ' The remaining advance is the sum of positive Importo values
                                ' minus the sum of positive ImportoUtilizzato values. Example:
                                ' advances of 500 and 200, with 300 used, give 400. A customer's
                                ' list is added to AccontiList only the first time that customer
                                ' is met, so a list replaced by the dialog is not overwritten
                                ' during this loop.
                                If ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamenti AndAlso ClienteClass.Codice > 0 Then
                                    If Not AccontiList.ContainsKey(ClienteClass.Codice) Then AccontiList.Add(ClienteClass.Codice, ClienteClass.Acconti)
                                    Dim Acconto As Double = 0
                                    For Each rowAcconto As AccontoClienteClass In ClienteClass.Acconti
                                        If rowAcconto.Importo > 0 Then Acconto += rowAcconto.Importo
                                        If rowAcconto.ImportoUtilizzato > 0 Then Acconto -= rowAcconto.ImportoUtilizzato
                                    Next
                                    rowPagamento("AccontoResiduo") = Acconto
                                End If

                                rowPagamento("Residuo") = Residuo
                                Documento.ResiduoAPagare = Residuo

                                ' A payment date is shown only for paid payments that have a date
                                ' other than Date's default.
                                If Pagamento.Pagato AndAlso Pagamento.DataPagamento <> #12:00:00 AM# Then rowPagamento("DataPagamento") = Pagamento.DataPagamento
                                rowPagamento("Note") = Pagamento.Note : rowPagamento("Elimina") = False
                            End If
                        End If
                    End If
                End If
            Next

            Dim Sort As String
            ' Matches on the lowercased sort key. The first sort option, and any unknown key,
            ' falls to Case Else and sorts by due date, then invoice date, then document. Every
            ' ordering ends with DocumentID, so payments of different documents on the same dates
            ' stay apart.
            Select Case panelLimiti_cmbOrdinamento.SelectedValue.ToString.ToLower
                Case "cliente ragionesociale" : Sort = "Cliente, Data, DataFattura, DocumentoID"
                Case "amministratore + cliente ragione sociale" : Sort = "Amministratore, Cliente, Data, DataFattura, DocumentoID"
                Case "data fattura + data scadenza" : Sort = "DataFattura, DocumentoID, Data"
                Case Else : Sort = "Data, DataFattura, DocumentoID"
            End Select

            ' The view keeps rows not marked Elimina whose due date runs from the first day of the
            ' start month to the last day of the end month. DaysInMonth gives that last day, so
            ' February of a leap year ends on the 29th.
            Dim Search As String = "NOT Elimina AND " & String.Format(System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat, "Data >= #{0}#", New Date(AnnoDa, panelLimiti_cmbMeseDal.SelectedValue, 1, New System.Globalization.GregorianCalendar))
            Search &= " AND " & String.Format(System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat, "Data <= # {0} #", New Date(AnnoA, panelLimiti_cmbMeseAl.SelectedValue, DateTime.DaysInMonth(AnnoA, panelLimiti_cmbMeseAl.SelectedValue), New System.Globalization.GregorianCalendar))

            Dim GridView As New DataView(dtPagamentiGrid, Search, Sort, DataViewRowState.CurrentRows)

            ' The grid is bound to the DataView, so later changes to the rows are filtered and
            ' sorted live.
            gridPagamenti.SetDataBinding(GridView, String.Empty, True)
            ' The pro forma column is shown only if this reload produced at least one pro forma
            ' row. The Riferimento column needs both HasRiferimento and the option.
            gridPagamenti.Splits(0).DisplayColumns(gridPagamenti_colIsProForma).Visible = ContieneProForma
            gridPagamenti.Splits(0).DisplayColumns(gridPagamenti_colRiferimento).Visible = (HasRiferimento AndAlso ConfigurazioniSoftware.CurrentOptions.GestionePagamentiClienti_RiferimentoShow)

            gridPagamenti.Visible = True
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub
#End Region  ' Pagamenti

#Region " Definizione dell'oggetto Cliente e dell'Amministratore "
    ''' <summary>
    ''' CInt of a SelectedValue of Nothing gives 0, which falls into Case Else and clears the
    ''' filter. -2 clears the ID and shows the search controls, whose result fills the ID. A
    ''' positive code goes straight into the hidden ID box.
    ''' </summary>
    Private Sub panelLimiti_cmbClienteSeleziona_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Select Case CInt(panelLimiti_cmbClienteSeleziona.SelectedValue)
            Case -2
                panelLimiti_txtClienteSelezionatoID.Text = String.Empty
                panelLimiti_txtClienteSelezionato.Visible = True : panelLimiti_btnClienteSeleziona.Visible = True
            Case Is > 0
                panelLimiti_txtClienteSelezionatoID.Text = CType(panelLimiti_cmbClienteSeleziona.SelectedValue, Integer).ToString
                panelLimiti_txtClienteSelezionato.Visible = False : panelLimiti_btnClienteSeleziona.Visible = False
            Case Else
                panelLimiti_txtClienteSelezionatoID.Text = String.Empty
                panelLimiti_txtClienteSelezionato.Visible = False : panelLimiti_btnClienteSeleziona.Visible = False
        End Select
    End Sub
    ''' <summary>
    ''' Opens the customer search modally while this form is hidden. Only a confirmed selection
    ''' overwrites the ID and name, so cancelling keeps the previous choice.
    ''' </summary>
    Private Sub panelLimiti_btnClienteSeleziona_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With New Ricerca.Clienti
            Me.Visible = False

            .ConfigurazioniSoftware = ConfigurazioniSoftware : .GestioneClienti = GestioneClienti : .ShowNewButton = False
            .ShowDialog()
            If .bSeleziona Then
                panelLimiti_txtClienteSelezionatoID.Text = .RowCliente("Codice").ToString
                panelLimiti_txtClienteSelezionato.Text = .RowCliente("RagioneSociale").ToString
            End If

            Me.Visible = True

            .Dispose()
        End With
    End Sub
    ''' <summary>
    ''' Mirrors the customer handler for the administrator combo: -2 shows the search controls, a
    ''' positive value fills the ID, and anything else clears it.
    ''' </summary>
    Private Sub panelLimiti_cmbAmministratoreSeleziona_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Select Case CInt(panelLimiti_cmbAmministratoreSeleziona.SelectedValue)
            Case -2
                panelLimiti_txtAmministratoreSelezionatoID.Text = String.Empty
                panelLimiti_txtAmministratoreSelezionato.Visible = True : panelLimiti_btnAmministratoreSeleziona.Visible = True
            Case Is > 0
                panelLimiti_txtAmministratoreSelezionatoID.Text = CType(panelLimiti_cmbAmministratoreSeleziona.SelectedValue, Integer).ToString
                panelLimiti_txtAmministratoreSelezionato.Visible = False : panelLimiti_btnAmministratoreSeleziona.Visible = False
            Case Else
                panelLimiti_txtAmministratoreSelezionatoID.Text = String.Empty
                panelLimiti_txtAmministratoreSelezionato.Visible = False : panelLimiti_btnAmministratoreSeleziona.Visible = False
        End Select
    End Sub
    ''' <summary>
    ''' Opens the administrator search modally while this form is hidden. Only a confirmed selection
    ''' writes the code and description into the hidden ID box and the visible name box.
    ''' </summary>
    Private Sub panelLimiti_btnAmministratoreSeleziona_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With New Ricerca.Amministratori
            Me.Visible = False

            .ConfigurazioniSoftware = ConfigurazioniSoftware : .GestioneAmministratori = GestioneAmministratori : .ShowNewButton = False
            .ShowDialog()
            If .bSeleziona Then
                panelLimiti_txtAmministratoreSelezionatoID.Text = .RowRicerca("Codice").ToString
                panelLimiti_txtAmministratoreSelezionato.Text = .RowRicerca("Descrizione").ToString
            End If

            Me.Visible = True

            .Dispose()
        End With
    End Sub
#End Region  ' Cliente - Amministratore

#Region " Definizione della Toolbar "
    ''' <summary>
    ''' Dispatches on the button Tag set in Form_Load. Save and Abandon share FunzioniToolbar with
    ''' the keyboard shortcuts in Form_KeyDown.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Select Case e.Button.Tag.ToString
            Case "SALVA" : Me.FunzioniToolbar("SALVA")
            Case "ABBANDONA" : Me.FunzioniToolbar("ABBANDONA")
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Gestione Pagamenti")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Payment Management")
                End If
            Case "EXCEL"
                ' Exports gridPagamenti as it is currently bound and grouped, with this form
                ' hidden while the export dialog is open.
                With New Excel.ExportGrid
                    Me.Visible = False

                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .GridToExport = gridPagamenti
                    .ShowDialog()

                    Me.Visible = True
                    .Dispose()
                End With
            Case "OPZIONI"
                ' The options dialog can change RiferimentoShow, so the Riferimento column's
                ' visibility is reapplied after it closes.
                With New Opzioni

                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .ShowDialog()
                    gridPagamenti.Splits(0).DisplayColumns(gridPagamenti_colRiferimento).Visible = (HasRiferimento AndAlso ConfigurazioniSoftware.CurrentOptions.GestionePagamentiClienti_RiferimentoShow)
                End With
        End Select
    End Sub
    ''' <summary>
    ''' SALVA commits the pending cell edit, writes every eligible row through
    ''' GestionePagamenti.Save, records each payment's year-month on its invoice row and reloads.
    ''' ABBANDONA reloads without saving, discarding edits without asking.
    ''' </summary>
    Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)
        Select Case CodiceFunzione
            Case "SALVA"
                Me.Cursor = Cursors.WaitCursor

                gridPagamenti.UpdateData()
                ' After AcceptChanges every row is Unchanged. The unfiltered view below therefore
                ' covers every row, including rows marked Elimina and rows outside the visible
                ' filter, sorted by due date.
                dtPagamentiGrid.AcceptChanges()

                Dim rowViewPagamenti As New DataView(dtPagamentiGrid, String.Empty, "Data", DataViewRowState.CurrentRows)
                Dim PagamentiList As New List(Of PagamentoClass)
                Dim ClientiAcconti As New List(Of Integer)
                For Each rowPagamento As DataRowView In rowViewPagamenti
                    ' Rows without a due date or an invoice number are skipped. This covers blank
                    ' rows from btnPagamentoNew_Click.
                    If rowPagamento("Data") IsNot DBNull.Value AndAlso rowPagamento("NumeroFattura") IsNot DBNull.Value Then
                        If ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamenti AndAlso rowPagamento("ClienteID") IsNot DBNull.Value Then
                            Dim ClienteID As Integer = rowPagamento("ClienteID")
                            ' Each customer's advance list is copied into that customer's row at
                            ' most once, tracked through ClientiAcconti. The customer table is
                            ' saved only if at least one list was copied.
                            If ClienteID > 0 AndAlso Not ClientiAcconti.Contains(ClienteID) AndAlso AccontiList.ContainsKey(ClienteID) Then
                                GestioneClienti.GetClienteRow(ClienteID)("Acconti") = AccontiList(ClienteID)
                                ClientiAcconti.Add(ClienteID)
                            End If
                        End If

                        Dim Pagamento As New PagamentoClass

                        With Pagamento
                            ' Only rows with an ID carry the original due date and ID, so Save can
                            ' tell existing payments from new ones. Elimina is passed along as
                            ' stored.
                            If rowPagamento("ID") IsNot DBNull.Value Then
                                .DataScadenzaOld = rowPagamento("Data_Old")
                                .ID = rowPagamento("ID")
                            End If

                            .DataFattura = rowPagamento("DataFattura")
                            .DocumentoID = rowPagamento("DocumentoID")
                            .DataScadenza = rowPagamento("Data")
                            If rowPagamento("Importo") IsNot DBNull.Value Then .Importo = rowPagamento("Importo")
                            If rowPagamento("Pagato") IsNot DBNull.Value Then .Pagato = rowPagamento("Pagato")
                            If rowPagamento("DataPagamento") IsNot DBNull.Value Then .DataPagamento = rowPagamento("DataPagamento")
                            If rowPagamento("Note") IsNot DBNull.Value Then .Note = rowPagamento("Note").ToString
                            If rowPagamento("Elimina") IsNot DBNull.Value Then .Elimina = rowPagamento("Elimina")
                        End With

                        PagamentiList.Add(Pagamento)
                    End If
                Next

                GestionePagamenti.Save(PagamentiList)
                If ClientiAcconti.Count > 0 Then GestioneClienti.SaveTable()

                For Each rowPag As DataRow In dtPagamentiGrid.Rows
                    If rowPag("Data") IsNot DBNull.Value Then
                        ' This key is year-month with no zero padding. Example: March of year Y
                        ' gives "Y-3", unlike the padded DocumentiAperti key. The invoice table is
                        ' saved only when this key is new to the invoice's PagamentiRiferimenti
                        ' list.
                        Dim KeyPaga As String = DirectCast(rowPag("Data"), Date).Year.ToString.TrimEnd & "-" & DirectCast(rowPag("Data"), Date).Month.ToString.TrimEnd
                        Dim Data As Date = rowPag("DataFattura"), ID As Integer = rowPag("DocumentoID")
                        Dim rowDoc As DataRow = GestioneFatture.GetFatturaRow(Data, ID)
                        If Not rowDoc Is Nothing Then
                            ' A missing list is created first, so the Contains check below never
                            ' runs on DBNull.
                            If rowDoc("PagamentiRiferimenti") Is DBNull.Value Then rowDoc("PagamentiRiferimenti") = New List(Of String)
                            If Not CType(rowDoc("PagamentiRiferimenti"), List(Of String)).Contains(KeyPaga) Then
                                CType(rowDoc("PagamentiRiferimenti"), List(Of String)).Add(KeyPaga)

                                GestioneFatture.SaveTable(rowDoc.Table, Data.Month, Data.Year)
                            End If
                        End If
                    End If
                Next

                ' Reloading rebuilds the grid and the cache from the saved state. bModifica is
                ' then cleared.
                AggiornaGrid()

                bModifica = False
                Me.Cursor = Cursors.Default
            Case "ABBANDONA"
                ' Esco dalla griglia di inserimento dati
                Me.Cursor = Cursors.WaitCursor

                ' Discards unsaved edits by reloading from storage, with no confirmation.
                ' AccontiList entries changed through the invoice dialog stay in memory, because
                ' AggiornaGrid only adds customers that are missing.
                AggiornaGrid()

                bModifica = False
                Me.Cursor = Cursors.Default
        End Select
    End Sub
#End Region

End Class
