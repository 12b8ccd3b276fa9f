' Shows a small menu window where the user picks one invoice or delivery-note (DDT) operation with
' option buttons, then opens the matching window modally. Form_Load builds the controls row by row
' and then calls ConfiguraOggetti, which sizes and places them from the widths and heights they
' have at that point. The shared ConfigurazioniSoftware object must be assigned before the form
' loads, because loading, help and every child window read it. The VisualizzaPagamenti flag is
' only stored here and handed to most of the child windows.
Imports Configurazioni
Imports FunzioniComuni

Public Class Menu

    ''' <summary>
    ''' Same configuration instance is given to each opened window rather than a copy being made
    ''' here; it must be set before Load or the first access fails.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            ConfigurazioniSoftware = _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

#Region " Campi di Lavoro "

    ''' <summary>
    ''' Defaults to False, so child windows get False unless the caller sets the property first.
    ''' </summary>
    Private _VisualizzaPagamenti As Boolean = False

#End Region

#Region " Proprietà "

    Public Property VisualizzaPagamenti() As Boolean
        Get
            VisualizzaPagamenti = _VisualizzaPagamenti
        End Get
        Set(ByVal Value As Boolean)
            ' Writing only on change has no other effect here, so the setter behaves like a plain
            ' assignment.
            If Value <> _VisualizzaPagamenti Then
                _VisualizzaPagamenti = Value
            End If
        End Set
    End Property

#End Region

#Region " Eventi della Window "

    ''' <summary>
    ''' Handlers are attached with AddHandler rather than Handles, so the controls must already
    ''' exist when Load runs; the form stays hidden while its controls are added.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick

        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        Me.Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            ' Title is description 1060 followed by the localized version label and the
            ' application version in parentheses.
            Me.Text = .DescrizioniInLingua(1060) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                ' This Tag is the value tlbStandard_ButtonClick matches to launch help.
                .Tag = "HELP"
            End With
        End With
        Me.Controls.Add(tlbStandard)

        panelTipo.PosizioneRiga = 1
        Me.Controls.Add(panelTipo)

        With optFattureAutomatiche
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 136
            ' Pre-checking the first option means OK always has a selection to act on when the
            ' window opens.
            .Checked = True
            panelTipo.Controls.Add(optFattureAutomatiche)
        End With
        With optFattureManuali
            ' Each option takes the previous one's row plus one, so the rows run 1 to 8:
            ' automatic, manual, send, reprint, advanced search, electronic, DDT manual, DDT
            ' invoice generation. Moving one means updating the next one's reference too.
            .PosizioneRiga = optFattureAutomatiche.PosizioneRiga + 1
            .PosizioneColonna = optFattureAutomatiche.PosizioneColonna
            .IndiceDescrizione = 26
            panelTipo.Controls.Add(optFattureManuali)
        End With

        With optFattureSend
            .PosizioneRiga = optFattureManuali.PosizioneRiga + 1
            .PosizioneColonna = optFattureAutomatiche.PosizioneColonna
            .IndiceDescrizione = 983
            panelTipo.Controls.Add(optFattureSend)
        End With

        With optFattureRistampa
            .PosizioneRiga = optFattureSend.PosizioneRiga + 1
            .PosizioneColonna = optFattureAutomatiche.PosizioneColonna
            .IndiceDescrizione = 754
            panelTipo.Controls.Add(optFattureRistampa)
        End With

        With optFattureRicercaAvanzata
            .PosizioneRiga = optFattureRistampa.PosizioneRiga + 1
            .PosizioneColonna = optFattureAutomatiche.PosizioneColonna
            .IndiceDescrizione = 1002
            panelTipo.Controls.Add(optFattureRicercaAvanzata)
        End With

        With optFattureElettroniche
            .PosizioneRiga = optFattureRicercaAvanzata.PosizioneRiga + 1
            .PosizioneColonna = optFattureAutomatiche.PosizioneColonna
            .IndiceDescrizione = 1430
            panelTipo.Controls.Add(optFattureElettroniche)
        End With

        With optDdtGestioneManuale
            .PosizioneRiga = optFattureElettroniche.PosizioneRiga + 1
            .PosizioneColonna = optFattureAutomatiche.PosizioneColonna
            .IndiceDescrizione = 1408
            panelTipo.Controls.Add(optDdtGestioneManuale)
        End With

        With optDdtGeneraFatture
            .PosizioneRiga = optDdtGestioneManuale.PosizioneRiga + 1
            .PosizioneColonna = optFattureAutomatiche.PosizioneColonna
            .IndiceDescrizione = 1415
            panelTipo.Controls.Add(optDdtGeneraFatture)
        End With


        With btnAnnulla
            .IndiceDescrizione = 6
            ' Buttons sit on the row after the panel's own row (row 2 when the panel is on row 1);
            ' OK then shares Annulla's row.
            .PosizioneRiga = panelTipo.PosizioneRiga + 1
            Me.Controls.Add(btnAnnulla)
        End With

        With btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = btnAnnulla.PosizioneRiga
            Me.Controls.Add(btnOK)
        End With
        ' Must run after every control is added, since the layout it computes depends on their
        ' current sizes.
        ConfiguraOggetti()
    End Sub

    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter is turned into Tab so it moves focus to the next control instead of acting on the
        ' current one.
        If e.KeyChar = ChrW(Keys.Return) Then
            SendKeys.Send(ChrW(Keys.Tab))
        End If
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If (e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help) Then
            ' Italian users open the "Fatture Menu" help topic; every other language opens help
            ' with an empty topic.
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Fatture Menu")
            Else
                ConfigurazioniSoftware.Help_Avvia("")
            End If
        End If
    End Sub

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Disposing on close frees the controls created in Load; the form is not meant to be
        ' reopened afterwards.
        Dispose()
    End Sub

#End Region

#Region " Metodi "

    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            .ToolTipText = .ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        With panelTipo
            ' Margins scale with the screen factor; for example a factor of 1.5 gives Left =
            ' CInt(20 * 1.5) = 30.
            .Left = CInt(20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With

        With btnAnnulla
            ' Annulla's right edge lines up with the panel's right edge.
            .Left = panelTipo.Left + panelTipo.Width - .Width
        End With

        With btnOK
            ' OK sits to the left of Annulla with a scaled gap of 30 between them.
            .Left = CInt(btnAnnulla.Left - .Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With
        ' Form width is Annulla's right edge plus a scaled margin of 20, and height is Annulla's
        ' bottom plus a scaled 45, so the window wraps exactly around the laid-out controls.
        Me.Width = CInt(btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = CInt(btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        With tlbStandard.ToolTip
            ' Keeps the toolbar tooltip area right-aligned and as tall as the toolbar after the
            ' form width is set.
            .Left = Me.Width - .Width
            .Height = tlbStandard.Height
        End With
        ' Centering comes last so it uses the final size.
        CenterToScreen()
    End Sub

#End Region

#Region " Gestori Eventi Pulsanti "

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        ' Dispatches on the Tag set in Form_Load; HELP is the only case, and it behaves like the
        ' help key in Form_KeyDown.
        Select Case e.Button.Tag.ToString()
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Fatture Menu")
                Else
                    ConfigurazioniSoftware.Help_Avvia("")
                End If
        End Select
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The menu is hidden while the chosen window is open. ShowDialog blocks until that window
        ' closes, so the menu only reappears afterwards. The missing-user warning does not open a
        ' window here, so the menu comes back at once.
        Me.Visible = False

        ' Checks run in this fixed order and the first checked option wins; if none is checked, no
        ' window opens and the menu simply reappears.
        If optFattureAutomatiche.Checked Then
            Dim form As New GenerazioneAutomatica
            form.ConfigurazioniSoftware = ConfigurazioniSoftware
            form.VisualizzaPagamenti = VisualizzaPagamenti
            form.ShowDialog()
        ElseIf optFattureManuali.Checked Then
            Dim form As New GestioneManuale
            form.ConfigurazioniSoftware = ConfigurazioniSoftware
            form.VisualizzaPagamenti = VisualizzaPagamenti
            form.ShowDialog()
        ElseIf optFattureRistampa.Checked Then
            Dim form As New Ristampa
            form.ConfigurazioniSoftware = ConfigurazioniSoftware
            form.VisualizzaPagamenti = VisualizzaPagamenti
            form.ShowDialog()
        ElseIf optFattureRicercaAvanzata.Checked Then
            Dim form As New RicercaAvanzata
            form.ConfigurazioniSoftware = ConfigurazioniSoftware
            form.VisualizzaPagamenti = VisualizzaPagamenti
            form.ShowDialog()
        ElseIf optFattureSend.Checked Then
            ' Sending requires a current user with data; otherwise description 268 is shown as a
            ' warning and no window opens.
            If Not ConfigurazioniSoftware.CurrentUser.HasData Then
                With ConfigurazioniSoftware
                    MessageBox.Show(.DescrizioniInLingua(268), .DescrizioniInLingua(.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End With
            Else
                Dim form As New InviaEmail
                form.ConfigurazioniSoftware = ConfigurazioniSoftware
                form.VisualizzaPagamenti = VisualizzaPagamenti
                form.ShowDialog()
            End If
        ElseIf optFattureElettroniche.Checked Then
            Dim form As New FattureElettroniche
            form.ConfigurazioniSoftware = ConfigurazioniSoftware
            form.VisualizzaPagamenti = VisualizzaPagamenti
            form.ShowDialog()
        ElseIf optDdtGestioneManuale.Checked Then
            ' DDT manual handling reuses GestioneManuale with IsDdt set; unlike the other branches
            ' it does not pass VisualizzaPagamenti, so that form keeps its own value.
            Dim form As New GestioneManuale
            form.ConfigurazioniSoftware = ConfigurazioniSoftware
            form.IsDdt = True
            form.ShowDialog()
        ElseIf optDdtGeneraFatture.Checked Then
            Dim form As New GenerazioneDaDdt
            form.ConfigurazioniSoftware = ConfigurazioniSoftware
            form.VisualizzaPagamenti = VisualizzaPagamenti
            form.ShowDialog()
        End If

        ' Reached after every branch, including the warning and the case where nothing is checked.
        Me.Visible = True
    End Sub

#End Region

End Class
