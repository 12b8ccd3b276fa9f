' A dialog that edits a list of attachments, each a description and a file name, received and
' returned through AllegatiList. On load it builds its toolbar, label, grid and buttons in code.
' ConfiguraOggetti then sizes the form from the button positions, and LoadAllegati copies
' AllegatiList into a DataTable bound to the grid. Grid buttons delete a row or open a scanner
' dialog, whose image is saved in the attachments folder and named in the row's file cell. OK
' rebuilds AllegatiList from the table and sets bSeleziona; Annulla closes without touching
' either. ConfigurazioniSoftware must be set before the form loads, since loading reads it
' throughout.
Imports C1.Win.C1TrueDBGrid
Imports Configurazioni
Imports DevComponents.DotNetBar.Controls
Imports FunzioniComuni

Public Class Allegati
    ''' <summary>
    ''' Supplies translated texts, images, constants and the attachments folder used everywhere in
    ''' the form.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    ReadOnly FunzioniFiles As New GestioneFiles
    ReadOnly lblRagioneSociale As New MyLabel
    ''' <summary>
    ''' Public so the caller can fill its text; the scanner's proposed file name starts with this
    ''' text.
    ''' </summary>
    Public Property txtRagioneSociale As New MyLabel
    ''' <summary>
    ''' Working copy of the attachments shown in the grid; replaced by LoadAllegati and read back by
    ''' btnOK_Click.
    ''' </summary>
    Dim dtAllegatiGrid As New DataTable
    Private WithEvents gridAllegati As New MyDataGrid
    ReadOnly gridAllegati_colDescrizione As New MyDataGridTextColumn
    ReadOnly gridAllegati_colFileName As New MyDataGridTextColumn
    ReadOnly gridAllegati_colFileSearch As New MyDataGridFileSearchColumn
    ReadOnly gridAllegati_colFileScan As New MyDataGridTextColumn
    ReadOnly gridAllegati_colFileOpen As New MyDataGridFileOpenColumn
    ReadOnly gridAllegati_colDeleteRow As New MyDataGridDeleteRowColumn
    Private WithEvents tlbStandard As New MyToolBar
    ReadOnly tlbBtnHelp As New MyToolBarButton
    Private WithEvents btnOK As New MyButton
    Private WithEvents btnAnnulla As New MyButton
    ''' <summary>
    ''' Set to True only by btnOK_Click, so after closing the caller can tell OK from Annulla or the
    ''' close box.
    ''' </summary>
    Public bSeleziona As Boolean = False
    ''' <summary>
    ''' Serves as both input and output: read at load, then cleared and refilled on OK.
    ''' </summary>
    Public Property AllegatiList As New List(Of AllegatoFornitoreClass)

    Private Sub Allegati_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Kept hidden while controls are created and positioned; shown again at the end of this
        ' handler.
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Me.Text = .DescrizioniInLingua(1049) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                ' tlbStandard_ButtonClick recognises this button by its Tag value.
                .Tag = "HELP"
            End With
        End With
        Me.Controls.Add(tlbStandard)

        With lblRagioneSociale
            .IndiceDescrizione = 30
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblRagioneSociale)

        With txtRagioneSociale
            .PosizioneRiga = lblRagioneSociale.PosizioneRiga
            ' Same row as the label, one column to its right.
            .PosizioneColonna = lblRagioneSociale.PosizioneColonna + 1
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
        End With
        Me.Controls.Add(txtRagioneSociale)

        With gridAllegati_colDescrizione
            .IndiceDescrizione = 1009
            .DataField = "Descrizione"
            ' A quarter of the screen width, e.g. 480 on a 1920-pixel screen.
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        With gridAllegati_colFileName
            .IndiceDescrizione = 1010
            .DataField = "FileName"
            .Allineamento = MyDataGridTextColumn.valAllineamento.HSinistra
            .Width = My.Computer.Screen.Bounds.Width * 0.25
            ' Cannot be typed into; the search and open columns point to it through MyColFile, and
            ' the scan handler writes its text.
            .Locked = True
        End With
        With gridAllegati_colFileSearch
            .MyColFile = gridAllegati_colFileName
            .FilesPath = ConfigurazioniSoftware.PercorsoFilesAllegati
        End With
        With gridAllegati_colFileScan
            .Allineamento = MyDataGridTextColumn.valAllineamento.HCentro
            .ButtonStyle = True
            .Locked = True
            ' 3% of screen width: 1920 × 0.03 = 57.6, stored as 58 in the Integer width.
            .Width = My.Computer.Screen.Bounds.Width * 0.03
        End With
        With gridAllegati_colFileOpen
            .MyColFile = gridAllegati_colFileName
            .FilesPath = ConfigurazioniSoftware.PercorsoFilesAllegati
        End With
        With gridAllegati
            .PosizioneRiga = txtRagioneSociale.PosizioneRiga + 1
            .PosizioneColonna = lblRagioneSociale.PosizioneColonna
            .AllowAddNew = True
            ' Rows are removed only through the delete-row button column, which calls DeleteRow
            ' itself.
            .AllowDelete = False
            .MaxRow = 10
            .CellTips = CellTipEnum.Floating
            .Columns.Add(gridAllegati_colDescrizione)
            .Columns.Add(gridAllegati_colFileName)
            .Columns.Add(gridAllegati_colFileSearch)
            .Columns.Add(gridAllegati_colFileScan)
            .Columns.Add(gridAllegati_colFileOpen)
            .Columns.Add(gridAllegati_colDeleteRow)

            ' Makes the four button columns always show their buttons, each with its own toolbar
            ' image.
            With .Splits(0)
                .DisplayColumns(gridAllegati_colFileSearch).ButtonAlways = True
                .DisplayColumns(gridAllegati_colFileSearch).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("TROVA")
                .DisplayColumns(gridAllegati_colFileScan).ButtonAlways = True
                .DisplayColumns(gridAllegati_colFileScan).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("SCANNER")
                .DisplayColumns(gridAllegati_colFileOpen).ButtonAlways = True
                .DisplayColumns(gridAllegati_colFileOpen).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("APRI")
                .DisplayColumns(gridAllegati_colDeleteRow).ButtonAlways = True
                .DisplayColumns(gridAllegati_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
            End With
        End With
        Me.Controls.Add(gridAllegati)

        With btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = gridAllegati.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnOK)

        With btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = btnOK.PosizioneRiga
        End With
        Me.Controls.Add(btnAnnulla)

        ' Must come after all controls are added, because it positions the buttons from the grid's
        ' final size.
        ConfiguraOggetti()

        ' Runs after the columns exist so their DataField names match the table columns created
        ' there.
        LoadAllegati()

        Me.Visible = True
    End Sub

    Private Sub Allegati_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Gestione Allegati")
            Else
                ConfigurazioniSoftware.Help_Avvia("")
            End If
        End If
    End Sub

    Private Sub Allegati_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Enter becomes Tab, so pressing Enter moves focus to the next control.
        If e.KeyChar = Chr(Keys.Enter) Then
            SendKeys.Send(Convert.ToString(Chr(Keys.Tab)))
        End If
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub

    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        tlbBtnHelp.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"

        ' Right-aligns Annulla with the grid; with grid left 10, width 600 and button width 80,
        ' Annulla goes to 530 and, at factor 1, OK to 530 − 80 − 30 = 420.
        btnAnnulla.Left = gridAllegati.Left + gridAllegati.Width - btnAnnulla.Width
        btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' The form ends 20 scaled units right of Annulla and 45 below it.
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        ' Keeps the toolbar tooltip flush with the form's right edge and as tall as the toolbar.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()
    End Sub

    Private Sub tlbStandard_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs) Handles tlbStandard.ButtonClick
        Select Case e.Button.Tag.ToString
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Gestione Allegati")
                Else
                    ConfigurazioniSoftware.Help_Avvia("")
                End If
        End Select
    End Sub

    Private Sub LoadAllegati()
        ' A fresh table on each call; column names must match the grid columns' DataField values.
        dtAllegatiGrid = New DataTable
        With dtAllegatiGrid.Columns
            .Add("Descrizione", GetType(String))
            .Add("FileName", GetType(String))
        End With
        For Each AllegatoItem As AllegatoFornitoreClass In AllegatiList
            ' Rows.Add with no values appends an empty row and returns it for filling.
            With dtAllegatiGrid.Rows.Add
                .Item("Descrizione") = AllegatoItem.Descrizione
                .Item("FileName") = AllegatoItem.FileName
            End With
        Next
        ' The True argument keeps the columns defined in the load handler instead of generating
        ' them from the table.
        gridAllegati.SetDataBinding(dtAllegatiGrid, String.Empty, True)
    End Sub

    Private Sub gridAllegati_FetchCellTips(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellTipsEventArgs) Handles gridAllegati.FetchCellTips
        ' Only the search, open and scan columns get a tip; the empty string leaves the rest
        ' without one.
        If e.Column.DataColumn Is gridAllegati_colFileSearch Then
            e.CellTip = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.AllegatiSearch)
        ElseIf e.Column.DataColumn Is gridAllegati_colFileOpen Then
            e.CellTip = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.AllegatiOpen)
        ElseIf e.Column.DataColumn Is gridAllegati_colFileScan Then
            e.CellTip = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.AllegatiScan)
        Else
            e.CellTip = String.Empty
        End If
    End Sub

    Private Sub gridAllegati_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles gridAllegati.ButtonClick
        If e.Column.DataColumn Is gridAllegati_colDeleteRow Then
            gridAllegati.DeleteRow(True)
        ElseIf e.Column.DataColumn Is gridAllegati_colFileScan Then
            Dim ScanForm As New Scanner.Scan
            ' The form stays hidden while the modal scanner dialog is open and is shown again
            ' afterwards in every case.
            Me.Visible = False
            With ScanForm
                .ConfigurazioniSoftware = ConfigurazioniSoftware
                .TextForm = ConfigurazioniSoftware.DescrizioniInLingua(1136) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Versione) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"
                .TextSource = ConfigurazioniSoftware.DescrizioniInLingua(1134)
                .TextScan = ConfigurazioniSoftware.DescrizioniInLingua(1135)
                .FileNameLabel = ConfigurazioniSoftware.DescrizioniInLingua(1010)
                ' Proposes "company - description" from the current row; with texts A and B the
                ' dialog starts with "A - B", passed through GetValidName.
                .FileName = FunzioniFiles.File.GetValidName(txtRagioneSociale.Text & " - " & gridAllegati_colDescrizione.Text)
                .ShowDialog()
                ' Nothing is written unless the user confirmed in the scanner dialog.
                If .bSeleziona Then
                    ' The returned name is cleaned again and given ".jpg", then stored in the
                    ' current row's file cell.
                    gridAllegati_colFileName.Text = FunzioniFiles.File.GetValidName(.FileName) & ".jpg"
                    ' The folder and file name are joined without a separator, so the configured
                    ' folder must already end with one.
                    .ScannedImage.Save(ConfigurazioniSoftware.PercorsoFilesAllegati & gridAllegati_colFileName.Text)
                End If
            End With
            Me.Visible = True
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Commits any cell still being edited into the table before it is read.
        gridAllegati.UpdateData()
        ' Deleted rows are dropped from Rows here; reading fields of a row still marked Deleted
        ' would throw.
        dtAllegatiGrid.AcceptChanges()
        AllegatiList.Clear()
        For Each Riga As DataRow In dtAllegatiGrid.Rows
            Dim NewAllegatoFornitore As New AllegatoFornitoreClass
            With NewAllegatoFornitore
                ' Empty cells come back as DBNull and leave the property at its default value.
                If Riga.Item("Descrizione") IsNot DBNull.Value Then .Descrizione = Riga.Item("Descrizione").ToString
                If Riga.Item("FileName") IsNot DBNull.Value Then .FileName = Riga.Item("FileName").ToString
            End With
            AllegatiList.Add(NewAllegatoFornitore)
        Next
        ' Tells the caller that AllegatiList now holds the edited attachments.
        bSeleziona = True
        Me.Close()
    End Sub


End Class
