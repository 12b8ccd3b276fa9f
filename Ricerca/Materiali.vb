' A search dialog that lists material rows from a caller-supplied DataTable, with Descrizione and
' ImportoUnitario columns, and hands back the row the user picks. Before the form loads, the
' caller sets ConfigurazioniSoftware and dtMateriali; Load then builds the toolbar, the search
' box, an off-screen combo and the grid, all around one shared DataView sorted by Descrizione.
' Typing in the box drives a prefix search through the hidden combo's FindString. The combo's
' SelectedIndexChanged moves the grid row and records oldRowSelected. OK, Enter or a double click
' copy the row at oldRowSelected into RowMateriale and set bSeleziona; Cancel closes with
' bSeleziona left False.
Imports System.ComponentModel
Imports Configurazioni
Imports FunzioniComuni

Public Class Materiali

    Private ReadOnly FunzioniStringhe As New FormattaStringhe

    ''' <summary>
    ''' The text to look for in the combo; KeyDown builds it and KeyPress rebuilds it from the real
    ''' typed character.
    ''' </summary>
    Private strRicerca As String = String.Empty

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' Must be filled before Load, because the view is created over it there, and it must contain
    ''' Descrizione and ImportoUnitario for the sort and the grid columns.
    ''' </summary>
    Public Property dtMateriali As New DataTable

    ''' <summary>
    ''' Bound to both the grid and the combo, so a combo index and a grid row point to the same
    ''' record in the same sort order.
    ''' </summary>
    Private WithEvents dvRicerca As DataView

    ''' <summary>
    ''' The column the view is sorted on, without any " DESC" suffix or brackets; it chooses the
    ''' heading shown and whether typing searches at all.
    ''' </summary>
    Private CampoRicerca As String

    ''' <summary>
    ''' Set in KeyDown, which fires before KeyPress: bAccettaChar decides whether the character
    ''' reaches the text box, and bRicerca decides whether KeyPress runs a search.
    ''' </summary>
    Private bAccettaChar As Boolean
    Private bRicerca As Boolean

    Private WithEvents gridRicerca As New MyDataGrid
    Private gridRicerca_colDescrizione As New MyDataGridTextColumn
    Private gridRicerca_colImportoUnitario As New MyDataGridNumericColumn


    Private lblRicerca As New MyLabel
    Private WithEvents txtRicerca As New MyTextBox
    ''' <summary>
    ''' Placed off screen in Load; it is used only for FindString and as the holder of the current
    ''' index.
    ''' </summary>
    Private WithEvents cmbRicerca As New MyComboBox
    ''' <summary>
    ''' The last valid combo index; OK reads it, and a search with no match returns to it.
    ''' </summary>
    Private oldRowSelected As Integer = 0

    Private ReadOnly lblRecord As New MyLabel
    Private ReadOnly txtRecord As New MyLabel

    Private ReadOnly tlbStandard As New MyToolBar
    Private tlbBtnHelp As New MyToolBarButton


    ''' <summary>
    ''' Maps each column DataField to its localized heading; the ListChanged lookup needs the sort
    ''' column to be one of the two keys added in DefinizioneGrid.
    ''' </summary>
    Private ReadOnly collIntestazioni As New Dictionary(Of String, String)
    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    ''' <summary>
    ''' Read by the caller after the form closes; bSeleziona is True only after OK, and RowMateriale
    ''' is then the chosen row.
    ''' </summary>
    Public bSeleziona As Boolean = False
    Public RowMateriale As DataRow

    Private Sub Materiali_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AddHandler Me.tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler Me.btnAnnulla.Click, AddressOf btnAnnulla_Click
        AddHandler Me.btnOK.Click, AddressOf btnOK_Click

        ' The form stays hidden while controls are built and placed, and is shown again at the end
        ' of Load.
        Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Me.Text = .DescrizioniInLingua(766) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) &
                      " " & .Constants.Application.Versione & ")"
        End With

        Me.tlbStandard.Buttons.Add(tlbBtnHelp)

        Me.tlbStandard.ImageList = ConfigurazioniSoftware.imlStandard

        With Me.tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = 146
            .Tag = "HELP"
        End With
        Me.Controls.Add(Me.tlbStandard)

        ' No filter and no sort yet; the sort is set only after the grid is bound.
        Me.dvRicerca = New DataView(Me.dtMateriali, String.Empty, String.Empty, DataViewRowState.CurrentRows)

        With Me.txtRicerca
            .Top = 40 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 300 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With

        Me.Controls.Add(Me.txtRicerca)

        With Me.lblRicerca
            .Text = String.Empty
            ' Centres the label vertically against the text box.
            .Top = Me.txtRicerca.Top + (Me.txtRicerca.Height - .Height) / 2
        End With
        Me.Controls.Add(Me.lblRicerca)

        With Me.cmbRicerca
            .Top = -1000
            .Left = -1000
            .DataSource = Me.dvRicerca
        End With

        Me.Controls.Add(Me.cmbRicerca)
        ' Must run after txtRicerca is placed, because the grid's Top comes from it, and before
        ' the buttons, whose positions come from the grid.
        DefinizioneGrid()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        Me.tlbBtnHelp.ToolTipText &=
            " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"

        With Me.btnAnnulla
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            ' With a height factor of 1 the Cancel button sits 5 pixels below the grid's bottom
            ' edge, which is 600 pixels below the grid's top.
            .Top = Me.gridRicerca.Top + (Me.gridRicerca.Height) + (5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Left = Me.gridRicerca.Left + Me.gridRicerca.Width - .Width
        End With

        Me.Controls.Add(Me.btnAnnulla)

        With Me.btnOK
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.OK)
            .Top = Me.btnAnnulla.Top
            .Left = Me.btnAnnulla.Left - .Width - (30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With
        Me.Controls.Add(Me.btnOK)

        With Me.lblRecord
            .Top = Me.btnAnnulla.Top + (Me.btnAnnulla.Height - .Height) / 2
            .Left = Me.gridRicerca.Left
            .AutoSize = True
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(767)
        End With
        Me.Controls.Add(Me.lblRecord)

        With Me.txtRecord
            .Top = Me.lblRecord.Top
            .Left = (Me.lblRecord.Left + Me.lblRecord.Width) + (5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            .AutoSize = True
            ' Shows the number of rows in the view, which has no filter.
            .Text = Me.dvRicerca.Count.ToString
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
        End With
        Me.Controls.Add(Me.txtRecord)

        Me.Width = Me.gridRicerca.Width + (30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = Me.btnAnnulla.Top + Me.btnAnnulla.Height + (35 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        Me.tlbStandard.ToolTip.Left = Me.Width - (Me.tlbStandard.ToolTip.Width)
        Me.tlbStandard.ToolTip.Height = Me.tlbStandard.Height
        Me.CenterToScreen()

        ' The grid is bound before the sort is set because the ListChanged handler exits while the
        ' grid has no DataSource.
        Me.gridRicerca.SetDataBinding(Me.dvRicerca, String.Empty, True)
        Me.dvRicerca.Sort = "Descrizione"
        ' The direct call sets the label, the combo DisplayMember and the first selection for the
        ' Descrizione sort, whether or not the sort change raised ListChanged.
        Call Me.dvRicerca_ListChanged(Nothing, Nothing)

        Me.Visible = True
    End Sub

    ''' <summary>
    ''' The help key opens the topic that matches the user's language, as the toolbar button does.
    ''' </summary>
    Private Sub Materiali_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Ricerca Articoli")
            Else
                ConfigurazioniSoftware.Help_Avvia("Item Search")
            End If
        End If
    End Sub

    Private Sub Materiali_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Both controls are unbound before the view they share is disposed.
        Me.gridRicerca.DataSource = Nothing
        Me.cmbRicerca.DataSource = Nothing

        Me.dvRicerca.Dispose()

        Me.Dispose()

    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    Private Sub DefinizioneGrid()

        With Me.gridRicerca_colDescrizione
            .IndiceDescrizione = 764
            .DataField = "Descrizione"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = 600 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With Me.gridRicerca_colImportoUnitario
            .IndiceDescrizione = 765
            .DataField = "ImportoUnitario"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Destra
            .Width = 200 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With Me.gridRicerca
            .Top = Me.txtRicerca.Top + Me.txtRicerca.Height + (10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .Left = 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            .Height = 600 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

            .AllowAddNew = False
            .EditActive = False

            .AllowSort = True

            .MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
            .FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Flat 'flat

            .Columns.Add(Me.gridRicerca_colDescrizione)
            .Columns.Add(Me.gridRicerca_colImportoUnitario)

            .Splits(0).DisplayColumns.Item(gridRicerca_colDescrizione).Locked = True
            .Splits(0).DisplayColumns.Item(gridRicerca_colImportoUnitario).Locked = True

        End With
        Me.Controls.Add(Me.gridRicerca)
    End Sub

    ''' <summary>
    ''' Focus is sent back to the text box, so keystrokes always go through the search handlers.
    ''' </summary>
    Private Sub gridRicerca_GotFocus(sender As Object, e As EventArgs) Handles gridRicerca.GotFocus, txtRicerca.GotFocus
        Me.txtRicerca.Focus()
    End Sub

    ''' <summary>
    ''' A click on the grid moves the combo to the same index, and the combo handler then updates
    ''' oldRowSelected.
    ''' </summary>
    Private Sub gridRicerca_Click(sender As Object, e As EventArgs) Handles gridRicerca.Click
        If Me.gridRicerca.Row <> Me.cmbRicerca.SelectedIndex Then
            Me.cmbRicerca.SelectedIndex = Me.gridRicerca.Row
        End If
    End Sub

    ''' <summary>
    ''' Runs after a change to the view, such as a re-sort from a column heading (AllowSort is on).
    ''' It works out the sort column, clears the search text, re-centres the label and box, points
    ''' the combo's DisplayMember at that column so FindString searches it, and selects the first
    ''' row.
    ''' </summary>
    Private Sub dvRicerca_ListChanged(sender As Object, e As ListChangedEventArgs) Handles dvRicerca.ListChanged
        Dim strCampo As String

        If Me.gridRicerca.DataSource Is Nothing Then Exit Sub

        ' For example, "Descrizione DESC" loses its last five characters and becomes
        ' "Descrizione".
        If FunzioniStringhe.Stringa_Destra(Me.dvRicerca.Sort, 5).ToUpper = " DESC" Then
            strCampo = Me.dvRicerca.Sort.ToString.Substring(0, Me.dvRicerca.Sort.ToString.Length - 5)
        Else
            strCampo = Me.dvRicerca.Sort.ToString
        End If

        ' A bracketed name such as "[ImportoUnitario]" loses its first and last characters.
        If strCampo.Substring(0, 1) = "[" Then
            strCampo = strCampo.Substring(1, strCampo.Length - 2)
        End If
        Me.CampoRicerca = strCampo

        Me.lblRicerca.Text = Me.collIntestazioni(CampoRicerca)

        Me.txtRicerca.Visible = False
        Me.txtRicerca.Text = String.Empty
        Me.txtRicerca.Visible = True

        ' Centres the label and the box as a pair over the grid; with grid Left 10, Width 820,
        ' label 100, box 300 and a factor of 1: (820+10-100-300-10)/2 = 210, and the box then
        ' starts at 210+100+10 = 320.
        Me.lblRicerca.Left = (Me.gridRicerca.Width + Me.gridRicerca.Left - Me.lblRicerca.Width - Me.txtRicerca.Width - (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)) / 2
        Me.txtRicerca.Left = Me.lblRicerca.Left + Me.lblRicerca.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.cmbRicerca.DisplayMember = strCampo

        ' An empty table leaves the combo at -1, so neither the grid nor oldRowSelected changes.
        If Me.cmbRicerca.Items.Count > 0 Then
            Me.cmbRicerca.SelectedIndex = 0
        End If

        Me.gridRicerca.AllowColSelect = False
    End Sub

    ''' <summary>
    ''' Up and Down move the combo one step and call its handler directly so the grid follows; Enter
    ''' confirms as OK does.
    ''' </summary>
    Private Sub txtRicerca_KeyDown(sender As Object, e As KeyEventArgs) Handles txtRicerca.KeyDown
        Dim strCampo As String

        If e.KeyCode = Keys.Escape Then
            bAccettaChar = False
        ElseIf e.KeyCode = Keys.Enter Then
            bAccettaChar = False
            Me.btnOK_Click(Me.btnOK, e)
        ElseIf e.KeyCode = Keys.Up Then
            bAccettaChar = False
            If Me.cmbRicerca.SelectedIndex > 0 Then
                Me.cmbRicerca.SelectedIndex -= 1
                Me.cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
            End If
        ElseIf e.KeyCode = Keys.Down Then
            bAccettaChar = False
            If Me.cmbRicerca.SelectedIndex < Me.cmbRicerca.Items.Count - 1 Then
                Me.cmbRicerca.SelectedIndex += 1
                Me.cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
            End If
        Else
            bAccettaChar = True 'accetto il carattere

            strCampo = CampoRicerca.ToUpper

            Select Case strCampo
                ' On the numeric column, typing is dropped entirely: no character is accepted and
                ' no search runs.
                Case "IMPORTOUNITARIO"
                    bAccettaChar = False
                    bRicerca = False
                Case Else
                    Select Case e.KeyCode
                        ' Backspace is done by hand: its KeyPress is suppressed, the last
                        ' character is removed here, and KeyPress searches again with the shorter
                        ' text.
                        Case Keys.Back
                            bRicerca = True
                            bAccettaChar = False

                            If Me.txtRicerca.Text.Length > 0 Then
                                Me.txtRicerca.Text = Me.txtRicerca.Text.Substring(0, Me.txtRicerca.Text.Length - 1)
                                strRicerca = Me.txtRicerca.Text
                            End If
                        Case Else
                            bRicerca = True
                            bAccettaChar = True
                            ' ChrW of the key code is only a first value; when the character is
                            ' accepted, KeyPress overwrites strRicerca with the actual KeyChar.
                            strRicerca = Me.txtRicerca.Text & ChrW(e.KeyCode)
                    End Select

            End Select
        End If


        Me.txtRicerca.Focus()
        ' Keeps the caret at the end after the text is changed in code.
        Me.txtRicerca.SelectionStart = Me.txtRicerca.Text.Length
    End Sub

    ''' <summary>
    ''' Searches for the first combo item whose text starts with strRicerca; for example "VI" plus a
    ''' typed "T" looks for "VIT". With no match, the grid goes back to the last matched row while
    ''' the typed character stays in the box.
    ''' </summary>
    Private Sub txtRicerca_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtRicerca.KeyPress
        Dim nNewRow As Integer

        If bAccettaChar = False Then
            e.Handled = True
        End If

        If bRicerca Then
            If bAccettaChar Then strRicerca = Me.txtRicerca.Text & e.KeyChar
            nNewRow = Me.cmbRicerca.FindString(strRicerca)
            If nNewRow = -1 Then
                If oldRowSelected <> -1 AndAlso oldRowSelected < Me.cmbRicerca.Items.Count Then
                    Me.cmbRicerca.SelectedIndex = oldRowSelected
                End If
            Else
                Me.cmbRicerca.SelectedIndex = nNewRow
            End If
        End If
    End Sub

    Private Sub cmbRicerca_KeyDown(sender As Object, e As KeyEventArgs) Handles cmbRicerca.KeyDown
        ' Keys that reach the combo are sent to the text-box handler, after the index is reset to
        ' the last valid one.
        Me.cmbRicerca.SelectedIndex = oldRowSelected
        txtRicerca_KeyDown(Me.txtRicerca, e)
    End Sub

    Private Sub cmbRicerca_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cmbRicerca.KeyPress
        txtRicerca_KeyPress(Me.txtRicerca, e)
    End Sub

    Private Sub cmbRicerca_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbRicerca.SelectedIndexChanged
        Dim nIndex As Integer

        nIndex = Me.cmbRicerca.SelectedIndex

        ' Index -1, meaning no selection, is ignored, so oldRowSelected always keeps a real row.
        If nIndex <> -1 Then
            Me.gridRicerca.Row = nIndex
            oldRowSelected = nIndex
        End If

    End Sub

    Private Sub tlbStandard_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs)
        ' Buttons are told apart by Tag, which is set to "HELP" in Load.
        Select Case e.Button.Tag.ToString
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Ricerca Articoli")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Item Search")
                End If
        End Select
    End Sub

    Private Sub gridRicerca_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridRicerca.MouseDoubleClick
        ' Only a left double click confirms the selection.
        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            Me.btnOK_Click(sender, e)
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        Dim rRow As DataRowView

        ' oldRowSelected is a position in the sorted view, so the row is read from the view and
        ' not from dtMateriali.
        rRow = Me.dvRicerca.Item(oldRowSelected)
        RowMateriale = rRow.Row
        bSeleziona = True
        Me.Close()

    End Sub

End Class
