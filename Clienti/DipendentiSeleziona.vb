' Lets the user edit the list of employees linked to a customer, held as a comma-separated string
' of employee codes. The caller sets ClienteRagioneSociale, DipendentiStandard and
' ConfigurazioniSoftware before showing the form. DefinizioneGrid defines a one-column grid whose
' cells offer, as a combo box, the employees active today. AggiornaGrid then parses
' DipendentiStandard into a DataTable bound to that grid. On OK, btnOK_Click writes the grid rows
' back into DipendentiStandard. Help opens from the toolbar button or the help key, with the same
' language choice in both places.
Imports FunzioniComuni
Imports Configurazioni
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.Drawing

Public Class DipendentiSeleziona

    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    Private ReadOnly lblCliente As New MyLabel
    ''' <summary>
    ''' A bordered label rather than a text box, so the customer name is shown but cannot be edited.
    ''' </summary>
    Private ReadOnly txtCliente As New MyLabel

    Private ReadOnly lblDipendenti As New MyLabel
    ''' <summary>
    ''' Not ReadOnly because AggiornaGrid replaces it with a new table.
    ''' </summary>
    Private dtDipendenti As New DataTable
    Private ReadOnly gridDipendenti As New MyDataGrid
    Private ReadOnly gridDipendenti_colDipendente As New MyDataGridTextColumn
    Private ReadOnly gridDipendenti_colDeleteRow As New MyDataGridDeleteRowColumn

    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton

    ''' <summary>
    ''' Copied into txtCliente once during Load, so it must be set before the form is shown.
    ''' </summary>
    Public Property ClienteRagioneSociale As String = String.Empty
    ''' <summary>
    ''' Input is read as comma-separated employee codes with blank pieces ignored; on OK it is
    ''' rebuilt as each code followed by ", ", e.g. "12, 7, ", which parses back to the same two
    ''' codes.
    ''' </summary>
    Public Property DipendentiStandard As String = String.Empty

    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton


    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ----------------------------------------------------------
        ' Operazioni da effettuare al caricamento della Maschera
        ' ----------------------------------------------------------
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me)
            Me.Text = .DescrizioniInLingua(937) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard
            ' Tasto HELP
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                ' tlbStandard_ButtonClick selects its action by this Tag value.
                .Tag = "HELP"
            End With
            Me.Controls.Add(tlbStandard)
        End With

        'lblCliente
        With lblCliente
            .IndiceDescrizione = 938
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.Controls.Add(lblCliente)
        End With

        'txtCliente
        With txtCliente
            .AutoSize = False
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
            .Width = 350 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .PosizioneRiga = lblCliente.PosizioneRiga
            .PosizioneColonna = 2
            .Text = ClienteRagioneSociale
            Me.Controls.Add(txtCliente)
        End With

        'lblDipendenti
        With lblDipendenti
            .AutoSize = False
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
            ' The font size is scaled by the height factor so the title grows with the screen
            ' scaling.
            .Font = New Font("Trebuchet MS", 14 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
            .ForeColor = Color.Blue
            .IndiceDescrizione = 939
            ' Rows chain downward: lblCliente is row 1, this label row 2, the grid row 3 (set in
            ' DefinizioneGrid), and the buttons row 4.
            .PosizioneRiga = txtCliente.PosizioneRiga + 1
            Me.Controls.Add(lblDipendenti)
        End With

        ' DefinizioneGrid must run before AggiornaGrid binds data, and before the buttons, whose
        ' row is taken from the grid's row.
        DefinizioneGrid()
        AggiornaGrid()

        With btnOK
            .PosizioneRiga = gridDipendenti.PosizioneRiga + 1
            .IndiceDescrizione = 47
            Me.Controls.Add(btnOK)
        End With
        With btnAnnulla
            .PosizioneRiga = btnOK.PosizioneRiga
            .IndiceDescrizione = 6
            Me.Controls.Add(btnAnnulla)
        End With

        ConfiguraOggetti()

        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Unlike CorpoFattura_Advanced, Enter is turned into Tab for every control, the grid included.
    ''' </summary>
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(13) Then
            SendKeys.Send(Chr(9))
        End If
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            ' Italian users open the default help, while other languages open the help with the
            ' topic "Appointment Management".
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                Call ConfigurazioniSoftware.Help_Avvia
            Else
                Call ConfigurazioniSoftware.Help_Avvia("Appointment Management")
            End If
        End If
    End Sub

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Dispose()
    End Sub

    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me)

        lblDipendenti.Left = gridDipendenti.Left
        lblDipendenti.Width = txtCliente.Left + txtCliente.Width

        ' Annulla is right-aligned with the customer name box, and OK sits 30 scaled units to its
        ' left.
        btnAnnulla.Left = txtCliente.Left + txtCliente.Width - btnAnnulla.Width
        btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' The form gets a 20-unit right margin and 45 units below the buttons, both scaled by the
        ' screen factors.
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo


        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub DefinizioneGrid()
        With gridDipendenti_colDipendente
            .IndiceDescrizione = 909
            .DataField = "Dipendente"
            .Width = 300 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        With gridDipendenti_colDeleteRow
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With

        With gridDipendenti
            .PosizioneRiga = lblDipendenti.PosizioneRiga + 1
            .PosizioneColonna = 1
            .MaxRow = 5
            .AllowDelete = True
            .AllowAddNew = True
            .Columns.Add(gridDipendenti_colDipendente)
            .Columns.Add(gridDipendenti_colDeleteRow)
            ' Il tastino X è sempre visibile
            .Splits(0).DisplayColumns(gridDipendenti_colDeleteRow).ButtonAlways = True
            ' The delete column shows the "ELIMINA" image from the shared image list on every row.
            .Splits(0).DisplayColumns(gridDipendenti_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
            Me.Controls.Add(gridDipendenti)
        End With


        ' Only employees active on today's date become choices; each choice stores the code as
        ' text and shows the full name.
        Dim Dipendenti As New Dipendenti
        Dipendenti.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        For Each t In Dipendenti.Load
            If t.IsAttivo(Now.Date) Then
                Dim v As New C1.Win.C1TrueDBGrid.ValueItem
                v.Value = t.Codice.ToString
                v.DisplayValue = t.NomeCompleto
                gridDipendenti_colDipendente.ValueItems.Values.Add(v)
            End If
        Next

        gridDipendenti_colDipendente.ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.ComboBox
        ' With Translate on, the cell holds the employee code but displays the matching full name.
        gridDipendenti_colDipendente.ValueItems.Translate = True
    End Sub

    ''' <summary>
    ''' The grid is hidden while its source table is rebuilt and bound again.
    ''' </summary>
    Private Sub AggiornaGrid()
        gridDipendenti.Visible = False

        dtDipendenti.Rows.Clear()
        dtDipendenti.Columns.Clear()

        dtDipendenti = New DataTable
        ' A single Integer column whose name matches the grid column's DataField, so codes bind to
        ' the value items.
        dtDipendenti.Columns.Add("Dipendente", GetType(Integer))

        ' "12, 7, " splits into "12", " 7" and " ", and the blank piece is skipped, leaving two
        ' rows; an empty string gives one empty piece and so no rows. A non-numeric piece makes
        ' CInt throw.
        Dim ForLogica As String() = DipendentiStandard.Split(",")
        For Each t As String In ForLogica
            If t.Trim.Length > 0 Then
                With dtDipendenti.Rows.Add()
                    .Item("Dipendente") = CInt(t)
                End With
            End If
        Next

        gridDipendenti.SetDataBinding(dtDipendenti, String.Empty, True)

        gridDipendenti.Visible = True
    End Sub


    Private Sub tlbStandard_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Dim sTag As String = e.Button.Tag.ToString
        Select Case sTag
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    Call ConfigurazioniSoftware.Help_Avvia
                Else
                    Call ConfigurazioniSoftware.Help_Avvia("Appointment Management")
                End If
        End Select
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Cursor = Cursors.WaitCursor

        Dim nVisiteDipendenti As New List(Of VisitaDipendenteClass)

        ' UpdateData commits any cell still being edited, and AcceptChanges then removes rows
        ' deleted in the grid, so the loop below sees only live rows.
        gridDipendenti.UpdateData()
        dtDipendenti.AcceptChanges()

        ' The string is rebuilt from scratch, so codes removed in the grid drop out of the result.
        DipendentiStandard = String.Empty

        For Each R As DataRow In dtDipendenti.Rows
            ' New rows where no employee was chosen hold DBNull and are left out.
            If R.Item("Dipendente") IsNot DBNull.Value Then
                ' Rows holding 12 and 7 produce "12, 7, ", with a trailing separator that
                ' AggiornaGrid ignores on the next load.
                DipendentiStandard += R("Dipendente").ToString & ", "
            End If
        Next

        Me.Cursor = Cursors.Default

        ' DipendentiStandard is updated only on this path; Annulla closes the form and leaves the
        ' caller's value unchanged.
        Me.Close()
    End Sub

End Class
