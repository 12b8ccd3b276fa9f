' Searches administrators and lets the user pick one. It loads the records returned by
' GestioneAmministratori.Load into a local DataTable and shows them through one DataView, which is
' shared by the grid and by a hidden combo box. Typing in the text box either jumps to the first
' row that starts with the text or filters the view to rows that contain it. The sort field,
' whether chosen in the grid or in the sort combo, is picked up in the view's ListChanged handler,
' which resets the search and saves the field to CurrentOptions; the search mode is saved the same
' way. ConfigurazioniSoftware and GestioneAmministratori must be set before the form loads. On OK,
' double click or the new command, the form sets bSeleziona and RowRicerca for the caller and then
' closes, which also disposes it.
Imports Configurazioni
Imports FunzioniComuni
''' <summary>
''' Form ricerca amministratori
''' </summary>
''' <remarks></remarks>
Public Class Amministratori
    Inherits Configurazioni.MyForm

    ''' <summary>
    ''' Supplies the descriptions, images, constants and saved options used throughout; Form_Load
    ''' dereferences it at once, so it must be assigned before the form is shown.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property
    ''' <summary>
    ''' Classe globale che contiene tutte le funzione di formattazione e gestione delle stringhe
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
    ''' <summary>
    ''' When False, the toolbar gets only the help and home buttons; the new and Excel buttons are
    ''' left out.
    ''' </summary>
    Property VisualizzaToolBar As Boolean = True

    ''' <summary>
    ''' Codice da evidenziare
    ''' </summary>
    ''' <remarks></remarks>
    Private _CodiceEvidenziato As Integer = 0
    ''' <summary>
    ''' Administrator code to preselect on load; Form_Load scans the sorted view for the first row
    ''' with this Codice and selects it.
    ''' </summary>
    Property CodiceEvidenziato As Integer
        Get
            Return _CodiceEvidenziato
        End Get
        Set(value As Integer)
            _CodiceEvidenziato = value
        End Set
    End Property

    ''' <summary>
    ''' Search text being built from the keystrokes; KeyDown and KeyPress update it, and KeyPress
    ''' matches or filters on it.
    ''' </summary>
    Dim strRicerca As String = [String].Empty

    ''' <summary>
    ''' GestioneAmministratori
    ''' </summary>
    ''' <remarks></remarks>
    Property GestioneAmministratori As Configurazioni.Amministratori

    ''' <summary>
    ''' tabella per contenere i dati di ricerca
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly dtRicerca As New DataTable
    ''' <summary>
    ''' dataview di dtRicerca
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents dvRicerca As Data.DataView
    ''' <summary>
    ''' Campo su cui effettuare la ricerca
    ''' </summary>
    ''' <remarks></remarks>
    Private CampoRicerca As String

    ''' <summary>
    ''' Indica se il carattere digitato deve essere considerato nella ricerca
    ''' </summary>
    ''' <remarks></remarks>
    Dim bAccettaChar As Boolean
    ''' <summary>
    ''' Indica se il carattere digitato deve eseguire una ricerca
    ''' </summary>
    ''' <remarks></remarks>
    Dim bRicerca As Boolean

    ''' <summary>
    ''' Griglia che contiene le risorse
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly gridRicerca As New Configurazioni.MyDataGrid

    ''' <summary>
    ''' One column object per DataTable field; DefinizioneGrid sets them up and also uses them as
    ''' keys for the sort list.
    ''' </summary>
    Private ReadOnly gridRicerca_colCodice As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicerca_colDescrizione As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicerca_colCitta As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicerca_colIndirizzo As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicerca_colCap As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicerca_colTelefono As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicerca_colEmail As New Configurazioni.MyDataGridTextColumn

    ''' <summary>
    ''' Pannello al cui interno ci saranno tutte le opzioni di ricerca
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly panelRicerca As New Configurazioni.MyPanel

    ''' <summary>
    ''' Descrizione campo ricerca
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly lblRicerca As New Configurazioni.MyLabel

    ''' <summary>
    ''' Descrizione tipologia di ricerca
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly lblRicercaTipo As New Configurazioni.MyLabel

    ''' <summary>
    ''' Casella combinata che contiene l'elenco dei campi di ricerca
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly cmbSort As New Configurazioni.MyComboBox

    ''' <summary>
    ''' Finestra che conterrà il testo da ricercare
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly txtRicerca As New Configurazioni.MyTextBox

    ''' <summary>
    ''' Casella combinata che funge da visualizzatore del risultato della ricerca e da scorrimento sul contenuto
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly cmbRicerca As New Configurazioni.MyComboBox

    ''' <summary>
    ''' Casella combinata che contiene l'elenco delle possibili modalità di ricerca All/Like
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly cmbRicercaTipo As New Configurazioni.MyComboBox

    ''' <summary>
    ''' Indice della riga selezionata
    ''' </summary>
    ''' <remarks></remarks>
    Dim oldRowSelected As Integer = 0

    ''' <summary>
    ''' Riferimento alla label contenente il numero di record della ricerca
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly lblRecord As New Configurazioni.MyLabel

    ''' <summary>
    ''' Numero di record della ricerca
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly txtRecord As New Configurazioni.MyLabel

    ''' <summary>
    ''' The button declarations that share one As New clause each get their own instance; only help,
    ''' new, Excel and home are added to the bar in Form_Load.
    ''' </summary>
    Private ReadOnly tlbStandard As New Configurazioni.MyBubbleBar
    Private ReadOnly tlbBtnNuovo, tlbBtnExcel, tlbBtnVideo, tlbBtnStampa, tlbBtnHelp, tlbBtnHome As New Configurazioni.MyBubbleBarButton

    ''' <summary>
    ''' Collection di intestazioni delle colonne presenti sulla griglia
    ''' </summary>
    ''' <remarks>Key = nome della colonna
    '''          Value = Decrizione della colonna
    ''' </remarks>
    Private ReadOnly collIntestazioni As New Dictionary(Of String, String)

    ''' <summary>
    ''' OK and Annulla each get their own instance from the shared As New clause.
    ''' </summary>
    Private ReadOnly btnOK, btnAnnulla As New Configurazioni.MyButton

    ''' <summary>
    ''' Results read by the caller after the form closes: bSeleziona True with a row means a record
    ''' was chosen; True with Nothing means the new command was used.
    ''' </summary>
    Public bSeleziona As Boolean = False
    Public RowRicerca As DataRow

    ''' <summary>
    ''' Sort field and direction last applied; dvRicerca_ListChanged compares against these so that
    ''' filter-only changes don't reset the search.
    ''' </summary>
    Private LastSortingField As String = [String].Empty
    Private LastSortingDirection As String = [String].Empty
    ''' <summary>
    ''' Controls both whether the new toolbar button is added and whether the new shortcut key works
    ''' in Form_KeyDown.
    ''' </summary>
    Public ShowNewButton As Boolean = True
#Region "Eventi della maschera"

    ''' <summary>
    ''' Handlers are attached by hand here rather than with Handles, so none of them runs before the
    ''' form loads.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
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
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click

        ' The form stays hidden while it is built; the sort and search-mode combo handlers check
        ' Me.Visible, so the DataSource and SelectedValue assignments below don't trigger them.
        Me.Visible = False

        'Definizione degli oggetti della maschera in funzione delle caratteristiche "standard"
        'utilizzate per la definzione della struttura del programma
        With Me.ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")

            ' The title is a localized description followed by the version label and the
            ' application version in parentheses.
            Me.Text = .DescrizioniInLingua(1343) _
                & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " _
                & .Constants.Application.Versione & ")"
        End With

        '***TOOLBAR
        tlbBtnHelp.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Help) & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        ' Help is always on the toolbar; the tooltip also shows the shortcut key.
        tlbBtnHelp.Image = ConfigurazioniSoftware.ToolbarImageList.Item("HELP")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnHelp)
        AddHandler tlbBtnHelp.Click, AddressOf Me.tlbBtnHelp_Click
        ' The new handler is attached even when ShowNewButton keeps the button off the bar.
        If VisualizzaToolBar Then
            tlbBtnNuovo.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Nuovo) & " (" & ConfigurazioniSoftware.Constants.Key.Nuovo.ToString & ")"
            tlbBtnNuovo.Image = ConfigurazioniSoftware.ToolbarImageList.Item("NUOVO")
            If ShowNewButton Then tlbStandard.MenuBarTab.Buttons.Add(tlbBtnNuovo)
            AddHandler tlbBtnNuovo.Click, AddressOf Me.tlbBtnNuovo_Click
            tlbBtnExcel.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Excel)
            tlbBtnExcel.Image = ConfigurazioniSoftware.ToolbarImageList.Item("EXCEL")
            tlbStandard.MenuBarTab.Buttons.Add(tlbBtnExcel)
            AddHandler tlbBtnExcel.Click, AddressOf Me.tlbBtnExcel_Click
        End If
        tlbBtnHome.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
        tlbBtnHome.Image = ConfigurazioniSoftware.ToolbarImageList.Item("HOME")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnHome)
        ' Home does the same as Annulla: it closes without a selection.
        AddHandler tlbBtnHome.Click, AddressOf Me.btnAnnulla_Click
        Me.Controls.Add(tlbStandard)

        '***DEFINIZIONE DEL DATASET
        Dim contyabellaColumns As DataColumnCollection = dtRicerca.Columns
        ' These column names must match the DataField values set in DefinizioneGrid and the sort
        ' keys saved in CurrentOptions.
        contyabellaColumns.Add("Codice", GetType(Integer))
        contyabellaColumns.Add("Descrizione", GetType(String))
        contyabellaColumns.Add("Cap", GetType(String))
        contyabellaColumns.Add("Citta", GetType(String))
        contyabellaColumns.Add("Indirizzo", GetType(String))
        contyabellaColumns.Add("Telefono", GetType(String))
        contyabellaColumns.Add("Mail", GetType(String))

        ' One table row per administrator returned by Load(False, False).
        For Each objAmministratore As Configurazioni.AmministratoreClass In Me.GestioneAmministratori.Load(False, False)
            Dim _row As DataRow = dtRicerca.Rows.Add()
            _row("Codice") = objAmministratore.Codice
            _row("Descrizione") = objAmministratore.Descrizione
            _row("Cap") = objAmministratore.CAP
            _row("Citta") = objAmministratore.Citta
            _row("Indirizzo") = objAmministratore.Indirizzo
            _row("Telefono") = objAmministratore.Telefono
            _row("Mail") = objAmministratore.Mail
        Next

        ' Empty filter and sort, current rows only; the saved sort is applied later, once the grid
        ' is bound.
        dvRicerca = New DataView(dtRicerca, [String].Empty, [String].Empty, DataViewRowState.CurrentRows)

        '***PANNELLO CONTENENTE LE OPZIONI DI RICERCA ED ORDINAMENTO
        panelRicerca.PosizioneRiga = 1
        Me.Controls.Add(panelRicerca)

        '***LABEL PER LA DESCRIZIONE DELL'ORDINE
        With lblRicerca
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 1395
            .AutoSize = False
            ' Widths are fractions of the screen width, for example 15% of 1920 pixels gives 288
            ' pixels.
            .Width = My.Computer.Screen.Bounds.Width * 0.15
        End With
        panelRicerca.Controls.Add(lblRicerca)
        '***COMBOX PER IMPOSTARE I CITERI DI ORDINAMENTO
        With cmbSort
            .PosizioneRiga = lblRicerca.PosizioneRiga
            .PosizioneColonna = lblRicerca.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .AutoSize = False
            .Width = My.Computer.Screen.Bounds.Width * 0.13
        End With
        panelRicerca.Controls.Add(cmbSort)

        '***TEXTBOX PER LA DEFINIZIONE DELLA STRINGA DI RICERCA
        With txtRicerca
            .PosizioneRiga = lblRicerca.PosizioneRiga
            .PosizioneColonna = cmbSort.PosizioneColonna + 1
            .Width = My.Computer.Screen.Bounds.Width * 0.2
        End With
        panelRicerca.Controls.Add(txtRicerca)

        '***LABEL PER LA DESCRIZIONE DEL TIPO DI RICERCA (PREFISSO/SUFFISO/CONTIENE)
        With lblRicercaTipo
            .IndiceDescrizione = 1336
            .PosizioneRiga = lblRicerca.PosizioneRiga
            .PosizioneColonna = txtRicerca.PosizioneColonna + 1
        End With
        panelRicerca.Controls.Add(lblRicercaTipo)
        '***COMBOBOX PER DEFINIRE LA MODALITA' ALL/LIKE
        With cmbRicercaTipo
            .PosizioneRiga = lblRicercaTipo.PosizioneRiga
            .PosizioneColonna = lblRicercaTipo.PosizioneColonna + 1
            .Width = My.Computer.Screen.Bounds.Width * 0.07
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        panelRicerca.Controls.Add(cmbRicercaTipo)
        '***CARICA L'ELENCO DELLE VOCI PRESENTI NELLA COMBOBOX DELLA MODALITA' DI RICERCA
        Dim lstRicerca As New List(Of Configurazioni.GenericListClass)
        ' The two search modes are given IDs 1 and 0; the selected ID is read back as
        ' RicercaTipoEnum by the search handlers.
        Dim objRicerca As New GenericListClass
        objRicerca.ID = 1
        objRicerca.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1338)
        lstRicerca.Add(objRicerca)
        objRicerca = New GenericListClass
        objRicerca.ID = 0
        objRicerca.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1337)
        lstRicerca.Add(objRicerca)
        With cmbRicercaTipo
            .DisplayMember = "Descrizione"
            .ValueMember = "ID"
            .DataSource = lstRicerca
            ' Restores the last saved search mode; the change handler ignores this assignment
            ' because the form is still hidden.
            .SelectedValue = CInt(ConfigurazioniSoftware.CurrentOptions.RicercaAmministratoreTipo)
        End With

        ' The combo stays hidden and is bound to the same view as the grid, so its item indexes
        ' match the grid rows; it supplies FindString for prefix jumps and holds the current
        ' position.
        With cmbRicerca
            .Visible = False
            .DataSource = dvRicerca
        End With
        Me.Controls.Add(cmbRicerca)


        ' DefinizioneGrid must run before the sort combo is filled, because it populates
        ' collIntestazioni.
        Me.DefinizioneGrid()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With Me.btnAnnulla
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            ' Annulla sits below the grid, 5 scaled units away, right-aligned with the grid's
            ' right edge.
            .Top = gridRicerca.Top + gridRicerca.Height + 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = gridRicerca.Left + gridRicerca.Width - .Width
        End With
        Me.Controls.Add(btnAnnulla)
        With Me.btnOK
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.StandardDescriptions.OK)
            .Top = btnAnnulla.Top
            ' OK sits to the left of Annulla, with a gap of 30 scaled units.
            .Left = btnAnnulla.Left - .Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        Me.Controls.Add(btnOK)

        '***LABEL CONTENENTE IL NUMERO DI RECORD ESTRATTO DALLA RICERCA
        With lblRecord
            ' Vertically centers the label on the button row.
            .Top = btnAnnulla.Top + (btnAnnulla.Height - .Height) / 2
            .Left = gridRicerca.Left
            .AutoSize = True
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(748)
        End With
        Me.Controls.Add(lblRecord)

        '***LABEL CONTENENTE IL NUMERO DI RECORD DELL'ESTRAZIONE
        With txtRecord
            .Top = lblRecord.Top
            .Left = lblRecord.Left + lblRecord.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .AutoSize = True
            ' The record count is taken from the view as it is when the form loads.
            .Text = dvRicerca.Count.ToString
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
        End With
        Me.Controls.Add(txtRecord)

        '***
        Me.Width = gridRicerca.Width + 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 35 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' Keeps the toolbar tooltip against the form's right edge and as tall as the toolbar.
        Me.tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        Me.tlbStandard.ToolTip.Height = Me.tlbStandard.Height

        Me.CenterToScreen()
        ' Centers the options panel once the final form width is known; for a 1000-pixel form and
        ' a 600-pixel panel, Left becomes 200.
        panelRicerca.Left = (Me.Width - panelRicerca.Width) / 2

        ' Once bound, the grid's DataSource is no longer Nothing, so dvRicerca_ListChanged starts
        ' acting on sort changes from here on.
        gridRicerca.SetDataBinding(dvRicerca, [String].Empty, True)
        ' Applies the saved sort field; the resulting ListChanged sets CampoRicerca and the
        ' display member of the hidden combo.
        dvRicerca.Sort = ConfigurazioniSoftware.CurrentOptions.RicercaAmministratoreSort

        '***RIEMPIMENTO CASELLA COMBINATA DI ORDINAMENTO
        Dim _listaCampiSort As New List(Of GenericListClass)
        ' One entry per grid column, with the field name as Key and the localized heading as the
        ' text shown.
        For Each strKey As String In collIntestazioni.Keys
            Dim _genericList = New GenericListClass
            _genericList.Key = strKey
            _genericList.Descrizione = collIntestazioni.Item(strKey)
            _listaCampiSort.Add(_genericList)
        Next
        With cmbSort
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            .DataSource = _listaCampiSort
            ' Selects the entry whose Key equals the current sort, which is a plain field name
            ' because only the field is saved.
            .SelectedValue = dvRicerca.Sort
        End With

        '***ESEGUE AZIONE PER GLI EVENTI INTERCETTATI SUL DATAVIEW
        Call dvRicerca_ListChanged(Nothing, Nothing)

        ' Finds the position of CodiceEvidenziato in the sorted view; selecting it in the hidden
        ' combo also moves the grid, through the combo's SelectedIndexChanged handler.
        Dim i As Integer = 0
        For Each _dr As DataRowView In dvRicerca
            If CInt(_dr("Codice")) = Me.CodiceEvidenziato Then
                cmbRicerca.SelectedIndex = i
                Exit For
            End If
            i += 1
        Next

        Me.Visible = True
        txtRicerca.Focus()
    End Sub

    ''' <summary>
    ''' Help is always available from the keyboard; the new shortcut works only when ShowNewButton
    ''' is True, whatever the value of VisualizzaToolBar.
    ''' </summary>
    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            Call FunzioniToolbar("HELP")
        ElseIf ShowNewButton AndAlso e.KeyCode = ConfigurazioniSoftware.Constants.Key.Nuovo Then
            Call FunzioniToolbar("NUOVO")
        End If
    End Sub

    ''' <summary>
    ''' Closing disposes the form, so the caller must read RowRicerca and bSeleziona from the
    ''' instance, not reopen it.
    ''' </summary>
    Private Sub Form_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Unbinds both controls before the shared view is disposed, and clears the heading list.
    ''' </summary>
    Private Sub Form_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        gridRicerca.DataSource = Nothing
        cmbRicerca.DataSource = Nothing
        dvRicerca.Dispose()
        collIntestazioni.Clear()
    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Definizione delle caratteristiche della griglia
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DefinizioneGrid()
        ' Each column records its heading in collIntestazioni under its DataField; Dictionary.Add
        ' throws on a repeated key, so this method can run only once per form.
        With gridRicerca_colCodice
            .IndiceDescrizione = 29
            .DataField = "Codice"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.MG_RIGHT
            .Width = My.Computer.Screen.Bounds.Width * 0.05
            Me.collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With
        With gridRicerca_colDescrizione
            .IndiceDescrizione = 1344
            .DataField = "Descrizione"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.MG_LEFT
            .Width = My.Computer.Screen.Bounds.Width * 0.25
            Me.collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With
        With gridRicerca_colCitta
            .IndiceDescrizione = 34
            .DataField = "Citta"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.MG_LEFT
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            Me.collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With
        With gridRicerca_colCap
            .IndiceDescrizione = 33
            .DataField = "Cap"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.MG_LEFT
            .Width = My.Computer.Screen.Bounds.Width * 0.05
            Me.collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With
        With gridRicerca_colIndirizzo
            .IndiceDescrizione = 32
            .DataField = "Indirizzo"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.MG_LEFT
            .Width = My.Computer.Screen.Bounds.Width * 0.15
            Me.collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With
        With gridRicerca_colTelefono
            .IndiceDescrizione = 36
            .DataField = "Telefono"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.MG_LEFT
            .Width = My.Computer.Screen.Bounds.Width * 0.15
            Me.collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With
        With gridRicerca_colEmail
            .IndiceDescrizione = 39
            .DataField = "Mail"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.MG_LEFT
            .Width = My.Computer.Screen.Bounds.Width * 0.15
            Me.collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        ' The grid goes on the row below the options panel; every column except Descrizione is
        ' then marked Locked in the first split.
        With gridRicerca
            .PosizioneRiga = panelRicerca.PosizioneRiga + 1
            .Left = 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            .MaxRow = 35
            .AllowAddNew = False
            .EditActive = False
            .AllowSort = True
            .MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
            .FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Flat

            .Columns.Add(Me.gridRicerca_colCodice)
            .Columns.Add(Me.gridRicerca_colDescrizione)
            .Columns.Add(Me.gridRicerca_colCap)
            .Columns.Add(Me.gridRicerca_colCitta)
            .Columns.Add(Me.gridRicerca_colIndirizzo)
            .Columns.Add(Me.gridRicerca_colTelefono)
            .Columns.Add(Me.gridRicerca_colEmail)

            With .Splits(0)
                .DisplayColumns(Me.gridRicerca_colCodice).Locked = True
                .DisplayColumns(Me.gridRicerca_colCap).Locked = True
                .DisplayColumns(Me.gridRicerca_colCitta).Locked = True
                .DisplayColumns(Me.gridRicerca_colIndirizzo).Locked = True
                .DisplayColumns(Me.gridRicerca_colTelefono).Locked = True
                .DisplayColumns(Me.gridRicerca_colEmail).Locked = True
            End With
        End With

        Me.Controls.Add(gridRicerca)
    End Sub

    ''' <summary>
    ''' Focus on the grid is sent back to the text box, so typing always goes to the search
    ''' handlers; the text box's own GotFocus is wired here too.
    ''' </summary>
    Private Sub gridRicerca_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        txtRicerca.Focus()
    End Sub

    ''' <summary>
    ''' After a click the hidden combo follows the grid row, so keyboard navigation and OK continue
    ''' from the clicked row; nothing happens while the combo has no selection.
    ''' </summary>
    Private Sub gridRicerca_Click(sender As Object, e As EventArgs)
        If cmbRicerca.SelectedIndex > -1 Then
            If gridRicerca.Row <> cmbRicerca.SelectedIndex Then
                cmbRicerca.SelectedIndex = gridRicerca.Row
            End If
        End If
    End Sub

    ''' <summary>
    ''' Eventi della griglia delle risorse
    ''' Definizione del campo di ricerca
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dvRicerca_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles dvRicerca.ListChanged
        ' Runs for every list change of the view, including RowFilter changes, but does work only
        ' after the grid is bound and only when the sort field or direction actually changed.
        If Not (gridRicerca.DataSource Is Nothing) Then

            Dim strEsitoSort As String = [String].Empty
            Dim strEsitoDirection As String = [String].Empty

            ' Splits the sort into field and direction; for example, "Descrizione DESC" gives
            ' field "Descrizione" and direction "DESC", while a sort of five characters or fewer
            ' is taken whole.
            If dvRicerca.Sort.Length > 5 Then
                If FunzioniStringhe.Stringa_Destra(dvRicerca.Sort, 5).ToUpper = " DESC" Then
                    strEsitoSort = dvRicerca.Sort.ToString.Substring(0, dvRicerca.Sort.ToString.Length - 5)
                    strEsitoDirection = "DESC"
                Else
                    strEsitoSort = dvRicerca.Sort.ToString
                End If
            Else
                strEsitoSort = dvRicerca.Sort.ToString
            End If

            ' Removes surrounding brackets, for example "[Citta]" becomes "Citta", so the field
            ' matches the column names.
            If strEsitoSort.Substring(0, 1) = "[" Then
                strEsitoSort = strEsitoSort.Substring(1, strEsitoSort.Length - 2)
            End If

            ' LastSortingField and LastSortingDirection are updated before RowFilter is cleared;
            ' clearing the filter raises ListChanged again, and that nested call then finds
            ' nothing changed and does nothing.
            If LastSortingField <> strEsitoSort OrElse LastSortingDirection <> strEsitoDirection Then
                LastSortingField = strEsitoSort
                LastSortingDirection = strEsitoDirection

                ' Only the field name is saved, so a descending order is not restored next time.
                ConfigurazioniSoftware.CurrentOptions.RicercaAmministratoreSort = strEsitoSort
                ConfigurazioniSoftware.CurrentOptions.Save()

                dvRicerca.RowFilter = [String].Empty

                ' The new sort field also becomes the search field, and the typed text is cleared
                ' because it referred to the old one.
                CampoRicerca = strEsitoSort

                txtRicerca.Text = [String].Empty
                strRicerca = [String].Empty
                With cmbRicerca
                    ' FindString in the hidden combo matches on the DisplayMember column, so
                    ' prefix search follows the sort field.
                    .DisplayMember = strEsitoSort
                    If .Items.Count > 0 Then .SelectedIndex = 0
                End With

                'Azione completamente non standard dovuta alla non perfetta chiarezza di programmazione del controllo (Visual Basic)
                gridRicerca.AllowColSelect = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' KeyDown decides, through bAccettaChar and bRicerca, whether the following KeyPress keeps the
    ''' character and whether it runs a search.
    ''' </summary>
    Private Sub txtRicerca_KeyDown(sender As Object, e As KeyEventArgs)
        ' Escape cancels and Enter confirms, just like the buttons; the arrow keys move one row
        ' through the hidden combo, within its bounds.
        If e.KeyCode = Keys.Escape Then
            bAccettaChar = False
            Call btnAnnulla_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Enter Then
            bAccettaChar = False
            Call btnOK_Click(btnOK, e)
        ElseIf e.KeyCode = Keys.Up Then
            bAccettaChar = False
            If cmbRicerca.SelectedIndex > 0 Then
                cmbRicerca.SelectedIndex -= 1
                Call cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
            End If
        ElseIf e.KeyCode = Keys.Down Then
            bAccettaChar = False
            If cmbRicerca.SelectedIndex < cmbRicerca.Items.Count - 1 Then
                cmbRicerca.SelectedIndex += 1
                Call cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
            End If
        Else
            bAccettaChar = True
            ' When the search field is CODICE or TELEFONO, typed characters are discarded and no
            ' search runs.
            Select Case CampoRicerca.ToUpper
                Case "CODICE", "TELEFONO"
                    bAccettaChar = False
                    bRicerca = False
                Case Else
                    Select Case e.KeyCode
                        ' Backspace is done by hand: the last character is removed and KeyPress is
                        ' told to drop the key but still search; for example, "Ros" becomes "Ro",
                        ' which is then searched.
                        Case Keys.Back
                            bRicerca = True
                            bAccettaChar = False
                            If txtRicerca.Text.Length > 0 Then
                                txtRicerca.Text = txtRicerca.Text.Substring(0, txtRicerca.Text.Length - 1)
                                strRicerca = txtRicerca.Text
                            End If
                        Case Else
                            bRicerca = True
                            bAccettaChar = True
                            ' For this key value a single quote is appended instead of the key
                            ' name.
                            If e.KeyValue = 219 Then
                                strRicerca = txtRicerca.Text & "'"
                            ElseIf (e.KeyCode >= Keys.D0 AndAlso e.KeyCode <= Keys.D9) OrElse (e.KeyCode >= Keys.NumPad0 AndAlso e.KeyCode <= Keys.NumPad9) Then
                                ' Keypad digits are mapped onto the top-row digit codes, for
                                ' example Keys.NumPad5 (101) minus NumPad0 (96) plus D0 (48) gives
                                ' 53, which is "5".
                                If e.KeyCode >= Keys.NumPad0 Then
                                    strRicerca = txtRicerca.Text & ChrW(e.KeyValue - Keys.NumPad0 + Keys.D0)
                                Else
                                    strRicerca = txtRicerca.Text & ChrW(e.KeyValue)
                                End If
                            Else
                                ' For letter keys the first character of the key name, such as "A"
                                ' for Keys.A, is appended; for accepted keys KeyPress then
                                ' replaces strRicerca with the typed character.
                                strRicerca = txtRicerca.Text & CChar(e.KeyCode.ToString)
                            End If

                    End Select
            End Select
        End If

        ' Keeps focus in the text box and the caret at the end, so the next key extends the text.
        txtRicerca.Focus()
        txtRicerca.SelectionStart = txtRicerca.Text.Length
    End Sub

    Private Sub txtRicerca_KeyPress(sender As Object, e As KeyPressEventArgs)
        ' Keys that KeyDown rejected are marked handled, so they never reach the text box.
        If Not bAccettaChar Then
            e.Handled = True
        Else
            ' An accepted character is not discarded, so the text box still receives it.
            ' The search text ends with the character actually typed.
            strRicerca = txtRicerca.Text & e.KeyChar
            cmbRicerca.Focus()
        End If
        ' bRicerca keeps the value set by the last KeyDown.
        If bRicerca Then
            Dim TipoRicerca As RicercaTipoEnum = CType(cmbRicercaTipo.SelectedValue, RicercaTipoEnum)
            Select Case TipoRicerca
                Case RicercaTipoEnum.RT_INIZIO
                    ' FindString returns the first item whose text starts with the search text,
                    ' ignoring case, or -1; with rows Bianchi, Rossi, Russo, "Ru" gives index 2.
                    Dim intCodiceRicerca As Integer = cmbRicerca.FindString(strRicerca)
                    If Not (intCodiceRicerca = -1) Then
                        cmbRicerca.SelectedIndex = intCodiceRicerca
                    ElseIf oldRowSelected <> -1 AndAlso oldRowSelected < cmbRicerca.Items.Count Then
                        cmbRicerca.SelectedIndex = oldRowSelected
                    End If
                ' Contains mode narrows the view itself rather than moving a selection; with field
                ' Descrizione and text ros the filter becomes Descrizione LIKE '%ros%'.
                Case RicercaTipoEnum.RT_TUTTO
                    ' Single quotes are doubled to escape them in the filter expression. For
                    ' example, L'Aquila becomes 'L''Aquila'. [, * and % are bracketed so each
                    ' matches itself.
                    dvRicerca.RowFilter = CampoRicerca.ToString & " LIKE '%" & FunzioniStringhe.Like_Letterale(strRicerca) & "%'"
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Ignored while the form is hidden, so the assignments made during load don't re-sort; an
    ''' empty key leaves the sort as it is.
    ''' </summary>
    Private Sub cmbSort_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.Visible Then
            If Not cmbSort.SelectedValue.ToString.Length = 0 Then
                dvRicerca.Sort = cmbSort.SelectedValue.ToString

                dvRicerca_ListChanged(Nothing, Nothing)
                txtRicerca.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clearing LastSortingField forces ListChanged to run its reset branch even though the sort is
    ''' unchanged, so filter, text and selection start over for the new mode.
    ''' </summary>
    Private Sub cmbRicercaTipo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.Visible Then
            dvRicerca.RowFilter = [String].Empty
            LastSortingField = [String].Empty
            dvRicerca_ListChanged(Nothing, Nothing)

            ConfigurazioniSoftware.CurrentOptions.RicercaAmministratoreTipo = CType(cmbRicercaTipo.SelectedValue, Configurazioni.RicercaTipoEnum)
            ConfigurazioniSoftware.CurrentOptions.Save()

            txtRicerca.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Keys arriving at the hidden combo first restore its last synced row, then go through the
    ''' text box handler, so they behave just as if typed in the text box.
    ''' </summary>
    Private Sub cmbRicerca_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        cmbRicerca.SelectedIndex = oldRowSelected
        Call txtRicerca_KeyDown(txtRicerca, e)
    End Sub

    Private Sub cmbRicerca_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Call txtRicerca_KeyPress(txtRicerca, e)
    End Sub

    ''' <summary>
    ''' Only in prefix mode does the combo's position drive the grid row and oldRowSelected; in
    ''' contains mode OK reads the code from the grid instead.
    ''' </summary>
    Private Sub cmbRicerca_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If (CType(cmbRicercaTipo.SelectedValue, RicercaTipoEnum)) <> RicercaTipoEnum.RT_TUTTO Then
            Dim rowCorrente As Integer = cmbRicerca.SelectedIndex
            If Not (rowCorrente = -1) Then
                gridRicerca.Row = rowCorrente
                oldRowSelected = rowCorrente
            End If
        End If
    End Sub

#End Region

#Region "TOOLBAR"

    Private Sub tlbBtnHelp_Click(ByVal sender As Object, ByVal e As EventArgs)
        Call FunzioniToolbar("HELP")
    End Sub

    Private Sub tlbBtnNuovo_Click(ByVal sender As Object, ByVal e As EventArgs)
        Call FunzioniToolbar("NUOVO")
    End Sub

    Private Sub tlbBtnVideo_Click(ByVal sender As Object, ByVal e As EventArgs)
        Call FunzioniToolbar("VIDEO")
    End Sub

    Private Sub tlbBtnStampa_Click(ByVal sender As Object, ByVal e As EventArgs)
        Call FunzioniToolbar("STAMPA")
    End Sub

    Private Sub tlbBtnExcel_Click(ByVal sender As Object, ByVal e As EventArgs)
        Call FunzioniToolbar("EXCEL")
    End Sub

    ''' <summary>
    ''' Handles the toolbar and shortcut commands by code string; any other code does nothing.
    ''' </summary>
    Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)
        Select Case CodiceFunzione
            Case "HELP"
                ' The help topic is chosen by the user's language: the Italian title for ITALIANO,
                ' the English one for any other language.
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    Me.ConfigurazioniSoftware.Help_Avvia("Ricerca Amministratori")
                Else
                    Me.ConfigurazioniSoftware.Help_Avvia("Contact Search")
                End If
            Case "NUOVO"
                ' The new command closes with bSeleziona True and no row, so the caller can tell
                ' it apart from a real selection.
                RowRicerca = Nothing
                bSeleziona = True

                Me.Close()
            Case "EXCEL"
                Dim fExportGrid As New Excel.ExportGrid
                ' The search form is hidden while the modal export dialog works on this grid, then
                ' shown again.
                Me.Visible = False
                fExportGrid.ConfigurazioniSoftware = ConfigurazioniSoftware
                fExportGrid.GridToExport = Me.gridRicerca
                fExportGrid.ShowDialog()
                Me.Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' Only a left double click confirms; other buttons are ignored.
    ''' </summary>
    Private Sub gridRicerca_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            Call btnOK_Click(sender, e)
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        ' With an empty view OK does nothing and the form stays open.
        If dvRicerca.Count = 0 Then
            Exit Sub
        End If
        Dim TipoRicerca As RicercaTipoEnum = CType(cmbRicercaTipo.SelectedValue, RicercaTipoEnum)
        Select Case TipoRicerca
            Case RicercaTipoEnum.RT_INIZIO
                ' In prefix mode the chosen row is the one at oldRowSelected in the sorted view,
                ' the one last synced from the combo or a grid click.
                RowRicerca = dvRicerca.Item(oldRowSelected).Row
            Case RicercaTipoEnum.RT_TUTTO
                ' In contains mode the view is filtered down to the grid's current Codice, for
                ' example "Codice = 42", and the first remaining row is returned.
                dvRicerca.RowFilter = "Codice = " & gridRicerca_colCodice.Text
                If dvRicerca.Count = 0 Then
                    Exit Sub
                End If
                RowRicerca = dvRicerca.Item(0).Row
        End Select

        ' Marks a completed selection for the caller before closing.
        bSeleziona = True
        Me.Close()
    End Sub

#End Region

End Class
