' Stand-in for SpreadsheetGear.Windows.Forms (WorkbookView, WorkbookDesigner): shows the workbook's cells in DataGridViews, one tab per sheet; the designer can save it as .xlsx.
Imports ClosedXML.Excel

Namespace SpreadsheetGear.Windows.Forms

    Public Class WorkbookView
        Inherits UserControl
        Private _Workbook As IWorkbook

        ''' <summary>
        ''' The sheets are copied as formatted text, keeping only bold, into read-only grids at the
        ''' moment this is set. Later changes to the workbook do not show, unlike SpreadsheetGear's
        ''' live, editable view.
        ''' </summary>
        Public WriteOnly Property ActiveWorkbook As IWorkbook
            Set(value As IWorkbook)
                _Workbook = value
                Controls.Clear()
                Controls.Add(SheetTabs(value.Xl))
            End Set
        End Property

        Public ReadOnly Property ActiveWorkbookSet As IWorkbookSet
            Get
                Return _Workbook.WorkbookSet
            End Get
        End Property

        Public Sub GetLock()
            Threading.Monitor.Enter(_Workbook.WorkbookSet)
        End Sub

        Public Sub ReleaseLock()
            Threading.Monitor.Exit(_Workbook.WorkbookSet)
        End Sub

        Private Shared Function SheetTabs(wb As XLWorkbook) As TabControl
            Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
            For Each ws In wb.Worksheets
                Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersWidth = 60}
                Dim bold As New Font(grid.Font, FontStyle.Bold)
                Dim used = ws.RangeUsed()
                If used IsNot Nothing Then
                    Dim lastRow = used.RangeAddress.LastAddress.RowNumber, lastCol = used.RangeAddress.LastAddress.ColumnNumber
                    For c = 1 To lastCol
                        grid.Columns.Add(XLHelper.GetColumnLetterFromNumber(c), XLHelper.GetColumnLetterFromNumber(c))
                    Next
                    grid.Rows.Add(lastRow)
                    For r = 1 To lastRow
                        grid.Rows(r - 1).HeaderCell.Value = r.ToString()
                        For c = 1 To lastCol
                            Dim cell = ws.Cell(r, c)
                            grid(c - 1, r - 1).Value = cell.GetFormattedString()
                            If cell.Style.Font.Bold Then grid(c - 1, r - 1).Style.Font = bold
                        Next
                    Next
                End If
                Dim page As New TabPage(ws.Name)
                page.Controls.Add(grid)
                tabs.TabPages.Add(page)
            Next
            Return tabs
        End Function
    End Class

    Public Class WorkbookDesigner
        Inherits Form

        ''' <summary>
        ''' Only the view and a save button, not SpreadsheetGear's full designer.
        ''' </summary>
        Public Sub New(workbookSet As IWorkbookSet)
            Dim save As New ToolStripButton("Salva con nome...")
            AddHandler save.Click, Sub()
                                       Using d As New SaveFileDialog With {.Filter = "Excel (*.xlsx)|*.xlsx", .DefaultExt = "xlsx"}
                                           If d.ShowDialog(Me) = DialogResult.OK Then workbookSet.Workbook.SaveAs(d.FileName)
                                       End Using
                                   End Sub
            Controls.Add(New WorkbookView With {.Dock = DockStyle.Fill, .ActiveWorkbook = workbookSet.Workbook})
            Dim bar As New ToolStrip()
            bar.Items.Add(save)
            Controls.Add(bar)
            Size = New Size(900, 600)
        End Sub
    End Class

End Namespace
