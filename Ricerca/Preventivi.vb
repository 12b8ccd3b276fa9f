' A search-and-pick dialog for quotes. On load it copies every document returned by
' GestionePreventivi.Load into an in-memory DataTable and wraps it in one DataView. The grid and a
' hidden combo box both bind to that view, so their row indexes line up. The current sort column
' decides which field is searched: keystrokes in the text box either jump to the first matching
' row or filter the view with LIKE, depending on the saved search type. OK, Enter or a double
' click puts the chosen row in RowPreventivo, sets bSeleziona and closes; the toolbar's new button
' closes with bSeleziona set and no row. ConfigurazioniSoftware and GestionePreventivi must be
' assigned before the form loads.
Imports Configurazioni
Public Class Preventivi
    Inherits Configurazioni.MyForm

    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Property GestionePreventivi As Configurazioni.Preventivi
    Private ReadOnly FunzioniStringhe As FunzioniComuni.FormattaStringhe = New FunzioniComuni.FormattaStringhe
    ''' <summary>
    ''' ID of the quote to preselect on load; the default 0 matches a row only if some quote has ID
    ''' 0.
    ''' </summary>
    Public Property PreventivoEvidenziato As Integer = 0
    ''' <summary>
    ''' Search text built by txtRicerca_KeyDown and txtRicerca_KeyPress; it can be one character
    ''' ahead of txtRicerca.Text, because the text box has not yet received the key being handled.
    ''' </summary>
    Private strRicerca As String = String.Empty
    Private ReadOnly GestioneAmministratori As New Configurazioni.Amministratori
    Private ReadOnly dtRicerca As New DataTable
    ''' <summary>
    ''' Declared WithEvents so dvRicerca_ListChanged runs whenever the view's sort, filter or
    ''' content changes, including sorts started from the grid headers.
    ''' </summary>
    Private WithEvents dvRicerca As DataView
    ''' <summary>
    ''' Column name taken from the current sort; it is used both as cmbRicerca's DisplayMember and
    ''' as the column in the LIKE filter.
    ''' </summary>
    Private CampoRicerca As String
    ''' <summary>
    ''' Set in txtRicerca_KeyDown and read in txtRicerca_KeyPress: when False the character is
    ''' marked handled and never reaches the text box.
    ''' </summary>
    Private bAccettaChar As Boolean
    ''' <summary>
    ''' Set in txtRicerca_KeyDown; tells txtRicerca_KeyPress whether to run a search for this key.
    ''' </summary>
    Private bRicerca As Boolean
    Private ReadOnly gridRicerca As New MyDataGrid
    Private ReadOnly gridRicerca_colID As New MyDataGridTextColumn
    Private ReadOnly gridRicerca_colRagioneSociale As New MyDataGridTextColumn
    Private ReadOnly gridRicerca_colData As New MyDataGridTextColumn
    Private ReadOnly gridRicerca_colCitta As New MyDataGridTextColumn
    Private ReadOnly gridRicerca_colIndirizzo As New MyDataGridTextColumn
    Private ReadOnly gridRicerca_colTelefono As New MyDataGridTextColumn
    Private ReadOnly gridRicerca_colRiferimento As New MyDataGridTextColumn
    Private ReadOnly panelRicerca As New MyPanel
    Private ReadOnly lblRicerca As New MyLabel
    Private ReadOnly lblRicercaTipo As New MyLabel
    Private ReadOnly cmbSort As New MyComboBox
    Private ReadOnly txtRicerca As New MyTextBox
    ''' <summary>
    ''' Hidden combo bound to the same view as the grid, so its SelectedIndex equals a grid row. Its
    ''' DisplayMember is the sort column, so FindString searches that field.
    ''' </summary>
    Private ReadOnly cmbRicerca As New MyComboBox
    Private ReadOnly cmbRicercaTipo As New MyComboBox
    ''' <summary>
    ''' Last combo index copied to the grid row. It is restored when a search finds nothing, and
    ''' btnOK_Click reads it in the "most similar" mode.
    ''' </summary>
    Private oldRowSelected As Integer = 0
    Private ReadOnly lblRecord As New MyLabel
    Private ReadOnly txtRecord As New MyLabel
    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    Private ReadOnly tlbBtnNuovo As New MyToolBarButton
    ''' <summary>
    ''' Maps a grid column's DataField to its localized header. DefinizioneGrid fills it and it
    ''' becomes cmbSort's list, so only the columns added there can be chosen as sort.
    ''' </summary>
    Private ReadOnly collIntestazioni As New Dictionary(Of String, String)
    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton
    ''' <summary>
    ''' Read by the caller after closing: True with a row means a pick, True with RowPreventivo
    ''' Nothing means a new quote, False means cancelled.
    ''' </summary>
    Public Property bSeleziona As Boolean = False
    Public Property RowPreventivo As DataRow
    ''' <summary>
    ''' LastSortingField and LastSortingDirection hold the last sort that dvRicerca_ListChanged
    ''' acted on, so the search resets only when the sort really changes.
    ''' </summary>
    Private LastSortingField As String = String.Empty
    Private LastSortingDirection As String = String.Empty

    ''' <summary>
    ''' The setup order matters. The view must exist before cmbRicerca binds to it. DefinizioneGrid
    ''' must fill collIntestazioni before cmbSort's list is built. The grid must be bound before
    ''' dvRicerca_ListChanged is called, because that handler exits while the grid has no
    ''' DataSource.
    ''' </summary>
    Private Sub Preventivi_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AddHandler cmbSort.SelectedIndexChanged, AddressOf cmbSort_SelectedIndexChanged
        AddHandler gridRicerca.MouseDoubleClick, AddressOf gridRicerca_MouseDoubleClick
        AddHandler gridRicerca.Click, AddressOf gridRicerca_Click
        AddHandler gridRicerca.GotFocus, AddressOf gridRicerca_GotFocus
        AddHandler txtRicerca.GotFocus, AddressOf gridRicerca_GotFocus
        AddHandler txtRicerca.KeyDown, AddressOf txtRicerca_KeyDown
        AddHandler txtRicerca.KeyPress, AddressOf txtRicerca_KeyPress
        AddHandler cmbRicerca.KeyDown, AddressOf cmbRicerca_KeyDown
        AddHandler cmbRicerca.KeyPress, AddressOf cmbRicerca_KeyPress
        AddHandler cmbRicerca.SelectedIndexChanged, AddressOf cmbRicerca_SelectedIndexChanged
        AddHandler cmbRicercaTipo.SelectedIndexChanged, AddressOf cmbRicercaTipo_SelectedIndexChanged
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click
        ' The form stays hidden during setup because cmbSort and cmbRicercaTipo ignore selection
        ' changes while Me.Visible is False; binding their lists below would otherwise trigger
        ' sorting, option saving and focus changes.
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Me.Text = .DescrizioniInLingua(DesIndex.RicercaPreventivi) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        GestioneAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .Buttons.Add(tlbBtnNuovo)

            .ImageList = ConfigurazioniSoftware.imlStandard

            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = DesIndex.Help
                .Tag = "HELP"
            End With

            With tlbBtnNuovo
                .ImageKey = "NUOVO"
                .IndiceDescrizione = DesIndex.Inserisci
                .Tag = "NUOVO"
            End With
        End With
        Me.Controls.Add(tlbStandard)

        With dtRicerca.Columns
            .Add("ID", GetType(Integer))
            .Add("Data", GetType(Date))
            .Add("RagioneSociale", GetType(String))
            .Add("Citta", GetType(String))
            .Add("Indirizzo", GetType(String))
            .Add("Telefono", GetType(String))
            .Add("Riferimento", GetType(String))
        End With

        Dim NewRow As DataRow
        For Each db As Configurazioni.DocumentoClass In GestionePreventivi.Load()
            With dtRicerca
                NewRow = .Rows.Add()
                NewRow.Item("ID") = db.ID
                NewRow.Item("Data") = db.Data
                NewRow.Item("RagioneSociale") = db.ClienteRagioneSociale
                NewRow.Item("Citta") = db.ClienteCitta
                NewRow.Item("Indirizzo") = db.ClienteIndirizzo
                NewRow.Item("Telefono") = db.ClienteTelefono
                ' When there is no administrator ID above zero, Riferimento stays DBNull.
                ' Otherwise the description is looked up by ID, with every other lookup parameter
                ' left empty.
                If db.AmministratoreID > 0 Then
                    NewRow.Item("Riferimento") = GestioneAmministratori.GetAmministratore_ByParameter(db.AmministratoreID, "", "", "", "", "").Descrizione
                End If
            End With
        Next db

        ' The view starts with no filter and no sort; the saved sort is applied only after the
        ' grid is bound.
        dvRicerca = New DataView(dtRicerca, String.Empty, String.Empty, DataViewRowState.CurrentRows)

        panelRicerca.PosizioneRiga = 1
        Me.Controls.Add(panelRicerca)

        With lblRicerca
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = DesIndex.MenuRicerca
            .AutoSize = False
            ' Widths are fractions of the screen width; on a 1920-pixel screen this label is 1920
            ' × 0.15 = 288 pixels wide.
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
            .IndiceDescrizione = DesIndex.TipoRicerca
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

        Dim CollectionTipoRicerca As New List(Of GenericListClass)
        Dim ListTipoRicerca As New GenericListClass
        With ListTipoRicerca
            .ID = RicercaTipoEnum.VoceContenuta
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(DesIndex.Conteneti)
            CollectionTipoRicerca.Add(ListTipoRicerca)
        End With
        ListTipoRicerca = New GenericListClass
        With ListTipoRicerca
            .ID = RicercaTipoEnum.ContieneVocePiuSimile
            .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(DesIndex.PiuSimile)
            CollectionTipoRicerca.Add(ListTipoRicerca)
        End With
        With cmbRicercaTipo
            .DisplayMember = "Descrizione"
            .ValueMember = "ID"
            .DataSource = CollectionTipoRicerca
            ' Restores the saved search type; it is cast to Integer to match the ID ValueMember of
            ' the list items.
            .SelectedValue = CInt(ConfigurazioniSoftware.CurrentOptions.RicercaPreventivoTipo)
        End With

        With cmbRicerca
            .Visible = False
            ' Binding to the same view as the grid keeps combo index i and grid row i on the same
            ' record, which gridRicerca_Click and cmbRicerca_SelectedIndexChanged depend on.
            .DataSource = dvRicerca
        End With
        Me.Controls.Add(cmbRicerca)

        DefinizioneGrid()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            .ToolTipText += " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        With btnAnnulla
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            ' The buttons are placed from the grid's final position and size, so DefinizioneGrid
            ' and the standard configuration must run first. Annulla's right edge lines up with
            ' the grid's right edge.
            .Top = gridRicerca.Top + gridRicerca.Height + (5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Left = gridRicerca.Left + gridRicerca.Width - .Width
        End With
        Me.Controls.Add(btnAnnulla)

        With btnOK
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.OK)
            .Top = btnAnnulla.Top
            .Left = btnAnnulla.Left - .Width - (30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With
        Me.Controls.Add(btnOK)

        With lblRecord
            .Top = btnAnnulla.Top + ((btnAnnulla.Height - .Height) / 2)
            .Left = gridRicerca.Left
            .AutoSize = True
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(DesIndex.NumeroRecord)
        End With
        Me.Controls.Add(lblRecord)

        With txtRecord
            .Top = lblRecord.Top
            .Left = lblRecord.Left + lblRecord.Width + (5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            .AutoSize = True
            ' Shows the number of rows in the view at load time.
            .Text = dvRicerca.Count.ToString
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
        End With
        Me.Controls.Add(txtRecord)

        ' The form size comes from the grid width and the button row plus margins, each scaled by
        ' the screen factors.
        Me.Width = gridRicerca.Width + (30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + (35 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()
        panelRicerca.Left = (Me.Width - panelRicerca.Width) / 2

        ' From here on gridRicerca.DataSource is set, so dvRicerca_ListChanged no longer exits
        ' early.
        gridRicerca.SetDataBinding(dvRicerca, String.Empty, True)

        ' The saved option holds only a column name, with no direction or brackets, e.g. "Citta",
        ' so a reopened form always starts ascending on that column.
        dvRicerca.Sort = ConfigurazioniSoftware.CurrentOptions.RicercaPreventivoSort
        Dim CollectionSort As New List(Of GenericListClass)
        For Each chiave As String In collIntestazioni.Keys
            Dim NewItem As New GenericListClass
            NewItem.Key = chiave
            NewItem.Descrizione = collIntestazioni(chiave)
            CollectionSort.Add(NewItem)
        Next chiave
        With cmbSort
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            .DataSource = CollectionSort
            ' Picks the cmbSort entry whose key equals the sort string; this finds a match when
            ' the sort is a bare column name, as saved.
            .SelectedValue = dvRicerca.Sort
        End With
        ' Runs the sort bookkeeping directly so CampoRicerca and the combo's DisplayMember are
        ' set. If assigning Sort above already raised ListChanged, the Last* check makes this call
        ' do nothing.
        dvRicerca_ListChanged(Nothing, Nothing)

        ' Finds the preselected quote's position in the sorted view. Example: if it is the third
        ' row, i is 2 and the combo gets index 2. That raises cmbRicerca_SelectedIndexChanged,
        ' which moves the grid outside the VoceContenuta mode.
        Dim i As Integer = 0
        For Each Item As DataRowView In dvRicerca
            If CInt(Item.Item("ID")) = PreventivoEvidenziato Then
                cmbRicerca.SelectedIndex = i
                Exit For
            End If
            i += 1
        Next Item

        Me.Visible = True
        txtRicerca.Focus()
    End Sub

    Private Sub Preventivi_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Italian users get the help page named for this search; users of any other language get
        ' an empty topic.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Ricerca Preventivi")
            Else
                ConfigurazioniSoftware.Help_Avvia("")
            End If
        End If
    End Sub

    Private Sub Preventivi_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Disposing here raises Disposed, where the bindings are released.
        Me.Dispose()
    End Sub

    Private Sub Preventivi_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        ' Both bound controls are detached before the view is disposed, so neither is left holding
        ' a disposed DataView.
        gridRicerca.DataSource = Nothing
        cmbRicerca.DataSource = Nothing
        dvRicerca.Dispose()
        collIntestazioni.Clear()
    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' The ID column is added but hidden, so btnOK_Click can read the current row's ID. Every
    ''' visible column records DataField and header in collIntestazioni. Dictionary.Add throws on a
    ''' duplicate key, so this must run only once per form.
    ''' </summary>
    Private Sub DefinizioneGrid()
        With gridRicerca_colID
            .DataField = "ID"
            .Visibile = False
        End With
        With gridRicerca_colData
            .IndiceDescrizione = DesIndex.DataDDT
            .DataField = "Data"
            .NumberFormat = "Short Date"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centra
            .Width = My.Computer.Screen.Bounds.Width * 0.06
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With
        With gridRicerca_colRagioneSociale
            .IndiceDescrizione = DesIndex.ClienteRagioneSociale
            .DataField = "RagioneSociale"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = My.Computer.Screen.Bounds.Width * 0.25
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With
        With gridRicerca_colCitta
            .IndiceDescrizione = DesIndex.ClienteCitta
            .DataField = "Citta"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With
        With gridRicerca_colIndirizzo
            .IndiceDescrizione = DesIndex.ClienteIndirizzo
            .DataField = "Indirizzo"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With
        With gridRicerca_colTelefono
            .IndiceDescrizione = DesIndex.ClienteTelefono
            .DataField = "Telefono"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With
        With gridRicerca_colRiferimento
            .IndiceDescrizione = DesIndex.Riferimento
            .DataField = "Riferimento"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = My.Computer.Screen.Bounds.Width * 0.2
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca
            .PosizioneRiga = panelRicerca.PosizioneRiga + 1
            .Left = 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .MaxRow = 35
            .AllowAddNew = False
            .EditActive = False
            .AllowSort = True
            .MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
            .FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Flat

            .Columns.Add(gridRicerca_colID)
            .Columns.Add(gridRicerca_colData)
            .Columns.Add(gridRicerca_colRagioneSociale)
            .Columns.Add(gridRicerca_colCitta)
            .Columns.Add(gridRicerca_colIndirizzo)
            .Columns.Add(gridRicerca_colTelefono)
            .Columns.Add(gridRicerca_colRiferimento)
            ' Every column is locked and editing and adding are off, so the grid only displays and
            ' selects.
            With .Splits.Item(0)
                .DisplayColumns(gridRicerca_colID).Locked = True
                .DisplayColumns(gridRicerca_colData).Locked = True
                .DisplayColumns(gridRicerca_colRagioneSociale).Locked = True
                .DisplayColumns(gridRicerca_colCitta).Locked = True
                .DisplayColumns(gridRicerca_colIndirizzo).Locked = True
                .DisplayColumns(gridRicerca_colTelefono).Locked = True
                .DisplayColumns(gridRicerca_colRiferimento).Locked = True
            End With
        End With
        Me.Controls.Add(gridRicerca)
    End Sub

    ''' <summary>
    ''' Also handles txtRicerca.GotFocus. Focus is always sent back to the text box so that keys go
    ''' through txtRicerca_KeyDown and txtRicerca_KeyPress, while the grid still takes mouse clicks.
    ''' </summary>
    Private Sub gridRicerca_GotFocus(sender As Object, e As EventArgs)
        txtRicerca.Focus()
    End Sub

    Private Sub gridRicerca_Click(sender As Object, e As EventArgs)
        ' The grid row is copied to the combo only when the combo already has a selection.
        ' cmbRicerca_SelectedIndexChanged then updates oldRowSelected, which OK uses in the "most
        ' similar" mode.
        If cmbRicerca.SelectedIndex > -1 Then
            If gridRicerca.Row <> cmbRicerca.SelectedIndex Then
                cmbRicerca.SelectedIndex = gridRicerca.Row
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits the sort into column and direction. Example: "[RagioneSociale] DESC" loses " DESC"
    ''' (five characters), then the brackets, giving "RagioneSociale" and "DESC". "Citta" is only
    ''' five characters long, so it is taken whole.
    ''' </summary>
    Private Sub dvRicerca_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles dvRicerca.ListChanged
        If gridRicerca.DataSource Is Nothing Then Exit Sub

        Dim strSort As String = String.Empty
        Dim strDirection As String = String.Empty
        If dvRicerca.Sort.Length > 5 Then
            If FunzioniStringhe.Stringa_Destra(dvRicerca.Sort, 5).ToUpper = " DESC" Then
                strSort = dvRicerca.Sort.ToString.Substring(0, dvRicerca.Sort.ToString.Length - 5)
                strDirection = "DESC"
            Else
                strSort = dvRicerca.Sort.ToString
            End If
        Else
            strSort = dvRicerca.Sort.ToString
        End If
        ' strSort must not be empty here, since Substring(0, 1) needs at least one character.
        If strSort.Substring(0, 1) = "[" Then
            strSort = strSort.Substring(1, strSort.Length - 2)
        End If

        ' Work happens only when the column or the direction changed. Last* is updated before
        ' RowFilter is cleared, so the ListChanged raised by clearing it returns at this test
        ' instead of repeating the reset.
        If LastSortingField = strSort AndAlso LastSortingDirection = strDirection Then
            'Do Nothing
        Else
            LastSortingField = strSort
            LastSortingDirection = strDirection
            ' Only the column is saved, not the direction.
            ConfigurazioniSoftware.CurrentOptions.RicercaPreventivoSort = strSort
            ConfigurazioniSoftware.CurrentOptions.Save()

            dvRicerca.RowFilter = String.Empty
            CampoRicerca = strSort

            txtRicerca.Text = String.Empty
            strRicerca = String.Empty
            With cmbRicerca
                ' Pointing the combo's display at the sort column makes FindString search the
                ' field the view is ordered by, so prefix matches sit next to each other.
                .DisplayMember = strSort
                If .Items.Count > 0 Then .SelectedIndex = 0
            End With
            gridRicerca.AllowColSelect = False
        End If
    End Sub

    ''' <summary>
    ''' Escape cancels and Enter confirms. Up and Down move the combo one row within its bounds. Any
    ''' other key prepares a search for txtRicerca_KeyPress, except when the search column is CODICE
    ''' or TELEFONO, where typing is blocked and no search runs.
    ''' </summary>
    Private Sub txtRicerca_KeyDown(sender As Object, e As KeyEventArgs)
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
                ' The handler is called explicitly so the grid row and oldRowSelected follow the
                ' move.
                cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
            End If

        ElseIf e.KeyCode = Keys.Down Then
            bAccettaChar = False
            If cmbRicerca.SelectedIndex < cmbRicerca.Items.Count - 1 Then
                cmbRicerca.SelectedIndex += 1
                cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
            End If
        Else
            bAccettaChar = True
            Select Case CampoRicerca.ToUpper
                Case "CODICE", "TELEFONO"
                    bAccettaChar = False
                    bRicerca = False
                Case Else
                    Select Case e.KeyCode
                        Case Keys.Back
                            bRicerca = True
                            ' Backspace is applied by hand here and then suppressed in KeyPress,
                            ' where bAccettaChar is False, so one character is removed, not two.
                            bAccettaChar = False
                            If txtRicerca.Text.Length > 0 Then
                                txtRicerca.Text = txtRicerca.Text.Substring(0, txtRicerca.Text.Length - 1)
                                strRicerca = txtRicerca.Text
                            End If
                        ' A provisional character is built here because KeyDown fires before the
                        ' text box appends it; txtRicerca_KeyPress replaces it with the typed one.
                        ' Letter keys add the first character of the key name, e.g.
                        ' Keys.A gives "A".
                        Case Else
                            bRicerca = True
                            bAccettaChar = True
                            If e.KeyValue = 219 Then
                                strRicerca = txtRicerca.Text & "'"
                            ElseIf (e.KeyCode >= Keys.D0 AndAlso e.KeyCode <= Keys.D9) OrElse (e.KeyCode >= Keys.NumPad0 AndAlso e.KeyCode <= Keys.NumPad9) Then
                                strRicerca = txtRicerca.Text & ChrW(e.KeyValue)
                            Else
                                strRicerca = txtRicerca.Text & CChar(e.KeyCode.ToString)
                            End If
                    End Select
            End Select
        End If

        ' Keeps the caret at the end, where the next character is appended.
        txtRicerca.Focus()
        txtRicerca.SelectionStart = txtRicerca.Text.Length
    End Sub

    Private Sub txtRicerca_KeyPress(sender As Object, e As KeyPressEventArgs)
        ' The typed character replaces the one derived from the key code in KeyDown.
        If bAccettaChar AndAlso bRicerca Then strRicerca = txtRicerca.Text & e.KeyChar
        ' A handled character never reaches the text box. When it is accepted, the text box
        ' appends it after this event, so txtRicerca.Text catches up with strRicerca.
        If Not bAccettaChar Then
            e.Handled = True
        Else
            cmbRicerca.Focus()
        End If

        If bRicerca Then
            Select Case CType(cmbRicercaTipo.SelectedValue, RicercaTipoEnum)
                ' Jumps to the first combo item FindString matches in the sort column. Example:
                ' with sorted items "ALFA", "BETA", "BETON", typing "BET" selects index 1. Typing
                ' "BEX" matches nothing and leaves the row on oldRowSelected if that is still in
                ' range.
                Case RicercaTipoEnum.ContieneVocePiuSimile
                    Dim IDsimile As Integer = cmbRicerca.FindString(strRicerca)
                    If IDsimile = -1 Then
                        If oldRowSelected <> -1 AndAlso oldRowSelected < cmbRicerca.Items.Count Then
                            cmbRicerca.SelectedIndex = oldRowSelected
                        End If
                    Else
                        cmbRicerca.SelectedIndex = IDsimile
                    End If
                Case RicercaTipoEnum.VoceContenuta
                    ' Quotes are doubled for the filter syntax. Example: "D'A" gives
                    ' "CONVERT(RagioneSociale, 'System.String') LIKE '%D''A%'"; [, * and % are
                    ' bracketed so each matches itself. The filter stays until the sort or the
                    ' search type changes.
                    dvRicerca.RowFilter = "CONVERT(" & CampoRicerca.ToString & ", 'System.String') LIKE '%" & FunzioniStringhe.Like_Letterale(strRicerca) & "%'"
            End Select
        End If
    End Sub

    Private Sub cmbSort_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' Ignored during load, and when the selected key is empty. Otherwise the view is sorted
        ' ascending on the chosen column and the search is reset through dvRicerca_ListChanged.
        If Me.Visible Then
            If cmbSort.SelectedValue.ToString.Length <> 0 Then
                dvRicerca.Sort = cmbSort.SelectedValue.ToString
                dvRicerca_ListChanged(Nothing, Nothing)
                txtRicerca.Focus()
            End If
        End If
    End Sub

    Private Sub cmbRicercaTipo_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Me.Visible Then
            dvRicerca.RowFilter = String.Empty
            ' Clearing LastSortingField makes dvRicerca_ListChanged treat the unchanged sort as
            ' new, so it clears the search text and moves the combo back to the first row before
            ' the choice is saved.
            LastSortingField = String.Empty

            dvRicerca_ListChanged(Nothing, Nothing)

            ConfigurazioniSoftware.CurrentOptions.RicercaPreventivoTipo = CType(cmbRicercaTipo.SelectedValue, RicercaTipoEnum)
            ConfigurazioniSoftware.CurrentOptions.Save()

            txtRicerca.Focus()
        End If
    End Sub

    Private Sub cmbRicerca_KeyDown(sender As Object, e As KeyEventArgs)
        ' Puts the combo back on the row last copied to the grid, then lets the text box's key
        ' logic handle the key.
        cmbRicerca.SelectedIndex = oldRowSelected
        txtRicerca_KeyDown(txtRicerca, e)
    End Sub

    Private Sub cmbRicerca_KeyPress(sender As Object, e As KeyPressEventArgs)
        txtRicerca_KeyPress(txtRicerca, e)
    End Sub

    Private Sub cmbRicerca_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' Grid and oldRowSelected follow the combo only outside the VoceContenuta mode. In that
        ' mode btnOK_Click reads the grid's ID instead. Index -1 is ignored.
        If CType(cmbRicercaTipo.SelectedValue, RicercaTipoEnum) <> RicercaTipoEnum.VoceContenuta Then
            Dim newIndex As Integer = cmbRicerca.SelectedIndex
            If newIndex <> -1 Then
                gridRicerca.Row = newIndex
                oldRowSelected = newIndex
            End If
        End If
    End Sub

    Private Sub tlbStandard_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs)
        ' The tags compared here are the ones assigned to the buttons in Preventivi_Load.
        Select Case e.Button.Tag.ToString
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Ricerca Preventivi")
                Else
                    ConfigurazioniSoftware.Help_Avvia("")
                End If

            Case "NUOVO"
                ' A new quote is signalled as a confirmed close with no row.
                RowPreventivo = Nothing
                bSeleziona = True
                Me.Close()
        End Select
    End Sub

    Private Sub gridRicerca_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        ' Only a left double click confirms; other buttons are ignored.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            btnOK_Click(sender, e)
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        ' With no rows in the view there is nothing to return and the form stays open.
        If dvRicerca.Count = 0 Then Exit Sub

        Select Case CType(cmbRicercaTipo.SelectedValue, RicercaTipoEnum)
            Case RicercaTipoEnum.ContieneVocePiuSimile
                ' In this mode the view is unfiltered, so oldRowSelected indexes the same sorted
                ' list as the grid and the combo.
                RowPreventivo = dvRicerca.Item(oldRowSelected).Row
            Case RicercaTipoEnum.VoceContenuta
                ' The filter is replaced, not combined, with the view narrowed to the grid's
                ' current row through the hidden ID column. Example: a grid on quote 42 gives "ID
                ' = 42", leaving one row for Item(0).
                dvRicerca.RowFilter = "ID = " & gridRicerca_colID.Text
                If dvRicerca.Count = 0 Then Exit Sub

                RowPreventivo = dvRicerca.Item(0).Row
        End Select

        bSeleziona = True
        Me.Close()
    End Sub

End Class
