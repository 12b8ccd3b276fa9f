' Maintains the materials archive in a form built entirely in code: each material has a
' description, a unit amount, a VAT code and an optional set of clients it is limited to.
' Archivio_Load creates and places the controls by row and column, fills the VAT combo and the
' client tree, and then calls ConfiguraOggetti, which sizes the form from the final control
' positions. Toolbar clicks and shortcut keys both go to FunzioniToolbar by the same code strings,
' and that method drives new, save, abandon, delete and search against
' GestioneMateriali.dtArchivio. bModifica records unsaved typing and is checked before any action
' that would discard it, and RowMateriali is the row currently shown. ConfigurazioniSoftware must
' be set before the form loads and GestioneMateriali before any toolbar action, because neither is
' created in this class.
Option Explicit On
Option Strict On

Public Class Archivio
    Inherits Configurazioni.MyForm

    ''' <summary>
    ''' Backing field for ConfigurazioniSoftware; Load and every handler dereference it, so it has
    ''' to be assigned before the form is shown.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

    Private ReadOnly lblDescrizione As New Configurazioni.MyLabel
    Private ReadOnly txtCodice As New Configurazioni.MyNumericBox
    Private ReadOnly txtDescrizione As New Configurazioni.MyTextBox

    Private ReadOnly panelRiga2 As New Configurazioni.MyPanel
    Private ReadOnly lblImportoUnitario As New Configurazioni.MyLabel
    Private ReadOnly txtImportoUnitario As New Configurazioni.MyNumericBox
    Private ReadOnly lblCodiceIva As New Configurazioni.MyLabel
    Private ReadOnly cmbCodiceIva As New Configurazioni.MyComboBox
    Private ReadOnly btnCodiciIva As New Configurazioni.MyButton

    Private ReadOnly optAll As New Configurazioni.MyRadioButton
    Private ReadOnly optSeleziona As New Configurazioni.MyRadioButton

    ''' <summary>
    ''' Checkable client list bound to the IDClienti field; it is shown only while optSeleziona is
    ''' checked.
    ''' </summary>
    Private ReadOnly tvwClienti As New Configurazioni.MyTreeViewCheck

    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbSep1 As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnNuovo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnSalva As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnAbbandona As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnElimina As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnTrova As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton

    Private ReadOnly btnAnnulla As New Configurazioni.MyButton

    ''' <summary>
    ''' Row currently on screen; it is set by a search or a successful save, refilled by ABBANDONA
    ''' and removed by ELIMINA, and stays Nothing until one of the first two happens.
    ''' </summary>
    Private RowMateriali As DataRow
    ''' <summary>
    ''' Not created here; the caller supplies it, and SALVA, ELIMINA and TROVA all read its
    ''' dtArchivio table.
    ''' </summary>
    Public GestioneMateriali As Configurazioni.Materiali
    Private ReadOnly GestioneClienti As New Configurazioni.Clienti
    Private ReadOnly GestioneCodiciIva As New Configurazioni.CodiciIva

    ''' <summary>
    ''' True once the user has typed into the current entry; NUOVO, TROVA and closing ask for
    ''' confirmation while it is set, and each completed toolbar action clears it.
    ''' </summary>
    Private bModifica As Boolean

    Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

    Private Sub Archivio_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Handlers are attached in code rather than with Handles, so they are added once per load
        ' of this form.
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler optAll.CheckedChanged, AddressOf optClienti_CheckedChanged
        AddHandler optSeleziona.CheckedChanged, AddressOf optClienti_CheckedChanged
        AddHandler btnCodiciIva.Click, AddressOf btnCodiciIva_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while controls are added and moved, and is shown again only after
        ' ConfiguraOggetti has sized it.
        Me.Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            ' The title is a localized caption followed by the localized version label and the
            ' application version in brackets.
            Me.Text = .DescrizioniInLingua(763) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With
        GestioneClienti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneCodiciIva.ConfigurazioniSoftware = ConfigurazioniSoftware
        ' Buttons appear in the order added, with the separator between Elimina and Trova; the Tag
        ' strings set below are what tlbStandard_ButtonClick dispatches on, so they must match its
        ' Case labels.
        With tlbStandard.Buttons
            .Add(tlbBtnHelp)
            .Add(tlbBtnNuovo)
            .Add(tlbBtnSalva)
            .Add(tlbBtnAbbandona)
            .Add(tlbBtnElimina)
            .Add(tlbSep1)
            .Add(tlbBtnTrova)
        End With
        With tlbStandard
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
            With tlbBtnNuovo
                .ImageKey = "NUOVO"
                .IndiceDescrizione = 41
                .Tag = "NUOVO"
            End With
            With tlbBtnSalva
                .ImageKey = "SALVA"
                .IndiceDescrizione = 42
                .Tag = "SALVA"
            End With
            With tlbBtnAbbandona
                .ImageKey = "ABBANDONA"
                .IndiceDescrizione = 43
                .Tag = "ABBANDONA"
            End With
            With tlbBtnElimina
                .ImageKey = "ELIMINA"
                .IndiceDescrizione = 44
                .Tag = "ELIMINA"
            End With
            tlbSep1.Style = ToolBarButtonStyle.Separator
            With tlbBtnTrova
                .ImageKey = "TROVA"
                .IndiceDescrizione = 45
                .Tag = "TROVA"
            End With
        End With
        Me.Controls.Add(tlbStandard)


        ' Holds the record key, hidden from the user; an empty value means the entry has never
        ' been saved, and SALVA, ABBANDONA and ELIMINA branch on that.
        With txtCodice
            .DataField = "Codice"
            .Enabled = False
            .Visible = False
        End With
        Me.Controls.Add(txtCodice)

        With lblDescrizione
            .IndiceDescrizione = 764
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblDescrizione)

        With txtDescrizione
            .PosizioneRiga = lblDescrizione.PosizioneRiga
            .PosizioneColonna = 2
            .DataField = "Descrizione"
            .Definisci_MaxLenght(500)
        End With
        Me.Controls.Add(txtDescrizione)

        ' The panel takes the row after the description, and its own children count rows and
        ' columns from 1 inside the panel.
        panelRiga2.PosizioneRiga = txtDescrizione.PosizioneRiga + 1
        Me.Controls.Add(panelRiga2)

        With lblImportoUnitario
            .IndiceDescrizione = 765
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelRiga2.Controls.Add(lblImportoUnitario)

        With txtImportoUnitario
            .PosizioneRiga = lblImportoUnitario.PosizioneRiga
            .PosizioneColonna = lblImportoUnitario.PosizioneColonna + 1
            .DataField = "ImportoUnitario"
            .Definisci_Limiti(999999, 0, 3)
        End With
        panelRiga2.Controls.Add(txtImportoUnitario)

        With lblCodiceIva
            .IndiceDescrizione = 1260
            .PosizioneRiga = lblImportoUnitario.PosizioneRiga
            .PosizioneColonna = txtImportoUnitario.PosizioneColonna + 1
        End With
        panelRiga2.Controls.Add(lblCodiceIva)

        With cmbCodiceIva
            .DropDownStyle = ComboBoxStyle.DropDownList
            .PosizioneRiga = lblCodiceIva.PosizioneRiga
            .PosizioneColonna = lblCodiceIva.PosizioneColonna + 1
            .DataField = "CodiceIva"
            .Definisci_MaxLenght(40)
        End With
        panelRiga2.Controls.Add(cmbCodiceIva)

        ' The list is bound after the combo is placed; Codice is the stored value and
        ' DescrizioneCompleta the shown text, and btnCodiciIva_Click repeats this same binding
        ' after reloading.
        With cmbCodiceIva
            .DisplayMember = "DescrizioneCompleta"
            .ValueMember = "Codice"
            .DataSource = GestioneCodiciIva.Load()
        End With

        With btnCodiciIva
            .PosizioneRiga = cmbCodiceIva.PosizioneRiga
            .PosizioneColonna = cmbCodiceIva.PosizioneColonna + 1
            ' The 30-unit square is scaled by the screen factors, so a factor of 1.5 gives a 45 by
            ' 45 pixel button.
            .Height = CInt(30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Width = CInt(30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            .Image = ConfigurazioniSoftware.imlStandard.Images("APRI")
        End With
        panelRiga2.Controls.Add(btnCodiciIva)


        ' All clients is the default choice, so a new or reset entry applies to every client and
        ' the tree stays hidden.
        With optAll
            .PosizioneRiga = panelRiga2.PosizioneRiga + 1
            .PosizioneColonna = lblDescrizione.PosizioneColonna
            .IndiceDescrizione = 999
            .Checked = True
        End With
        Me.Controls.Add(optAll)

        With optSeleziona
            .PosizioneRiga = optAll.PosizioneRiga + 1
            .PosizioneColonna = optAll.PosizioneColonna
            .IndiceDescrizione = 1000
            .Checked = False
        End With
        Me.Controls.Add(optSeleziona)


        With tvwClienti
            .PosizioneRiga = optSeleziona.PosizioneRiga + 1
            .PosizioneColonna = optSeleziona.PosizioneColonna + 1
            .DataField = "IDClienti"
            .ImageList = ConfigurazioniSoftware.imlCheck
            .MaxVisibleNodes = 20
            .Scrollable = True
            .Visible = False
        End With
        Me.Controls.Add(tvwClienti)
        Dim infoCliente As Configurazioni.ClienteClass
        ' Clients are loaded ordered by RagioneSociale; each node shows the name and carries the
        ' client code in its Tag.
        For Each infoCliente In GestioneClienti.Load("RagioneSociale", False, False, False, 0, False)
            Dim nodoCliente As New Configurazioni.MyTreeViewNodeCheck
            With nodoCliente
                .Tag = infoCliente.Codice
                .Text = infoCliente.RagioneSociale
            End With
            tvwClienti.Nodes.Add(nodoCliente)
        Next

        btnAnnulla.IndiceDescrizione = 6
        Me.Controls.Add(btnAnnulla)

        ' Must run after every control exists, since it reads their final positions to place the
        ' Annulla button and size the form.
        Me.ConfiguraOggetti()

        Me.Visible = True
    End Sub

    Private Sub Archivio_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter is turned into Tab so it moves to the next field instead of confirming anything.
        If e.KeyChar = Chr(13) Then
            SendKeys.Send(Chr(9))
        Else
            ' Only tested while the flag is still False; once set it stays True until a toolbar
            ' action clears it.
            If Not bModifica Then
                ' An entry counts as modified when a printable character or Backspace is typed or the active
                ' control's text differs from its old value, ignoring case and surrounding spaces.
                If Not Char.IsControl(e.KeyChar) OrElse e.KeyChar = ControlChars.Back OrElse Configurazioni.MyObjDefinition.objActiveControl.Oggetto.Text.Trim.ToUpper <> Configurazioni.MyObjDefinition.objActiveControl.OldValue.Trim.ToUpper Then bModifica = True
            End If
        End If
    End Sub

    Private Sub Archivio_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' The shortcut keys map to the same codes as the toolbar buttons; the help topic name is
        ' chosen by the user's language.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Archivio Materiali")
            Else
                ConfigurazioniSoftware.Help_Avvia("Materials File")
            End If
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Nuovo Then
            FunzioniToolbar("NUOVO")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Salva Then
            FunzioniToolbar("SALVA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Abbandona Then
            FunzioniToolbar("ABBANDONA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Elimina Then
            FunzioniToolbar("ELIMINA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Ricerca Then
            FunzioniToolbar("TROVA")
        End If
    End Sub

    Private Sub Archivio_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' With unsaved edits the user is asked to confirm, and No is the default button, so
        ' pressing Enter keeps the form open; answering No cancels the close.
        If bModifica Then
            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Return
            End If
        End If
        ' Disposal here is what RicercaMateriale tests with IsDisposed after calling Close, to
        ' tell whether the user refused to close.
        Me.Dispose()
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub


#Region "FunzioniForm"
    Private Sub ConfiguraOggetti()
        With ConfigurazioniSoftware
            ' The standard setup fills the captions first, so the shortcut key name can then be
            ' appended; a key whose Keys name were F5 would add " (F5)" to the tooltip.
            .ConfigurazioneStandardOggetti(Me, Nothing)
            With tlbBtnHelp
                .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
            End With
            With tlbBtnNuovo
                .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Nuovo.ToString & ")"
            End With
            With tlbBtnSalva
                .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Salva.ToString & ")"
            End With
            With tlbBtnAbbandona
                .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Abbandona.ToString & ")"
            End With
            With tlbBtnElimina
                .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Elimina.ToString & ")"
            End With
            With tlbBtnTrova
                .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Ricerca.ToString & ")"
            End With

            With lblImportoUnitario
                ' The currency from the current options is appended to the unit amount caption.
                .Text &= " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
            End With

            panelRiga2.Left = lblDescrizione.Left
            tvwClienti.Top = optSeleziona.Top

            ' Annulla sits 20 scaled units below the tree, with its right edge aligned to the
            ' description box's right edge; the form size is then derived from it, so with the
            ' button top at 400, height 30 and a factor of 1 the form is 400 + 30 + 45 = 475 high.
            btnAnnulla.Top = CInt(tvwClienti.Top + tvwClienti.Height + 20 * .Constants.Screen.Height_FattoreMoltiplicativo)
            btnAnnulla.Left = txtDescrizione.Left + txtDescrizione.Width - btnAnnulla.Width

            Me.Width = CInt(btnAnnulla.Left + btnAnnulla.Width + 20 * .Constants.Screen.Width_FattoreMoltiplicativo)
            Me.Height = CInt(btnAnnulla.Top + btnAnnulla.Height + 45 * .Constants.Screen.Height_FattoreMoltiplicativo)
        End With
        ' The toolbar tooltip area is pinned to the right edge of the final form width and given
        ' the toolbar's height.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()
    End Sub

    Private Sub btnCodiciIva_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' This form is hidden while the VAT code archive is open; afterwards the table is reloaded
        ' and the combo rebound, so codes added or changed there appear in the list.
        Me.Visible = False
        With New CodiciIva.Archivio
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .ShowDialog()
        End With
        GestioneCodiciIva.LoadTable()
        With cmbCodiceIva
            .DisplayMember = "DescrizioneCompleta"
            .ValueMember = "Codice"
            .DataSource = GestioneCodiciIva.Load()
        End With
        Me.Visible = True
    End Sub
#End Region

#Region "ToolBarFunction"
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        ' The button's Tag decides the action; HELP is handled here, and every other tag goes to
        ' FunzioniToolbar with the same string.
        Select Case e.Button.Tag.ToString
            Case "NUOVO" : FunzioniToolbar("NUOVO")
            Case "SALVA" : FunzioniToolbar("SALVA")
            Case "ABBANDONA" : FunzioniToolbar("ABBANDONA")
            Case "ELIMINA" : FunzioniToolbar("ELIMINA")
            Case "TROVA" : FunzioniToolbar("TROVA")
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Archivio Materiali")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Materials File")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Runs one toolbar action chosen by its code string; codes that match no Case do nothing.
    ''' </summary>
    Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)
        Dim Riga As DataRow
        Select Case CodiceFunzione
            Case "NUOVO"
                ' Discarding unsaved edits needs a Yes; No, which is the default button, leaves
                ' the entry untouched.
                If bModifica Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub
                End If
                Me.Cursor = Cursors.WaitCursor
                ConfigurazioniSoftware.AzzeraForm(Me)
                txtCodice.Text = String.Empty
                ' A new entry starts on the VAT code whose Codice is 1.
                cmbCodiceIva.SelectedValue = 1
                optAll.Checked = True
                txtDescrizione.Focus()
                bModifica = False
                Me.Cursor = Cursors.Default
            Case "SALVA"
                ' Duplicate check, only for an unsaved entry with a non-empty description and a
                ' non-empty archive: if GetMateriale finds a material with that description
                ' (Codice above 0), saving is refused with a warning. Editing an existing entry
                ' skips this check.
                If txtCodice.Text.Trim.Length = 0 AndAlso GestioneMateriali.dtArchivio.Rows.Count > 0 AndAlso txtDescrizione.Text.Trim.Length > 0 AndAlso GestioneMateriali.GetMateriale(txtDescrizione.Text.Trim).Codice > 0 Then
                    MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(190), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                Me.Cursor = Cursors.WaitCursor
                If txtCodice.Text.Trim.Length = 0 Then
                    ' The free code is written into txtCodice before SalvataggioDati runs, so it
                    ' is saved into the newly added row together with the other fields.
                    txtCodice.Text = GestioneMateriali.GetFreeNumber.ToString
                    Riga = GestioneMateriali.dtArchivio.Rows.Add
                Else
                    Riga = RowMateriali
                End If
                ' With All clients checked, the client list is stored empty so the material is not
                ' limited to any client.
                If optAll.Checked Then Riga.Item("IDClienti") = String.Empty
                ' Only a successful save updates RowMateriali and clears the flag, but SaveTable
                ' runs in either case.
                If ConfigurazioniSoftware.SalvataggioDati(Me, Riga) Then
                    RowMateriali = Riga
                    bModifica = False
                End If
                GestioneMateriali.SaveTable()
                Me.Cursor = Cursors.Default
            Case "ABBANDONA"
                Me.Cursor = Cursors.WaitCursor
                ' A saved entry is reloaded from RowMateriali, throwing away the edits; an unsaved
                ' one is simply cleared.
                If txtCodice.Text.Length > 0 Then
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    ConfigurazioniSoftware.RiempiForm(Me, RowMateriali)
                Else
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    txtCodice.Text = String.Empty
                End If
                bModifica = False
                Me.Cursor = Cursors.Default
            Case "ELIMINA"
                ' Deletion needs a saved entry and a Yes to a prompt that quotes the description;
                ' No is the default button.
                If txtCodice.Text.Trim.Length = 0 OrElse MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(191) & " '" & txtDescrizione.Text.Trim & "'?", ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub
                Me.Cursor = Cursors.WaitCursor

                ' The material's movements are deleted by its code before the archive row is
                ' removed and the table saved.
                Call New Configurazioni.MaterialiMovimenti With {.ConfigurazioniSoftware = ConfigurazioniSoftware}.DeleteForMateriale(CInt(RowMateriali.Item("Codice")))
                GestioneMateriali.dtArchivio.Rows.Remove(RowMateriali)
                GestioneMateriali.SaveTable()

                ConfigurazioniSoftware.AzzeraForm(Me)
                txtCodice.Text = String.Empty
                bModifica = False
                Me.Cursor = Cursors.Default
            Case "TROVA"
                If bModifica Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub
                End If
                ' The flag is cleared after the search whether or not a material was chosen, since
                ' a cancelled search closes the form.
                RicercaMateriale()
                bModifica = False
        End Select
    End Sub
#End Region

#Region "FunzioniSecondarie"
    Private Sub optClienti_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Toggling either option button shows the tree only when Seleziona is the checked one.
        tvwClienti.Visible = optSeleziona.Checked
    End Sub
#End Region

#Region "RicercaMateriale"
    Private Sub RicercaMateriale()
        ' With an empty archive there is nothing to search, so the search window is not opened.
        If GestioneMateriali.dtArchivio.Rows.Count = 0 Then
            Exit Sub
        End If
        With New Ricerca.Materiali
            Me.Visible = False
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .dtMateriali = GestioneMateriali.dtArchivio
            .ShowDialog()
            ' bSeleziona means a material was picked: the form is reset to All clients and then
            ' filled from the row, switching to Seleziona, and so showing the tree, when the row
            ' has a non-empty IDClienti.
            If .bSeleziona Then
                RowMateriali = .RowMateriale
                ConfigurazioniSoftware.AzzeraForm(Me)
                txtCodice.Text = String.Empty
                optAll.Checked = True
                If Not IsNothing(RowMateriali) Then
                    ConfigurazioniSoftware.RiempiForm(Me, RowMateriali)
                    If RowMateriali.Item("IDClienti") IsNot DBNull.Value AndAlso RowMateriali.Item("IDClienti").ToString.Length > 0 Then
                        optSeleziona.Checked = True
                    End If
                End If
                Me.Visible = True
            Else
                ' Cancelling the search closes this form; if the close was refused in FormClosing
                ' the form still exists and is shown again.
                Me.Close()
                If Not Me.IsDisposed Then Me.Visible = True
            End If
            ' The search dialog is disposed only after its selection has been read.
            .Dispose()
        End With
    End Sub
#End Region

End Class
