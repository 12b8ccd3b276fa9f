''' <summary>
''' Customer lookup dialog. Load copies every customer returned by GestioneClienti.Load into the
''' in-memory table dtRicerca, then binds both the grid and a hidden combo to one DataView over that
''' table, so a combo index is also a grid row position. The sort field chosen in cmbSort decides
''' which column the typed text searches. In PerDescrizione mode the hidden combo's FindString jumps
''' to the first row starting with the text, while in Flitro mode a LIKE condition narrows the view.
''' GetFilters rebuilds the archive and active conditions that every search starts from, and
''' dvRicerca_ListChanged resets the search whenever the sort field or direction changes. OK, Enter
''' or a double click stores the chosen row in RowCliente and sets bSeleziona before closing, while
''' New sets bSeleziona and leaves RowCliente Nothing.
''' </summary>
Public Class Clienti

	''' <summary>
	''' Must be set before the form loads, because Load dereferences it at once and passes it to the
	''' helper objects and to the report and export dialogs.
	''' </summary>
	Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware

	Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe

	''' <summary>
	''' When False, only tlbBtnHelp and tlbBtnHome go on the toolbar, and tlbBtnNuovo, tlbBtnVideo,
	''' tlbBtnStampa and tlbBtnExcel are skipped together with their handlers.
	''' </summary>
	Public Property VisualizzaToolBar() As Boolean = True

	''' <summary>
	''' Customer Codice to preselect when the form opens. Load scans the sorted, filtered view for
	''' it and selects its position. If no row in view has this code, nothing is selected.
	''' </summary>
	Public Property CodiceEvidenziato() As Integer = 0

	''' <summary>
	''' Text the search runs on. It is built from the box's current text plus the key just pressed,
	''' because KeyDown and KeyPress run before the text box shows the new character.
	''' </summary>
	Private strRicerca As String = String.Empty

	''' <summary>
	''' Supplies the customer list and must be set before Load, which calls its Load method once and
	''' never reloads.
	''' </summary>
	Public Property GestioneClienti() As Configurazioni.Clienti
	Private ReadOnly GestioneAmministratori As New Configurazioni.Amministratori
	Private ReadOnly GestionePagamentiConfigura As New Configurazioni.PagamentiConfigura

	''' <summary>
	''' In-memory copy of the customers, one row each, holding display text for the lookups done at
	''' load (administrator, payment configuration, invoice body). Report printing receives this
	''' whole table.
	''' </summary>
	Private ReadOnly dtRicerca As New DataTable
	''' <summary>
	''' Single view shared by the grid and the hidden cmbRicerca. Its Sort picks the search field,
	''' and its RowFilter holds the archive, active and Flitro conditions. WithEvents lets
	''' dvRicerca_ListChanged handle its ListChanged event.
	''' </summary>
	Private WithEvents dvRicerca As DataView
	''' <summary>
	''' Column name the typed text is matched against. Only dvRicerca_ListChanged sets it, from the
	''' current sort field, so it stays Nothing until that reset has run once.
	''' </summary>
	Private CampoRicerca As String
	''' <summary>
	''' Set in txtRicerca_KeyDown and read by txtRicerca_KeyPress; False makes KeyPress swallow the
	''' character.
	''' </summary>
	Private bAccettaChar As Boolean
	''' <summary>
	''' Set in txtRicerca_KeyDown; True makes txtRicerca_KeyPress run the search with strRicerca.
	''' </summary>
	Private bRicerca As Boolean
	''' <summary>
	''' Read-only result grid bound to dvRicerca; DefinizioneGrid builds its columns.
	''' </summary>
	Private ReadOnly gridRicerca As New Configurazioni.MyDataGrid
	Private ReadOnly gridRicerca_colCodice As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colRagioneSociale As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colCitta As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colHasProForma As New Configurazioni.MyDataGridCheckBoxColumn
	Private ReadOnly gridRicerca_colCodiceAlternativo As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colIndirizzo As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colCap As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colTelefono As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colRiferimento As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colEmail As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colEmailFatturazione As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colPartitaIva As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colCodiceFiscale As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colSituazionePagamenti As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colPagamentoConfigura As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colFatturaElettronicaCodice As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colFatturaElettronicaPec As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridRicerca_colCorpoFattura As New Configurazioni.MyDataGridTextColumn

	Private ReadOnly panelRicerca As New Configurazioni.MyPanel
	Private ReadOnly lblRicerca As New Configurazioni.MyLabel
	Private ReadOnly lblRicercaTipo As New Configurazioni.MyLabel
	''' <summary>
	''' Lists the sortable columns taken from collIntestazioni. Choosing one sets dvRicerca.Sort to
	''' that column's DataField.
	''' </summary>
	Private ReadOnly cmbSort As New Configurazioni.MyComboBox
	Private ReadOnly txtRicerca As New Configurazioni.MyTextBox
	''' <summary>
	''' Hidden combo bound to dvRicerca. Its DisplayMember is the search field, so FindString gives
	''' a prefix match over the rows in view order, and its SelectedIndex is used as the grid row.
	''' </summary>
	Private ReadOnly cmbRicerca As New Configurazioni.MyComboBox
	''' <summary>
	''' Search mode selector, offering IDs 1 and 0; its SelectedValue is cast to
	''' Configurazioni.RicercaTipoEnum wherever the mode is read.
	''' </summary>
	Private ReadOnly cmbRicercaTipo As New Configurazioni.MyComboBox
	Private ReadOnly lblOnlyAttivi As New Configurazioni.MyLabel
	Private ReadOnly chkOnlyAttivi As New Configurazioni.MyCheckBox

	''' <summary>
	''' Last row position chosen in PerDescrizione mode. It is restored when a prefix search finds
	''' nothing, and btnOK_Click reads it to pick the customer.
	''' </summary>
	Private oldRowSelected As Integer = 0

	Private ReadOnly lblRecord As New Configurazioni.MyLabel
	Private ReadOnly txtRecord As New Configurazioni.MyLabel

	Private ReadOnly panelArchivioRiferimento As New Configurazioni.MyPanel
	Private ReadOnly lblArchivioRiferimento As New Configurazioni.MyLabel
	Private ReadOnly cmbArchivioRiferimento As New Configurazioni.MyComboBox

	Private ReadOnly tlbStandard As New Configurazioni.MyBubbleBar
	Private ReadOnly tlbBtnNuovo As New Configurazioni.MyBubbleBarButton
	Private ReadOnly tlbBtnExcel As New Configurazioni.MyBubbleBarButton
	Private ReadOnly tlbBtnVideo As New Configurazioni.MyBubbleBarButton
	Private ReadOnly tlbBtnStampa As New Configurazioni.MyBubbleBarButton
	Private ReadOnly tlbBtnHelp As New Configurazioni.MyBubbleBarButton
	Private ReadOnly tlbBtnHome As New Configurazioni.MyBubbleBarButton

	''' <summary>
	''' Maps each grid column's DataField to its localized header. DefinizioneGrid fills it, and
	''' Load turns it into the cmbSort entries. Keys must be unique, so DefinizioneGrid can run only
	''' once per form.
	''' </summary>
	Private ReadOnly collIntestazioni As New Dictionary(Of String, String)

	Private ReadOnly btnOK As New Configurazioni.MyButton
	Private ReadOnly btnAnnulla As New Configurazioni.MyButton

	''' <summary>
	''' Result read after the form closes. True with RowCliente set means a customer was chosen,
	''' True with RowCliente Nothing comes from the New command, and False means the form closed any
	''' other way.
	''' </summary>
	Public bSeleziona As Boolean = False
	''' <summary>
	''' Row of dtRicerca for the chosen customer, taken from the view at confirmation.
	''' </summary>
	Public RowCliente As DataRow

	''' <summary>
	''' Sort field and direction last handled by dvRicerca_ListChanged. A difference between these
	''' and the current Sort is what triggers the search reset.
	''' </summary>
	Private LastSortingField As String = String.Empty
	Private LastSortingDirection As String = String.Empty

	''' <summary>
	''' When True, this flag is passed to GestioneClienti.Load, the only-active check box is shown,
	''' and GetFilters adds no IsAttivo condition. The check box changes it at run time.
	''' </summary>
	Public Property ShowIfNotAttivo() As Boolean = False

	''' <summary>
	''' Controls whether tlbBtnNuovo is placed on the toolbar and whether Clienti_KeyDown honors the
	''' New key.
	''' </summary>
	Public Property ShowNewButton() As Boolean = True

	''' <summary>
	''' Payment status per customer Codice, where values 0, 1 and 2 show the images keyed
	''' PAGAMENTIGREEN, PAGAMENTIORANGE and PAGAMENTIRED. The status column exists only when the
	''' dictionary is non-empty at load. Customers without an entry get a null cell and no tooltip.
	''' </summary>
	Public Property PagamentiSituazioneList() As New Dictionary(Of Integer, Integer)

	Private Sub Clienti_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

		' Handlers are attached before any combo is filled, so the selection changes made further
		' down already fire them.
		AddHandler chkOnlyAttivi.CheckedChanged, AddressOf chkOnlyAttivi_CheckedChanged
		AddHandler cmbSort.SelectedIndexChanged, AddressOf cmbSort_SelectedIndexChanged
		AddHandler gridRicerca.MouseDoubleClick, AddressOf gridRicerca_MouseDoubleClick
		AddHandler gridRicerca.Click, AddressOf gridRicerca_Click
		AddHandler gridRicerca.GotFocus, AddressOf gridRicerca_GotFocus
		AddHandler gridRicerca.FetchCellTips, AddressOf gridRicerca_FetchCellTips
		AddHandler txtRicerca.GotFocus, AddressOf gridRicerca_GotFocus
		AddHandler txtRicerca.KeyDown, AddressOf txtRicerca_KeyDown
		AddHandler txtRicerca.KeyPress, AddressOf txtRicerca_KeyPress
		AddHandler cmbRicerca.KeyDown, AddressOf cmbRicerca_KeyDown
		AddHandler cmbRicerca.KeyPress, AddressOf cmbRicerca_KeyPress
		AddHandler cmbRicerca.SelectedIndexChanged, AddressOf cmbRicerca_SelectedIndexChanged
		AddHandler cmbRicercaTipo.SelectedIndexChanged, AddressOf cmbRicercaTipo_SelectedIndexChanged
		AddHandler cmbArchivioRiferimento.SelectedIndexChanged, AddressOf cmbArchivioRiferimento_SelectedIndexChanged
		AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
		AddHandler btnOK.Click, AddressOf btnOK_Click

		' The form stays invisible until the end of Load. The Me.Visible guards in the cmbSort and
		' cmbRicercaTipo handlers rely on this to ignore the events raised while the form is being
		' built.
		Me.Visible = False

		With ConfigurazioniSoftware
			.DefinizioneObjStd(Me, "")
			Me.Text = .DescrizioniInLingua(27) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
		End With

		' The helper objects need the shared configuration before the row loop below uses them for
		' lookups.
		GestioneAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware

		GestionePagamentiConfigura.ConfigurazioniSoftware = ConfigurazioniSoftware

		With tlbBtnHelp
			.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Help) & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
			.Image = ConfigurazioniSoftware.ToolbarImageList.Item("HELP")
			tlbStandard.MenuBarTab.Buttons.Add(tlbBtnHelp)
			AddHandler tlbBtnHelp.Click, AddressOf tlbBtnHelp_Click
		End With

		' tlbBtnNuovo's Click handler is attached even when ShowNewButton keeps the button off the
		' bar.
		If VisualizzaToolBar Then
			With tlbBtnNuovo
				.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Nuovo) & " (" & ConfigurazioniSoftware.Constants.Key.Nuovo.ToString & ")"
				.Image = ConfigurazioniSoftware.ToolbarImageList.Item("NUOVO")
				If ShowNewButton Then tlbStandard.MenuBarTab.Buttons.Add(tlbBtnNuovo)
				AddHandler tlbBtnNuovo.Click, AddressOf tlbBtnNuovo_Click
			End With
			With tlbBtnVideo
				.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Video)
				.Image = ConfigurazioniSoftware.ToolbarImageList.Item("VIDEO")
				tlbStandard.MenuBarTab.Buttons.Add(tlbBtnVideo)
				AddHandler tlbBtnVideo.Click, AddressOf tlbBtnVideo_Click
			End With
			With tlbBtnStampa
				.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Stampa)
				.Image = ConfigurazioniSoftware.ToolbarImageList.Item("STAMPA")
				tlbStandard.MenuBarTab.Buttons.Add(tlbBtnStampa)
				AddHandler tlbBtnStampa.Click, AddressOf tlbBtnStampa_Click
			End With
			With tlbBtnExcel
				.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Excel)
				.Image = ConfigurazioniSoftware.ToolbarImageList.Item("EXCEL")
				tlbStandard.MenuBarTab.Buttons.Add(tlbBtnExcel)
				AddHandler tlbBtnExcel.Click, AddressOf tlbBtnExcel_Click
			End With
		End If

		' Home acts as Cancel, sharing btnAnnulla_Click.
		With tlbBtnHome
			.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
			.Image = ConfigurazioniSoftware.ToolbarImageList.Item("HOME")
			tlbStandard.MenuBarTab.Buttons.Add(tlbBtnHome)
			AddHandler tlbBtnHome.Click, AddressOf btnAnnulla_Click
		End With

		Me.Controls.Add(tlbStandard)

		' These column names are the DataField strings used by the grid, the filters, the sort
		' keys and CampoRicerca, so renaming one means changing all of them.
		With dtRicerca.Columns
			.Add("Codice", GetType(Integer))
			.Add("CodiceAlternativo", GetType(String))
			.Add("RagioneSociale", GetType(String))
			.Add("HasProforma", GetType(Boolean))
			.Add("Riferimento", GetType(String))
			.Add("Cap", GetType(String))
			.Add("Citta", GetType(String))
			.Add("Indirizzo", GetType(String))
			.Add("Telefono", GetType(String))
			.Add("Mail", GetType(String))
			.Add("MailFatture", GetType(String))
			.Add("PartitaIva", GetType(String))
			.Add("CodiceFiscale", GetType(String))
			.Add("ArchivioRiferimento", GetType(String))
			.Add("IsAttivo", GetType(Boolean))
			.Add("Show", GetType(Boolean))
			.Add("SituazionePagamenti", GetType(Integer))
			.Add("FatturaElettronicaCodice", GetType(String))
			.Add("FatturaElettronicaPec", GetType(String))
			.Add("CorpoFattura", GetType(String))
			.Add("PagamentoConfigura", GetType(String))
		End With

		Dim row As DataRow
		' Each customer becomes one row. The administrator and payment configuration lookups run
		' only for IDs above zero, so an ID of 0 leaves Riferimento and PagamentoConfigura null. A
		' customer without a custom invoice body shows the global TestoInFattura text.
		For Each c As Configurazioni.ClienteClass In GestioneClienti.Load(String.Empty, False, False, ShowIfNotAttivo, 0, False)
			row = dtRicerca.Rows.Add()
			row.Item("Codice") = c.Codice
			row.Item("CodiceAlternativo") = c.CodiceAlternativo
			row.Item("RagioneSociale") = c.RagioneSociale
			row.Item("HasProforma") = c.HasProforma
			If c.AmministratoreID > 0 Then
				row.Item("Riferimento") = GestioneAmministratori.GetAmministratore_ByParameter(c.AmministratoreID, "", "", "", "", "").Descrizione
			End If
			row.Item("Cap") = c.CAP
			row.Item("Citta") = c.Citta
			row.Item("Indirizzo") = c.Indirizzo
			row.Item("Telefono") = c.Telefono
			row.Item("Mail") = c.Mail
			row.Item("MailFatture") = c.MailFatture
			row.Item("PartitaIVA") = c.PartitaIVA
			row.Item("CodiceFiscale") = c.CodiceFiscale
			row.Item("ArchivioRiferimento") = c.ArchivioRiferimento
			row.Item("IsAttivo") = c.IsAttivo
			row.Item("Show") = True
			row.Item("FatturaElettronicaCodice") = c.FatturaElettronicaCodice
			row.Item("FatturaElettronicaPec") = c.FatturaElettronicaPec
			If c.PagamentoConfigurazione > 0 Then
				row.Item("PagamentoConfigura") = GestionePagamentiConfigura.GetPagamentoConfigura_ByID(c.PagamentoConfigurazione).Descrizione
			End If
			If c.HasCorpoFatturaPersonalizzato Then
				row.Item("CorpoFattura") = c.CorpoFattura
			Else
				row.Item("CorpoFattura") = ConfigurazioniSoftware.CurrentOptions.TestoInFattura
			End If
			If PagamentiSituazioneList.ContainsKey(c.Codice) Then
				row.Item("SituazionePagamenti") = PagamentiSituazioneList.Item(c.Codice)
			Else
				row.Item("SituazionePagamenti") = DBNull.Value
			End If
		Next c

		' The view is created without filter or sort; both are applied later, after the grid is
		' bound.
		dvRicerca = New DataView(dtRicerca, String.Empty, String.Empty, DataViewRowState.CurrentRows)

		panelRicerca.PosizioneRiga = 1
		Me.Controls.Add(panelRicerca)

		With lblRicerca
			.PosizioneRiga = 1
			.PosizioneColonna = 1
			.IndiceDescrizione = 1395
			.AutoSize = False
			' Widths are fractions of the primary screen width; on a 1920-pixel-wide screen this
			' label gets 288 pixels.
			.Width = My.Computer.Screen.Bounds.Width * 0.15
		End With
		panelRicerca.Controls.Add(lblRicerca)

		With cmbSort
			.PosizioneRiga = lblRicerca.PosizioneRiga
			.PosizioneColonna = lblRicerca.PosizioneColonna + 1
			.DropDownStyle = ComboBoxStyle.DropDownList
			.AutoSize = False
			.Width = My.Computer.Screen.Bounds.Width * 0.13
		End With

		panelRicerca.Controls.Add(cmbSort)

		With txtRicerca
			.PosizioneRiga = lblRicerca.PosizioneRiga
			.PosizioneColonna = cmbSort.PosizioneColonna + 1
			.Width = My.Computer.Screen.Bounds.Width * 0.2
		End With
		panelRicerca.Controls.Add(txtRicerca)

		With lblRicercaTipo
			.IndiceDescrizione = 1336
			.PosizioneRiga = lblRicerca.PosizioneRiga
			.PosizioneColonna = txtRicerca.PosizioneColonna + 1
		End With
		panelRicerca.Controls.Add(lblRicercaTipo)

		With cmbRicercaTipo
			.PosizioneRiga = lblRicercaTipo.PosizioneRiga
			.PosizioneColonna = lblRicercaTipo.PosizioneColonna + 1
			.Width = My.Computer.Screen.Bounds.Width * 0.07
			.DropDownStyle = ComboBoxStyle.DropDownList
		End With
		panelRicerca.Controls.Add(cmbRicercaTipo)
		' Builds the search modes offered. Assigning the saved RicercaClienteTipo fires
		' cmbRicercaTipo_SelectedIndexChanged, which does nothing yet because the form is
		' invisible.
		Dim colRicercaTipo As New List(Of Configurazioni.GenericListClass)
		Dim rig As Configurazioni.GenericListClass
		rig = New Configurazioni.GenericListClass
		rig.ID = 1
		rig.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1338)
		colRicercaTipo.Add(rig)
		rig = New Configurazioni.GenericListClass
		rig.ID = 0
		rig.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1337)
		colRicercaTipo.Add(rig)
		With cmbRicercaTipo
			.DisplayMember = "Descrizione"
			.ValueMember = "ID"
			.DataSource = colRicercaTipo
			.SelectedValue = CInt(ConfigurazioniSoftware.CurrentOptions.RicercaClienteTipo)
		End With

		' The only-active check box appears only when inactive customers may have been loaded;
		' checking it hides them through GetFilters.
		If ShowIfNotAttivo Then
			With lblOnlyAttivi
				.IndiceDescrizione = 1365
				.PosizioneRiga = lblRicercaTipo.PosizioneRiga
				.PosizioneColonna = cmbRicercaTipo.PosizioneColonna + 1
			End With
			panelRicerca.Controls.Add(lblOnlyAttivi)

			With chkOnlyAttivi
				.PosizioneRiga = lblOnlyAttivi.PosizioneRiga
				.PosizioneColonna = lblOnlyAttivi.PosizioneColonna + 1
			End With
			panelRicerca.Controls.Add(chkOnlyAttivi)
		End If

		With cmbRicerca
			.Visible = False
			' Binding to the same view as the grid keeps the combo index and the grid row aligned.
			.DataSource = dvRicerca
		End With
		Me.Controls.Add(cmbRicerca)

		' DefinizioneGrid also fills collIntestazioni, which the sort combo is built from further
		' down.
		DefinizioneGrid()

		ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

		With btnAnnulla
			.Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
			' Buttons and the record counter are placed from the grid's bounds as they stand after
			' ConfigurazioneStandardOggetti. Annulla is right-aligned with the grid, and OK sits
			' to its left with a scaled 30-unit gap.
			.Top = gridRicerca.Top + gridRicerca.Height + 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
			.Left = gridRicerca.Left + gridRicerca.Width - .Width
		End With
		Me.Controls.Add(btnAnnulla)

		With btnOK
			.Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.OK)
			.Top = btnAnnulla.Top
			.Left = btnAnnulla.Left - .Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
		End With
		Me.Controls.Add(btnOK)

		With lblRecord
			.Top = btnAnnulla.Top + (btnAnnulla.Height - .Height) / 2
			.Left = gridRicerca.Left
			.AutoSize = True
			.BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
			.Text = ConfigurazioniSoftware.DescrizioniInLingua(748)
		End With
		Me.Controls.Add(lblRecord)

		With txtRecord
			.Top = lblRecord.Top
			.Left = lblRecord.Left + lblRecord.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
			.AutoSize = True
			' Initial count before any filter; GetFilters and the Flitro search update it later.
			.Text = dvRicerca.Count.ToString
			.BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
		End With
		Me.Controls.Add(txtRecord)

		' The archive selector exists only when multi-archive handling is on. Its items are the
		' all-archives entry, an empty entry, then each distinct archive name.
		If ConfigurazioniSoftware.CurrentOptions.ClientiGestioneMultiArchivio Then

			Me.Controls.Add(panelArchivioRiferimento)

			With lblArchivioRiferimento
				.Text = ConfigurazioniSoftware.DescrizioniInLingua(1234)
				.Top = 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
				.Left = 0
				.AutoSize = True
			End With
			panelArchivioRiferimento.Controls.Add(lblArchivioRiferimento)

			With cmbArchivioRiferimento
				.Left = lblArchivioRiferimento.Left + lblArchivioRiferimento.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
				.Top = lblArchivioRiferimento.Top + (lblArchivioRiferimento.Height - .Height) / 2
				.Width = 150 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
				.DropDownStyle = ComboBoxStyle.DropDownList
				' The view is sorted by archive so equal names are adjacent. A name is added only
				' when its trimmed, upper-cased form differs from the previous row's, so Roma,
				' ROMA and Torino give the items Roma and Torino. Because rigaPrecedente starts
				' empty, blank archives never add a second empty item.
				Dim DataView As New DataView(dtRicerca, String.Empty, "ArchivioRiferimento", DataViewRowState.CurrentRows)
				Dim rigaPrecedente As String = String.Empty
				With cmbArchivioRiferimento.Items
					.Add(ConfigurazioniSoftware.DescrizioniInLingua(958))
					.Add(String.Empty)
					For Each rigArchivio As DataRowView In DataView
						If rigArchivio.Item("ArchivioRiferimento").ToString.TrimEnd.ToUpper <> rigaPrecedente Then
							.Add(rigArchivio.Item("ArchivioRiferimento").ToString.TrimEnd)
						End If
						rigaPrecedente = rigArchivio.Item("ArchivioRiferimento").ToString.TrimEnd.ToUpper
					Next rigArchivio
				End With
				' A fixed archive other than * selects that name and hides the selector, so the
				' user cannot widen the view, while * starts on the all-archives entry. Either
				' selection change raises SelectedIndexChanged and so runs GetFilters, which needs
				' dvRicerca and txtRecord created above.
				If ConfigurazioniSoftware.CurrentOptions.ClientiGestioneMultiArchivio_ArchivioSelecetd <> "*" Then
					cmbArchivioRiferimento.Text = ConfigurazioniSoftware.CurrentOptions.ClientiGestioneMultiArchivio_ArchivioSelecetd
					.Visible = False
					lblArchivioRiferimento.Visible = False
				Else
					cmbArchivioRiferimento.SelectedIndex = 0
				End If
			End With

			panelArchivioRiferimento.Controls.Add(cmbArchivioRiferimento)

			With panelArchivioRiferimento
				.BorderStyle = BorderStyle.None
				' Width and height use the label's left offset and the combo's top offset as
				' margins on both sides.
				.Width = cmbArchivioRiferimento.Left + cmbArchivioRiferimento.Width + lblArchivioRiferimento.Left * 2
				.Height = cmbArchivioRiferimento.Height + cmbArchivioRiferimento.Top * 2
			End With

		End If

		' Form size follows the grid: its width plus 30 scaled units, and its height down to the
		' buttons plus 35.
		Me.Width = gridRicerca.Width + 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
		Me.Height = btnAnnulla.Top + btnAnnulla.Height + 35 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

		tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
		tlbStandard.ToolTip.Height = tlbStandard.Height

		' Centering uses the size just computed; the archive panel and the search panel are then
		' centered against the final width.
		Me.CenterToScreen()

		If ConfigurazioniSoftware.CurrentOptions.ClientiGestioneMultiArchivio Then
			panelArchivioRiferimento.Top = txtRecord.Top + (txtRecord.Height - panelArchivioRiferimento.Height) / 2
			panelArchivioRiferimento.Left = (Me.Width - panelArchivioRiferimento.Width) / 2
		End If

		panelRicerca.Left = (Me.Width - panelRicerca.Width) / 2

		' From here gridRicerca.DataSource is set, which lets dvRicerca_ListChanged run instead of
		' returning early.
		gridRicerca.SetDataBinding(dvRicerca, String.Empty, True)

		' The saved sort wins; with none saved, the list is ordered by RagioneSociale.
		If ConfigurazioniSoftware.CurrentOptions.RicercaClienteSort.Length = 0 Then
			dvRicerca.Sort = "RagioneSociale"
		Else
			dvRicerca.Sort = ConfigurazioniSoftware.CurrentOptions.RicercaClienteSort
		End If

		Dim ListaIntestazioni As New List(Of Configurazioni.GenericListClass)
		For Each Chiave As String In collIntestazioni.Keys
			Dim r As New Configurazioni.GenericListClass
			r.Key = Chiave
			r.Descrizione = collIntestazioni(Chiave)
			ListaIntestazioni.Add(r)
		Next
		' cmbSort is filled after collIntestazioni exists and is preselected with the current
		' sort. Its SelectedIndexChanged is ignored while the form is invisible.
		With cmbSort
			.ValueMember = "Key"
			.DisplayMember = "Descrizione"
			.DataSource = ListaIntestazioni
			.SelectedValue = dvRicerca.Sort
		End With

		' Runs the sort-change reset once the grid is bound and the sort is set, so CampoRicerca,
		' the hidden combo's DisplayMember and the row filter are in place before the user types.
		' If an earlier ListChanged already did this, the stored sort makes this call do nothing.
		dvRicerca_ListChanged(Nothing, Nothing)

		' Finds the highlighted customer's position in the sorted, filtered view. Because
		' cmbRicerca is bound to the same view, that position selects the row in both.
		Dim Pos As Integer = 0
		For Each rowView As DataRowView In dvRicerca
			If CInt(rowView("Codice")) = CodiceEvidenziato Then
				cmbRicerca.SelectedIndex = Pos
				Exit For
			End If
			Pos += 1
		Next

		Me.Visible = True

		' Focus starts in txtRicerca, and the grid and the box both send focus back there, so all
		' typing goes through the search handlers.
		txtRicerca.Focus()

	End Sub

	''' <summary>
	''' Form-level shortcut keys; New is honored only when ShowNewButton is True.
	''' </summary>
	Private Sub Clienti_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
			FunzioniToolbar("HELP")
		ElseIf ShowNewButton AndAlso e.KeyCode = ConfigurazioniSoftware.Constants.Key.Nuovo Then
			FunzioniToolbar("NUOVO")
		End If
	End Sub

	''' <summary>
	''' Closing disposes the form immediately, and the Disposed handler then releases the bindings.
	''' </summary>
	Private Sub Clienti_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Me.Dispose()
	End Sub

	''' <summary>
	''' Bindings are cleared before the view is disposed. With the grid's DataSource gone, a
	''' ListChanged raised in the meantime returns early.
	''' </summary>
	Private Sub Clienti_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
		gridRicerca.DataSource = Nothing
		cmbRicerca.DataSource = Nothing
		dvRicerca.Dispose()
		collIntestazioni.Clear()
	End Sub

	Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Me.Close()
	End Sub

	''' <summary>
	''' Configures every grid column, registers each in collIntestazioni, and adds the columns to
	''' the grid in display order. The payment column is created and added only when
	''' PagamentiSituazioneList has entries, so it can be sorted on only then. Must run once, since
	''' a second call would add duplicate dictionary keys and throw.
	''' </summary>
	Private Sub DefinizioneGrid()

		With gridRicerca_colCodice
			.IndiceDescrizione = 29
			.DataField = "Codice"
			.Allineamento = gridRicerca_colCodice.valAllineamento.Destra
			.Width = My.Computer.Screen.Bounds.Width * 0.05
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		With gridRicerca_colCodiceAlternativo
			.IndiceDescrizione = 1335
			.DataField = "CodiceAlternativo"
			.Allineamento = gridRicerca_colCodiceAlternativo.valAllineamento.Sinistra
			.Width = My.Computer.Screen.Bounds.Width * 0.1
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		With gridRicerca_colRagioneSociale
			.IndiceDescrizione = 30
			.DataField = "RagioneSociale"
			.Allineamento = gridRicerca_colRagioneSociale.valAllineamento.Sinistra
			.Width = My.Computer.Screen.Bounds.Width * 0.25
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		' With Translate on, the stored status number is replaced by its image, and null cells
		' show nothing.
		If PagamentiSituazioneList.Count > 0 Then

			Dim ValueItemVuoto As New C1.Win.C1TrueDBGrid.ValueItem
			Dim ValueItemGreen As New C1.Win.C1TrueDBGrid.ValueItem
			Dim ValueItemOrange As New C1.Win.C1TrueDBGrid.ValueItem
			Dim ValueItemRed As New C1.Win.C1TrueDBGrid.ValueItem

			With ValueItemVuoto
				.Value = Microsoft.VisualBasic.VariantType.Null.ToString
				.DisplayValue = Nothing
			End With
			With ValueItemGreen
				.Value = "0"
				.DisplayValue = ConfigurazioniSoftware.imlStandard.Images("PAGAMENTIGREEN")
			End With
			With ValueItemOrange
				.Value = "1"
				.DisplayValue = ConfigurazioniSoftware.imlStandard.Images("PAGAMENTIORANGE")
			End With
			With ValueItemRed
				.Value = "2"
				.DisplayValue = ConfigurazioniSoftware.imlStandard.Images("PAGAMENTIRED")
			End With

			With gridRicerca_colSituazionePagamenti
				.IndiceDescrizione = 1367
				.DataField = "SituazionePagamenti"
				.Width = My.Computer.Screen.Bounds.Width * 0.03
				.Allineamento = gridRicerca_colCodice.valAllineamento.Centro
				.ValueItems.Values.Add(ValueItemVuoto)
				.ValueItems.Values.Add(ValueItemGreen)
				.ValueItems.Values.Add(ValueItemOrange)
				.ValueItems.Values.Add(ValueItemRed)
				.ValueItems.Translate = True
				.Locked = True
				collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
			End With

		End If

		' The check-box column shows the ON or OFF image for True and False values.
		Dim valueItemVuoto2 As New C1.Win.C1TrueDBGrid.ValueItem
		Dim valueItemTrue As New C1.Win.C1TrueDBGrid.ValueItem
		Dim valueItemFalse As New C1.Win.C1TrueDBGrid.ValueItem

		With valueItemVuoto2
			.Value = Microsoft.VisualBasic.VariantType.Null.ToString
			.DisplayValue = Nothing
		End With
		With valueItemTrue
			.Value = True.ToString
			.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("ON")
		End With
		With valueItemFalse
			.Value = False.ToString
			.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("OFF")
		End With

		With gridRicerca_colHasProForma
			.IndiceDescrizione = 1024
			.DataField = "HasProforma"
			.Width = 50 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
			.ValueItems.Values.Add(valueItemVuoto2)
			.ValueItems.Values.Add(valueItemTrue)
			.ValueItems.Values.Add(valueItemFalse)
			.Locked = True
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		With gridRicerca_colCitta
			.IndiceDescrizione = 34
			.DataField = "Citta"
			.Allineamento = gridRicerca_colCitta.valAllineamento.Sinistra
			.Width = My.Computer.Screen.Bounds.Width * 0.1
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		With gridRicerca_colCap
			.IndiceDescrizione = 33
			.DataField = "Cap"
			.Allineamento = gridRicerca_colCap.valAllineamento.Sinistra
			.Width = My.Computer.Screen.Bounds.Width * 0.05
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		With gridRicerca_colIndirizzo
			.IndiceDescrizione = 32
			.DataField = "Indirizzo"
			.Allineamento = gridRicerca_colIndirizzo.valAllineamento.Sinistra
			.Width = My.Computer.Screen.Bounds.Width * 0.15
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		With gridRicerca_colTelefono
			.IndiceDescrizione = 36
			.DataField = "Telefono"
			.Allineamento = gridRicerca_colTelefono.valAllineamento.Sinistra
			.Width = My.Computer.Screen.Bounds.Width * 0.15
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		With gridRicerca_colRiferimento
			.IndiceDescrizione = 37
			.DataField = "Riferimento"
			.Allineamento = gridRicerca_colRiferimento.valAllineamento.Sinistra
			.Width = My.Computer.Screen.Bounds.Width * 0.2
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		With gridRicerca_colEmail
			.IndiceDescrizione = 39
			.DataField = "Mail"
			.Allineamento = gridRicerca_colEmail.valAllineamento.Sinistra
			.Width = My.Computer.Screen.Bounds.Width * 0.15
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		With gridRicerca_colEmailFatturazione
			.IndiceDescrizione = 998
			.DataField = "MailFatture"
			.Allineamento = gridRicerca_colEmailFatturazione.valAllineamento.Sinistra
			.Width = My.Computer.Screen.Bounds.Width * 0.15
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		With gridRicerca_colPartitaIva
			.IndiceDescrizione = 31
			.DataField = "PartitaIva"
			.Allineamento = gridRicerca_colPartitaIva.valAllineamento.Sinistra
			.Width = My.Computer.Screen.Bounds.Width * 0.1
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		With gridRicerca_colCodiceFiscale
			.IndiceDescrizione = 123
			.DataField = "CodiceFiscale"
			.Allineamento = gridRicerca_colCodiceFiscale.valAllineamento.Sinistra
			.Width = My.Computer.Screen.Bounds.Width * 0.1
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		With gridRicerca_colFatturaElettronicaCodice
			.IndiceDescrizione = 1479
			.DataField = "FatturaElettronicaCodice"
			.Allineamento = gridRicerca_colFatturaElettronicaCodice.valAllineamento.Sinistra
			.Width = My.Computer.Screen.Bounds.Width * 0.1
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		With gridRicerca_colFatturaElettronicaPec
			.IndiceDescrizione = 1480
			.DataField = "FatturaElettronicaPec"
			.Allineamento = gridRicerca_colFatturaElettronicaPec.valAllineamento.Sinistra
			.Width = My.Computer.Screen.Bounds.Width * 0.1
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		With gridRicerca_colCorpoFattura
			.IndiceDescrizione = 117
			.DataField = "CorpoFattura"
			.Allineamento = gridRicerca_colCorpoFattura.valAllineamento.Sinistra
			.Width = My.Computer.Screen.Bounds.Width * 0.2
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		With gridRicerca_colPagamentoConfigura
			.IndiceDescrizione = 951
			.DataField = "PagamentoConfigura"
			.Allineamento = gridRicerca_colPagamentoConfigura.valAllineamento.Sinistra
			.Width = My.Computer.Screen.Bounds.Width * 0.1
			collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
		End With

		' The grid is read-only: no new rows, editing off, and every display column in split 0
		' locked. Sorting is allowed, and any change to dvRicerca.Sort raises ListChanged, which
		' restarts the search.
		With gridRicerca
			.PosizioneRiga = panelRicerca.PosizioneRiga + 1
			.Left = 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
			.MaxRow = 35
			.AllowAddNew = False
			.EditActive = False
			.AllowSort = True
			.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
			.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Flat
			.CellTips = C1.Win.C1TrueDBGrid.CellTipEnum.Floating
			.Columns.Add(gridRicerca_colCodice)
			.Columns.Add(gridRicerca_colCodiceAlternativo)
			.Columns.Add(gridRicerca_colRagioneSociale)
			If PagamentiSituazioneList.Count > 0 Then
				.Columns.Add(gridRicerca_colSituazionePagamenti)
			End If
			.Columns.Add(gridRicerca_colHasProForma)
			.Columns.Add(gridRicerca_colCap)
			.Columns.Add(gridRicerca_colCitta)
			.Columns.Add(gridRicerca_colIndirizzo)
			.Columns.Add(gridRicerca_colTelefono)
			.Columns.Add(gridRicerca_colRiferimento)
			.Columns.Add(gridRicerca_colEmail)
			.Columns.Add(gridRicerca_colEmailFatturazione)
			.Columns.Add(gridRicerca_colPartitaIva)
			.Columns.Add(gridRicerca_colCodiceFiscale)
			.Columns.Add(gridRicerca_colFatturaElettronicaCodice)
			.Columns.Add(gridRicerca_colFatturaElettronicaPec)
			.Columns.Add(gridRicerca_colCorpoFattura)
			.Columns.Add(gridRicerca_colPagamentoConfigura)

			With .Splits.Item(0)
				.DisplayColumns(gridRicerca_colCodice).Locked = True
				.DisplayColumns(gridRicerca_colCodiceAlternativo).Locked = True
				.DisplayColumns(gridRicerca_colRagioneSociale).Locked = True
				.DisplayColumns(gridRicerca_colHasProForma).Locked = True
				.DisplayColumns(gridRicerca_colCap).Locked = True
				.DisplayColumns(gridRicerca_colCitta).Locked = True
				.DisplayColumns(gridRicerca_colIndirizzo).Locked = True
				.DisplayColumns(gridRicerca_colTelefono).Locked = True
				.DisplayColumns(gridRicerca_colRiferimento).Locked = True
				.DisplayColumns(gridRicerca_colEmail).Locked = True
				.DisplayColumns(gridRicerca_colEmailFatturazione).Locked = True
				.DisplayColumns(gridRicerca_colPartitaIva).Locked = True
				.DisplayColumns(gridRicerca_colCodiceFiscale).Locked = True
				.DisplayColumns(gridRicerca_colFatturaElettronicaCodice).Locked = True
				.DisplayColumns(gridRicerca_colFatturaElettronicaPec).Locked = True
				.DisplayColumns(gridRicerca_colCorpoFattura).Locked = True
				.DisplayColumns(gridRicerca_colPagamentoConfigura).Locked = True
			End With
		End With
		Me.Controls.Add(gridRicerca)

	End Sub

	''' <summary>
	''' Changing the archive rebuilds the filter, which discards any Flitro text condition.
	''' </summary>
	Private Sub cmbArchivioRiferimento_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		GetFilters()
	End Sub

	''' <summary>
	''' Rebuilds dvRicerca.RowFilter from scratch from the archive selection and ShowIfNotAttivo,
	''' then refreshes the count. For example, archive Roma with active customers only gives
	''' "ArchivioRiferimento = 'Roma' AND IsAttivo". With all archives and ShowIfNotAttivo True, the
	''' filter is empty and every row shows.
	''' </summary>
	Private Sub GetFilters()
		Dim strFilter As String = String.Empty

		' Index 0 is the "all archives" entry and adds no archive condition, nor does -1, the empty
		' list when archives are not managed. The entry with empty text matches customers whose
		' archive is null or empty.
		If cmbArchivioRiferimento.SelectedIndex > 0 Then
			If cmbArchivioRiferimento.Text.Length = 0 Then
				strFilter += "(ArchivioRiferimento IS NULL OR ArchivioRiferimento = '')"
			Else
				' TrimEnd matches how the items were added, and doubling ' keeps a name such as
				' L'Aquila inside the quotes.
				strFilter += "ArchivioRiferimento = '" & cmbArchivioRiferimento.Text.TrimEnd.Replace("'", "''") & "'"
			End If
		End If

		If Not ShowIfNotAttivo Then
			If strFilter.Length > 0 Then strFilter += " AND "
			' A bare Boolean column name is a valid DataView filter and keeps the rows where
			' IsAttivo is True.
			strFilter += "IsAttivo"
		End If

		dvRicerca.RowFilter = strFilter

		txtRecord.Text = dvRicerca.Count.ToString

	End Sub

	''' <summary>
	''' Shared by the grid and txtRicerca GotFocus. Focus always returns to the search box so
	''' keystrokes reach txtRicerca_KeyDown and txtRicerca_KeyPress.
	''' </summary>
	Private Sub gridRicerca_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
		txtRicerca.Focus()
	End Sub

	''' <summary>
	''' A mouse click moves the grid row, and copying it into cmbRicerca keeps the two in step; the
	''' combo's SelectedIndexChanged then records it in oldRowSelected. Skipped while the combo has
	''' no selection.
	''' </summary>
	Private Sub gridRicerca_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		If cmbRicerca.SelectedIndex > -1 Then
			If gridRicerca.Row <> cmbRicerca.SelectedIndex Then
				cmbRicerca.SelectedIndex = gridRicerca.Row
			End If
		End If
	End Sub

	''' <summary>
	''' Turns dvRicerca.Sort into a field name and a direction. When either differs from the last
	''' pair seen, it saves the field and resets the search. The view raises it, and Load, cmbSort
	''' and cmbRicercaTipo also call it directly.
	''' </summary>
	Private Sub dvRicerca_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles dvRicerca.ListChanged

		' Returns while the grid is unbound or there is no sort, since the reset below needs a
		' search field.
		If gridRicerca.DataSource Is Nothing OrElse dvRicerca.Sort.Length = 0 Then Return

		Dim campo As String = String.Empty
		Dim tipoorder As String = String.Empty

		' "RagioneSociale DESC" splits into campo RagioneSociale and tipoorder DESC, while "Citta"
		' leaves tipoorder empty. The length test keeps a sort of five characters or fewer from
		' being read as all suffix.
		If dvRicerca.Sort.Length > 5 AndAlso FunzioniStringhe.Stringa_Destra(dvRicerca.Sort, 5).ToUpper = " DESC" Then
			campo = dvRicerca.Sort.ToString.Substring(0, dvRicerca.Sort.ToString.Length - 5)
			tipoorder = "DESC"
		Else
			campo = dvRicerca.Sort.ToString
		End If

		' A bracketed name such as [Citta] becomes Citta, so it can serve as DisplayMember and in
		' the LIKE filter.
		If campo.Substring(0, 1) = "[" Then
			campo = campo.Substring(1, campo.Length - 2)
		End If

		If LastSortingField <> campo OrElse LastSortingDirection <> tipoorder Then
			' LastSortingField and LastSortingDirection must be updated before GetFilters sets
			' RowFilter below. Setting it raises ListChanged again, and the stored values are what
			' make that nested call do nothing.
			LastSortingField = campo
			LastSortingDirection = tipoorder
			' Only the field is saved, not the direction.
			ConfigurazioniSoftware.CurrentOptions.RicercaClienteSort = campo
			ConfigurazioniSoftware.CurrentOptions.Save()
			' A new sort field restarts the search. The typed text is cleared, the row filter keeps
			' only the archive and active conditions, and the hidden combo displays the new field
			' so FindString matches against it. The first row is selected.
			GetFilters()
			CampoRicerca = campo
			txtRicerca.Text = String.Empty
			strRicerca = String.Empty
			With cmbRicerca
				.DisplayMember = campo
				If .Items.Count > 0 Then .SelectedIndex = 0
			End With
			gridRicerca.AllowColSelect = False
		End If

	End Sub

	''' <summary>
	''' Handles every key for the search. Escape cancels, Enter confirms like OK, and Up and Down
	''' step through the view. Other keys prepare bAccettaChar, bRicerca and strRicerca for
	''' txtRicerca_KeyPress, which runs next for keys that produce a character.
	''' </summary>
	Private Sub txtRicerca_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

		If e.KeyCode = Keys.Escape Then
			bAccettaChar = False
			btnAnnulla_Click(Nothing, Nothing)
		ElseIf e.KeyCode = Keys.Enter Then
			bAccettaChar = False
			btnOK_Click(btnOK, e)
		ElseIf e.KeyCode = Keys.Up Then
			bAccettaChar = False
			If cmbRicerca.SelectedIndex > 0 Then
				cmbRicerca.SelectedIndex -= 1
				' Calling the handler directly moves the grid row and oldRowSelected to the new
				' index.
				cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
			End If
		ElseIf e.KeyCode = Keys.Down Then
			bAccettaChar = False
			' The bounds checks keep the index within 0 to Items.Count - 1, so at either end the
			' key does nothing.
			If cmbRicerca.SelectedIndex < cmbRicerca.Items.Count - 1 Then
				cmbRicerca.SelectedIndex += 1
				cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
			End If
		Else

			bAccettaChar = True

			' CampoRicerca must already have been set by dvRicerca_ListChanged before the first
			' key arrives.
			Dim Campo As String = CampoRicerca.ToUpper

			Select Case Campo
				' For these fields typing is disabled: the character is swallowed and no search
				' runs.
				Case "CODICE", _
					 "TELEFONO", _
					 "SITUAZIONEPAGAMENTI", _
					 "HASPROFORMA"

					bAccettaChar = False
					bRicerca = False
				Case Else

					Select Case e.KeyCode
						' Backspace is done by hand: the last character is removed here, KeyPress
						' swallows the backspace character, and the search runs on the shortened
						' text. On an empty box only the search runs again.
						Case Keys.Back
							bRicerca = True
							bAccettaChar = False
							If txtRicerca.Text.Length > 0 Then
								txtRicerca.Text = txtRicerca.Text.Substring(0, txtRicerca.Text.Length - 1)
								strRicerca = txtRicerca.Text
							End If
						' strRicerca here is provisional, because a following KeyPress rebuilds it
						' from the text and the actual typed character. Key value 219 appends an
						' apostrophe, keys in the two listed code ranges append ChrW of the key
						' value, and other keys append the first letter of the key name, so Keys.A
						' gives A.
						Case Else
							bRicerca = True
							bAccettaChar = True
							If e.KeyValue = 219 Then
								strRicerca = txtRicerca.Text & "'"
							ElseIf (e.KeyCode >= 48 AndAlso e.KeyCode <= 57) OrElse (e.KeyCode >= 96 AndAlso e.KeyCode <= 105) Then
								strRicerca = txtRicerca.Text & ChrW(e.KeyValue)
							Else
								strRicerca = txtRicerca.Text & CChar(e.KeyCode.ToString)
							End If
					End Select

			End Select

		End If

		' Focus and caret go back to the end of the text after every key.
		txtRicerca.Focus()
		txtRicerca.SelectionStart = txtRicerca.Text.Length

	End Sub

	''' <summary>
	''' Swallows rejected characters and otherwise records the typed text. It then searches, but
	''' only when KeyDown asked for it through bRicerca.
	''' </summary>
	Private Sub txtRicerca_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

		If Not bAccettaChar Then
			e.Handled = True
		Else
			strRicerca = txtRicerca.Text & e.KeyChar
			cmbRicerca.Focus()
		End If

		If bRicerca Then

			Select Case CType(cmbRicercaTipo.SelectedValue, Configurazioni.RicercaTipoEnum)
				Case Configurazioni.RicercaTipoEnum.PerDescrizione
					' FindString matches the start of each item's search-field text, ignoring
					' case. For example, sorted by RagioneSociale, typing RO selects the first
					' customer starting with Ro. On no match, the last good row is restored if it
					' is still in range.
					Dim newSelect As Integer = cmbRicerca.FindString(strRicerca)
					If newSelect = -1 Then
						If oldRowSelected <> -1 AndAlso oldRowSelected < cmbRicerca.Items.Count Then
							cmbRicerca.SelectedIndex = oldRowSelected
						End If
					Else
						cmbRicerca.SelectedIndex = newSelect
					End If

				Case Configurazioni.RicercaTipoEnum.Flitro

					' The archive and active filters are rebuilt first, then a containment test on
					' the search field is appended. For example, typing "ROM" while sorted by
					' Citta with only active customers gives "IsAttivo AND Citta LIKE '%ROM%'".
					' Brackets make a typed [, * or % match itself instead of being a pattern.
					GetFilters()

					Dim strFilter As String = dvRicerca.RowFilter
					If strFilter.Length > 0 Then strFilter += " AND "
					strFilter += CampoRicerca.ToString & " LIKE '%" & FunzioniStringhe.Like_Letterale(strRicerca) & "%'"

					dvRicerca.RowFilter = strFilter
					txtRecord.Text = dvRicerca.Count.ToString

			End Select
		End If

	End Sub

	''' <summary>
	''' Ignored while loading. A chosen key becomes the view's sort, and the explicit ListChanged
	''' call makes sure the reset runs.
	''' </summary>
	Private Sub cmbSort_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		If Me.Visible AndAlso cmbSort.SelectedValue.ToString.Length <> 0 Then
			dvRicerca.Sort = cmbSort.SelectedValue.ToString
			dvRicerca_ListChanged(Nothing, Nothing)
			txtRicerca.Focus()
		End If
	End Sub

	''' <summary>
	''' The check box shows only when ShowIfNotAttivo started True. Checked means only active
	''' customers, so it inverts ShowIfNotAttivo and rebuilds the filter.
	''' </summary>
	Private Sub chkOnlyAttivi_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		ShowIfNotAttivo = Not chkOnlyAttivi.Checked
		GetFilters()
	End Sub

	Private Sub cmbRicercaTipo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		If Me.Visible Then
			' LastSortingField is cleared so the ListChanged call below redoes the reset even
			' though the sort is unchanged. The reset keeps only the archive and active
			' conditions.
			dvRicerca.RowFilter = String.Empty
			LastSortingField = String.Empty
			dvRicerca_ListChanged(Nothing, Nothing)
			GetFilters()
			' The chosen mode is saved right away as the default for the next time.
			ConfigurazioniSoftware.CurrentOptions.RicercaClienteTipo = CType(cmbRicercaTipo.SelectedValue, Configurazioni.RicercaTipoEnum)
			ConfigurazioniSoftware.CurrentOptions.Save()
			txtRicerca.Focus()

		End If
	End Sub

	''' <summary>
	''' A key reaching the hidden combo resets its selection to oldRowSelected, then is handled as
	''' if it had been typed in txtRicerca.
	''' </summary>
	Private Sub cmbRicerca_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		cmbRicerca.SelectedIndex = oldRowSelected
		txtRicerca_KeyDown(txtRicerca, e)
	End Sub

	Private Sub cmbRicerca_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
		txtRicerca_KeyPress(txtRicerca, e)
	End Sub

	''' <summary>
	''' Only PerDescrizione mode ties the grid row and oldRowSelected to the combo; in Flitro mode
	''' btnOK_Click reads the row from the grid instead.
	''' </summary>
	Private Sub cmbRicerca_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		If CType(cmbRicercaTipo.SelectedValue, Configurazioni.RicercaTipoEnum) <> Configurazioni.RicercaTipoEnum.Flitro AndAlso cmbRicerca.SelectedIndex <> -1 Then
			gridRicerca.Row = cmbRicerca.SelectedIndex
			oldRowSelected = cmbRicerca.SelectedIndex
		End If
	End Sub

	Private Sub tlbBtnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		FunzioniToolbar("HELP")
	End Sub

	Private Sub tlbBtnNuovo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		FunzioniToolbar("NUOVO")
	End Sub

	Private Sub tlbBtnVideo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		FunzioniToolbar("VIDEO")
	End Sub

	Private Sub tlbBtnStampa_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		FunzioniToolbar("STAMPA")
	End Sub

	Private Sub tlbBtnExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		FunzioniToolbar("EXCEL")
	End Sub

	''' <summary>
	''' Runs a toolbar command; Clienti_KeyDown also reaches it through the shortcut keys.
	''' </summary>
	Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)

		Select Case CodiceFunzione
			Case "HELP"
				' The help topic name depends on the user's language option.
				If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
					ConfigurazioniSoftware.Help_Avvia("Ricerca Clienti")
				Else
					ConfigurazioniSoftware.Help_Avvia("Client Search")
				End If

			Case "NUOVO"
				' New closes the form with bSeleziona True and no row, which distinguishes it from
				' a chosen customer.
				RowCliente = Nothing
				bSeleziona = True
				Me.Close()

			Case "EXCEL"
				' The form is hidden while the export dialog is open, and the export receives the
				' grid itself.
				Dim ExportExcel As New Excel.ExportGrid
				Me.Visible = False
				ExportExcel.ConfigurazioniSoftware = ConfigurazioniSoftware
				ExportExcel.GridToExport = gridRicerca
				ExportExcel.ShowDialog()
				ExportExcel.Dispose()
				Me.Visible = True

			Case "VIDEO", _
				"STAMPA"

				Me.Cursor = Cursors.WaitCursor
				' Screen preview and print share one report setup, which is given the whole
				' dtRicerca table rather than the filtered view.
				Dim report As New Reports.ReportConfig_New
				report.ConfigurazioniSoftware = ConfigurazioniSoftware
				report.dtDetails = dtRicerca
				report.ReportName = "RUBRICA CLIENTI"
				If CodiceFunzione = "VIDEO" Then
					report.TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.VISUALIZZA
				Else
					report.TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.STAMPA
				End If

				report.ShowDialog()
				report.Dispose()
				report = Nothing

				Me.Cursor = Cursors.Default

		End Select

	End Sub

	''' <summary>
	''' Supplies tooltips only for the payment column, built from localized texts and the day counts
	''' in the options. Other columns and null statuses get an empty tip, and a missing column or
	''' negative row is ignored.
	''' </summary>
	Private Sub gridRicerca_FetchCellTips(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellTipsEventArgs)

		If e.Column Is Nothing OrElse e.Row < 0 Then Exit Sub

		If e.Column.DataColumn Is gridRicerca_colSituazionePagamenti Then

			If dvRicerca.Item(e.Row).Item("SituazionePagamenti") IsNot DBNull.Value Then
				Select Case dvRicerca.Item(e.Row).Item("SituazionePagamenti").ToString
					Case "0"
						e.CellTip = ConfigurazioniSoftware.DescrizioniInLingua(1383)
					Case "1"
						e.CellTip = ConfigurazioniSoftware.DescrizioniInLingua(1384) & " " & ConfigurazioniSoftware.CurrentOptions.ClientiPagamentiOrange.ToString.Trim & ConfigurazioniSoftware.DescrizioniInLingua(1385)
					Case "2"
						e.CellTip = ConfigurazioniSoftware.DescrizioniInLingua(1386) & " " & ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_GiorniInsoluti.ToString.Trim & ConfigurazioniSoftware.DescrizioniInLingua(1385)
				End Select
			Else
				e.CellTip = String.Empty
			End If

		Else
			e.CellTip = String.Empty
		End If

	End Sub

	''' <summary>
	''' Only a left double click confirms the selection.
	''' </summary>
	Private Sub gridRicerca_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		If e.Button = MouseButtons.Left Then
			btnOK_Click(sender, e)
		End If
	End Sub

	''' <summary>
	''' Confirms the current customer; with an empty view nothing happens and the form stays open.
	''' In PerDescrizione mode the row comes from oldRowSelected. In Flitro mode the view is
	''' narrowed to the Codice in the code column's current cell, and if that leaves no row, the
	''' form stays open showing the narrowed view.
	''' </summary>
	Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)

		If dvRicerca.Count <> 0 Then
			Select Case CType(cmbRicercaTipo.SelectedValue, Configurazioni.RicercaTipoEnum)
				Case Configurazioni.RicercaTipoEnum.PerDescrizione
					RowCliente = dvRicerca.Item(oldRowSelected).Row
				Case Configurazioni.RicercaTipoEnum.Flitro
					' Codice is an Integer column, so the cell text is used unquoted; a cell
					' showing 42 gives the filter Codice = 42.
					dvRicerca.RowFilter = "Codice = " & gridRicerca_colCodice.Text
					If dvRicerca.Count = 0 Then Exit Sub
					RowCliente = dvRicerca.Item(0).Row
			End Select

			bSeleziona = True
			Me.Close()
		End If

	End Sub

End Class
