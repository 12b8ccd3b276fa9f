' Lets the user choose between two supplier functions and then opens the matching form. Form_Load
' builds the toolbar, the option panel and the button panel in code, then ConfiguraOggetti sizes
' and centres the window. On OK the menu hides itself and opens either Scheda or
' FattureRicercaAvanzata as an owned window. It then pumps messages until that child's IsOpen flag
' drops, and shows itself again. ConfigurazioniSoftware must be assigned before the form loads,
' because the load, key, help and sizing code all dereference it.
Partial Public Class Menu
    Inherits Configurazioni.MyForm

#Region " Dichiarazioni "
#Region " Variabili "
#Region " Configurazioni "
    ''' <summary>
    ''' Shared settings object handed in by the caller and passed on unchanged to whichever child
    ''' form btnOK_Click opens.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
#End Region

#Region " Oggetti grafici "
    Private ReadOnly panelTipo As New Configurazioni.MyPanel
#Region " Radio buttons "
    Private ReadOnly optArchivio As New Configurazioni.MyRadioButton
    Private ReadOnly optFatture As New Configurazioni.MyRadioButton
#End Region

#Region " Panneli pulsanti "
    Private ReadOnly panelButtons As New Configurazioni.MyPanel
#Region " Pulsanti "
    Private ReadOnly btnOK As New Configurazioni.MyButton
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton

    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton
#End Region
#End Region

#End Region
#End Region
#End Region

#Region " Form "
    ''' <summary>
    ''' Polling flag: it starts True and is cleared only in Form_FormClosing, so a caller can wait
    ''' on it the same way btnOK_Click waits on its children.
    ''' </summary>
    Public IsOpen As Boolean = True

#Region " Form - New "
    Public Sub New()
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        'Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent

    End Sub
#End Region

#Region " Form - Properties "
    Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property
#End Region

#Region " Form - Load "
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        AddHandler tlbStandard.ButtonClick, AddressOf Me.tlbStandard_ButtonClick
        'Abbina l'evento click al pulsante btnOK (cmdOK)
        AddHandler btnOK.Click, AddressOf Me.btnOK_Click
        'Abbina l'evento click al pulsante btnAnnulla (cmdAnnulla_Click)
        AddHandler btnAnnulla.Click, AddressOf Me.btnAnnulla_Click

        ' The form stays hidden while its controls are created and positioned below.
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            ' The title is description 1309, then in brackets the localized version label and the
            ' application version string.
            Text = .DescrizioniInLingua(1309) + " (" + .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) + " " + .Constants.Application.Versione + ")"
        End With

        With tlbStandard
            ' The Tag "HELP" is the value tlbStandard_ButtonClick switches on, and ImageKey is
            ' looked up in the shared imlStandard list.
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard

            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
        End With
        Me.Controls.Add(tlbStandard)


        panelTipo.PosizioneRiga = 1
        Me.Controls.Add(panelTipo)

        With optArchivio
            .PosizioneRiga = 1
            .PosizioneColonna = 1

            .IndiceDescrizione = 1310

            ' The archive option starts selected, so OK opens Scheda unless the user picks the
            ' invoice option.
            .Checked = True
        End With
        panelTipo.Controls.Add(optArchivio)

        With optFatture
            ' Derived from optArchivio, so moving that option moves this one with it: one row
            ' below, same column.
            .PosizioneRiga = optArchivio.PosizioneRiga + 1
            .PosizioneColonna = optArchivio.PosizioneColonna

            .IndiceDescrizione = 1311
        End With
        panelTipo.Controls.Add(optFatture)

        With panelButtons
            ' The button panel always sits one row below the option panel.
            .PosizioneRiga = panelTipo.PosizioneRiga + 1

            .BorderStyle = BorderStyle.None

            .Tag = "NOBORDER"
        End With
        Me.Controls.Add(panelButtons)

        With btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = 1
            .PosizioneColonna = 2
        End With
        panelButtons.Controls.Add(btnAnnulla)

        With btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = 1
            ' OK takes column 1 and Annulla column 2 of the same row.
            .PosizioneColonna = 1
        End With
        panelButtons.Controls.Add(btnOK)

        ' Runs last because it measures the panel widths only after every control has been added.
        ConfiguraOggetti()
    End Sub
#End Region

#Region " Form - Keys "
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Enter is turned into Tab so that it moves focus to the next control.
        If e.KeyChar = Chr(13) Then SendKeys.Send(vbTab)
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            ' Only an exact "ITALIANO" gets the Italian help topic, and any other language value
            ' gets the English one, the same choice the toolbar Help button makes.
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Menu Fornitori")
            Else
                ConfigurazioniSoftware.Help_Avvia("Suppliers Menu")
            End If
        End If
    End Sub
#End Region

#Region " Form - Closing "
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cleared before Dispose so that a caller polling IsOpen leaves its loop.
        IsOpen = False

        Me.Dispose()
    End Sub
#End Region
#End Region

#Region " Procedure "
    Private Sub ConfiguraOggetti()
        ' The tooltip suffix below is appended with +=, so this method is meant to run once per
        ' form, as Form_Load does.
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            'Aggiunge il riferimento al tasto rapido del Tool Bar
            .ToolTipText += " (" + ConfigurazioniSoftware.Constants.Key.Help.ToString + ")"
        End With

        'Imposta le dimensioni del form
        Dim Larghezza As Integer = 0

        ' The width is the wider of the two panels plus a scaled 40 margin, floored at 30% of the
        ' screen. For example, panels of 300 and 200 with a factor of 1 give 340, which a
        ' 1920-pixel screen raises to 576.
        If panelTipo.Width > panelButtons.Width Then
            Larghezza = panelTipo.Width
        Else
            Larghezza = panelButtons.Width
        End If

        Me.Width = Larghezza + CInt(40 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = panelButtons.Top + panelButtons.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        If Me.Width < CInt(My.Computer.Screen.Bounds.Width * 0.3) Then
            Me.Width = CInt(My.Computer.Screen.Bounds.Width * 0.3)
        End If

        ' Centres each panel in the final width. The division yields a Double that is rounded on
        ' assignment, so (576 − 301) / 2 = 137.5 becomes 138.
        panelTipo.Left = (Me.Width - panelTipo.Width) / 2

        panelButtons.Left = (Me.Width - panelButtons.Width) / 2

        'Permette il corretto funzionamento del ToolTip dell'oggetto ToolBar
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        ' Centring happens only after the final width and height are known.
        Me.CenterToScreen()
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'Chiude il form corrente
        Me.Close()
    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Dim TemporaneoStringa As String = e.Button.Tag.ToString

        Select Case TemporaneoStringa
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Menu Fornitori")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Suppliers Menu")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Blocks inside this handler until the child closes, keeping the message loop alive with
    ''' DoEvents. The child must set its own IsOpen to False when it closes, or the loop never ends.
    ''' If neither option is checked, nothing opens and the menu simply reappears.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Visible = False

        If optArchivio.Checked Then
            Dim Scheda As New Scheda
            Scheda.ConfigurazioniSoftware = ConfigurazioniSoftware
            Scheda.RicercaDaMenu = True
            ' Set before Show so the wait loop's condition holds from its first check.
            Scheda.IsOpen = True
            Scheda.Show(Me)
            While Scheda.IsOpen
                Application.DoEvents()
            End While
            Scheda = Nothing
        ElseIf optFatture.Checked Then
            Dim RicercaFatture As New FattureRicercaAvanzata
            RicercaFatture.ConfigurazioniSoftware = ConfigurazioniSoftware
            RicercaFatture.IsOpen = True
            RicercaFatture.Show(Me)
            While RicercaFatture.IsOpen
                Application.DoEvents()
            End While
            RicercaFatture = Nothing

        End If

        ' Reached only once the chosen child form has reported that it closed.
        Me.Visible = True
    End Sub
#End Region
End Class
