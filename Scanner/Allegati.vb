Imports C1.Win.C1TrueDBGrid
Imports Configurazioni

''' <summary>
''' Allegati (AllegatoClass), come Fornitori.Allegati: descrizione e file, cercato e copiato in
''' PercorsoFilesAllegati, acquisito con lo scanner (.jpg) o aperto dalla griglia. OK restituisce
''' in AllegatiList una lista nuova e imposta bSeleziona.
''' </summary>
Public Class Allegati
    Inherits MyForm

    ''' <summary>
    ''' Must be set before the form loads: Load reads it for texts, images, the attachments folder
    ''' and the layout factors, and the scan and help handlers read it again later.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    ''' <summary>
    ''' Load reads this list once to fill dtAllegatiGrid. btnOK_Click then replaces it with a new
    ''' list built from the grid rows, so the list object the caller passed in is never changed by
    ''' this form.
    ''' </summary>
    Public Property AllegatiList As New List(Of AllegatoClass)
    ''' <summary>
    ''' Becomes True only in btnOK_Click. Closing with Annulla or the window leaves it False, which
    ''' tells the caller that AllegatiList still holds what it passed in.
    ''' </summary>
    Public bSeleziona As Boolean = False
    ''' <summary>
    ''' Its Text is the first part of the default name proposed for a scanned file, placed before "
    ''' - " and the row's description.
    ''' </summary>
    Public ReadOnly txtDescrizione As New MyLabel

    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
    Private ReadOnly lblDescrizione As New MyLabel
    Private ReadOnly dtAllegatiGrid As New DataTable
    Private WithEvents gridAllegati As New MyDataGrid
    Private ReadOnly gridAllegati_colDescrizione As New MyDataGridTextColumn
    Private ReadOnly gridAllegati_colFileName As New MyDataGridTextColumn
    Private ReadOnly gridAllegati_colFileSearch As New MyDataGridFileSearchColumn
    ''' <summary>
    ''' Not bound to a field: it only shows a button on each row, and gridAllegati_ButtonClick
    ''' handles its clicks and fills the FileName cell.
    ''' </summary>
    Private ReadOnly gridAllegati_colFileScan As New MyDataGridTextColumn
    Private ReadOnly gridAllegati_colFileOpen As New MyDataGridFileOpenColumn
    Private ReadOnly gridAllegati_colDeleteRow As New MyDataGridDeleteRowColumn
    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    Private Sub Allegati_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The toolbar holds only the help button, so any toolbar click opens help without checking
        ' the tag.
        AddHandler tlbStandard.ButtonClick, Sub() Aiuto()
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, Sub() Close()
        Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Text = .DescrizioniInLingua(1049) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With
        tlbStandard.Buttons.Add(tlbBtnHelp)
        tlbStandard.ImageList = ConfigurazioniSoftware.imlStandard
        With tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = 146
            .Tag = "HELP"
        End With
        Controls.Add(tlbStandard)

        With lblDescrizione
            .IndiceDescrizione = 30
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Controls.Add(lblDescrizione)
        With txtDescrizione
            .PosizioneRiga = 1
            .PosizioneColonna = 2
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
        End With
        Controls.Add(txtDescrizione)

        With gridAllegati_colDescrizione
            .IndiceDescrizione = 1009
            .DataField = "Descrizione"
            ' Widths follow the screen: on a 1920 pixel wide screen each text column is 480 pixels
            ' and the scan column about 58 (0.03 × 1920).
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        With gridAllegati_colFileName
            .IndiceDescrizione = 1010
            .DataField = "FileName"
            .Width = My.Computer.Screen.Bounds.Width * 0.25
            ' Locked against typing; the scan handler writes this cell, and the search and open
            ' columns are linked to it below.
            .Locked = True
        End With
        gridAllegati_colFileSearch.MyColFile = gridAllegati_colFileName
        ' Both file columns get the name column and the attachments folder, and the scan handler
        ' saves into that same folder, so a cell holds only the file name.
        gridAllegati_colFileSearch.FilesPath = ConfigurazioniSoftware.PercorsoFilesAllegati
        With gridAllegati_colFileScan
            .ButtonStyle = True
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.03
        End With
        gridAllegati_colFileOpen.MyColFile = gridAllegati_colFileName
        gridAllegati_colFileOpen.FilesPath = ConfigurazioniSoftware.PercorsoFilesAllegati
        With gridAllegati
            .PosizioneRiga = 2
            .PosizioneColonna = 1
            .AllowAddNew = True
            ' Rows can be removed only through the delete-row button column, handled in
            ' gridAllegati_ButtonClick.
            .AllowDelete = False
            .MaxRow = 10
            .Columns.Add(gridAllegati_colDescrizione)
            .Columns.Add(gridAllegati_colFileName)
            .Columns.Add(gridAllegati_colFileSearch)
            .Columns.Add(gridAllegati_colFileScan)
            .Columns.Add(gridAllegati_colFileOpen)
            .Columns.Add(gridAllegati_colDeleteRow)
            With .Splits(0)
                ' Each pair is a button column and its image key in imlStandard; ButtonAlways
                ' shows the button on every row, not just the current one.
                For Each Pulsante In {(gridAllegati_colFileSearch, "TROVA"), (gridAllegati_colFileScan, "SCANNER"), (gridAllegati_colFileOpen, "APRI"), (gridAllegati_colDeleteRow, "ELIMINA")}
                    .DisplayColumns(Pulsante.Item1).ButtonAlways = True
                    .DisplayColumns(Pulsante.Item1).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images(Pulsante.Item2)
                Next
            End With
        End With
        Controls.Add(gridAllegati)

        btnOK.IndiceDescrizione = 47
        btnOK.PosizioneRiga = 3
        Controls.Add(btnOK)
        btnAnnulla.IndiceDescrizione = 6
        btnAnnulla.PosizioneRiga = 3
        Controls.Add(btnAnnulla)

        With ConfigurazioniSoftware
            ' The placement below reads gridAllegati.Right and the button widths as they stand
            ' after this call.
            .ConfigurazioneStandardOggetti(Me, Nothing)
            tlbBtnHelp.ToolTipText &= " (" & .Constants.Key.Help.ToString & ")"
            btnAnnulla.Left = gridAllegati.Right - btnAnnulla.Width
            ' With a factor of 1, a grid ending at 900 and buttons 100 wide, Annulla starts at
            ' 800, OK at 670, and the form is 920 wide.
            btnOK.Left = CInt(btnAnnulla.Left - btnOK.Width - 30 * .Constants.Screen.Width_FattoreMoltiplicativo)
            Width = CInt(btnAnnulla.Right + 20 * .Constants.Screen.Width_FattoreMoltiplicativo)
            Height = CInt(btnAnnulla.Bottom + 45 * .Constants.Screen.Height_FattoreMoltiplicativo)
        End With
        ' The tooltip is aligned to the form's right edge, so this must come after Width is set.
        tlbStandard.ToolTip.Left = Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height
        CenterToScreen()

        ' La griglia modifica una copia: AllegatiList cambia solo con OK.
        dtAllegatiGrid.Columns.Add("Descrizione", GetType(String))
        ' The column names match the DataField values of the two bound columns; an empty
        ' AllegatiList gives an empty grid where the user adds rows.
        dtAllegatiGrid.Columns.Add("FileName", GetType(String))
        For Each Allegato As AllegatoClass In AllegatiList
            dtAllegatiGrid.Rows.Add(Allegato.Descrizione, Allegato.FileName)
        Next
        ' True keeps the columns defined above instead of building new ones from the table.
        gridAllegati.SetDataBinding(dtAllegatiGrid, String.Empty, True)
        Visible = True
    End Sub

    Private Sub Allegati_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then Aiuto()
    End Sub

    Private Sub Aiuto()
        ' The Italian topic name is passed only when the user language is ITALIANO.
        ConfigurazioniSoftware.Help_Avvia(If(ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO", "Gestione Allegati", ""))
    End Sub

    Private Sub gridAllegati_ButtonClick(sender As Object, e As ColEventArgs) Handles gridAllegati.ButtonClick
        If e.Column.DataColumn Is gridAllegati_colDeleteRow Then
            ' DeleteRow only marks the table row as deleted; the AcceptChanges call in btnOK_Click
            ' removes it for good.
            gridAllegati.DeleteRow(True)
        ElseIf e.Column.DataColumn Is gridAllegati_colFileScan Then
            ' The form is hidden while the scan dialog is open and shown again whether or not a
            ' page was kept.
            Visible = False
            With New Scan
                .ConfigurazioniSoftware = ConfigurazioniSoftware
                .TextForm = ConfigurazioniSoftware.DescrizioniInLingua(1136) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Versione) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"
                .TextSource = ConfigurazioniSoftware.DescrizioniInLingua(1134)
                .TextScan = ConfigurazioniSoftware.DescrizioniInLingua(1135)
                .FileNameLabel = ConfigurazioniSoftware.DescrizioniInLingua(1010)
                ' The default name is the form's description, " - " and the current row's
                ' description, passed through GetValidName; "Rossi" and "Fattura" give "Rossi -
                ' Fattura" if GetValidName leaves them unchanged.
                .FileName = FunzioniFiles.File.GetValidName(txtDescrizione.Text & " - " & gridAllegati_colDescrizione.Text)
                .ShowDialog()
                If .bSeleziona Then
                    ' The confirmed name is made valid again and given .jpg. The cell is written
                    ' first so the file is saved under the name the grid shows, and File.Create in
                    ' Save replaces any file of that name.
                    gridAllegati_colFileName.Text = FunzioniFiles.File.GetValidName(.FileName) & ".jpg"
                    .ScannedImage.Save(ConfigurazioniSoftware.PercorsoFilesAllegati & gridAllegati_colFileName.Text)
                End If
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' here.
                .Dispose()
            End With
            Visible = True
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        ' Commits a cell still being edited into dtAllegatiGrid before the rows are read.
        gridAllegati.UpdateData()
        ' Removes the rows marked deleted, whose values could not be read in the loop below.
        dtAllegatiGrid.AcceptChanges()
        AllegatiList = New List(Of AllegatoClass)
        For Each Riga As DataRow In dtAllegatiGrid.Rows
            ' Every remaining row becomes an attachment, including one with no file; ToString
            ' turns an empty cell into an empty string.
            AllegatiList.Add(New AllegatoClass With {.Descrizione = Riga("Descrizione").ToString, .FileName = Riga("FileName").ToString})
        Next
        bSeleziona = True
        Close()
    End Sub

End Class
