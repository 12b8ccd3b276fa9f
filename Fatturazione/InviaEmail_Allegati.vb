''' <summary>
''' A dialog for choosing attachments. The user either picks one file path to pair with a set of
''' keys, or, with the second option, runs StampeAggiuntive.Certificazioni to export PDFs and
''' collect what it returns. Form_Load builds every control on a row/column grid
''' (PosizioneRiga/PosizioneColonna) and then calls ConfiguraOggetti, which measures the panels to
''' place the buttons and size the form. SelectedKeys is shared by the option buttons, the
''' advanced-selection dialog and OK. The caller must set ConfigurazioniSoftware, TipoSelezione,
''' PossibleSelections and VisualizzaPagamenti before Load, then check bSeleziona and ItemsSelected
''' after OK.
''' </summary>
Public Class InviaEmail_Allegati
    Inherits Configurazioni.MyForm

    ''' <summary>
    ''' Form_Load and ConfiguraOggetti use this object at every step, so it must be assigned before
    ''' the form is loaded.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    Private ReadOnly panelTipo As New Configurazioni.MyPanel
    Private ReadOnly optFiles As New Configurazioni.MyRadioButton
    Private ReadOnly optAttoNotorieta As New Configurazioni.MyRadioButton

    Private ReadOnly panelFiles As New Configurazioni.MyPanel
    Private ReadOnly lblFiles As New Configurazioni.MyLabel
    Private ReadOnly txtFiles As New Configurazioni.MyLabel
    Private ReadOnly btnFiles As New Configurazioni.MyButton
    Private ReadOnly btnFiles_Avanzate As New Configurazioni.MyButton

    Private ReadOnly panelAttoNotorieta As New Configurazioni.MyPanel
    Private ReadOnly lblAttoNotorieta As New Configurazioni.MyLabel
    Private ReadOnly btnAttoNotorieta_Avanzate As New Configurazioni.MyButton

    Private ReadOnly btnOK As New Configurazioni.MyButton
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton

    ''' <summary>
    ''' Only btnOK_Click sets this to True, so it stays False when the dialog is closed with Annulla
    ''' or the window's close box.
    ''' </summary>
    Public bSeleziona As Boolean = False

    ''' <summary>
    ''' Form_Load reads this only once, to decide whether optAttoNotorieta is visible, so changing
    ''' it after load does not affect the layout.
    ''' </summary>
    Private _VisualizzaPagamenti As Boolean = False
    Public Property VisualizzaPagamenti() As Boolean
        Get
            Return _VisualizzaPagamenti
        End Get
        Set(ByVal value As Boolean)
            _VisualizzaPagamenti = value
        End Set
    End Property

    ''' <summary>
    ''' When the user has picked no keys, OK uses every key in this list. It is also passed to the
    ''' advanced-selection dialog as the set it offers.
    ''' </summary>
    Private _PossibleSelections As New List(Of Configurazioni.GenericListClass)
    Public Property PossibleSelections() As List(Of Configurazioni.GenericListClass)
        Get
            Return _PossibleSelections
        End Get
        Set(ByVal value As List(Of Configurazioni.GenericListClass))
            _PossibleSelections = value
        End Set
    End Property
    ''' <summary>
    ''' btnOK_Click appends to this list and never clears it, so anything already in it when OK runs
    ''' is kept ahead of the new items.
    ''' </summary>
    Private _ItemsSelected As New List(Of Configurazioni.GenericListClass)
    Public Property ItemsSelected() As List(Of Configurazioni.GenericListClass)
        Get
            Return _ItemsSelected
        End Get
        Set(ByVal value As List(Of Configurazioni.GenericListClass))
            _ItemsSelected = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the keys returned by the advanced-selection dialog. An empty list means "use all
    ''' PossibleSelections".
    ''' </summary>
    Private SelectedKeys As New List(Of String)
    ''' <summary>
    ''' Chooses the advanced-button captions and which Certificazioni key property receives
    ''' ItemsSelected. Values other than SoloClienti and SoloAmministratori leave both unset.
    ''' </summary>
    Private _TipoSelezione As Ricerca.SelezioniMultiple.tTipoSelezione
    Public Property TipoSelezione() As Ricerca.SelezioniMultiple.tTipoSelezione
        Get
            Return _TipoSelezione
        End Get
        Set(ByVal value As Ricerca.SelezioniMultiple.tTipoSelezione)
            _TipoSelezione = value
        End Set
    End Property

    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick

        AddHandler optFiles.CheckedChanged, AddressOf optTipo_CheckedChanged
        AddHandler btnFiles.Click, AddressOf btnFiles_Click
        AddHandler btnFiles_Avanzate.Click, AddressOf btn_Avanzate_Click

        AddHandler optAttoNotorieta.CheckedChanged, AddressOf optTipo_CheckedChanged
        AddHandler btnAttoNotorieta_Avanzate.Click, AddressOf btn_Avanzate_Click

        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while controls are created and positioned, and is centred by
        ' ConfiguraOggetti at the end.
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")

            Me.Text = .DescrizioniInLingua(1196) + " (" + .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) + " " + .Constants.Application.Versione + ")"
        End With

        With CType(Me.tlbStandard, ToolBar)
            .Buttons.Add(Me.tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard

            With Me.tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
        End With
        Me.Controls.Add(Me.tlbStandard)

        panelTipo.PosizioneRiga = 1
        Me.Controls.Add(panelTipo)

        With optFiles
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 1197
            ' The CheckedChanged handler is already attached, so this change runs
            ' optTipo_CheckedChanged, which hides panelAttoNotorieta from the start.
            .Checked = True
        End With
        panelTipo.Controls.Add(optFiles)

        With optAttoNotorieta
            .PosizioneRiga = optFiles.PosizioneRiga
            .PosizioneColonna = optFiles.PosizioneColonna + 1
            .IndiceDescrizione = 1126
            ' The second option is offered only when the caller set VisualizzaPagamenti before
            ' load.
            .Visible = VisualizzaPagamenti
        End With
        panelTipo.Controls.Add(optAttoNotorieta)

        ' The rows chain downward: panelTipo is row 1, panelFiles row 2, panelAttoNotorieta row 3
        ' and the OK/Annulla buttons row 4.
        panelFiles.PosizioneRiga = panelTipo.PosizioneRiga + 1
        Me.Controls.Add(panelFiles)

        With lblFiles
            .IndiceDescrizione = 1198
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelFiles.Controls.Add(lblFiles)

        With txtFiles
            .PosizioneRiga = lblFiles.PosizioneRiga
            .PosizioneColonna = lblFiles.PosizioneColonna + 1
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
            ' The label is used as a read-only path display, so its width is fixed, scaled by the
            ' screen factor, and AutoSize is turned off.
            .Width = 350 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .AutoSize = False
        End With
        panelFiles.Controls.Add(txtFiles)

        With btnFiles
            .IndiceDescrizione = 922
            .AutoSize = True
            .PosizioneRiga = lblFiles.PosizioneRiga
            .PosizioneColonna = txtFiles.PosizioneColonna + 1
            .Visible = True
        End With
        panelFiles.Controls.Add(btnFiles)

        With btnFiles_Avanzate
            .PosizioneRiga = lblFiles.PosizioneRiga
            .PosizioneColonna = btnFiles.PosizioneColonna + 1
            .AutoSize = True
        End With
        panelFiles.Controls.Add(btnFiles_Avanzate)

        panelAttoNotorieta.PosizioneRiga = panelFiles.PosizioneRiga + 1
        Me.Controls.Add(panelAttoNotorieta)

        With lblAttoNotorieta
            .IndiceDescrizione = 1126
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelAttoNotorieta.Controls.Add(lblAttoNotorieta)

        With btnAttoNotorieta_Avanzate
            .PosizioneRiga = lblAttoNotorieta.PosizioneRiga
            .PosizioneColonna = lblAttoNotorieta.PosizioneColonna + 1
            .AutoSize = True
        End With
        panelAttoNotorieta.Controls.Add(btnAttoNotorieta_Avanzate)
        ' Both advanced buttons get the same caption for the current selection type; any other
        ' type leaves them with no text.
        Select Case TipoSelezione
            Case Ricerca.SelezioniMultiple.tTipoSelezione.SoloClienti
                btnFiles_Avanzate.Text = ConfigurazioniSoftware.DescrizioniInLingua(1077)
                btnAttoNotorieta_Avanzate.Text = ConfigurazioniSoftware.DescrizioniInLingua(1077)

            Case Ricerca.SelezioniMultiple.tTipoSelezione.SoloAmministratori
                btnFiles_Avanzate.Text = ConfigurazioniSoftware.DescrizioniInLingua(1199)
                btnAttoNotorieta_Avanzate.Text = ConfigurazioniSoftware.DescrizioniInLingua(1199)

        End Select

        With btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = panelAttoNotorieta.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnOK)

        With btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = btnOK.PosizioneRiga
        End With
        Me.Controls.Add(btnAnnulla)

        ' This must run after all controls are added, because it reads the panel widths to place
        ' the buttons and size the form.
        Call ConfiguraOggetti()
    End Sub

    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter is turned into Tab so that it moves focus to the next control instead of
        ' activating a button.
        If e.KeyChar = Chr(Keys.Enter) Then SendKeys.Send(vbTab)
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' The help topic depends on the user language: "Stampa Pagamenti" for ITALIANO, "Reports"
        ' otherwise.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                Call ConfigurazioniSoftware.Help_Avvia("Stampa Pagamenti")
            Else
                Call ConfigurazioniSoftware.Help_Avvia("Reports")
            End If

        End If
    End Sub

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' The form disposes itself when closing, including after OK, so callers should read its
        ' results knowing this has already run.
        Me.Dispose()
    End Sub

    Private Sub ConfiguraOggetti()
        Call ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            ' The help key name is appended to the tooltip text set by the standard configuration
            ' above.
            .ToolTipText = .ToolTipText + " (" + ConfigurazioniSoftware.Constants.Key.Help.ToString() + ")"
        End With

        panelTipo.Left = 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        panelFiles.Left = panelTipo.Left
        panelAttoNotorieta.Left = panelTipo.Left

        ' MaxLeft is the rightmost edge of the three panels. Example with factor 1: Left 20 and
        ' widths 200, 380, 150 give MaxLeft 400; Annulla width 80 goes to 320; OK width 80 goes to
        ' 320-80-30 = 210; the form width is 320+80+20 = 420.
        Dim MaxLeft As Integer = panelTipo.Left + panelTipo.Width
        If panelFiles.Left + panelFiles.Width > MaxLeft Then MaxLeft = panelFiles.Left + panelFiles.Width
        If panelAttoNotorieta.Left + panelAttoNotorieta.Width > MaxLeft Then MaxLeft = panelAttoNotorieta.Left + panelAttoNotorieta.Width

        btnAnnulla.Left = MaxLeft - btnAnnulla.Width

        btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' The height is taken from Annulla's Top as positioned before this point, plus a scaled
        ' margin.
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' The toolbar tooltip area is pinned to the right edge of the final form width and matches
        ' the toolbar height.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        ' The only toolbar button added is tlbBtnHelp, whose Tag is "HELP".
        Dim tName As String = e.Button.Tag.ToString()

        Select Case tName
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    Call ConfigurazioniSoftware.Help_Avvia("")
                Else
                    Call ConfigurazioniSoftware.Help_Avvia("")
                End If

        End Select
    End Sub

    Private Sub optTipo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Keys chosen under one option are discarded when the option changes, so the other option
        ' starts from "all PossibleSelections".
        SelectedKeys.Clear()
        panelFiles.Visible = optFiles.Checked

        panelAttoNotorieta.Visible = optAttoNotorieta.Checked
    End Sub

    Private Sub btnFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oOpenDialog As New OpenFileDialog
        With oOpenDialog
            .Title = ConfigurazioniSoftware.DescrizioniInLingua(997)
            If .ShowDialog() = DialogResult.OK Then
                ' A path replaces the shown one only when the dialog returns OK with a non-empty
                ' name. Cancelling keeps the previous path.
                If .FileName <> String.Empty Then
                    txtFiles.Text = .FileName
                End If
            End If
        End With

        oOpenDialog.Dispose()

    End Sub

    Private Sub btn_Avanzate_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The wait cursor stays on for the whole modal selection dialog and is reset after it is
        ' disposed.
        Me.Cursor = Cursors.WaitCursor

        Dim oSelMultipla As New Ricerca.SelezioniMultiple
        oSelMultipla.ConfigurazioniSoftware = ConfigurazioniSoftware

        ' The dialog is seeded with the current keys so it opens showing the previous choice.
        For Each sKeySel As String In SelectedKeys
            oSelMultipla.KeySelezioni.Add(sKeySel)
        Next
        oSelMultipla.TipoSelezione = TipoSelezione
        oSelMultipla.PossibleSelections = PossibleSelections
        oSelMultipla.ShowDialog()
        If oSelMultipla.HasSelezione Then
            ' Keys are taken only when the selection dialog reports a selection, and they
            ' replace the keys already held.
            SelectedKeys.Clear()
            For Each sKeySel As String In oSelMultipla.KeySelezioni
                SelectedKeys.Add(sKeySel)
            Next
        End If
        oSelMultipla.Dispose()
        oSelMultipla = Nothing

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The flag is set before any checks, so OK counts as confirmed even when txtFiles is still
        ' empty.
        bSeleziona = True

        If optFiles.Checked Then
            ' With no keys picked, every possible key is paired with the same path. For example,
            ' three PossibleSelections and a chosen path give three items, each with Descrizione
            ' equal to that path.
            If SelectedKeys.Count = 0 Then
                For Each oGenKey As Configurazioni.GenericListClass In PossibleSelections
                    Dim oItemSel As New Configurazioni.GenericListClass
                    oItemSel.Key = oGenKey.Key
                    oItemSel.Descrizione = txtFiles.Text
                    ItemsSelected.Add(oItemSel)
                Next
            Else
                For Each sSelKey As String In SelectedKeys
                    Dim oItemSel As New Configurazioni.GenericListClass
                    oItemSel.Key = sSelKey
                    oItemSel.Descrizione = txtFiles.Text
                    ItemsSelected.Add(oItemSel)
                Next
            End If
        ElseIf optAttoNotorieta.Checked Then
            ' The certificates dialog is set to export PDFs into the configured PDF folder.
            Dim oCertificazioni As New StampeAggiuntive.Certificazioni
            oCertificazioni.ConfigurazioniSoftware = ConfigurazioniSoftware
            oCertificazioni.SavingPathFixed = ConfigurazioniSoftware.PercorsoFilesPdf
            oCertificazioni.ExportFormat = Configurazioni.Document.tDocumentExport.PDF

            ' The keys passed on follow the same fallback as the file option, but without a
            ' Descrizione.
            If SelectedKeys.Count = 0 Then
                For Each oGenKey As Configurazioni.GenericListClass In PossibleSelections
                    Dim oItemSel As New Configurazioni.GenericListClass
                    oItemSel.Key = oGenKey.Key
                    ItemsSelected.Add(oItemSel)
                Next
            Else
                For Each sSelKey As String In SelectedKeys
                    Dim oItemSel As New Configurazioni.GenericListClass
                    oItemSel.Key = sSelKey
                    ItemsSelected.Add(oItemSel)
                Next
            End If
            ' The same ItemsSelected list is handed over as either client keys or administrator
            ' keys, depending on the selection type.
            Select Case TipoSelezione
                Case Ricerca.SelezioniMultiple.tTipoSelezione.SoloClienti
                    oCertificazioni.KeysClienti = ItemsSelected
                Case Ricerca.SelezioniMultiple.tTipoSelezione.SoloAmministratori
                    oCertificazioni.KeysAmministratori = ItemsSelected
            End Select

            oCertificazioni.TipoSelezione = TipoSelezione

            oCertificazioni.ShowDialog()

            ' Entries returned in IDsClienti are appended after the keys added above, so
            ' ItemsSelected ends up holding both the input keys and the returned key/description
            ' pairs.
            For Each oGenericList As Configurazioni.GenericListClass In oCertificazioni.IDsClienti
                Dim oItemSel As New Configurazioni.GenericListClass
                oItemSel.Key = oGenericList.Key
                oItemSel.Descrizione = oGenericList.Descrizione
                ItemsSelected.Add(oItemSel)
            Next

            oCertificazioni = Nothing
        End If

        ' Closing raises FormClosing, which disposes the form. Neither option closes the dialog
        ' any other way on OK.
        Me.Close()
    End Sub
End Class
