' Edits two supplier withholding settings held in ConfigurazioniSoftware.CurrentOptions: a numeric
' rate and a sign-like function code. Form_Load builds the controls and two dictionaries that
' translate between localized descriptions and the codes "K+" and "K-". It fills the combo from
' those dictionaries, loads the current values, sizes the window and only then makes it visible.
' OK writes both values back, calls Save and disposes the form, while Annulla disposes it without
' writing anything. ConfigurazioniSoftware must be assigned before the form loads.
Partial Public Class Opzioni
    Inherits Configurazioni.MyForm

#Region " Dichiarazioni "
#Region " Variabili "
#Region " Configurazioni "
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    ''' <summary>
    ''' Used only in btnOK_Click to reduce the selected code to the stored form.
    ''' </summary>
    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
#End Region
#Region " Oggetti grafici "

#Region " Ritenuta "
    Private ReadOnly panelRitenuta As New Configurazioni.MyPanel
    Private ReadOnly lblRitenuta As New Configurazioni.MyLabel
    Private ReadOnly txtRitenuta As New Configurazioni.MyNumericBox
    Private ReadOnly cmbRitenuta As New Configurazioni.MyComboBox
    ''' <summary>
    ''' Two-way lookup: element 0 maps a description to its code, and element 1 maps a code back to
    ''' its description.
    ''' </summary>
    Private ReadOnly collRitenutaFunzioni(1) As Dictionary(Of String, String)
#End Region

    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton

    'Pulsanti
    Private ReadOnly btnOK As New Configurazioni.MyButton
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton
#End Region


    Private _VisualizzaPagamenti As Boolean = False

#End Region
#End Region

#Region " Form "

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

    Property VisualizzaPagamenti() As Boolean
        Get
            Return _VisualizzaPagamenti
        End Get
        Set(ByVal Value As Boolean)
            If Not Value = _VisualizzaPagamenti Then
                _VisualizzaPagamenti = Value
            End If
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

        ' Hidden until the end of Form_Load so the window first appears at its final size and
        ' position.
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Text = .DescrizioniInLingua(48) + " (" + .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) + " " + .Constants.Application.Versione + ")"
        End With

        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard

            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
        End With
        Me.Controls.Add(tlbStandard)

#Region " Ritenuta "
        With panelRitenuta
            .Tag = "NOBORDER-SPACEMIN"

            .BorderStyle = BorderStyle.None

            .PosizioneRiga = 1
        End With
        Me.Controls.Add(panelRitenuta)

        With lblRitenuta
            .IndiceDescrizione = 744

            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelRitenuta.Controls.Add(lblRitenuta)

        With txtRitenuta
            .PosizioneRiga = lblRitenuta.PosizioneRiga
            .PosizioneColonna = lblRitenuta.PosizioneColonna + 1

            .Definisci_Limiti(99, 0, 2)
        End With
        panelRitenuta.Controls.Add(txtRitenuta)

        ' Dictionary.Add throws on a duplicate key, so if descriptions 750 and 751 came back as
        ' identical text, the first dictionary would fail here.
        collRitenutaFunzioni(0) = New Dictionary(Of String, String)
        collRitenutaFunzioni(1) = New Dictionary(Of String, String)

        collRitenutaFunzioni(0).Add(ConfigurazioniSoftware.DescrizioniInLingua(750), "K+")
        ' Codes keep the "K" prefix. Load rebuilds the key as "K" plus the stored value, so a
        ' stored "+" maps to "K+" and shows description 750.
        collRitenutaFunzioni(1).Add("K+", ConfigurazioniSoftware.DescrizioniInLingua(750))

        collRitenutaFunzioni(0).Add(ConfigurazioniSoftware.DescrizioniInLingua(751), "K-")
        collRitenutaFunzioni(1).Add("K-", ConfigurazioniSoftware.DescrizioniInLingua(751))

        With cmbRitenuta
            .PosizioneRiga = lblRitenuta.PosizioneRiga
            .PosizioneColonna = txtRitenuta.PosizioneColonna + 1

            .DropDownStyle = ComboBoxStyle.DropDownList

            Dim IntLunghezzaMassima As Integer = 0

            Dim StrAppoggio As String

            ' Each description becomes a combo item, and the longest trimmed length is kept as the
            ' maximum length; texts of 9 and 12 characters give 12.
            For Each StrAppoggio In collRitenutaFunzioni(1).Values
                .Items.Add(StrAppoggio)
                If StrAppoggio.Trim.Length > IntLunghezzaMassima Then
                    IntLunghezzaMassima = StrAppoggio.Trim.Length
                End If
            Next

            .Definisci_MaxLenght(IntLunghezzaMassima)
        End With
        panelRitenuta.Controls.Add(cmbRitenuta)
#End Region

        With btnAnnulla
            .IndiceDescrizione = 6
            ' Both buttons share the row directly under the withholding panel.
            .PosizioneRiga = panelRitenuta.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnAnnulla)

        With btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = btnAnnulla.PosizioneRiga
        End With
        Me.Controls.Add(btnOK)

        With ConfigurazioniSoftware.CurrentOptions
            txtRitenuta.Text = .Fornitori_Ritenuta.ToString
            ' The lookup throws KeyNotFoundException if the stored function, prefixed with "K", is
            ' neither "K+" nor "K-", for example when it is empty.
            cmbRitenuta.Text = collRitenutaFunzioni(1)("K" + .Fornitori_RitenutaFunzione)
        End With

        ' Sizing runs before Visible is set, so the form is shown already laid out.
        ConfiguraOggetti()

        Me.Visible = True
    End Sub
#End Region

#Region " Form - Keys "
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(13) Then SendKeys.Send(vbTab)
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Opzioni")
            Else
                ConfigurazioniSoftware.Help_Avvia("Software Configurations")
            End If
        End If
    End Sub
#End Region

#Region " Form - Closing "
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Unlike Menu, this form keeps no IsOpen flag, and closing simply disposes it.
        Me.Dispose()
    End Sub
#End Region

#End Region

#Region " Procedure "
    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            'Aggiunge il riferimento al tasto rapido del Tool Bar
            .ToolTipText += " (" + ConfigurazioniSoftware.Constants.Key.Help.ToString + ")"
        End With

        Dim TemporaneoIntero As Integer

        ' The right edge of the withholding panel anchors the buttons. For example, with a panel
        ' Left of 10 and Width of 300, an 80-wide Annulla gets Left 230. An 80-wide OK with a
        ' factor of 1 then gets 230 − 80 − 20 = 130, and the form width becomes 230 + 80 + 20 =
        ' 330.
        TemporaneoIntero = panelRitenuta.Left + panelRitenuta.Width

        btnAnnulla.Left = TemporaneoIntero - btnAnnulla.Width
        btnOK.Left = btnAnnulla.Left - btnOK.Width - 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        'Permette il corretto funzionamento del ToolTip dell'oggetto ToolBar
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()
    End Sub

    ''' <summary>
    ''' Closes without touching CurrentOptions, so any edits are discarded.
    ''' </summary>
    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'Chiude il form corrente
        Me.Dispose()
    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Dim TemporaneoStringa As String = e.Button.Tag.ToString

        Select Case TemporaneoStringa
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
            ' Double.Parse uses the current culture and throws on empty or non-numeric text, and
            ' the options are not saved in that case.
            .Fornitori_Ritenuta = Double.Parse(txtRitenuta.Text)
            ' Load rebuilds the dictionary key as "K" plus this stored value. For the form to
            ' reopen, what Stringa_Destra keeps of "K+" or "K-" must restore that key.
            .Fornitori_RitenutaFunzione = FunzioniStringhe.Stringa_Destra(collRitenutaFunzioni(0)(cmbRitenuta.Text), 1)
            ' Save runs only after both values have been assigned, so the two settings are saved
            ' together.
            .Save()
        End With

        Me.Dispose()

    End Sub
#End Region
End Class
