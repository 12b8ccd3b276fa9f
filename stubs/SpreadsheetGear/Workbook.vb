' Stand-in for SpreadsheetGear (workbook, worksheets, ranges, formats): hands the work on to ClosedXML, so workbooks are real .xlsx files.
Imports ClosedXML.Excel

Namespace SpreadsheetGear

    ''' <summary>
    ''' These enums hold only the members used here. SpreadsheetGear's enums also include, for
    ''' example, BorderWeight.Medium, BordersIndex.InsideHorizontal, LineStyle.Dash and VAlign.Top.
    ''' </summary>
    Public Enum BorderWeight
        Hairline
        Thin
        Thick
    End Enum

    Public Enum LineStyle
        Continous
        Dot
    End Enum

    Public Enum BordersIndex
        EdgeLeft
        EdgeTop
        EdgeBottom
        EdgeRight
        InsideVertical
    End Enum

    Public Enum HAlign
        Left
        Center
        Right
    End Enum

    Public Enum VAlign
        Center
    End Enum

    Public Enum Pattern
        Solid
    End Enum

    Public Class Factory
        Public Shared Function GetWorkbook() As IWorkbook
            Return New IWorkbook()
        End Function
    End Class

    Public Class IWorkbookSet
        Friend ReadOnly Workbook As IWorkbook
        Friend Sub New(workbook As IWorkbook)
            Me.Workbook = workbook
        End Sub
    End Class

    Public Class IWorkbook
        Friend ReadOnly Xl As New XLWorkbook()
        Friend ReadOnly WorkbookSet As IWorkbookSet
        Public ReadOnly Property Worksheets As IWorksheets

        Friend Sub New()
            WorkbookSet = New IWorkbookSet(Me)
            Worksheets = New IWorksheets(Xl)
            Worksheets.Add()
        End Sub

        Public Sub SaveAs(fileName As String)
            Xl.SaveAs(fileName)
        End Sub
    End Class

    Public Class IWorksheets
        Private ReadOnly Xl As XLWorkbook
        Friend Sub New(xl As XLWorkbook)
            Me.Xl = xl
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Xl.Worksheets.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As IWorksheet
            Get
                Return New IWorksheet(Xl.Worksheet(index + 1))
            End Get
        End Property

        Public Function Add() As IWorksheet
            Dim n = Xl.Worksheets.Count + 1
            While Xl.Worksheets.Contains("Sheet" & n)
                n += 1
            End While
            Return New IWorksheet(Xl.Worksheets.Add("Sheet" & n))
        End Function
    End Class

    Public Class IWorksheet
        Private ReadOnly Xl As IXLWorksheet
        Friend Sub New(xl As IXLWorksheet)
            Me.Xl = xl
        End Sub

        ''' <summary>
        ''' Write-only here, while SpreadsheetGear's IWorksheet.Name can also be read.
        ''' </summary>
        Public WriteOnly Property Name As String
            Set(value As String)
                Xl.Name = value
            End Set
        End Property

        Public ReadOnly Property Cells As IRange
            Get
                Return New IRange(Xl, 0, 0, XLHelper.MaxRowNumber - 1, XLHelper.MaxColumnNumber - 1)
            End Get
        End Property

        Public ReadOnly Property Range As IRange
            Get
                Return Cells
            End Get
        End Property

        Public ReadOnly Property UsedRange As IRange
            Get
                Dim u = Xl.RangeUsed()
                If u Is Nothing Then Return Cells(0, 0)
                Dim a = u.RangeAddress
                Return New IRange(Xl, a.FirstAddress.RowNumber - 1, a.FirstAddress.ColumnNumber - 1, a.LastAddress.RowNumber - 1, a.LastAddress.ColumnNumber - 1)
            End Get
        End Property
    End Class

    ''' <summary>A block of cells, rows 0-based inclusive R1..R2, columns C1..C2; Kind is "C" (cells), "R" (Rows) or "K" (Columns).</summary>
    Public Class IRange
        Friend ReadOnly Ws As IXLWorksheet
        Friend ReadOnly R1, C1, R2, C2 As Integer
        Private ReadOnly Kind As Char

        Friend Sub New(ws As IXLWorksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, Optional kind As Char = "C"c)
            Me.Ws = ws : Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2 : Me.Kind = kind
        End Sub

        Friend Function Part(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) As IXLRange
            Return Ws.Range(r1 + 1, c1 + 1, r2 + 1, c2 + 1)
        End Function

        Private ReadOnly Property Style As IXLStyle
            Get
                Return Part(R1, C1, R2, C2).Style
            End Get
        End Property

        Default Public ReadOnly Property Item(row As Integer, column As Integer) As IRange
            Get
                Return New IRange(Ws, R1 + row, C1 + column, R1 + row, C1 + column)
            End Get
        End Property

        Default Public ReadOnly Property Item(row1 As Integer, column1 As Integer, row2 As Integer, column2 As Integer) As IRange
            Get
                Return New IRange(Ws, R1 + row1, C1 + column1, R1 + row2, C1 + column2)
            End Get
        End Property

        Default Public ReadOnly Property Item(address As String) As IRange
            Get
                Dim a = Ws.Range(address).RangeAddress
                Return New IRange(Ws, a.FirstAddress.RowNumber - 1, a.FirstAddress.ColumnNumber - 1, a.LastAddress.RowNumber - 1, a.LastAddress.ColumnNumber - 1)
            End Get
        End Property

        ''' <summary>
        ''' Write-only, and one value goes into every cell of the range. SpreadsheetGear's
        ''' IRange.Value can also be read and spreads a two-dimensional object array over the cells,
        ''' which this setter does not.
        ''' </summary>
        Public WriteOnly Property Value As Object
            Set(value As Object)
                Dim v = XLCellValue.FromObject(If(value Is DBNull.Value, Nothing, value))
                For Each c In Part(R1, C1, R2, C2).Cells(False)
                    c.Value = v
                Next
            End Set
        End Property

        Public ReadOnly Property Rows As IRange
            Get
                Return New IRange(Ws, R1, C1, R2, C2, "R"c)
            End Get
        End Property

        Public ReadOnly Property Columns As IRange
            Get
                Return New IRange(Ws, R1, C1, R2, C2, "K"c)
            End Get
        End Property

        Public ReadOnly Property EntireColumn As IRange
            Get
                Return New IRange(Ws, 0, C1, XLHelper.MaxRowNumber - 1, C2)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                If Kind = "R"c Then Return R2 - R1 + 1
                If Kind = "K"c Then Return C2 - C1 + 1
                Return (R2 - R1 + 1) * (C2 - C1 + 1)
            End Get
        End Property

        Public ReadOnly Property Font As IFont
            Get
                Return New IFont(Style.Font)
            End Get
        End Property

        Public ReadOnly Property Interior As IInterior
            Get
                Return New IInterior(Style.Fill)
            End Get
        End Property

        Public ReadOnly Property Borders(index As BordersIndex) As IBorder
            Get
                Return New IBorder(Me, index)
            End Get
        End Property

        Public WriteOnly Property HorizontalAlignment As HAlign
            Set(value As HAlign)
                Style.Alignment.Horizontal = If(value = HAlign.Left, XLAlignmentHorizontalValues.Left, If(value = HAlign.Center, XLAlignmentHorizontalValues.Center, XLAlignmentHorizontalValues.Right))
            End Set
        End Property

        Public WriteOnly Property VerticalAlignment As VAlign
            Set(value As VAlign)
                ' The value is ignored and Center is always set, where SpreadsheetGear applies the
                ' alignment given.
                Style.Alignment.Vertical = XLAlignmentVerticalValues.Center
            End Set
        End Property

        Public WriteOnly Property NumberFormat As String
            Set(value As String)
                Style.NumberFormat.Format = value
            End Set
        End Property

        Public WriteOnly Property WrapText As Boolean
            Set(value As Boolean)
                Style.Alignment.WrapText = value
            End Set
        End Property

        Public WriteOnly Property ColumnWidth As Double
            Set(value As Double)
                Ws.Columns(C1 + 1, C2 + 1).Width = value
            End Set
        End Property

        Public Property RowHeight As Double
            Get
                Return Ws.Row(R1 + 1).Height
            End Get
            Set(value As Double)
                Ws.Rows(R1 + 1, R2 + 1).Height = value
            End Set
        End Property

        Public Sub AutoFit()
            If Kind = "R"c Then Ws.Rows(R1 + 1, R2 + 1).AdjustToContents() Else Ws.Columns(C1 + 1, C2 + 1).AdjustToContents()
        End Sub

        Public Sub Merge()
            Part(R1, C1, R2, C2).Merge()
        End Sub

        Public WriteOnly Property MergeCells As Boolean
            Set(value As Boolean)
                If value Then Merge() Else Part(R1, C1, R2, C2).Unmerge()
            End Set
        End Property
    End Class

    Public Class IFont
        Private ReadOnly Xl As IXLFont
        Friend Sub New(xl As IXLFont)
            Me.Xl = xl
        End Sub

        Public WriteOnly Property Bold As Boolean
            Set(value As Boolean)
                Xl.Bold = value
            End Set
        End Property

        Public WriteOnly Property Color As Color
            Set(value As Color)
                Xl.FontColor = XLColor.FromArgb(value.ToArgb())
            End Set
        End Property
    End Class

    Public Class IInterior
        Private ReadOnly Xl As IXLFill
        Friend Sub New(xl As IXLFill)
            Me.Xl = xl
        End Sub

        Public WriteOnly Property Color As Color
            Set(value As Color)
                Xl.BackgroundColor = XLColor.FromArgb(value.ToArgb())
            End Set
        End Property

        Public WriteOnly Property Pattern As Pattern
            Set(value As Pattern)
                ' The value is ignored and a solid fill is always set, where SpreadsheetGear
                ' applies the pattern given.
                Xl.PatternType = XLFillPatternValues.Solid
            End Set
        End Property
    End Class

    ''' <summary>One edge (or the inside verticals) of a range; line style and weight together give the xlsx border style.</summary>
    Public Class IBorder
        Private ReadOnly R As IRange, Index As BordersIndex
        Private _Style As SpreadsheetGear.LineStyle = SpreadsheetGear.LineStyle.Continous
        Private _Weight As SpreadsheetGear.BorderWeight = SpreadsheetGear.BorderWeight.Thin

        Friend Sub New(r As IRange, index As BordersIndex)
            Me.R = r : Me.Index = index
        End Sub

        ''' <summary>
        ''' Each setter here writes straight to the cells and none can be read back, while
        ''' SpreadsheetGear's IBorder properties can also be read.
        ''' </summary>
        Public WriteOnly Property LineStyle As SpreadsheetGear.LineStyle
            Set(value As SpreadsheetGear.LineStyle)
                _Style = value : Apply(Nothing)
            End Set
        End Property

        Public WriteOnly Property Weight As SpreadsheetGear.BorderWeight
            Set(value As SpreadsheetGear.BorderWeight)
                _Weight = value : Apply(Nothing)
            End Set
        End Property

        Public WriteOnly Property Color As Color
            Set(value As Color)
                Apply(XLColor.FromArgb(value.ToArgb()))
            End Set
        End Property

        ''' <summary>Sets the style (color Nothing) or the colour on the cells along this edge.</summary>
        Private Sub Apply(color As XLColor)
            Dim s = If(_Weight = SpreadsheetGear.BorderWeight.Thick, XLBorderStyleValues.Thick,
                    If(_Style = SpreadsheetGear.LineStyle.Dot, XLBorderStyleValues.Dotted,
                    If(_Weight = SpreadsheetGear.BorderWeight.Hairline, XLBorderStyleValues.Hair, XLBorderStyleValues.Thin)))
            Select Case Index
                Case BordersIndex.EdgeLeft
                    Dim b = R.Part(R.R1, R.C1, R.R2, R.C1).Style.Border
                    If color Is Nothing Then b.LeftBorder = s Else b.LeftBorderColor = color
                Case BordersIndex.EdgeRight
                    Dim b = R.Part(R.R1, R.C2, R.R2, R.C2).Style.Border
                    If color Is Nothing Then b.RightBorder = s Else b.RightBorderColor = color
                Case BordersIndex.EdgeTop
                    Dim b = R.Part(R.R1, R.C1, R.R1, R.C2).Style.Border
                    If color Is Nothing Then b.TopBorder = s Else b.TopBorderColor = color
                Case BordersIndex.EdgeBottom
                    Dim b = R.Part(R.R2, R.C1, R.R2, R.C2).Style.Border
                    If color Is Nothing Then b.BottomBorder = s Else b.BottomBorderColor = color
                Case BordersIndex.InsideVertical
                    For c = R.C1 To R.C2 - 1
                        Dim b = R.Part(R.R1, c, R.R2, c).Style.Border
                        If color Is Nothing Then b.RightBorder = s Else b.RightBorderColor = color
                    Next
            End Select
        End Sub
    End Class

End Namespace
