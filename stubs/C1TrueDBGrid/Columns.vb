' Stand-in for ComponentOne True DBGrid (C1.Win.C1TrueDBGrid): data columns, display columns, splits, styles, value items, enums and event arguments.
Imports System.Collections.ObjectModel
Imports System.Globalization

Namespace C1.Win.C1TrueDBGrid

    ''' <summary>
    ''' Imitates the column side of a grid library on top of the Windows Forms DataGridView. Each
    ''' C1DataColumn owns a hidden C1GridColumn, which the owning collection inserts into the grid's
    ''' columns. Its C1DisplayColumn and Style objects write straight through to that column's
    ''' visibility, width, read-only flag and DataGridViewCellStyle. Column values are read and
    ''' written on the grid's current row through GetCell and SetCell, or through the editing
    ''' control's text while that column is being edited, and a column not yet in a grid keeps its
    ''' value in a private field. ValueItems translate stored values to display text or images and
    ''' back, matching items by their string form. NumberFormat is applied only to values that are
    ''' IFormattable. Adding a column and changing the grouped list both call the grid's Sync.
    ''' </summary>
    Public Enum AddNewModeEnum
        NoAddNew
        AddNewCurrent
    End Enum
    Public Enum AggregateEnum
        Sum = 1
    End Enum
    Public Enum AlignHorzEnum
        Near
        Center
        Far
    End Enum
    Public Enum AlignVertEnum
        Top
        Center
    End Enum
    Public Enum CellTipEnum
        Floating = 1
    End Enum
    Public Enum DataViewEnum
        Normal
        GroupBy
    End Enum
    Public Enum FlatModeEnum
        Flat = 1
    End Enum
    Public Enum GroupPositionEnum
        HeaderAndFooter
        TopFooter
    End Enum
    Public Enum MarqueeEnum
        DottedCellBorder
        HighlightRow
    End Enum
    Public Enum PresentationEnum
        Normal
        ComboBox
        SortedComboBox
    End Enum
    Public Enum ScrollBarStyleEnum
        None
        Automatic
        Standard
    End Enum
    Public Enum TabActionEnum
        GridNavigation = 1
    End Enum

    Public Class ValueItem
        Public Property Value As Object
        Public Property DisplayValue As Object
    End Class

    Public Class ValueItemCollection
        Inherits Collection(Of ValueItem)
    End Class

    ''' <summary>Value to display translation (text or image) and the combo list of a column.</summary>
    Public Class ValueItems
        Public ReadOnly Property Values As New ValueItemCollection
        Public Property Translate As Boolean
        Public Property Presentation As PresentationEnum

        Friend Function Find(v As Object) As ValueItem
            Dim s As String = If(v Is Nothing OrElse IsDBNull(v), "", Convert.ToString(v))
            Return Values.FirstOrDefault(Function(i) Convert.ToString(i.Value) = s)
        End Function
        Friend Function Shown(i As ValueItem) As String
            Return If(Translate AndAlso TypeOf i.DisplayValue Is String, CStr(i.DisplayValue), Convert.ToString(i.Value))
        End Function
    End Class

    Public Class GroupInfo
        Public Property Position As GroupPositionEnum
        Public Property FooterText As String = ""
        Public Property HeaderText As String = ""
    End Class

    ''' <summary>A C1 style over a DataGridViewCellStyle (cells, header or rows).</summary>
    Public Class Style
        Friend ReadOnly Cs As DataGridViewCellStyle
        Private _h As AlignHorzEnum, _v As AlignVertEnum = AlignVertEnum.Center
        Friend Sub New(cs As DataGridViewCellStyle)
            Me.Cs = cs
        End Sub
        Public Property ForegroundImage As Image
        Public Property BackColor As Color
            Get
                Return Cs.BackColor
            End Get
            Set(value As Color)
                Cs.BackColor = value
            End Set
        End Property
        Public Property ForeColor As Color
            Get
                Return Cs.ForeColor
            End Get
            Set(value As Color)
                Cs.ForeColor = value
            End Set
        End Property
        Public Property HorizontalAlignment As AlignHorzEnum
            Get
                Return _h
            End Get
            Set(value As AlignHorzEnum)
                _h = value : Align()
            End Set
        End Property
        Public Property VerticalAlignment As AlignVertEnum
            Get
                Return _v
            End Get
            Set(value As AlignVertEnum)
                _v = value : Align()
            End Set
        End Property
        Private Sub Align()
            Cs.Alignment = CType((1 << _h) << (4 * _v), DataGridViewContentAlignment)
        End Sub
    End Class

    Public Class GridStyleCollection
        Private ReadOnly _g As C1TrueDBGrid, _d As New Dictionary(Of String, Style)
        Friend Sub New(g As C1TrueDBGrid)
            _g = g
        End Sub
        ''' <summary>"EvenRow"/"OddRow" are the grid's row and alternating-row styles.</summary>
        Default Public ReadOnly Property Item(name As String) As Style
            Get
                If Not _d.ContainsKey(name) Then
                    _d(name) = New Style(If(name = "EvenRow", _g.RowsDefaultCellStyle, If(name = "OddRow", _g.AlternatingRowsDefaultCellStyle, New DataGridViewCellStyle)))
                End If
                Return _d(name)
            End Get
        End Property
    End Class

    Public Class GridScrollBar
        Private ReadOnly _g As C1TrueDBGrid
        Private _s As ScrollBarStyleEnum = ScrollBarStyleEnum.Automatic
        Friend Sub New(g As C1TrueDBGrid)
            _g = g
        End Sub
        Public Property Style As ScrollBarStyleEnum
            Get
                Return _s
            End Get
            Set(value As ScrollBarStyleEnum)
                _s = value : _g.ApplyScrollBars()
            End Set
        End Property
    End Class

    ''' <summary>The DataGridView column behind a C1DataColumn; its cells are C1Cell.</summary>
    Friend Class C1GridColumn
        Inherits DataGridViewColumn
        Friend Data As C1DataColumn
        Public Sub New()
            MyBase.New(New C1Cell)
        End Sub
    End Class

    ''' <summary>A grid column, bound to the data by DataField; Value/Text work on the current row.</summary>
    Public Class C1DataColumn
        Friend Grid As C1TrueDBGrid
        Friend ReadOnly Inner As New C1GridColumn With {.Visible = False, .MinimumWidth = 2, .SortMode = DataGridViewColumnSortMode.NotSortable}
        Friend ReadOnly Display As C1DisplayColumn
        Private _field As String = "", _format As String = "", _value As Object = DBNull.Value

        Public Sub New()
            Inner.Data = Me
            Display = New C1DisplayColumn(Me)
        End Sub

        Public ReadOnly Property ValueItems As New ValueItems
        Public ReadOnly Property GroupInfo As New GroupInfo
        Public Property Aggregate As AggregateEnum
        Public Property EnableDateTimeEditor As Boolean

        Public Property Caption As String
            Get
                Return Inner.HeaderText
            End Get
            Set(value As String)
                Inner.HeaderText = If(value, "")
            End Set
        End Property

        Public Property DataField As String
            Get
                Return _field
            End Get
            Set(value As String)
                _field = If(value, "")
            End Set
        End Property

        ''' <summary>C1 named formats ("Short Date") or .NET format strings.</summary>
        Public Property NumberFormat As String
            Get
                Return _format
            End Get
            Set(value As String)
                _format = If(value, "")
            End Set
        End Property

        Public Property Value As Object
            Get
                If Grid Is Nothing Then Return _value
                If Grid.IsEditing(Me) Then Return ToValue(Grid.EditingControl.Text)
                Return Grid.GetCell(Grid.Row, Me)
            End Get
            Set(v As Object)
                If v Is Nothing Then v = DBNull.Value
                If Grid Is Nothing Then
                    _value = v
                ElseIf Grid.IsEditing(Me) Then
                    Grid.SetEditText(Format(v))
                Else
                    Grid.SetCell(Grid.Row, Me, v)
                End If
            End Set
        End Property

        Public Property Text As String
            Get
                If Grid IsNot Nothing AndAlso Grid.IsEditing(Me) Then Return Grid.EditingControl.Text
                Return Format(Value)
            End Get
            Set(v As String)
                If Grid IsNot Nothing AndAlso Grid.IsEditing(Me) Then Grid.SetEditText(v) Else Value = ToValue(v)
            End Set
        End Property

        ''' <summary>Value of row n of the bound view; DBNull.Value for an empty cell or a row out of range.</summary>
        Public Function CellValue(row As Integer) As Object
            Return If(Grid Is Nothing, DBNull.Value, Grid.GetCell(row, Me))
        End Function

        Public Function CellText(row As Integer) As String
            Return Format(CellValue(row))
        End Function

        Public Sub Refresh()
            If Grid IsNot Nothing AndAlso Inner.Index >= 0 Then Grid.InvalidateColumn(Inner.Index)
        End Sub

        ''' <summary>Display text: the ValueItems translation, else the value with NumberFormat.</summary>
        Friend Function Format(v As Object) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            If ValueItems.Translate Then
                Dim i As ValueItem = ValueItems.Find(v)
                If i IsNot Nothing AndAlso TypeOf i.DisplayValue Is String Then Return CStr(i.DisplayValue)
            End If
            Dim f As String = If(_format = "Short Date", "d", If(_format = "@", "", _format))
            If f.Length > 0 AndAlso TypeOf v Is IFormattable Then Return DirectCast(v, IFormattable).ToString(f, Nothing)
            Return Convert.ToString(v)
        End Function

        ''' <summary>Image shown in a cell of row n: a translated image value, else the button image.</summary>
        Friend Function ImageAt(row As Integer) As Image
            If ValueItems.Translate Then
                Dim i As ValueItem = ValueItems.Find(CellValue(row))
                If i IsNot Nothing AndAlso TypeOf i.DisplayValue Is Image Then Return DirectCast(i.DisplayValue, Image)
            End If
            Return Display.Style.ForegroundImage
        End Function

        ''' <summary>Typed text back to a value of the field's type: translated text to its item's value, "" to DBNull; text that doesn't convert stays a String.</summary>
        Friend Function ToValue(text As String) As Object
            If ValueItems.Translate Then
                Dim i As ValueItem = ValueItems.Values.FirstOrDefault(Function(x) TypeOf x.DisplayValue Is String AndAlso CStr(x.DisplayValue) = text)
                If i IsNot Nothing Then text = Convert.ToString(i.Value)
            End If
            If String.IsNullOrWhiteSpace(text) Then Return DBNull.Value
            Dim t As Type = If(Grid Is Nothing, Nothing, Grid.FieldType(_field))
            If t Is Nothing OrElse t Is GetType(String) OrElse t Is GetType(Object) Then Return text
            Try
                Return Convert.ChangeType(text, t, CultureInfo.CurrentCulture)
            Catch ex As Exception
                Return text
            End Try
        End Function
    End Class

    ''' <summary>Layout of a column in split 0; wraps the DataGridView column.</summary>
    Public Class C1DisplayColumn
        Private ReadOnly _d As C1DataColumn
        Private _locked, _buttonAlways, _buttonText As Boolean
        Friend Sub New(d As C1DataColumn)
            _d = d
            Style = New Style(d.Inner.DefaultCellStyle)
            HeadingStyle = New Style(d.Inner.HeaderCell.Style)
        End Sub
        Public ReadOnly Property DataColumn As C1DataColumn
            Get
                Return _d
            End Get
        End Property
        Public ReadOnly Property Style As Style
        Public ReadOnly Property HeadingStyle As Style
        Public Property AutoDropDown As Boolean
        Public Property Locked As Boolean
            Get
                Return _locked
            End Get
            Set(value As Boolean)
                _locked = value : ReadOnlyCells()
            End Set
        End Property
        ''' <summary>The cell is a button in every row: a click raises ButtonClick.</summary>
        Public Property ButtonAlways As Boolean
            Get
                Return _buttonAlways
            End Get
            Set(value As Boolean)
                _buttonAlways = value : ReadOnlyCells()
            End Set
        End Property
        ''' <summary>The cell text is a button: a click raises ButtonClick.</summary>
        Public Property ButtonText As Boolean
            Get
                Return _buttonText
            End Get
            Set(value As Boolean)
                _buttonText = value : ReadOnlyCells()
            End Set
        End Property
        Private Sub ReadOnlyCells()
            _d.Inner.ReadOnly = _locked OrElse _buttonAlways OrElse _buttonText
        End Sub
        Public Property Visible As Boolean
            Get
                Return _d.Inner.Visible
            End Get
            Set(value As Boolean)
                _d.Inner.Visible = value
            End Set
        End Property
        Public Property Width As Integer
            Get
                Return _d.Inner.Width
            End Get
            Set(value As Integer)
                _d.Inner.Width = Math.Max(value, _d.Inner.MinimumWidth)
            End Set
        End Property
        Public Property AllowSizing As Boolean
            Get
                Return _d.Inner.Resizable <> DataGridViewTriState.False
            End Get
            Set(value As Boolean)
                _d.Inner.Resizable = If(value, DataGridViewTriState.True, DataGridViewTriState.False)
            End Set
        End Property
    End Class

    Public Class C1DataColumnCollection
        Inherits Collection(Of C1DataColumn)
        Private ReadOnly _g As C1TrueDBGrid, _grouped As Boolean
        ''' <summary>grouped: the grid's GroupedColumns, a list whose changes regroup the grid's rows.</summary>
        Friend Sub New(g As C1TrueDBGrid, Optional grouped As Boolean = False)
            _g = g : _grouped = grouped
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As C1DataColumn)
            MyBase.InsertItem(index, item)
            If _grouped Then _g.Sync() : Return
            item.Grid = _g
            item.Inner.SortMode = If(_g.AllowSort, DataGridViewColumnSortMode.Programmatic, DataGridViewColumnSortMode.NotSortable)
            _g.GridColumns.Insert(index, item.Inner)
            _g.Sync()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            If Not _grouped Then _g.GridColumns.Remove(Me(index).Inner) : Me(index).Grid = Nothing
            MyBase.RemoveItem(index)
            If _grouped Then _g.Sync()
        End Sub
        Protected Overrides Sub ClearItems()
            While Count > 0
                RemoveItem(Count - 1)
            End While
            MyBase.ClearItems()
        End Sub
    End Class

    Public Class C1DisplayColumnCollection
        Implements IEnumerable(Of C1DisplayColumn)
        Private ReadOnly _g As C1TrueDBGrid
        Friend Sub New(g As C1TrueDBGrid)
            _g = g
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As C1DisplayColumn
            Get
                Return _g.Columns(index).Display
            End Get
        End Property
        Default Public ReadOnly Property Item(column As C1DataColumn) As C1DisplayColumn
            Get
                Return column.Display
            End Get
        End Property
        ''' <summary>By caption or DataField.</summary>
        Default Public ReadOnly Property Item(name As String) As C1DisplayColumn
            Get
                Return _g.Columns.First(Function(c) c.Caption = name OrElse c.DataField = name).Display
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return _g.Columns.Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of C1DisplayColumn) Implements IEnumerable(Of C1DisplayColumn).GetEnumerator
            Return _g.Columns.Select(Function(c) c.Display).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>The grid has a single split.</summary>
    Public Class Split
        Private ReadOnly _g As C1TrueDBGrid
        Friend Sub New(g As C1TrueDBGrid)
            _g = g
            DisplayColumns = New C1DisplayColumnCollection(g)
        End Sub
        Public ReadOnly Property DisplayColumns As C1DisplayColumnCollection
        Public Property CaptionHeight As Integer
        Public Property SplitSize As Integer
        Public Property ColumnCaptionHeight As Integer
            Get
                Return _g.ColumnHeadersHeight
            End Get
            Set(value As Integer)
                _g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.EnableResizing
                _g.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True
                _g.ColumnHeadersHeight = Math.Max(value, 18)
            End Set
        End Property
    End Class

    Public Class SplitCollection
        Inherits ReadOnlyCollection(Of Split)
        ''' <summary>
        ''' The collection is fixed to the single split given to its constructor, so splits cannot
        ''' be added or removed, unlike the library, whose grid can be divided into several splits.
        ''' </summary>
        Friend Sub New(s As Split)
            MyBase.New({s})
        End Sub
    End Class

    Public Class ColEventArgs
        Inherits EventArgs
        Public Sub New(column As C1DisplayColumn)
            Me.Column = column
        End Sub
        Public ReadOnly Property Column As C1DisplayColumn
    End Class

    Public Class BeforeColUpdateEventArgs
        Inherits ColEventArgs
        Public Sub New(column As C1DisplayColumn, oldValue As Object)
            MyBase.New(column)
            Me.OldValue = oldValue
        End Sub
        Public ReadOnly Property OldValue As Object
        Public Property Cancel As Boolean
    End Class

    Public Class FetchCellTipsEventArgs
        Inherits EventArgs
        Public Sub New(column As C1DisplayColumn, row As Integer)
            Me.Column = column : Me.Row = row
        End Sub
        Public ReadOnly Property Column As C1DisplayColumn
        Public ReadOnly Property Row As Integer
        Public Property CellTip As String
    End Class

End Namespace
