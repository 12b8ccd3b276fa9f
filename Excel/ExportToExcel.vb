' Copies the rows of a C1 TrueDBGrid into SpreadsheetGear worksheets, starting a new sheet,
' filling cells and then formatting the sheet. NuovoFoglio starts each sheet: it finishes the
' previous one through FormattaFoglio, reuses or adds a worksheet, resets the row and column
' cursors, and writes the caption and column header rows. FormatText writes the current grid
' column's value at cell (nRiga, nColonna), choosing by the data type of the bound table column,
' but moves neither cursor, so the code that fills a row has to advance nColonna and nRiga itself.
' The methods share the cursors, Worksheet and the lists ColonneDaAdattare, RigheGroupingHeader
' and FotoRowsList, which FormattaFoglio reads to merge cells, set widths and set heights.
Imports C1.Win.C1TrueDBGrid
Imports C1.Win.C1TrueDBGrid.BaseGrid

Partial Public Class ExportToExcel
    Public Event IniziaElaborazione(ByVal MaxRecord As Integer)
    Public Event ContinuaElaborazione(ByVal ExecuteRecord As String)
    Public Event ElaborazioneTerminata()

    Public ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Private _FieldElaborazione As String = String.Empty
    ''' <summary>
    ''' Must be set before NuovoFoglio or FormatText runs, since both read its Splits, Caption,
    ''' Columns, DataView and DataSource without checking for Nothing.
    ''' </summary>
    Private _GridToExport As Configurazioni.MyDataGrid

    Public Property FieldElaborazione() As String
        Get
            Return _FieldElaborazione
        End Get
        Set(ByVal Value As String)
            _FieldElaborazione = Value
        End Set
    End Property

    Public Property GridToExport() As Configurazioni.MyDataGrid
        Get
            Return _GridToExport
        End Get
        Set(ByVal Value As Configurazioni.MyDataGrid)
            _GridToExport = Value
        End Set
    End Property

    Private NumeroRigheEsportate As Long = 0

    ''' <summary>
    ''' Created once per instance, so every sheet started by NuovoFoglio goes into this same
    ''' workbook.
    ''' </summary>
    Private ReadOnly Workbook As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook
    Private Worksheet As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' Number of sheets started so far; it also gives each sheet its name and its zero-based index.
    ''' </summary>
    Private nWorksheets As Integer
    Private nRiga As Integer
    Private nColonna As Integer
    Private ReadOnly ColonneDaAdattare As New System.Collections.Specialized.StringCollection

    ''' <summary>
    ''' Zero-based row indices that FormattaFoglio merges across the used width of the sheet.
    ''' </summary>
    Private ReadOnly RigheGroupingHeader As New System.Collections.Generic.List(Of Integer)
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
    ''' <summary>
    ''' Zero-based rows whose height FormattaFoglio raises to at least DimensioneImmagine; the list
    ''' is emptied after each sheet.
    ''' </summary>
    Private ReadOnly FotoRowsList As New System.Collections.Generic.List(Of Integer)
    Private Sub NuovoFoglio()

        ' On the first call there is no earlier sheet, so formatting is skipped; after that, each
        ' sheet is formatted only when the next one begins.
        If nWorksheets > 0 Then
            'Formatto il Foglio precedente  
            FormattaFoglio()
        End If

        nWorksheets += 1
        ' Existing sheets are reused by position before new ones are added: with nWorksheets 1 the
        ' sheet at index 0 is used.
        If nWorksheets > Workbook.Worksheets.Count Then
            Worksheet = Workbook.Worksheets.Add()
        Else
            Worksheet = Workbook.Worksheets(nWorksheets - 1)
        End If

        ' Sheets are named "1", "2", and so on, in the order they are started.
        Worksheet.Name = nWorksheets.ToString

        ' With more than one split, row 0 stays empty and output starts at row 1.
        If GridToExport.Splits.Count > 1 Then
            nRiga = 1
        Else
            nRiga = 0
        End If
        nColonna = 0
        ColonneDaAdattare.Clear()

        With Worksheet

            Dim GridColumn As C1.Win.C1TrueDBGrid.C1DataColumn
            ' Stampo l'eventuale Caption
            If GridToExport.Caption.Length > 0 Then
                ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.Format_Text)
                .Cells(nRiga, nColonna).Value = GridToExport.Caption
                ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.AlineamentoOrizzontale_Centrato)
                ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.Format_BordatoGrigio)

                ' *************************************
                ' *C1 GRIGLIA  GROUPED
                ' *GRUPPO DI TESTA
                ' *************************************
                ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.Font_Bold)
                ' A1-style addresses are 1-based while Cells is 0-based, hence nRiga + 1. The
                ' merge spans the exported columns: with nColonna 0, nRiga 0 and 5 exported columns
                ' this gives "A1:E1".
                .Range(ExcelFunctions.StringaColonna(nColonna) & (nRiga + 1).ToString & ":" & _
                            ExcelFunctions.StringaColonna(nColonna + GridToExport.Columns.Cast(Of C1DataColumn).Count(AddressOf Esportata) - 1) & (nRiga + 1).ToString).Merge()
                nRiga += 1
            End If

            ' In GroupBy view no header row is written and no row is used; otherwise one header
            ' row is written and the cursor moves below it.
            If GridToExport.DataView <> C1.Win.C1TrueDBGrid.DataViewEnum.GroupBy Then
                ' Intestazione Colonne
                For Each GridColumn In GridToExport.Columns
                    IntestaColonna(GridColumn)
                Next
                nRiga += 1
            End If

        End With
    End Sub

    ''' <summary>
    ''' Looks up the DataTable column through GridColumn.DataField. Types other than String, Double,
    ''' Integer, DateTime and Boolean get no value, only vertical centring.
    ''' </summary>
    Private Sub FormatText(ByVal GridColumn As C1.Win.C1TrueDBGrid.C1DataColumn)

        With Worksheet
            ' DataSource is cast to DataView, so a grid bound to any other kind of source makes
            ' this cast throw.
            If CType(GridToExport.DataSource, DataView).Table.Columns(GridColumn.DataField).DataType Is GetType(String) Then
                ' Stringa 
                If GridColumn.Value.ToString.Contains(Environment.NewLine) Then
                    ' 32767 is the Excel limit on characters in one cell; longer text is cut to
                    ' that length and then trimmed.
                    If GridColumn.Value.ToString.Length > 32767 Then
                        .Cells(nRiga, nColonna).Value = GridColumn.Value.ToString.Substring(0, 32767).Trim.Replace(Environment.NewLine, vbLf)
                    Else
                        .Cells(nRiga, nColonna).Value = GridColumn.Value.ToString.Replace(Environment.NewLine, vbLf)
                    End If
                    ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.ACapoAutomatico)
                    If Not ColonneDaAdattare.Contains("@" & nColonna & "@") Then
                        ColonneDaAdattare.Add("@" & nColonna & "@")
                    End If
                ElseIf GridColumn.Value.ToString.Length > 100 Then
                    If GridColumn.Value.ToString.Length > 32767 Then
                        .Cells(nRiga, nColonna).Value = GridColumn.Value.ToString.Substring(0, 32767).Trim.Replace(Environment.NewLine, vbLf)
                    Else
                        .Cells(nRiga, nColonna).Value = GridColumn.Value.ToString
                    End If
                    ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.ACapoAutomatico)
                    If Not ColonneDaAdattare.Contains("@" & nColonna & "@") Then
                        ColonneDaAdattare.Add("@" & nColonna & "@")
                    End If
                Else
                    ' The text format is set before the value so that short strings that look like
                    ' numbers or dates stay as typed.
                    ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.Format_Text)
                    .Cells(nRiga, nColonna).Value = GridColumn.Value
                End If
                ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.AlineamentoOrizzontale_Sinistra)

            ElseIf CType(GridToExport.DataSource, DataView).Table.Columns(GridColumn.DataField).DataType Is GetType(Double) _
                    OrElse CType(GridToExport.DataSource, DataView).Table.Columns(GridColumn.DataField).DataType Is GetType(Integer) Then
                ' Double - Intero
                If GridColumn.Value IsNot DBNull.Value Then
                    ' A null leaves the cell empty. With ValueItems.Translate, the grid's display
                    ' text is written instead of the raw number.
                    If GridColumn.ValueItems.Translate Then
                        .Cells(nRiga, nColonna).Value = GridColumn.Text
                    Else
                        .Cells(nRiga, nColonna).Value = GridColumn.Value
                    End If
                End If
                ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.AlineamentoOrizzontale_Destra)
            ElseIf CType(GridToExport.DataSource, DataView).Table.Columns(GridColumn.DataField).DataType Is GetType(DateTime) Then
                ' DataTime
                ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.Format_Text)
                ' Dates are written as text in the current culture's short-date pattern ("d"),
                ' with the time part dropped; translated values use the grid's display text
                ' instead.
                If GridColumn.Value IsNot DBNull.Value Then
                    If GridColumn.ValueItems.Translate Then
                        .Cells(nRiga, nColonna).Value = GridColumn.Text
                    Else
                        .Cells(nRiga, nColonna).Value = Convert.ToDateTime(GridColumn.Value.ToString).Date.ToString("d")
                    End If
                End If
                ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.AlineamentoOrizzontale_Destra)

            ElseIf CType(GridToExport.DataSource, DataView).Table.Columns(GridColumn.DataField).DataType Is GetType(Boolean) Then
                'Boolean  
                If GridColumn.Value Is DBNull.Value OrElse CBool(GridColumn.Value) = False Then
                    .Cells(nRiga, nColonna).Value = "-"
                Else
                    .Cells(nRiga, nColonna).Value = "X"
                End If
                ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.AlineamentoOrizzontale_Centrato)
            End If
            ExcelFunctions.FormatCell(.Cells(nRiga, nColonna), ExcelEnum.tFormat.AlineamentoVerticale_Centrato)
        End With

    End Sub

    Private ReadOnly ExcelFunctions As New FunzioniExcel
    Private ReadOnly ExcelEnum As ExcelEnum = New ExcelEnum

#Region "Formattazione Foglio"
    ''' <summary>
    ''' Smallest row height given to rows in FotoRowsList.
    ''' </summary>
    Private DimensioneImmagine As Integer = 250
    ''' <summary>
    ''' Width applied to column 0 when the sheet has any photo rows; it is 0 unless changed.
    ''' </summary>
    Private ColImageWidth As Integer = 0

    ''' <summary>
    ''' Order matters: merges come first, then columns are autofitted, then tracked columns get a
    ''' fixed width before rows are autofitted, so wrapped text grows in height against that width.
    ''' </summary>
    Private Sub FormattaFoglio()

        With Worksheet

            ' Riga Grouped
            For Each iRiga As Integer In RigheGroupingHeader
                ' Merges from column 0 through UsedRange.Columns.Count - 1. For example, a used
                ' range of 6 columns merges columns 0 to 5 of that row.
                .Cells(iRiga, 0, iRiga, .UsedRange.Columns.Count - 1).MergeCells = True
            Next

            'adatta alla Colonna
            .UsedRange.Columns.AutoFit()

            ' The fixed width of 80 overrides the autofit just done, and rows are autofitted only
            ' when some column was tracked.
            If ColonneDaAdattare.Count > 0 Then
                Dim C As Integer
                For C = 1 To nRiga
                    'Adatto le colonne che ho rilevato come DaAdattere
                    Dim S As String
                    Dim I As Integer
                    For Each S In ColonneDaAdattare
                        ' Strips the "@" markers: "@12@" gives Substring(1, 2) = "12", and so
                        ' column 12.
                        I = Integer.Parse(S.Substring(1, S.Length - 2))
                        .Cells(0, I).EntireColumn.ColumnWidth = 80
                    Next
                Next
                'adatta alla riga
                .UsedRange.Rows.AutoFit()
            End If

            'Ridimensiona Altezza righe Foto
            For Each iRow As Integer In FotoRowsList
                ' Only raises a height, never lowers it, so a row autofitted taller than
                ' DimensioneImmagine keeps its height.
                If .Range(iRow, 0).Rows.RowHeight < DimensioneImmagine Then .Range(iRow, 0).Rows.RowHeight = DimensioneImmagine
            Next
            If FotoRowsList.Count > 0 Then .Cells(0, 0).ColumnWidth = ColImageWidth

            ' Emptied so that photo rows from this sheet are not reapplied to the next one.
            FotoRowsList.Clear()
        End With

    End Sub
#End Region

End Class
