''' <summary>
''' Elenco di un archivio (TipoArchivio "MATERIALI": l'archivio materiali degli interventi) in cui
''' le righe si eliminano col bottone di riga; OK scrive l'archivio, Annulla lo lascia com'era.
''' </summary>
Public Class Eliminazione_Grid
    Inherits Configurazioni.MyForm

    ''' <summary>
    ''' Must be set before Load, which reads it for texts, images and layout and passes it to
    ''' GestioneMateriali.
    ''' </summary>
    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    ''' <summary>
    ''' Only "MATERIALI" is handled: any other value leaves the grid unbound, and OK then just
    ''' closes the form.
    ''' </summary>
    Public Property TipoArchivio As String = String.Empty

    ''' <summary>
    ''' Holds dtArchivio from Load, which fills it, until OK, which saves it.
    ''' </summary>
    Private ReadOnly GestioneMateriali As New Configurazioni.Materiali

    Private WithEvents gridArchivio As New Configurazioni.MyDataGrid
    Private ReadOnly gridArchivio_colCodice As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridArchivio_colDescrizione As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridArchivio_colImporto As New Configurazioni.MyDataGridNumericColumn
    ''' <summary>
    ''' The only way to remove rows: AllowDelete and AllowAddNew are False and every data column is
    ''' Locked.
    ''' </summary>
    Private ReadOnly gridArchivio_colDeleteRow As New Configurazioni.MyDataGridDeleteRowColumn
    Private ReadOnly btnOK, btnAnnulla As New Configurazioni.MyButton

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        Me.Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Me.Text = .DescrizioniInLingua(1245) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        With gridArchivio_colCodice
            .IndiceDescrizione = 29 : .DataField = "Codice" : .Locked = True
            ' On a 1920 pixel wide screen the three data columns are 96, 576 and 192 pixels wide.
            .Width = My.Computer.Screen.Bounds.Width * 0.05
        End With
        With gridArchivio_colDescrizione
            .IndiceDescrizione = 764 : .DataField = "Descrizione" : .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.3
        End With
        With gridArchivio_colImporto
            .IndiceDescrizione = 765 : .DataField = "ImportoUnitario" : .Locked = True
            .Definisci_Limiti(999999, 0, 2)
            .Width = My.Computer.Screen.Bounds.Width * 0.1
        End With
        With gridArchivio
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .AllowDelete = False
            .AllowAddNew = False
            .MaxRow = 15
            .Columns.Add(gridArchivio_colCodice)
            .Columns.Add(gridArchivio_colDescrizione)
            .Columns.Add(gridArchivio_colImporto)
            .Columns.Add(gridArchivio_colDeleteRow)
            With .Splits(0).DisplayColumns(gridArchivio_colDeleteRow)
                .ButtonAlways = True
                .Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
            End With
        End With
        Me.Controls.Add(gridArchivio)

        If TipoArchivio = "MATERIALI" Then
            GestioneMateriali.ConfigurazioniSoftware = ConfigurazioniSoftware
            GestioneMateriali.LoadTable()
            ' The grid is bound to a view sorted by Descrizione over CurrentRows. Deleting through
            ' it marks the row Deleted in dtArchivio and hides it from the view.
            gridArchivio.SetDataBinding(New DataView(GestioneMateriali.dtArchivio, String.Empty, "Descrizione", DataViewRowState.CurrentRows), String.Empty, True)
        End If

        With btnAnnulla
            .IndiceDescrizione = 6
            ' The buttons go on the row after the grid.
            .PosizioneRiga = gridArchivio.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnAnnulla)
        With btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = btnAnnulla.PosizioneRiga
        End With
        Me.Controls.Add(btnOK)

        With ConfigurazioniSoftware
            .ConfigurazioneStandardOggetti(Me, Nothing)
            btnAnnulla.Left = gridArchivio.Left + gridArchivio.Width - btnAnnulla.Width
            ' Here both the gap between OK and Annulla and the right margin are 20 scaled pixels.
            btnOK.Left = CInt(btnAnnulla.Left - btnOK.Width - (20 * .Constants.Screen.Width_FattoreMoltiplicativo))
            Me.Width = CInt(btnAnnulla.Left + btnAnnulla.Width + (20 * .Constants.Screen.Width_FattoreMoltiplicativo))
            Me.Height = CInt(btnAnnulla.Top + btnAnnulla.Height + (45 * .Constants.Screen.Height_FattoreMoltiplicativo))
        End With
        Me.CenterToScreen()
        Me.Visible = True
    End Sub

    Private Sub gridArchivio_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles gridArchivio.ButtonClick
        ' DeleteRow(True) removes the current row from the view.
        If e.Column.DataColumn Is gridArchivio_colDeleteRow Then gridArchivio.DeleteRow(True)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Nothing is written before this call; until then the deletions exist only in dtArchivio
        ' in memory.
        If TipoArchivio = "MATERIALI" Then GestioneMateriali.SaveTable()
        Me.Close()
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

End Class
