' Edits one stored option, whether the customer payment reference is shown, through a checkbox
' dialog. Form_Load wires handlers, builds the toolbar, the label and checkbox row and the
' buttons, and loads the current value from CurrentOptions. It then calls ConfiguraOggetti to
' place the buttons and size the form, and only then makes the form visible. OK writes the
' checkbox back and saves the options, while Annulla disposes the form without touching them.
' ConfigurazioniSoftware must be set by the caller before loading.
Imports Configurazioni
Imports System.Math
Imports System.Windows.Forms

Partial Public Class Opzioni

	''' <summary>
	''' Required before Form_Load runs, because every handler reads it.
	''' </summary>
	Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

   Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

      'imposta gli eventi
      AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
      AddHandler btnOK.Click, AddressOf btnOK_Click
      AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
      Me.Visible = False
      With ConfigurazioniSoftware
         .DefinizioneObjStd(Me, "")
         ' The title uses description 48 with the version label and the application version.
         Text = .DescrizioniInLingua(48) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
      End With
      ' TOOLBAR
      With tlbStandard
         .Buttons.Add(tlbBtnHelp)
         .ImageList = ConfigurazioniSoftware.imlStandard
      End With
      With tlbBtnHelp
         .ImageKey = "HELP"
         .IndiceDescrizione = 146
         ' Matched by the "HELP" case in tlbStandard_ButtonClick.
         .Tag = "HELP"
      End With
      Me.Controls.Add(tlbStandard)

      ' OPZIONI

      ' Riferimento (Visualizza)
      With lblRiferimentoVisualizza
         .IndiceDescrizione = 1425
         .PosizioneRiga = 1
         .PosizioneColonna = 1
      End With
      Controls.Add(lblRiferimentoVisualizza)
      With chkRiferimentoVisualizza
         .PosizioneRiga = lblRiferimentoVisualizza.PosizioneRiga
         ' The checkbox sits just right of its label on the same row.
         .PosizioneColonna = lblRiferimentoVisualizza.PosizioneColonna + 1
      End With
      Controls.Add(chkRiferimentoVisualizza)


      ' BOTTONI
      ' - ANNULLA
      With btnAnnulla
         .IndiceDescrizione = 6
         ' The buttons go on the row after the option.
         .PosizioneRiga = lblRiferimentoVisualizza.PosizioneRiga + 1
      End With
      Me.Controls.Add(btnAnnulla)
      ' - OK
      With btnOK
         .IndiceDescrizione = 47
         .PosizioneRiga = btnAnnulla.PosizioneRiga
      End With
      Me.Controls.Add(btnOK)

      ' viene caricato il record
      With ConfigurazioniSoftware.CurrentOptions
         ' The dialog opens showing the stored value, which btnOK_Click writes back.
         chkRiferimentoVisualizza.Checked = .GestionePagamentiClienti_RiferimentoShow
      End With

      ' Positions depend on control sizes, so this runs after every control exists.
      ConfiguraOggetti()

      ' The form is shown only once its layout is final.
      Me.Visible = True

   End Sub

	Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
      If e.KeyChar = Chr(Keys.Enter) Then SendKeys.Send(vbTab)
   End Sub

   Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
      ' COMANDO HELP
      If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
         ' Italian users get the "Opzioni" topic, and others get "Software Configurations".
         If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
            ConfigurazioniSoftware.Help_Avvia("Opzioni")
         Else
            ConfigurazioniSoftware.Help_Avvia("Software Configurations")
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

      ' Annulla is right-aligned to the checkbox's right edge. With checkbox Left 200 and Width
      ' 20, left_obj is 220, and an Annulla width of 75 gives Left 145.
      Dim left_obj As Integer = chkRiferimentoVisualizza.Left + chkRiferimentoVisualizza.Width

      btnAnnulla.Left = left_obj - btnAnnulla.Width

      ' OK keeps a 20-unit scaled gap. With width 75 and factor 1, it starts at 145-75-20=50.
      btnOK.Left = CInt(btnAnnulla.Left - btnOK.Width - 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

      ' The form extends 20 scaled units past Annulla's right edge.
      Width = CInt(btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
      Height = CInt(btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

      ' The tooltip area is aligned to the new right edge, so this must follow the Width
      ' assignment.
      tlbStandard.ToolTip.Left = Width - tlbStandard.ToolTip.Width
      tlbStandard.ToolTip.Height = tlbStandard.Height

      CenterToScreen()

   End Sub

	Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		' The form is discarded without writing to CurrentOptions, so any checkbox change is lost.
		Dispose()
	End Sub

   Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)

      Select Case e.Button.Tag.ToString
         Case "HELP"
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
               ConfigurazioniSoftware.Help_Avvia("Opzioni")
            Else
               ConfigurazioniSoftware.Help_Avvia("Software Configurations")
            End If
      End Select

   End Sub

   Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)

      With ConfigurazioniSoftware.CurrentOptions
         ' The option is copied first and then persisted by Save. Dispose runs only after saving.
         .GestionePagamentiClienti_RiferimentoShow = chkRiferimentoVisualizza.Checked
         .Save()
      End With

      Dispose()

   End Sub

End Class
