' Asks for a month and a year, loads the invoices for that period and passes them to a second
' search form, whose chosen row is handed back to the caller. Form_Load builds the controls and
' then calls ConfiguraOggetti, which sizes and places them relative to one another. btnOK_Click
' does the load. It warns and keeps the dialog open when nothing is found. Otherwise it hides this
' form, shows Ricerca.Fatture modally, copies its selection into bSeleziona and rigaFattura, and
' closes. ConfigurazioniSoftware must be assigned before the form loads, because Form_Load uses it
' at once.
Option Explicit On

Imports Configurazioni.Constants.Key

Public Class ParametriRicerca
    Inherits Configurazioni.MyForm
    ''' <summary>
    ''' Backing field with no null check; Form_Load and every handler dereference it.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Set(ByVal Value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
        Get
            ConfigurazioniSoftware = _ConfigurazioniSoftware
        End Get
    End Property
    Private ReadOnly lblAnno As New Configurazioni.MyLabel
    Private ReadOnly lblMese As New Configurazioni.MyLabel
    Private ReadOnly cmbMese As New Configurazioni.MyComboBox
    Private ReadOnly txtAnno As New Configurazioni.MyNumericBox
    Private ReadOnly btnOK As New Configurazioni.MyButton
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton
    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton
    ''' <summary>
    ''' Replaced by whatever table btnOK_Click loads, so after a search it holds that month's
    ''' invoices.
    ''' </summary>
    Public dtFatture As New DataTable
    ''' <summary>
    ''' Stays False on cancel, on an empty result, or when the search form reports no selection.
    ''' </summary>
    Public bSeleziona As Boolean = False
    ''' <summary>
    ''' Set only when the search form reports a selection; otherwise it keeps its previous value,
    ''' initially Nothing.
    ''' </summary>
    Public rigaFattura As DataRow
    ''' <summary>
    ''' The form is hidden while controls are added and positioned, and shown again at the end.
    ''' Handlers are attached with AddHandler because the control fields are not declared
    ''' WithEvents.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler tlbStandard.ButtonClick, AddressOf Me.tlbStandard_ButtonClick
        AddHandler btnOK.Click, AddressOf Me.btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        Me.Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            ' The title is a localized description followed by the localized version label and the
            ' application version in parentheses.
            Me.Text = .DescrizioniInLingua(132) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        With tlbStandard
            .Buttons.Add(Me.tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard
        End With
        With tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = 146
            .Tag = "HELP"
        End With
        Me.Controls.Add(tlbStandard)
        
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
            ' The combo joins Controls before its data binding is set, and SelectedValue is
            ' assigned only after DataSource.
            Me.Controls.Add(cmbMese)
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .DataSource = ConfigurazioniSoftware.GlobalMesi
            ' Selects the GlobalMesi row whose ID equals the current month number, for example 3
            ' in March.
            .SelectedValue = Date.Now.Date.Month
        End With

        With lblAnno
            .IndiceDescrizione = 66
            .PosizioneRiga = lblMese.PosizioneRiga
        End With
        Me.Controls.Add(lblAnno)
        With txtAnno
            .PosizioneRiga = lblAnno.PosizioneRiga
            .Definisci_Limiti(9999, 2000, 0)
            ' The year defaults to the current year.
            .Text = Now.Date.Year.ToString
        End With
        Me.Controls.Add(txtAnno)

        btnOK.IndiceDescrizione = 47
        Me.Controls.Add(Me.btnOK)

        btnAnnulla.IndiceDescrizione = 6
        Me.Controls.Add(Me.btnAnnulla)

        ' Configura gli oggetti
        ConfiguraOggetti()

        Me.Visible = True

    End Sub

    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter is turned into a Tab keystroke, so pressing Enter moves focus to the next control.
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            SendKeys.Send(vbTab)
        End If

    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            ' Any language other than exactly "ITALIANO" opens the English help topic.
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Ricerca Fattura")
            Else
                ConfigurazioniSoftware.Help_Avvia("Invoice Search")
            End If
        End If
    End Sub
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Must run after all controls are added. The standard configuration is applied first and the
    ''' positions below are computed from the sizes it leaves.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        tlbBtnHelp.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"

        ' Each gap is scaled by the screen factor. With cmbMese at Left 100, Width 150 and a
        ' factor of 1, lblAnno.Left becomes 270.
        lblAnno.Left = cmbMese.Left + cmbMese.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        txtAnno.Left = lblAnno.Left + lblAnno.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' The buttons sit 20 scaled units below the year box and are right-aligned to its right
        ' edge. OK is placed 30 scaled units to the left of Annulla.
        btnAnnulla.Top = txtAnno.Top + txtAnno.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        btnAnnulla.Left = txtAnno.Left + txtAnno.Width - btnAnnulla.Width
        btnOK.Top = btnAnnulla.Top
        btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' The form size is derived from Annulla's right and bottom edges plus fixed scaled
        ' margins.
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' Pins the toolbar tooltip to the form's right edge, using the width just computed.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()
    End Sub
    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)

        Dim sTooButtonTag As String = e.Button.Tag.ToString

        Select Case sTooButtonTag
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Ricerca Fattura")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Invoice Search")
                End If
        End Select
    End Sub
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim gFatture As New Configurazioni.Fatture
        With gFatture
            .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
            ' DirectCast requires the combo value to be a boxed Integer. Integer.Parse throws if
            ' the year text is empty or not numeric.
            dtFatture = .LoadTable(DirectCast(cmbMese.SelectedValue, Integer), Integer.Parse(txtAnno.Text))
            ' A Nothing result and a zero-row result are both treated as no invoices. The message
            ' names the month and year, and this form stays open for another try.
            If dtFatture Is Nothing OrElse dtFatture.Rows.Count = 0 Then
                MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(137) & "'" & cmbMese.Text & " - " & txtAnno.Text & "'", ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                Dim gRicerca As New Ricerca.Fatture
                ' This form is hidden while the modal search runs and is closed afterwards,
                ' whatever the user chose there.
                Me.Visible = False
                With gRicerca
                    .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                    .dtFatture = dtFatture
                    .ShowDialog()
                    If .bSeleziona = True Then
                        Me.rigaFattura = .RowFattura
                    End If
                    ' Copied even when False, so a cancelled search leaves bSeleziona False.
                    bSeleziona = .bSeleziona
                    .Dispose()
                End With
                Me.Close()
            End If
        End With
    End Sub
End Class
