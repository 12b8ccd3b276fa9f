' Provides a window for recording one stock movement of a material: its type, description, date,
' material, quantity and, optionally, the employee it is assigned to. Form_Load wires the event
' handlers, lays the controls out by row and column, fills the lists and then calls
' ConfiguraOggetti for the final sizes and positions. When MovimentoID is above zero, Form_Load
' fills the fields from the stored movement and locks the material. btnEsegui_Click validates the
' fields and hands a one-item list to MaterialiMovimenti.Save. The bModifica flag links the key
' handler, the save and the closing prompt. ConfigurazioniSoftware, GestioneMateriali, ArticoloID,
' MovimentoID and VisualizzaDipendenti are all read during Load, so the caller must set them
' before the form is shown.
Imports System.ComponentModel
Imports Configurazioni

Public Class Movimenti

#Region "Inizializzazione componenenti Form: oggetti form generali"

    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

#End Region

#Region "Variabili form generali"

    ''' <summary>
    ''' Shared with the Archivio window opened from btnMateriali, and used by Load to fill the
    ''' material list. It has no default, so the caller must assign it before the form loads.
    ''' </summary>
    Public GestioneMateriali As Configurazioni.Materiali

    Private ReadOnly GestioneMovimenti As New MaterialiMovimenti
    Private ReadOnly GestioneDipendenti As New Dipendenti

    ''' <summary>
    ''' Unsaved-changes flag. Form_KeyPress sets it, btnEsegui_Click clears it after a save, and
    ''' Form_FormClosing reads it to decide whether to ask for confirmation.
    ''' </summary>
    Dim bModifica As Boolean


    Private _VisualizzaDipendenti As Boolean = False
    Public Property VisualizzaDipendenti As Boolean
        Get
            Return _VisualizzaDipendenti
        End Get
        Set(value As Boolean)
            ' Only changes the field when the value differs. Load reads it once, so changing it
            ' after the form is shown does not add or remove the employee row.
            If value <> _VisualizzaDipendenti Then
                _VisualizzaDipendenti = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Passed with MovimentoID to GetMovimentoForID when an existing movement is opened. It is not
    ''' used otherwise.
    ''' </summary>
    Private _ArticoloID As Integer = 0
    Public Property ArticoloID As Integer
        Get
            Return _ArticoloID
        End Get
        Set(value As Integer)
            _ArticoloID = value
        End Set
    End Property

    ''' <summary>
    ''' A value above zero puts the form in edit mode, and the value is reused as the ID of the
    ''' saved movement. The default of 0 means a new movement.
    ''' </summary>
    Private _MovimentoID As Integer = 0
    Public Property MovimentoID As Integer
        Get
            Return _MovimentoID
        End Get
        Set(value As Integer)
            _MovimentoID = value
        End Set
    End Property

#End Region

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' aggiunta degli gestori di evento

        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick

        AddHandler cmbMateriale.SelectedIndexChanged, AddressOf cmbMateriale_SelectedIndexChanged
        AddHandler cmbMateriale.LostFocus, AddressOf cmbMateriale_LostFocus
        AddHandler btnMateriali.Click, AddressOf btnMateriali_Click
        AddHandler cmbDipendente.SelectedIndexChanged, AddressOf cmbDipendente_SelectedIndexChanged
        AddHandler cmbDipendente.LostFocus, AddressOf cmbDipendente_LostFocus
        AddHandler btnEsegui.Click, AddressOf btnEsegui_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while its controls are created and positioned, and is shown again
        ' at the end of Load.
        Me.Visible = False

        With ConfigurazioniSoftware

            .DefinizioneObjStd(Me, "")

            Me.Text = .DescrizioniInLingua(1094) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"

        End With

        ' The helper objects receive the same configuration instance before any of their lookups
        ' run later in Load.
        GestioneMovimenti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneDipendenti.ConfigurazioniSoftware = ConfigurazioniSoftware

        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
            Me.Controls.Add(tlbStandard)
        End With

        '####################################################################################
        '#-- elenco movimenti

        panelMovimentoTipo.PosizioneRiga = 1
        Me.Controls.Add(panelMovimentoTipo)

        With lblMovimentoTipo
            .IndiceDescrizione = 1095
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelMovimentoTipo.Controls.Add(lblMovimentoTipo)
        End With
        With cmbMovimentoTipo
            .PosizioneRiga = lblMovimentoTipo.PosizioneRiga
            .PosizioneColonna = lblMovimentoTipo.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Definisci_MaxLenght(20)
            panelMovimentoTipo.Controls.Add(cmbMovimentoTipo)
            With cmbMovimentoTipo
                .DisplayMember = "Descrizione"
                .ValueMember = "ID"
                .DataSource = ConfigurazioniSoftware.GlobalMovimentiTipo
            End With
            ' Binding a DataSource selects the first item by default. Resetting to -1 leaves the
            ' type unchosen, which btnEsegui_Click checks for.
            cmbMovimentoTipo.SelectedIndex = -1
        End With

        With lblMovimentoTipoDescrizione
            .IndiceDescrizione = 1096
            .PosizioneRiga = lblMovimentoTipo.PosizioneRiga + 1
            .PosizioneColonna = lblMovimentoTipo.PosizioneColonna
            panelMovimentoTipo.Controls.Add(lblMovimentoTipoDescrizione)
        End With
        With txtMovimentoTipoDescrizione
            .PosizioneRiga = lblMovimentoTipoDescrizione.PosizioneRiga
            .PosizioneColonna = lblMovimentoTipoDescrizione.PosizioneColonna + 1
            .Definisci_MaxLenght(200)
            ' The width scales with the screen. For example, a 1920-pixel-wide screen gives a
            ' 1152-pixel description box.
            .Width = My.Computer.Screen.Bounds.Width * 0.6
            panelMovimentoTipo.Controls.Add(txtMovimentoTipoDescrizione)
        End With

        With lblMovimentoData
            .IndiceDescrizione = 1103
            .PosizioneRiga = lblMovimentoTipoDescrizione.PosizioneRiga + 1
            .PosizioneColonna = lblMovimentoTipoDescrizione.PosizioneColonna
            panelMovimentoTipo.Controls.Add(lblMovimentoData)
        End With
        With txtMovimentoData
            .PosizioneRiga = lblMovimentoData.PosizioneRiga
            .PosizioneColonna = lblMovimentoData.PosizioneColonna + 1
            panelMovimentoTipo.Controls.Add(txtMovimentoData)
        End With

        '####################################################################################
        '#-- controlli per i movimenti

        panelMovimento.PosizioneRiga = panelMovimentoTipo.PosizioneRiga + 1
        Me.Controls.Add(panelMovimento)

        With lblMateriale
            .IndiceDescrizione = 1097
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelMovimento.Controls.Add(lblMateriale)
        End With
        With cmbMateriale
            .PosizioneRiga = lblMateriale.PosizioneRiga
            .PosizioneColonna = lblMateriale.PosizioneColonna + 1
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            .Width = My.Computer.Screen.Bounds.Width * 0.2
            .Sorted = True
            panelMovimento.Controls.Add(cmbMateriale)
            With cmbMateriale
                .DisplayMember = "Descrizione"
                .ValueMember = "Codice"
                ' The combo shows Descrizione and stores Codice as its value. btnEsegui_Click
                ' later casts that value to Integer as the material code.
                .DataSource = GestioneMateriali.Load(0)
            End With
            cmbMateriale.SelectedIndex = -1
        End With
        ' This label shows the quantity in stock for the chosen material, written by
        ' FindMateriale. It has no caption index of its own.
        With lblMaterialeDescrizione
            .AutoSize = False
            .PosizioneRiga = cmbMateriale.PosizioneRiga
            .PosizioneColonna = cmbMateriale.PosizioneColonna + 1
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
            .Width = My.Computer.Screen.Bounds.Width * 0.5
            panelMovimento.Controls.Add(lblMaterialeDescrizione)
        End With

        With lblMovimentoQuantita
            .IndiceDescrizione = 1098
            .PosizioneRiga = lblMaterialeDescrizione.PosizioneRiga + 1
            .PosizioneColonna = lblMateriale.PosizioneColonna
            panelMovimento.Controls.Add(lblMovimentoQuantita)
        End With
        With txtMovimentoQuantita
            .PosizioneRiga = lblMovimentoQuantita.PosizioneRiga
            .PosizioneColonna = cmbMateriale.PosizioneColonna
            .Definisci_Limiti(999999, 0, 2)
            panelMovimento.Controls.Add(txtMovimentoQuantita)
        End With
        With btnMateriali
            .IndiceDescrizione = 1106
            .PosizioneRiga = txtMovimentoQuantita.PosizioneRiga
            panelMovimento.Controls.Add(btnMateriali)
        End With

        'Solo se previsto dalla configurazione prevede la quantità assegnata ad un dipendente
        If VisualizzaDipendenti = True Then

            With lblDipendente
                .IndiceDescrizione = 1104
                .PosizioneRiga = lblMovimentoQuantita.PosizioneRiga + 1
                .PosizioneColonna = lblMovimentoQuantita.PosizioneColonna
                panelMovimento.Controls.Add(lblDipendente)
            End With
            With cmbDipendente
                .PosizioneRiga = lblDipendente.PosizioneRiga
                .PosizioneColonna = lblDipendente.PosizioneColonna + 1
                .AutoCompleteSource = AutoCompleteSource.ListItems
                .AutoCompleteMode = AutoCompleteMode.SuggestAppend
                .Width = My.Computer.Screen.Bounds.Width * 0.2
                .Sorted = True
                panelMovimento.Controls.Add(cmbDipendente)
                ' Employees are added as plain "Cognome - Nome" strings with no value member. The
                ' code is therefore looked up again by name in FindDipendente and btnEsegui_Click.
                For Each objDipendente As Configurazioni.DipendenteClass In GestioneDipendenti.Load("")
                    cmbDipendente.Items.Add(objDipendente.Cognome & " - " & objDipendente.Nome)
                Next
                cmbDipendente.SelectedIndex = -1
            End With

        End If

        ' The execute button goes on the last input row: the employee row when it exists,
        ' otherwise the quantity row.
        With btnEsegui
            .IndiceDescrizione = 1105
            If VisualizzaDipendenti = True Then
                .PosizioneRiga = cmbDipendente.PosizioneRiga
            Else
                .PosizioneRiga = txtMovimentoQuantita.PosizioneRiga
            End If
        End With
        panelMovimento.Controls.Add(btnEsegui)

        With btnAnnulla
            .IndiceDescrizione = 6
            ' Annulla sits on the row after the movement panel, outside both panels.
            .PosizioneRiga = panelMovimento.PosizioneRiga + 1
            Me.Controls.Add(btnAnnulla)
        End With

        ' This runs after every control has been added, because it positions buttons from the
        ' widths and lefts of controls already placed.
        ConfiguraOggetti()

        If MovimentoID > 0 Then

            ' Edit mode: every field is filled from the stored movement, including the type,
            ' description and date.
            Dim objMovimento As MaterialeMovimentoClass = GestioneMovimenti.GetMovimentoForID(ArticoloID, MovimentoID)

            cmbMovimentoTipo.SelectedValue = objMovimento.MovimentoTipo
            txtMovimentoTipoDescrizione.Text = objMovimento.MovimentoDescrizione
            txtMovimentoData.Value = objMovimento.MovimentoData

            cmbMateriale.SelectedValue = objMovimento.MaterialeCodice
            txtMovimentoQuantita.Text = objMovimento.Quantita.ToString

            If objMovimento.DipendenteCodice > 0 Then
                ' The text is rebuilt in the same "Cognome - Nome" form used when the list was
                ' filled, so that FindDipendente and the save can split it again.
                cmbDipendente.Text = GestioneDipendenti.GetDipendente_ByID(objMovimento.DipendenteCodice).Cognome & " - " & GestioneDipendenti.GetDipendente_ByID(objMovimento.DipendenteCodice).Nome
            End If

            ' In edit mode the material cannot be changed, and the archive button is hidden along
            ' with it.
            cmbMateriale.Enabled = False

            btnMateriali.Visible = False

        End If

        Me.Visible = True

    End Sub

#Region "Controllo modifiche"

    Private Sub Form_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress

        ' Enter is turned into Tab so that it moves to the next field. The change check below is
        ' skipped for that key.
        If e.KeyChar = Chr(13) Then SendKeys.Send(Chr(9)) : Exit Sub

        If bModifica = False Then
            ' The change check compares the active control's text with its stored old value,
            ' trimmed and case-insensitively. Once they differ, the flag stays set until a save.
            If CType(objActiveControl.Oggetto, Control).Text.Trim.ToUpper = CType(objActiveControl.OldValue, String).Trim.ToUpper Then
            Else
                bModifica = True
            End If
        End If

    End Sub

    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown

        With ConfigurazioniSoftware

            If e.KeyCode = .Constants.Key.Help Then
                ' The help topic depends on the user's language: Italian opens "Magazzino", and
                ' every other language opens "Stock".
                If .CurrentOptions.LinguaUtente = "ITALIANO" Then
                    .Help_Avvia("Magazzino")
                Else
                    .Help_Avvia("Stock")
                End If
            End If

        End With

    End Sub

    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        ' With unsaved changes, the user is asked to confirm, with No as the default button.
        ' Choosing No cancels the close and keeps the form open.
        If bModifica Then
            If MessageBox.Show( _
                ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), _
                ConfigurazioniSoftware.DescrizioniInLingua(114), _
                MessageBoxButtons.YesNo, _
                MessageBoxIcon.Question, _
                MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If

        Me.Dispose()

    End Sub

#End Region

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

#Region "Procedure pubbliche (Routines)"

    ''' <summary>
    ''' Final layout step. The standard configuration call runs first, and the buttons are then
    ''' placed 20 scaled units to the right of the field before them. For example, with
    ''' Width_FattoreMoltiplicativo at 1.5 that gap is 30 pixels. Without the employee row,
    ''' btnMateriali goes to the right of btnEsegui, which already shares the quantity row.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        If VisualizzaDipendenti Then
            btnEsegui.Left = cmbDipendente.Left + cmbDipendente.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            btnMateriali.Left = txtMovimentoQuantita.Left + txtMovimentoQuantita.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Else
            btnEsegui.Left = txtMovimentoQuantita.Left + txtMovimentoQuantita.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            btnMateriali.Left = btnEsegui.Left + btnEsegui.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End If
        panelMovimentoTipo.Left = 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        panelMovimento.Left = 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' Annulla is right-aligned with the right edge of the movement panel, and the form width
        ' then adds one more scaled gap.
        btnAnnulla.Left = panelMovimento.Left + panelMovimento.Width - btnAnnulla.Width

        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' The form is never narrower than 35% of the screen. For example, on a 1920-pixel screen
        ' the minimum is 672. A 600-pixel panel is then centred at Left = (672 - 600) / 2 = 36,
        ' and Annulla is moved back to the right edge.
        If Me.Width < My.Computer.Screen.Bounds.Width * 0.35 Then
            Me.Width = My.Computer.Screen.Bounds.Width * 0.35
            panelMovimentoTipo.Left = (Me.Width - panelMovimentoTipo.Width) / 2
            panelMovimento.Left = (Me.Width - panelMovimento.Width) / 2 'centers the panels in the new width
            btnAnnulla.Left = Me.Width - btnAnnulla.Width - 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End If

        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        CenterToScreen()

    End Sub

#End Region

#Region "Actions to execute - Toolbar standard"

    Private Sub tlbStandard_ButtonClick(sender As Object, e As System.Windows.Forms.ToolBarButtonClickEventArgs)

        ' Each toolbar button is identified by its Tag string. Only "HELP" is handled, with the
        ' same language rule as the help key in Form_KeyDown.
        Dim sBtnTag As String = CType(e.Button, ToolBarButton).Tag.ToString

        With ConfigurazioniSoftware

            Select Case sBtnTag

                Case "HELP"

                    If .CurrentOptions.LinguaUtente = "ITALIANO" Then
                        .Help_Avvia("Magazzino")
                    Else
                        .Help_Avvia("Stock")
                    End If

            End Select

        End With

    End Sub

#End Region

#Region "Actions to execute - Toolbar movimenti"

    Private Sub cmbMateriale_SelectedIndexChanged(sender As Object, e As EventArgs)

        FindMateriale()

    End Sub

    Private Sub cmbMateriale_LostFocus(sender As Object, e As EventArgs)

        FindMateriale()

    End Sub

    ''' <summary>
    ''' Runs both on selection change and on losing focus, so text typed through autocomplete is
    ''' also resolved. The material is found by its displayed text, and its code is written back as
    ''' SelectedValue. The label then shows caption 1117 followed by that code's quantity in stock.
    ''' With no selection the label is cleared.
    ''' </summary>
    Private Sub FindMateriale()

        If cmbMateriale.SelectedIndex <> -1 Then
            With GestioneMateriali.GetMateriale(cmbMateriale.Text)
                cmbMateriale.SelectedValue = .Codice
                lblMaterialeDescrizione.Text = ConfigurazioniSoftware.DescrizioniInLingua(1117) & " " & GestioneMovimenti.GetMaterialeQuantitaAMagazzino(.Codice)
            End With
        Else
            lblMaterialeDescrizione.Text = String.Empty
        End If

    End Sub

#End Region

#Region "Accesso ad anagrafiche"

    Private Sub btnMateriali_Click(sender As Object, e As EventArgs)

        ' This form is hidden while the archive dialog is open modally, and is shown again once
        ' the dialog closes. The dialog works on the same materials object.
        Me.Visible = False
        Dim wdwArchivio As New Archivio
        wdwArchivio.ConfigurazioniSoftware = ConfigurazioniSoftware
        wdwArchivio.GestioneMateriali = GestioneMateriali
        wdwArchivio.ShowDialog()
        Me.Visible = True

    End Sub

#End Region

#Region "Actions to execute - Toolbar dipendente"

    Private Sub cmbDipendente_SelectedIndexChanged(sender As Object, e As EventArgs)

        FindDipendente()

    End Sub

    Private Sub cmbDipendente_LostFocus(sender As Object, e As EventArgs)

        FindDipendente()

    End Sub

    Private Sub FindDipendente()

        If cmbDipendente.SelectedIndex > -1 Then
            ' The name is split at the " - " separator: the part before it, end-trimmed, is the surname
            ' and the part after it, trimmed, is the name. This relies on the "Cognome - Nome"
            ' format built in Load. A Codice of 0 means no employee matched, so the selection is
            ' cleared.
            With GestioneDipendenti.GetDipendente_ByCognomeNome(cmbDipendente.Text.Split(New String() {" - "}, StringSplitOptions.None)(0).TrimEnd, cmbDipendente.Text.Split(New String() {" - "}, StringSplitOptions.None)(1).Trim)
                If .Codice = 0 Then
                    cmbDipendente.SelectedIndex = -1
                    Exit Sub
                End If
            End With
        Else
            ' Without a valid selection, any typed text is cleared, so the save never receives a
            ' name that is not in the list.
            cmbDipendente.Text = String.Empty
        End If

    End Sub

#End Region

#Region "Esecuzione movimento"

    ''' <summary>
    ''' The fields are checked in order: type, material, description, then quantity. The first one
    ''' that fails shows its message, takes focus and stops the save.
    ''' </summary>
    Private Sub btnEsegui_Click(sender As Object, e As EventArgs)

        If cmbMovimentoTipo.SelectedIndex = -1 Then
            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(251), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            cmbMovimentoTipo.Focus()
            Exit Sub
        End If

        If cmbMateriale.SelectedIndex = -1 Then
            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(252), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            cmbMateriale.Focus()
            Exit Sub
        End If

        If txtMovimentoTipoDescrizione.Text.Trim.Length = 0 Then
            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(253), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtMovimentoTipoDescrizione.Focus()
            Exit Sub
        End If

        ' An empty quantity, or one that parses to zero, counts as missing. For example, "0,00" is
        ' rejected here.
        If txtMovimentoQuantita.Text.Trim.Length = 0 OrElse _
           Double.Parse(txtMovimentoQuantita.Text) = 0 Then
            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(254), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtMovimentoQuantita.Focus()
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        Dim objMovimento As New MaterialeMovimentoClass
        With objMovimento
            ' The ID is set only in edit mode. A new movement goes out with the default ID of the
            ' movement object.
            If MovimentoID > 0 Then .ID = MovimentoID
            .MovimentoTipo = DirectCast(cmbMovimentoTipo.SelectedValue, Integer)
            .MovimentoDescrizione = txtMovimentoTipoDescrizione.Text.TrimEnd
            .MovimentoData = txtMovimentoData.Value
            .MaterialeCodice = DirectCast(cmbMateriale.SelectedValue, Integer)
            .Quantita = Double.Parse(txtMovimentoQuantita.Text)
            ' The employee code is looked up from the "Cognome - Nome" text only when the combo is
            ' visible and has text. Otherwise DipendenteCodice keeps its default.
            If cmbDipendente.Visible = True AndAlso cmbDipendente.Text.Length > 0 Then _
                .DipendenteCodice = GestioneDipendenti.GetDipendente_ByCognomeNome(cmbDipendente.Text.Split(New String() {" - "}, StringSplitOptions.None)(0).TrimEnd, cmbDipendente.Text.Split(New String() {" - "}, StringSplitOptions.None)(1).Trim).Codice
        End With

        ' Save takes a list, so the single movement is wrapped in a one-item list.
        Dim lstMovimenti As New List(Of MaterialeMovimentoClass)
        lstMovimenti.Add(objMovimento)

        GestioneMovimenti.Save(lstMovimenti)

        ' Only the material and quantity are cleared after saving. The type, description and date
        ' stay, so several movements of the same kind can be entered one after another.
        cmbMateriale.SelectedIndex = -1
        txtMovimentoQuantita.Text = String.Empty

        ' The form counts as unchanged again, so closing right after a save does not prompt.
        bModifica = False

        Me.Cursor = Cursors.Default

    End Sub

#End Region

End Class
