' Offers a choice of material-management screens as radio buttons and, on OK, opens the chosen one
' as a modal dialog while the menu is hidden. ConfigurazioniSoftware and VisualizzaDipendenti must
' be set before the form is shown, since Form_Load reads both: the first configures texts, images
' and sizes, the second decides whether the per-employee movements option is added. One
' Configurazioni.Materiali instance is loaded in Form_Load and that same instance is handed to the
' Archivio and Movimenti screens, while the other screens receive only the configuration and
' display settings.
Imports Configurazioni
Imports C1.Win.C1TrueDBGrid
Imports DevComponents.DotNetBar
Imports System.ComponentModel

Public Class Menu
    Inherits Configurazioni.MyForm

#Region " Campi "

    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

    Private ReadOnly panelTipo As New MyPanel
    Private ReadOnly optArchivio As New MyRadioButton
    Private ReadOnly optMovimenti As New MyRadioButton
    Private ReadOnly optMovimenti_ForMateriale As New MyRadioButton
    Private ReadOnly optMovimenti_ForDipendente As New MyRadioButton
    Private ReadOnly optGiacenze As New MyRadioButton

    Private ReadOnly panelButtons As New MyPanel
    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton

    ''' <summary>
    ''' LoadTable is called on this instance in Form_Load, and btnOK_Click passes this same instance
    ''' to Archivio and Movimenti rather than creating new ones.
    ''' </summary>
    Private ReadOnly GestioneMateriali As New Configurazioni.Materiali

    ''' <summary>
    ''' Read in Form_Load to decide whether optMovimenti_ForDipendente is added, and passed on to
    ''' Movimenti and MovimentiVisualizza.
    ''' </summary>
    Private _VisualizzaDipendenti As Boolean = False

#End Region


#Region " Proprieta' "

    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

    Public Property VisualizzaDipendenti As Boolean
        Get
            Return _VisualizzaDipendenti
        End Get
        Set(value As Boolean)
            ' Changing this after Form_Load does not change which options are shown, because the
            ' layout reads it only once; it still affects what btnOK_Click passes on.
            If Not value = _VisualizzaDipendenti Then
                _VisualizzaDipendenti = value
            End If
        End Set
    End Property

#End Region

#Region " Metodi e Funzioni "

#Region " Metodi della Form "

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Me.Text = .DescrizioniInLingua(1100) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) _
                        & " " & .Constants.Application.Versione & ")"
        End With

        GestioneMateriali.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneMateriali.LoadTable()

        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard
            'Help
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
        End With
        Me.Controls.Add(tlbStandard)

        ''Inizializzazione campi PANEL
        panelTipo.PosizioneRiga = 1
        Me.Controls.Add(panelTipo)

        With optArchivio
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 1101 'Archivio Materiali
            ' Archivio is preselected, so pressing OK without changing the choice opens Archivio.
            .Checked = True
        End With
        panelTipo.Controls.Add(optArchivio)
        
        With optMovimenti
            .PosizioneRiga = optArchivio.PosizioneRiga + 1
            .PosizioneColonna = optArchivio.PosizioneColonna
            .IndiceDescrizione = 1102 'Movimenti
        End With
        panelTipo.Controls.Add(optMovimenti)

        With optMovimenti_ForMateriale
            .PosizioneRiga = optMovimenti.PosizioneRiga + 1
            .PosizioneColonna = optArchivio.PosizioneColonna
            .IndiceDescrizione = 1114 'Movimenti per articolo
        End With
        panelTipo.Controls.Add(optMovimenti_ForMateriale)

        ' Row counter for the remaining options: rows 1 to 3 are fixed, so Giacenze lands on row 5
        ' when the employee option takes row 4, and on row 4 otherwise.
        Dim appo As Integer = optMovimenti_ForMateriale.PosizioneRiga + 1

        ' When VisualizzaDipendenti is False the option is never added to the panel, so it stays
        ' unchecked and its branch in btnOK_Click is not reached.
        If VisualizzaDipendenti Then
            With optMovimenti_ForDipendente
                .PosizioneRiga = appo
                .PosizioneColonna = optArchivio.PosizioneColonna
                .IndiceDescrizione = 1115 'Movimenti per dipendente
            End With
            panelTipo.Controls.Add(optMovimenti_ForDipendente)
            appo += 1
        End If

        With optGiacenze
            .PosizioneRiga = appo
            .PosizioneColonna = optArchivio.PosizioneColonna
            .IndiceDescrizione = 1118 'Giacenze
        End With
        panelTipo.Controls.Add(optGiacenze)



        ''Inizializzazione campi PANEL
        panelButtons.PosizioneRiga = panelTipo.PosizioneRiga + 1
        ' The button panel takes the row after panelTipo and is drawn without a border.
        panelButtons.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Controls.Add(panelButtons)

        With btnAnnulla
            .IndiceDescrizione = 6 '"Annulla"
            .PosizioneRiga = 1
            ' OK takes column 1 and Annulla column 2, whatever order the two are added in.
            .PosizioneColonna = 2
        End With
        panelButtons.Controls.Add(btnAnnulla)

        With btnOK
            .IndiceDescrizione = 47 '"Ok"
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelButtons.Controls.Add(btnOK)

        ' Sizing runs after both panels and all their controls have been added, since it reads the
        ' panel widths.
        ConfiguraOggetti()

    End Sub

    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        'Avanzamento con INVIO
        If e.KeyChar = ChrW(Keys.Enter) Then
            SendKeys.Send(vbTab)
        End If

    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        'HELP
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            ' Only the exact value ITALIANO opens the Italian help topic; any other language opens
            ' the English one, here and in the toolbar handler.
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Menu Magazzino")
            Else
                ConfigurazioniSoftware.Help_Avvia("Stock Menu")
            End If
        End If

    End Sub

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' The menu disposes itself as it closes, so this instance cannot be shown again
        ' afterwards.
        Me.Dispose()

    End Sub

    Private Sub ConfiguraOggetti()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        Dim LarghezzaContainer As Integer = 0

        ' The form width comes from the wider of the two panels plus a margin of 40 scaled by the
        ' width factor, then is raised to at least 30 percent of the screen width.
        If panelTipo.Width > panelButtons.Width Then
            LarghezzaContainer = panelTipo.Width
        Else
            LarghezzaContainer = panelButtons.Width
        End If

        Me.Width = LarghezzaContainer + CInt(40 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = panelButtons.Top + panelButtons.Height + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        ' Example with factor 1: panels 300 and 200 wide give 340; on a screen 1920 wide the
        ' minimum is 576, so Width becomes 576 and panelTipo is centred at Left (576 - 300) / 2 =
        ' 138.
        If Me.Width < CInt(My.Computer.Screen.Bounds.Width * 0.3) Then
            Me.Width = My.Computer.Screen.Bounds.Width * 0.3
        End If

        panelTipo.Left = (Me.Width - panelTipo.Width) / 2

        panelButtons.Left = (Me.Width - panelButtons.Width) / 2

        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()

    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.Close()

    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)

        Select Case e.Button.Tag.ToString
            'Elenco dei tag
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Menu Magazzino")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Stock Menu")
                End If
        End Select

    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Form holds whichever screen is chosen; each branch sets its properties through CType
        ' before ShowDialog, since GiacenzeVisualizza, for one, reads ConfigurazioniSoftware in
        ' its own Form_Load.
        Dim Form As System.Windows.Forms.Form

        Me.Visible = False

        ' The checks run in order and only the first checked option opens a screen; if none is
        ' checked, nothing opens and the menu simply reappears.
        If optArchivio.Checked Then
            Form = New Archivio
            CType(Form, Archivio).ConfigurazioniSoftware = ConfigurazioniSoftware
            CType(Form, Archivio).GestioneMateriali = GestioneMateriali
            Form.ShowDialog()
        ElseIf optMovimenti.Checked Then
            Form = New Movimenti
            CType(Form, Movimenti).ConfigurazioniSoftware = ConfigurazioniSoftware
            CType(Form, Movimenti).VisualizzaDipendenti = VisualizzaDipendenti
            CType(Form, Movimenti).GestioneMateriali = GestioneMateriali
            Form.ShowDialog()
        ElseIf optMovimenti_ForMateriale.Checked Then
            Form = New MovimentiVisualizza
            CType(Form, MovimentiVisualizza).ConfigurazioniSoftware = ConfigurazioniSoftware
            ' The per-article and per-employee choices open the same MovimentiVisualizza form,
            ' differing only in VisualizzazioneTipo.
            CType(Form, MovimentiVisualizza).VisualizzazioneTipo = MovimentiVisualizzazioneTipo.Articolo
            CType(Form, MovimentiVisualizza).VisualizzaDipendenti = VisualizzaDipendenti
            Form.ShowDialog()
        ElseIf optMovimenti_ForDipendente.Checked Then
            Form = New MovimentiVisualizza
            CType(Form, MovimentiVisualizza).ConfigurazioniSoftware = ConfigurazioniSoftware
            CType(Form, MovimentiVisualizza).VisualizzazioneTipo = MovimentiVisualizzazioneTipo.Dipendente
            CType(Form, MovimentiVisualizza).VisualizzaDipendenti = VisualizzaDipendenti
            Form.ShowDialog()
        ElseIf optGiacenze.Checked Then
            Form = New GiacenzeVisualizza
            CType(Form, GiacenzeVisualizza).ConfigurazioniSoftware = ConfigurazioniSoftware
            Form.ShowDialog()
        End If

        ' ShowDialog blocks until the chosen screen closes, so the menu becomes visible again only
        ' after that.
        Me.Visible = True

    End Sub

#End Region

#End Region

End Class
