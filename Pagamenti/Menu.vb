' Runs a small chooser dialog that opens either the customer or the supplier payment management
' form. Form_Load wires the handlers, builds the toolbar, option panel and buttons by row and
' column, then calls ConfiguraOggetti to set pixel positions and the form size. The caller must
' set ConfigurazioniSoftware before showing the form, and btnOK_Click hands the same instance to
' the chosen form. Help opens from both the help key and the toolbar button, with the same choice
' of topic by language.
Imports System.Math
Imports System.Windows.Forms

Partial Public Class Menu

   ''' <summary>
   ''' Must be set before the form loads, because Form_Load, the key handlers and the child forms
   ''' all read it.
   ''' </summary>
   Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

   Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

      ' Aggancio degli eventi
      AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
      AddHandler btnOK.Click, AddressOf btnOK_Click
      AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
      Visible = False
      With ConfigurazioniSoftware
         .DefinizioneObjStd(Me, "")
         ' The title joins description 807 with the version label and the application version,
         ' e.g. "<807 text> (<Versione text> <version>)".
         Text = .DescrizioniInLingua(807) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
      End With
      ' TOOLBAR
      With tlbStandard
         .Buttons.Add(tlbBtnHelp)
         .ImageList = ConfigurazioniSoftware.imlStandard
      End With
      With tlbBtnHelp
         .ImageKey = "HELP"
         .IndiceDescrizione = 146
         ' The tag must match the "HELP" case in tlbStandard_ButtonClick, or the button does
         ' nothing.
         .Tag = "HELP"
      End With
      Me.Controls.Add(tlbStandard)

      ' Tipo (Clienti\Fornitori)
      panelTipo.PosizioneRiga = 1
      Me.Controls.Add(panelTipo)
      With optClienti
         .PosizioneRiga = 1
         .PosizioneColonna = 1
         .IndiceDescrizione = 1062
         ' Customers is preselected, so pressing OK without choosing opens Gestione.
         .Checked = True
      End With
      panelTipo.Controls.Add(optClienti)
      With optFornitori
         ' Suppliers goes one row below customers, in the same column of panelTipo.
         .PosizioneRiga = optClienti.PosizioneRiga + 1
         .PosizioneColonna = optClienti.PosizioneColonna
         .IndiceDescrizione = 1063
      End With
      panelTipo.Controls.Add(optFornitori)

      ' ANNULLA
      With btnAnnulla
         .IndiceDescrizione = 6
         ' The buttons sit on the row after the panel, and OK shares Annulla's row.
         .PosizioneRiga = panelTipo.PosizioneRiga + 1
      End With
      Me.Controls.Add(btnAnnulla)
      ' OK
      With btnOK
         .IndiceDescrizione = 47
         .PosizioneRiga = btnAnnulla.PosizioneRiga
      End With
      Me.Controls.Add(btnOK)

      ' Must run after every control has been added, because it reads their configured sizes to
      ' place the buttons and size the form.
      ConfiguraOggetti()

   End Sub

   Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
      ' Enter acts like Tab and moves focus to the next control.
      If e.KeyChar = Chr(Keys.Enter) Then SendKeys.Send(vbTab)
   End Sub

   Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
      ' COMANDO HELP
      If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
         ' Italian users get the "Gestione Pagamenti" topic, and other languages pass an empty
         ' topic.
         If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
            ConfigurazioniSoftware.Help_Avvia("Gestione Pagamenti")
         Else
            ConfigurazioniSoftware.Help_Avvia("")
         End If
      End If
   End Sub

   Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
      Dispose()
   End Sub

   Private Sub ConfiguraOggetti()

      ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

      With tlbBtnHelp
         .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
      End With

      ' The left margin is 60 units scaled by the width factor, so a factor of 1.5 gives 90
      ' pixels.
      panelTipo.Left = CInt(60 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

      ' Annulla ends 30 scaled units before the panel's right edge. With Left 90, Width 300 and
      ' factor 1.5, it starts at 90+300-45=345.
      btnAnnulla.Left = CInt(panelTipo.Left + panelTipo.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
      ' OK sits left of Annulla with a 60-unit gap. With an OK width of 80, it starts at
      ' 345-80-90=175.
      btnOK.Left = CInt(btnAnnulla.Left - btnOK.Width - 60 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

      Width = CInt(btnAnnulla.Left + btnAnnulla.Width + 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
      Height = CInt(btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

      ' This uses the final Width, so it must follow the sizing above.
      tlbStandard.ToolTip.Left = Width - tlbStandard.ToolTip.Width
      tlbStandard.ToolTip.Height = tlbStandard.Height

      ' Centering comes last so that it uses the final size.
      CenterToScreen()

   End Sub

   Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      Close()
   End Sub

   Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)

      Select Case e.Button.Tag.ToString
         Case "HELP"
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
               ConfigurazioniSoftware.Help_Avvia("Gestione Pagamenti")
            Else
               ConfigurazioniSoftware.Help_Avvia("")
            End If
      End Select

   End Sub

   Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      ' The menu is hidden while the chosen form runs modally. It is shown again when that form
      ' closes.
      Me.Visible = False

      ' If neither option is checked, nothing opens and the menu simply reappears.
      If optClienti.Checked Then
         Dim f As New Gestione
         f.ConfigurazioniSoftware = ConfigurazioniSoftware
         f.ShowDialog()
      ElseIf optFornitori.Checked Then
         Dim f As New GestioneFornitori
         f.ConfigurazioniSoftware = ConfigurazioniSoftware
         f.ShowDialog()
      End If

      Me.Visible = True

   End Sub

End Class
