Imports Configurazioni

''' <summary>
''' Opzioni della ricerca avanzata fatture: mostra o no la colonna del documento di riferimento
''' (CurrentOptions.RicercaAvanzata_RiferimentoShow, salvata su OK).
''' </summary>
Public Class RicercaAvanzata_Opzioni
    Inherits MyForm

    ''' <summary>
    ''' Must be assigned before the form is shown, because Form_Load reads it directly to build and
    ''' size every control.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    Private ReadOnly lblRiferimentoVisualizza As New MyLabel
    Private ReadOnly chkRiferimentoVisualizza As New MyCheckBox
    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Handlers are attached here rather than with Handles. Any toolbar button opens help, and
        ' the help button is the only one added.
        AddHandler tlbStandard.ButtonClick, Sub() Aiuto()
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, Sub() Close()
        ' The form stays hidden while controls are created and positioned, and is shown only after
        ' centering.
        Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Text = .DescrizioniInLingua(48) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With
        tlbStandard.Buttons.Add(tlbBtnHelp)
        tlbStandard.ImageList = ConfigurazioniSoftware.imlStandard
        With tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = 146
            .Tag = "HELP"
        End With
        Controls.Add(tlbStandard)

        With lblRiferimentoVisualizza
            .IndiceDescrizione = 1425
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Controls.Add(lblRiferimentoVisualizza)
        With chkRiferimentoVisualizza
            .PosizioneRiga = lblRiferimentoVisualizza.PosizioneRiga
            .PosizioneColonna = lblRiferimentoVisualizza.PosizioneColonna + 1
            ' The check box opens with the stored option, so reopening the dialog shows the last
            ' saved choice.
            .Checked = ConfigurazioniSoftware.CurrentOptions.RicercaAvanzata_RiferimentoShow
        End With
        Controls.Add(chkRiferimentoVisualizza)

        btnAnnulla.IndiceDescrizione = 6
        ' The two buttons share the row below the option.
        btnAnnulla.PosizioneRiga = lblRiferimentoVisualizza.PosizioneRiga + 1
        Controls.Add(btnAnnulla)
        btnOK.IndiceDescrizione = 47
        btnOK.PosizioneRiga = btnAnnulla.PosizioneRiga
        Controls.Add(btnOK)

        With ConfigurazioniSoftware
            ' Standard setup runs before the layout below, which then reads the controls' Left and
            ' Width.
            .ConfigurazioneStandardOggetti(Me, Nothing)
            tlbBtnHelp.ToolTipText &= " (" & .Constants.Key.Help.ToString & ")"
            ' Annulla's right edge lines up with the check box's right edge. OK sits 20 scaled
            ' units to its left, and the form adds a right margin of 20 and a bottom margin of 45.
            btnAnnulla.Left = chkRiferimentoVisualizza.Left + chkRiferimentoVisualizza.Width - btnAnnulla.Width
            btnOK.Left = CInt(btnAnnulla.Left - btnOK.Width - 20 * .Constants.Screen.Width_FattoreMoltiplicativo)
            Width = CInt(btnAnnulla.Left + btnAnnulla.Width + 20 * .Constants.Screen.Width_FattoreMoltiplicativo)
            Height = CInt(btnAnnulla.Top + btnAnnulla.Height + 45 * .Constants.Screen.Height_FattoreMoltiplicativo)
        End With
        tlbStandard.ToolTip.Left = Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height
        CenterToScreen()
        Visible = True
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' The help key does the same as the toolbar help button.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then Aiuto()
    End Sub

    Private Sub Aiuto()
        ' Italian users get the Italian topic name, and all other languages get the English one.
        ConfigurazioniSoftware.Help_Avvia(If(ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO", "Ricerca Avanzata Fatture", "Invoices Advanced Search"))
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        With ConfigurazioniSoftware.CurrentOptions
            ' Annulla closes without this write, so the option changes only through OK.
            .RicercaAvanzata_RiferimentoShow = chkRiferimentoVisualizza.Checked
            .Save()
        End With
        Close()
    End Sub

End Class
