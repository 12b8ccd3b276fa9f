Imports Configurazioni

''' <summary>
''' Opzioni avanzate (da Parametri, pulsante "Avanzate"): le opzioni che il programma legge e che
''' nessun'altra form imposta. Una riga per opzione, letta e scritta per nome su CurrentOptions;
''' OK salva con CurrentOptions.Save.
''' </summary>
Public Class Parametri_Advanced
    Inherits MyForm

    ''' <summary>
    ''' Must be set before the form is shown, because Form_Load reads it at once to build every row.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>Proprietà di Opzioni e indice del testo della sua etichetta.</summary>
    Private ReadOnly Voci As New Dictionary(Of String, Integer) From {
        {"ProFormaTesto", 1519}, {"ProFormaTestoSuFattura", 1520}, {"DicituraIvaStandard", 1045},
        {"DicituraPagamentoStandard", 1521}, {"FatturaStampaRiferimentoText", 1522}, {"CopieProforma", 1523},
        {"ProformaStampaSoloTotale", 1524}, {"AliquotaIRES", 1171}, {"InviaFattureHasCorpoHtml", 1525},
        {"EstrattoContoClienti_Template", 1526}, {"Certificazioni_Template", 1527}, {"Certificazioni_AttoNotorieta_Template", 1528},
        {"DipendentiTesserino_Template", 1529}, {"RegistroFatture_Template", 1530}}
    ''' <summary>
    ''' Holds the edit control for each option, under the same property name used as the key in
    ''' Voci. btnOK_Click walks it to write the values back.
    ''' </summary>
    Private ReadOnly Campi As New Dictionary(Of String, Control)

    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        AddHandler tlbStandard.ButtonClick, Sub() Aiuto()
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, Sub() Close()
        Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Text = .DescrizioniInLingua(1518) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With
        tlbStandard.Buttons.Add(tlbBtnHelp)
        tlbStandard.ImageList = ConfigurazioniSoftware.imlStandard
        With tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = 146
            .Tag = "HELP"
        End With
        Controls.Add(tlbStandard)

        ' Each option takes the next row, counting from 1.
        Dim Riga As Integer = 0
        For Each Voce As KeyValuePair(Of String, Integer) In Voci
            Riga += 1
            ' The property is read by name at run time. A key in Voci with no matching property on
            ' CurrentOptions fails here, not at compile time.
            Dim Valore As Object = CallByName(ConfigurazioniSoftware.CurrentOptions, Voce.Key, CallType.Get)
            Controls.Add(New MyLabel With {.IndiceDescrizione = Voce.Value, .PosizioneRiga = Riga, .PosizioneColonna = 1})
            Dim Campo As Control
            ' The control is chosen by the run-time type of the value: Boolean gives a check box,
            ' String a text box, and any other type a numeric box.
            If TypeOf Valore Is Boolean Then
                Campo = New MyCheckBox With {.Checked = CBool(Valore), .PosizioneRiga = Riga, .PosizioneColonna = 2}
            ElseIf TypeOf Valore Is String Then
                Dim Testo As New MyTextBox With {.Text = CStr(Valore), .PosizioneRiga = Riga, .PosizioneColonna = 2}
                Testo.Definisci_MaxLenght(200)
                ' Text boxes are sized to 30% of the screen width. For example, a 1920-pixel
                ' screen gives 576.
                Testo.Width = CInt(My.Computer.Screen.Bounds.Width * 0.3)
                Campo = Testo
            Else
                Dim Numero As New MyNumericBox With {.PosizioneRiga = Riga, .PosizioneColonna = 2}
                ' Double values get 2 as the last argument, and every other numeric type gets 0.
                Numero.Definisci_Limiti(99, 0, If(TypeOf Valore Is Double, 2, 0))
                Numero.Text = Valore.ToString
                Campo = Numero
            End If
            ' btnOK_Click uses this key to write the value back to the same property.
            Campi.Add(Voce.Key, Campo)
            Controls.Add(Campo)
        Next

        btnAnnulla.IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla
        ' Both buttons sit on the row after the last option.
        btnAnnulla.PosizioneRiga = Riga + 1
        Controls.Add(btnAnnulla)
        btnOK.IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.OK
        btnOK.PosizioneRiga = btnAnnulla.PosizioneRiga
        Controls.Add(btnOK)

        With ConfigurazioniSoftware
            .ConfigurazioneStandardOggetti(Me, Nothing)
            tlbBtnHelp.ToolTipText &= " (" & .Constants.Key.Help.ToString & ")"
            ' Read after ConfigurazioneStandardOggetti, which has given the fields their final
            ' positions. Annulla's right edge lines up with the rightmost field.
            Dim Destra As Integer = Campi.Values.Max(Function(c) c.Right)
            btnAnnulla.Left = Destra - btnAnnulla.Width
            ' OK sits left of Annulla, 20 scaled units apart.
            btnOK.Left = CInt(btnAnnulla.Left - btnOK.Width - 20 * .Constants.Screen.Width_FattoreMoltiplicativo)
            ' For example, a rightmost edge of 700 with a width factor of 1 gives a form 720 wide.
            Width = CInt(Destra + 20 * .Constants.Screen.Width_FattoreMoltiplicativo)
            Height = CInt(btnAnnulla.Bottom + 45 * .Constants.Screen.Height_FattoreMoltiplicativo)
        End With
        tlbStandard.ToolTip.Left = Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height
        CenterToScreen()
        Visible = True
    End Sub

    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then Aiuto()
    End Sub

    Private Sub Aiuto()
        ' Only the exact literal "ITALIANO" picks the Italian help topic. Every other language
        ' gets the English one.
        If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
            ConfigurazioniSoftware.Help_Avvia("Opzioni")
        Else
            ConfigurazioniSoftware.Help_Avvia("Software Configurations")
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        With ConfigurazioniSoftware.CurrentOptions
            For Each Campo As KeyValuePair(Of String, Control) In Campi
                If TypeOf Campo.Value Is MyCheckBox Then
                    ' The branch follows the control type chosen in Form_Load, so each property
                    ' gets back the kind of value it gave.
                    CallByName(ConfigurazioniSoftware.CurrentOptions, Campo.Key, CallType.Let, CType(Campo.Value, MyCheckBox).Checked)
                ElseIf TypeOf Campo.Value Is MyNumericBox Then
                    ' An empty numeric box is written as "0". The late-bound call converts the
                    ' string to the property's type.
                    CallByName(ConfigurazioniSoftware.CurrentOptions, Campo.Key, CallType.Let, If(Campo.Value.Text.Length = 0, "0", Campo.Value.Text))
                Else
                    ' Text options are stored trimmed.
                    CallByName(ConfigurazioniSoftware.CurrentOptions, Campo.Key, CallType.Let, Campo.Value.Text.Trim)
                End If
            Next
            ' Saved once, after every property has been set. Annulla only closes the form, so
            ' CurrentOptions is left unchanged.
            .Save()
        End With
        Close()
    End Sub

End Class
