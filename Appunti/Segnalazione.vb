' Shows one note whose reminder has come due and lets the user decide whether it should come up
' again. Load builds every control in code and fills it from AppuntoVisualizzato, then
' ConfiguraOggetti places the controls relative to one another after the standard configuration
' has run. Both public properties must be set before the form loads, because Load reads them
' directly. Closing the form by any route calls SalvaAppunto, which writes the choice made in the
' combo through Configurazioni.Appunti.Save. Enter moves focus like Tab, and the help key or the
' toolbar button opens a help topic chosen by the user's language.
Imports System.Windows.Forms
Imports Configurazioni

Public Class Segnalazione
    Inherits Configurazioni.MyForm


#Region "Dichiarazioni"


    ''' <summary>
    ''' Must be assigned before Load runs; layout, help and saving all dereference it.
    ''' </summary>
    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    ''' <summary>
    ''' The note on screen: its ID, date and text fill the controls, and it is modified and saved
    ''' when the form closes.
    ''' </summary>
    Public Property AppuntoVisualizzato As AppuntoClass

    Private ReadOnly lblData As New Configurazioni.MyLabel
    Private ReadOnly txtID As New Configurazioni.MyTextBox
    Private ReadOnly txtData As New Configurazioni.MyLabel
    Private ReadOnly txtNota As New Configurazioni.MyLabel
    Private ReadOnly txtRiproponiData As New Configurazioni.MyDateBox
    ''' <summary>
    ''' WithEvents is needed so the Handles clause on cmbRiproponi_SelectedIndexChanged can bind to
    ''' this field.
    ''' </summary>
    Private WithEvents cmbRiproponi As New Configurazioni.MyComboBox

    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton

    Private ReadOnly btnOK As New Configurazioni.MyButton

#End Region


#Region "Form"


    Private Sub Spese_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' These two handlers are attached by hand because their fields are not declared
        ' WithEvents.
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnOK.Click, AddressOf btnOK_Click

        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            ' Title is the localized description, then the localized version label and the
            ' application version in parentheses.
            Me.Text = .DescrizioniInLingua(taModuliStd.SEGNALAPPUNTO_DESCRIZIONE) + " (" + .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) + " " + .Constants.Application.Versione + ")"
        End With

        Me.MinimizeBox = False
        Me.MaximizeBox = False

        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard

            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = LINGUE.HELP_DESCRIZIONE
                .Tag = "HELP"

            End With
        End With
        Me.Controls.Add(tlbStandard)


        'Contiene l'ID dell'appunto da leggere
        With txtID
            .Enabled = False
            .Visible = False
            .Text = AppuntoVisualizzato.ID.ToString
        End With
        Me.Controls.Add(txtID)

        '--- Data Appunto corrente
        With lblData
            .IndiceDescrizione = taModuliStd.SEGNALAPPUNTO_DATA_DESCRIZIONE
            ' Rows chain downward: date on row 1, note on the next row, combo below that, and the
            ' date picker shares the combo's row.
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblData)

        With txtData
            .PosizioneRiga = lblData.PosizioneRiga
            .PosizioneColonna = 2
            .Text = AppuntoVisualizzato.DataSegnalazione.ToShortDateString
            ' Point size scales with the screen height factor, so a factor of 1.5 gives 15 pt here
            ' and 21 pt for the note.
            .Font = New System.Drawing.Font("Trebuchet MS", 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
            .ForeColor = Color.Blue
        End With
        Me.Controls.Add(txtData)


        '--- Appunto corrente
        With txtNota
            .PosizioneRiga = lblData.PosizioneRiga + 1
            .Text = AppuntoVisualizzato.Nota
            .Font = New System.Drawing.Font("Trebuchet MS", 14 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
            .ForeColor = Color.Blue
            .AutoSize = False
            .Width = 500 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            ' Ten times the label's current height leaves room for long, multi-line note text.
            .Height = .Height * 10
        End With
        Me.Controls.Add(txtNota)

        '--- Riproponi
        Dim objElelenco As New System.Collections.Specialized.StringCollection
        ' The order matters: SelectedIndexChanged and SalvaAppunto read index 0, 1 and 2 as today,
        ' tomorrow and a chosen date.
        objElelenco.Add(ConfigurazioniSoftware.DescrizioniInLingua(taModuliStd.LOCALI_DESCRIZIONE_RIPROPONI_OGGI))
        objElelenco.Add(ConfigurazioniSoftware.DescrizioniInLingua(taModuliStd.LOCALI_DESCRIZIONE_RIPROPONI_DOMANI))
        objElelenco.Add(ConfigurazioniSoftware.DescrizioniInLingua(taModuliStd.LOCALI_DESCRIZIONE_RIPROPONI_SCEGLI_DATA))

        With cmbRiproponi
            .PosizioneRiga = txtNota.PosizioneRiga + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            Dim intLunghezzaStringa As Integer = 0
            For Each strNomePosto As String In objElelenco
                .Items.Add(strNomePosto)
                If strNomePosto.Trim.Length > intLunghezzaStringa Then intLunghezzaStringa = strNomePosto.Trim.Length
            Next
            ' Receives the length of the longest trimmed entry so the combo can size itself to fit
            ' it.
            .Definisci_MaxLenght(intLunghezzaStringa)
            ' Index 0 is the default, so closing without touching the combo just marks the note as
            ' done.
            .SelectedIndex = 0
        End With
        Me.Controls.Add(cmbRiproponi)

        With txtRiproponiData
            .PosizioneRiga = cmbRiproponi.PosizioneRiga
            .Visible = False
        End With
        Me.Controls.Add(txtRiproponiData)


        '--- Pulsante OK
        With btnOK
            .IndiceDescrizione = LINGUE.BUTTON_OK_DESCRIZIONE
        End With
        Me.Controls.Add(btnOK)

        ConfiguraOggetti()

        Me.Visible = True

    End Sub

    Private Sub Spese_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        'Gestione passaggio con il tasto invio
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Return) Then System.Windows.Forms.SendKeys.Send(Microsoft.VisualBasic.ChrW(Keys.Tab))

    End Sub

    'Gestione Tasto Help
    Private Sub Spese_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Uses the same topic choice as the toolbar button; any language other than exactly
        ' "ITALIANO" gets the English topic.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then

            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                Call ConfigurazioniSoftware.Help_Avvia("Segnalazione Appunti")
            Else
                Call ConfigurazioniSoftware.Help_Avvia("View Notes")
            End If

        End If

    End Sub

    Private Sub Appunti_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        ' Because saving happens here, the OK button, the close box and any other close all save;
        ' e.Cancel is never set, so closing cannot be stopped.
        SalvaAppunto()

        Me.Dispose()

    End Sub

#End Region


#Region "Button"


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub


#End Region


#Region "Funzioni"


    'Serve per configurare e settare gli oggetti presenti
    Private Sub ConfiguraOggetti()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        ' Appends the help key's enum name in parentheses to the localized tooltip.
        tlbBtnHelp.ToolTipText = tlbBtnHelp.ToolTipText + " (" + ConfigurazioniSoftware.Constants.Key.Help.ToString + ")"

        'Ridefinisco l'allineamento orizzontale del controllo
        txtNota.Left = lblData.Left
        ' The combo is indented 30 scaled units from the note, and the date picker sits 20 scaled
        ' units to the right of the combo.
        cmbRiproponi.Left = txtNota.Left + (30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        txtRiproponiData.Left = cmbRiproponi.Left + cmbRiproponi.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        ' Gives equal margins on both sides: a note at Left 20 with width 500 makes the form 540
        ' wide.
        Me.Width = txtNota.Left * 2 + txtNota.Width
        btnOK.Top = cmbRiproponi.Top + cmbRiproponi.Height + (20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        ' The / operator yields a Double, which is rounded when it is assigned to Left.
        btnOK.Left = (Me.Width - btnOK.Width) / 2


        ' The form ends 45 scaled units below the OK button.
        Me.Height = btnOK.Top + btnOK.Height + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        ' Aligns the toolbar's tooltip area with the form's right edge, since the final width is
        ' only known now.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        'Centro il form al centro dello schermo
        Call Me.CenterToScreen()

    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)

        ' Only the "HELP" tag set in Load is handled; any other tag falls through without effect.
        Dim strTastoPremuto As String = e.Button.Tag.ToString

        Select Case strTastoPremuto

            Case "HELP"

                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    Call ConfigurazioniSoftware.Help_Avvia("Segnalazione Appunti")
                Else
                    Call ConfigurazioniSoftware.Help_Avvia("View Notes")
                End If
        End Select

    End Sub

    Private Sub cmbRiproponi_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbRiproponi.SelectedIndexChanged

        ' Only the third entry needs an explicit date, so only it shows the picker.
        Select Case cmbRiproponi.SelectedIndex

            Case 0, 1
                txtRiproponiData.Visible = False

            Case Else
                txtRiproponiData.Visible = True
                ' Presets the picker to today plus one day, so picking this entry without changing
                ' the date behaves like index 1.
                txtRiproponiData.Value = DateAdd(DateInterval.Day, 1, Now.Date)

        End Select

    End Sub

    ''' <summary>
    ''' Runs on every close, including the window's close box. Index 0 marks the note as no longer
    ''' due. Index 1 or 2 closes the current note and adds a copy that is due tomorrow or on the
    ''' chosen date.
    ''' </summary>
    Private Sub SalvaAppunto()

        Dim objElencoAppunti As New List(Of AppuntoClass)
        ' Receives the whole list in one Save call, so a closed note and its follow-up are saved
        ' together.
        Dim objAppunto As New Configurazioni.Appunti
        objAppunto.ConfigurazioniSoftware = ConfigurazioniSoftware

        If cmbRiproponi.SelectedIndex = 0 Then

            'In questo caso non devo confermare niente ed esco
            AppuntoVisualizzato.DaSegnalare = False

            objElencoAppunti.Add(AppuntoVisualizzato)
            objAppunto.Save(objElencoAppunti)

            Exit Sub

        Else

            ' If no item were selected (index -1), neither branch would run and nothing would be
            ' saved.
            If cmbRiproponi.SelectedIndex > 0 Then

                'Configuro l'appunto così come è e lo confermo dicendo che è stato segnalato
                AppuntoVisualizzato.DaSegnalare = False

                objElencoAppunti.Add(AppuntoVisualizzato)


                'Configuro prima l'appunto con una nuova data (che va creato nuovo per l'id)
                Dim objAppuntoNuovo As New AppuntoClass

                objAppuntoNuovo.ID = 0 'così lo crea nuoovo

                objAppuntoNuovo.DaSegnalare = True
                ' Tomorrow is computed when the form closes, not when it opened, so a form left
                ' open past midnight still moves the note one day forward from the closing day.
                objAppuntoNuovo.DataSegnalazione = If(cmbRiproponi.SelectedIndex = 1, Now.Date.AddDays(1), txtRiproponiData.Value)
                ' Only the text is copied over; the new record takes no other field from the
                ' original.
                objAppuntoNuovo.Nota = AppuntoVisualizzato.Nota

                objElencoAppunti.Add(objAppuntoNuovo)
                ' The list holds two records: the original, now no longer due, and the new one,
                ' due on the chosen date.
                objAppunto.Save(objElencoAppunti)

                Exit Sub

            End If

        End If

    End Sub

#End Region

End Class
