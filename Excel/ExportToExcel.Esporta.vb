Imports C1.Win.C1TrueDBGrid

Partial Public Class ExportToExcel

    ''' <summary>
    ''' Writes the grid's shown rows under the headers of its shown columns, saves the workbook
    ''' as NomeFile (.xlsx) and shows it. An empty grid gives the headers only.
    ''' </summary>
    Public Sub Esporta(ByVal NomeFile As String)
        Dim RigaCorrente As Integer = GridToExport.Row
        RaiseEvent IniziaElaborazione(GridToExport.RowCount)
        NuovoFoglio()
        For Riga As Integer = 0 To GridToExport.RowCount - 1
            ' Value and Text of the columns read the grid's current row.
            GridToExport.Row = Riga
            nColonna = 0
            For Each GridColumn As C1DataColumn In GridToExport.Columns
                If Esportata(GridColumn) Then
                    FormatText(GridColumn)
                    nColonna += 1
                End If
            Next
            nRiga += 1
            NumeroRigheEsportate += 1
            RaiseEvent ContinuaElaborazione(If(FieldElaborazione.Length > 0, CType(GridToExport.DataSource, DataView)(Riga)(FieldElaborazione).ToString, NumeroRigheEsportate.ToString))
        Next
        GridToExport.Row = RigaCorrente
        FormattaFoglio()
        Workbook.SaveAs(NomeFile)
        RaiseEvent ElaborazioneTerminata()
        ExcelFunctions.ShowWorkbook(Workbook, ConfigurazioniSoftware)
    End Sub

    ''' <summary>
    ''' Heading of one exported column, in row nRiga; columns hidden in the grid are skipped.
    ''' </summary>
    Private Sub IntestaColonna(ByVal GridColumn As C1DataColumn)
        If Not Esportata(GridColumn) Then Exit Sub
        With Worksheet
            ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.Format_Text)
            .Cells(nRiga, nColonna).Value = GridColumn.Caption
            ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.Font_Bold)
            ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.AlineamentoOrizzontale_Centrato)
            ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.Format_BordatoGrigio)
        End With
        nColonna += 1
    End Sub

    ''' <summary>
    ''' A column of the program's own is exported when it is Visibile (Utilita ExportArchivi lays
    ''' out its export this way); any other column when one of the grid's splits shows it.
    ''' </summary>
    Private Function Esportata(ByVal GridColumn As C1DataColumn) As Boolean
        ' Columns bound to no field (in-cell buttons) hold no data.
        If String.IsNullOrEmpty(GridColumn.DataField) Then Return False
        If TypeOf GridColumn Is Configurazioni.MyDataGridTextColumn Then Return CType(GridColumn, Configurazioni.MyDataGridTextColumn).Visibile
        For Each GridSplit As Split In GridToExport.Splits
            If GridSplit.DisplayColumns(GridColumn).Visible Then Return True
        Next
        Return False
    End Function

End Class
