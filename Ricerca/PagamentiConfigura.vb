' Shows the rows of a payments table in a single-column grid and lets the user search by typing
' and then confirm one row. The caller fills dtPagamentiConfigura before the form loads. Load
' wraps that table in dvRicerca, which feeds both the visible grid and a combo box placed
' off-screen. Keystrokes in the search box are matched with the combo's FindString. Every
' selection change goes through cmbRicerca_SelectedIndexChanged, which moves the grid and records
' the index in oldRowSelected. OK, Enter or a left double-click copies that row into RowPagamento
' and sets bSeleziona before closing, so the caller reads both once the form has closed.
#Region "Imports"
Imports C1.Win.C1TrueDBGrid
Imports C1.C1Excel
Imports Configurazioni
Imports FunzioniComuni.FunzioniComuniAscii
Imports Reports
#End Region

Public Class PagamentiConfigura
    Inherits MyForm

#Region " Windows Form Designer generated code "

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
    Private strRicerca As String = String.Empty
    ''' <summary>
    ''' Read only when Load builds dvRicerca, so it must hold its rows and a Descrizione column
    ''' before the form is shown.
    ''' </summary>
    Public dtPagamentiConfigura As New DataTable
    ''' <summary>
    ''' The grid and the hidden combo share this view, so a grid row index, a combo index and a view
    ''' index all point to the same row.
    ''' </summary>
    Private WithEvents dvRicerca As DataView
    Private CampoRicerca As String
    ''' <summary>
    ''' Set in KeyDown and read in the KeyPress that follows. When it is False, the typed character
    ''' is kept out of the search box.
    ''' </summary>
    Private bAccettaChar As Boolean
    ''' <summary>
    ''' Becomes True on the first ordinary key or Backspace and is never reset, so every later
    ''' KeyPress runs a search.
    ''' </summary>
    Private bRicerca As Boolean

    Private WithEvents gridRicerca As New MyDataGrid
    Private ReadOnly gridRicerca_colDescrizione As New MyDataGridTextColumn
    Private ReadOnly lblRicerca As New MyLabel
    Private WithEvents txtRicerca As New MyTextBox
    ''' <summary>
    ''' Moved off-screen at Load and never shown. It only provides FindString prefix matching and
    ''' SelectedIndexChanged for the current sort column.
    ''' </summary>
    Private WithEvents cmbRicerca As New MyComboBox
    ''' <summary>
    ''' The last valid combo index. btnOK_Click uses it as the chosen row, and it is the fallback
    ''' when a search finds nothing.
    ''' </summary>
    Private oldRowSelected As Integer = 0

    Private ReadOnly lblRecord As New MyLabel
    Private ReadOnly txtRecord As New MyLabel

    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    ''' <summary>
    ''' Maps a grid DataField to its translated header. dvRicerca_ListChanged looks up the current
    ''' sort column here to label the search box.
    ''' </summary>
    Private ReadOnly collIntestazioni As New Dictionary(Of String, String)
    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton
    Public bSeleziona As Boolean = False
    ''' <summary>
    ''' Set only by btnOK_Click, to a row of dtPagamentiConfigura, so it stays usable after the view
    ''' is disposed on close.
    ''' </summary>
    Public RowPagamento As DataRow

#End Region

#Region "Form Generale"
    Private Sub PagamentiConfigura_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click

        ' The form stays hidden while controls are created and sized, and becomes visible only at
        ' the end of Load.
        Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(CType(Me, Form), "")
            Text = .DescrizioniInLingua(949) & " (" &
                .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146 'Guida in linea 
                .Tag = "HELP"
            End With
            Controls.Add(tlbStandard)
        End With

        ' The view is built over whatever dtPagamentiConfigura holds at this moment.
        dvRicerca = New DataView(dtPagamentiConfigura, String.Empty, String.Empty, DataViewRowState.CurrentRows)

        With txtRicerca
            .Top = CInt(40 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Width = CInt(300 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            Controls.Add(txtRicerca)
        End With

        With lblRicerca
            .Text = String.Empty
            .Top = CInt(txtRicerca.Top + (txtRicerca.Height - .Height) / 2)
            Controls.Add(lblRicerca)
        End With

        With cmbRicerca
            ' Placed outside the client area so the combo never appears, yet it still works as a
            ' bound list.
            .Top = -1000
            .Left = -1000
            .DataSource = dvRicerca
            Controls.Add(cmbRicerca)
        End With

        DefinizioneGrid()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        With btnAnnulla
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            ' The buttons sit below the grid and line up with its right edge, and OK goes to the
            ' left of Annulla. All offsets are multiplied by the screen factors.
            .Top = CInt(gridRicerca.Top + gridRicerca.Height + 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Left = CInt(gridRicerca.Left + gridRicerca.Width - .Width)
            Controls.Add(btnAnnulla)
        End With

        With btnOK
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.OK)
            .Top = btnAnnulla.Top
            .Left = CInt(btnAnnulla.Left - .Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            Controls.Add(btnOK)
        End With

        With lblRecord
            .Top = CInt(btnAnnulla.Top + (btnAnnulla.Height - .Height) / 2)
            .Left = gridRicerca.Left
            .AutoSize = True
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(950)
            Controls.Add(lblRecord)
        End With

        With txtRecord
            .Top = lblRecord.Top
            .Left = CInt(lblRecord.Left + lblRecord.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            .AutoSize = True
            ' The record count is taken once here, from the view's rows at load time.
            .Text = CStr(dvRicerca.Count)
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
            Controls.Add(txtRecord)
        End With

        ' The form size is derived from the grid width and the bottom edge of the buttons, so any
        ' change to the grid size resizes the form.
        Width = CInt(gridRicerca.Width + 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Height = CInt(btnAnnulla.Top + btnAnnulla.Height + 35 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        tlbStandard.ToolTip.Left = Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        CenterToScreen()

        ' Binding happens before Sort is set, so that dvRicerca_ListChanged gets past its guard on
        ' the grid's DataSource.
        gridRicerca.SetDataBinding(dvRicerca, String.Empty, True)
        dvRicerca.Sort = "Descrizione"
        ' This explicit call makes sure the search label, the combo DisplayMember and the first
        ' selection are set before the form becomes visible.
        dvRicerca_ListChanged(Nothing, Nothing)

        Visible = True
    End Sub
    Private Sub PagamentiConfigura_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Both language branches call Help_Avvia with the same argument.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("")
            Else
                ConfigurazioniSoftware.Help_Avvia("")
            End If
        End If
    End Sub

    Private Sub PagamentiConfigura_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Both controls are unbound before the view is disposed, so neither one touches a disposed
        ' view during teardown.
        gridRicerca.DataSource = Nothing
        cmbRicerca.DataSource = Nothing
        dvRicerca.Dispose()

        Me.Dispose()
    End Sub
    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
    ''' <summary>
    ''' Registers the only column in both the grid and collIntestazioni. Any column that can become
    ''' the sort key must also be added to that dictionary.
    ''' </summary>
    Private Sub DefinizioneGrid()
        With gridRicerca_colDescrizione
            .IndiceDescrizione = 943
            .DataField = "Descrizione"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = CInt(600 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            'add in colletion
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca
            .Top = CInt(txtRicerca.Top + txtRicerca.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Left = CInt(10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            .Height = CInt(600 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

            .AllowAddNew = False
            .EditActive = False
            .AllowSort = True
            .MarqueeStyle = MarqueeEnum.HighlightRow
            .FlatStyle = FlatModeEnum.Flat

            .Columns.Add(gridRicerca_colDescrizione)

            ' The column is locked so cells cannot be edited; the grid is only for selecting.
            .Splits(0).DisplayColumns(gridRicerca_colDescrizione).Locked = True

            Controls.Add(gridRicerca)
        End With
    End Sub
    ''' <summary>
    ''' Focus is always sent back to the search box, so key presses reach the search handlers even
    ''' after a click on the grid.
    ''' </summary>
    Private Sub gridRicerca_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridRicerca.GotFocus, txtRicerca.GotFocus
        txtRicerca.Focus()
    End Sub
    Private Sub gridRicerca_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridRicerca.Click
        ' Changing the combo index raises SelectedIndexChanged, which updates oldRowSelected to
        ' the clicked row.
        If gridRicerca.Row <> cmbRicerca.SelectedIndex Then
            cmbRicerca.SelectedIndex = gridRicerca.Row
        End If
    End Sub
    ''' <summary>
    ''' Runs on every change to the view, including a new sort from a grid header click, and points
    ''' the search at the current sort column.
    ''' </summary>
    Private Sub dvRicerca_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles dvRicerca.ListChanged
        If gridRicerca.DataSource Is Nothing Then Exit Sub
        'Aggiungo la ricerca da tastiera sul nuovo campo
        Dim strCampoDv As String

        ' A sort of "[Descrizione] DESC" loses its 5-character " DESC" here and its brackets
        ' below, which leaves "Descrizione". Sort must be non-empty and must name a key of
        ' collIntestazioni.
        If FunzioniStringhe.Stringa_Destra(dvRicerca.Sort, 5).ToUpper = " DESC" Then
            strCampoDv = dvRicerca.Sort.ToString.Substring(0, dvRicerca.Sort.ToString.Length - 5)
        Else
            strCampoDv = dvRicerca.Sort.ToString
        End If

        If strCampoDv.Substring(0, 1) = "[" Then
            strCampoDv = strCampoDv.Substring(1, strCampoDv.Length - 2)
        End If

        CampoRicerca = strCampoDv

        lblRicerca.Text = collIntestazioni.Item(CampoRicerca)
        With txtRicerca
            ' Hiding the box, clearing it and showing it again resets the search text whenever the
            ' sort changes.
            .Visible = False
            .Text = String.Empty
            .Visible = True
        End With

        ' Centres the label and the box together over the grid. For example, with grid Left 10,
        ' Width 600, label 80, box 300 and factor 1, Left is (610-80-300-10)/2 = 110 and the box
        ' starts at 200.
        lblRicerca.Left = CInt((gridRicerca.Width + gridRicerca.Left - lblRicerca.Width - txtRicerca.Width - 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo) / 2)
        txtRicerca.Left = CInt(lblRicerca.Left + lblRicerca.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        With cmbRicerca
            ' FindString matches against the DisplayMember, so the search follows the sort column.
            .DisplayMember = strCampoDv
            If .Items.Count > 0 Then .SelectedIndex = 0
        End With
        gridRicerca.AllowColSelect = False

    End Sub
    Private Sub txtRicerca_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRicerca.KeyDown
        Select Case e.KeyCode
            ' Escape, Enter, Up and Down clear bAccettaChar so that their character never enters
            ' the search box.
            Case System.Windows.Forms.Keys.Escape
                'Reimposta a false
                bAccettaChar = False
            Case System.Windows.Forms.Keys.Enter
                bAccettaChar = False
                btnOK_Click(btnOK, e)
            Case System.Windows.Forms.Keys.Up
                'Reimposta a false
                bAccettaChar = False
                'Sposta
                If cmbRicerca.SelectedIndex > 0 Then
                    cmbRicerca.SelectedIndex -= 1
                    ' The handler is called directly so that the grid row and oldRowSelected
                    ' follow the arrow key at once.
                    cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
                End If
            Case System.Windows.Forms.Keys.Down
                'Reimposta a false
                bAccettaChar = False
                'Sposta
                If cmbRicerca.SelectedIndex < cmbRicerca.Items.Count - 1 Then
                    cmbRicerca.SelectedIndex += 1
                    cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
                End If
            Case Else
                bAccettaChar = True
                Select Case e.KeyCode
                    ' Backspace is handled by hand: the last character is dropped and bAccettaChar
                    ' is cleared, so KeyPress does not apply the backspace a second time.
                    Case System.Windows.Forms.Keys.Back
                        bRicerca = True
                        bAccettaChar = False
                        If txtRicerca.Text.Length > 0 Then
                            txtRicerca.Text = txtRicerca.Text.Substring(0, txtRicerca.Text.Length - 1)
                            strRicerca = txtRicerca.Text
                        End If
                    Case Else
                        bRicerca = True
                        bAccettaChar = True
                        ' A provisional string built from the key code. KeyPress rebuilds it from
                        ' the actual character whenever the character is accepted.
                        strRicerca = txtRicerca.Text & ChrW(e.KeyCode)
                End Select
        End Select

        'Sposto il cursore alla fine
        txtRicerca.Focus()
        ' The caret goes to the end because Text was changed in code.
        txtRicerca.SelectionStart = txtRicerca.Text.Length
    End Sub
    Private Sub txtRicerca_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRicerca.KeyPress
        'accetta solo elementi editabili
        If (Not bAccettaChar) Then e.Handled = True

        If bRicerca Then
            ' The character has not been inserted yet, so it is added here by hand. For example,
            ' with "CO" in the box and "N" typed, the search runs on "CON".
            If bAccettaChar Then strRicerca = txtRicerca.Text & e.KeyChar
            ' FindString does a case-insensitive prefix match and returns the first match in the
            ' view's sort order, or -1 if none matches.
            Dim n As Integer = cmbRicerca.FindString(strRicerca)
            If n = -1 Then
                ' When nothing matches, the previous selection is restored, as long as it is still
                ' inside the list.
                If oldRowSelected <> -1 AndAlso oldRowSelected < cmbRicerca.Items.Count Then
                    cmbRicerca.SelectedIndex = oldRowSelected
                End If
            Else
                cmbRicerca.SelectedIndex = n
            End If
        End If
    End Sub
    Private Sub cmbRicerca_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbRicerca.KeyDown
        ' The combo has already reacted to the key itself, so its selection is put back before the
        ' key is handled as if it had been typed in the search box.
        cmbRicerca.SelectedIndex = oldRowSelected
        txtRicerca_KeyDown(txtRicerca, e)
    End Sub
    Private Sub cmbRicerca_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbRicerca.KeyPress
        txtRicerca_KeyPress(txtRicerca, e)
    End Sub
    Private Sub cmbRicerca_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRicerca.SelectedIndexChanged
        Dim iRow As Integer = cmbRicerca.SelectedIndex

        ' -1 means no selection, as on an empty list or while the combo is unbound. In that case
        ' the grid and oldRowSelected keep their current values.
        If iRow = -1 Then
            Exit Sub
        End If
        gridRicerca.Row = iRow
        oldRowSelected = iRow
    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Dim strKey As String = e.Button.Tag.ToString

        Select Case strKey
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("")
                Else
                    ConfigurazioniSoftware.Help_Avvia("")
                End If
        End Select
    End Sub
    Private Sub gridRicerca_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridRicerca.MouseDoubleClick
        If e.Button = MouseButtons.Left Then
            btnOK_Click(sender, e)
        End If
    End Sub
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Uses the index last recorded by SelectedIndexChanged. This is a view index, so it
        ' follows the current sort order and not the table order.
        RowPagamento = dvRicerca(oldRowSelected).Row
        bSeleziona = True
        Me.Close()
    End Sub
#End Region

End Class
