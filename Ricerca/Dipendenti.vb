' Employee picker dialog: it shows the rows of a DataTable supplied by the caller in a read-only
' grid through one DataView, lets the user narrow or jump through them by typing, and hands back
' the chosen DataRow. The caller sets ConfigurazioniSoftware, dtDipendenti and VisualizzaToolBar
' before the form loads, and reads bSeleziona and RowDipendente after it closes. The grid and a
' hidden combo box are bound to the same DataView, so a combo index is a grid row; code search
' goes through the combo's FindString, while immediate search rewrites the view's RowFilter. Every
' change of sort passes through dvRicerca_ListChanged, which saves the sort column and resets the
' typed text and the filter. Keystrokes are split between KeyDown, which sets two flags saying
' whether to accept the character and whether to search, and KeyPress, which acts on those flags.
Option Strict On
Option Explicit On 

Public Class Dipendenti

#Region "Dichiarazione"
    ''' <summary>
    ''' Source of localized texts, toolbar images, key bindings and saved options. Load dereferences
    ''' it throughout, so it must be assigned before the form is shown.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe

    Private _VisualizzaToolBar As Boolean = True
    ''' <summary>
    ''' Starts as an empty table; the dtDipendenti setter replaces it, and Load builds the view from
    ''' whatever table is set at that moment.
    ''' </summary>
    Private _dtDipendenti As New DataTable

    ''' <summary>
    ''' Search text including the character being typed. txtRicerca_KeyDown and txtRicerca_KeyPress
    ''' build it, and the search in KeyPress reads it.
    ''' </summary>
    Private strRicerca As String = String.Empty
    ''' <summary>
    ''' The one view shared by the grid and the hidden combo. It is declared WithEvents so its
    ''' ListChanged event drives the reset that follows a change of sort.
    ''' </summary>
    Private WithEvents dvRicerca As DataView
    ''' <summary>
    ''' Column the search acts on. It is assigned only in dvRicerca_ListChanged, where it takes the
    ''' current sort column, and it is Nothing until that handler first runs.
    ''' </summary>
    Private CampoRicerca As String

    ''' <summary>
    ''' Both flags are set by txtRicerca_KeyDown and read by txtRicerca_KeyPress for the same key.
    ''' When bAccettaChar is False, KeyPress swallows the character; when bRicerca is True, KeyPress
    ''' runs the search.
    ''' </summary>
    Private bAccettaChar As Boolean
    Private bRicerca As Boolean

    'griglia lista utenti
    Private ReadOnly gridRicerca As New Configurazioni.MyDataGrid
    Private ReadOnly gridRicerca_colCodice As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridRicerca_colCognome As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicerca_colNome As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicerca_colTelefono As New Configurazioni.MyDataGridTextColumn

    'ricerca utenti
    Private ReadOnly panelRicerca As New Configurazioni.MyPanel
    Private ReadOnly lblRicerca As New Configurazioni.MyLabel
    Private ReadOnly lblRicercaTipo As New Configurazioni.MyLabel
    Private ReadOnly cmbSort As New Configurazioni.MyComboBox
    Private ReadOnly txtRicerca As New Configurazioni.MyTextBox
    ''' <summary>
    ''' Never shown. It is bound to dvRicerca so that its SelectedIndex equals a grid row, and with
    ''' DisplayMember set to the sort column its FindString does the prefix search.
    ''' </summary>
    Private ReadOnly cmbRicerca As New Configurazioni.MyComboBox
    Private ReadOnly cmbRicercaTipo As New Configurazioni.MyComboBox
    ''' <summary>
    ''' Last combo index copied into the grid in code-search mode. OK returns the view row at this
    ''' index, and it is put back when a prefix search finds nothing.
    ''' </summary>
    Private oldRowSelected As Integer = 0

    'record
    Private ReadOnly lblRecord As New Configurazioni.MyLabel
    Private ReadOnly txtRecord As New Configurazioni.MyLabel

    'toolbars
    Private ReadOnly tlbStandard As New Configurazioni.MyBubbleBar
    Private ReadOnly tlbBtnNuovo As New Configurazioni.MyBubbleBarButton
    Private ReadOnly tlbBtnExcel As New Configurazioni.MyBubbleBarButton
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyBubbleBarButton
    Private ReadOnly tlbBtnHome As New Configurazioni.MyBubbleBarButton

    'Bindingsource e Intestazioni
    Private ReadOnly collIntestazioni As New Dictionary(Of String, String)

    'bottoni
    Private ReadOnly btnOK As New Configurazioni.MyButton
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton

    'valori ritornati
    Public bSeleziona As Boolean = False
    Public RowDipendente As DataRow

    ''' <summary>
    ''' Sort field and direction last applied. dvRicerca_ListChanged compares against them so that
    ''' it resets the search only on a real change.
    ''' </summary>
    Private LastSortingField As String = String.Empty
    Private LastSortingDirection As String = String.Empty

#End Region

#Region "Funzioni Form"
    Private Sub Dipendenti_Load(sender As Object, e As EventArgs) Handles Me.Load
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

        ' The form stays hidden while it is built. The cmbSort and cmbRicercaTipo handlers check
        ' Me.Visible, so filling their DataSource here does not trigger a re-sort or save options.
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Me.Text = .DescrizioniInLingua(888) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        With tlbBtnHelp
            .TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Help) & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
            .Image = ConfigurazioniSoftware.ToolbarImageList.Item("HELP")
            tlbStandard.MenuBarTab.Buttons.Add(tlbBtnHelp)
            AddHandler .Click, AddressOf tlbBtnHelp_Click
        End With

        ' The NUOVO and EXCEL buttons are added only when VisualizzaToolBar was set to True before
        ' Load; HELP and HOME are always added.
        If VisualizzaToolBar Then
            With tlbBtnNuovo
                .TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Nuovo) & " (" & ConfigurazioniSoftware.Constants.Key.Nuovo.ToString & ")"
                .Image = ConfigurazioniSoftware.ToolbarImageList.Item("NUOVO")
                tlbStandard.MenuBarTab.Buttons.Add(tlbBtnNuovo)
                AddHandler .Click, AddressOf tlbBtnNuovo_Click
            End With

            With tlbBtnExcel
                .TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Excel)
                .Image = ConfigurazioniSoftware.ToolbarImageList.Item("EXCEL")
                tlbStandard.MenuBarTab.Buttons.Add(tlbBtnExcel)
                AddHandler .Click, AddressOf tlbBtnExcel_Click
            End With
        End If

        With tlbBtnHome
            .TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            .Image = ConfigurazioniSoftware.ToolbarImageList.Item("HOME")
            tlbStandard.MenuBarTab.Buttons.Add(tlbBtnHome)
            ' HOME shares the cancel handler, so it closes the form and leaves bSeleziona False.
            AddHandler .Click, AddressOf btnAnnulla_Click
        End With

        Me.Controls.Add(tlbStandard)

        ' No filter and no sort yet, with CurrentRows so deleted rows stay hidden. Sort is applied
        ' only after the grid is bound.
        dvRicerca = New DataView(dtDipendenti, String.Empty, String.Empty, DataViewRowState.CurrentRows)

        panelRicerca.PosizioneRiga = 1
        Me.Controls.Add(panelRicerca)

        With lblRicerca
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 1395
            .AutoSize = False
            ' Widths are fractions of the screen width; on a 1920-pixel screen this label gets 288
            ' pixels.
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.15)
        End With
        panelRicerca.Controls.Add(lblRicerca)

        With cmbSort
            .PosizioneRiga = lblRicerca.PosizioneRiga
            .PosizioneColonna = lblRicerca.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .AutoSize = False
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.13)
        End With
        panelRicerca.Controls.Add(cmbSort)

        With txtRicerca
            .PosizioneRiga = lblRicerca.PosizioneRiga
            .PosizioneColonna = cmbSort.PosizioneColonna + 1
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.2)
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
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.07)
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        panelRicerca.Controls.Add(cmbRicercaTipo)

        ' The two search modes come from an ID/description list, so SelectedValue can be cast
        ' straight back to RicercaTipoEnum.
        Dim coll As New List(Of Configurazioni.GenericListClass)
        Dim objGeneric As Configurazioni.GenericListClass

        objGeneric = New Configurazioni.GenericListClass
        objGeneric.ID = CInt(Configurazioni.RicercaTipoEnum.Immediata)
        objGeneric.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1338)
        coll.Add(objGeneric)

        objGeneric = New Configurazioni.GenericListClass
        objGeneric.ID = CInt(Configurazioni.RicercaTipoEnum.PerCodice)
        objGeneric.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1337)
        coll.Add(objGeneric)

        With cmbRicercaTipo
            .DisplayMember = "Descrizione"
            .ValueMember = "ID"
            .DataSource = coll
            ' Code (prefix) search is the default mode each time the form opens.
            .SelectedValue = CInt(Configurazioni.RicercaTipoEnum.PerCodice)
        End With

        With cmbRicerca
            .Visible = False

            .DataSource = dvRicerca
        End With
        Me.Controls.Add(cmbRicerca)

        ' Must run before the loop that fills cmbSort further down, because it is the only place
        ' collIntestazioni is filled.
        DefinizioneGrid()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        ' The bottom row is positioned after ConfigurazioneStandardOggetti and relative to the
        ' grid's Top and Height: Annulla aligns with the grid's right edge, and OK sits 30 scaled
        ' units to its left.
        With btnAnnulla
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            .Top = CInt(gridRicerca.Top + gridRicerca.Height + (5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo))
            .Left = gridRicerca.Left + gridRicerca.Width - .Width
        End With
        Me.Controls.Add(btnAnnulla)

        With btnOK
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.OK)
            .Top = btnAnnulla.Top
            .Left = CInt(btnAnnulla.Left - .Width - (30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        End With
        Me.Controls.Add(btnOK)

        With lblRecord
            ' Centres the label vertically on the button. For example, a 30-pixel button and a
            ' 20-pixel label put the label 5 pixels below the button's top.
            .Top = CInt(btnAnnulla.Top + ((btnAnnulla.Height - .Height) / 2))
            .Left = gridRicerca.Left
            .AutoSize = True
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(889)
        End With
        Me.Controls.Add(lblRecord)

        With txtRecord
            .Top = lblRecord.Top
            .Left = CInt(lblRecord.Left + lblRecord.Width + (5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
            .AutoSize = True
            ' Shows the number of rows the view holds at load time.
            .Text = dvRicerca.Count.ToString
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
        End With
        Me.Controls.Add(txtRecord)

        ' Form size follows the grid width and the button row, plus scaled margins.
        Me.Width = CInt(gridRicerca.Width + (30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        Me.Height = CInt(btnAnnulla.Top + btnAnnulla.Height + (35 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo))

        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()

        ' The panel is centred only after the form has its final width.
        panelRicerca.Left = CInt((Me.Width - panelRicerca.Width) / 2)

        gridRicerca.SetDataBinding(dvRicerca, String.Empty, True)
        ' Sorting after binding means the ListChanged raised by this assignment passes the
        ' bound-grid check, so the first sort is saved and the search state is set up.
        dvRicerca.Sort = "Cognome"

        Dim intestazioni_collist As New List(Of Configurazioni.GenericListClass)
        Dim intestazioni_GenericClass As Configurazioni.GenericListClass

        For Each strKey As String In collIntestazioni.Keys
            intestazioni_GenericClass = New Configurazioni.GenericListClass
            intestazioni_GenericClass.Key = strKey
            intestazioni_GenericClass.Descrizione = collIntestazioni.Item(strKey)
            intestazioni_collist.Add(intestazioni_GenericClass)
        Next

        With cmbSort
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            .DataSource = intestazioni_collist
            ' Preselects the entry whose key is the current sort, "Cognome", which DefinizioneGrid
            ' registered.
            .SelectedValue = dvRicerca.Sort
        End With

        ' Makes sure CampoRicerca and the combo's DisplayMember are set before the first
        ' keystroke, since txtRicerca_KeyDown reads CampoRicerca. If the Sort assignment already
        ' ran the reset, LastSortingField matches and this call changes nothing.
        dvRicerca_ListChanged(Nothing, Nothing)

        ' From here the Me.Visible checks let sort and mode changes take effect.
        Me.Visible = True
        txtRicerca.Focus()
    End Sub

    ''' <summary>
    ''' The help and new-record keys defined in ConfigurazioniSoftware trigger the same actions as
    ''' the toolbar buttons.
    ''' </summary>
    Private Sub Dipendenti_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            FunzioniToolbar("HELP")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Nuovo Then
            FunzioniToolbar("NUOVO")
        End If
    End Sub

    ''' <summary>
    ''' The grid and combo are unbound before the view they share is disposed.
    ''' </summary>
    Private Sub Dipendenti_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        gridRicerca.DataSource = Nothing
        cmbRicerca.DataSource = Nothing
        dvRicerca.Dispose()

        Me.Dispose()

    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

#End Region

#Region "Funzioni Griglia Ricerca"
    ''' <summary>
    ''' Declares the four grid columns and registers each DataField with its localized header as a
    ''' sort choice. The table must contain the columns Codice, Cognome, Nome and Telefono.
    ''' </summary>
    Private Sub DefinizioneGrid()
        'definizione colonne della griglia
        With gridRicerca_colCodice
            .IndiceDescrizione = 859
            .DataField = "Codice"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Dx
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.05)
            ' Dictionary.Add throws on a duplicate key, so the DataFields must be distinct and
            ' this method must run only once per form.
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colCognome
            .IndiceDescrizione = 860
            .DataField = "Cognome"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Sx
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.25)
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colNome
            .IndiceDescrizione = 861
            .DataField = "Nome"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Sx
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.25)
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colTelefono
            .IndiceDescrizione = 866
            .DataField = "Telefono"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Sx
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.2)
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca
            .PosizioneRiga = panelRicerca.PosizioneRiga + 1
            .Left = CInt(10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            .MaxRow = 35
            .AllowAddNew = False
            .EditActive = False
            .AllowSort = True
            .MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
            .FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Flat
            .Columns.Add(gridRicerca_colCodice)
            .Columns.Add(gridRicerca_colCognome)
            .Columns.Add(gridRicerca_colNome)
            .Columns.Add(gridRicerca_colTelefono)

            ' All columns are locked, so the grid only displays and selects rows.
            With .Splits(0)
                .DisplayColumns(gridRicerca_colCodice).Locked = True
                .DisplayColumns(gridRicerca_colCognome).Locked = True
                .DisplayColumns(gridRicerca_colNome).Locked = True
                .DisplayColumns(gridRicerca_colTelefono).Locked = True
            End With
        End With
        Me.Controls.Add(gridRicerca)

    End Sub

    ''' <summary>
    ''' Sends focus back to the search box whenever the grid gets it, so every keystroke goes
    ''' through the txtRicerca handlers.
    ''' </summary>
    Private Sub gridRicerca_GotFocus(sender As Object, e As EventArgs)
        txtRicerca.Focus()
    End Sub

    ''' <summary>
    ''' Copies the clicked grid row into the combo. In code-search mode the combo's
    ''' SelectedIndexChanged then stores it in oldRowSelected, making it the row OK returns.
    ''' </summary>
    Private Sub gridRicerca_Click(sender As Object, e As EventArgs)
        If cmbRicerca.SelectedIndex > -1 Then
            If gridRicerca.Row <> cmbRicerca.SelectedIndex Then
                cmbRicerca.SelectedIndex = gridRicerca.Row
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every change to the view and is also called directly. The DataSource check skips
    ''' events raised before the grid is bound. It expects a non-empty Sort, because the bracket
    ''' check needs at least one character.
    ''' </summary>
    Private Sub dvRicerca_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles dvRicerca.ListChanged
        'evento scatenato ogni volta che il contenuto della DataGrid viene modificato

        If gridRicerca.DataSource IsNot Nothing Then
            Dim SortingField As String = String.Empty
            Dim SortingDirection As String = String.Empty

            ' Splits an optional descending suffix. For example, "Cognome DESC" has 12 characters
            ' and ends in " DESC", giving field "Cognome" and direction "DESC"; "Nome" is too
            ' short and is taken whole.
            If dvRicerca.Sort.Length > 5 Then
                If FunzioniStringhe.Stringa_Destra(dvRicerca.Sort, 5).ToUpper = " DESC" Then
                    SortingField = dvRicerca.Sort.ToString.Substring(0, dvRicerca.Sort.ToString.Length - 5)
                    SortingDirection = "DESC"
                Else
                    SortingField = dvRicerca.Sort.ToString
                End If
            Else
                SortingField = dvRicerca.Sort.ToString
            End If

            'toglie le parentesi quadre
            If SortingField.Substring(0, 1) = "[" Then
                SortingField = SortingField.Substring(1, SortingField.Length - 2)
            End If

            ' A change of direction alone also resets the search. The Last values are updated
            ' before the filter is cleared, because clearing the filter raises ListChanged again,
            ' and that nested call must find nothing changed.
            If LastSortingField <> SortingField OrElse LastSortingDirection <> SortingDirection Then
                LastSortingField = SortingField
                LastSortingDirection = SortingDirection

                ' Only the column is saved to the options; the direction is not.
                ConfigurazioniSoftware.CurrentOptions.RicercaDipendenteSort = SortingField
                ConfigurazioniSoftware.CurrentOptions.Save()

                ' Clears any immediate filter and the typed text, and points the combo's
                ' FindString at the new sort column. The search then restarts from the first row.
                dvRicerca.RowFilter = String.Empty
                CampoRicerca = SortingField
                txtRicerca.Text = String.Empty
                strRicerca = String.Empty
                With cmbRicerca
                    .DisplayMember = SortingField
                    If .Items.Count > 0 Then .SelectedIndex = 0
                End With
                gridRicerca.AllowColSelect = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs before KeyPress for the same key. It handles the navigation keys here and, for other
    ''' keys, sets bAccettaChar and bRicerca for KeyPress.
    ''' </summary>
    Private Sub txtRicerca_KeyDown(sender As Object, e As KeyEventArgs)
        'KEYDOWN per gestire il tasto DEL/CANC e BACKSPACE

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
            ' Typing is ignored entirely while sorted by Codice or Telefono: the character is
            ' swallowed and no search runs.
            Select Case CampoRicerca.ToUpper
                Case "CODICE", "TELEFONO"
                    bAccettaChar = False
                    bRicerca = False
                Case Else
                    Select Case e.KeyCode
                        ' Backspace trims the text here and suppresses the default handling in
                        ' KeyPress, so only one character is removed; the search then runs on the
                        ' shorter text.
                        Case Is = Keys.Back
                            bRicerca = True
                            bAccettaChar = False
                            If txtRicerca.Text.Length > 0 Then
                                txtRicerca.Text = txtRicerca.Text.Substring(0, txtRicerca.Text.Length - 1)
                                strRicerca = txtRicerca.Text
                            End If
                        Case Else
                            bRicerca = True
                            bAccettaChar = True

                            ' A first guess at the new text. KeyPress overwrites strRicerca from
                            ' the real KeyChar whenever it accepts a character.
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

        ' Keeps the caret at the end, because Backspace rewrites Text and would otherwise move it.
        txtRicerca.Focus()
        txtRicerca.SelectionStart = txtRicerca.Text.Length
    End Sub

    Private Sub txtRicerca_KeyPress(sender As Object, e As KeyPressEventArgs)
        'KEYPRESS per gestire tutti i caratteri ed evitare il beep se l'utente preme un carattere speciale
        If bAccettaChar = False Then
            e.Handled = True
        Else
            ' Builds the search text from the text box plus the character that is about to be
            ' inserted, because Text does not hold it yet.
            strRicerca = txtRicerca.Text & e.KeyChar
            cmbRicerca.Focus()
        End If

        If bRicerca Then
            Select Case DirectCast(cmbRicercaTipo.SelectedValue, Configurazioni.RicercaTipoEnum)
                Case Configurazioni.RicercaTipoEnum.PerCodice
                    'ricerca per codice
                    Dim rowPosition As Integer
                    ' FindString matches the start of the combo's display column, which is the
                    ' sort column, so "ros" jumps to the first row beginning with it in sort
                    ' order.
                    rowPosition = cmbRicerca.FindString(strRicerca)

                    If rowPosition <> -1 Then
                        cmbRicerca.SelectedIndex = rowPosition
                    Else
                        ' When nothing matches, the previous row is reselected if it is still
                        ' inside the list.
                        If oldRowSelected <> -1 AndAlso oldRowSelected < cmbRicerca.Items.Count Then
                            cmbRicerca.SelectedIndex = oldRowSelected
                        End If
                    End If
                ' Immediate mode filters on "contains" over the sort column, with single quotes
                ' doubled: "D'Amico" becomes 'D''Amico' inside the LIKE pattern. Brackets make a
                ' typed [, * or % match itself instead of being a pattern.
                Case Configurazioni.RicercaTipoEnum.Immediata
                    'ricerca immediata
                    dvRicerca.RowFilter = CampoRicerca.ToString & " LIKE '%" & FunzioniStringhe.Like_Letterale(strRicerca) & "%'"
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Ignored until the form is visible, so that filling the DataSource in Load does not re-sort.
    ''' The selected key is a column name, such as "Nome", used as the new Sort.
    ''' </summary>
    Private Sub cmbSort_SelectedIndexChanged(sender As Object, e As EventArgs)
        'evento scatenato al cambiamento dell'ordinamento
        If Me.Visible Then
            If cmbSort.SelectedValue.ToString.Length <> 0 Then
                dvRicerca.Sort = cmbSort.SelectedValue.ToString
                dvRicerca_ListChanged(Nothing, Nothing)
                txtRicerca.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the filter and blanks LastSortingField, which forces dvRicerca_ListChanged to run its
    ''' reset even though the sort is unchanged. The chosen mode is then saved.
    ''' </summary>
    Private Sub cmbRicercaTipo_SelectedIndexChanged(sender As Object, e As EventArgs)
        'evento scatenato alla selezione del tipo di ricerca (immediata o per codice)
        If Me.Visible Then
            dvRicerca.RowFilter = String.Empty
            LastSortingField = String.Empty
            dvRicerca_ListChanged(Nothing, Nothing)

            ConfigurazioniSoftware.CurrentOptions.RicercaDipendenteTipo = DirectCast(cmbRicercaTipo.SelectedValue, Configurazioni.RicercaTipoEnum)
            ConfigurazioniSoftware.CurrentOptions.Save()

            txtRicerca.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Puts back the row that the combo's own key navigation may have moved, then handles the key
    ''' as if it were typed in the search box.
    ''' </summary>
    Private Sub cmbRicerca_KeyDown(sender As Object, e As KeyEventArgs)
        'per gestire le lettere non subito selezionate con le frecce su e giu
        cmbRicerca.SelectedIndex = oldRowSelected
        txtRicerca_KeyDown(txtRicerca, e)
    End Sub

    Private Sub cmbRicerca_KeyPress(sender As Object, e As KeyPressEventArgs)
        txtRicerca_KeyPress(txtRicerca, e)
    End Sub

    ''' <summary>
    ''' Only in code-search mode is the combo index copied to the grid and to oldRowSelected. In
    ''' immediate mode the grid's current row is read directly when OK is pressed.
    ''' </summary>
    Private Sub cmbRicerca_SelectedIndexChanged(sender As Object, e As EventArgs)
        'ritorna il dato selezionato nella ricerca al grid
        If DirectCast(cmbRicercaTipo.SelectedValue, Configurazioni.RicercaTipoEnum) <> Configurazioni.RicercaTipoEnum.Immediata Then
            Dim intRowsSelected As Integer = cmbRicerca.SelectedIndex

            If intRowsSelected <> -1 Then
                gridRicerca.Row = intRowsSelected
                oldRowSelected = intRowsSelected
            End If
        End If
    End Sub

#End Region

#Region "Funzioni ToolBar"
    Private Sub tlbBtnHelp_Click(ByVal sender As Object, ByVal e As EventArgs)
        FunzioniToolbar("HELP")
    End Sub

    Private Sub tlbBtnNuovo_Click(ByVal sender As Object, ByVal e As EventArgs)
        FunzioniToolbar("NUOVO")
    End Sub

    Private Sub tlbBtnExcel_Click(ByVal sender As Object, ByVal e As EventArgs)
        FunzioniToolbar("EXCEL")
    End Sub

    ''' <summary>
    ''' HELP chooses the Italian or English topic from the user language. EXCEL hides this form
    ''' while the export dialog works on the grid, then disposes the dialog and shows the form
    ''' again.
    ''' </summary>
    Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)
        Select Case CodiceFunzione
            Case Is = "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Ricerca Dipendenti")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Employee Search")
                End If
            ' Closes with bSeleziona True and no row, so the caller can tell this case apart from
            ' both a pick and a cancel.
            Case Is = "NUOVO"
                RowDipendente = Nothing
                bSeleziona = True
                Me.Close()
            Case Is = "EXCEL"
                Dim VisualizzaDipendenti As New Excel.ExportGrid
                With VisualizzaDipendenti
                    Me.Visible = False
                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .GridToExport = gridRicerca
                    .ShowDialog()
                    .Dispose()
                    Me.Visible = True
                End With

        End Select

    End Sub
#End Region

    ''' <summary>
    ''' A left double-click acts like OK on the current row.
    ''' </summary>
    Private Sub gridRicerca_MouseDoubleClick(sender As Object, e As MouseEventArgs)

        If e.Button = Windows.Forms.MouseButtons.Left Then
            btnOK_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing on an empty view. Otherwise it takes the selected row, sets bSeleziona and
    ''' closes the form.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        If dvRicerca.Count = 0 Then
            Exit Sub
        End If

        Select Case DirectCast(cmbRicercaTipo.SelectedValue, Configurazioni.RicercaTipoEnum)
            Case Configurazioni.RicercaTipoEnum.PerCodice
                ' In code-search mode the row is the view row at the index last synced from the
                ' combo.
                RowDipendente = dvRicerca(oldRowSelected).Row

            Case Configurazioni.RicercaTipoEnum.Immediata
                ' Immediate mode narrows the view to the current grid row's code; for example,
                ' code 42 gives the filter "Codice = 42", and the first matching row is returned.
                dvRicerca.RowFilter = "Codice = " & gridRicerca_colCodice.Text

                If dvRicerca.Count = 0 Then
                    Exit Sub
                End If

                RowDipendente = dvRicerca(0).Row
        End Select

        bSeleziona = True

        Me.Close()
    End Sub

#Region "Proprieta"
    ''' <summary>
    ''' Read only during Load, so it has an effect only when set before the form is shown.
    ''' </summary>
    Public Property VisualizzaToolBar As Boolean
        Get
            Return _VisualizzaToolBar
        End Get
        Set(value As Boolean)
            If value <> _VisualizzaToolBar Then
                _VisualizzaToolBar = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Table shown and searched. It must be set before Load, where the DataView is built over it;
    ''' RowDipendente is one of its rows.
    ''' </summary>
    Public Property dtDipendenti As DataTable
        Get
            Return _dtDipendenti
        End Get
        Set(value As DataTable)
            _dtDipendenti = value
        End Set
    End Property

#End Region

End Class
