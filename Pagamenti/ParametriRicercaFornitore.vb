' Lets the user pick a supplier, builds a table of that supplier's invoices and passes it to
' Ricerca.FattureFornitore; the chosen row comes back through bSeleziona and rigaFattura.
' Form_Load wires the handlers and gives GestioneFornitori its configuration before using it to
' fill the supplier combo. It then calls ConfiguraOggetti for layout. btnOK_Click copies each
' FatturaFornitoreClass object field by field into a table with fixed columns, rather than
' receiving a ready-made table. ConfigurazioniSoftware must be assigned before the form loads.
Option Explicit On

Imports Configurazioni
Imports Configurazioni.Constants.Key

Public Class ParametriRicercaFornitore
    Inherits Configurazioni.MyForm
    ''' <summary>
    ''' Backing field with no null check; Form_Load dereferences it immediately.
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

    Private ReadOnly lblFornitore As New Configurazioni.MyLabel
    Private ReadOnly cmbFornitore As New Configurazioni.MyComboBox
    Private ReadOnly btnOK As New Configurazioni.MyButton
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton
    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private tlbBtnHelp As New Configurazioni.MyToolBarButton
    ''' <summary>
    ''' Supplies the supplier list for the combo; it needs its own ConfigurazioniSoftware before
    ''' Load is called.
    ''' </summary>
    Private ReadOnly GestioneFornitori As New Configurazioni.Fornitori
    Public bSeleziona As Boolean = False
    Public rigaFattura As DataRow
    ''' <summary>
    ''' The form stays hidden while controls are built and is shown once layout is finished.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler tlbStandard.ButtonClick, AddressOf Me.tlbStandard_ButtonClick
        AddHandler btnOK.Click, AddressOf Me.btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        Me.Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Me.Text = .DescrizioniInLingua(1067) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        ' Must come before GestioneFornitori.Load fills the combo further down.
        GestioneFornitori.ConfigurazioniSoftware = Me.ConfigurazioniSoftware

        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard
        End With
        With tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = 146
            .Tag = "HELP"
        End With
        Me.Controls.Add(tlbStandard)

        With lblFornitore
            .IndiceDescrizione = 1066
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblFornitore)

        With cmbFornitore
            .PosizioneRiga = lblFornitore.PosizioneRiga
            .PosizioneColonna = 2
            .DropDownStyle = ComboBoxStyle.DropDownList
            ' The combo shows RagioneSociale and returns Codice as its value, which btnOK_Click
            ' reads as an Integer.
            .ValueMember = "Codice"
            .DisplayMember = "RagioneSociale"
            .DataSource = GestioneFornitori.Load("RagioneSociale", False, False)
            Me.Controls.Add(cmbFornitore)
        End With

        With btnOK
            .IndiceDescrizione = 47
            ' Both buttons go on the row below the supplier combo.
            .PosizioneRiga = cmbFornitore.PosizioneRiga + 1
            Me.Controls.Add(btnOK)
        End With
        With btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = btnOK.PosizioneRiga
            Me.Controls.Add(btnAnnulla)
        End With

        ' Configura gli oggetti
        ConfiguraOggetti()

        Me.Visible = True

    End Sub

    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter is converted to Tab, so it moves focus instead of acting on the focused control.
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            SendKeys.Send(vbTab)
        End If

    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            ' Anything other than exactly "ITALIANO" opens the English help topic.
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Ricerca Fattura Fornitore")
            Else
                ConfigurazioniSoftware.Help_Avvia("Supplier Invoice Search")
            End If
        End If
    End Sub
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Buttons are right-aligned to the combo's right edge. With the combo at Left 120, Width 200,
    ''' both buttons 80 wide and a factor of 1, Annulla.Left is 240, OK.Left is 130 and the form
    ''' width is 340.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        tlbBtnHelp.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"

        btnAnnulla.Left = cmbFornitore.Left + cmbFornitore.Width - btnAnnulla.Width
        btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' Annulla's Top is not set here, so the height depends on where the button was already
        ' placed, plus a 45-unit scaled margin.
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        ' Keeps the toolbar tooltip against the right edge of the newly sized form.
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
                    ConfigurazioniSoftware.Help_Avvia("Ricerca Fattura Fornitore")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Supplier Invoice Search")
                End If
        End Select
    End Sub
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim gFatture As New Configurazioni.FattureFornitori
        With gFatture
            .ConfigurazioniSoftware = Me.ConfigurazioniSoftware

            ' The column names and types here make up the table layout handed to the search form.
            Dim dtFatture As New DataTable
            With dtFatture.Columns
                .Add("ID", GetType(Integer))
                .Add("Data", GetType(Date))
                .Add("Numero", GetType(String))
                .Add("FornitoreID", GetType(Integer))
                .Add("Descrizione", GetType(String))
                .Add("Importo", GetType(Double))
            End With
            ' DirectCast requires the selected Codice to be a boxed Integer. Each invoice returned
            ' for that supplier becomes exactly one row.
            For Each r As Configurazioni.FatturaFornitoreClass In gFatture.GetFattureForFornitore(DirectCast(cmbFornitore.SelectedValue, Integer), Date.MinValue)
                ' Rows.Add with no values appends an empty row and returns it, so its cells are
                ' filled in place afterwards.
                Dim gRiga As DataRow = dtFatture.Rows.Add
                gRiga.Item("ID") = r.ID
                gRiga.Item("Data") = r.DataFattura
                gRiga.Item("FornitoreID") = r.IDFornitore
                gRiga.Item("Numero") = r.NumeroFattura
                gRiga.Item("Descrizione") = r.Descrizione
                gRiga.Item("Importo") = r.TotaleFattura
            Next
            ' With no invoices, the warning names the supplier and the dialog stays open so
            ' another supplier can be chosen.
            If dtFatture.Rows.Count = 0 Then
                MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(249) & "'" & cmbFornitore.Text & "'", ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                Dim gRicerca As New Ricerca.FattureFornitore
                ' The modal search runs with this form hidden, and this form closes afterwards
                ' regardless of the outcome.
                Me.Visible = False
                With gRicerca
                    .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                    .dtFatture = dtFatture
                    .ShowDialog()
                    If .bSeleziona = True Then
                        Me.rigaFattura = .RowFattura
                    End If
                    ' Copied even when False, so callers see False after a cancelled search.
                    bSeleziona = .bSeleziona
                    .Dispose()
                End With
                Me.Close()
            End If
        End With
    End Sub
End Class
