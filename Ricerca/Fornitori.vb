' Shows a supplier DataTable in a read-only grid and lets the user find and pick one row by
' typing. The caller returns the row in RowRicerca and sets bSeleziona. Before Load, the caller
' sets ConfigurazioniSoftware and dtFornitori, and optionally VisualizzaToolBar and
' FornitoreEvidenziato. Form_Load builds every control in code and binds one DataView, dvRicerca,
' to both the grid and a hidden combo, which serves as a row index. Each keystroke in the search
' box passes through KeyDown and then KeyPress, which either jump to a row by prefix or narrow the
' view with a LIKE filter, depending on the chosen search type. Any sort change flows into
' dvRicerca_ListChanged, which saves the sort field and resets the search.
Imports C1.Win.C1TrueDBGrid
Imports Configurazioni
Imports FunzioniComuni
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls

Public Class Fornitori
    Inherits Configurazioni.MyForm

#Region "Costruttore"

    Public Sub New()
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

    End Sub

#End Region

#Region "Variabili "

    ''' <summary>
    ''' Form_Load dereferences this throughout, so it must be assigned before the form is shown.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Private ReadOnly FunzioniStringhe As New FormattaStringhe

    ''' <summary>
    ''' Read only in Form_Load, so changing it after the form has loaded has no effect.
    ''' </summary>
    Private _VisualizzaToolBar As Boolean = True
    ''' <summary>
    ''' Search text built by KeyDown and KeyPress before the key reaches the text box. It is used
    ''' either as a FindString prefix or inside a LIKE pattern.
    ''' </summary>
    Private strRicerca As String = String.Empty
    ''' <summary>
    ''' Feeds dvRicerca and the reports. Form_Load casts its Codice column to Integer, and the grid
    ''' columns bind to the field names set in DefinizioneGrid.
    ''' </summary>
    Private _dtFornitori As New DataTable
    ''' <summary>
    ''' Declared WithEvents so dvRicerca_ListChanged runs. Its Sort and RowFilter drive both the
    ''' grid and the hidden cmbRicerca.
    ''' </summary>
    Private WithEvents dvRicerca As DataView
    ''' <summary>
    ''' Field that typed text searches in. It is always the current sort field and is assigned only
    ''' in dvRicerca_ListChanged.
    ''' </summary>
    Private CampoRicerca As String
    ''' <summary>
    ''' Set by txtRicerca_KeyDown and read by txtRicerca_KeyPress, which keeps the typed character
    ''' only when this is True.
    ''' </summary>
    Private bAccettaChar As Boolean
    ''' <summary>
    ''' Set by txtRicerca_KeyDown. It tells txtRicerca_KeyPress whether to run the prefix search or
    ''' the filter.
    ''' </summary>
    Private bRicerca As Boolean

    Private ReadOnly gridRicerca As New Configurazioni.MyDataGrid
    Private ReadOnly gridRicerca_colCodice As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicerca_colRagioneSociale As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicerca_colCitta As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicerca_colIndirizzo As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicerca_colCap As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicerca_colTelefono As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicerca_colRiferimento As New Configurazioni.MyDataGridTextColumn

    Private ReadOnly panelRicerca As New Configurazioni.MyPanel
    Private ReadOnly lblRicerca As New Configurazioni.MyLabel
    Private ReadOnly lblRicercaTipo As New Configurazioni.MyLabel
    Private ReadOnly cmbSort As New Configurazioni.MyComboBox
    Private ReadOnly txtRicerca As New Configurazioni.MyTextBox
    Private ReadOnly cmbRicerca As New Configurazioni.MyComboBox
    Private ReadOnly cmbRicercaTipo As New Configurazioni.MyComboBox
    ''' <summary>
    ''' Last cmbRicerca index mirrored into the grid. It is the fallback when a prefix search finds
    ''' nothing, and the row taken by OK in Codice mode.
    ''' </summary>
    Private oldRowSelected As Integer = 0

    Private ReadOnly lblRecord As New Configurazioni.MyLabel
    Private ReadOnly txtRecord As New Configurazioni.MyLabel

    Private ReadOnly tlbStandard As New Configurazioni.MyBubbleBar
    Private ReadOnly tlbBtnNuovo As New Configurazioni.MyBubbleBarButton
    Private ReadOnly tlbBtnExcel As New Configurazioni.MyBubbleBarButton
    Private ReadOnly tlbBtnVideo As New Configurazioni.MyBubbleBarButton
    Private ReadOnly tlbBtnStampa As New Configurazioni.MyBubbleBarButton
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyBubbleBarButton
    Private ReadOnly tlbBtnHome As New Configurazioni.MyBubbleBarButton

    ''' <summary>
    ''' Maps each grid DataField to its localized header. DefinizioneGrid fills it and Form_Load
    ''' turns it into the cmbSort options, so every grid column can be chosen as a sort.
    ''' </summary>
    Private ReadOnly collIntestazioni As New Generic.Dictionary(Of String, String)

    Private ReadOnly btnOK As New Configurazioni.MyButton
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton

#End Region

#Region "Proprietà"

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    Public Property VisualizzaToolBar As Boolean
        Get
            Return _VisualizzaToolBar
        End Get
        Set(value As Boolean)
            _VisualizzaToolBar = value
        End Set
    End Property

    Public Property dtFornitori As DataTable
        Get
            Return _dtFornitori
        End Get
        Set(ByVal value As DataTable)
            _dtFornitori = value
        End Set
    End Property

#End Region

#Region "Eventi Form"

    ''' <summary>
    ''' Handlers are attached here rather than with Handles because the controls are created in
    ''' code. Steps run in this order: toolbar, DataView, search panel, grid, buttons, form sizing,
    ''' binding, sort, and finally preselection of the highlighted supplier.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load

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
        ' Me.Visible, so binding and preselecting them during load neither re-sorts the view nor
        ' saves options.
        Me.Visible = False

        With ConfigurazioniSoftware

            .DefinizioneObjStd(Me, "")

            Me.Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(1057) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"

        End With

        ' Help and Home are always added, while Nuovo, Video, Stampa and Excel depend on
        ' VisualizzaToolBar. Home is wired to btnAnnulla_Click, so it simply closes.
        tlbBtnHelp.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Help) & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        tlbBtnHelp.Image = ConfigurazioniSoftware.ToolbarImageList.Item("HELP")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnHelp)
        AddHandler tlbBtnHelp.Click, AddressOf tlbBtnHelp_Click

        If Me.VisualizzaToolBar = True Then
            tlbBtnNuovo.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Nuovo) & " (" & ConfigurazioniSoftware.Constants.Key.Nuovo.ToString & ")"
            tlbBtnNuovo.Image = ConfigurazioniSoftware.ToolbarImageList.Item("NUOVO")
            tlbStandard.MenuBarTab.Buttons.Add(tlbBtnNuovo)
            AddHandler tlbBtnNuovo.Click, AddressOf tlbBtnNuovo_Click

            tlbBtnVideo.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Video)
            tlbBtnVideo.Image = ConfigurazioniSoftware.ToolbarImageList.Item("VIDEO")
            tlbStandard.MenuBarTab.Buttons.Add(tlbBtnVideo)
            AddHandler tlbBtnVideo.Click, AddressOf tlbBtnVideo_Click

            tlbBtnStampa.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Stampa)
            tlbBtnStampa.Image = ConfigurazioniSoftware.ToolbarImageList.Item("STAMPA")
            tlbStandard.MenuBarTab.Buttons.Add(tlbBtnStampa)
            AddHandler tlbBtnStampa.Click, AddressOf tlbBtnStampa_Click

            tlbBtnExcel.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Excel)
            tlbBtnExcel.Image = ConfigurazioniSoftware.ToolbarImageList.Item("EXCEL")
            tlbStandard.MenuBarTab.Buttons.Add(tlbBtnExcel)
            AddHandler tlbBtnExcel.Click, AddressOf tlbBtnExcel_Click

        End If

        tlbBtnHome.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
        tlbBtnHome.Image = ConfigurazioniSoftware.ToolbarImageList.Item("HOME")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnHome)
        AddHandler tlbBtnHome.Click, AddressOf btnAnnulla_Click

        Me.Controls.Add(tlbStandard)


        ' Starts with no filter and no sort over the current rows. The saved sort is applied only
        ' after the grid is bound.
        dvRicerca = New DataView(dtFornitori, String.Empty, String.Empty, DataViewRowState.CurrentRows)

        'Pannello di ricerca
        panelRicerca.PosizioneRiga = 1
        Me.Controls.Add(panelRicerca)

        With lblRicerca
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 1395
            .AutoSize = False
            ' Widths are fractions of the screen width. On a 1920-pixel screen, for example, this
            ' label gets 288, cmbSort 250, txtRicerca 384 and cmbRicercaTipo 134.
            .Width = My.Computer.Screen.Bounds.Width * 0.15
            panelRicerca.Controls.Add(lblRicerca)
        End With

        With cmbSort
            .PosizioneRiga = lblRicerca.PosizioneRiga
            .PosizioneColonna = lblRicerca.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .AutoSize = False
            .Width = My.Computer.Screen.Bounds.Width * 0.13
            panelRicerca.Controls.Add(cmbSort)
        End With

        With txtRicerca
            .PosizioneRiga = lblRicerca.PosizioneRiga
            .PosizioneColonna = cmbSort.PosizioneColonna + 1
            .Width = My.Computer.Screen.Bounds.Width * 0.2
            panelRicerca.Controls.Add(txtRicerca)
        End With

        With lblRicercaTipo
            .IndiceDescrizione = 1336
            .PosizioneRiga = lblRicerca.PosizioneRiga
            .PosizioneColonna = txtRicerca.PosizioneColonna + 1
            panelRicerca.Controls.Add(lblRicercaTipo)
        End With

        With cmbRicercaTipo
            .PosizioneRiga = lblRicercaTipo.PosizioneRiga
            .PosizioneColonna = lblRicercaTipo.PosizioneColonna + 1
            .Width = My.Computer.Screen.Bounds.Width * 0.07
            .DropDownStyle = ComboBoxStyle.DropDownList
            panelRicerca.Controls.Add(cmbRicercaTipo)

            ' The IDs are RicercaTipoEnum values, so SelectedValue casts straight back to the enum
            ' elsewhere. The saved option picks the initial type.
            Dim collRicercaTipo As New List(Of GenericListClass)
            Dim wItem As New GenericListClass
            wItem.ID = CType(RicercaTipoEnum.Descrizione, Integer)
            wItem.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1338)
            collRicercaTipo.Add(wItem)
            wItem = New GenericListClass
            wItem.ID = CType(RicercaTipoEnum.Codice, Integer)
            wItem.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1337)
            collRicercaTipo.Add(wItem)

            .DisplayMember = "Descrizione"
            .ValueMember = "ID"
            .DataSource = collRicercaTipo
            .SelectedValue = CType(ConfigurazioniSoftware.CurrentOptions.RicercaFornitoreTipo, Integer)

        End With

        ' Never shown. Bound to dvRicerca, it lets FindString search the sort field by prefix, and
        ' its SelectedIndex is kept in step with the grid row.
        With cmbRicerca
            .Visible = False
            .DataSource = dvRicerca
            Me.Controls.Add(cmbRicerca)
        End With

        ' Must run before the buttons are placed, because they use the grid's Top and Height, and
        ' before cmbSort is filled from collIntestazioni.
        DefinizioneGrid()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With btnAnnulla
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            ' Annulla is right-aligned to the grid's right edge, 5 scaled units below it, and OK
            ' sits to its left with a 30-unit gap.
            .Top = gridRicerca.Top + gridRicerca.Height + (5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Left = (gridRicerca.Left + gridRicerca.Width) - .Width
        End With
        Me.Controls.Add(btnAnnulla)

        With btnOK
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.OK)
            .Top = btnAnnulla.Top
            .Left = btnAnnulla.Left - .Width - (30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With
        Me.Controls.Add(btnOK)

        With lblRecord
            ' Centers the label on the button vertically. A 30-high button and a 16-high label,
            ' for example, give an offset of 7.
            .Top = btnAnnulla.Top + (btnAnnulla.Height - .Height) / 2
            .Left = gridRicerca.Left
            .AutoSize = True
            .BackgroundStyle.TextAlignment = eStyleTextAlignment.Center
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(748)
        End With

        Me.Controls.Add(lblRecord)

        With txtRecord
            .Top = lblRecord.Top
            .Left = lblRecord.Left + lblRecord.Width + (5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            .AutoSize = True
            ' Shows the number of rows in the view as it is at load time.
            .Text = dvRicerca.Count.ToString
            .BackgroundStyle.Border = eStyleBorderType.Solid
        End With

        Me.Controls.Add(txtRecord)

        ' The form is sized from the grid width plus a 30-unit margin, and its height reaches
        ' below the buttons.
        Me.Width = gridRicerca.Width + (30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + (35 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()

        ' The panel is centered only now, because the form width has just been fixed.
        panelRicerca.Left = (Me.Width - panelRicerca.Width) / 2

        ' Binding comes before the sort because dvRicerca_ListChanged does nothing while the grid
        ' has no DataSource. Setting Sort next therefore initializes CampoRicerca and cmbRicerca.
        gridRicerca.SetDataBinding(dvRicerca, String.Empty, True)

        ' The saved value is a bare field name, because the handler strips " DESC" before storing
        ' it, so the view always reopens ascending.
        dvRicerca.Sort = ConfigurazioniSoftware.CurrentOptions.RicercaFornitoreSort

        ' This local list shadows the field. SelectedValue = dvRicerca.Sort selects the entry
        ' whose key is the restored sort field.
        Dim collIntestazioni As New Generic.List(Of GenericListClass)
        For Each key As String In Me.collIntestazioni.Keys
            Dim wItem As New GenericListClass
            wItem.Key = key
            wItem.Descrizione = Me.collIntestazioni(key)
            collIntestazioni.Add(wItem)
        Next
        With cmbSort
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            .DataSource = collIntestazioni
            .SelectedValue = dvRicerca.Sort
        End With

        ' If the Sort assignment already ran the handler with this field, the Last* values match
        ' and this call changes nothing.
        dvRicerca_ListChanged(Nothing, Nothing)

        'Ricerco la riga evidenziata

        Dim idx As Integer = 0
        ' Looks for FornitoreEvidenziato by Codice within the sorted view. Setting
        ' cmbRicerca.SelectedIndex moves the grid and oldRowSelected through
        ' cmbRicerca_SelectedIndexChanged, but only in Codice mode. A DBNull Codice would make the
        ' cast throw.
        For Each r As DataRowView In dvRicerca
            If CType(r.Item("Codice"), Integer) = Me.FornitoreEvidenziato Then
                cmbRicerca.SelectedIndex = idx
                Exit For
            End If
            idx += 1
        Next

        ' From here on the Me.Visible checks let user changes to the combos take effect.
        Me.Visible = True
        txtRicerca.Focus()

    End Sub

    ''' <summary>
    ''' Routes the configured Help and Nuovo keys to the same code the toolbar buttons use.
    ''' </summary>
    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then

            Me.FunzioniToolbar("HELP")

        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Nuovo Then

            Me.FunzioniToolbar("NUOVO")

        End If

    End Sub

    ''' <summary>
    ''' The form is disposed as soon as it closes. The caller then reads bSeleziona and RowRicerca,
    ''' which are plain fields that remain readable.
    ''' </summary>
    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' The grid and the combo are unbound before the DataView they share is disposed.
    ''' </summary>
    Private Sub Form_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        gridRicerca.DataSource = Nothing
        cmbRicerca.DataSource = Nothing
        dvRicerca.Dispose()
        collIntestazioni.Clear()
    End Sub

#End Region

#Region "Eventi Controlli"

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

#End Region

#Region "Funzioni"

    ''' <summary>
    ''' Each column gets a header index, a DataField, an alignment and a width fraction, and
    ''' registers its DataField in collIntestazioni. Dictionary.Add throws on a duplicate key, so
    ''' DataFields must be unique and this must run only once per form.
    ''' </summary>
    Private Sub DefinizioneGrid()

        With gridRicerca_colCodice
            .IndiceDescrizione = 29
            .DataField = "Codice"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            ' The seven width fractions add up to 0.9 of the screen width, which is 1728 pixels on
            ' a 1920-pixel screen.
            .Width = My.Computer.Screen.Bounds.Width * 0.05
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colRagioneSociale
            .IndiceDescrizione = 30
            .DataField = "RagioneSociale"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistro
            .Width = My.Computer.Screen.Bounds.Width * 0.25
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colCitta
            .IndiceDescrizione = 34
            .DataField = "Citta"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistro
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colCap
            .IndiceDescrizione = 33
            .DataField = "Cap"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistro
            .Width = My.Computer.Screen.Bounds.Width * 0.05
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colIndirizzo
            .IndiceDescrizione = 32
            .DataField = "Indirizzo"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistro
            .Width = My.Computer.Screen.Bounds.Width * 0.15
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colTelefono
            .IndiceDescrizione = 36
            .DataField = "Telefono"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistro
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colRiferimento
            .IndiceDescrizione = 1054
            .DataField = "Riferimento"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistro
            .Width = My.Computer.Screen.Bounds.Width * 0.2
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca
            ' The grid sits on the row below the search panel. AllowSort lets header clicks change
            ' dvRicerca.Sort, and that change reaches dvRicerca_ListChanged.
            .PosizioneRiga = panelRicerca.PosizioneRiga + 1
            .Left = 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .MaxRow = 35
            .AllowAddNew = False
            .EditActive = False
            .AllowSort = True
            .MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
            .FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Flat
            With .Columns
                .Add(gridRicerca_colCodice)
                .Add(gridRicerca_colRagioneSociale)
                .Add(gridRicerca_colCap)
                .Add(gridRicerca_colCitta)
                .Add(gridRicerca_colIndirizzo)
                .Add(gridRicerca_colTelefono)
                .Add(gridRicerca_colRiferimento)
            End With

            ' Every column is locked, so the grid is only for viewing and picking.
            With .Splits.Item(0).DisplayColumns
                .Item(gridRicerca_colCodice).Locked = True
                .Item(gridRicerca_colRagioneSociale).Locked = True
                .Item(gridRicerca_colCap).Locked = True
                .Item(gridRicerca_colCitta).Locked = True
                .Item(gridRicerca_colIndirizzo).Locked = True
                .Item(gridRicerca_colTelefono).Locked = True
                .Item(gridRicerca_colRiferimento).Locked = True
            End With

        End With

        Me.Controls.Add(gridRicerca)

    End Sub

    ''' <summary>
    ''' Focus is bounced back so that all keystrokes pass through the txtRicerca handlers. Grid
    ''' clicks still move the row through gridRicerca_Click.
    ''' </summary>
    Private Sub gridRicerca_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        txtRicerca.Focus()
    End Sub

    ''' <summary>
    ''' Copies the clicked grid row into the hidden combo. It is skipped while the combo has no
    ''' selection (-1), for example when the view is empty.
    ''' </summary>
    Private Sub gridRicerca_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cmbRicerca.SelectedIndex > -1 Then
            If gridRicerca.Row <> cmbRicerca.SelectedIndex Then
                cmbRicerca.SelectedIndex = gridRicerca.Row
            End If
        End If
    End Sub

    ''' <summary>
    ''' Remember the last sort that was processed, so the search is reset only when field or
    ''' direction really changes. cmbRicercaTipo_SelectedIndexChanged clears the field to force a
    ''' reset.
    ''' </summary>
    Private LastSortingField As String = String.Empty
    Private LastSortingDirection As String = String.Empty
    ''' <summary>
    ''' Runs on every list change, including each RowFilter change made while typing. Those changes
    ''' leave the sort untouched, so they fall through without effect.
    ''' </summary>
    Private Sub dvRicerca_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles dvRicerca.ListChanged

        If gridRicerca.DataSource IsNot Nothing Then

            Dim CurrentSortingField As String = String.Empty
            Dim CurrentSortingDirection As String = String.Empty

            ' "RagioneSociale DESC", for example, gives field RagioneSociale and direction DESC. A
            ' Sort of five characters or fewer is never treated as descending.
            If dvRicerca.Sort.Length > 5 AndAlso FunzioniStringhe.Stringa_Destra(dvRicerca.Sort, 5).ToUpper = " DESC" Then
                CurrentSortingField = dvRicerca.Sort.ToString.Substring(0, dvRicerca.Sort.ToString.Length - 5)
                CurrentSortingDirection = "DESC"
            Else
                CurrentSortingField = dvRicerca.Sort.ToString
            End If

            'Delimitatori nel caso di nomi composti
            If CurrentSortingField.Substring(0, 1) = "[" Then
                ' "[Ragione Sociale]" becomes "Ragione Sociale". The first and last characters are
                ' dropped.
                CurrentSortingField = CurrentSortingField.Substring(1, CurrentSortingField.Length - 2)
            End If

            If LastSortingField <> CurrentSortingField OrElse LastSortingDirection <> CurrentSortingDirection Then

                ' The Last* values are updated before RowFilter is cleared below. Clearing it
                ' raises ListChanged again, and the nested call then finds nothing changed and
                ' returns.
                LastSortingField = CurrentSortingField
                LastSortingDirection = CurrentSortingDirection

                ' Only the field is saved, never the direction, and it is written on each real
                ' change.
                ConfigurazioniSoftware.CurrentOptions.RicercaFornitoreSort = CurrentSortingField
                ConfigurazioniSoftware.CurrentOptions.Save()

                ' The old filter and text are dropped so they cannot apply to the new field.
                ' DisplayMember is switched so that FindString prefix-matches on the new sort
                ' field.
                dvRicerca.RowFilter = String.Empty
                CampoRicerca = CurrentSortingField
                txtRicerca.Text = String.Empty
                strRicerca = String.Empty
                With cmbRicerca
                    .DisplayMember = CurrentSortingField
                    If .Items.Count > 0 Then .SelectedIndex = 0
                End With
                gridRicerca.AllowColSelect = False

            End If

        End If

    End Sub

    ''' <summary>
    ''' Escape closes, Enter confirms, and Up and Down step one row. Any other key builds strRicerca
    ''' and sets the two flags that txtRicerca_KeyPress acts on.
    ''' </summary>
    Private Sub txtRicerca_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        If e.KeyCode = System.Windows.Forms.Keys.Escape Then

            bAccettaChar = False
            btnAnnulla_Click(Nothing, Nothing)

        ElseIf e.KeyCode = Keys.Enter Then

            bAccettaChar = False
            btnOK_Click(btnOK, e)

        ElseIf e.KeyCode = Keys.Up Then

            bAccettaChar = False
            ' Steps through the hidden combo within its bounds, so the selection stays put at the
            ' first or last row. The grid follows through cmbRicerca_SelectedIndexChanged.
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

            ' While the sort field is Codice or Telefono, typing is fully suppressed. KeyPress
            ' marks the key handled and runs no search.
            Select Case CampoRicerca.ToUpper

                Case "CODICE", "TELEFONO"

                    bAccettaChar = False
                    bRicerca = False

                Case Else

                    Select Case e.KeyCode

                        ' Backspace is applied here by hand. For example, "ROSS" becomes "ROS".
                        ' KeyPress then marks the key handled so it is not removed twice, and
                        ' searches again with "ROS".
                        Case Keys.Back 'Cancellazione carattere
                            bRicerca = True
                            bAccettaChar = False
                            If txtRicerca.Text.Length > 0 Then
                                txtRicerca.Text = txtRicerca.Text.Substring(0, txtRicerca.Text.Length - 1)
                                strRicerca = txtRicerca.Text
                            End If

                        Case Else

                            bRicerca = True
                            bAccettaChar = True
                            If e.KeyValue = 219 Then
                                strRicerca = txtRicerca.Text & "'"
                            Else
                                ' For D0 to D9 the key value is the digit's character code. For
                                ' example, Keys.D5 is 53, which gives "5".
                                If (e.KeyCode >= System.Windows.Forms.Keys.D0 AndAlso e.KeyCode <= System.Windows.Forms.Keys.D9) OrElse _
                                (e.KeyCode >= System.Windows.Forms.Keys.NumPad0 AndAlso e.KeyCode <= System.Windows.Forms.Keys.NumPad9) Then
                                    strRicerca = txtRicerca.Text & ChrW(e.KeyValue)
                                Else
                                    ' The first character of the key name is appended here, and
                                    ' KeyPress then replaces it with the character actually typed.
                                    ' The LIKE match ignores case while the table's CaseSensitive
                                    ' is False, which is its default.
                                    strRicerca = txtRicerca.Text & CType(e.KeyCode.ToString, Char)
                                End If
                            End If

                    End Select

            End Select

        End If

        ' Rewriting Text on Backspace moves the caret, so it is put back at the end.
        txtRicerca.Focus()
        txtRicerca.SelectionStart = txtRicerca.Text.Length

    End Sub

    Private Sub txtRicerca_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' KeyDown has already built strRicerca, and an accepted key is rebuilt here from the typed
        ' character. A key that is not accepted is marked handled, so the box keeps only what
        ' KeyDown wrote.
        If bAccettaChar Then
            strRicerca = txtRicerca.Text & e.KeyChar
            ' The character is not marked handled here, so the text box still inserts it.
            ' strRicerca already includes it, because KeyPress runs before Text changes.
            cmbRicerca.Focus()
        Else
            e.Handled = True
        End If

        If bRicerca Then

            ' In Codice mode the prefix match runs on cmbRicerca's DisplayMember, which is the
            ' current sort field and not necessarily Codice. With RagioneSociale sorted, for
            ' example, "ro" jumps to the first name starting with ro, ignoring case. With no match
            ' the last matched row is kept.
            Select Case CType(cmbRicercaTipo.SelectedValue, RicercaTipoEnum)

                Case RicercaTipoEnum.Codice

                    Dim iRow As Integer = cmbRicerca.FindString(strRicerca)
                    If iRow = -1 Then
                        If oldRowSelected <> -1 AndAlso oldRowSelected < cmbRicerca.Items.Count Then
                            cmbRicerca.SelectedIndex = oldRowSelected
                        End If
                    Else
                        cmbRicerca.SelectedIndex = iRow
                    End If

                Case RicercaTipoEnum.Descrizione

                    ' Quotes are doubled so they stay inside the filter literal. For example,
                    ' typing D'A with RagioneSociale as the sort field gives RagioneSociale LIKE
                    ' '%D''A%', which matches anywhere in the field. [, * and % are bracketed so
                    ' each matches itself.
                    dvRicerca.RowFilter = CampoRicerca.ToString & " LIKE '%" & FunzioniStringhe.Like_Letterale(strRicerca) & "%'"

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Applies the chosen column as an ascending sort. The Visible check skips the load-time
    ''' binding, and a zero length counts as False.
    ''' </summary>
    Private Sub cmbSort_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.Visible AndAlso cmbSort.SelectedValue.ToString.Length Then
            dvRicerca.Sort = cmbSort.SelectedValue.ToString
            ' If setting Sort already raised ListChanged, this explicit call finds the Last*
            ' values matching and does nothing.
            dvRicerca_ListChanged(Nothing, Nothing)
            txtRicerca.Focus()
        End If
    End Sub

    Private Sub cmbRicercaTipo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Clearing LastSortingField makes the handler reset text, filter and combo even though the
        ' sort is unchanged. The new type is then saved.
        If Me.Visible Then
            dvRicerca.RowFilter = String.Empty
            LastSortingField = String.Empty
            dvRicerca_ListChanged(Nothing, Nothing)
            ConfigurazioniSoftware.CurrentOptions.RicercaFornitoreTipo = CType(cmbRicercaTipo.SelectedValue, RicercaTipoEnum)
            ConfigurazioniSoftware.CurrentOptions.Save()
            txtRicerca.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Keys reaching the hidden combo are handled as search-box keys, after the combo is first put
    ''' back on the last mirrored row.
    ''' </summary>
    Private Sub cmbRicerca_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        cmbRicerca.SelectedIndex = oldRowSelected
        txtRicerca_KeyDown(txtRicerca, e)
    End Sub

    Private Sub cmbRicerca_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        txtRicerca_KeyPress(txtRicerca, e)
    End Sub

    ''' <summary>
    ''' In Descrizione mode the filter already narrows the grid, so only other modes move the grid
    ''' row and record oldRowSelected. An index of -1 is ignored.
    ''' </summary>
    Private Sub cmbRicerca_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If CType(cmbRicercaTipo.SelectedValue, RicercaTipoEnum) <> RicercaTipoEnum.Descrizione Then
            Dim sIndex As Integer = cmbRicerca.SelectedIndex
            If sIndex <> -1 Then
                gridRicerca.Row = sIndex
                oldRowSelected = sIndex
            End If
        End If
    End Sub

#End Region

#Region "Toolbar"

    Private Sub tlbBtnHelp_Click(ByVal sender As Object, ByVal e As EventArgs)

        Me.FunzioniToolbar("HELP")

    End Sub

    Private Sub tlbBtnNuovo_Click(ByVal sender As Object, ByVal e As EventArgs)

        'Nuovo Fornitore
        Me.FunzioniToolbar("NUOVO")

    End Sub

    Private Sub tlbBtnVideo_Click(ByVal sender As Object, ByVal e As EventArgs)

        Me.FunzioniToolbar("VIDEO")

    End Sub

    Private Sub tlbBtnStampa_Click(ByVal sender As Object, ByVal e As EventArgs)

        Me.FunzioniToolbar("STAMPA")

    End Sub

    Private Sub tlbBtnExcel_Click(ByVal sender As Object, ByVal e As EventArgs)

        Me.FunzioniToolbar("EXCEL")

    End Sub

    ''' <summary>
    ''' Each toolbar code is dispatched from one place, which the button handlers and Form_KeyDown
    ''' share.
    ''' </summary>
    Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)

        Select Case CodiceFunzione

            Case "HELP"

                ' The named help topic is opened only for Italian. Any other language opens help
                ' with an empty topic.
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Ricerca Fornitori")
                Else
                    ConfigurazioniSoftware.Help_Avvia("")
                End If

            Case "NUOVO"

                ' Closes with bSeleziona True but no row. This is how a caller tells "create new"
                ' apart from a pick, while a plain close leaves bSeleziona False.
                Me.RowRicerca = Nothing
                Me.bSeleziona = True
                Me.Close()


            Case "EXCEL"

                ' The form is hidden while the export dialog runs, and the grid itself is handed
                ' over for export.
                Dim ExportGrid As New Excel.ExportGrid
                Me.Visible = False
                ExportGrid.ConfigurazioniSoftware = ConfigurazioniSoftware
                ExportGrid.GridToExport = gridRicerca
                ExportGrid.ShowDialog()
                Me.Visible = True

            Case "VIDEO", "STAMPA"

                'Cursore attesa
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

                ' The report receives the whole dtFornitori table rather than the filtered view,
                ' and is disposed as soon as its dialog closes.
                Dim ReportConfig As New Reports.ReportConfig_New
                ReportConfig.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                ReportConfig.dtDetails = Me.dtFornitori
                ReportConfig.ReportName = "RUBRICA CLIENTI"
                If CodiceFunzione = "VIDEO" Then
                    ReportConfig.TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.Video
                Else
                    ReportConfig.TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.Stampante
                End If
                ReportConfig.ShowDialog()
                ReportConfig.Dispose()
                ReportConfig = Nothing

                Me.Cursor = System.Windows.Forms.Cursors.Default

        End Select

    End Sub

#End Region

#Region "Doppio Click su un elemento della griglia"

    ''' <summary>
    ''' Only a left double click confirms, taking the same path as OK and Enter.
    ''' </summary>
    Private Sub gridRicerca_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            btnOK_Click(sender, e)
        End If
    End Sub

#End Region

#Region "Bottone OK"

    Private Sub btnOK_Click(sender As Object, e As EventArgs)

        ' A non-zero count converts to True, so an empty view does nothing.
        If dvRicerca.Count Then

            Select Case CType(cmbRicercaTipo.SelectedValue, RicercaTipoEnum)

                Case RicercaTipoEnum.Codice
                    ' In Codice mode the row at the last mirrored index of the sorted view is
                    ' returned.
                    Me.RowRicerca = dvRicerca.Item(oldRowSelected).Row

                Case RicercaTipoEnum.Descrizione
                    ' In Descrizione mode the current grid row's Codice text narrows the view to
                    ' that one supplier. For example, "Codice = 123" makes item 0 that supplier's
                    ' row.
                    dvRicerca.RowFilter = "Codice = " & gridRicerca_colCodice.Text
                    If dvRicerca.Count = 0 Then
                        ' If no row matches, the form stays open without a selection.
                        Exit Sub
                    End If
                    Me.RowRicerca = dvRicerca.Item(0).Row

            End Select
            ' RowRicerca holds a DataRow of dtFornitori, so the caller gets the table's row
            ' itself.
            Me.bSeleziona = True
            Me.Close()

        End If

    End Sub

#End Region

#Region "Proprietà"

    ''' <summary>
    ''' Codice to highlight on opening, matched in Form_Load. If no row matches, the selection stays
    ''' where dvRicerca_ListChanged left it.
    ''' </summary>
    Public Property FornitoreEvidenziato As Integer = 0

#End Region

#Region "Campi Pubblici"

    ''' <summary>
    ''' True after OK, double click, Enter or Nuovo. It stays False on Annulla, Escape, Home or any
    ''' other close.
    ''' </summary>
    Public bSeleziona As Boolean = False
    ''' <summary>
    ''' The chosen row, or Nothing when Nuovo was used.
    ''' </summary>
    Public RowRicerca As DataRow

#End Region

End Class
