Imports Configurazioni

' Allegati del cliente (da Gestione, pulsante ALLEGATI), come Fornitori.Allegati: descrizione e
' file (cercato e copiato in PercorsoFilesAllegati, aperto dalla griglia). OK restituisce in
' AllegatiList una lista nuova e imposta bSeleziona; Gestione la salva con SALVA.
Public Class Allegati
    Inherits MyForm

    ''' <summary>
    ''' Load reads this for captions, images, the attachment folder and the scale factors, so the
    ''' caller must set it before showing the form.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    ''' <summary>
    ''' Load reads this once to fill the grid. On OK it is replaced by a new list, so a reference
    ''' the caller kept to the old list does not see the edits.
    ''' </summary>
    Public Property AllegatiList As New List(Of AllegatoClienteClass)
    ''' <summary>
    ''' Stays False when the form is closed with Annulla or the window's close box, so the caller
    ''' can tell confirmation from cancellation.
    ''' </summary>
    Public bSeleziona As Boolean = False
    Public ReadOnly txtRagioneSociale As New MyLabel

    Private ReadOnly lblRagioneSociale As New MyLabel
    Private ReadOnly dtAllegatiGrid As New DataTable
    Private ReadOnly gridAllegati As New MyDataGrid
    Private ReadOnly gridAllegati_colDescrizione As New MyDataGridTextColumn
    Private ReadOnly gridAllegati_colFileName As New MyDataGridTextColumn
    Private ReadOnly gridAllegati_colFileSearch As New MyDataGridFileSearchColumn
    Private ReadOnly gridAllegati_colFileOpen As New MyDataGridFileOpenColumn
    Private ReadOnly gridAllegati_colDeleteRow As New MyDataGridDeleteRowColumn
    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    Private Sub Allegati_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Help is the only toolbar button, so any click opens help without checking the Tag.
        AddHandler tlbStandard.ButtonClick, Sub() Aiuto()
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, Sub() Close()
        ' The form is kept hidden while controls are added and sized, and is shown at the end of
        ' Load.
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

        With lblRagioneSociale
            .IndiceDescrizione = 30
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Controls.Add(lblRagioneSociale)
        With txtRagioneSociale
            .PosizioneRiga = 1
            .PosizioneColonna = 2
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
        End With
        Controls.Add(txtRagioneSociale)

        With gridAllegati_colDescrizione
            .IndiceDescrizione = 1009
            .DataField = "Descrizione"
            ' A quarter of the screen width, for example 480 on a 1920-wide screen.
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        With gridAllegati_colFileName
            .IndiceDescrizione = 1010
            .DataField = "FileName"
            .Width = My.Computer.Screen.Bounds.Width * 0.25
            ' The file name cannot be typed; it is filled through the search column.
            .Locked = True
        End With
        ' The search and open columns share the file-name column and the same folder, so the name
        ' chosen by search is the one opened later.
        gridAllegati_colFileSearch.MyColFile = gridAllegati_colFileName
        gridAllegati_colFileSearch.FilesPath = ConfigurazioniSoftware.PercorsoFilesAllegati
        gridAllegati_colFileOpen.MyColFile = gridAllegati_colFileName
        gridAllegati_colFileOpen.FilesPath = ConfigurazioniSoftware.PercorsoFilesAllegati
        With gridAllegati
            .PosizioneRiga = 2
            .PosizioneColonna = 1
            .AllowAddNew = True
            .AllowDelete = True
            .MaxRow = 10
            .Columns.Add(gridAllegati_colDescrizione)
            .Columns.Add(gridAllegati_colFileName)
            .Columns.Add(gridAllegati_colFileSearch)
            .Columns.Add(gridAllegati_colFileOpen)
            .Columns.Add(gridAllegati_colDeleteRow)
            With .Splits(0)
                ' ButtonAlways shows the button on every row, not only in the current cell.
                .DisplayColumns(gridAllegati_colFileSearch).ButtonAlways = True
                .DisplayColumns(gridAllegati_colFileSearch).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("TROVA")
                .DisplayColumns(gridAllegati_colFileOpen).ButtonAlways = True
                .DisplayColumns(gridAllegati_colFileOpen).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("APRI")
                .DisplayColumns(gridAllegati_colDeleteRow).ButtonAlways = True
                .DisplayColumns(gridAllegati_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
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
            .ConfigurazioneStandardOggetti(Me, Nothing)
            tlbBtnHelp.ToolTipText &= " (" & .Constants.Key.Help.ToString & ")"
            ' Button positions and form size are computed after the standard configuration and use
            ' the grid's edges as that call leaves them.
            btnAnnulla.Left = gridAllegati.Right - btnAnnulla.Width
            ' For example, with a factor of 1, Annulla at 500 and OK 80 wide, OK starts at 500 -
            ' 80 - 30 = 390.
            btnOK.Left = CInt(btnAnnulla.Left - btnOK.Width - 30 * .Constants.Screen.Width_FattoreMoltiplicativo)
            Width = CInt(btnAnnulla.Right + 20 * .Constants.Screen.Width_FattoreMoltiplicativo)
            Height = CInt(btnAnnulla.Bottom + 45 * .Constants.Screen.Height_FattoreMoltiplicativo)
        End With
        tlbStandard.ToolTip.Left = Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height
        CenterToScreen()

        ' La griglia modifica una copia: AllegatiList cambia solo con OK.
        dtAllegatiGrid.Columns.Add("Descrizione", GetType(String))
        dtAllegatiGrid.Columns.Add("FileName", GetType(String))
        For Each Allegato As AllegatoClienteClass In AllegatiList
            dtAllegatiGrid.Rows.Add(Allegato.Descrizione, Allegato.FileName)
        Next
        ' The binding is set only after the rows are added.
        gridAllegati.SetDataBinding(dtAllegatiGrid, String.Empty, True)
        Visible = True
    End Sub

    Private Sub Allegati_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then Aiuto()
    End Sub

    Private Sub Aiuto()
        ' Only ITALIANO gets a named topic; every other language passes an empty string.
        ConfigurazioniSoftware.Help_Avvia(If(ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO", "Gestione Allegati", ""))
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        ' Commits the cell still being edited, otherwise its last typed value would be missing
        ' from the table.
        gridAllegati.UpdateData()
        ' AcceptChanges removes rows deleted in the grid from Rows; reading a deleted row's fields
        ' in the loop below would throw.
        dtAllegatiGrid.AcceptChanges()
        AllegatiList = New List(Of AllegatoClienteClass)
        ' An empty grid gives an empty list, and the confirmation flag is still set.
        For Each Riga As DataRow In dtAllegatiGrid.Rows
            ' ToString turns a blank (DBNull) cell into an empty string, so a row added without a
            ' description or file still becomes an attachment.
            AllegatiList.Add(New AllegatoClienteClass With {.Descrizione = Riga("Descrizione").ToString, .FileName = Riga("FileName").ToString})
        Next
        bSeleziona = True
        ' The flag is set before Close so the caller sees it once ShowDialog returns.
        Close()
    End Sub

End Class
