' Lists documents from GestioneFatture in a grouped grid with summed amounts, filtered by date
' range, client, administrator and type (FATTURA, PROFORMA, DDT or ALL). The open button on a row
' also builds an electronic-invoice XML file from text templates, then opens the document in a
' GestioneManuale dialog. Form_Load builds the filter controls and the grid. AggiornaGrid refills
' dtFattureGrid whenever Visualizza is pressed or a child dialog closes. Hidden ID text boxes, set
' by the combo handlers or the search dialogs, carry the client and administrator filters into
' AggiornaGrid. ReplaceBookmark fills <<name>> markers and drops whole <<start>>…<<end>> blocks
' whose value is empty.
Option Explicit On
Option Strict On

Imports Configurazioni

Partial Public Class FattureElettroniche

    ''' <summary>
    ''' Shared settings object. Form_Load reads it at once and passes it to the managers and every
    ''' child dialog, so it must be assigned before the form loads.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    ''' <summary>
    ''' Backing table for the grid. AggiornaGrid creates its columns on the first call only, then
    ''' clears and refills its rows on every call.
    ''' </summary>
    Private ReadOnly dtFattureGrid As New Data.DataTable

    ''' <summary>
    ''' Form_Load assigns ConfigurazioniSoftware to these managers before it loads any data through
    ''' them.
    ''' </summary>
    Private ReadOnly GestioneClienti As New Configurazioni.Clienti
    Private ReadOnly GestioneFatture As New Configurazioni.Fatture
    Private ReadOnly GestioneAmministratori As New Configurazioni.Amministratori

    ''' <summary>
    ''' Not used for filtering here. It is only forwarded to the GestioneManuale dialog when a
    ''' document is opened from the grid.
    ''' </summary>
    Private _VisualizzaPagamenti As Boolean = False
    Public Property VisualizzaPagamenti() As Boolean
        Get
            Return _VisualizzaPagamenti
        End Get
        Set(ByVal value As Boolean)
            _VisualizzaPagamenti = value
        End Set
    End Property
    Private ReadOnly GestionePagamenti As New Configurazioni.Pagamenti
    Private ReadOnly GestioneCodiciIva As New Configurazioni.CodiciIva
    Private ReadOnly GestionePagamentiConfigura As New Configurazioni.PagamentiConfigura

    ''' <summary>
    ''' AggiornaGrid sets this to True when a listed document has at least one reference, and
    ''' nothing here sets it back to False. Combined with the RicercaAvanzata_RiferimentoShow
    ''' option, it decides whether the Riferimento column is shown.
    ''' </summary>
    Private HasRiferimento As Boolean = False

    ''' <summary>
    ''' Handlers are attached before the combos get their DataSource, so SelectedIndexChanged can
    ''' fire during binding. The explicit handler calls at the end of this method set the final
    ''' state in any case.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler gridFatture.ButtonClick, AddressOf gridFatture_ButtonClick
        AddHandler panelLimiti_cmbClienteSeleziona.SelectedIndexChanged, AddressOf panelLimiti_cmbClienteSeleziona_SelectedIndexChanged
        AddHandler panelLimiti_btnClienteSeleziona.Click, AddressOf panelLimiti_btnClienteSeleziona_Click
        AddHandler panelLimiti_cmbAmministratoreSeleziona.SelectedIndexChanged, AddressOf panelLimiti_cmbAmministratoreSeleziona_SelectedIndexChanged
        AddHandler panelLimiti_btnAmministratoreSeleziona.Click, AddressOf panelLimiti_btnAmministratoreSeleziona_Click
        AddHandler btnVisualizza.Click, AddressOf btnVisualizza_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        ' The form stays hidden while its controls are created and laid out. It becomes visible
        ' again only after ConfiguraOggetti has sized it.
        Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(DirectCast(Me, Object), "")
            ' The title is built from description 1003, the localized version label and the
            ' version number, for example "<title> (<label> <version>)".
            Text = .DescrizioniInLingua(1003) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        ' Each button's Tag must match a Case in tlbStandard_ButtonClick. A button whose tag is
        ' not listed there does nothing when clicked.
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .Buttons.Add(tlbBtnExcel)
            .Buttons.Add(tlbBtnOpzioni)
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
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
            Me.Controls.Add(tlbStandard)
        End With

        GestioneClienti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneFatture.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestionePagamenti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestionePagamentiConfigura.ConfigurazioniSoftware = ConfigurazioniSoftware

        ' These results are discarded. The combo bindings below call Load again with other
        ' arguments and bind the tables those calls return.
        GestioneClienti.Load("", False, False, False, 0, False)
        GestioneAmministratori.Load(False, False)

        ' Controls are placed by row and column slots. Each slot is derived from the previous
        ' control's slot + 1, so inserting a control shifts only the controls chained after it.
        panelLimiti_Row1.PosizioneRiga = 1
        Me.Controls.Add(panelLimiti_Row1)

        With panelLimiti_lblDataDa
            .IndiceDescrizione = 1216
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelLimiti_Row1.Controls.Add(panelLimiti_lblDataDa)
        End With
        With panelLimiti_txtDataDa
            .PosizioneRiga = panelLimiti_lblDataDa.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblDataDa.PosizioneColonna + 1
            ' The start date defaults to January 1 of the current year.
            .Value = New System.DateTime(Now.Date.Year, 1, 1)
            panelLimiti_Row1.Controls.Add(panelLimiti_txtDataDa)
        End With
        With panelLimiti_lblDataA
            .IndiceDescrizione = 1217
            .PosizioneRiga = panelLimiti_lblDataDa.PosizioneRiga
            .PosizioneColonna = panelLimiti_txtDataDa.PosizioneColonna + 1
            panelLimiti_Row1.Controls.Add(panelLimiti_lblDataA)
        End With
        With panelLimiti_txtDataA
            .PosizioneRiga = panelLimiti_lblDataA.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblDataA.PosizioneColonna + 1
            ' The end date defaults to the last day of the current month. For example, in month 2
            ' of a leap year DaysInMonth returns 29.
            .Value = New System.DateTime(Now.Date.Year, Now.Date.Month, Date.DaysInMonth(Now.Date.Year, Now.Date.Month))
            panelLimiti_Row1.Controls.Add(panelLimiti_txtDataA)
        End With

        panelLimiti_Row2.PosizioneRiga = panelLimiti_Row1.PosizioneRiga + 1
        Me.Controls.Add(panelLimiti_Row2)

        With panelLimiti_lblCliente
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 956
            panelLimiti_Row2.Controls.Add(panelLimiti_lblCliente)
        End With
        With panelLimiti_cmbClienteSeleziona
            .PosizioneRiga = panelLimiti_lblCliente.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblCliente.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            ' Combo width is a fraction of the screen width. On a 1920-pixel screen, 0.2 gives
            ' 384.
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.2)
            panelLimiti_Row2.Controls.Add(panelLimiti_cmbClienteSeleziona)
            .ValueMember = "Codice"
            .DisplayMember = "RagioneSociale"
            ' The combo's value is the client Codice and its display text is RagioneSociale.
            ' AggiornaGrid reads this value through CInt, so entries are expected to carry integer
            ' codes.
            .DataSource = GestioneClienti.Load("RagioneSociale", True, True, False, 0, True)
            ' Value -2 selects the search mode in
            ' panelLimiti_cmbClienteSeleziona_SelectedIndexChanged, in which the name box and
            ' search button are shown.
            .SelectedValue = -2
        End With
        ' Never shown. AggiornaGrid parses its Text as the client filter, and empty text means no
        ' client filter.
        With panelLimiti_txtClienteSelezionatoID
            .Visible = False
            panelLimiti_Row2.Controls.Add(panelLimiti_txtClienteSelezionatoID)
        End With
        ' Shows the name picked in the client search dialog. It is visible only while the combo is
        ' on -2.
        With panelLimiti_txtClienteSelezionato
            .AutoSize = False
            .PosizioneRiga = panelLimiti_cmbClienteSeleziona.PosizioneRiga
            .PosizioneColonna = panelLimiti_cmbClienteSeleziona.PosizioneColonna + 1
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.3)
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
            .Visible = False
            panelLimiti_Row2.Controls.Add(panelLimiti_txtClienteSelezionato)
        End With
        With panelLimiti_btnClienteSeleziona
            .PosizioneRiga = panelLimiti_txtClienteSelezionato.PosizioneRiga
            .PosizioneColonna = panelLimiti_txtClienteSelezionato.PosizioneColonna + 1
            ' A square button of 30 units, scaled separately on each axis by the screen factors.
            .Height = CInt(ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo * 30)
            .Width = CInt(ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo * 30)
            .Image = ConfigurazioniSoftware.imlStandard.Images("TROVA")
            .Visible = False
            panelLimiti_Row2.Controls.Add(panelLimiti_btnClienteSeleziona)
        End With

        With panelLimiti_lblAmministratore
            ' Placed one row below the client controls inside panel row 2, using the same column
            ' chain.
            .PosizioneRiga = panelLimiti_lblCliente.PosizioneRiga + 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 957
            panelLimiti_Row2.Controls.Add(panelLimiti_lblAmministratore)
        End With
        ' Built the same way as the client combo. The value is the administrator Codice, and -2
        ' starts search mode.
        With panelLimiti_cmbAmministratoreSeleziona
            .PosizioneRiga = panelLimiti_lblAmministratore.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblAmministratore.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.2)
            panelLimiti_Row2.Controls.Add(panelLimiti_cmbAmministratoreSeleziona)
            .ValueMember = "Codice"
            .DisplayMember = "Descrizione"
            .DataSource = GestioneAmministratori.Load(True, True)
            .SelectedValue = -2
        End With
        ' Never shown. AggiornaGrid parses its Text as the administrator filter, and empty text
        ' means no administrator filter.
        With panelLimiti_txtAmministratoreSelezionatoID
            .Visible = False
            panelLimiti_Row2.Controls.Add(panelLimiti_txtAmministratoreSelezionatoID)
        End With
        With panelLimiti_txtAmministratoreSelezionato
            .AutoSize = False
            .PosizioneRiga = panelLimiti_cmbAmministratoreSeleziona.PosizioneRiga
            .PosizioneColonna = panelLimiti_cmbAmministratoreSeleziona.PosizioneColonna + 1
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.3)
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
            .Visible = False
            panelLimiti_Row2.Controls.Add(panelLimiti_txtAmministratoreSelezionato)
        End With
        With panelLimiti_btnAmministratoreSeleziona
            .PosizioneRiga = panelLimiti_txtAmministratoreSelezionato.PosizioneRiga
            .PosizioneColonna = panelLimiti_txtAmministratoreSelezionato.PosizioneColonna + 1
            .Height = CInt(ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo * 30)
            .Width = CInt(ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo * 30)
            .Image = ConfigurazioniSoftware.imlStandard.Images("TROVA")
            .Visible = False
            panelLimiti_Row2.Controls.Add(panelLimiti_btnAmministratoreSeleziona)
        End With

        ' The Key strings are compared literally in AggiornaGrid, both in the type filter and in
        ' the column-visibility switch, so they must stay in step with those checks.
        Dim objList As New List(Of GenericListClass)
        Dim objListItem As GenericListClass
        objListItem = New GenericListClass
        With objListItem
            .Key = "FATTURA"
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1027)
        End With
        objList.Add(objListItem)
        objListItem = New GenericListClass
        With objListItem
            .Key = "PROFORMA"
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1028)
        End With
        objList.Add(objListItem)
        objListItem = New GenericListClass
        With objListItem
            .Key = "DDT"
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1413)
        End With
        objList.Add(objListItem)
        objListItem = New GenericListClass
        With objListItem
            .Key = "ALL"
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1029)
        End With
        objList.Add(objListItem)

        ' Placed after DataA on row 1, so row 1 reads: date from, date to, document type, sort
        ' order.
        With panelLimiti_lblTipoDocumento
            .PosizioneRiga = panelLimiti_lblDataDa.PosizioneRiga
            .PosizioneColonna = panelLimiti_txtDataA.PosizioneColonna + 1
            .IndiceDescrizione = 1026
            panelLimiti_Row1.Controls.Add(panelLimiti_lblTipoDocumento)
        End With
        With panelLimiti_cmbTipoDocumento
            .PosizioneRiga = panelLimiti_lblTipoDocumento.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblTipoDocumento.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.12)
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            ' Bound to the in-memory list, so SelectedValue returns the Key string.
            .DataSource = objList
            panelLimiti_Row1.Controls.Add(panelLimiti_cmbTipoDocumento)
        End With

        With panelLimiti_lblFattureSort
            .PosizioneRiga = panelLimiti_lblTipoDocumento.PosizioneRiga
            .PosizioneColonna = panelLimiti_cmbTipoDocumento.PosizioneColonna + 1
            .IndiceDescrizione = 1147
            panelLimiti_Row1.Controls.Add(panelLimiti_lblFattureSort)
        End With
        With panelLimiti_cmbFattureSort
            .PosizioneRiga = panelLimiti_lblFattureSort.PosizioneRiga
            .PosizioneColonna = panelLimiti_lblFattureSort.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.12)
            panelLimiti_Row1.Controls.Add(panelLimiti_cmbFattureSort)
        End With

        ' Placed on the row below panel row 2. DefinizioneGrid then puts the grid one row below
        ' this button.
        With btnVisualizza
            .IndiceDescrizione = 811
            .PosizioneRiga = panelLimiti_Row2.PosizioneRiga + 1
            Me.Controls.Add(btnVisualizza)
        End With

        ' Must run before the sort list is built, because the sort keys and captions come from the
        ' DataField and IndiceDescrizione values set in DefinizioneGrid.
        DefinizioneGrid()
        Dim objListSort As New List(Of GenericListClass)
        Dim objListSortItem As GenericListClass
        objListSortItem = New GenericListClass
        With objListSortItem
            ' Sort keys are comma-separated column names passed straight to DataView.Sort in
            ' AggiornaGrid. They therefore have to match the dtFattureGrid column names.
            .Key = gridFatture_colData.DataField & "," & gridFatture_colNumero.DataField
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(gridFatture_colData.IndiceDescrizione) & ", " & ConfigurazioniSoftware.DescrizioniInLingua(gridFatture_colNumero.IndiceDescrizione)
        End With
        objListSort.Add(objListSortItem)
        objListSortItem = New GenericListClass
        With objListSortItem
            .Key = gridFatture_colClienteCodice.DataField & "," & gridFatture_colData.DataField & "," & gridFatture_colNumero.DataField
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(gridFatture_colClienteCodice.IndiceDescrizione)
        End With
        objListSort.Add(objListSortItem)
        objListSortItem = New GenericListClass
        With objListSortItem
            .Key = gridFatture_colCliente.DataField & "," & gridFatture_colData.DataField & "," & gridFatture_colNumero.DataField
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(gridFatture_colCliente.IndiceDescrizione)
        End With
        objListSort.Add(objListSortItem)
        objListSortItem = New GenericListClass
        With objListSortItem
            ' Amount sorts use a single column, with no date or number tiebreak.
            .Key = gridFatture_colImponibile.DataField
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(gridFatture_colImponibile.IndiceDescrizione)
        End With
        objListSort.Add(objListSortItem)
        objListSortItem = New GenericListClass
        With objListSortItem
            .Key = gridFatture_colTotale.DataField
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(gridFatture_colTotale.IndiceDescrizione)
        End With
        objListSort.Add(objListSortItem)
        With panelLimiti_cmbFattureSort
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            .DataSource = objListSort
            ' This literal must equal the first item's key, which is built from the DataField
            ' values "DataFattura" and "NumeroFattura". If those fields are renamed, the default
            ' selection no longer matches any key.
            .SelectedValue = "DataFattura,NumeroFattura"
        End With

        With btnAnnulla
            .IndiceDescrizione = 6
            ' The grid's row is set in DefinizioneGrid, so this button lands directly under the
            ' grid.
            .PosizioneRiga = gridFatture.PosizioneRiga + 1
            Me.Controls.Add(btnAnnulla)
        End With

        ' Runs after every control has its slot, because it computes sizes and positions from the
        ' placed controls.
        ConfiguraOggetti()
        ' Forces the combo handlers once with the initial -2 values, so the hidden ID boxes and
        ' the search controls match the starting selection.
        Call panelLimiti_cmbClienteSeleziona_SelectedIndexChanged(Nothing, Nothing)
        Call panelLimiti_cmbAmministratoreSeleziona_SelectedIndexChanged(Nothing, Nothing)
        Me.Visible = True
    End Sub

    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Pressing Enter sends a Tab, which moves focus to the next control instead of triggering
        ' a button.
        If e.KeyChar = Microsoft.VisualBasic.ChrW(13) Then
            SendKeys.Send(vbTab)
        End If
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' The help topic name is chosen by the user language. Only "ITALIANO" gets the Italian
        ' topic, and every other language gets the English one.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Ricerca Avanzata Fatture")
            Else
                ConfigurazioniSoftware.Help_Avvia("Invoices Advanced Search")
            End If
        End If
    End Sub

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Applies the standard control configuration first, because the widths and positions computed
    ''' below depend on the sizes it sets.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(DirectCast(Me, System.Windows.Forms.Form), Nothing)
        With tlbBtnHelp
            ' Appends the help key's enum name in parentheses to the Help tooltip.
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With
        btnVisualizza.Width = MyObjDefinition.WidthStd.Button * 3
        ' The grid stays hidden until the first AggiornaGrid call fills it.
        gridFatture.Visible = False
        ' Right-aligns Annulla with the grid. For example, grid Left 10 and Width 900 with an
        ' 80-wide button give Left 830.
        btnAnnulla.Left = gridFatture.Left + gridFatture.Width - btnAnnulla.Width
        ' The form width is the right edge of Annulla plus a scaled 20-unit margin. The height
        ' adds a scaled 45-unit margin below Annulla.
        Me.Width = CInt(btnAnnulla.Left + btnAnnulla.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        Me.Height = CInt(btnAnnulla.Top + btnAnnulla.Height + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo))
        ' Centers each panel row in the form. A 1000-wide form and an 800-wide panel give Left
        ' 100.
        panelLimiti_Row1.Left = CInt((Me.Width - panelLimiti_Row1.Width) / 2)
        panelLimiti_Row2.Left = CInt((Me.Width - panelLimiti_Row2.Width) / 2)
        btnVisualizza.Left = CInt((Me.Width - btnVisualizza.Width) / 2)
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height
        Me.CenterToScreen()
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Defines every grid column, then adds them to the grid and turns on grouping with summed
    ''' amount columns. The DataField names must match the columns AggiornaGrid creates in
    ''' dtFattureGrid.
    ''' </summary>
    Private Sub DefinizioneGrid()

        With gridFatture_colData
            .IndiceDescrizione = 812
            .DataField = "DataFattura"
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centrato
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.07)
        End With
        With gridFatture_colID
            .DataField = "ID"
            .Visibile = False
        End With
        With gridFatture_colNumero
            .IndiceDescrizione = 813
            .DataField = "NumeroFattura"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Destra
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.07)
        End With

        ' These three value items are shared by the three flag columns. They map the text "True"
        ' and "False" to the ON and OFF check images, and the Null text to no image.
        Dim objVIText As New C1.Win.C1TrueDBGrid.ValueItem
        Dim objVITrue As New C1.Win.C1TrueDBGrid.ValueItem
        Dim objVIFalse As New C1.Win.C1TrueDBGrid.ValueItem
        objVIText.Value = VariantType.Null.ToString
        objVIText.DisplayValue = Nothing
        objVITrue.Value = True.ToString
        objVITrue.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("ON")
        objVIFalse.Value = False.ToString
        objVIFalse.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("OFF")

        With gridFatture_colIsNotaCredito
            .IndiceDescrizione = 1004
            .DataField = "IsNotaCredito"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.05)
            .ValueItems.Values.Add(objVIText)
            .ValueItems.Values.Add(objVITrue)
            .ValueItems.Values.Add(objVIFalse)
            .Locked = True
        End With
        With gridFatture_colRiferimento
            .IndiceDescrizione = 1207
            .DataField = "Riferimento"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Destra
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.04)
            ' Sets the initial visibility only. AggiornaGrid and the Options toolbar button
            ' recompute it from HasRiferimento and this option.
            .Visibile = ConfigurazioniSoftware.CurrentOptions.RicercaAvanzata_RiferimentoShow
        End With
        With gridFatture_colIsProForma
            .IndiceDescrizione = 1024
            .DataField = "IsProForma"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.05)
            .ValueItems.Values.Add(objVIText)
            .ValueItems.Values.Add(objVITrue)
            .ValueItems.Values.Add(objVIFalse)
            .Locked = True
        End With
        With gridFatture_colIsDDT
            .IndiceDescrizione = 1414
            .DataField = "IsDdt"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.05)
            .ValueItems.Values.Add(objVIText)
            .ValueItems.Values.Add(objVITrue)
            .ValueItems.Values.Add(objVIFalse)
            .Locked = True
        End With
        With gridFatture_colClienteCodice
            .IndiceDescrizione = 99
            .DataField = "ClienteCodice"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Destra
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.07)
        End With
        With gridFatture_colCliente
            .IndiceDescrizione = 702
            .DataField = "Cliente"
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.2)
        End With
        ' Hidden column holding the document's list of amounts per VAT code.
        With gridFatture_colImporti
            .DataField = "Importi"
            .Visibile = False
        End With
        ' The four amount columns use the number format from settings and are summed by the
        ' grouping set up at the end of this method.
        With gridFatture_colImponibile
            .IndiceDescrizione = 1005
            .DataField = "Imponibile"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Destra
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.06)
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
        End With
        With gridFatture_colIva
            .IndiceDescrizione = 1006
            .DataField = "Iva"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Destra
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.06)
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
        End With
        With gridFatture_colRitenuta
            .IndiceDescrizione = 1007
            .DataField = "Ritenuta"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Destra
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.08)
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
        End With
        With gridFatture_colTotale
            .IndiceDescrizione = 827
            .DataField = "TotaleFattura"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Destra
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.08)
            .NumberFormat = ConfigurazioniSoftware.GetFormatoNumeri
        End With

        ' Has no DataField and is only used as the grouping column, so every row falls into a
        ' single group.
        With gridFatture_colGroupBy
            .IndiceDescrizione = 1017
            .Visibile = False
        End With
        ' The grid's button column. gridFatture_ButtonClick ignores clicks in every other column.
        With gridFatture_colOpen
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centrato
            .ButtonStyle = True
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.03)
        End With

        With gridFatture
            .PosizioneColonna = 1
            .MaxRow = 22
            .AllowDelete = False
            .AllowAddNew = False
            ' Placed on the row after Visualizza. btnAnnulla's row is then derived from this one
            ' in Form_Load.
            .PosizioneRiga = btnVisualizza.PosizioneRiga + 1
            .AllowColSelect = False
            .AllowSort = False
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
            ' ButtonAlways shows the open button on every row, not only on the current cell.
            .Splits(0).DisplayColumns(gridFatture_colOpen).ButtonAlways = True
            .Splits(0).DisplayColumns(gridFatture_colOpen).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("APRI")
            Me.Controls.Add(gridFatture)
            ' GroupBy view with the group area hidden. Grouping on colGroupBy puts all rows in one
            ' group, and its header and footer carry the Sum aggregates set below.
            .DataView = C1.Win.C1TrueDBGrid.DataViewEnum.GroupBy
            .GroupByAreaVisible = False
            .GroupedColumns.Add(gridFatture_colGroupBy)
            gridFatture_colImponibile.Aggregate = C1.Win.C1TrueDBGrid.AggregateEnum.Sum
            gridFatture_colIva.Aggregate = C1.Win.C1TrueDBGrid.AggregateEnum.Sum
            gridFatture_colRitenuta.Aggregate = C1.Win.C1TrueDBGrid.AggregateEnum.Sum
            gridFatture_colTotale.Aggregate = C1.Win.C1TrueDBGrid.AggregateEnum.Sum
            ' The sums are shown in both the group header and the group footer, and the footer
            ' reuses the header text.
            gridFatture_colGroupBy.GroupInfo.Position = C1.Win.C1TrueDBGrid.GroupPositionEnum.HeaderAndFooter
            gridFatture_colGroupBy.GroupInfo.FooterText = gridFatture_colGroupBy.GroupInfo.HeaderText
        End With

    End Sub

    ''' <summary>
    ''' Handles clicks on a row's open button. It loads the document, fills placeholder dictionaries
    ''' and runs the header, line, recap and payment templates through ReplaceBookmark. It writes
    ''' the result to FE-Send.xml, then opens the document in GestioneManuale and refreshes the grid
    ''' when that dialog closes.
    ''' </summary>
    Private Sub gridFatture_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs)
        If Not e.Column.DataColumn Is gridFatture_colOpen Then Exit Sub

        Me.Visible = False
        Dim objInserimento As New GestioneManuale
        With objInserimento
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            ' The date and ID in the current row's hidden and visible columns identify the
            ' document. Both the row lookup and GetByID use that pair.
            .rigaFattura = GestioneFatture.GetFatturaRow(CDate(gridFatture_colData.Value), CInt(gridFatture_colID.Value))
            Dim cFattura As DocumentoClass = GestioneFatture.GetByID(CDate(gridFatture_colData.Value), CInt(gridFatture_colID.Value))
            ' The document's amounts indexed by VAT code, keeping the first entry for each code.
            ' Code 1 is used for the body line and as the source of the withholding rate.
            Dim Importi As New Dictionary(Of Integer, DocumentoImportoClass)
            For Each item In cFattura.Importi
                If Not Importi.ContainsKey(item.CodiceIva) Then
                    Importi.Add(item.CodiceIva, item)
                End If
            Next
            Dim dicInfo As New Dictionary(Of String, String)
            With dicInfo
                ' A VAT number takes precedence over a fiscal code. If neither is set, none of
                ' these three keys is added and ReplaceBookmark leaves their markers untouched.
                If ConfigurazioniSoftware.CurrentUser.PartitaIva.Length > 0 Then
                    .Add("AziendaPartitaIva", ConfigurazioniSoftware.CurrentUser.PartitaIva)
                    ' Empty values make ReplaceBookmark remove the template's <<start>>…<<end>>
                    ' block around that marker, so these elements are dropped from the output.
                    .Add("AziendaCodiceFiscale", String.Empty)
                    .Add("PecDestinatario", String.Empty)
                ElseIf ConfigurazioniSoftware.CurrentUser.CodiceFiscale.Length > 0 Then
                    .Add("AziendaPartitaIva", "0000000")
                    .Add("AziendaCodiceFiscale", ConfigurazioniSoftware.CurrentUser.CodiceFiscale)
                    .Add("PecDestinatario", String.Empty)
                End If
                .Add("CodiceDestinatario", String.Empty)
                ' ProgressivoInvio is the year followed by a two-digit month and a four-digit ID.
                ' For example, month 3 and ID 27 give the year followed by "030027".
                .Add("ProgressivoInvio", cFattura.Data.Year.ToString & cFattura.Data.Month.ToString.PadLeft(2, "0"c) & cFattura.ID.ToString.PadLeft(4, "0"c))
                .Add("AziendaDenominazione", ConfigurazioniSoftware.CurrentUser.RagioneSociale)
                ' RegimeFiscale 1 maps to RF02 and 2 maps to RF19. Any other value, including 0,
                ' maps to RF01.
                Select Case ConfigurazioniSoftware.CurrentOptions.RegimeFiscale
                    Case 1
                        .Add("AziendaRegimeFiscale", "RF02")
                    Case 2
                        .Add("AziendaRegimeFiscale", "RF19")
                    Case Else
                        .Add("AziendaRegimeFiscale", "RF01")
                End Select
                .Add("AziendaIndirizzo", ConfigurazioniSoftware.CurrentUser.Indirizzo)
                .Add("AziendaCap", ConfigurazioniSoftware.CurrentUser.CAP)
                .Add("AziendaComune", ConfigurazioniSoftware.CurrentUser.Citta)
                .Add("AziendaProvincia", ConfigurazioniSoftware.CurrentUser.Provincia)
                .Add("AziendaTelefono", ConfigurazioniSoftware.CurrentUser.Telefono)
                .Add("AziendaFax", ConfigurazioniSoftware.CurrentUser.Fax)
                .Add("AziendaEmail", ConfigurazioniSoftware.CurrentUser.Mail)
                ' For a Societa client, a non-empty PartitaIVA is written under the
                ' ClienteCodiceFiscale key; otherwise the fiscal code is used. A ClienteTipo that
                ' is neither Societa nor Privato adds no key.
                Select Case cFattura.ClienteTipo
                    Case ClienteTipoClass.Societa
                        If cFattura.ClientePartitaIVA.Length > 0 Then
                            .Add("ClienteCodiceFiscale", cFattura.ClientePartitaIVA)
                        Else
                            .Add("ClienteCodiceFiscale", cFattura.ClienteCodiceFiscale)
                        End If
                    Case ClienteTipoClass.Privato
                        .Add("ClienteCodiceFiscale", cFattura.ClienteCodiceFiscale)
                End Select
                .Add("ClienteDenominazione", cFattura.ClienteRagioneSociale)
                .Add("ClienteIndirizzo", cFattura.ClienteIndirizzo)
                .Add("ClienteCap", cFattura.ClienteCAP)
                .Add("ClienteComune", cFattura.ClienteCitta)
                .Add("ClienteProvincia", cFattura.ClienteProvincia)
                'FATTURA ELETTRONICA
                If cFattura.IsNotaAccredito Then
                    ' Credit notes get document type TD04, and every other document gets TD01.
                    .Add("DocumentoTipo", "TD04")
                Else
                    .Add("DocumentoTipo", "TD01")
                End If
                ' The date is built as year-MM-dd by zero-padding. Month 3 and day 7 give "-03-07"
                ' after the year.
                .Add("DocumentoData", cFattura.Data.Year.ToString & "-" & cFattura.Data.Month.ToString.PadLeft(2, "0"c) & "-" & cFattura.Data.Day.ToString.PadLeft(2, "0"c))
                ' <<K1>> in the numbering format becomes NumeroComplete and <<K2>> becomes the
                ' year. A format "<<K1>>/<<K2>>" with number 15 gives "15/" followed by the year.
                .Add("DocumentoNumero", ConfigurazioniSoftware.CurrentOptions.FattureNumerazioneFormato.Replace("<<K1>>", cFattura.NumeroComplete.ToString).Replace("<<K2>>", cFattura.Data.Year.ToString))
                ' With no withholding, the empty RitenutaTipo removes the whole withholding block,
                ' so RitenutaImporto and RitenutaAliquota are not needed on that path.
                If cFattura.Ritenuta <> 0 Then
                    Select Case cFattura.ClienteTipo
                        Case ClienteTipoClass.Privato
                            .Add("RitenutaTipo", "RT01")
                        Case Else
                            .Add("RitenutaTipo", "RT02")
                    End Select
                    ' "0.00" has no group separator, so only the decimal comma of a comma-decimal
                    ' culture is swapped. For example, 1234.5 formats as "1234,50" and becomes
                    ' "1234.50".
                    .Add("RitenutaImporto", cFattura.Ritenuta.ToString("0.00").Replace(",", "."))
                    If Importi.ContainsKey(1) Then
                        ' The rate comes from the VAT-code-1 amount when present, otherwise from
                        ' the global Ritenuta option.
                        .Add("RitenutaAliquota", Importi.Item(1).AliquotaRitenuta.ToString("0.00").Replace(",", "."))
                    Else
                        .Add("RitenutaAliquota", ConfigurazioniSoftware.CurrentOptions.Ritenuta.ToString("0.00").Replace(",", "."))
                    End If
                Else
                    .Add("RitenutaTipo", String.Empty)
                End If
                .Add("DocumentoTotale", cFattura.TotaleFattura.ToString("0.00").Replace(",", "."))
                ' Added after the data keys because the row-removal search in ReplaceBookmark
                ' needs the <<start>> and <<end>> markers still in the text. These two entries
                ' then strip the markers.
                .Add("start", String.Empty)
                .Add("end", String.Empty)
            End With

            ' Template paths are joined by plain concatenation, so PercorsoFilesDoc must end with
            ' a directory separator.
            Dim strFileRead As New System.IO.StreamReader(ConfigurazioniSoftware.PercorsoFilesDoc & "FatturaElettronica.txt")
            Dim strFileAll As String = strFileRead.ReadToEnd
            strFileRead.Close()

            ' The header is filled first. The line, recap and payment sections are inserted
            ' afterwards through their own markers with plain Replace.
            Dim strFile As String = ReplaceBookmark(strFileAll, dicInfo)

            Dim strFileContent As String
            Dim strfileContentAll As New System.Text.StringBuilder
            ' Line numbers run across the body line and all material lines, starting at 1.
            Dim fatturaRigaNumero As Integer = 0
            Dim strFileReadRows As New System.IO.StreamReader(ConfigurazioniSoftware.PercorsoFilesDoc & "FatturaElettronicaDettaglio.txt")
            Dim strFileAllRows As String = strFileReadRows.ReadToEnd
            strFileReadRows.Close()
            'AGGIUNGO RIGA
            If cFattura.CorpoFattura.Length > 0 Then
                strFileContent = strFileAllRows
                fatturaRigaNumero += 1
                dicInfo.Clear()
                With dicInfo
                    .Add("NumeroRiga", fatturaRigaNumero.ToString)
                    ' The euro sign is written out as the word "Euro" in the description.
                    .Add("Descrizione", cFattura.CorpoFattura.Replace("€", "Euro"))
                    ' An empty quantity removes the quantity block from this line's template text.
                    .Add("Quantita", String.Empty)
                    .Add("PrezzoUnitario", cFattura.InterventiOrdinari.ToString("0.00").Replace(",", "."))
                    .Add("PrezzoTotale", cFattura.InterventiOrdinari.ToString("0.00").Replace(",", "."))
                    If Importi.ContainsKey(1) Then
                        .Add("AliquotaIVA", Importi.Item(1).AliquotaIVA.ToString("0.00").Replace(",", "."))
                        If Importi.Item(1).AliquotaIVA > 0 Then
                            .Add("Natura", String.Empty)
                        Else
                            ' A zero rate on the body line takes its Natura from the client's own
                            ' code, whereas material lines use the fixed "N1".
                            .Add("Natura", cFattura.ClienteFatturaElettronicaIvaCodice)
                        End If
                        ' Withholding is flagged "SI" only when both the amount and the rate of
                        ' the VAT-code-1 entry are nonzero.
                        If Importi.Item(1).ImportoRitenuta <> 0 AndAlso Importi.Item(1).AliquotaRitenuta <> 0 Then
                            .Add("Ritenuta", "SI")
                        Else
                            .Add("Ritenuta", String.Empty)
                        End If
                    Else
                        ' With no VAT-code-1 entry, the global AliquotaIVA option is used and the
                        ' withholding flag follows the document's total withholding.
                        .Add("AliquotaIVA", ConfigurazioniSoftware.CurrentOptions.AliquotaIVA.ToString("0.00").Replace(",", "."))
                        .Add("Natura", String.Empty)
                        If cFattura.Ritenuta <> 0 Then
                            .Add("Ritenuta", "SI")
                        Else
                            .Add("Ritenuta", String.Empty)
                        End If
                    End If
                    .Add("ScontoPercentuale", String.Empty)
                    .Add("start", String.Empty)
                    .Add("end", String.Empty)
                End With
                strfileContentAll.Append(ReplaceBookmark(strFileContent, dicInfo))
            End If

            ' Each material becomes one line, built from a fresh copy of the line template.
            For Each itemMateriali In cFattura.Materiali
                strFileContent = strFileAllRows
                fatturaRigaNumero += 1
                dicInfo.Clear()
                With dicInfo
                    .Add("NumeroRiga", fatturaRigaNumero.ToString)
                    .Add("Descrizione", itemMateriali.MaterialeDescrizione.Replace("€", "Euro"))
                    ' A zero quantity is sent as empty text, which removes the quantity block for
                    ' that line.
                    If itemMateriali.MaterialeQuantita <> 0 Then
                        .Add("Quantita", itemMateriali.MaterialeQuantita.ToString("0.00").Replace(",", "."))
                    Else
                        .Add("Quantita", String.Empty)
                    End If
                    .Add("PrezzoUnitario", itemMateriali.MaterialeImportoUnitario.ToString("0.00").Replace(",", "."))
                    .Add("PrezzoTotale", itemMateriali.MaterialeImportoTotale.ToString("0.00").Replace(",", "."))
                    ' The rate is looked up by the material's own VAT code. An unknown code falls
                    ' back to the global rate with no Natura and no withholding flag.
                    If Importi.ContainsKey(itemMateriali.MaterialeCodiceIva) Then
                        .Add("AliquotaIVA", Importi.Item(itemMateriali.MaterialeCodiceIva).AliquotaIVA.ToString("0.00").Replace(",", "."))
                        If Importi.Item(itemMateriali.MaterialeCodiceIva).AliquotaIVA > 0 Then
                            .Add("Natura", String.Empty)
                        Else
                            .Add("Natura", "N1")
                        End If
                        If Importi.Item(itemMateriali.MaterialeCodiceIva).ImportoRitenuta <> 0 AndAlso Importi.Item(itemMateriali.MaterialeCodiceIva).AliquotaRitenuta <> 0 Then
                            .Add("Ritenuta", "SI")
                        Else
                            .Add("Ritenuta", String.Empty)
                        End If
                    Else
                        .Add("AliquotaIVA", ConfigurazioniSoftware.CurrentOptions.AliquotaIVA.ToString("0.00").Replace(",", "."))
                        .Add("Ritenuta", String.Empty)
                        .Add("Natura", String.Empty)
                    End If
                    ' A zero discount is sent as empty text, which drops the discount block.
                    If itemMateriali.MaterialeSconto <> 0 Then
                        .Add("ScontoPercentuale", itemMateriali.MaterialeSconto.ToString("0.00").Replace(",", "."))
                    Else
                        .Add("ScontoPercentuale", String.Empty)
                    End If
                    .Add("start", String.Empty)
                    .Add("end", String.Empty)
                End With
                strfileContentAll.Append(ReplaceBookmark(strFileContent, dicInfo))
            Next
            ' Each line's markers were already resolved one by one, so the joined lines need only
            ' a plain Replace into the header text.
            strFile = strFile.Replace("<<FatturaRighe>>", strfileContentAll.ToString)

            Dim strFileReadRecap As New System.IO.StreamReader(ConfigurazioniSoftware.PercorsoFilesDoc & "FatturaElettronicaRiepilogo.txt")
            Dim strFileAllRecap As String = strFileReadRecap.ReadToEnd
            strFileReadRecap.Close()

            Dim strfileRowRecapAll As New System.Text.StringBuilder
            ' Iterates cFattura.Importi itself, not the de-duplicated dictionary, so every amount
            ' entry gets its own recap block.
            For Each itemImporto In cFattura.Importi
                strFileContent = strFileAllRecap
                dicInfo.Clear()
                With dicInfo
                    .Add("AliquotaIVA", itemImporto.AliquotaIVA.ToString("0.00").Replace(",", "."))
                    If itemImporto.AliquotaIVA > 0 Then
                        .Add("Natura", String.Empty)
                    Else
                        .Add("Natura", "N1")
                    End If
                    .Add("ImponibileImporto", itemImporto.Imponibile.ToString("0.00").Replace(",", "."))
                    .Add("Imposta", itemImporto.ImportoIVA.ToString("0.00").Replace(",", "."))
                    .Add("start", String.Empty)
                    .Add("end", String.Empty)
                End With
                strfileRowRecapAll.Append(ReplaceBookmark(strFileContent, dicInfo))
            Next

            strFile = strFile.Replace("<<FatturaRiepilogo>>", strfileRowRecapAll.ToString)

            ' The payment schedule for the document, looked up by date, ID and the document's
            ' payment references.
            Dim ListaScadenze As List(Of PagamentoClass) = GestionePagamenti.LoadForFattura(cFattura.Data, cFattura.ID, cFattura.PagamentiRiferimenti)
            Dim strFileScadenzeAll As New System.Text.StringBuilder
            ' The payment section needs both a payment schedule and a payment configuration.
            ' Without them, <<FatturaPagamenti>> and <<PagamentiDettaglio>> below get empty text.
            If ListaScadenze.Count = 0 OrElse cFattura.PagamentoConfigurazione = 0 Then
                strFileScadenzeAll.Append(String.Empty)
            Else
                Dim strFileReadRowPagamento As New System.IO.StreamReader(ConfigurazioniSoftware.PercorsoFilesDoc & "FatturaElettronicaPagamento.txt")
                strFileContent = strFileReadRowPagamento.ReadToEnd
                strFileReadRowPagamento.Close()

                dicInfo.Clear()
                With dicInfo
                    If ListaScadenze.Count = 1 Then
                        ' One schedule gives condition TP02, and two or more give TP01.
                        .Add("CondizioniPagamento", "TP02")
                    Else
                        .Add("CondizioniPagamento", "TP01")
                    End If
                End With
                strFileScadenzeAll.Append(ReplaceBookmark(strFileContent, dicInfo))
                ' On this path the payment marker is filled here, so the Replace with empty text
                ' further down finds nothing to remove.
                strFile = strFile.Replace("<<FatturaPagamenti>>", strFileScadenzeAll.ToString)

                Dim strFileReadRowPagamentoApertura As New System.IO.StreamReader(ConfigurazioniSoftware.PercorsoFilesDoc & "FatturaElettronicaPagamentoDettaglio.txt")
                Dim strFileContentApertura As String = strFileReadRowPagamentoApertura.ReadToEnd
                strFileReadRowPagamentoApertura.Close()

                ' The builder is reused for the detail blocks. Because the Replace on the line
                ' above has already run, the detail marker can sit inside the payment template
                ' text.
                strFileScadenzeAll = New System.Text.StringBuilder
                For Each itemScadenza In ListaScadenze
                    strFileContent = strFileContentApertura
                    dicInfo.Clear()
                    With dicInfo
                        ' The payment configuration is looked up again for every schedule, always
                        ' with the document's configuration ID.
                        .Add("ModalitaPagamento", GestionePagamentiConfigura.GetPagamentoConfigura_ByID(cFattura.PagamentoConfigurazione).PagamentoTipo)
                        ' The due date is formatted as year-MM-dd, the same way as DocumentoData.
                        .Add("DataScadenzaPagamento", itemScadenza.DataScadenza.Year.ToString & "-" & itemScadenza.DataScadenza.Month.ToString.PadLeft(2, "0"c) & "-" & itemScadenza.DataScadenza.Day.ToString.PadLeft(2, "0"c))
                        .Add("ImportoPagamento", itemScadenza.Importo.ToString("0.00").Replace(",", "."))
                        .Add("IBAN", "IT0000.....")
                        .Add("start", String.Empty)
                        .Add("end", String.Empty)
                    End With
                    strFileScadenzeAll.Append(ReplaceBookmark(strFileContent, dicInfo))
                Next
            End If

            ' On the no-payment path the builder is empty, so the detail marker is removed from
            ' the output.
            strFile = strFile.Replace("<<PagamentiDettaglio>>", strFileScadenzeAll.ToString)
            strFile = strFile.Replace("<<FatturaPagamenti>>", String.Empty)

            ' Append is False, so each click overwrites FE-Send.xml with the document just opened.
            Dim strFileWrite As New System.IO.StreamWriter(ConfigurazioniSoftware.PercorsoFilesXML & "FE-Send.xml", False)
            strFileWrite.Write(strFile)
            strFileWrite.Close()
            strFileWrite.Dispose()

            ' The dialog receives the table behind the fetched row together with the row itself.
            .dtFatture = objInserimento.rigaFattura.Table
            .IsDdt = CBool(.rigaFattura("IsDdt"))
            .VisualizzaPagamenti = VisualizzaPagamenti
            .ShowCompleteToolbar = False
            .Text = "FORM ACTIVATE!"
            .ShowDialog()
        End With
        objInserimento.Dispose()
        ' Refills the grid after the dialog closes, so changes made to the document are shown.
        Call AggiornaGrid()
        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Processes each dictionary key whose marker occurs in the text. A non-empty value, or the
    ''' "start" and "end" keys, replaces every occurrence. An empty value removes the
    ''' &lt;&lt;start&gt;&gt;…&lt;&lt;end&gt;&gt; block around the first occurrence. For example,
    ''' "&lt;&lt;start&gt;&gt;&lt;Pec&gt;&lt;&lt;PecDestinatario&gt;&gt;&lt;/Pec&gt;&lt;&lt;end&gt;&gt;"
    ''' with an empty value disappears entirely.
    ''' </summary>
    Private Function ReplaceBookmark(ByVal strXml As String, ByVal ElementsList As Dictionary(Of String, String)) As String
        For Each item In ElementsList.Keys
            If strXml.Contains("<<" & item & ">>") Then
                ' Row-removal mode applies only to data keys with empty values. "start" and "end"
                ' always use plain replacement, which strips the markers once the data keys are
                ' done.
                If item <> "start" AndAlso item <> "end" AndAlso ElementsList(item).Length = 0 Then
                    'MODALITA ELIMINA RIGA
                    Dim pos As Integer = 0
                    pos = strXml.IndexOf("<<" & item & ">>")
                    'CERCO INIZIO RIGA << RIGA>>
                    Dim Buff As String = String.Empty
                    ' Scans backwards from the marker, prepending one character at a time, until
                    ' the text read so far begins with a block marker.
                    For t As Integer = pos To 0 Step -1
                        Buff = strXml.Substring(t, 1) & Buff
                        ' Comparisons are case-insensitive, so "<<START>>" also opens a block.
                        If Buff.ToLower.StartsWith("<<start>>") Then
                            'CERCO FINE RIGA
                            Buff = String.Empty
                            ' From the marker's position, scans forward until the collected text
                            ' ends with "<<end>>".
                            For tEnd As Integer = pos To strXml.Length - 1
                                Buff = Buff & strXml.Substring(tEnd, 1)
                                If Buff.ToLower.EndsWith("<<end>>") Then
                                    ' Cuts from the "<<start>>" position through the last
                                    ' character of "<<end>>", removing the whole block including
                                    ' both markers.
                                    strXml = strXml.Substring(0, t) & strXml.Substring(tEnd + 1)
                                    Exit For
                                ElseIf tEnd = strXml.Length - 1 Then
                                    Exit For
                                End If
                            Next
                        ElseIf Buff.ToLower.StartsWith("<<end>>") Then
                            Exit For
                        End If
                        ' Once the backward scan reaches index 0, every remaining occurrence of
                        ' this marker is replaced with empty text.
                        If t = 0 Then
                            strXml = strXml.Replace("<<" & item & ">>", String.Empty)
                        End If
                    Next
                Else
                    strXml = strXml.Replace("<<" & item & ">>", ElementsList(item))
                End If
            End If
        Next
        Return strXml
    End Function

    ''' <summary>
    ''' Hides the grid and reruns the search with the current filters.
    ''' </summary>
    Private Sub btnVisualizza_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        gridFatture.Visible = False
        AggiornaGrid()
    End Sub

    Private Sub AggiornaGrid()
        ' A start date after the end date shows a message and leaves the grid as it was, still
        ' hidden.
        If panelLimiti_txtDataDa.Value.Date > panelLimiti_txtDataA.Value.Date Then
            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(200), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor
        Me.gridFatture.Visible = False
        dtFattureGrid.Rows.Clear()
        With dtFattureGrid.Columns
            ' Columns are added on the first call only. Their names must match the DataField
            ' values set in DefinizioneGrid and the sort keys built in Form_Load.
            If .Count = 0 Then
                .Add("DataFattura", GetType(System.DateTime))
                .Add("ID", GetType(System.Int32))
                .Add("NumeroFattura", GetType(System.Int32))
                .Add("Riferimento", GetType(System.String))
                .Add("IsNotaCredito", GetType(System.Boolean))
                .Add("IsProForma", GetType(System.Boolean))
                .Add("IsDdt", GetType(System.Boolean))
                .Add("ClienteCodice", GetType(System.Int32))
                .Add("Cliente", GetType(System.String))
                .Add("Importi", GetType(System.Collections.Generic.List(Of DocumentoImportoClass)))
                .Add("Imponibile", GetType(System.Double))
                .Add("Iva", GetType(System.Double))
                .Add("Ritenuta", GetType(System.Double))
                .Add("TotaleFattura", GetType(System.Double))
                ' No grid column defined in DefinizioneGrid is bound to this column.
                .Add("Importo", GetType(System.Double))
            End If
        End With

        GestioneFatture.dtArchiviList.Clear()
        Dim lstFatture As List(Of DocumentoClass) = GestioneFatture.Load(panelLimiti_txtDataDa.Value.Date, panelLimiti_txtDataA.Value.Date)
        For Each cFatturaList In lstFatture
            ' The client record is fetched for every document, because the administrator filter
            ' needs its Codice and AmministratoreID.
            Dim objCliente As ClienteClass = GestioneClienti.GetCliente_ByCodice(cFatturaList.ClienteCodice)
            ' When the client combo value is 0, only documents with ClienteCodice 0 pass this
            ' check. Any other value lets every document through.
            If CInt(panelLimiti_cmbClienteSeleziona.SelectedValue) <> 0 OrElse cFatturaList.ClienteCodice = 0 Then
                ' A non-empty hidden ID keeps only documents of that client. The ID comes either
                ' from the combo or from the search dialog.
                If panelLimiti_txtClienteSelezionatoID.Text.Length = 0 OrElse cFatturaList.ClienteCodice = Integer.Parse(panelLimiti_txtClienteSelezionatoID.Text) Then
                    ' AndAlso binds tighter than OrElse. A document with a registered client is
                    ' matched on that client's administrator, and one with client code 0 is
                    ' matched on the document's own AmministratoreID.
                    If panelLimiti_txtAmministratoreSelezionatoID.Text.Length = 0 OrElse (objCliente.Codice > 0 AndAlso Integer.Parse(panelLimiti_txtAmministratoreSelezionatoID.Text) = objCliente.AmministratoreID OrElse objCliente.Codice = 0 AndAlso Integer.Parse(panelLimiti_txtAmministratoreSelezionatoID.Text) = cFatturaList.AmministratoreID) Then
                        ' FATTURA keeps documents that are neither pro-forma nor DDT. PROFORMA and
                        ' DDT each test their own flag, and ALL keeps everything.
                        If panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "ALL" OrElse (panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "FATTURA" AndAlso cFatturaList.IsProForma = False AndAlso cFatturaList.IsDdt = False) OrElse (panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "PROFORMA" AndAlso cFatturaList.IsProForma) OrElse (panelLimiti_cmbTipoDocumento.SelectedValue.ToString = "DDT" AndAlso cFatturaList.IsDdt) Then
                            ' Documents with number 0 or less are never listed.
                            If cFatturaList.Numero > 0 Then
                                Dim rowAdd As DataRow = dtFattureGrid.Rows.Add
                                ' Only the date part comes from the document. The time is fixed at
                                ' 12:00.
                                rowAdd("DataFattura") = New DateTime(cFatturaList.Data.Year, cFatturaList.Data.Month, cFatturaList.Data.Day, 12, 0, 0, New System.Globalization.GregorianCalendar)
                                rowAdd("ID") = cFatturaList.ID
                                rowAdd("NumeroFattura") = cFatturaList.Numero
                                ' Only the first reference is shown. The text is label 1208 for
                                ' pro-formas or 1209 otherwise, then the referenced number and, if
                                ' present, "-" plus its Sigla, for example "label 42-A".
                                If cFatturaList.DocumentoRiferimenti.Count > 0 Then
                                    Dim cDocumentoRiferimento As DocumentoClass = GestioneFatture.GetByID(cFatturaList.DocumentoRiferimenti.Item(0).DocumentoRiferimentoData, cFatturaList.DocumentoRiferimenti.Item(0).DocumentoRiferimentoID)
                                    If cFatturaList.IsProForma Then
                                        rowAdd("Riferimento") = ConfigurazioniSoftware.DescrizioniInLingua(1208)
                                    Else
                                        rowAdd("Riferimento") = ConfigurazioniSoftware.DescrizioniInLingua(1209)
                                    End If
                                    rowAdd("Riferimento") = rowAdd("Riferimento").ToString & " " & (cDocumentoRiferimento.Numero.ToString.Trim)
                                    If cDocumentoRiferimento.Sigla.Length > 0 Then
                                        rowAdd("Riferimento") = rowAdd("Riferimento").ToString & "-" & cDocumentoRiferimento.Sigla
                                    End If
                                    HasRiferimento = True
                                End If
                                rowAdd("IsNotaCredito") = cFatturaList.IsNotaAccredito
                                rowAdd("IsProForma") = cFatturaList.IsProForma
                                rowAdd("IsDdt") = cFatturaList.IsDdt
                                ' When the client code is 0 the cell stays empty instead of
                                ' showing 0.
                                If cFatturaList.ClienteCodice > 0 Then rowAdd("ClienteCodice") = cFatturaList.ClienteCodice
                                rowAdd("Cliente") = cFatturaList.ClienteRagioneSociale
                                rowAdd("Importi") = cFatturaList.Importi
                                ' Credit-note amounts are negated so the group sums are net. An
                                ' invoice of 100 and a credit note of 30 give a total of 70.
                                If cFatturaList.IsNotaAccredito Then
                                    rowAdd("Imponibile") = -cFatturaList.Imponibile
                                    rowAdd("Iva") = -cFatturaList.ImportoIVA
                                    rowAdd("Ritenuta") = -cFatturaList.Ritenuta
                                    rowAdd("TotaleFattura") = -cFatturaList.TotaleFattura
                                Else
                                    rowAdd("Imponibile") = cFatturaList.Imponibile
                                    rowAdd("Iva") = cFatturaList.ImportoIVA
                                    rowAdd("Ritenuta") = cFatturaList.Ritenuta
                                    rowAdd("TotaleFattura") = cFatturaList.TotaleFattura
                                End If

                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' The combo's Key string, for example "DataFattura,NumeroFattura", is used directly as the
        ' view's sort expression.
        Dim objView As New DataView(dtFattureGrid, String.Empty, String.Empty, DataViewRowState.CurrentRows)
        objView.Sort = panelLimiti_cmbFattureSort.SelectedValue.ToString
        Me.gridFatture.SetDataBinding(objView, String.Empty, True)
        ' Expands the single group row so the documents are visible without a click.
        Me.gridFatture.ExpandGroupRow(0)


        ' All three flag columns are shown first. PROFORMA and DDT then hide all three, FATTURA
        ' hides the pro-forma and DDT flags, and ALL keeps them all.
        With gridFatture.Splits(0)
            .DisplayColumns(gridFatture_colIsProForma).Visible = True
            .DisplayColumns(gridFatture_colIsNotaCredito).Visible = True
            .DisplayColumns(gridFatture_colIsDDT).Visible = True
            .DisplayColumns(gridFatture_colRiferimento).Visible = HasRiferimento AndAlso ConfigurazioniSoftware.CurrentOptions.RicercaAvanzata_RiferimentoShow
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

        gridFatture.Visible = True
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' A positive value becomes the hidden client ID. Value -2 clears it and shows the name box and
    ''' search button. Any other value clears it and hides them.
    ''' </summary>
    Private Sub panelLimiti_cmbClienteSeleziona_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Select Case CInt(panelLimiti_cmbClienteSeleziona.SelectedValue)
            Case -2
                panelLimiti_txtClienteSelezionatoID.Text = String.Empty
                panelLimiti_txtClienteSelezionato.Visible = True
                panelLimiti_btnClienteSeleziona.Visible = True
            Case Is > 0
                panelLimiti_txtClienteSelezionatoID.Text = CInt(panelLimiti_cmbClienteSeleziona.SelectedValue).ToString
                panelLimiti_txtClienteSelezionato.Visible = False
                panelLimiti_btnClienteSeleziona.Visible = False
            Case Else
                panelLimiti_txtClienteSelezionatoID.Text = String.Empty
                panelLimiti_txtClienteSelezionato.Visible = False
                panelLimiti_btnClienteSeleziona.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Opens the client search modally while this form is hidden. The hidden ID and name change
    ''' only when a client is selected, so cancelling keeps the previous choice.
    ''' </summary>
    Private Sub panelLimiti_btnClienteSeleziona_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim objRicerca As New Ricerca.Clienti
        Me.Visible = False
        With objRicerca
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .GestioneClienti = GestioneClienti
            .ShowNewButton = False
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
    ''' Mirrors the client handler: a positive value becomes the hidden administrator ID, -2 clears
    ''' it and shows search mode, and any other value clears it and hides the search controls.
    ''' </summary>
    Private Sub panelLimiti_cmbAmministratoreSeleziona_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Select Case CInt(panelLimiti_cmbAmministratoreSeleziona.SelectedValue)
            Case -2
                panelLimiti_txtAmministratoreSelezionatoID.Text = String.Empty
                panelLimiti_txtAmministratoreSelezionato.Visible = True
                panelLimiti_btnAmministratoreSeleziona.Visible = True
            Case Is > 0
                panelLimiti_txtAmministratoreSelezionatoID.Text = CInt(panelLimiti_cmbAmministratoreSeleziona.SelectedValue).ToString
                panelLimiti_txtAmministratoreSelezionato.Visible = False
                panelLimiti_btnAmministratoreSeleziona.Visible = False
            Case Else
                panelLimiti_txtAmministratoreSelezionatoID.Text = String.Empty
                panelLimiti_txtAmministratoreSelezionato.Visible = False
                panelLimiti_btnAmministratoreSeleziona.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Opens the administrator search modally while this form is hidden. The ID and description are
    ''' updated only when a row is selected.
    ''' </summary>
    Private Sub panelLimiti_btnAmministratoreSeleziona_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim objRicerca As New Ricerca.Amministratori
        Me.Visible = False
        With objRicerca
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .GestioneAmministratori = GestioneAmministratori
            .ShowNewButton = False
            .ShowDialog()
            If .bSeleziona Then
                panelLimiti_txtAmministratoreSelezionatoID.Text = .RowRicerca("Codice").ToString
                panelLimiti_txtAmministratoreSelezionato.Text = .RowRicerca("Descrizione").ToString
            End If
            Me.Visible = True
            .Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Dispatches on the button Tag set in Form_Load, not on the button object.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Dim TagToolBar As String = e.Button.Tag.ToString

        Select Case TagToolBar
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Ricerca Avanzata Fatture")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Invoices Advanced Search")
                End If
            Case "EXCEL"
                ' Exports the grid as currently bound, so the rows and sort order match the last
                ' search.
                Dim objExport As New Excel.ExportGrid
                Me.Visible = False
                With objExport
                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .GridToExport = gridFatture
                    .ShowDialog()
                    .Dispose()
                End With
                Me.Visible = True
            Case "OPZIONI"
                Dim objRicercaAvanzata_Opzioni As New RicercaAvanzata_Opzioni
                With objRicercaAvanzata_Opzioni
                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .ShowDialog()
                    .Dispose()
                End With
                ' The dialog may change RicercaAvanzata_RiferimentoShow, so the Riferimento column
                ' visibility is recomputed after it closes.
                gridFatture.Splits(0).DisplayColumns(gridFatture_colRiferimento).Visible = HasRiferimento AndAlso ConfigurazioniSoftware.CurrentOptions.RicercaAvanzata_RiferimentoShow
        End Select
    End Sub

End Class
