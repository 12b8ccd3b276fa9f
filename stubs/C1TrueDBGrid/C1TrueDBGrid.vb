' Stand-in for ComponentOne True DBGrid (C1.Win.C1TrueDBGrid): the grid, a DataGridView in virtual mode over the bound list, columns bound by DataField, with C1's current-row Value/Text, add-new row, group footers, in-cell buttons, value translation (text or images), combo lists and C1's edit events.
Imports System.ComponentModel

Namespace C1.Win.C1TrueDBGrid

    Public Class C1TrueDBGrid
        Inherits DataGridView

        Public Event ButtonClick As EventHandler(Of ColEventArgs)
        Public Event BeforeColUpdate As EventHandler(Of BeforeColUpdateEventArgs)
        Public Event AfterColUpdate As EventHandler(Of ColEventArgs)
        Public Event AfterColEdit As EventHandler(Of ColEventArgs)
        Public Event FetchCellTips As EventHandler(Of FetchCellTipsEventArgs)
        ''' <summary>Raised for keys typed into the grid, also while a cell is being edited.</summary>
        Public Shadows Event KeyDown As KeyEventHandler
        Public Shadows Event KeyPress As KeyPressEventHandler

        Private _row As Integer, _old As Object = DBNull.Value, _updated, _ending, _allowSort, _allowAddNew As Boolean
        Private _marquee As MarqueeEnum, _dataView As DataViewEnum
        Private _source As Object, _list As IList, _props As PropertyDescriptorCollection
        ''' <summary>Values typed in the add-new row; the record is added to the list when the row is left or UpdateData runs.</summary>
        Private _pending As Dictionary(Of String, Object)
        ''' <summary>GroupBy view: grid row -> list row (the add-new row is _list.Count), or -(n+1) for the footer of _footers(n); Nothing when rows are the list's.</summary>
        Private _map As List(Of Integer), _footers As New List(Of KeyValuePair(Of C1DataColumn, List(Of Integer))), _bold As Font

        Public Sub New()
            VirtualMode = True ' cells read and write the bound list through CellValueNeeded/CellValuePushed
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            RowTemplate.Height = Font.Height + 2 ' the default row height follows the grid's font
            MultiSelect = False
            Columns = New C1DataColumnCollection(Me)
            GroupedColumns = New C1DataColumnCollection(Me, True)
            Splits = New SplitCollection(New Split(Me))
            Styles = New GridStyleCollection(Me)
            VScrollBar = New GridScrollBar(Me)
            HScrollBar = New GridScrollBar(Me)
        End Sub

        Public Shadows ReadOnly Property Columns As C1DataColumnCollection
        Public ReadOnly Property GroupedColumns As C1DataColumnCollection
        Public ReadOnly Property Splits As SplitCollection
        Public ReadOnly Property Styles As GridStyleCollection
        Public ReadOnly Property VScrollBar As GridScrollBar
        Public ReadOnly Property HScrollBar As GridScrollBar
        Public Property Caption As String = ""
        Public Property AllowColSelect As Boolean
        Public Property FlatStyle As FlatModeEnum
        ''' <summary>GroupBy: rows grouped by GroupedColumns, each group followed by a footer row with the grouped column's FooterText and the Sum aggregates; groups are always expanded.</summary>
        Public Property DataView As DataViewEnum
            Get
                Return _dataView
            End Get
            Set(value As DataViewEnum)
                _dataView = value : Sync()
            End Set
        End Property
        Public Property GroupByAreaVisible As Boolean
        Public Property CellTips As CellTipEnum
        Public Property TabAction As TabActionEnum
        Public Property AlternatingRows As Boolean
        Public Property AllowDelete As Boolean

        Friend ReadOnly Property GridColumns As DataGridViewColumnCollection
            Get
                Return MyBase.Columns
            End Get
        End Property

        ''' <summary>Shows an empty row after the data where a new record is typed.</summary>
        Public Property AllowAddNew As Boolean
            Get
                Return _allowAddNew
            End Get
            Set(value As Boolean)
                _allowAddNew = value : Sync()
            End Set
        End Property

        Public Property AllowSort As Boolean
            Get
                Return _allowSort
            End Get
            Set(value As Boolean)
                _allowSort = value
                For Each c As C1DataColumn In Columns
                    c.Inner.SortMode = If(value, DataGridViewColumnSortMode.Programmatic, DataGridViewColumnSortMode.NotSortable)
                Next
            End Set
        End Property

        Public Property RecordSelectors As Boolean
            Get
                Return RowHeadersVisible
            End Get
            Set(value As Boolean)
                RowHeadersVisible = value
            End Set
        End Property

        Public Property RowHeight As Integer
            Get
                Return RowTemplate.Height
            End Get
            Set(value As Integer)
                ' Only the row template changes, so rows the DataGridView has already made keep
                ' their old height until they are made again, as SetDataBinding does by setting
                ' the row count to zero. In True DBGrid a new RowHeight applies to every row at
                ' once.
                RowTemplate.Height = value
            End Set
        End Property

        Public Property MarqueeStyle As MarqueeEnum
            Get
                Return _marquee
            End Get
            Set(value As MarqueeEnum)
                _marquee = value
                SelectionMode = If(value = MarqueeEnum.HighlightRow, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.CellSelect)
            End Set
        End Property

        Public ReadOnly Property SelectionLength As Integer
            Get
                Dim tb As TextBoxBase = TryCast(EditingControl, TextBoxBase)
                Return If(tb Is Nothing, 0, tb.SelectionLength)
            End Get
        End Property

        Public Property EditActive As Boolean
            Get
                Return IsCurrentCellInEditMode
            End Get
            Set(value As Boolean)
                If value Then
                    BeginEdit(True)
                ElseIf IsCurrentCellInEditMode Then
                    EndEdit()
                End If
            End Set
        End Property

        ''' <summary>Current row: the position in the bound view.</summary>
        Public Property Row As Integer
            Get
                Return If(CurrentCell IsNot Nothing, ListRow(CurrentCell.RowIndex), _row)
            End Get
            Set(value As Integer)
                _row = value
                If _ending AndAlso IsHandleCreated Then
                    ' Setting Row while an edit is ending only posts the move for later. Until
                    ' that posted call runs, Row can still read the old position. In True DBGrid,
                    ' setting Row moves the current row at once.
                    BeginInvoke(New Action(Sub() Row = value)) ' not while an edit is ending
                    Return
                End If
                value = If(_map Is Nothing, value, _map.IndexOf(value))
                If value < 0 OrElse value >= Rows.Count Then Return
                Dim c As Integer = If(CurrentCell IsNot Nothing, CurrentCell.ColumnIndex, -1)
                If c < 0 OrElse Not GridColumns(c).Visible Then
                    Dim v As DataGridViewColumn = GridColumns.Cast(Of DataGridViewColumn).FirstOrDefault(Function(x) x.Visible)
                    c = If(v Is Nothing, -1, v.Index)
                End If
                If c >= 0 Then CurrentCell = Rows(value).Cells(c)
            End Set
        End Property

        ''' <summary>Current column: index into Columns.</summary>
        Public ReadOnly Property Col As Integer
            Get
                ' In this stub Col can only be read, and it is 0 when there is no current cell.
                ' True DBGrid also lets Col be set to move to another column.
                Return If(CurrentCell IsNot Nothing, CurrentCell.ColumnIndex, 0)
            End Get
        End Property

        ''' <summary>Data rows, without the add-new row.</summary>
        Public Shadows ReadOnly Property RowCount As Integer
            Get
                Return If(_list Is Nothing, 0, _list.Count)
            End Get
        End Property

        Public ReadOnly Property AddNewMode As AddNewModeEnum
            Get
                Return If(AddRowShown AndAlso Row = _list.Count, AddNewModeEnum.AddNewCurrent, AddNewModeEnum.NoAddNew)
            End Get
        End Property

        ''' <summary>The DataTable, DataView or list given to SetDataBinding; Nothing unbinds.</summary>
        Public Shadows Property DataSource As Object
            Get
                Return _source
            End Get
            Set(value As Object)
                SetDataBinding(value, "", True)
            End Set
        End Property

        ''' <summary>Binds a DataTable, DataView or list; the columns stay and bind by DataField.</summary>
        Public Sub SetDataBinding(dataSource As Object, dataMember As String, holdFields As Boolean)
            ' dataMember is used, but holdFields is ignored: the columns always stay and bind by
            ' DataField. In True DBGrid, a holdFields of False rebuilds the columns from the new
            ' data source.
            If IsCurrentCellInEditMode Then CancelEdit() : EndEdit()
            Dim bl As IBindingList = TryCast(_list, IBindingList)
            If bl IsNot Nothing Then RemoveHandler bl.ListChanged, AddressOf ListChanged
            _pending = Nothing
            _source = dataSource
            _list = If(dataSource Is Nothing, Nothing, TryCast(ListBindingHelper.GetList(dataSource, If(dataMember, "")), IList))
            bl = TryCast(_list, IBindingList)
            If bl IsNot Nothing Then AddHandler bl.ListChanged, AddressOf ListChanged
            _props = If(_list Is Nothing, Nothing, ListBindingHelper.GetListItemProperties(_list))
            If GridColumns.Count > 0 Then MyBase.RowCount = 0
            Sync()
        End Sub

        Private ReadOnly Property AddRowShown As Boolean
            Get
                Dim bl As IBindingList = TryCast(_list, IBindingList)
                Return _allowAddNew AndAlso bl IsNot Nothing AndAlso bl.AllowNew
            End Get
        End Property

        Private Sub ListChanged(sender As Object, e As ListChangedEventArgs)
            If IsDisposed Then Return
            If e.ListChangedType = ListChangedType.Reset OrElse e.ListChangedType >= ListChangedType.PropertyDescriptorAdded Then _props = ListBindingHelper.GetListItemProperties(_list)
            Sync()
        End Sub

        ''' <summary>Rows of the grid = records of the list (+ the add-new row); in GroupBy view grouped, with the group footers.</summary>
        Friend Sub Sync()
            _map = Nothing : _footers.Clear()
            If _dataView = DataViewEnum.GroupBy AndAlso GroupedColumns.Count > 0 AndAlso _list IsNot Nothing Then
                _map = New List(Of Integer)
                Group(Enumerable.Range(0, _list.Count), 0)
                If AddRowShown Then _map.Add(_list.Count)
            End If
            Dim n As Integer = If(_map Is Nothing, RowCount + If(AddRowShown, 1, 0), _map.Count)
            If GridColumns.Count > 0 AndAlso MyBase.RowCount <> n Then MyBase.RowCount = n
            Invalidate()
        End Sub

        ''' <summary>Groups by GroupedColumns(level), in ascending order of its values, each group followed by its footer.</summary>
        Private Sub Group(rows As IEnumerable(Of Integer), level As Integer)
            If level = GroupedColumns.Count Then _map.AddRange(rows) : Return
            Dim c As C1DataColumn = GroupedColumns(level)
            For Each g As IGrouping(Of Object, Integer) In rows.GroupBy(Function(r) GetCell(r, c)).OrderBy(Function(x) If(IsDBNull(x.Key), Nothing, x.Key))
                Group(g, level + 1)
                _footers.Add(New KeyValuePair(Of C1DataColumn, List(Of Integer))(c, g.ToList))
                _map.Add(-_footers.Count)
            Next
        End Sub

        ''' <summary>List row shown in grid row r; negative for a group footer.</summary>
        Private Function ListRow(r As Integer) As Integer
            Return If(_map Is Nothing OrElse r < 0 OrElse r >= _map.Count, r, _map(r))
        End Function

        ''' <summary>Cell of a footer row: FooterText under its grouped column, the group's sum under a Sum column.</summary>
        Private Function FooterCell(f As Integer, d As C1DataColumn) As Object
            Dim g As KeyValuePair(Of C1DataColumn, List(Of Integer)) = _footers(-f - 1)
            If d Is g.Key Then Return d.GroupInfo.FooterText
            ' Only Sum is computed here, so a footer cell under a column with any other aggregate
            ' stays empty. True DBGrid also fills in aggregates such as Count, Average, Min and
            ' Max.
            If d.Aggregate <> AggregateEnum.Sum Then Return DBNull.Value
            Return g.Value.Select(Function(r) GetCell(r, d)).Where(Function(v) Not IsDBNull(v)).Sum(Function(v) Convert.ToDecimal(v))
        End Function

        Private Function Prop(field As String) As PropertyDescriptor
            Return If(_props Is Nothing OrElse String.IsNullOrEmpty(field), Nothing, _props.Find(field, True))
        End Function

        Friend Function FieldType(field As String) As Type
            Dim p As PropertyDescriptor = Prop(field)
            Return If(p Is Nothing, Nothing, p.PropertyType)
        End Function

        ''' <summary>Value of a column in row n of the list (or of the add-new row); DBNull.Value when empty.</summary>
        Friend Function GetCell(row As Integer, d As C1DataColumn) As Object
            If _list Is Nothing OrElse row < 0 Then Return DBNull.Value
            If row < _list.Count Then
                Dim p As PropertyDescriptor = Prop(d.DataField)
                Return If(p Is Nothing, DBNull.Value, If(p.GetValue(_list(row)), DBNull.Value))
            End If
            Dim v As Object = Nothing
            If _pending IsNot Nothing AndAlso _pending.TryGetValue(d.DataField, v) Then Return v
            Return DBNull.Value
        End Function

        Friend Sub SetCell(row As Integer, d As C1DataColumn, v As Object)
            If _list Is Nothing OrElse row < 0 OrElse Equals(GetCell(row, d), v) Then Return
            If row < _list.Count Then
                Dim p As PropertyDescriptor = Prop(d.DataField)
                If p IsNot Nothing Then p.SetValue(_list(row), v)
            ElseIf row = _list.Count AndAlso AddRowShown AndAlso d.DataField <> "" Then
                If _pending Is Nothing Then _pending = New Dictionary(Of String, Object)
                _pending(d.DataField) = v
            End If
            If _map IsNot Nothing Then row = _map.IndexOf(row)
            If row >= 0 AndAlso row < Rows.Count Then InvalidateRow(row)
        End Sub

        ''' <summary>Adds the record typed in the add-new row to the list.</summary>
        Private Sub CommitPending()
            If _pending Is Nothing Then Return
            Dim values As Dictionary(Of String, Object) = _pending
            _pending = Nothing
            Dim item As Object = DirectCast(_list, IBindingList).AddNew()
            For Each kv As KeyValuePair(Of String, Object) In values
                Dim p As PropertyDescriptor = Prop(kv.Key)
                If p IsNot Nothing Then p.SetValue(item, kv.Value)
            Next
            Dim eo As IEditableObject = TryCast(item, IEditableObject)
            If eo IsNot Nothing Then eo.EndEdit()
            Dim ca As ICancelAddNew = TryCast(_list, ICancelAddNew)
            If ca IsNot Nothing Then ca.EndNew(_list.IndexOf(item))
            Sync()
        End Sub

        ''' <summary>Commits the cell being edited and a record typed in the add-new row.</summary>
        Public Sub UpdateData()
            If IsCurrentCellInEditMode Then EndEdit()
            CommitPending()
        End Sub

        Public Sub MoveLast()
            Row = RowCount - 1
        End Sub

        ''' <summary>Deletes the current row from the grid and from the data source.</summary>
        Public Sub Delete()
            Dim r As Integer = Row
            If IsCurrentCellInEditMode Then CancelEdit() : EndEdit()
            If r >= 0 AndAlso r < RowCount Then
                _list.RemoveAt(r)
            Else
                _pending = Nothing : Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' This is an empty body, because groups in this stub's GroupBy view are always laid out
        ''' expanded. In True DBGrid this call expands a collapsed group row.
        ''' </summary>
        Public Sub ExpandGroupRow(row As Integer)
        End Sub

        Protected Overrides Sub OnCellValueNeeded(e As DataGridViewCellValueEventArgs)
            Dim r As Integer = ListRow(e.RowIndex)
            If e.ColumnIndex < Columns.Count Then e.Value = If(r < 0, FooterCell(r, Columns(e.ColumnIndex)), GetCell(r, Columns(e.ColumnIndex)))
            MyBase.OnCellValueNeeded(e)
        End Sub

        Protected Overrides Sub OnCellValuePushed(e As DataGridViewCellValueEventArgs)
            If e.ColumnIndex < Columns.Count Then SetCell(ListRow(e.RowIndex), Columns(e.ColumnIndex), If(e.Value, DBNull.Value))
            MyBase.OnCellValuePushed(e)
        End Sub

        ' Leaving the add-new row adds its record (if not added yet), after the move has finished.
        Protected Overrides Sub OnCurrentCellChanged(e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            If _pending IsNot Nothing AndAlso Row <> RowCount Then
                If IsHandleCreated Then BeginInvoke(New Action(AddressOf CommitPending)) Else CommitPending()
            End If
        End Sub

        Protected Overrides Sub OnColumnHeaderMouseClick(e As DataGridViewCellMouseEventArgs)
            MyBase.OnColumnHeaderMouseClick(e)
            Dim bl As IBindingList = TryCast(_list, IBindingList)
            Dim p As PropertyDescriptor = If(e.ColumnIndex < Columns.Count, Prop(Columns(e.ColumnIndex).DataField), Nothing)
            If Not _allowSort OrElse bl Is Nothing OrElse Not bl.SupportsSorting OrElse p Is Nothing Then Return
            Dim asc As Boolean = bl.IsSorted AndAlso bl.SortProperty IsNot Nothing AndAlso bl.SortProperty.Name = p.Name AndAlso bl.SortDirection = ListSortDirection.Ascending
            bl.ApplySort(p, If(asc, ListSortDirection.Descending, ListSortDirection.Ascending))
        End Sub

        Friend Sub ApplyScrollBars()
            ScrollBars = If(VScrollBar.Style <> ScrollBarStyleEnum.None, ScrollBars.Vertical, ScrollBars.None) Or
                         If(HScrollBar.Style <> ScrollBarStyleEnum.None, ScrollBars.Horizontal, ScrollBars.None)
        End Sub

        Friend Function IsEditing(d As C1DataColumn) As Boolean
            Return IsCurrentCellInEditMode AndAlso EditingControl IsNot Nothing AndAlso CurrentCell IsNot Nothing AndAlso CurrentCell.ColumnIndex = d.Inner.Index
        End Function

        Friend Sub SetEditText(s As String)
            EditingControl.Text = s
            Dim t As TextBox = TryCast(EditingControl, TextBox)
            If t IsNot Nothing Then t.SelectAll()
            NotifyCurrentCellDirty(True)
        End Sub

        ''' <summary>Called when an edited cell is committed: raises BeforeColUpdate if the value changed and returns the value to store.</summary>
        Friend Function CommitCell(d As C1DataColumn) As Object
            Dim nv As Object = d.ToValue(EditingControl.Text)
            If Equals(nv, _old) Then Return _old
            Dim a As New BeforeColUpdateEventArgs(d.Display, _old)
            RaiseEvent BeforeColUpdate(Me, a)
            nv = d.ToValue(EditingControl.Text)
            Dim t As Type = FieldType(d.DataField)
            If a.Cancel OrElse (TypeOf nv Is String AndAlso t IsNot Nothing AndAlso t IsNot GetType(String) AndAlso t IsNot GetType(Object)) Then Return _old
            _updated = True
            Return nv
        End Function

        Protected Overrides Sub OnCellBeginEdit(e As DataGridViewCellCancelEventArgs)
            If ListRow(e.RowIndex) < 0 Then e.Cancel = True ' footers are not edited
            MyBase.OnCellBeginEdit(e)
            _old = GetCell(ListRow(e.RowIndex), Columns(e.ColumnIndex))
            _updated = False
        End Sub

        Protected Overrides Sub OnCellEndEdit(e As DataGridViewCellEventArgs)
            MyBase.OnCellEndEdit(e)
            If e.ColumnIndex < 0 OrElse e.ColumnIndex >= Columns.Count Then Return
            Dim a As New ColEventArgs(Columns(e.ColumnIndex).Display)
            _ending = True
            Try
                ' A value typed in the add-new row adds its record at once, as the grid does.
                If _updated Then CommitPending()
                If _updated Then
                    _updated = False
                    RaiseEvent AfterColUpdate(Me, a)
                End If
                RaiseEvent AfterColEdit(Me, a)
            Finally
                _ending = False
            End Try
        End Sub

        Protected Overrides Sub OnEditingControlShowing(e As DataGridViewEditingControlShowingEventArgs)
            MyBase.OnEditingControlShowing(e)
            RemoveHandler e.Control.KeyDown, AddressOf EditorKeyDown
            RemoveHandler e.Control.KeyPress, AddressOf EditorKeyPress
            AddHandler e.Control.KeyDown, AddressOf EditorKeyDown
            AddHandler e.Control.KeyPress, AddressOf EditorKeyPress
        End Sub

        Private Sub EditorKeyDown(sender As Object, e As KeyEventArgs)
            RaiseEvent KeyDown(Me, e)
        End Sub

        Private Sub EditorKeyPress(sender As Object, e As KeyPressEventArgs)
            RaiseEvent KeyPress(Me, e)
            If e.KeyChar = ChrW(0) Then e.Handled = True
        End Sub

        ' Keys that reach the grid while a cell is edited were already raised by the editor.
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If Not IsCurrentCellInEditMode Then RaiseEvent KeyDown(Me, e)
            MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            If Not IsCurrentCellInEditMode Then RaiseEvent KeyPress(Me, e)
            MyBase.OnKeyPress(e)
        End Sub

        Protected Overrides Sub OnCellClick(e As DataGridViewCellEventArgs)
            MyBase.OnCellClick(e)
            If ListRow(e.RowIndex) < 0 OrElse e.ColumnIndex < 0 OrElse e.ColumnIndex >= Columns.Count Then Return
            Dim d As C1DisplayColumn = Columns(e.ColumnIndex).Display
            If d.ButtonAlways OrElse d.ButtonText Then RaiseEvent ButtonClick(Me, New ColEventArgs(d))
        End Sub

        Protected Overrides Sub OnCellMouseEnter(e As DataGridViewCellEventArgs)
            If ListRow(e.RowIndex) >= 0 AndAlso e.ColumnIndex >= 0 AndAlso e.ColumnIndex < Columns.Count Then
                Dim a As New FetchCellTipsEventArgs(Columns(e.ColumnIndex).Display, ListRow(e.RowIndex))
                ' FetchCellTips is raised each time the mouse enters a data cell, whatever
                ' CellTips holds, whereas True DBGrid raises it only when CellTips asks for tips.
                ' A tip set here stays on the cell afterwards.
                RaiseEvent FetchCellTips(Me, a)
                If a.CellTip IsNot Nothing Then Rows(e.RowIndex).Cells(e.ColumnIndex).ToolTipText = a.CellTip
            End If
            MyBase.OnCellMouseEnter(e)
        End Sub

        Protected Overrides Sub OnCellFormatting(e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso e.ColumnIndex < Columns.Count Then
                Dim d As C1DataColumn = Columns(e.ColumnIndex)
                e.Value = d.Format(e.Value)
                e.FormattingApplied = True
                ' A column colour wins over the even/odd row colours.
                If Not d.Inner.DefaultCellStyle.BackColor.IsEmpty Then e.CellStyle.BackColor = d.Inner.DefaultCellStyle.BackColor
                If ListRow(e.RowIndex) < 0 Then
                    If _bold Is Nothing Then _bold = New Font(e.CellStyle.Font, FontStyle.Bold)
                    e.CellStyle.Font = _bold
                End If
            End If
            MyBase.OnCellFormatting(e)
        End Sub

        ' Translated images and button images are drawn in place of the text.
        Protected Overrides Sub OnCellPainting(e As DataGridViewCellPaintingEventArgs)
            MyBase.OnCellPainting(e)
            If e.Handled OrElse ListRow(e.RowIndex) < 0 OrElse e.ColumnIndex < 0 OrElse e.ColumnIndex >= Columns.Count Then Return
            Dim d As C1DataColumn = Columns(e.ColumnIndex)
            Dim img As Image = d.ImageAt(ListRow(e.RowIndex))
            If img Is Nothing Then Return
            e.Paint(e.CellBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.ContentForeground)
            Dim r As Rectangle = Rectangle.Inflate(e.CellBounds, -2, -2)
            If d.Display.ButtonAlways Then ControlPaint.DrawButton(e.Graphics, r, ButtonState.Normal)
            Dim k As Double = Math.Min(1, Math.Min((r.Width - 2) / img.Width, (r.Height - 2) / img.Height))
            Dim w As Integer = CInt(img.Width * k), h As Integer = CInt(img.Height * k)
            If w > 0 AndAlso h > 0 Then e.Graphics.DrawImage(img, r.X + (r.Width - w) \ 2, r.Y + (r.Height - h) \ 2, w, h)
            e.Handled = True
        End Sub

        Protected Overrides Sub OnDataError(displayErrorDialogIfNoHandler As Boolean, e As DataGridViewDataErrorEventArgs)
            e.ThrowException = False
        End Sub
    End Class

    ''' <summary>Cell of a C1 column: commits through C1TrueDBGrid.CommitCell and edits ValueItems lists in a combo.</summary>
    Friend Class C1Cell
        Inherits DataGridViewTextBoxCell

        Private ReadOnly Property Data As C1DataColumn
            Get
                Dim c As C1GridColumn = TryCast(OwningColumn, C1GridColumn)
                Return If(c Is Nothing, Nothing, c.Data)
            End Get
        End Property

        Public Overrides ReadOnly Property EditType As Type
            Get
                Dim d As C1DataColumn = Data
                Return If(d IsNot Nothing AndAlso d.ValueItems.Presentation <> PresentationEnum.Normal, GetType(C1ComboEditor), MyBase.EditType)
            End Get
        End Property

        Public Overrides Sub InitializeEditingControl(rowIndex As Integer, initialFormattedValue As Object, style As DataGridViewCellStyle)
            Dim cb As C1ComboEditor = TryCast(DataGridView.EditingControl, C1ComboEditor)
            If cb Is Nothing Then
                MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, style)
                Return
            End If
            Dim vi As ValueItems = Data.ValueItems
            cb.EditingControlDataGridView = DataGridView
            cb.EditingControlRowIndex = rowIndex
            cb.Font = style.Font
            cb.Items.Clear()
            cb.Sorted = vi.Presentation = PresentationEnum.SortedComboBox
            For Each i As ValueItem In vi.Values
                cb.Items.Add(vi.Shown(i))
            Next
            cb.Text = Convert.ToString(initialFormattedValue)
            cb.EditingControlValueChanged = False
        End Sub

        Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As TypeConverter, valueTypeConverter As TypeConverter) As Object
            Dim g As C1TrueDBGrid = TryCast(DataGridView, C1TrueDBGrid)
            If g Is Nothing OrElse Data Is Nothing OrElse g.EditingControl Is Nothing Then Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
            Return g.CommitCell(Data)
        End Function
    End Class

    ''' <summary>Drop-down editor of a column whose ValueItems.Presentation is a combo; free text is allowed.</summary>
    Friend Class C1ComboEditor
        Inherits ComboBox
        Implements IDataGridViewEditingControl

        Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged

        Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
            Get
                Return Text
            End Get
            Set(value As Object)
                Text = Convert.ToString(value)
            End Set
        End Property

        Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
            Get
                Return Cursors.Default
            End Get
        End Property

        Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
            Get
                Return False
            End Get
        End Property

        Public Sub ApplyCellStyleToEditingControl(style As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
            Font = style.Font
        End Sub

        Public Function EditingControlWantsInputKey(keyData As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Home, Keys.End, Keys.F4
                    Return True
            End Select
            Return Not dataGridViewWantsInputKey
        End Function

        Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
            Return Text
        End Function

        Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
            If selectAll Then Me.SelectAll()
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            EditingControlValueChanged = True
            If EditingControlDataGridView IsNot Nothing Then EditingControlDataGridView.NotifyCurrentCellDirty(True)
        End Sub
    End Class

End Namespace
