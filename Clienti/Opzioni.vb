' Edits four customer-related settings held in ConfigurazioniSoftware.CurrentOptions. Form_Load
' builds every control in code and copies the stored values into them. OK writes the values back
' and saves them. Layout works by row and column: Form_Load gives each control a row and a column,
' then ConfiguraOggetti right-aligns the buttons to the wider of the two row panels and sizes the
' form. ConfigurazioniSoftware and VisualizzaPagamenti must be set before the form loads, because
' Load reads both straight away.
Imports Configurazioni

Public Class Opzioni
    Inherits MyForm

    ''' <summary>
    ''' Supplies the translated descriptions, the image list, help, the screen scaling factors and
    ''' CurrentOptions. If it is Nothing, Form_Load fails at its first use.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property
    Private ReadOnly panelRow1 As New MyPanel
    Private ReadOnly lblGestioneMultiArchivio As New MyLabel
    Private ReadOnly chkGestioneMultiArchivio As New MyCheckBox
    Private ReadOnly lblAbilitaImpiantiAntenna As New MyLabel
    Private ReadOnly chkAbilitaImpiantiAntenna As New MyCheckBox

    Private ReadOnly panelRow2 As New MyPanel

    Private ReadOnly lblVisualizzaSituazionePagamenti As New MyLabel
    Private ReadOnly lblVisualizzaPagamentiUtimiMesi As New MyLabel
    Private ReadOnly chkVisualizzaSituazionePagamenti As New MyCheckBox
    Private ReadOnly txtVisualizzaPagamentiUtimiMesi As New MyNumericBox
    ''' <summary>
    ''' Read only once, in Form_Load, so changing it after loading adds or removes no controls.
    ''' </summary>
    Private _VisualizzaPagamenti As Boolean = False
    Public Property VisualizzaPagamenti() As Boolean
        Get
            Return _VisualizzaPagamenti
        End Get
        Set(ByVal value As Boolean)
            If value <> _VisualizzaPagamenti Then _VisualizzaPagamenti = value
        End Set
    End Property
#Region "Toobar Standard (e tastiera)"
    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton

#End Region

    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

#Region "Codice per la gestione del Form"
    ''' <summary>
    ''' These handlers are attached at load time, unlike the form events below, which use Handles.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while controls are created and placed, and is shown only after
        ' ConfiguraOggetti has sized and centred it.
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            ' The title is description 48 followed by the version label and the application
            ' version in parentheses.
            Me.Text = .DescrizioniInLingua(48) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                ' tlbStandard_ButtonClick selects on this Tag, not on the button object.
                .Tag = "HELP"
            End With
        End With
        Me.Controls.Add(tlbStandard)

        With panelRow1
            .PosizioneRiga = 1
            .Tag = "NOBORDER-SPACEMIN"
            .BorderStyle = Windows.Forms.BorderStyle.None
        End With

        Me.Controls.Add(panelRow1)

        With lblGestioneMultiArchivio
            .IndiceDescrizione = 1233
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelRow1.Controls.Add(lblGestioneMultiArchivio)

        ' Each position is chained off the previous control, so row 1 reads label, checkbox,
        ' label, checkbox in columns 1, 2, 3 and 4.
        With chkGestioneMultiArchivio
            .PosizioneRiga = lblGestioneMultiArchivio.PosizioneRiga
            .PosizioneColonna = lblGestioneMultiArchivio.PosizioneColonna + 1
        End With
        panelRow1.Controls.Add(chkGestioneMultiArchivio)

        With lblAbilitaImpiantiAntenna
            .IndiceDescrizione = 1356
            .PosizioneRiga = lblGestioneMultiArchivio.PosizioneRiga
            .PosizioneColonna = chkGestioneMultiArchivio.PosizioneColonna + 1
        End With
        panelRow1.Controls.Add(lblAbilitaImpiantiAntenna)

        With chkAbilitaImpiantiAntenna
            .PosizioneRiga = lblAbilitaImpiantiAntenna.PosizioneRiga
            .PosizioneColonna = lblAbilitaImpiantiAntenna.PosizioneColonna + 1
        End With
        panelRow1.Controls.Add(chkAbilitaImpiantiAntenna)

        With panelRow2
            ' Row 2 is added even when it stays empty, so the buttons always land on row 3.
            .PosizioneRiga = panelRow1.PosizioneRiga + 1
            .Tag = "NOBORDER-SPACEMIN"
            .BorderStyle = Windows.Forms.BorderStyle.None
        End With

        Me.Controls.Add(panelRow2)

        ' When false, the payment controls are never added to the panel. They are still filled on
        ' load and read on OK, so the loaded values are saved back unchanged.
        If VisualizzaPagamenti Then
            With lblVisualizzaSituazionePagamenti
                .IndiceDescrizione = 1374
                .PosizioneRiga = 1
                .PosizioneColonna = 1
            End With
            panelRow2.Controls.Add(lblVisualizzaSituazionePagamenti)

            With chkVisualizzaSituazionePagamenti
                .PosizioneRiga = lblVisualizzaSituazionePagamenti.PosizioneRiga
                .PosizioneColonna = lblVisualizzaSituazionePagamenti.PosizioneColonna + 1
            End With
            panelRow2.Controls.Add(chkVisualizzaSituazionePagamenti)

            With lblVisualizzaPagamentiUtimiMesi
                .IndiceDescrizione = 1429
                .PosizioneRiga = lblVisualizzaSituazionePagamenti.PosizioneRiga
                .PosizioneColonna = chkVisualizzaSituazionePagamenti.PosizioneColonna + 1
            End With
            panelRow2.Controls.Add(lblVisualizzaPagamentiUtimiMesi)

            With txtVisualizzaPagamentiUtimiMesi
                .PosizioneRiga = lblVisualizzaPagamentiUtimiMesi.PosizioneRiga
                .PosizioneColonna = lblVisualizzaPagamentiUtimiMesi.PosizioneColonna + 1
                .Definisci_Limiti(60, 0, 0)
            End With
            panelRow2.Controls.Add(txtVisualizzaPagamentiUtimiMesi)

        End If

        With btnAnnulla
            .IndiceDescrizione = 6
            ' Both buttons share the row after panelRow2. Their horizontal positions are set
            ' later, in ConfiguraOggetti.
            .PosizioneRiga = panelRow2.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnAnnulla)

        With btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = btnAnnulla.PosizioneRiga
        End With
        Me.Controls.Add(btnOK)


        With ConfigurazioniSoftware.CurrentOptions
            chkGestioneMultiArchivio.Checked = .ClientiGestioneMultiArchivio
            chkVisualizzaSituazionePagamenti.Checked = .ClientiVisualizzaSituazionePagamenti
            chkAbilitaImpiantiAntenna.Checked = .HasGestioneImpiantiAntenne
            ' Stored as an integer, shown as text, and turned back into an integer by
            ' Integer.Parse in btnOK_Click.
            txtVisualizzaPagamentiUtimiMesi.Text = .ClientiVisualizzaSituazionePagamentiPerMesi.ToString
        End With

        ' Must follow all the Controls.Add calls, because it measures the panels those controls
        ' fill.
        ConfiguraOggetti()

        Me.Visible = True

    End Sub

    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        'Serve per passare il prossimo oggetto premendo Invio
        If e.KeyChar = Chr(Windows.Forms.Keys.Return) Then SendKeys.Send(Chr(Windows.Forms.Keys.Tab))
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Pressing the help key opens the same topic as the toolbar button. An Italian user
        ' language picks the Italian topic name, and any other language picks the English one.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Opzioni")
            Else
                ConfigurazioniSoftware.Help_Avvia("Software Configurations")
            End If
        End If
    End Sub

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Disposing here means a closed instance cannot be shown again, so callers need a new
        ' Opzioni each time.
        Me.Dispose()
    End Sub
#End Region

    ''' <summary>
    ''' Right-aligns both buttons to whichever row panel ends furthest right, then fits the form
    ''' around them. For example, with panels ending at 500 and 420, a Cancel width of 80 and a
    ''' factor of 1, Cancel's Left is 420, OK's Left is 420-80-20=320 and the form width is 520.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        ' The panel widths read below are taken after this call has run.
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        Dim iLeft As Integer
        With tlbBtnHelp
            ' Appends the help key's name in parentheses to the button's tooltip.
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        iLeft = panelRow1.Left + panelRow1.Width
        iLeft = Math.Max(iLeft, panelRow2.Left + panelRow2.Width)

        btnAnnulla.Left = iLeft - btnAnnulla.Width
        btnOK.Left = CInt(btnAnnulla.Left - btnOK.Width - (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))

        Me.Width = CInt(btnAnnulla.Left + btnAnnulla.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        ' The height is Cancel's bottom edge plus a margin of 45 scaled by the height factor.
        Me.Height = CInt(btnAnnulla.Top + btnAnnulla.Height + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo))

        With tlbStandard.ToolTip
            ' Aligns the toolbar's tooltip to the form's right edge and matches it to the toolbar
            ' height.
            .Left = Me.Width - tlbStandard.ToolTip.Width
            .Height = tlbStandard.Height
        End With

        Me.CenterToScreen()
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Dispose()
    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        ' Every button on this toolbar needs a Tag; a Nothing Tag would make ToString throw.
        Dim Chiave As String = e.Button.Tag.ToString

        Select Case Chiave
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
            .ClientiGestioneMultiArchivio = chkGestioneMultiArchivio.Checked
            .HasGestioneImpiantiAntenne = chkAbilitaImpiantiAntenna.Checked
            .ClientiVisualizzaSituazionePagamenti = chkVisualizzaSituazionePagamenti.Checked
            ' If the text is not an integer, Parse throws. The three settings above are then
            ' already changed in memory, but Save and Dispose do not run.
            .ClientiVisualizzaSituazionePagamentiPerMesi = Integer.Parse(txtVisualizzaPagamentiUtimiMesi.Text)
            ' Save runs only once all four values have been assigned, so it stores them together.
            .Save()
        End With
        Me.Dispose()
    End Sub

End Class
