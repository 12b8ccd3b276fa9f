' Collects the options for printing invoices to PDF: a grouping chosen from five entries with IDs
' 0 to 4, an email filter keyed "ALL", "NO" or "YES", and a destination folder. Load puts the
' grouping and email controls in a panel on row 1, the folder row below it and OK below that, then
' ConfiguraOggetti sizes the form. The grouping combo's selection handler shows the email filter
' only for groupings 0, 1 and 2. ConfigurazioniSoftware must be set before the form loads, and the
' caller reads RaggruppamentoSelezionato, HasEmail and PercorsoSalvataggio after it closes.
Option Strict Off
Option Explicit On

Imports Configurazioni
Imports FunzioniComuni

Partial Public Class ParametriStampaPdf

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

    ''' <summary>
    ''' Used only to test whether the configured invoice folder exists.
    ''' </summary>
    Private ReadOnly FunzioniFiles As New GestioneFiles

    Private ReadOnly panelRaggruppamento As New MyPanel
    Private ReadOnly lblRaggruppameto As New MyLabel
    Private ReadOnly cmbRaggruppamento As New MyComboBox
    Private ReadOnly lblEmail As New MyLabel
    Private ReadOnly cmbEmail As New MyComboBox
    Private ReadOnly lblPercorso As New MyLabel
    Private ReadOnly txtPercorso As New MyTextBox
    Private ReadOnly btnPercorso As New MyButton

#End Region

#Region " Tool Bar "

    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
#End Region

    Private ReadOnly btnOK As New MyButton
    Public Property RaggruppamentoSelezionato() As FattureRaggruppamentoSelezione
        Get
            Return _RaggruppamentoSelezionato
        End Get
        Set(ByVal Value As FattureRaggruppamentoSelezione)
            _RaggruppamentoSelezionato = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts at the ID of the last grouping entry, while the combo opens on the first entry, ID 0;
    ''' OK overwrites it with the combo's value.
    ''' </summary>
    Private _RaggruppamentoSelezionato As FattureRaggruppamentoSelezione = CType(4, FattureRaggruppamentoSelezione)

    ''' <summary>
    ''' The folder shown at load, replaced by the folder text on OK.
    ''' </summary>
    Public Property PercorsoSalvataggio() As String
        Get
            Return _PercorsoSalvataggio
        End Get
        Set(ByVal Value As String)
            _PercorsoSalvataggio = Value
        End Set
    End Property
    Private _PercorsoSalvataggio As String = String.Empty

    ''' <summary>
    ''' Holds one of the keys "ALL", "NO" or "YES". OK writes "ALL" whenever the email combo is
    ''' hidden, so a choice made before a grouping change hid the combo is not reported.
    ''' </summary>
    Public Property HasEmail() As String
        Get
            Return _HasEmail
        End Get
        Set(ByVal Value As String)
            _HasEmail = Value
        End Set
    End Property
    Private _HasEmail As String = "ALL"

#Region " Routines Form "

    ''' <summary>
    ''' Wires the handlers and hides the form while every control is added. Layout through
    ''' ConfiguraOggetti runs only after the last addition, because it measures the added controls.
    ''' </summary>
    Private Sub ParametriStampaPdf_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        AddHandler btnPercorso.Click, AddressOf btnPercorso_Click
        ' Attached before the grouping combo is bound below, so selection changes made while
        ' binding it also reach the handler.
        AddHandler cmbRaggruppamento.SelectedIndexChanged, AddressOf cmbRaggruppamento_SelectedIndexChanged
        AddHandler btnOK.Click, AddressOf btnOK_Click

        Me.Visible = False

        With ConfigurazioniSoftware

            .DefinizioneObjStd(Me, "")
            Me.Text = .DescrizioniInLingua(928) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"

        End With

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

        panelRaggruppamento.PosizioneRiga = 1
        panelRaggruppamento.BorderStyle = Windows.Forms.BorderStyle.None

        Me.Controls.Add(panelRaggruppamento)

        With lblRaggruppameto
            .IndiceDescrizione = 929
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelRaggruppamento.Controls.Add(lblRaggruppameto)

        ' Entry IDs 0 to 4 are the values the combo returns, which the selection handler and OK
        ' cast to FattureRaggruppamentoSelezione; the order here is the display order.
        Dim listaRaggruppamenti As New List(Of GenericListClass)
        Dim gruppo As GenericListClass

        gruppo = New GenericListClass
        gruppo.ID = 0
        gruppo.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(930)
        listaRaggruppamenti.Add(gruppo)

        gruppo = New GenericListClass
        gruppo.ID = 1
        gruppo.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(970)
        listaRaggruppamenti.Add(gruppo)

        gruppo = New GenericListClass
        gruppo.ID = 2
        gruppo.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(931)
        listaRaggruppamenti.Add(gruppo)

        gruppo = New GenericListClass
        gruppo.ID = 3
        gruppo.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(971)
        listaRaggruppamenti.Add(gruppo)

        gruppo = New GenericListClass
        gruppo.ID = 4
        gruppo.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(932)
        listaRaggruppamenti.Add(gruppo)

        With cmbRaggruppamento

            .PosizioneRiga = lblRaggruppameto.PosizioneRiga
            .PosizioneColonna = 2
            .DropDownStyle = ComboBoxStyle.DropDownList

            ' Finds the longest description text and hands its length to Definisci_MaxLenght:
            ' texts of 8, 14 and 21 characters give 21.
            Dim lenMaxDescrizione As Integer = 0

            Dim obj As GenericListClass
            For Each obj In listaRaggruppamenti

                If obj.Descrizione.Length > lenMaxDescrizione Then
                    lenMaxDescrizione = obj.Descrizione.Length
                End If

            Next

            .Definisci_MaxLenght(lenMaxDescrizione)

        End With
        panelRaggruppamento.Controls.Add(cmbRaggruppamento)

        ' ValueMember and DisplayMember are set before DataSource so that SelectedValue returns
        ' the entry's ID; SelectedIndex 0 then opens the combo on the first entry.
        With cmbRaggruppamento
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .DataSource = listaRaggruppamenti
            .SelectedIndex = 0
        End With

        With lblEmail
            .PosizioneRiga = lblRaggruppameto.PosizioneRiga
            .PosizioneColonna = cmbRaggruppamento.PosizioneColonna + 1
            .IndiceDescrizione = 1286
        End With
        panelRaggruppamento.Controls.Add(lblEmail)

        ' OK stores the Key strings in HasEmail, not the descriptions.
        Dim listaEmail As New List(Of GenericListClass)
        Dim objEmail As GenericListClass

        objEmail = New GenericListClass
        objEmail.Key = "ALL"
        objEmail.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1287)
        listaEmail.Add(objEmail)

        objEmail = New GenericListClass
        objEmail.Key = "NO"
        objEmail.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1288)
        listaEmail.Add(objEmail)

        objEmail = New GenericListClass
        objEmail.Key = "YES"
        objEmail.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1289)
        listaEmail.Add(objEmail)

        With cmbEmail
            .PosizioneRiga = lblEmail.PosizioneRiga
            .PosizioneColonna = lblEmail.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            .DataSource = listaEmail
        End With
        panelRaggruppamento.Controls.Add(cmbEmail)

        With lblPercorso
            .IndiceDescrizione = 933
            .PosizioneRiga = panelRaggruppamento.PosizioneRiga + 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblPercorso)

        ' The folder starts as PercorsoFilesPdf and is replaced by CurrentOptions.PathFatture only
        ' when that directory exists; PercorsoSalvataggio takes the result at once. The box is
        ' disabled, so the folder changes only through btnPercorso. Its width is half the screen
        ' width, converted implicitly to Integer: a 1920-pixel screen gives 960.
        With txtPercorso
            .PosizioneRiga = lblPercorso.PosizioneRiga
            .PosizioneColonna = lblPercorso.PosizioneColonna + 1
            .Definisci_MaxLenght(200)
            .Width = My.Computer.Screen.Bounds.Width * 0.5
            .Text = ConfigurazioniSoftware.PercorsoFilesPdf
            If FunzioniFiles.Directory.TestaEsistenza(ConfigurazioniSoftware.CurrentOptions.PathFatture) Then
                .Text = ConfigurazioniSoftware.CurrentOptions.PathFatture
            End If
            PercorsoSalvataggio = .Text
            .Enabled = False
        End With
        Me.Controls.Add(txtPercorso)

        With btnPercorso
            .IndiceDescrizione = 934
            .AutoSize = True

            .PosizioneRiga = lblPercorso.PosizioneRiga
            .PosizioneColonna = txtPercorso.PosizioneColonna + 1
        End With
        Me.Controls.Add(btnPercorso)


        'btnOK
        With btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = txtPercorso.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnOK)

        ConfiguraOggetti()

        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Turns Enter into a Tab keystroke, so Enter moves focus to the next control.
    ''' </summary>
    Private Sub ParametriStampaPdf_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = Chr(13) Then
            SendKeys.Send(Chr(9))
        End If
    End Sub

    ''' <summary>
    ''' Opens the Italian help topic only when the user language is exactly "ITALIANO", and the
    ''' English topic otherwise.
    ''' </summary>
    Private Sub ParametriStampaPdf_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Parametri Stampa PDF")
            Else
                ConfigurazioniSoftware.Help_Avvia("PDF Print Parameters")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Aligns OK's right edge with the browse button's right edge: btnPercorso at Left 600 and
    ''' Width 100 with an 80-wide OK gives btnOK.Left 620. It then sizes the form 20 scaled units
    ''' past OK's right edge and 45 below its bottom.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        btnOK.Left = btnPercorso.Left + btnPercorso.Width - btnOK.Width

        Me.Width = CInt(btnOK.Left + btnOK.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = CInt(btnOK.Top + btnOK.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        ' Uses the final form width just set to place the toolbar's ToolTip element at the right
        ' edge.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()

    End Sub

#End Region

    ''' <summary>
    ''' IDs 0, 1 and 2 show the email label and combo, while 3, 4 or any other value hides both.
    ''' </summary>
    Private Sub cmbRaggruppamento_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim raggruppamentoSelezionato As FattureRaggruppamentoSelezione = DirectCast(cmbRaggruppamento.SelectedValue, FattureRaggruppamentoSelezione)

        Select Case raggruppamentoSelezionato
            Case 0, 1, 2
                lblEmail.Visible = True
                cmbEmail.Visible = True
            Case Else
                lblEmail.Visible = False
                cmbEmail.Visible = False
        End Select

    End Sub

    ''' <summary>
    ''' Opens the folder browser on the current text and lets the user create folders. On OK a
    ''' trailing backslash is added, so picking D:\Pdf stores "D:\Pdf\", while Cancel leaves the
    ''' text untouched; the dialog is disposed after either choice.
    ''' </summary>
    Private Sub btnPercorso_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dialog As New FolderBrowserDialog

        dialog.SelectedPath = txtPercorso.Text
        dialog.ShowNewFolderButton = True

        If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtPercorso.Text = dialog.SelectedPath & "\"
        End If

        dialog.Dispose()
        dialog = Nothing

    End Sub

    ''' <summary>
    ''' The results chosen here are written only on OK. Closing the form any other way leaves
    ''' the defaults (grouping 4 and the folder shown at load).
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        If cmbEmail.Visible Then
            HasEmail = cmbEmail.SelectedValue.ToString
        Else
            HasEmail = "ALL"
        End If

        RaggruppamentoSelezionato = DirectCast(cmbRaggruppamento.SelectedValue, FattureRaggruppamentoSelezione)
        ' Takes the box text as it stands, including any trailing backslash added by btnPercorso.
        PercorsoSalvataggio = txtPercorso.Text

        Me.Close()

    End Sub

End Class
