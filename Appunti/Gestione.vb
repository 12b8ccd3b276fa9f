' Shows a form for notes within a month range of one year, optionally limited to flagged notes,
' and lets the user edit, add and mark notes for deletion before saving them. Load builds every
' control, then DefinizioneGrid sets up the grid and ConfiguraOggetti lays everything out.
' Visualizza calls AggiornaGrid, which rebuilds dtAppuntiGrid from Appunti.Load and adds one empty
' "LastRow" placeholder row at the end; setting a date on that row turns it into a real note and
' adds a new placeholder. Deletions only set the hidden Elimina flag, which the bound view hides,
' and Save sends every dated row, flagged or not, to Appunti.Save and then reloads. The bModifica
' flag tracks unsaved edits and is checked before a reload and on closing.
Imports C1.Win.C1TrueDBGrid
Imports Configurazioni

Public Class Gestione

#Region "Proprietà"
    ''' <summary>
    ''' Must be assigned before the form loads, because Gestione_Load reads it at once for layout,
    ''' texts and the month lists.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
#End Region

#Region "Dichiarazione Variabili"
    'Left pane
    Private ReadOnly panelLimiti As New MyPanel
    Private ReadOnly panelLimiti_lblAnno As New MyLabel
    Private ReadOnly panelLimiti_lblMeseDal As New MyLabel
    Private ReadOnly panelLimiti_lblMeseAl As New MyLabel
    Private ReadOnly panelLimiti_cmbMeseDal As New MyComboBox
    Private ReadOnly panelLimiti_cmbMeseAl As New MyComboBox
    Private ReadOnly panelLimiti_txtAnno As New MyNumericBox
    Private ReadOnly panelLimiti_lblSegnalati As New MyLabel
    Private ReadOnly panelLimiti_chkSegnalati As New MyCheckBox

    ''' <summary>
    ''' Replaced by a new table on every AggiornaGrid; it keeps rows flagged Elimina, which the
    ''' grid's view hides but FunzioniToolbar still reads when saving.
    ''' </summary>
    Private dtAppuntiGrid As New DataTable
    ''' <summary>
    ''' WithEvents lets the Handles clauses on AfterColUpdate, ButtonClick and KeyDown bind to this
    ''' grid.
    ''' </summary>
    Private WithEvents gridAppunti As New MyDataGrid
    Private ReadOnly gridAppunti_colData As New MyDataGridTextColumn
    Private ReadOnly gridAppunti_colNote As New MyDataGridTextColumn
    ''' <summary>
    ''' Has no DataField: it only shows the delete button handled in gridAppunti_ButtonClick.
    ''' </summary>
    Private ReadOnly gridAppunti_colDeleteRow As New MyDataGridTextColumn
    Private ReadOnly gridAppunti_colDaSegnalare As New MyDataGridCheckBoxColumn
    ''' <summary>
    ''' Elimina and LastRow are hidden bound columns; their Value is read and written for the grid's
    ''' current row.
    ''' </summary>
    Private ReadOnly gridAppunti_colElimina As New MyDataGridCheckBoxColumn
    Private ReadOnly gridAppunti_colLastRow As New MyDataGridCheckBoxColumn

    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    Private ReadOnly tlbBtnSalva As New MyToolBarButton
    Private ReadOnly tlbBtnAbbandona As New MyToolBarButton

    Private ReadOnly btnVisualizza As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    ''' <summary>
    ''' Set by any cell edit or delete request, and cleared after a save or reload; FormClosing and
    ''' btnVisualizza_Click prompt before losing edits while it is True.
    ''' </summary>
    Private bModifica As Boolean
#End Region


#Region "Eventi Form"
    Private Sub Gestione_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' These three fields are not declared WithEvents, so their handlers are attached here.
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnVisualizza.Click, AddressOf btnVisualizza_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while controls are added and is shown only after ConfiguraOggetti
        ' has placed them.
        Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "") ' Definisce le variabili standard relative alla form (Left, top ....)
            Me.Text = .DescrizioniInLingua(833) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With


        With tlbStandard
            With .Buttons
                .Add(tlbBtnHelp)
                .Add(tlbBtnSalva)
                .Add(tlbBtnAbbandona)
            End With
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146   ' NOTA: L'aggiunta del ( KEY.HELP è sul tooltiptext) è fatta nella funzione di esecuzione di comandi standard, se tale funzione è gestita
                .Tag = "HELP"
            End With
            With tlbBtnSalva
                .ImageKey = "SALVA"
                .IndiceDescrizione = 42  ' NOTA: L'aggiunta del ( KEY.SALVA è sul TooltipText) è fatta nella funzione di esecuzione di comandi standard, se tale funzione è gestita
                .Tag = "SALVA"
            End With
            With tlbBtnAbbandona
                .ImageKey = "ABBANDONA"
                .IndiceDescrizione = 43  ' NOTA: L'aggiunta del ( KEY.ABBANDONA è sul TooltipText) è fatta nella funzione di esecuzione di comandi standard, se tale funzione è gestita
                .Tag = "ABBANDONA"
            End With
        End With
        Me.Controls.Add(tlbStandard)

        ' ********************************************-
        '      PANNELLO Limiti
        ' ********************************************-
        panelLimiti.PosizioneRiga = 1
        Me.Controls.Add(panelLimiti)

        With panelLimiti_lblMeseDal
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 808
            panelLimiti.Controls.Add(panelLimiti_lblMeseDal)
        End With
        With panelLimiti_cmbMeseDal
            .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga
            .PosizioneColonna = 2
            .DropDownStyle = ComboBoxStyle.DropDownList
            panelLimiti.Controls.Add(panelLimiti_cmbMeseDal)
        End With
        With panelLimiti_cmbMeseDal
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .DataSource = ConfigurazioniSoftware.GlobalMesi
            ' The start month defaults to the item with ID 1; the end month below defaults to the
            ' current month, so in July the range is 1 to 7.
            .SelectedValue = 1
        End With
        With panelLimiti_lblMeseAl
            .PosizioneRiga = panelLimiti_lblMeseDal.PosizioneRiga
            .PosizioneColonna = 3
            .IndiceDescrizione = 809
            panelLimiti.Controls.Add(panelLimiti_lblMeseAl)
        End With
        With panelLimiti_cmbMeseAl
            .PosizioneRiga = panelLimiti_lblMeseAl.PosizioneRiga
            .PosizioneColonna = 4
            .DropDownStyle = ComboBoxStyle.DropDownList
            panelLimiti.Controls.Add(panelLimiti_cmbMeseAl)
        End With
        With panelLimiti_cmbMeseAl
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .DataSource = ConfigurazioniSoftware.GlobalMesi2
            .SelectedValue = Now.Date.Month
        End With

        With panelLimiti_lblAnno
            .PosizioneRiga = panelLimiti_lblMeseAl.PosizioneRiga
            .PosizioneColonna = 5
            .IndiceDescrizione = 810
            panelLimiti.Controls.Add(panelLimiti_lblAnno)
        End With

        ' TextBox Anno
        With panelLimiti_txtAnno
            .PosizioneRiga = panelLimiti_lblAnno.PosizioneRiga
            .PosizioneColonna = 6
            .Definisci_Limiti(9999, 2000, 0)
            ' The year defaults to the current one.
            .Text = Now.Date.Year.ToString
            panelLimiti.Controls.Add(panelLimiti_txtAnno)
        End With

        With panelLimiti_lblSegnalati
            .IndiceDescrizione = 834
            ' The flagged-only label and checkbox go on a second row of the panel; their
            ' horizontal positions are computed in ConfiguraOggetti.
            .PosizioneRiga = panelLimiti_lblAnno.PosizioneRiga + 1
            panelLimiti.Controls.Add(panelLimiti_lblSegnalati)
        End With
        With panelLimiti_chkSegnalati
            .PosizioneRiga = panelLimiti_lblSegnalati.PosizioneRiga
            .Checked = True
            panelLimiti.Controls.Add(panelLimiti_chkSegnalati)
        End With


        ' Adds the grid to the form; it stays hidden until the first load.
        DefinizioneGrid()

        ' PULSANTE VISUALIZZA
        btnVisualizza.IndiceDescrizione = 811
        Me.Controls.Add(btnVisualizza)

        btnAnnulla.IndiceDescrizione = 6
        Me.Controls.Add(btnAnnulla)

        ' Must run last, because it positions controls from the sizes of everything added above.
        ConfiguraOggetti()
        Visible = True
    End Sub

    Private Sub Gestione_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Enter is turned into Tab, so it moves focus to the next control.
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            SendKeys.Send(vbTab)
        End If
    End Sub
    Private Sub Gestione_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Gestione Appunti")
            Else
                ConfigurazioniSoftware.Help_Avvia("to-do List Management")
            End If
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Salva Then
            ' FunzioniToolbar does nothing until a grid has been loaded.
            FunzioniToolbar("SALVA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Abbandona Then
            FunzioniToolbar("ABBANDONA")
        End If
    End Sub

    Private Sub Gestione_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' With unsaved edits the user confirms closing; the default button is No, and No cancels
        ' the close.
        If bModifica Then
            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & System.Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113),
                ConfigurazioniSoftware.DescrizioniInLingua(114),
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        Me.Dispose()

    End Sub
#End Region

#Region "Configura Oggetti"


    Private Sub ConfiguraOggetti()
        ' The key names are appended to the tooltips after the standard configuration, once per
        ' load.
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)
        With tlbBtnHelp
            .ToolTipText = .ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With
        With tlbBtnSalva
            .ToolTipText = .ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Salva.ToString & ")"
        End With
        With tlbBtnAbbandona
            .ToolTipText = .ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Abbandona.ToString & ")"
        End With

        ' **********  Posiziono correttamente i dati
        panelLimiti_chkSegnalati.Left = (panelLimiti.Width - panelLimiti_chkSegnalati.Width - panelLimiti_lblSegnalati.Width - (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)) / 2
        panelLimiti_lblSegnalati.Left = panelLimiti_chkSegnalati.Left + panelLimiti_chkSegnalati.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)


        ' Controls are stacked top to bottom (panel, Visualizza, grid, Annulla), each 20 scaled
        ' units below the one before, so every Top depends on the one above.
        btnVisualizza.Top = panelLimiti.Top + (panelLimiti.Height) + (20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        btnVisualizza.Width = MyObjDefinition.WidthStd.Button * 3
        gridAppunti.Visible = False
        gridAppunti.Top = btnVisualizza.Top + btnVisualizza.Height + (20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        btnAnnulla.Top = gridAppunti.Top + gridAppunti.Height + (20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        ' Annulla is right-aligned with the grid, so the form width set next follows the grid
        ' width plus a 20-unit margin.
        btnAnnulla.Left = gridAppunti.Left + gridAppunti.Width - btnAnnulla.Width

        Me.Width = btnAnnulla.Left + btnAnnulla.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)


        ' Horizontal centering has to come after Me.Width is set above.
        panelLimiti.Left = (Me.Width - panelLimiti.Width) / 2
        btnVisualizza.Left = (Me.Width - btnVisualizza.Width) / 2
        ' The toolbar tooltip area is right-aligned to the form and matched to the toolbar height.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width

        tlbStandard.ToolTip.Height = tlbStandard.Height
        Me.CenterToScreen()

    End Sub
#End Region

#Region "Pulsantiera"
    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        ' Closing raises FormClosing, which asks for confirmation when there are unsaved edits.
        Me.Close()
    End Sub
#End Region


    ''' <summary>
    ''' Defines the grid columns, fixing which DataTable fields AggiornaGrid must supply:
    ''' DataSegnalazione, Nota, DaSegnalare, Elimina and LastRow.
    ''' </summary>
    Private Sub DefinizioneGrid()
        With gridAppunti_colData
            .IndiceDescrizione = 835
            .DataField = "DataSegnalazione"
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .Width = 120 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        With gridAppunti_colNote
            .IndiceDescrizione = 836
            .DataField = "Nota"
            .MaxLength = 200
            .Width = 500 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With

        ' definisco il contenuto della cella DaSegnalare
        Dim statusNULL As New ValueItem
        Dim statusON As New ValueItem
        Dim statusOFF As New ValueItem

        ' The flag cell maps stored values to images: "Null" shows nothing, "True" the ON image,
        ' "False" the OFF image.
        statusNULL.Value = VariantType.Null.ToString
        statusNULL.DisplayValue = Nothing
        statusON.Value = True.ToString
        statusON.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("ON")
        statusOFF.Value = False.ToString
        statusOFF.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("OFF")
        With gridAppunti_colDaSegnalare
            .IndiceDescrizione = 837
            .DataField = "DaSegnalare"
            .Width = 80 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .ValueItems.Values.Add(statusNULL)
            .ValueItems.Values.Add(statusON)
            .ValueItems.Values.Add(statusOFF)
        End With

        With gridAppunti_colDeleteRow
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .ButtonStyle = True
            ' Locked so the cell can't be typed into; only its button acts on the row.
            .Locked = True ' perchè solo su gestione cella
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With

        With gridAppunti_colElimina
            .DataField = "Elimina"
            .Visibile = False
        End With

        With gridAppunti_colLastRow
            .DataField = "LastRow"
            .Visibile = False
        End With

        ' Griglia
        With gridAppunti
            .PosizioneColonna = 1
            .MaxRow = 25
            ' Built-in add and delete are off: new rows come only from the LastRow placeholder,
            ' and deletion only sets Elimina.
            .AllowDelete = False
            .AllowAddNew = False
            .Columns.Add(gridAppunti_colData)
            .Columns.Add(gridAppunti_colNote)
            .Columns.Add(gridAppunti_colDaSegnalare)
            .Columns.Add(gridAppunti_colDeleteRow)
            .Columns.Add(gridAppunti_colElimina)
            .Columns.Add(gridAppunti_colLastRow)
            ' The delete button with the ELIMINA image appears on every row, not only the one
            ' being edited.
            .Splits(0).DisplayColumns(gridAppunti_colDeleteRow).ButtonAlways = True
            .Splits(0).DisplayColumns(gridAppunti_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
            Me.Controls.Add(gridAppunti)
        End With
    End Sub
    ''' <summary>
    ''' Setting a date on the placeholder row makes it a real note: the edit is committed, a fresh
    ''' placeholder is appended as the last row and the grid moves to it. New rows keep a null ID,
    ''' which FunzioniToolbar uses to tell them from loaded notes.
    ''' </summary>
    Private Sub gridAppunti_AfterColUpdate(sender As Object, e As ColEventArgs) Handles gridAppunti.AfterColUpdate
        ' Reads LastRow on the grid's current row, which is the row just edited.
        If CBool(gridAppunti_colLastRow.Value) Then
            If e.Column.DataColumn Is gridAppunti_colData Then
                gridAppunti_colLastRow.Value = False
                gridAppunti.UpdateData()
                dtAppuntiGrid.AcceptChanges()
                Dim dataRow As DataRow = dtAppuntiGrid.Rows.Add
                dataRow("LastRow") = True
                dataRow("Elimina") = False
                dataRow("DaSegnalare") = True
                gridAppunti.MoveLast()

            End If
        End If
        ' Any cell edit counts as a pending change, including edits on the placeholder's other
        ' columns.
        bModifica = True
    End Sub

    Private Sub gridAppunti_ButtonClick(sender As Object, e As ColEventArgs) Handles gridAppunti.ButtonClick
        If e.Column.DataColumn Is gridAppunti_colDeleteRow Then
            DeleteRowAppunti()
        End If
    End Sub
    Private Sub gridAppunti_KeyDown(sender As Object, e As KeyEventArgs) Handles gridAppunti.KeyDown
        If e.KeyCode = Keys.Delete Then
            DeleteRowAppunti()
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation and marks the current row Elimina, so the view filter "NOT Elimina"
    ''' hides it while the row stays in the table for Save. The placeholder row can't be deleted.
    ''' </summary>
    Private Sub DeleteRowAppunti()


        Dim gridMyGrid As MyDataGrid, mb As MarqueeEnum
        If Not CBool(gridAppunti_colLastRow.Value) Then
            ' cambio temporaneamente lo stile della  marquee su poossible siccome il primo click seleziona la riga 
            gridMyGrid = gridAppunti
            ' cancello la riga
            With gridMyGrid
                ' With no rows there is nothing to delete, so no prompt is shown.
                If .RowCount > 0 Then
                    mb = .MarqueeStyle
                    ' The whole row is highlighted while the prompt is open so the user sees which
                    ' row is meant; the previous marquee style is restored afterwards.
                    .MarqueeStyle = MarqueeEnum.HighlightRow
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.EliminaRigaGrid), String.Empty,
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                        gridAppunti_colElimina.Value = True
                    End If
                    .MarqueeStyle = mb
                    .UpdateData()
                    ' Set even when the user answers No.
                    bModifica = True
                End If
            End With
        End If
    End Sub
    Private Sub btnVisualizza_Click(sender As Object, e As EventArgs)
        ' With no pending edits it reloads at once; otherwise it reloads unless the user answers
        ' No, and any unsaved edits are discarded.
        If bModifica = False OrElse
                MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & System.Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113),
            ConfigurazioniSoftware.DescrizioniInLingua(114),
            MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.No Then
            gridAppunti.Visible = False
            AggiornaGrid()
            bModifica = False
        End If
    End Sub

    Private Sub AggiornaGrid()
        Dim listAppunti As List(Of AppuntoClass)
        Dim dtView As DataView
        ' Compares the positions of the two selections in their lists, not their ID values; a
        ' start after the end shows a warning and loads nothing.
        If panelLimiti_cmbMeseDal.SelectedIndex > panelLimiti_cmbMeseAl.SelectedIndex Then
            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(200),
                           ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione),
                           MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            Me.Cursor = Cursors.WaitCursor
            gridAppunti.Visible = False
            dtAppuntiGrid.Rows.Clear()
            dtAppuntiGrid.Columns.Clear()
            ' A new table is created, and the grid is rebound to it below.
            dtAppuntiGrid = New DataTable
            ' crea le colonne per la tabella dati per la base
            With dtAppuntiGrid.Columns
                .Add("LastRow", GetType(Boolean))
                .Add("ID", GetType(Integer))
                .Add("DataSegnalazioneOld", GetType(Date))
                .Add("DataSegnalazione", GetType(Date))
                .Add("Nota", GetType(String))
                .Add("DaSegnalare", GetType(Boolean))
                .Add("Elimina", GetType(Boolean))
            End With

            ' popola la tabella dati per la base
            listAppunti = New Configurazioni.Appunti With {.ConfigurazioniSoftware = ConfigurazioniSoftware}.Load(DirectCast(panelLimiti_cmbMeseDal.SelectedValue, Integer), DirectCast(panelLimiti_cmbMeseAl.SelectedValue, Integer), Integer.Parse(panelLimiti_txtAnno.Text), panelLimiti_chkSegnalati.Checked)
            For Each ap As AppuntoClass In listAppunti
                With dtAppuntiGrid.Rows.Add
                    .Item("ID") = ap.ID
                    ' The date as loaded is kept beside the editable one, so Save gets both the
                    ' old and the new date of each existing note.
                    .Item("DataSegnalazioneOld") = ap.DataSegnalazione
                    .Item("DataSegnalazione") = ap.DataSegnalazione
                    .Item("Nota") = ap.Nota
                    .Item("DaSegnalare") = ap.DaSegnalare
                    .Item("Elimina") = False
                    .Item("LastRow") = False
                End With
            Next
            ' Aggiunto Otro Appunto
            With dtAppuntiGrid.Rows.Add
                ' The placeholder row must stay the last row of the table.
                .Item("LastRow") = True  ' OCCHIO, l'ultima riga -LastRow- dev'essere l'ultimo. Anomalia c1TrueDBGrid
                .Item("DaSegnalare") = True
                .Item("Elimina") = False
            End With
            ' The filter hides rows flagged Elimina; the True argument keeps the columns built in
            ' DefinizioneGrid instead of regenerating them from the view.
            dtView = New DataView(dtAppuntiGrid, "NOT Elimina", String.Empty, DataViewRowState.CurrentRows)
            gridAppunti.SetDataBinding(dtView, String.Empty, True)

            gridAppunti.Visible = True
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub tlbStandard_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs)
        ' Dispatches on the Tag strings set in Gestione_Load.
        Select Case e.Button.Tag.ToString

            Case "SALVA"
                FunzioniToolbar("SALVA")
            Case "ABBANDONA"
                FunzioniToolbar("ABBANDONA")
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Gestione Appunti")
                Else
                    ConfigurazioniSoftware.Help_Avvia("to-do List Management")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Runs only while the grid is visible, so save and abandon do nothing before the first load or
    ''' after a failed range check.
    ''' </summary>
    Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)
        If gridAppunti.Visible Then
            Select Case CodiceFunzione
                Case "SALVA"
                    Me.Cursor = Cursors.WaitCursor
                    ' Commits any cell still being edited before the table is read.
                    gridAppunti.UpdateData()
                    dtAppuntiGrid.AcceptChanges()
                    Dim gestAppunti As New Configurazioni.Appunti
                    gestAppunti.ConfigurazioniSoftware = ConfigurazioniSoftware
                    ' No filter, so rows flagged Elimina are included and passed to Save with
                    ' Elimina set; rows come sorted by date.
                    Dim dtView As New System.Data.DataView(dtAppuntiGrid, String.Empty, "DataSegnalazione", DataViewRowState.CurrentRows)
                    Dim listAppunti As New List(Of AppuntoClass)
                    Dim oAppunto As AppuntoClass
                    For Each drView As DataRowView In dtView
                        ' Rows without a date, including the placeholder, are not saved.
                        If drView.Item("DataSegnalazione") IsNot DBNull.Value Then
                            oAppunto = New AppuntoClass
                            With oAppunto
                                ' Only loaded notes have an ID; new notes leave ID and old date
                                ' unset.
                                If drView.Item("ID") IsNot DBNull.Value Then
                                    .DataSegnalazioneOld = CDate(drView.Item("DataSegnalazioneOld"))
                                    .ID = CInt(drView.Item("ID"))
                                End If
                                .DataSegnalazione = CDate(drView.Item("DataSegnalazione"))
                                If drView.Item("Nota") IsNot DBNull.Value Then .Nota = drView.Item("Nota").ToString
                                If drView.Item("DaSegnalare") IsNot DBNull.Value Then .DaSegnalare = CBool(drView.Item("DaSegnalare"))
                                If drView.Item("Elimina") IsNot DBNull.Value Then .Elimina = CBool(drView.Item("Elimina"))
                            End With
                            listAppunti.Add(oAppunto)
                        End If
                    Next

                    ' After saving, the grid is reloaded so it shows the stored notes and a fresh
                    ' placeholder.
                    gestAppunti.Save(listAppunti)
                    gestAppunti = Nothing
                    AggiornaGrid()
                    bModifica = False
                    Me.Cursor = Cursors.Default
                ' Reloads and discards edits without asking for confirmation.
                Case "ABBANDONA"
                    Me.Cursor = Cursors.WaitCursor
                    AggiornaGrid()
                    bModifica = False
                    Me.Cursor = Cursors.Default
            End Select
        End If

    End Sub
End Class
