' Lets the user pick a month and year, loads that period's invoices through a Fatture instance
' and, when any exist, passes them to a modal Ricerca.Fatture list. It then reports the pick back
' through bSeleziona and rigaFattura. ConfigurazioniSoftware must be set before the form loads,
' since Load dereferences it and the help handlers use it. MeseVisualizzato, AnnoVisualizzato,
' NumeroDocumento and IsDdt must also be set before the form is shown, because Load or OK reads
' them.
Option Strict Off
Option Explicit On

Imports Configurazioni

Partial Public Class ParametriRicerca

    Public Sub New()
        MyBase.New()
        'La chiamata è richiesta da Progettazione Windows Form.
        InitializeComponent()
    End Sub

#Region " Oggetti "

    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware

    Private ReadOnly lblAnno As New MyLabel
    Private ReadOnly lblMese As New MyLabel
    Private ReadOnly cmbMese As New MyComboBox
    Private ReadOnly txtAnno As New MyNumericBox
    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    ''' <summary>
    ''' Receives the configuration in Load, before OK can call LoadTable.
    ''' </summary>
    Private ReadOnly GestioneFatture As New Fatture
#End Region

#Region " Tool Bar "

    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
#End Region

    ''' <summary>
    ''' Replaced on each OK by the LoadTable result, which is then handed unchanged to the list
    ''' form.
    ''' </summary>
    Public dtFatture As New DataTable
    Public bSeleziona As Boolean = False
    ''' <summary>
    ''' Copied from the list form only when it reports a selection, so otherwise it keeps its
    ''' earlier value, which is Nothing on a fresh form.
    ''' </summary>
    Public rigaFattura As DataRow
    ''' <summary>
    ''' Only a value above zero is forwarded as FatturaEvidenziata; the default 0 marks no invoice.
    ''' </summary>
    Public Property NumeroDocumento() As Integer
        Get
            Return _NumeroDocumento
        End Get
        Set(ByVal Value As Integer)
            _NumeroDocumento = Value
        End Set
    End Property
    Private _NumeroDocumento As Integer = 0

    ''' <summary>
    ''' Becomes the month combo's SelectedValue at load, preselecting the month whose ID equals it.
    ''' </summary>
    Public Property MeseVisualizzato() As Integer
        Get
            Return _MeseVisualizzato
        End Get
        Set(ByVal Value As Integer)
            _MeseVisualizzato = Value
        End Set
    End Property
    Private _MeseVisualizzato As Integer = 0

    Public Property AnnoVisualizzato() As Integer
        Get
            Return _AnnoVisualizzato
        End Get
        Set(ByVal Value As Integer)
            _AnnoVisualizzato = Value
        End Set
    End Property
    Private _AnnoVisualizzato As Integer = 0

    Public Property IsDdt() As Boolean
        Get
            Return _IsDdt
        End Get
        Set(ByVal Value As Boolean)
            _IsDdt = Value
        End Set
    End Property
    Private _IsDdt As Boolean = False

#Region " Routines Form "

    ''' <summary>
    ''' Builds every control while the form is hidden, so the additions, the resizing and the
    ''' centring in ConfiguraOggetti are not seen. ConfiguraOggetti comes last because it measures
    ''' the controls already added.
    ''' </summary>
    Private Sub ParametriRicerca_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        Me.Visible = False

        With ConfigurazioniSoftware

            .DefinizioneObjStd(Me, "")
            Me.Text = .DescrizioniInLingua(132) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"

        End With

        GestioneFatture.ConfigurazioniSoftware = ConfigurazioniSoftware

        With tlbStandard

            .Buttons.Add(tlbBtnHelp)

            .ImageList = ConfigurazioniSoftware.imlStandard

            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With

            Me.Controls.Add(tlbStandard)

        End With

        With lblMese
            .IndiceDescrizione = 67
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblMese)

        With cmbMese
            .PosizioneRiga = lblMese.PosizioneRiga
            .PosizioneColonna = 2
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        Me.Controls.Add(cmbMese)

        ' ValueMember and DisplayMember are set before DataSource, and SelectedValue after it,
        ' because the value can only match once the month items are bound.
        With cmbMese
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .DataSource = ConfigurazioniSoftware.GlobalMesi
            .SelectedValue = MeseVisualizzato
        End With

        With lblAnno
            .IndiceDescrizione = 66
            .PosizioneRiga = lblMese.PosizioneRiga
        End With
        Me.Controls.Add(lblAnno)

        With txtAnno
            .PosizioneRiga = lblAnno.PosizioneRiga

            .Definisci_Limiti(9999, 2000, 0)
            .Text = AnnoVisualizzato.ToString

        End With
        Me.Controls.Add(txtAnno)

        With btnOK
            .IndiceDescrizione = 47
        End With
        Me.Controls.Add(btnOK)

        With btnAnnulla
            .IndiceDescrizione = 6
        End With
        Me.Controls.Add(btnAnnulla)

        ConfiguraOggetti()

        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Turns Enter into a Tab keystroke, so Enter moves focus to the next control.
    ''' </summary>
    Private Sub ParametriRicerca_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = Chr(13) Then
            SendKeys.Send(Chr(9))
        End If
    End Sub

    ''' <summary>
    ''' The help key opens the Italian topic when the user language is exactly "ITALIANO" and the
    ''' English topic for any other language, the same choice the toolbar button makes.
    ''' </summary>
    Private Sub ParametriRicerca_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Ricerca Fattura")
            Else
                ConfigurazioniSoftware.Help_Avvia("Invoice Search")
            End If
        End If
    End Sub

    Private Sub ParametriRicerca_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Lays out the controls relative to the month combo, with every gap scaled by the screen
    ''' factor. With cmbMese at Left 100 and Width 150 and a factor of 1, lblAnno.Left is 100 + 150
    ''' + 20 = 270; a factor of 1.5 makes it 280. Cancel goes under the year box with the right
    ''' edges aligned, and OK goes to its left.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        lblAnno.Left = CInt(cmbMese.Left + cmbMese.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        txtAnno.Left = CInt(lblAnno.Left + lblAnno.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        btnAnnulla.Top = CInt(txtAnno.Top + txtAnno.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        btnAnnulla.Left = txtAnno.Left + txtAnno.Width - btnAnnulla.Width

        btnOK.Top = btnAnnulla.Top
        btnOK.Left = CInt(btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        Me.Width = CInt(btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = CInt(btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        ' Needs the final form width just computed, to align the toolbar's ToolTip element with
        ' the form's right edge.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()

    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Dispatches on the button's Tag string; only "HELP" is handled, with the same language choice
    ''' as the help key.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Dim Scelta As String = e.Button.Tag.ToString

        Select Case Scelta
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Ricerca Fattura")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Invoice Search")
                End If
        End Select

    End Sub

#End Region

    ''' <summary>
    ''' Loads the chosen period by unboxing the month combo's value as an Integer and parsing the
    ''' year text as one. With no rows, a warning quoting the month text and the year appears, and
    ''' the form stays open so another period can be tried.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        dtFatture = GestioneFatture.LoadTable(DirectCast(cmbMese.SelectedValue, Integer), Integer.Parse(txtAnno.Text))

        If dtFatture Is Nothing OrElse dtFatture.Rows.Count = 0 Then
            With ConfigurazioniSoftware
                MessageBox.Show(.DescrizioniInLingua(137) & "'" & cmbMese.Text & " - " & txtAnno.Text & "'", .DescrizioniInLingua(.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End With
        Else
            ' Hides this form while the list is shown modally. It copies bSeleziona and the chosen
            ' row back before disposing the list form, then closes this form.
            Dim Form As New Ricerca.Fatture
            Me.Visible = False

            With Form
                .ConfigurazioniSoftware = ConfigurazioniSoftware
                .dtFatture = dtFatture
                If NumeroDocumento > 0 Then
                    .FatturaEvidenziata = NumeroDocumento
                End If
                .IsDdt = IsDdt
                .ShowDialog()

                If .bSeleziona Then
                    rigaFattura = .RowFattura
                End If

                bSeleziona = .bSeleziona

                .Dispose()
            End With
            Me.Close()
        End If

    End Sub

End Class
