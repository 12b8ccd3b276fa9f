''' <summary>
''' Window of the EXCEL buttons: asks where to save the .xlsx (with HasImmediateRun it saves at
''' once in the Doc folder), shows the progress of ExportToExcel, which then shows the workbook.
''' </summary>
Public Class ExportGrid
    Inherits Configurazioni.MyForm

    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Property GridToExport As Configurazioni.MyDataGrid
    ''' <summary>
    ''' Exports when shown, without asking the user for a file name.
    ''' </summary>
    Public Property HasImmediateRun As Boolean

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whichever instance Form_Shown assigns.
    ''' That assignment happens before Esporta runs, so all three events reach this window.
    ''' </summary>
    Private WithEvents Esportazione As ExportToExcel
    Private ReadOnly ProgressExport As New Configurazioni.MyProgressBar
    Private ReadOnly lblInProcess As New Configurazioni.MyLabel

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        Text = ConfigurazioniSoftware.DescrizioniInLingua(846)
        ProgressExport.SetBounds(10, 20, 500, ProgressExport.Height)
        ProgressExport.Visible = True
        lblInProcess.SetBounds(10, ProgressExport.Bottom + 10, 500, lblInProcess.Height)
        Controls.Add(ProgressExport)
        Controls.Add(lblInProcess)
        ' The client area is sized from the label's bottom edge, which in turn sits 10 pixels
        ' below the progress bar, so the window fits both controls plus a margin.
        ClientSize = New Size(520, lblInProcess.Bottom + 20)
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Private Sub Form_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The default name is timestamped in the Doc folder. The time uses dots because colons
        ' cannot appear in Windows file names.
        Dim NomeFile As String = ConfigurazioniSoftware.PercorsoFilesDoc & "Excel " & Now.ToString("yyyy-MM-dd HH.mm.ss") & ".xlsx"
        If Not HasImmediateRun Then
            Using Dialogo As New SaveFileDialog With {.Title = Text, .Filter = "Excel (*.xlsx)|*.xlsx", .DefaultExt = "xlsx",
                                                      .InitialDirectory = ConfigurazioniSoftware.PercorsoFilesDoc, .FileName = IO.Path.GetFileName(NomeFile)}
                ' Cancelling closes the window without exporting. Return stops the handler from
                ' reaching the export after Close.
                If Dialogo.ShowDialog(Me) <> DialogResult.OK Then
                    Close()
                    Return
                End If
                NomeFile = Dialogo.FileName
            End Using
        End If
        Esportazione = New ExportToExcel With {.ConfigurazioniSoftware = ConfigurazioniSoftware, .GridToExport = GridToExport}
        ' Esporta runs inside the Shown handler, so the progress events below fire while this call
        ' is still on the stack.
        Esportazione.Esporta(NomeFile)
    End Sub

    Private Sub Esportazione_IniziaElaborazione(MaxRecord As Integer) Handles Esportazione.IniziaElaborazione
        ' Maximum is the grid's row count, and ContinuaElaborazione fires once per row, so Value
        ' ends exactly at Maximum.
        ProgressExport.Maximum = MaxRecord
        ProgressExport.Value = 0
    End Sub

    Private Sub Esportazione_ContinuaElaborazione(ExecuteRecord As String) Handles Esportazione.ContinuaElaborazione
        ProgressExport.Value += 1
        lblInProcess.Text = ConfigurazioniSoftware.DescrizioniInLingua(1173) & " " & ExecuteRecord
        ' Refresh repaints the label at once, because the export keeps the UI thread busy and
        ' normal painting would wait until it finished.
        lblInProcess.Refresh()
    End Sub

    Private Sub Esportazione_ElaborazioneTerminata() Handles Esportazione.ElaborazioneTerminata
        ' This event is raised after SaveAs and before ShowWorkbook, so this window closes before
        ' the workbook appears.
        Close()
    End Sub

End Class
