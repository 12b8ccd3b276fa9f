Imports Xunit
Imports ClosedXML.Excel
Imports Configurazioni

Public Class ExcelTests

    ''' <summary>A search form's grid: four shown columns, one hidden, bound to a DataView of Righe rows.</summary>
    Private Shared Function Griglia(ByVal Righe As Integer) As MyDataGrid
        Dim Tabella As New DataTable
        Tabella.Columns.Add("Codice", GetType(Integer))
        Tabella.Columns.Add("RagioneSociale", GetType(String))
        Tabella.Columns.Add("Importo", GetType(Double))
        Tabella.Columns.Add("Data", GetType(DateTime))
        Tabella.Columns.Add("Nascosta", GetType(String))
        ' Any positive count adds the same two rows; zero leaves the table with its five columns
        ' and no rows, which the empty-grid test relies on.
        If Righe > 0 Then
            Tabella.Rows.Add(7, "Rossi Srl", 1234.5, New DateTime(2023, 3, 15), "no")
            Tabella.Rows.Add(8, "Bianchi", 10.0, New DateTime(2024, 1, 2), "no")
        End If
        Dim Grid As New MyDataGrid With {.Dock = DockStyle.Fill}
        For Each Campo In {"Codice|Codice", "RagioneSociale|Ragione sociale", "Importo|Importo", "Data|Data", "Nascosta|Nascosta"}
            ' Le form nascondono una colonna con Visibile = False.
            Dim Colonna As New MyDataGridTextColumn With {.DataField = Campo.Split("|"c)(0), .Caption = Campo.Split("|"c)(1), .Visibile = Campo.Split("|"c)(0) <> "Nascosta"}
            Grid.Columns.Add(Colonna)
            ' The split's display column is what hides the column in the grid, so it is set from
            ' Visibile; the exported sheet is expected to follow this flag.
            Grid.Splits(0).DisplayColumns(Colonna).Visible = Colonna.Visibile
        Next
        Dim Finestra As New Form
        Finestra.Controls.Add(Grid)
        Finestra.Show()
        ' The grid is bound to the table's DefaultView only after the form is shown.
        Grid.SetDataBinding(Tabella.DefaultView, String.Empty, True)
        Return Grid
    End Function

    ''' <summary>Closes the workbook windows ShowWorkbook opened; returns how many there were.</summary>
    Private Shared Function ChiudiWorkbook() As Integer
        ' Only WorkbookDesigner windows are counted, so each test can assert how many workbooks
        ' the export opened before closing them.
        Dim Aperte = Application.OpenForms.OfType(Of SpreadsheetGear.Windows.Forms.WorkbookDesigner).ToList
        Aperte.ForEach(Sub(f) f.Close())
        Return Aperte.Count
    End Function

    <Fact>
    Public Sub ExportGridSalvaEMostraLeColonneVisibili()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Grid As MyDataGrid = Griglia(2)
        ConRisposta(DialogResult.Cancel, Sub() Call New Excel.ExportGrid With {.ConfigurazioniSoftware = cs, .GridToExport = Grid, .HasImmediateRun = True}.ShowDialog())
        Assert.Equal(1, ChiudiWorkbook())
        ' Assert.Single fails if the export left no .xlsx in the Doc folder, or more than one.
        Dim File As String = Assert.Single(IO.Directory.GetFiles(IO.Path.Combine(cs.MainDirectory, "Doc"), "*.xlsx"))
        Using Wb As New XLWorkbook(File)
            Dim Ws = Wb.Worksheet(1)
            ' Column 5 is the hidden one: its header cell is expected empty, so the hidden
            ' column's caption is not written.
            Assert.Equal({"Codice", "Ragione sociale", "Importo", "Data", ""}, Enumerable.Range(1, 5).Select(Function(c) Ws.Cell(1, c).GetString()))
            Assert.Equal(7.0, Ws.Cell(2, 1).GetDouble())
            Assert.Equal("Rossi Srl", Ws.Cell(2, 2).GetString())
            Assert.Equal(1234.5, Ws.Cell(2, 3).GetDouble())
            ' Dates are compared as short-date strings in the current culture, not as date values.
            Assert.Equal(New DateTime(2023, 3, 15).ToString("d"), Ws.Cell(2, 4).GetString())
            Assert.Equal(New DateTime(2024, 1, 2).ToString("d"), Ws.Cell(3, 4).GetString())
            ' The last used row is 3: one header row plus the two data rows.
            Assert.Equal(3, Ws.LastRowUsed().RowNumber())
        End Using
        Grid.FindForm().Close()
    End Sub

    <Fact>
    Public Sub GrigliaVuotaDaSoloIntestazioni()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Grid As MyDataGrid = Griglia(0)
        Dim File As String = IO.Path.Combine(cs.MainDirectory, "vuota.xlsx")
        Dim Esporta As New Excel.ExportToExcel With {.ConfigurazioniSoftware = cs, .GridToExport = Grid}
        ' Exporting straight to a path still opens one workbook window, which ChiudiWorkbook must
        ' find and close.
        Esporta.Esporta(File)
        Assert.Equal(1, ChiudiWorkbook())
        Using Wb As New XLWorkbook(File)
            Dim Ws = Wb.Worksheet(1)
            Assert.Equal("Importo", Ws.Cell(1, 3).GetString())
            ' With no data rows the header row is the last used row.
            Assert.Equal(1, Ws.LastRowUsed().RowNumber())
        End Using
        Grid.FindForm().Close()
    End Sub

End Class
