' Modal dialog that edits the standard visit schedules of one client for one day, shown as rows of
' a grid. The caller sets ConfigurazioniSoftware, VisiteStandard, the two header texts and
' VisualizzaDipendenti before showing it. Form_Load then builds the toolbar and header, defines
' the grid columns (DefinizioneGrid), fills dtGiorniVisita from VisiteStandard (AggiornaGrid) and
' lays everything out (ConfiguraOggetti), in that order. Grid edits are written into
' dtGiorniVisita through a view that hides rows flagged Elimina, so deletion is a soft flag rather
' than a row removal. OK rebuilds VisiteStandard from the table and sets HasSaved; Annulla only
' closes, leaving both as the caller set them.
Option Explicit On
Option Infer Off
Option Strict On

Imports Configurazioni

Public Class Visite_Advanced
    Inherits MyForm

    '##########################################
    '##########################################
    '##########################################
    '########  PROPERTIES
    '##########################################
    '##########################################
    '##########################################
    Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' Read by DefinizioneGrid during Load, so it must be set before the form is shown; when False
    ''' the three employee columns are never added to the grid.
    ''' </summary>
    Property VisualizzaDipendenti As Boolean = False
    ''' <summary>
    ''' Shown in the header and reused, together with Giorno_Descrizione, as the title text passed
    ''' to the employee selection dialog.
    ''' </summary>
    Property Cliente_RagioneSociale As String = String.Empty
    Property Giorno_Descrizione As String = String.Empty

    ''' <summary>
    ''' Input read by AggiornaGrid at load, so it must not be Nothing, because the For Each would
    ''' throw. On OK it is replaced by a new list that also holds rows flagged Elimina.
    ''' </summary>
    Property VisiteStandard As List(Of VisitaStandardClass)
    ''' <summary>
    ''' Becomes True only in btnOK_Click; the caller should read VisiteStandard back only when this
    ''' is True.
    ''' </summary>
    Property HasSaved As Boolean = False

    '##########################################
    '##########################################
    '##########################################
    '########  OGGETTI  
    '##########################################
    '##########################################
    '##########################################

    Private ReadOnly panelDescrizioni As New MyPanel
    Private ReadOnly lblCliente As New MyLabel
    Private ReadOnly txtCliente As New MyLabel
    Private ReadOnly lblGiorno As New MyLabel
    Private ReadOnly txtGiorno As New MyLabel

    '################ GIORNI VISITA ##################################################################
    Private ReadOnly lblGioriniVisita As New MyLabel
    ''' <summary>
    ''' Backing table of the grid. Its columns are created once on the first AggiornaGrid call, and
    ''' it keeps soft-deleted rows that the bound view hides.
    ''' </summary>
    Private dtGiorniVisita As New DataTable
    Private ReadOnly gridGiorniVisita As New MyDataGrid
    Private ReadOnly gridGiorniVisita_colPeriodicita As New MyDataGridTextColumn
    Private ReadOnly gridGiorniVisita_colIDPeriodicitaMesi As New MyDataGridTextColumn
    Private ReadOnly gridGiorniVisita_colPeriodicitaMesiDescrizione As New MyDataGridTextColumn
    ''' <summary>
    ''' Unbound button column; clicking it opens the month selection for the current row.
    ''' </summary>
    Private ReadOnly gridGiorniVisita_colPeriodicitaMesiOpen As New MyDataGridTextColumn
    Private ReadOnly gridGiorniVisita_colOraDa As New MyDataGridTextColumn
    Private ReadOnly gridGiorniVisita_colOraA As New MyDataGridTextColumn
    Private ReadOnly gridGiorniVisita_colDataDa As New MyDataGridTextColumn
    Private ReadOnly gridGiorniVisita_colDataA As New MyDataGridTextColumn
    Private ReadOnly gridGiorniVisita_colDipendentiIDs As New MyDataGridTextColumn
    Private ReadOnly gridGiorniVisita_colDipendenti As New MyDataGridTextColumn
    ''' <summary>
    ''' Unbound button column; clicking it opens the employee selection for the current row.
    ''' </summary>
    Private ReadOnly gridGiorniVisita_colDipendentiBtn As New MyDataGridTextColumn
    ''' <summary>
    ''' Hidden soft-delete flag bound to the Elimina column; the delete button sets it instead of
    ''' removing the row.
    ''' </summary>
    Private ReadOnly gridGiorniVisita_colElimina As New MyDataGridCheckBoxColumn
    Private ReadOnly gridGiorniVisita_colDeleteRow As New MyDataGridDeleteRowColumn

    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton

    ''' <summary>
    ''' Resolves employee IDs to display names. Form_Load gives it ConfigurazioniSoftware before
    ''' AggiornaGrid first uses it.
    ''' </summary>
    Private ReadOnly GestioneDipendenti As New Dipendenti

    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    '##########################################
    '##########################################
    '##########################################
    '########  PROCEDURE COS'ALTRO
    '##########################################
    '##########################################
    '##########################################

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The controls are plain ReadOnly fields without WithEvents, so their handlers are wired
        ' here by hand.
        AddHandler Me.tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler gridGiorniVisita.BeforeColUpdate, AddressOf gridGiorniVisita_BeforeColUpdate
        AddHandler gridGiorniVisita.ButtonClick, AddressOf gridGiorniVisita_ButtonClick
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' Hidden while controls are created and positioned, then shown again at the end of Load.
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")

            Me.Text = .DescrizioniInLingua(1210) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        ' Must come before AggiornaGrid below, which calls GetDipendente_ByID to build the
        ' employee names.
        GestioneDipendenti.ConfigurazioniSoftware = ConfigurazioniSoftware

        'Pulsanti barra Standard
        'TOOLBAR STANDARD
        With Me.tlbStandard
            .Buttons.Add(Me.tlbBtnHelp)

            .ImageList = ConfigurazioniSoftware.imlStandard
            With Me.tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
        End With
        Me.Controls.Add(Me.tlbStandard)

        ' PosizioneRiga stacks the controls: header panel on row 1, title label on row 2, grid on
        ' row 3 (set in DefinizioneGrid) and buttons on row 4.
        Me.panelDescrizioni.PosizioneRiga = 1
        Me.Controls.Add(Me.panelDescrizioni)
        With Me.lblCliente
            .IndiceDescrizione = 1211
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.panelDescrizioni.Controls.Add(Me.lblCliente)
        With Me.txtCliente
            .AutoSize = False
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
            ' Width is a share of the screen width; for example, a 1920 px screen gives a 480 px
            ' client box here and a 192 px day box below.
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.25)
            .PosizioneRiga = Me.lblCliente.PosizioneRiga
            .PosizioneColonna = 2
            .Text = Me.Cliente_RagioneSociale
        End With
        Me.panelDescrizioni.Controls.Add(Me.txtCliente)
        With Me.lblGiorno
            .IndiceDescrizione = 1212
            .PosizioneRiga = Me.lblCliente.PosizioneRiga
            .PosizioneColonna = Me.txtCliente.PosizioneColonna + 1
        End With
        Me.panelDescrizioni.Controls.Add(Me.lblGiorno)
        With Me.txtGiorno
            .AutoSize = False
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.1)
            .PosizioneRiga = Me.lblGiorno.PosizioneRiga
            .PosizioneColonna = Me.lblGiorno.PosizioneColonna + 1
            .Text = Me.Giorno_Descrizione
        End With
        Me.panelDescrizioni.Controls.Add(Me.txtGiorno)

        With lblGioriniVisita
            .AutoSize = False
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
            .Font = New Font("Trebuchet MS", CSng(14 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo), FontStyle.Regular, GraphicsUnit.Point)
            .ForeColor = Color.Blue
            .IndiceDescrizione = 1213
            .PosizioneRiga = Me.panelDescrizioni.PosizioneRiga + 1
        End With
        Me.Controls.Add(lblGioriniVisita)

        ' DefinizioneGrid must run first, because it creates the columns that AggiornaGrid binds
        ' and sets the grid row that the buttons below are placed after.
        DefinizioneGrid()
        AggiornaGrid()

        With btnOK
            .PosizioneRiga = Me.gridGiorniVisita.PosizioneRiga + 1
            .IndiceDescrizione = 47
        End With
        Me.Controls.Add(Me.btnOK)
        With btnAnnulla
            .PosizioneRiga = Me.btnOK.PosizioneRiga
            .IndiceDescrizione = 6
        End With
        Me.Controls.Add(Me.btnAnnulla)

        ' Runs last because it reads the final Left and Width of controls that have already been
        ' added.
        ConfiguraOggetti()

        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Enter is turned into Tab so that pressing Return moves focus to the next control.
    ''' </summary>
    Private Sub Form_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = ChrW(Keys.Return) Then
            SendKeys.Send(vbTab)
        End If
    End Sub

    Private Sub Form_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Italian users get the help's default page; every other language opens the named topic.
        ' The toolbar Help button follows the same rule.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("")
            Else
                ConfigurazioniSoftware.Help_Avvia("Appointment Management")
            End If
            Exit Sub
        End If
    End Sub

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Dispose()
    End Sub

    Private Sub ConfiguraOggetti()

        ' The manual adjustments below run after this call and read the positions and sizes it
        ' leaves.
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        ' Temporary alignment, only so that the panel's right edge can be compared with the
        ' grid's; both are centred again further down.
        Me.panelDescrizioni.Left = Me.gridGiorniVisita.Left

        ' WidthMassimo ends up as the rightmost edge of either the panel or the grid, and the
        ' buttons are right-aligned to it.
        Dim WidthMassimo As Integer = Me.panelDescrizioni.Left + Me.panelDescrizioni.Width
        'Se la griglia occupa più spazio del pannello delle descrizioni, allora uso sempre quello come punto di riferimento
        If Me.gridGiorniVisita.Left + Me.gridGiorniVisita.Width > WidthMassimo Then
            WidthMassimo = Me.gridGiorniVisita.Left + Me.gridGiorniVisita.Width
        End If

        Me.btnAnnulla.Left = WidthMassimo - Me.btnAnnulla.Width

        ' Example: with an edge of 900, buttons 100 wide and a width factor of 1, Annulla.Left is
        ' 800 and OK.Left is 800 - 100 - 30 = 670.
        Me.btnOK.Left = CInt(Me.btnAnnulla.Left - Me.btnOK.Width - (30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))

        ' Continuing the example, the form width becomes 800 + 100 + 20 = 920; the height adds a
        ' scaled 45 below the buttons.
        Me.Width = CInt(Me.btnAnnulla.Left + Me.btnAnnulla.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        Me.Height = CInt(Me.btnAnnulla.Top + Me.btnAnnulla.Height + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo))

        Me.lblGioriniVisita.Left = Me.gridGiorniVisita.Left
        Me.lblGioriniVisita.Width = Me.Width - Me.lblGioriniVisita.Left

        ' Centred in the final form width: a 700-wide panel in a 920-wide form gets a Left of 110.
        ' The buttons are not moved again.
        Me.panelDescrizioni.Left = CInt((Me.Width - Me.panelDescrizioni.Width) / 2)
        Me.gridGiorniVisita.Left = CInt((Me.Width - Me.gridGiorniVisita.Width) / 2)

        ' Places the toolbar's ToolTip object at the right edge of the form.
        Me.tlbStandard.ToolTip.Left = Me.Width - Me.tlbStandard.ToolTip.Width
        Me.tlbStandard.ToolTip.Height = Me.tlbStandard.Height

        MyBase.CenterToScreen()

    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub DefinizioneGrid()

        ' Combo column that stores the periodicity ID while showing its description (see the
        ' ValueItems filled at the end of this method).
        With Me.gridGiorniVisita_colPeriodicita
            .IndiceDescrizione = 1214
            .DataField = "Periodicita"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.12)
        End With

        ' Hidden holder of the comma-separated month numbers. The locked description column next
        ' to it can only change through the month button.
        With Me.gridGiorniVisita_colIDPeriodicitaMesi
            .DataField = "IDPeriodicitaMesi"
            .Visibile = False
        End With

        With Me.gridGiorniVisita_colPeriodicitaMesiDescrizione
            .IndiceDescrizione = 1300
            .DataField = "PeriodicitaMesiDescrizione"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.18)
            .Locked = True
        End With

        With Me.gridGiorniVisita_colPeriodicitaMesiOpen
            .Allineamento = MyDataGridTextColumn.valAllineamento.Center
            .ButtonStyle = True
            .Locked = True
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.03)
        End With

        ' Both hour columns take their selectable values from GlobalOre (filled below).
        With Me.gridGiorniVisita_colOraDa
            .IndiceDescrizione = 901
            .DataField = "OraDa"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.07)
        End With

        With Me.gridGiorniVisita_colOraA
            .IndiceDescrizione = 902
            .DataField = "OraA"
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.07)

        End With

        ' Date columns bound to Date fields; a cell left empty stays DBNull and is skipped when
        ' saving.
        With Me.gridGiorniVisita_colDataDa
            .IndiceDescrizione = 1216
            .DataField = "DataDa"
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = MyDataGridTextColumn.valAllineamento.Center
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.07)

        End With

        With Me.gridGiorniVisita_colDataA
            .IndiceDescrizione = 1217
            .DataField = "DataA"
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = MyDataGridTextColumn.valAllineamento.Center
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.07)

        End With

        ' When employees are hidden, these columns are never configured or added, so the employee
        ' button branch in gridGiorniVisita_ButtonClick can never match.
        If VisualizzaDipendenti = True Then
            With Me.gridGiorniVisita_colDipendentiIDs
                .DataField = "Dipendenti"
                .Visibile = False
            End With

            With Me.gridGiorniVisita_colDipendenti
                .IndiceDescrizione = 936
                .DataField = "DipendentiDescrizione"
                .Width = CInt(My.Computer.Screen.Bounds.Width * 0.22)
                .Locked = True
            End With

            With Me.gridGiorniVisita_colDipendentiBtn
                .Allineamento = MyDataGridTextColumn.valAllineamento.Center
                .ButtonStyle = True
                .Locked = True
                .Width = CInt(My.Computer.Screen.Bounds.Width * 0.03)
            End With
        End If

        With Me.gridGiorniVisita_colElimina
            .DataField = "Elimina"
            .Visibile = False
        End With

        With Me.gridGiorniVisita_colDeleteRow
            .Allineamento = MyDataGridTextColumn.valAllineamento.Center
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.03)
        End With

        With Me.gridGiorniVisita
            .PosizioneRiga = Me.lblGioriniVisita.PosizioneRiga + 1
            .PosizioneColonna = 1

            ' Grid row count is capped at 5.
            .MaxRow = 5

            ' Native row deletion is off; rows are removed only through the delete-button column,
            ' which sets Elimina so the row is kept in the table.
            .AllowDelete = False
            .AllowAddNew = True
            ' The order of Columns.Add is the on-screen column order; the hidden columns still
            ' take their place in it.
            .Columns.Add(gridGiorniVisita_colPeriodicita)
            .Columns.Add(gridGiorniVisita_colIDPeriodicitaMesi)
            .Columns.Add(gridGiorniVisita_colPeriodicitaMesiDescrizione)
            .Columns.Add(gridGiorniVisita_colPeriodicitaMesiOpen)
            .Columns.Add(gridGiorniVisita_colOraDa)
            .Columns.Add(gridGiorniVisita_colOraA)
            .Columns.Add(gridGiorniVisita_colDataDa)
            .Columns.Add(gridGiorniVisita_colDataA)
            If VisualizzaDipendenti = True Then
                .Columns.Add(gridGiorniVisita_colDipendentiIDs)
                .Columns.Add(gridGiorniVisita_colDipendenti)
                .Columns.Add(gridGiorniVisita_colDipendentiBtn)
            End If
            .Columns.Add(gridGiorniVisita_colElimina)
            .Columns.Add(gridGiorniVisita_colDeleteRow)

            ' ButtonAlways draws the icon buttons on every row, not only on the current cell.
            With .Splits(0)
                .DisplayColumns(gridGiorniVisita_colPeriodicitaMesiOpen).ButtonAlways = True
                .DisplayColumns(gridGiorniVisita_colPeriodicitaMesiOpen).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("APRI")

                If VisualizzaDipendenti = True Then
                    .DisplayColumns(gridGiorniVisita_colDipendentiBtn).ButtonAlways = True
                    .DisplayColumns(gridGiorniVisita_colDipendentiBtn).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("APRI")
                End If

                .DisplayColumns(gridGiorniVisita_colDeleteRow).ButtonAlways = True
                .DisplayColumns(gridGiorniVisita_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
            End With
        End With

        Me.Controls.Add(Me.gridGiorniVisita)

        Dim Periodicita As GenericListClass
        Dim VocePeriodicita As C1.Win.C1TrueDBGrid.ValueItem
        ' Value is the ID as a string and DisplayValue is its description; with Translate on, the
        ' cell shows the description while the integer Periodicita field stores the ID.
        For Each Periodicita In ConfigurazioniSoftware.GlobalPeriodicitaVisite
            VocePeriodicita = New C1.Win.C1TrueDBGrid.ValueItem
            VocePeriodicita.Value = Periodicita.ID.ToString
            VocePeriodicita.DisplayValue = Periodicita.Descrizione
            Me.gridGiorniVisita_colPeriodicita.ValueItems.Values.Add(VocePeriodicita)
        Next
        Me.gridGiorniVisita_colPeriodicita.ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.ComboBox
        Me.gridGiorniVisita_colPeriodicita.ValueItems.Translate = True

        ' The same ValueItem instance is added to both hour columns, so OraDa and OraA offer the
        ' same list of GlobalOre keys.
        For Each Ora As GenericListClass In ConfigurazioniSoftware.GlobalOre
            Dim VoceOra As New C1.Win.C1TrueDBGrid.ValueItem
            VoceOra.Value = Ora.Key
            VoceOra.DisplayValue = Ora.Descrizione
            Me.gridGiorniVisita_colOraDa.ValueItems.Values.Add(VoceOra)
            Me.gridGiorniVisita_colOraA.ValueItems.Values.Add(VoceOra)
        Next
        Me.gridGiorniVisita_colOraDa.ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.ComboBox
        Me.gridGiorniVisita_colOraA.ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.ComboBox

    End Sub

    Private Sub AggiornaGrid()
        Dim DVGiorniVisita As DataView

        ' Hidden during the reload and shown again once the new binding is in place.
        Me.gridGiorniVisita.Visible = False
        ' Only the rows are cleared; the schema is built just when the table has no columns, so a
        ' repeated call reuses it.
        Me.dtGiorniVisita.Rows.Clear()
        With dtGiorniVisita.Columns
            If .Count = 0 Then

                .Add("ID", GetType(Integer))
                .Add("Periodicita", GetType(Integer))
                .Add("IDPeriodicitaMesi", GetType(String))
                .Add("PeriodicitaMesiDescrizione", GetType(String))
                .Add("OraDa", GetType(String))
                .Add("OraA", GetType(String))
                .Add("DataDa", GetType(Date))
                .Add("DataA", GetType(Date))
                .Add("Dipendenti", GetType(String))
                .Add("DipendentiDescrizione", GetType(String))
                .Add("Elimina", GetType(Boolean))
            End If
        End With
        For Each Row As VisitaStandardClass In VisiteStandard
            With Me.dtGiorniVisita.Rows.Add

                .Item("ID") = Row.ID
                .Item("Periodicita") = Row.Periodicita
                .Item("IDPeriodicitaMesi") = Row.PeriodicitaMesi
                .Item("PeriodicitaMesiDescrizione") = GetStringaMesi(Row.PeriodicitaMesi)
                .Item("OraDa") = Row.OraDa
                .Item("OraA") = Row.OraA
                ' A Date compared with Nothing is compared with its default value, so unset dates
                ' leave the cell DBNull, which shows as empty in the grid.
                If Row.DataDa <> Nothing Then
                    .Item("DataDa") = Row.DataDa
                End If
                If Row.DataA <> Nothing Then
                    .Item("DataA") = Row.DataA
                End If
                .Item("Elimina") = Row.Elimina
                .Item("Dipendenti") = Row.DipendentiStandard
                .Item("DipendentiDescrizione") = String.Empty
                ' Builds the names from the comma-separated IDs, skipping blank parts; for example
                ' "3,7," gives the name for 3, then ", ", then the name for 7. Each non-blank part
                ' must convert to an integer.
                For Each Dipendente As String In Row.DipendentiStandard.Split(CChar(","))
                    If Dipendente.Trim.Length > 0 Then
                        If .Item("DipendentiDescrizione").ToString.Length > 0 Then
                            .Item("DipendentiDescrizione") = .Item("DipendentiDescrizione").ToString & ", "
                        End If
                        .Item("DipendentiDescrizione") = .Item("DipendentiDescrizione").ToString & GestioneDipendenti.GetDipendente_ByID(CInt(Dipendente)).NomeCompleto
                    End If
                Next
            End With
        Next
        ' Rows are visible only when Elimina is False; flagged rows stay in dtGiorniVisita and are
        ' still returned on OK.
        DVGiorniVisita = New DataView(dtGiorniVisita, "NOT Elimina", String.Empty, DataViewRowState.CurrentRows)
        ' Binding goes through the view, so cell edits and new grid rows land in dtGiorniVisita.
        Me.gridGiorniVisita.SetDataBinding(DVGiorniVisita, String.Empty, True)

        Me.gridGiorniVisita.Visible = True
    End Sub

    ''' <summary>
    ''' Turns a comma-separated list of month numbers into localized month names joined by ", ", or
    ''' into description 1082 when the list is empty.
    ''' </summary>
    Private Function GetStringaMesi(ByVal PeriodicitaMesi As String) As String
        GetStringaMesi = String.Empty
        If PeriodicitaMesi.Length = 0 Then
            GetStringaMesi = ConfigurazioniSoftware.DescrizioniInLingua(1082)
        Else
            For Each mese As String In PeriodicitaMesi.Split(CChar(","))
                If mese.TrimEnd.Length > 0 Then
                    ' Each non-blank part must parse as an integer. Every name is followed by ",
                    ' ", which is trimmed after the loop; for example "1,6" builds "name1, name6,
                    ' " and then loses its last two characters.
                    GetStringaMesi = GetStringaMesi & ConfigurazioniSoftware.FindMonthName(Integer.Parse(mese)) & ", "
                End If
            Next
            GetStringaMesi = GetStringaMesi.Remove(GetStringaMesi.Length - 2, 2)
        End If

    End Function

    Private Sub tlbStandard_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        ' Dispatches on the button's Tag; only HELP is handled, with the same language rule as the
        ' Help key.
        Dim VoceToolbar As String = e.Button.Tag.ToString

        Select Case VoceToolbar
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Appointment Management")
                End If
        End Select

    End Sub

    Private Sub gridGiorniVisita_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs)
        ' A new row starts with a null Elimina, which would not satisfy the view's "NOT Elimina"
        ' filter; choosing a periodicity sets it False so the row stays listed.
        If e.Column.DataColumn Is Me.gridGiorniVisita_colPeriodicita Then
            Me.gridGiorniVisita_colElimina.Value = False
        End If
    End Sub

    Private Sub gridGiorniVisita_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs)
        ' Buttons do nothing on the new row that is still being added or on a row without a
        ' periodicity, so they act only on rows that will be saved.
        If Me.gridGiorniVisita.AddNewMode = C1.Win.C1TrueDBGrid.AddNewModeEnum.AddNewCurrent OrElse Me.gridGiorniVisita_colPeriodicita.Text.Length = 0 Then
            Exit Sub
        End If
        If e.Column.DataColumn Is Me.gridGiorniVisita_colDipendentiBtn Then
            'APRE FORM DI SCELTA DIPENDENTI
            Dim DipendentiSeleziona As New DipendentiSeleziona

            DipendentiSeleziona.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
            ' The current comma-separated IDs are passed in so the dialog can start from them.
            DipendentiSeleziona.DipendentiStandard = Me.gridGiorniVisita_colDipendentiIDs.Text
            DipendentiSeleziona.ClienteRagioneSociale = Me.Cliente_RagioneSociale & " (" & Me.Giorno_Descrizione & ")"

            DipendentiSeleziona.ShowDialog()

            ' The ID list is taken back from the dialog however it was closed, and the name column
            ' is rebuilt with the same joining rule as AggiornaGrid.
            Me.gridGiorniVisita_colDipendentiIDs.Text = DipendentiSeleziona.DipendentiStandard
            Me.gridGiorniVisita_colDipendenti.Text = String.Empty
            For Each DipendenteID As String In DipendentiSeleziona.DipendentiStandard.Split(CChar(","))
                If DipendenteID.Trim.Length > 0 Then
                    If Me.gridGiorniVisita_colDipendenti.Text.Length > 0 Then
                        Me.gridGiorniVisita_colDipendenti.Text = Me.gridGiorniVisita_colDipendenti.Text & ", "
                    End If
                    Me.gridGiorniVisita_colDipendenti.Text = Me.gridGiorniVisita_colDipendenti.Text & GestioneDipendenti.GetDipendente_ByID(CInt(DipendenteID)).NomeCompleto
                End If
            Next
            DipendentiSeleziona.Dispose()
            DipendentiSeleziona = Nothing
            Exit Sub
        End If
        If e.Column.DataColumn Is Me.gridGiorniVisita_colPeriodicitaMesiOpen Then
            'APRE FORM DI SCELTA MESI PERIODICITA
            Dim FormMesi As New Visite_Advanced_Mesi

            FormMesi.ConfigurazioniSoftware = Me.ConfigurazioniSoftware

            ' The month list is passed only when the cell holds a value; otherwise the dialog
            ' keeps its own default.
            If Me.gridGiorniVisita_colIDPeriodicitaMesi.Value IsNot Nothing Then
                FormMesi.MesiIntervento = Me.gridGiorniVisita_colIDPeriodicitaMesi.Value.ToString
            End If
            FormMesi.ShowDialog()
            ' Both the month IDs and their description change only when the dialog reports a
            ' confirmed selection.
            If FormMesi.bSeleziona = True Then
                Me.gridGiorniVisita_colIDPeriodicitaMesi.Value = FormMesi.MesiIntervento
                Me.gridGiorniVisita_colPeriodicitaMesiDescrizione.Value = GetStringaMesi(FormMesi.MesiIntervento)
            End If
            FormMesi.Dispose()
            FormMesi = Nothing

            Exit Sub
        End If
        If e.Column.DataColumn Is Me.gridGiorniVisita_colDeleteRow Then
            ' The current marquee style is saved so the whole row can be highlighted during the
            ' confirmation and the style restored afterwards.
            Dim MarqueeStyle As C1.Win.C1TrueDBGrid.MarqueeEnum = Me.gridGiorniVisita.MarqueeStyle
            Me.gridGiorniVisita.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
            ' The question defaults to the second button, No; only Yes sets the flag.
            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.EliminaRigaGrid), String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                Me.gridGiorniVisita_colElimina.Value = True
            End If
            Me.gridGiorniVisita.MarqueeStyle = MarqueeStyle
            ' Commits the flag to the table so the view's filter hides the row at once.
            Me.gridGiorniVisita.UpdateData()
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Cursor = Cursors.WaitCursor
        ' Commits any cell still being edited before the table is read.
        Me.gridGiorniVisita.UpdateData()
        Me.dtGiorniVisita.AcceptChanges()

        Me.VisiteStandard = New List(Of VisitaStandardClass)
        ' Reads the table, not the view, so rows flagged Elimina are also returned, with Elimina
        ' True.
        For Each Row As DataRow In Me.dtGiorniVisita.Rows
            Dim VisitaStandard As New VisitaStandardClass
            With Row
                ' Rows added in the grid have no ID, so their ID keeps the class default.
                If .Item("ID") IsNot DBNull.Value Then
                    VisitaStandard.ID = CInt(.Item("ID"))
                End If
                ' A row with no periodicity is dropped entirely, together with any hours, dates or
                ' employees typed into it.
                If .Item("Periodicita") Is DBNull.Value Then
                    Continue For
                End If
                VisitaStandard.Periodicita = CInt(.Item("Periodicita"))
                If .Item("IDPeriodicitaMesi") IsNot DBNull.Value Then
                    VisitaStandard.PeriodicitaMesi = .Item("IDPeriodicitaMesi").ToString
                End If
                ' Empty hours default to the full day, "00:00" to "23:30".
                If .Item("OraDa") Is DBNull.Value OrElse .Item("OraDa").ToString.Length = 0 Then
                    VisitaStandard.OraDa = "00:00"
                Else
                    VisitaStandard.OraDa = .Item("OraDa").ToString
                End If
                If .Item("OraA") Is DBNull.Value OrElse .Item("OraA").ToString.Length = 0 Then
                    VisitaStandard.OraA = "23:30"
                Else
                    VisitaStandard.OraA = .Item("OraA").ToString
                End If
                If .Item("DataDa") IsNot DBNull.Value Then
                    VisitaStandard.DataDa = CDate(.Item("DataDa"))
                End If
                If .Item("DataA") IsNot DBNull.Value Then
                    VisitaStandard.DataA = CDate(.Item("DataA"))
                End If
                If .Item("Dipendenti") IsNot DBNull.Value Then
                    VisitaStandard.DipendentiStandard = .Item("Dipendenti").ToString
                End If
                If .Item("Elimina") IsNot DBNull.Value Then
                    VisitaStandard.Elimina = CBool(.Item("Elimina"))
                End If
            End With
            Me.VisiteStandard.Add(VisitaStandard)
        Next

        ' Marks the result as confirmed for the caller before the form closes.
        Me.HasSaved = True

        Me.Cursor = Cursors.Default
        Me.Close()

    End Sub
End Class
