''' <summary>
''' A form for browsing, creating, saving and deleting VAT code records held in the data table of
''' GestioneCodiciIva. Load builds and lays out every control in code, binds a hidden combo to the
''' list of codes, and then posts a search that picks the first record to show. Every toolbar button
''' and shortcut key ends in FunzioniToolbar, which dispatches on a string code. The bModifica flag
''' records unsaved edits: it is set by typing and by the VAT option buttons, and each navigation,
''' new, search or close first asks the user before dropping them. Records move between the fields
''' and a CodiceIvaClass through AggiornaVisualizzazione when shown and through the SALVA branch
''' when saved.
''' </summary>
Public Class Archivio
    Inherits Configurazioni.MyForm
    ''' <summary>
    ''' Load reads this before it builds anything, so the caller must set it before the form is
    ''' shown.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property
    Private ReadOnly panelRow1 As New Configurazioni.MyPanel
    ''' <summary>
    ''' A hidden, disabled box that holds the key of the record on screen. An empty value means the
    ''' fields describe a new record that has not been saved yet, and SALVA, ABBANDONA and ELIMINA
    ''' all branch on that.
    ''' </summary>
    Private ReadOnly txtCodice As New Configurazioni.MyNumericBox

    Private ReadOnly lblDescrizione As New Configurazioni.MyLabel
    Private ReadOnly txtDescrizione As New Configurazioni.MyTextBox
    Private ReadOnly lblSigla As New Configurazioni.MyLabel
    Private ReadOnly lblDescrizioneStampa As New Configurazioni.MyLabel
    Private ReadOnly txtSigla As New Configurazioni.MyTextBox
    Private ReadOnly txtDescrizioneStampa As New Configurazioni.MyTextBox

    ''' <summary>
    ''' Holds three option buttons. Only the one that is checked decides which of the rate box or
    ''' the exemption combo is visible, and how SALVA fills the record.
    ''' </summary>
    Private ReadOnly panelIva As New Configurazioni.MyPanel
    Private ReadOnly optIvaStandard As New Configurazioni.MyRadioButton
    Private ReadOnly optIvaPersonalizzata As New Configurazioni.MyRadioButton
    Private ReadOnly optIvaEsente As New Configurazioni.MyRadioButton
    Private ReadOnly lblIvaEsente As New Configurazioni.MyLabel
    Private ReadOnly lblIvaPerc As New Configurazioni.MyLabel
    Private ReadOnly cmbIvaEsente As New Configurazioni.MyComboBox
    Private ReadOnly txtIvaAliquota As New Configurazioni.MyNumericBox

    Private ReadOnly panelRitenuta As New Configurazioni.MyPanel
    Private ReadOnly lblHasRitenuta As New Configurazioni.MyLabel
    Private ReadOnly chkHasRitenuta As New Configurazioni.MyCheckBox

    Private ReadOnly tlbStandard As New Configurazioni.MyBubbleBar
    Private ReadOnly tlbBtnNuovo As New Configurazioni.MyBubbleBarButton
    Private ReadOnly tlbBtnSalva As New Configurazioni.MyBubbleBarButton
    Private ReadOnly tlbBtnAbbandona As New Configurazioni.MyBubbleBarButton
    Private ReadOnly tlbBtnElimina As New Configurazioni.MyBubbleBarButton
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyBubbleBarButton
    Private ReadOnly tlbBtnHome As New Configurazioni.MyBubbleBarButton

    Private ReadOnly btnAnnulla As New Configurazioni.MyButton

    ''' <summary>
    ''' Owns dtArchivio, the table of codes. Navigation, save, delete and the search form all read
    ''' or change this one instance.
    ''' </summary>
    Private ReadOnly GestioneCodiciIva As New Configurazioni.CodiciIva
    ''' <summary>
    ''' A hidden combo that acts as the cursor over the list of codes. Its SelectedIndex is the
    ''' current position and its SelectedValue is the key passed to GetCodiceIva_ByID.
    ''' </summary>
    Private ReadOnly cmbMuovi As New ComboBox

    ''' <summary>
    ''' True while the fields hold edits that are not saved. KeyPress and optIva_CheckedChanged set
    ''' it. Every command that replaces the fields clears it.
    ''' </summary>
    Private bModifica As Boolean
    
    ''' <summary>
    ''' The build order matters. Handlers are attached first, then the controls are added with row
    ''' and column positions. ConfiguraOggetti can size the form only after every control exists.
    ''' The cursor combo is bound next, and the search is posted last. The form stays hidden while
    ''' this runs.
    ''' </summary>
    Private Sub Archivio_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' These handlers are attached before optIvaStandard.Checked is set further down. That
        ' assignment can run optIva_CheckedChanged and set bModifica, which is why the flag is
        ' cleared at the end of Load.
        AddHandler optIvaStandard.CheckedChanged,AddressOf optIva_CheckedChanged
        AddHandler optIvaPersonalizzata.CheckedChanged,AddressOf optIva_CheckedChanged
        AddHandler optIvaEsente.CheckedChanged,AddressOf optIva_CheckedChanged

        AddHandler btnAnnulla.Click,AddressOf btnAnnulla_Click

        Me.Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            ' The title is a localized description followed by the version label and the
            ' application version in brackets.
            Me.Text = .DescrizioniInLingua(1248) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        GestioneCodiciIva.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneCodiciIva.LoadTable()

        ' Each toolbar button gets a localized tooltip that includes the name of its shortcut key,
        ' an image from the shared image list, and a click handler that forwards to
        ' FunzioniToolbar.
        tlbBtnHelp.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Help) & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        tlbBtnHelp.Image = ConfigurazioniSoftware.ToolbarImageList("HELP")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnHelp)
        AddHandler tlbBtnHelp.Click, AddressOf tlbBtnHelp_Click

        tlbBtnNuovo.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Nuovo) & " (" & ConfigurazioniSoftware.Constants.Key.Nuovo.ToString & ")"
        tlbBtnNuovo.Image = ConfigurazioniSoftware.ToolbarImageList("NUOVO")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnNuovo)
        AddHandler tlbBtnNuovo.Click, AddressOf tlbBtnNuovo_Click

        tlbBtnSalva.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Salva) & " (" & ConfigurazioniSoftware.Constants.Key.Salva.ToString & ")"
        tlbBtnSalva.Image = ConfigurazioniSoftware.ToolbarImageList("SALVA")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnSalva)
        AddHandler tlbBtnSalva.Click, AddressOf tlbBtnSalva_Click

        tlbBtnAbbandona.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Abbandona) & " (" & ConfigurazioniSoftware.Constants.Key.Abbandona.ToString & ")"
        tlbBtnAbbandona.Image = ConfigurazioniSoftware.ToolbarImageList("ABBANDONA")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnAbbandona)
        AddHandler tlbBtnAbbandona.Click, AddressOf tlbBtnAbbandona_Click

        tlbBtnElimina.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Elimina) & " (" & ConfigurazioniSoftware.Constants.Key.Elimina.ToString & ")"
        tlbBtnElimina.Image = ConfigurazioniSoftware.ToolbarImageList("ELIMINA")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnElimina)
        AddHandler tlbBtnElimina.Click, AddressOf tlbBtnElimina_Click

        ' Home has no shortcut in its tooltip. It is wired to btnAnnulla_Click, so it closes the
        ' form through FormClosing.
        tlbBtnHome.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
        tlbBtnHome.Image = ConfigurazioniSoftware.ToolbarImageList("HOME")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnHome)
        AddHandler tlbBtnHome.Click, AddressOf btnAnnulla_Click

        ' The navigation and find buttons exist only after this call, so it must run before the
        ' handlers below are attached to them.
        tlbStandard.CreateMovingButtons(ConfigurazioniSoftware)
        AddHandler tlbStandard.tlbBtnPrimo.Click, AddressOf tlbBtnPrimo_Click
        AddHandler tlbStandard.tlbBtnPrecedente.Click, AddressOf tlbBtnPrecedente_Click
        AddHandler tlbStandard.tlbBtnSuccessivo.Click, AddressOf tlbBtnSuccessivo_Click
        AddHandler tlbStandard.tlbBtnUltimo.Click, AddressOf tlbBtnUltimo_Click
        AddHandler tlbStandard.tlbBtnTrova.Click, AddressOf tlbBtnTrova_Click

        Me.Controls.Add(tlbStandard)

        ' The key box is added to the form so that it can hold the current key, but the user never
        ' sees it or edits it.
        With txtCodice
            .DataField = "Codice"
            .Enabled = False
            .Visible = False
        End With
        Me.Controls.Add(txtCodice)


        ' Positions are chained. Each label or box takes its row and column from the control
        ' before it, so a control inserted into the chain shifts every control after it.
        panelRow1.PosizioneRiga = 1
        Me.Controls.Add(panelRow1)
        With lblDescrizione
            .IndiceDescrizione = 1249
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelRow1.Controls.Add(lblDescrizione)
        With txtDescrizione
            .PosizioneRiga = lblDescrizione.PosizioneRiga
            .PosizioneColonna = 2
            .DataField = "Descrizione"
            .Definisci_MaxLenght(50)
            ' The box is sized from the screen width. On a 1920-pixel screen it is 480 pixels
            ' wide.
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        panelRow1.Controls.Add(txtDescrizione)
        With lblSigla
            .IndiceDescrizione = 1250
            .PosizioneRiga = lblDescrizione.PosizioneRiga
            .PosizioneColonna = txtDescrizione.PosizioneColonna + 1
        End With
        panelRow1.Controls.Add(lblSigla)
        With txtSigla
            .PosizioneRiga = lblSigla.PosizioneRiga
            .PosizioneColonna = lblSigla.PosizioneColonna + 1
            .DataField = "Sigla"
            .Definisci_MaxLenght(3)
        End With
        panelRow1.Controls.Add(txtSigla)
        With lblDescrizioneStampa
            .IndiceDescrizione = 1251
            .PosizioneRiga = lblSigla.PosizioneRiga
            .PosizioneColonna = txtSigla.PosizioneColonna + 1
        End With
        panelRow1.Controls.Add(lblDescrizioneStampa)
        With txtDescrizioneStampa
            .PosizioneRiga = lblDescrizioneStampa.PosizioneRiga
            .PosizioneColonna = lblDescrizioneStampa.PosizioneColonna + 1
            .DataField = "DescrizioneStampa"
            .Definisci_MaxLenght(20)
        End With
        panelRow1.Controls.Add(txtDescrizioneStampa)

        ' The VAT panel sits on the row after the first panel. The withholding panel shares that
        ' row, and ConfiguraOggetti later places it to the right.
        panelIva.PosizioneRiga = panelRow1.PosizioneRiga + 1
        Me.Controls.Add(panelIva)
        With optIvaStandard
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            ' The label shows the current default rate from CurrentOptions, trimmed and followed
            ' by a percent sign.
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(772) & " (" & ConfigurazioniSoftware.CurrentOptions.AliquotaIVA.ToString.Trim & " %)"
            .Checked = True
        End With
        panelIva.Controls.Add(optIvaStandard)
        With optIvaPersonalizzata
            .PosizioneRiga = optIvaStandard.PosizioneRiga + 1
            .PosizioneColonna = optIvaStandard.PosizioneColonna
            .IndiceDescrizione = 773
        End With
        panelIva.Controls.Add(optIvaPersonalizzata)
        ' The custom rate box and its percent label start hidden. optIva_CheckedChanged shows them
        ' only while optIvaPersonalizzata is checked.
        With txtIvaAliquota
            .PosizioneRiga = optIvaPersonalizzata.PosizioneRiga
            .PosizioneColonna = optIvaPersonalizzata.PosizioneColonna + 1
            .DataField = "IvaAliquota"
            .Definisci_Limiti(99, 0, 2)
            .Visible = False
        End With
        panelIva.Controls.Add(txtIvaAliquota)
        With lblIvaPerc
            .PosizioneRiga = txtIvaAliquota.PosizioneRiga
            .Text = "%"
            .Visible = False
        End With
        panelIva.Controls.Add(lblIvaPerc)
        With optIvaEsente
            .PosizioneRiga = optIvaPersonalizzata.PosizioneRiga + 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 1437
        End With
        panelIva.Controls.Add(optIvaEsente)
        With lblIvaEsente
            .IndiceDescrizione = 1438
            .PosizioneRiga = optIvaEsente.PosizioneRiga
            .PosizioneColonna = optIvaEsente.PosizioneColonna + 1
        End With
        panelIva.Controls.Add(lblIvaEsente)
        ' DropDownList allows only values that are in the list. The list is GlobalIvaEsenzioni, so
        ' SelectedValue is one of its Key values, and SALVA stores it as
        ' FatturaElettronicaIvaCodice.
        With cmbIvaEsente
            .PosizioneRiga = lblIvaEsente.PosizioneRiga
            .PosizioneColonna = lblIvaEsente.PosizioneColonna + 1
            ' On a 1920-pixel screen, 1920 × 0.12 = 230.4, which is stored as a width of 230.
            .Width = My.Computer.Screen.Bounds.Width * 0.12
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        panelIva.Controls.Add(cmbIvaEsente)
        With cmbIvaEsente
            .DisplayMember = "Descrizione"
            .ValueMember = "Key"
            .DataSource = ConfigurazioniSoftware.GlobalIvaEsenzioni
        End With

        ' The withholding panel gets the same row as the VAT panel. Its horizontal place is
        ' computed only in ConfiguraOggetti.
        panelRitenuta.PosizioneRiga = panelIva.PosizioneRiga
        Me.Controls.Add(panelRitenuta)
        With lblHasRitenuta
            .IndiceDescrizione = 1253
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IsMultiLine = False
        End With
        panelRitenuta.Controls.Add(lblHasRitenuta)
        With chkHasRitenuta
            .PosizioneRiga = lblHasRitenuta.PosizioneRiga
            .PosizioneColonna = lblHasRitenuta.PosizioneColonna + 1
            .DataField = "HasRitenuta"
        End With
        panelRitenuta.Controls.Add(chkHasRitenuta)

        ' The cancel button goes one row below the panels. ConfiguraOggetti aligns it to the right
        ' edge of the widest row.
        With btnAnnulla
            .IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla
            .PosizioneRiga = panelRitenuta.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnAnnulla)

        ' Must run after every control has been added, because it computes positions from their
        ' final widths.
        Me.ConfiguraOggetti()

        ' The cursor combo is bound with Codice as both the display and the value member. Items
        ' follow the order that GestioneCodiciIva.Load returns.
        With cmbMuovi
            .Enabled = False
            .Visible = False
        End With
        Me.Controls.Add(cmbMuovi)
        With cmbMuovi
            .DisplayMember = "Codice"
            .ValueMember = "Codice"
            .DataSource = GestioneCodiciIva.Load
        End With

        ' Clears any flag set by the option assignments above, so the first search does not ask
        ' about edits that do not exist.
        bModifica = False
        ' The form opens on the search. If the search is left without a choice, the form closes.
        ' Posted: the search runs once the form is shown, so that cancelling it can close the form.
        BeginInvoke(New Action(Sub() FunzioniToolbar("TROVA")))

        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Enter is turned into Tab, so it moves focus to the next field instead of being typed.
    ''' </summary>
    Private Sub Archivio_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            Call SendKeys.Send(vbTab)
            Exit Sub
        End If
        If bModifica = False Then
            ' The record counts as modified as soon as the active control's trimmed text differs
            ' from its old value, ignoring case. A change of case alone is not counted.
            ' The comparison is queued so that it runs once the key has been applied to the field.
            Me.BeginInvoke(New MethodInvoker(Sub()
                                                 If Configurazioni.MyObjDefinition.objActiveControl.Oggetto.Text.Trim.ToUpper <> Configurazioni.MyObjDefinition.objActiveControl.OldValue.Trim.ToUpper Then
                                                     bModifica = True
                                                 End If
                                             End Sub))
        End If
    End Sub

    ''' <summary>
    ''' Each shortcut maps to the same code its toolbar button sends. The checks run in order and
    ''' the first match wins. The Ricerca key opens the search.
    ''' </summary>
    Private Sub Archivio_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            Call FunzioniToolbar("HELP")
            Exit Sub
        End If
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Nuovo Then
            Call FunzioniToolbar("NUOVO")
            Exit Sub
        End If
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Salva Then
            Call FunzioniToolbar("SALVA")
            Exit Sub
        End If
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Abbandona Then
            Call FunzioniToolbar("ABBANDONA")
            Exit Sub
        End If
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Elimina Then
            Call FunzioniToolbar("ELIMINA")
            Exit Sub
        End If
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Ricerca Then
            Call FunzioniToolbar("TROVA")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Asks about unsaved edits with No as the default button, and No keeps the form open. The form
    ''' is reached from btnAnnulla, Home and a search left without a choice. Before that last case
    ''' TROVA clears bModifica, so that path closes without a prompt.
    ''' </summary>
    Private Sub Archivio_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If bModifica Then
            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        Me.Dispose()
    End Sub
    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
    ''' <summary>
    ''' Positions the withholding panel, the cancel button and the form's own size from the measured
    ''' controls. Example with a factor of 1: panelIva at Left 10 and 300 wide puts panelRitenuta at
    ''' 320. If it is 150 wide its right edge is 470. If the first row ends at 600, the width is
    ''' 600. A 100-wide button then goes at 500, and the form is 620 wide.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        Call ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        panelRitenuta.Left = panelIva.Left + panelIva.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Dim Width As Integer = panelRitenuta.Left + panelRitenuta.Width
        Width = Math.Max(Width, panelRow1.Left + panelRow1.Width)
        btnAnnulla.Left = (Width - btnAnnulla.Width)

        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        ' Keeps the toolbar tooltip flush with the right edge of the form and as tall as the
        ' toolbar.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height
        Me.CenterToScreen()
    End Sub
    Private Sub tlbBtnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call FunzioniToolbar("HELP")
    End Sub
    Private Sub tlbBtnNuovo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call FunzioniToolbar("NUOVO")
    End Sub
    Private Sub tlbBtnSalva_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call FunzioniToolbar("SALVA")
    End Sub
    Private Sub tlbBtnAbbandona_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call FunzioniToolbar("ABBANDONA")
    End Sub
    Private Sub tlbBtnElimina_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call FunzioniToolbar("ELIMINA")
    End Sub
    Private Sub tlbBtnPrimo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call FunzioniToolbar("PRIMO")
    End Sub
    Private Sub tlbBtnPrecedente_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call FunzioniToolbar("PRECEDENTE")
    End Sub
    Private Sub tlbBtnSuccessivo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call FunzioniToolbar("SUCCESSIVO")
    End Sub
    Private Sub tlbBtnUltimo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call FunzioniToolbar("ULTIMO")
    End Sub
    Private Sub tlbBtnTrova_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call FunzioniToolbar("TROVA")
    End Sub
    ''' <summary>
    ''' The single dispatcher for every toolbar button, shortcut key and internal call. A code that
    ''' matches no case does nothing.
    ''' </summary>
    Private Sub FunzioniToolbar(CodiceFunzione As String)

        Select Case CodiceFunzione

            Case "HELP"
                With ConfigurazioniSoftware
                    ' Only the exact value "ITALIANO" opens the Italian help topic. Any other
                    ' language opens the English one.
                    If .CurrentOptions.LinguaUtente = "ITALIANO" Then
                        .Help_Avvia("Archivio Codici IVA")
                    Else
                        .Help_Avvia("VAT Codes File")
                    End If
                End With

            Case "PRIMO"
                ' Does nothing when the table is empty or when the user refuses to drop unsaved
                ' edits. Otherwise it moves the cursor to index 0 and shows that record.
                If GestioneCodiciIva.dtArchivio.Rows.Count = 0 _
                OrElse (bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No) Then
                    Exit Sub
                End If
                Cursor = Cursors.WaitCursor
                cmbMuovi.SelectedIndex = 0
                Call AggiornaVisualizzazione(GestioneCodiciIva.GetCodiceIva_ByID(cmbMuovi.SelectedValue))
                bModifica = False
                Cursor = Cursors.Default
            Case "PRECEDENTE"
                ' Also stops at the first item, and when the cursor text is empty, which means no
                ' stored record is being shown.
                If GestioneCodiciIva.dtArchivio.Rows.Count = 0 _
                OrElse cmbMuovi.SelectedIndex = 0 _
                OrElse cmbMuovi.Text.Trim.Length = 0 _
                OrElse (bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No) Then
                    Exit Sub
                End If
                Cursor = Cursors.WaitCursor
                ' The current index is read first because the next line resets it to 0. For
                ' example, from index 3 the cursor ends on 2.
                Dim intCurrentIndex As Integer = cmbMuovi.SelectedIndex
                cmbMuovi.SelectedIndex = 0
                cmbMuovi.SelectedIndex = intCurrentIndex - 1
                Call AggiornaVisualizzazione(GestioneCodiciIva.GetCodiceIva_ByID(cmbMuovi.SelectedValue))
                bModifica = False
                Cursor = Cursors.Default
            Case "SUCCESSIVO"
                ' Stops on the last item, at index Items.Count - 1. With 5 codes, index 4 stays
                ' where it is.
                If GestioneCodiciIva.dtArchivio.Rows.Count = 0 _
                OrElse cmbMuovi.SelectedIndex = cmbMuovi.Items.Count - 1 _
                OrElse cmbMuovi.Text.Trim.Length = 0 _
                OrElse (bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No) Then
                    Exit Sub
                End If
                Cursor = Cursors.WaitCursor
                Dim intCurrentIndex As Integer = cmbMuovi.SelectedIndex
                cmbMuovi.SelectedIndex = 0
                cmbMuovi.SelectedIndex = intCurrentIndex + 1
                Call AggiornaVisualizzazione(GestioneCodiciIva.GetCodiceIva_ByID(cmbMuovi.SelectedValue))
                bModifica = False
                Cursor = Cursors.Default
            Case "ULTIMO"
                If GestioneCodiciIva.dtArchivio.Rows.Count = 0 _
                OrElse (bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No) _
                Then
                    Exit Sub
                End If
                Cursor = Cursors.WaitCursor
                cmbMuovi.SelectedIndex = cmbMuovi.Items.Count - 1
                Call AggiornaVisualizzazione(GestioneCodiciIva.GetCodiceIva_ByID(cmbMuovi.SelectedValue))
                bModifica = False
                Cursor = Cursors.Default
            Case "NUOVO"
                ' Clears the form and the key, so the next SALVA treats the fields as a new
                ' record. The defaults are the standard rate with withholding checked. The flag is
                ' cleared after these assignments, because they can set it through the option
                ' handler.
                If bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) _
                    = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If

                Cursor = Cursors.WaitCursor
                Call ConfigurazioniSoftware.AzzeraForm(Me)
                txtCodice.Text = String.Empty
                txtDescrizione.Focus()
                optIvaStandard.Checked = True
                chkHasRitenuta.Checked = True
                bModifica = False
                Cursor = Cursors.Default
            Case "SALVA"
                ' Runs the duplicate check only for a new record with a non-empty description
                ' while the table has rows. If GetCodice finds a code above 0 for the same trimmed
                ' description, a warning is shown and nothing is saved. Edits to existing records
                ' are not checked.
                If txtCodice.Text.Length = 0 _
                AndAlso GestioneCodiciIva.dtArchivio.Rows.Count > 0 _
                AndAlso txtDescrizione.Text.Trim.Length > 0 _
                AndAlso GestioneCodiciIva.GetCodice(txtDescrizione.Text.Trim).Codice > 0 Then
                    MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(190), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                Cursor = Cursors.WaitCursor
                ' Codice is filled only when a key is on screen. A new record is passed to Save
                ' without one.
                Dim GestioneCodiciIvaClass As New Configurazioni.CodiceIvaClass
                With GestioneCodiciIvaClass
                    If txtCodice.TextLength > 0 Then
                        .Codice = Integer.Parse(txtCodice.Text)
                    End If
                    .Descrizione = txtDescrizione.Text.Trim
                    .Sigla = txtSigla.Text.Trim
                    .DescrizioneStampa = txtDescrizioneStampa.Text.Trim
                    ' Standard sets only the flag. Exempt stores rate 0 and the chosen exemption
                    ' key. Custom stores the integer typed in the rate box.
                    If optIvaStandard.Checked Then
                        .HasAliquotaStandard = True
                    Else
                        If optIvaEsente.Checked Then
                            .HasAliquotaStandard = False
                            .AliquotaIva = 0
                            .FatturaElettronicaIvaCodice = cmbIvaEsente.SelectedValue.ToString
                        Else
                            .HasAliquotaStandard = False
                            .AliquotaIva = Integer.Parse(txtIvaAliquota.Text)
                        End If
                    End If
                    .HasRitenuta = chkHasRitenuta.Checked
                End With
                GestioneCodiciIva.Save(GestioneCodiciIvaClass)
                ' A new code takes the key that Save gave to the row it added last, so the next
                ' SALVA updates it and navigation starts from it.
                If txtCodice.TextLength = 0 Then txtCodice.Text = GestioneCodiciIva.dtArchivio.Rows(GestioneCodiciIva.dtArchivio.Rows.Count - 1)("Codice").ToString
                ' Rebinding reloads the list of codes, so a newly saved key becomes reachable by
                ' navigation.
                If cmbMuovi.DataSource Is Nothing Then
                    With cmbMuovi
                        .DisplayMember = "Codice"
                        .ValueMember = "Codice"
                    End With
                End If
                cmbMuovi.DataSource = GestioneCodiciIva.Load
                ' Setting Text to the saved key moves the cursor onto it, so PRECEDENTE and
                ' SUCCESSIVO continue from the record just saved.
                cmbMuovi.Text = txtCodice.Text
                bModifica = False
                Cursor = Cursors.Default
            Case "ABBANDONA"
                ' Drops edits without asking. A stored record is read again from the table by its
                ' key, and a new record becomes an empty NUOVO form. The flag is cleared first so
                ' that NUOVO does not prompt.
                Cursor = Cursors.WaitCursor
                If txtCodice.TextLength > 0 Then
                    bModifica = False
                    Call AggiornaVisualizzazione(GestioneCodiciIva.GetCodiceIva_ByID(Integer.Parse(txtCodice.Text)))
                Else
                    bModifica = False
                    Call FunzioniToolbar("NUOVO")
                End If
                Cursor = Cursors.Default
            Case "ELIMINA"
                If txtCodice.Text.Length = 0 Then
                    Exit Sub
                End If
                ' Code 1 is refused with a warning. Every other code needs a Yes on a prompt that
                ' names its description, and No is the default button.
                If txtCodice.Text = "1" Then
                    MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(263), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(191) & " '" & txtDescrizione.Text.Trim & "'?", ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) _
                = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                Cursor = Cursors.WaitCursor
                ' The filter is built from the key text, for example "Codice = 7". The matching
                ' row is removed from dtArchivio, SaveTable writes the table, and PRIMO then shows
                ' the first record.
                Dim dvTemp As New DataView(GestioneCodiciIva.dtArchivio, "Codice = " & txtCodice.Text, String.Empty, DataViewRowState.CurrentRows)
                GestioneCodiciIva.dtArchivio.Rows.Remove(dvTemp(0).Row)
                GestioneCodiciIva.SaveTable()
                bModifica = False
                Call FunzioniToolbar("PRIMO")
                Cursor = Cursors.Default
            Case "TROVA"
                If bModifica _
                AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                ' Reset before the search too: the user has agreed to drop the edits, and
                ' cancelling the search closes the form without asking again.
                bModifica = False
                Call RicercaCodice()
                ' Cleared again after the search, because showing the chosen record in
                ' AggiornaVisualizzazione can check an option button and set the flag.
                bModifica = False
        End Select

    End Sub
    ''' <summary>
    ''' Shared by all three VAT options. It shows only the inputs that belong to the checked option.
    ''' Any change, including one made from code, marks the record as modified.
    ''' </summary>
    Private Sub optIva_CheckedChanged(sender As Object, e As EventArgs)
        txtIvaAliquota.Visible = optIvaPersonalizzata.Checked
        lblIvaPerc.Visible = optIvaPersonalizzata.Checked
        lblIvaEsente.Visible = optIvaEsente.Checked
        cmbIvaEsente.Visible = optIvaEsente.Checked
        bModifica = True
    End Sub
    ''' <summary>
    ''' Does nothing on an empty table, so the form stays open with blank fields. Otherwise this
    ''' form is hidden while the modal search works directly on the same dtArchivio. Leaving without
    ''' a choice closes this form. A selection with no row starts a new record.
    ''' </summary>
    Private Sub RicercaCodice()
        If GestioneCodiciIva.dtArchivio.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim GestioneForm As New Ricerca.CodiciIva
        Me.Visible = False
        With GestioneForm
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .dtCodiciIva = GestioneCodiciIva.dtArchivio
            .ShowDialog()
            If .bSeleziona = True Then
                bModifica = False
                If .RowCodiceIva Is Nothing = False Then
                    ' The key and the cursor text are cleared before the chosen record is loaded
                    ' into the fields by its Codice.
                    txtCodice.Text = String.Empty
                    cmbMuovi.Text = txtCodice.Text
                    Call AggiornaVisualizzazione(GestioneCodiciIva.GetCodiceIva_ByID(.RowCodiceIva("Codice")))
                Else
                    Call FunzioniToolbar("NUOVO")
                End If
                Me.Visible = True
            Else
                Me.Close()
            End If
            .Dispose()
        End With
    End Sub
    ''' <summary>
    ''' Copies a record into the fields. The option is chosen in order: the standard flag first,
    ''' then a rate of 0 as exempt with its exemption key selected, and otherwise a custom rate. So
    ''' a non-standard record with rate 0 always shows as exempt. The flag is not reset here, so
    ''' callers clear bModifica afterwards.
    ''' </summary>
    Private Sub AggiornaVisualizzazione(ByVal CodiceIva As Configurazioni.CodiceIvaClass)
        With CodiceIva
            txtCodice.Text = .Codice.ToString
            txtDescrizione.Text = .Descrizione.ToString
            txtSigla.Text = .Sigla.ToString
            txtDescrizioneStampa.Text = .DescrizioneStampa

            If .HasAliquotaStandard Then
                optIvaStandard.Checked = True
            ElseIf .AliquotaIva = 0 Then
                optIvaEsente.Checked = True
                cmbIvaEsente.SelectedValue = .FatturaElettronicaIvaCodice
            Else
                optIvaPersonalizzata.Checked = True
                txtIvaAliquota.Text = .AliquotaIva.ToString
            End If

            chkHasRitenuta.Checked = .HasRitenuta
        End With
    End Sub
End Class
