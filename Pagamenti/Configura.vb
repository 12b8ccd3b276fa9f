' Edits payment configurations. Each record has a description, a payment type and a grid of
' instalment rows, and each row holds a percentage, a number of days, a due-date type and optional
' extra days. Form_Load builds the toolbar, the fields and the grid with the
' ConfigurazioniSoftware helpers, then sends every button click and shortcut key to
' FunzioniToolbar, which acts on a string code. A hidden combo bound to the list from
' GestionePagamentiConfigura.Load is the navigation cursor: its SelectedIndex is the current
' position, RowPagamentoConfigura is the DataRow on screen and txtCodice holds its ID. Both public
' fields must be set before the form loads, because Form_Load uses them straight away.
Option Explicit On

Imports Configurazioni
Imports Configurazioni.MyDataGridTextColumn
Imports DevComponents.DotNetBar
Imports C1.Win.C1TrueDBGrid
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing
Imports Ricerca

''' <summary>
''' Single-record editor. Grid edits set bModifica, and FunzioniToolbar asks for confirmation before
''' leaving a modified record.
''' </summary>
Public Class Configura

    ''' <summary>
    ''' Supplies translated strings by numeric index, toolbar images, shortcut key constants, layout
    ''' and the clear/fill routines (AzzeraForm, RiempiForm) used on every record change.
    ''' </summary>
    Public WithEvents ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

    '### Componenti form
    Private ReadOnly txtCodice As New MyNumericBox
    ''' <summary>
    ''' In Visual Basic each name in a `Dim a, b As New T` declaration gets its own instance, so
    ''' these are two separate labels.
    ''' </summary>
    Private ReadOnly lblDescrizione, lblTipoPagamento As New MyLabel
    Private ReadOnly txtDescrizione As New MyTextBox
    Private ReadOnly cmbTipoPagamento As New MyComboBox
    ''' <summary>
    ''' Not ReadOnly because AggiornaGrid replaces it with a new table whenever a record is shown.
    ''' SALVA reads the instalment rows back from this table.
    ''' </summary>
    Private dtPagamentiGrid As New DataTable
    Private ReadOnly gridPagamenti As New MyDataGrid
    ''' <summary>
    ''' The DataField of each column matches a column name that AggiornaGrid creates in
    ''' dtPagamentiGrid. SetDataBinding depends on this match to show the values.
    ''' </summary>
    Private ReadOnly gridPagamenti_colPercentuale As New MyDataGridNumericColumn, gridPagamenti_colGiorni As New MyDataGridNumericColumn, gridPagamenti_colTipoScadenza As New MyDataGridTextColumn, gridPagamenti_colDeleteRow As New MyDataGridDeleteRowColumn, gridPagamenti_colGiorniAggiuntivi As New MyDataGridNumericColumn

    '### ToolbarStandard
    Private ReadOnly tlbStandard As New MyBubbleBar, tlbBtnNuovo As New MyBubbleBarButton, tlbBtnSalva As New MyBubbleBarButton, tlbBtnAbbandona As New MyBubbleBarButton, tlbBtnElimina As New MyBubbleBarButton, tlbBtnHelp As New MyBubbleBarButton, tlbBtnHome As New MyBubbleBarButton

    '### POSIZIONE PAGAMENTI
    Private RowPagamentoConfigura As DataRow
    ''' <summary>
    ''' Never shown. Its item list comes from Load(False) with ID as both display and value. SALVA
    ''' and the search set its Text to an ID to move the cursor to that record.
    ''' </summary>
    Private ReadOnly cmbPagamentiConfiguraMuovi As New ComboBox

    ''' <summary>
    ''' Data access for the configurations. Its dtArchivio row count decides whether the form starts
    ''' on a blank record or on the first one, and whether navigation does anything.
    ''' </summary>
    Public GestionePagamentiConfigura As Configurazioni.PagamentiConfigura
    ''' <summary>
    ''' Set to True only by the grid's BeforeColUpdate handler. Changes to the description or the
    ''' type combo alone do not set it, so they bring no prompt.
    ''' </summary>
    Private bModifica As Boolean

    ''' <summary>
    ''' Closes the form. The Home toolbar button shares its click handler.
    ''' </summary>
    Private ReadOnly btnAnnulla As New MyButton

#Region "Inizializzazione maschera"

    ''' <summary>
    ''' Builds the whole form in a fixed order: toolbar, fields, hidden cursor combo, grid, close
    ''' button, layout. It then opens either a blank record or the first stored one.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        AddHandler gridPagamenti.KeyPress, AddressOf gridPagamenti_KeyPress
        AddHandler gridPagamenti.BeforeColUpdate, AddressOf gridPagamenti_BeforeColUpdate
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' Kept hidden while controls are added and sized, then shown at the end.
        Me.Visible = False

        With Me.ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            ' Window title: description 942, followed in parentheses by the translated "version"
            ' word and the application version.
            Me.Text = .DescrizioniInLingua(942) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        ' Every toolbar button follows the same pattern: the tooltip is the translated label plus
        ' its shortcut key name in parentheses, the image comes from ToolbarImageList, and the
        ' click sends one code to FunzioniToolbar.
        tlbBtnHelp.TooltipText = Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.StandardDescriptions.Help) & " (" & Me.ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        tlbBtnHelp.Image = Me.ConfigurazioniSoftware.ToolbarImageList("HELP")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnHelp)
        AddHandler tlbBtnHelp.Click, AddressOf tlbBtnHelp_Click

        tlbBtnNuovo.TooltipText = Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.StandardDescriptions.Nuovo) & " (" & Me.ConfigurazioniSoftware.Constants.Key.Nuovo.ToString & ")"
        tlbBtnNuovo.Image = Me.ConfigurazioniSoftware.ToolbarImageList("NUOVO")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnNuovo)
        AddHandler tlbBtnNuovo.Click, AddressOf tlbBtnNuovo_Click

        tlbBtnSalva.TooltipText = Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.StandardDescriptions.Salva) & " (" & Me.ConfigurazioniSoftware.Constants.Key.Salva.ToString & ")"
        tlbBtnSalva.Image = Me.ConfigurazioniSoftware.ToolbarImageList("SALVA")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnSalva)
        AddHandler tlbBtnSalva.Click, AddressOf tlbBtnSalva_Click

        tlbBtnAbbandona.TooltipText = Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.StandardDescriptions.Abbandona) & " (" & Me.ConfigurazioniSoftware.Constants.Key.Abbandona.ToString & ")"
        tlbBtnAbbandona.Image = Me.ConfigurazioniSoftware.ToolbarImageList("ABBANDONA")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnAbbandona)
        AddHandler tlbBtnAbbandona.Click, AddressOf tlbBtnAbbandona_Click

        tlbBtnElimina.TooltipText = Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.StandardDescriptions.Elimina) & " (" & Me.ConfigurazioniSoftware.Constants.Key.Elimina.ToString & ")"
        tlbBtnElimina.Image = Me.ConfigurazioniSoftware.ToolbarImageList("ELIMINA")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnElimina)
        AddHandler tlbBtnElimina.Click, AddressOf tlbBtnElimina_Click

        ' The Home button gets a tooltip with no key name, and its click goes to btnAnnulla_Click,
        ' so it closes the form.
        tlbBtnHome.TooltipText = Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
        tlbBtnHome.Image = Me.ConfigurazioniSoftware.ToolbarImageList("HOME")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnHome)
        AddHandler tlbBtnHome.Click, AddressOf btnAnnulla_Click

        ' Creates tlbBtnPrimo, tlbBtnPrecedente, tlbBtnSuccessivo, tlbBtnUltimo and tlbBtnTrova.
        ' The handlers below can only be attached after this call.
        tlbStandard.CreateMovingButtons(Me.ConfigurazioniSoftware)

        AddHandler tlbStandard.tlbBtnPrimo.Click, AddressOf tlbBtnPrimo_Click
        AddHandler tlbStandard.tlbBtnPrecedente.Click, AddressOf tlbBtnPrecedente_Click
        AddHandler tlbStandard.tlbBtnSuccessivo.Click, AddressOf tlbBtnSuccessivo_Click
        AddHandler tlbStandard.tlbBtnUltimo.Click, AddressOf tlbBtnUltimo_Click
        AddHandler tlbStandard.tlbBtnTrova.Click, AddressOf tlbBtnTrova_Click
        Me.Controls.Add(tlbStandard)

        '###Componenti maschera
        With Me.txtCodice
            ' Hidden ID holder. AggiornaGrid, SALVA, ABBANDONA and ELIMINA read the current
            ' record's ID from its Text; an empty Text means a new, unsaved record.
            .DataField = "ID"
            .Visible = False
        End With
        Me.Controls.Add(Me.txtCodice)

        With Me.lblDescrizione
            ' Labels take their text from a description index. Controls are placed by row and
            ' column, and each following control takes the next column on the same row.
            .IndiceDescrizione = 943
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(Me.lblDescrizione)

        With Me.txtDescrizione
            .PosizioneRiga = Me.lblDescrizione.PosizioneRiga
            .PosizioneColonna = Me.lblDescrizione.PosizioneColonna + 1
            .DataField = "Descrizione"
            .Definisci_MaxLenght(100)
            ' Width is 30% of the primary screen width. For example, a 1920-pixel screen gives
            ' 576.
            .Width = My.Computer.Screen.Bounds.Width * 0.3
        End With
        Me.Controls.Add(Me.txtDescrizione)

        With Me.lblTipoPagamento
            .IndiceDescrizione = 1327
            .PosizioneRiga = Me.lblDescrizione.PosizioneRiga
            .PosizioneColonna = Me.txtDescrizione.PosizioneColonna + 1
        End With
        Me.Controls.Add(Me.lblTipoPagamento)

        With Me.cmbTipoPagamento
            .PosizioneRiga = Me.lblTipoPagamento.PosizioneRiga
            .PosizioneColonna = Me.lblTipoPagamento.PosizioneColonna + 1
            ' DropDownList lets the user pick only listed payment types. SelectedValue then
            ' matches the Key of an item in GlobalPagamentiTipo.
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = My.Computer.Screen.Bounds.Width * 0.1
        End With
        Me.Controls.Add(Me.cmbTipoPagamento)
        ' DisplayMember and ValueMember are set before DataSource, so the binding uses them from
        ' the start.
        Me.cmbTipoPagamento.DisplayMember = "Descrizione"
        Me.cmbTipoPagamento.ValueMember = "Key"
        Me.cmbTipoPagamento.DataSource = Me.ConfigurazioniSoftware.GlobalPagamentiTipo

        '### Combo posizione corrente
        With Me.cmbPagamentiConfiguraMuovi
            ' Placed off-screen and made invisible. It works only as a positional cursor over the
            ' record IDs.
            .Top = -1000
            .Left = -1000
            .Visible = False
        End With
        Me.Controls.Add(cmbPagamentiConfiguraMuovi)
        cmbPagamentiConfiguraMuovi.DisplayMember = "ID"
        cmbPagamentiConfiguraMuovi.ValueMember = "ID"
        cmbPagamentiConfiguraMuovi.DataSource = Me.GestionePagamentiConfigura.Load(False)

        '### GRID
        DefinizioneGrid()

        With Me.btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = Me.gridPagamenti.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnAnnulla)

        ' Runs after every control is added, because it sizes the form from btnAnnulla's final
        ' position.
        ConfiguraOggetti()

        ' An empty archive opens a blank record, otherwise the first record.
        If Me.GestionePagamentiConfigura.dtArchivio.Rows.Count = 0 Then
            FunzioniToolbar("NUOVO")
        Else
            FunzioniToolbar("PRIMO")
        End If

        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Enter moves focus to the next control by sending a Tab keystroke.
    ''' </summary>
    Private Sub Form_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            SendKeys.Send(vbTab)
        End If
    End Sub

    ''' <summary>
    ''' Shortcut keys map to the same codes as the toolbar buttons, so a key and its button behave
    ''' the same. The search key sends TROVA.
    ''' </summary>
    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        With Me.ConfigurazioniSoftware.Constants

            If e.KeyCode = .Key.Help Then
                FunzioniToolbar("HELP")
            ElseIf e.KeyCode = .Key.Nuovo Then
                FunzioniToolbar("NUOVO")
            ElseIf e.KeyCode = .Key.Salva Then
                FunzioniToolbar("SALVA")
            ElseIf e.KeyCode = .Key.Abbandona Then
                FunzioniToolbar("ABBANDONA")
            ElseIf e.KeyCode = .Key.Elimina Then
                FunzioniToolbar("ELIMINA")
            ElseIf e.KeyCode = .Key.Ricerca Then
                FunzioniToolbar("TROVA")
            End If

        End With

    End Sub

    ''' <summary>
    ''' With unsaved grid edits, asks for confirmation with No as the default button. No cancels the
    ''' close; any other answer, or no pending edits, disposes the form.
    ''' </summary>
    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        If Me.bModifica = True Then
            If MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & Me.ConfigurazioniSoftware.DescrizioniInLingua(113), Me.ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                e.Cancel = True
            Else : Me.Dispose()
            End If
        Else : Me.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Applies the standard layout, aligns btnAnnulla's right edge with the grid's, then sizes the
    ''' form around the button. For example, a grid at Left 10 and Width 600 with an 80-wide button
    ''' puts the button at 530 and makes the form 610 plus 20 scaled units wide. The toolbar tooltip
    ''' is then anchored to the right edge, and the form is centred.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        Me.ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)
        Me.btnAnnulla.Left = Me.gridPagamenti.Left + Me.gridPagamenti.Width - Me.btnAnnulla.Width

        Me.Width = Me.btnAnnulla.Left + Me.btnAnnulla.Width + 20 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = Me.btnAnnulla.Top + Me.btnAnnulla.Height + 45 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        Me.tlbStandard.ToolTip.Left = Me.Width - Me.tlbStandard.ToolTip.Width
        Me.tlbStandard.ToolTip.Height = Me.tlbStandard.Height
        Me.CenterToScreen()

    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Defines the four data columns and the delete column, binds them to the grid and builds the
    ''' item list for the due-date type column.
    ''' </summary>
    Private Sub DefinizioneGrid()

        With Me.gridPagamenti_colPercentuale
            .IndiceDescrizione = 944
            .DataField = "Percentuale"
            .Allineamento = valAllineamento.Destra
            ' Percentage is the only column with 2 in the last argument. It is also the only
            ' Double column in dtPagamentiGrid; the others are Integer.
            .Definisci_Limiti(100, 0, 2)
            .Width = My.Computer.Screen.Bounds.Width * 0.15
        End With

        With Me.gridPagamenti_colGiorni
            .IndiceDescrizione = 945
            .DataField = "Giorni"
            .Definisci_Limiti(365, 0, 0)
            .Width = My.Computer.Screen.Bounds.Width * 0.12
        End With

        With Me.gridPagamenti_colTipoScadenza
            .IndiceDescrizione = 946
            .DataField = "Tipo"
            .Width = My.Computer.Screen.Bounds.Width * 0.3
        End With

        With Me.gridPagamenti_colGiorniAggiuntivi
            .IndiceDescrizione = 960
            .DataField = "GiorniAggiuntivi"
            .Definisci_Limiti(30, 0, 0)
            .Width = My.Computer.Screen.Bounds.Width * 0.12
        End With

        With Me.gridPagamenti_colDeleteRow
            .Allineamento = valAllineamento.Centro
            ' The fixed width is multiplied by the screen scale factor, like the margins in
            ' ConfiguraOggetti.
            .Width = 30 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With

        With Me.gridPagamenti
            .PosizioneRiga = Me.lblDescrizione.PosizioneRiga + 1
            .PosizioneColonna = 1
            .MaxRow = 15
            ' The grid allows new rows and deletions. Deleted rows are dropped by AcceptChanges in
            ' SALVA before the rows are read.
            .AllowDelete = True
            .AllowAddNew = True
            .Columns.Add(Me.gridPagamenti_colPercentuale)
            .Columns.Add(Me.gridPagamenti_colGiorni)
            .Columns.Add(Me.gridPagamenti_colTipoScadenza)
            .Columns.Add(Me.gridPagamenti_colGiorniAggiuntivi)
            .Columns.Add(Me.gridPagamenti_colDeleteRow)
            ' The delete column always shows its button with the ELIMINA image, not only when the
            ' cell is focused.
            .Splits(0).DisplayColumns(Me.gridPagamenti_colDeleteRow).ButtonAlways = True
            .Splits(0).DisplayColumns(Me.gridPagamenti_colDeleteRow).Style.ForegroundImage = Me.ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
        End With
        Me.Controls.Add(Me.gridPagamenti)

        ' The Tipo column offers two choices, values "0" and "1", shown as descriptions 947 and
        ' 948. With Translate set, the grid shows the description but keeps the value underneath.
        Dim vi As New C1.Win.C1TrueDBGrid.ValueItem
        vi.Value = 0.ToString
        vi.DisplayValue = Me.ConfigurazioniSoftware.DescrizioniInLingua(947)
        Me.gridPagamenti_colTipoScadenza.ValueItems.Values.Add(vi)
        vi = New C1.Win.C1TrueDBGrid.ValueItem
        vi.Value = 1.ToString
        vi.DisplayValue = Me.ConfigurazioniSoftware.DescrizioniInLingua(948)
        Me.gridPagamenti_colTipoScadenza.ValueItems.Values.Add(vi)
        Me.gridPagamenti_colTipoScadenza.ValueItems.Presentation = PresentationEnum.ComboBox
        Me.gridPagamenti_colTipoScadenza.ValueItems.Translate = True

    End Sub

    ''' <summary>
    ''' In the Tipo column a typed character is replaced, so typing cannot enter text there and
    ''' values come only from the combo list.
    ''' </summary>
    Private Sub gridPagamenti_KeyPress(sender As Object, e As KeyPressEventArgs)
        If DirectCast(sender, MyDataGrid).Columns(DirectCast(sender, MyDataGrid).Col) Is Me.gridPagamenti_colTipoScadenza Then e.KeyChar = String.Empty
    End Sub

    ''' <summary>
    ''' Any committed cell change marks the record as modified.
    ''' </summary>
    Private Sub gridPagamenti_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs)
        Me.bModifica = True
    End Sub

    ''' <summary>
    ''' Rebuilds dtPagamentiGrid from the stored detail of the record whose ID is in txtCodice. An
    ''' empty code gives an empty table, ready for a new record. The grid is hidden during the
    ''' rebuild.
    ''' </summary>
    Private Sub AggiornaGrid()

        Me.Cursor = Cursors.WaitCursor
        Me.gridPagamenti.Visible = False
        Me.dtPagamentiGrid.Rows.Clear()
        Me.dtPagamentiGrid.Columns.Clear()
        ' Replaces the table with a new one rather than reusing it, so the column types are
        ' defined again each time.
        Me.dtPagamentiGrid = New DataTable

        With Me.dtPagamentiGrid.Columns
            .Add("Percentuale", GetType(Double))
            .Add("Giorni", GetType(Integer))
            .Add("Tipo", GetType(Integer))
            .Add("GiorniAggiuntivi", GetType(Integer))
        End With

        If Me.txtCodice.Text.Length > 0 Then
            ' CInt converts the code text. The record is looked up by ID, and each of its detail
            ' items becomes one grid row.
            With Me.GestionePagamentiConfigura.GetPagamentoConfigura_ByID(CInt(Me.txtCodice.Text))
                For Each Dett As PagamentoConfiguraDettaglioClass In .Dettaglio
                    With Me.dtPagamentiGrid.Rows.Add
                        .Item("Percentuale") = Dett.Percentuale
                        .Item("Giorni") = Dett.Giorni
                        .Item("Tipo") = Dett.Tipo
                        .Item("GiorniAggiuntivi") = Dett.GiorniAggiuntivi
                    End With
                Next
            End With
        End If

        ' The final True argument keeps the columns defined in DefinizioneGrid rather than
        ' generating them from the table, so labels, limits and value items stay in place.
        Me.gridPagamenti.SetDataBinding(Me.dtPagamentiGrid, String.Empty, True)
        Me.gridPagamenti.Visible = True
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Each toolbar handler forwards one code to FunzioniToolbar, using the same codes as
    ''' Form_KeyDown.
    ''' </summary>
    Private Sub tlbBtnHelp_Click(sender As Object, e As EventArgs)
        FunzioniToolbar("HELP")
    End Sub

    Private Sub tlbBtnNuovo_Click(sender As Object, e As EventArgs)
        FunzioniToolbar("NUOVO")
    End Sub

    Private Sub tlbBtnSalva_Click(sender As Object, e As EventArgs)
        FunzioniToolbar("SALVA")
    End Sub

    Private Sub tlbBtnAbbandona_Click(sender As Object, e As EventArgs)
        FunzioniToolbar("ABBANDONA")
    End Sub

    Private Sub tlbBtnElimina_Click(sender As Object, e As EventArgs)
        FunzioniToolbar("ELIMINA")
    End Sub

    Private Sub tlbBtnPrimo_Click(sender As Object, e As EventArgs)
        FunzioniToolbar("PRIMO")
    End Sub

    Private Sub tlbBtnPrecedente_Click(sender As Object, e As EventArgs)
        FunzioniToolbar("PRECEDENTE")
    End Sub

    Private Sub tlbBtnSuccessivo_Click(sender As Object, e As EventArgs)
        FunzioniToolbar("SUCCESSIVO")
    End Sub

    Private Sub tlbBtnUltimo_Click(sender As Object, e As EventArgs)
        FunzioniToolbar("ULTIMO")
    End Sub

    Private Sub tlbBtnTrova_Click(sender As Object, e As EventArgs)
        FunzioniToolbar("TROVA")
    End Sub

#End Region

    ''' <summary>
    ''' Central command dispatcher. An unknown code does nothing. Navigation, NUOVO and TROVA ask to
    ''' discard pending grid edits first; PRIMO, PRECEDENTE, SUCCESSIVO and ULTIMO show that prompt
    ''' only when bModifica is True, through OrElse/AndAlso short-circuiting.
    ''' </summary>
    Private Sub FunzioniToolbar(CodiceFunzione As String)

        Select Case CodiceFunzione

            Case "HELP"

                If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    Me.ConfigurazioniSoftware.Help_Avvia("")
                Else : Me.ConfigurazioniSoftware.Help_Avvia("")
                End If

            Case "NUOVO"

                ' Default button No. Answering No keeps the current record and its edits.
                If Me.bModifica = True Then
                    If MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & Me.ConfigurazioniSoftware.DescrizioniInLingua(113), Me.ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                        Exit Select
                    End If
                End If

                Me.Cursor = Cursors.WaitCursor
                Me.ConfigurazioniSoftware.AzzeraForm(Me)
                Me.txtCodice.Text = String.Empty
                ' Preselects the payment type whose Key is "MP05". AggiornaGrid then shows an
                ' empty grid because the code was just cleared.
                Me.cmbTipoPagamento.SelectedValue = "MP05"
                AggiornaGrid()
                Me.bModifica = False
                Me.Cursor = Cursors.Default

            Case "SALVA"

                Me.Cursor = Cursors.WaitCursor

                ' A new record has no code, so "0" is used. This lets Integer.Parse succeed, and
                ' Save receives ID 0.
                If Me.txtCodice.Text.Length = 0 Then Me.txtCodice.Text = "0"

                ' UpdateData commits the cell being edited. AcceptChanges then removes rows marked
                ' deleted; reading Item on a deleted row would throw in the loop below.
                Me.gridPagamenti.UpdateData()
                dtPagamentiGrid.AcceptChanges()

                Dim objPagamento As New PagamentoConfiguraClass
                With Me.GestionePagamentiConfigura
                    objPagamento.ID = Integer.Parse(Me.txtCodice.Text)
                    objPagamento.Descrizione = Me.txtDescrizione.Text.Trim
                    objPagamento.PagamentoTipo = Me.cmbTipoPagamento.SelectedValue.ToString
                    Dim PercentualeTotale As Double = 0
                    For Each rig As DataRow In dtPagamentiGrid.Rows

                        ' Rows missing a percentage, days or type are skipped. GiorniAggiuntivi is
                        ' optional and stays at the class default when blank.
                        If Not rig.Item("Percentuale") Is DBNull.Value AndAlso Not rig.Item("Giorni") Is DBNull.Value AndAlso Not rig.Item("Tipo") Is DBNull.Value Then
                            Dim newDetail = New PagamentoConfiguraDettaglioClass
                            newDetail.Percentuale = DirectCast(rig.Item("Percentuale"), Double)
                            newDetail.Giorni = DirectCast(rig.Item("Giorni"), Integer)
                            newDetail.Tipo = DirectCast(rig.Item("Tipo"), TipoScadenzaConfigura)
                            If Not rig.Item("GiorniAggiuntivi") Is DBNull.Value Then newDetail.GiorniAggiuntivi = DirectCast(rig.Item("GiorniAggiuntivi"), Integer)
                            objPagamento.Dettaglio.Add(newDetail)
                            PercentualeTotale = PercentualeTotale + newDetail.Percentuale
                        End If

                    Next
                    ' The saved percentages must total 100 after rounding to 2 decimals. For
                    ' example, 33.33 + 33.33 + 33.34 = 100.00 passes, while 3 × 33.33 = 99.99 is
                    ' refused with message 262. A grid with no complete rows totals 0 and is also
                    ' refused. A refusal leaves nothing saved and keeps the edits on screen.
                    If Math.Round(PercentualeTotale, 2) <> 100 Then
                        MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(262), Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Me.Cursor = Cursors.Default
                        Exit Select
                    End If

                    .Save(objPagamento)
                End With

                '### LOAD E FOCALIZZAZIONE ELEMENTO CORRENTE
                Me.cmbPagamentiConfiguraMuovi.DataSource = Me.GestionePagamentiConfigura.Load(False)
                ' After Save the cursor list is reloaded and moved to objPagamento.ID by Text.
                ' RowPagamentoConfigura is refreshed, so a later ABBANDONA restores the saved
                ' values.
                Me.cmbPagamentiConfiguraMuovi.Text = objPagamento.ID.ToString
                Me.txtCodice.Text = objPagamento.ID.ToString
                Me.RowPagamentoConfigura = Me.GestionePagamentiConfigura.GetPagamentoConfiguraRow(objPagamento.ID)

                ' The modified flag is cleared only after a successful save.
                Me.bModifica = False
                Me.Cursor = Cursors.Default

            Case "ABBANDONA"

                ' Discards edits without asking. The code check runs after AzzeraForm: a non-empty
                ' code refills the fields from RowPagamentoConfigura, and AggiornaGrid reloads
                ' that record's saved rows.
                Me.Cursor = Cursors.WaitCursor

                Me.ConfigurazioniSoftware.AzzeraForm(Me)

                If Me.txtCodice.Text.Length > 0 Then
                    Me.ConfigurazioniSoftware.RiempiForm(Me, Me.RowPagamentoConfigura)
                Else : Me.txtCodice.Text = String.Empty
                End If

                AggiornaGrid()
                Me.bModifica = False
                Me.Cursor = Cursors.Default

            Case "ELIMINA"

                ' Acts only when a record has a code and the user answers Yes; No is the default
                ' button.
                If Me.txtCodice.Text.Trim.Length <> 0 AndAlso MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(233) & Environment.NewLine & Me.txtDescrizione.Text.Trim & " ?", Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then

                    Me.Cursor = Cursors.WaitCursor

                    ' Removes the row from the in-memory archive, deletes the configuration by ID,
                    ' saves the table, then reloads the cursor list so it no longer contains the
                    ' ID.
                    Me.GestionePagamentiConfigura.dtArchivio.Rows.Remove(Me.RowPagamentoConfigura)
                    Me.GestionePagamentiConfigura.DeleteConfigurazione(Integer.Parse(Me.txtCodice.Text))
                    Me.GestionePagamentiConfigura.SaveTable()
                    Me.cmbPagamentiConfiguraMuovi.DataSource = Me.GestionePagamentiConfigura.Load(False)
                    ' Cleared before the recursive call, so PRIMO or NUOVO does not ask to discard
                    ' edits.
                    Me.bModifica = False

                    If Me.GestionePagamentiConfigura.dtArchivio.Rows.Count = 0 Then
                        FunzioniToolbar("NUOVO")
                    Else : FunzioniToolbar("PRIMO")
                    End If

                    Me.Cursor = Cursors.Default

                End If

            Case "PRIMO"

                ' Does nothing when the archive is empty or when the user declines to discard
                ' edits.
                If Me.GestionePagamentiConfigura.dtArchivio.Rows.Count = 0 OrElse (Me.bModifica = True AndAlso MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & Me.ConfigurazioniSoftware.DescrizioniInLingua(113), Me.ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No) Then Exit Select

                Me.Cursor = Cursors.WaitCursor
                Me.ConfigurazioniSoftware.AzzeraForm(Me)
                ' The cursor's SelectedValue is an integer ID, used to get the DataRow that fills
                ' the fields. The payment type combo is set separately from the PagamentoTipo
                ' column.
                Me.cmbPagamentiConfiguraMuovi.SelectedIndex = 0
                Me.RowPagamentoConfigura = GestionePagamentiConfigura.GetPagamentoConfiguraRow(DirectCast(Me.cmbPagamentiConfiguraMuovi.SelectedValue, Integer))
                Me.ConfigurazioniSoftware.RiempiForm(Me, Me.RowPagamentoConfigura)
                Me.cmbTipoPagamento.SelectedValue = Me.RowPagamentoConfigura("PagamentoTipo").ToString
                AggiornaGrid()
                Me.bModifica = False
                Me.Cursor = Cursors.Default


            Case "PRECEDENTE"

                ' Stops at the first position or when the cursor has no Text. Otherwise it moves
                ' one step back.
                If Me.GestionePagamentiConfigura.dtArchivio.Rows.Count = 0 OrElse Me.cmbPagamentiConfiguraMuovi.SelectedIndex = 0 OrElse Me.cmbPagamentiConfiguraMuovi.Text.Trim.Length = 0 OrElse (Me.bModifica = True AndAlso MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & Me.ConfigurazioniSoftware.DescrizioniInLingua(113), Me.ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No) Then Exit Select
                Me.Cursor = Cursors.WaitCursor

                ' The index is saved before AzzeraForm. The cursor is set to 0 and then to the
                ' saved index minus one; for example, from index 3 it ends at 2.
                Dim curIndex As Integer = Me.cmbPagamentiConfiguraMuovi.SelectedIndex
                Me.ConfigurazioniSoftware.AzzeraForm(Me)
                Me.cmbPagamentiConfiguraMuovi.SelectedIndex = 0

                Me.cmbPagamentiConfiguraMuovi.SelectedIndex = curIndex - 1
                Me.RowPagamentoConfigura = GestionePagamentiConfigura.GetPagamentoConfiguraRow(DirectCast(Me.cmbPagamentiConfiguraMuovi.SelectedValue, Integer))
                Me.ConfigurazioniSoftware.RiempiForm(Me, Me.RowPagamentoConfigura)
                Me.cmbTipoPagamento.SelectedValue = Me.RowPagamentoConfigura("PagamentoTipo").ToString
                AggiornaGrid()
                Me.bModifica = False
                Me.Cursor = Cursors.Default

            Case "SUCCESSIVO"

                ' Stops at the last index (Items.Count − 1) or when the cursor has no Text.
                If Me.GestionePagamentiConfigura.dtArchivio.Rows.Count = 0 OrElse Me.cmbPagamentiConfiguraMuovi.SelectedIndex = Me.cmbPagamentiConfiguraMuovi.Items.Count - 1 OrElse Me.cmbPagamentiConfiguraMuovi.Text.Trim.Length = 0 OrElse (Me.bModifica = True AndAlso MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & Me.ConfigurazioniSoftware.DescrizioniInLingua(113), Me.ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No) Then Exit Select
                Me.Cursor = Cursors.WaitCursor

                Dim curIndex As Integer = Me.cmbPagamentiConfiguraMuovi.SelectedIndex
                Me.ConfigurazioniSoftware.AzzeraForm(Me)
                Me.cmbPagamentiConfiguraMuovi.SelectedIndex = 0
                ' From index 3 the cursor passes through 0 and ends at 4.
                Me.cmbPagamentiConfiguraMuovi.SelectedIndex = curIndex + 1
                Me.RowPagamentoConfigura = GestionePagamentiConfigura.GetPagamentoConfiguraRow(DirectCast(Me.cmbPagamentiConfiguraMuovi.SelectedValue, Integer))
                Me.ConfigurazioniSoftware.RiempiForm(Me, Me.RowPagamentoConfigura)
                Me.cmbTipoPagamento.SelectedValue = Me.RowPagamentoConfigura("PagamentoTipo").ToString
                AggiornaGrid()
                Me.bModifica = False
                Me.Cursor = Cursors.Default


            Case "ULTIMO"

                If Me.GestionePagamentiConfigura.dtArchivio.Rows.Count = 0 OrElse (Me.bModifica = True AndAlso MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & Me.ConfigurazioniSoftware.DescrizioniInLingua(113), Me.ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No) Then Exit Select
                Me.Cursor = Cursors.WaitCursor
                Me.ConfigurazioniSoftware.AzzeraForm(Me)
                ' Moves to the last entry of the cursor list.
                Me.cmbPagamentiConfiguraMuovi.SelectedIndex = Me.cmbPagamentiConfiguraMuovi.Items.Count - 1
                Me.RowPagamentoConfigura = Me.GestionePagamentiConfigura.GetPagamentoConfiguraRow(DirectCast(Me.cmbPagamentiConfiguraMuovi.SelectedValue, Integer))
                Me.ConfigurazioniSoftware.RiempiForm(Me, Me.RowPagamentoConfigura)
                Me.cmbTipoPagamento.SelectedValue = Me.RowPagamentoConfigura("PagamentoTipo").ToString
                AggiornaGrid()
                Me.bModifica = False
                Me.Cursor = Cursors.Default

            Case "TROVA"

                ' Goes ahead when nothing is modified or the user does not answer No. The flag is
                ' reset after the search either way.
                If Me.bModifica = False OrElse MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & Me.ConfigurazioniSoftware.DescrizioniInLingua(113), Me.ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.No Then
                    RicercaPagamentoConfigura()
                    Me.bModifica = False
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Returns at once when the archive is empty. Otherwise it hides this form and opens the search
    ''' dialog modally on dtArchivio. Closing the dialog without a selection closes this form as
    ''' well.
    ''' </summary>
    Private Sub RicercaPagamentoConfigura()

        If Me.GestionePagamentiConfigura.dtArchivio.Rows.Count = 0 Then Return

        Dim MyFind As New Ricerca.PagamentiConfigura
        Me.Visible = False
        With MyFind
            .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
            .dtPagamentiConfigura = Me.GestionePagamentiConfigura.dtArchivio
            .ShowDialog()

            If .bSeleziona = True Then
                Me.RowPagamentoConfigura = .RowPagamento
                ' Clears the form and the code before filling, so a selection that returns no row
                ' leaves a blank form.
                Me.ConfigurazioniSoftware.AzzeraForm(Me)
                Me.txtCodice.Text = String.Empty
                If Not Me.RowPagamentoConfigura Is Nothing Then
                    Me.ConfigurazioniSoftware.RiempiForm(Me, Me.RowPagamentoConfigura)
                    Me.cmbTipoPagamento.SelectedValue = Me.RowPagamentoConfigura("PagamentoTipo").ToString
                    AggiornaGrid()
                    ' Moves the hidden cursor to the chosen ID, so later navigation continues from
                    ' the selected record.
                    Me.cmbPagamentiConfiguraMuovi.Text = Me.txtCodice.Text
                End If
                Me.Visible = True

            Else : Me.Close()
            End If

            ' The dialog is disposed in both branches after ShowDialog returns.
            .Dispose()
        End With

    End Sub

End Class
