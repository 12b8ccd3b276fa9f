' Stand-in for DataDynamics.ActiveReports.ActiveReport3 (ActiveReports 3): the report base class, its sections, page
' settings and enums, and Run, which walks the DataSource, binds the controls, raises the report's and sections' events
' and lays the sections out on pages (a simple page model: sections stacked, a new page when one is full).
Imports System.ComponentModel
Imports System.Reflection

Namespace DDCssLib
    Public Class StyleSheetRule
        Public Sub New(css As String, name As String, Optional parent As String = Nothing)
        End Sub
    End Class
End Namespace

Namespace DataDynamics.ActiveReports

    Public Enum BorderLineStyle
        None
        Solid
    End Enum
    Public Enum NewPage
        None
        Before
        After
    End Enum
    Public Enum RepeatStyle
        None
        OnPage
    End Enum
    Public Enum ShapeType
        Rectangle
        Ellipse
        RoundRect
    End Enum
    Public Enum SizeModes
        Clip
        Stretch
        Zoom
    End Enum
    Public Enum SummaryFunc
        Sum
        Count
    End Enum
    Public Enum SummaryRunning
        None
        Group
        All
    End Enum
    Public Enum SummaryType
        None
        GrandTotal
        SubTotal
        PageCount
    End Enum
    Public Enum TextAlignment
        Left
        Right
        Center
        Justify
    End Enum
    Public Enum LineStyle
        Solid
        Dash
    End Enum

    Public Class Margins
        Public Property Top As Single = 1.0F
        Public Property Bottom As Single = 1.0F
        Public Property Left As Single = 1.0F
        Public Property Right As Single = 1.0F
    End Class

    Public Class PageSettings
        Public ReadOnly Property Margins As New Margins
        Public Property PaperWidth As Single = 8.5F
        Public Property PaperHeight As Single = 11.0F
    End Class

    Public Class SectionCollection
        Inherits List(Of Section)
    End Class

    Public Class StyleSheetCollection
        Inherits List(Of DDCssLib.StyleSheetRule)
    End Class

    Public MustInherit Class Section
        Public Event Format As EventHandler
        Public Event BeforePrint As EventHandler
        Public Event AfterPrint As EventHandler
        Public ReadOnly Property Controls As New ControlCollection
        Public Property Height As Single
        Public Property Name As String
        Public Property Visible As Boolean = True
        Public Property NewPage As NewPage
        ''' <summary>
        ''' ColumnSpacing is stored but never read, because this stub lays every section out in a
        ''' single column; ActiveReports can print the detail section in several columns spaced by
        ''' this value.
        ''' </summary>
        Public Property ColumnSpacing As Single
        Public Property CanShrink As Boolean
        Public Property KeepTogether As Boolean

        Friend Sub OnFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub
        Friend Sub OnBeforePrint()
            RaiseEvent BeforePrint(Me, EventArgs.Empty)
        End Sub
        Friend Sub OnAfterPrint()
            RaiseEvent AfterPrint(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class Detail
        Inherits Section
    End Class
    Public Class PageHeader
        Inherits Section
    End Class
    Public Class PageFooter
        Inherits Section
    End Class
    Public Class ReportHeader
        Inherits Section
    End Class
    Public Class ReportFooter
        Inherits Section
    End Class
    Public Class GroupFooter
        Inherits Section
    End Class
    Public Class GroupHeader
        Inherits Section
        Public Property DataField As String = ""
        Public Property RepeatStyle As RepeatStyle
    End Class

    Public Class ActiveReport3
        Inherits Component
        Implements ISupportInitialize

        Public Event ReportStart As EventHandler
        Public Event ReportEnd As EventHandler
        Public ReadOnly Property Sections As New SectionCollection
        Public ReadOnly Property PageSettings As New PageSettings
        Public ReadOnly Property StyleSheet As New StyleSheetCollection
        Public ReadOnly Property Document As New Document.Document
        Public Property PrintWidth As Single = 6.5F
        Public Property DataSource As Object
        Public Property MasterReport As Boolean = True
        Public Property Watermark As Image
        Public Property WatermarkSizeMode As SizeModes
        Friend CurrentPage As Integer

        Public ReadOnly Property PageNumber As Integer
            Get
                Return CurrentPage
            End Get
        End Property

        Public Shared Function CmToInch(cm As Double) As Single
            Return CSng(cm / 2.54)
        End Function

        Public Sub SetLicense(licenseKey As String)
        End Sub

        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Private Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>Renders the report into Document.Pages.</summary>
        Public Sub Run(Optional syncDocument As Boolean = False)
            Document.Pages.Clear()
            CurrentPage = 0
            RaiseEvent ReportStart(Me, EventArgs.Empty)
            Call New Engine(Me, False).Render()
            Dim count = Document.Pages.Count.ToString()
            For Each p In Document.Pages
                For Each it In p.Items
                    If it.Text IsNot Nothing Then it.Text = it.Text.Replace(Engine.PageCountMark, count)
                Next
            Next
            RaiseEvent ReportEnd(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Runs the report as a subreport: one band, no pages; PaperHeight of the result is its height.</summary>
        Friend Function RunBand() As Document.Page
            RaiseEvent ReportStart(Me, EventArgs.Empty)
            Dim e As New Engine(Me, True)
            e.Render()
            RaiseEvent ReportEnd(Me, EventArgs.Empty)
            Return e.Band
        End Function

        Friend Function Records() As IList
            Dim ds = If(TypeOf DataSource Is DataTable, CType(DataSource, DataTable).DefaultView, DataSource)
            If TypeOf ds Is IEnumerable AndAlso Not TypeOf ds Is String Then Return CType(ds, IEnumerable).Cast(Of Object)().ToList()
            Return New Object() {ds}
        End Function

        ''' <summary>A record's field: a DataRow column or an object's property/field, by name; DBNull and missing give Nothing.</summary>
        Friend Shared Function Field(rec As Object, name As String) As Object
            If String.IsNullOrEmpty(name) OrElse rec Is Nothing Then Return Nothing
            Dim v As Object = Nothing
            If TypeOf rec Is DataRowView Then rec = CType(rec, DataRowView).Row
            If TypeOf rec Is DataRow Then
                Dim r = CType(rec, DataRow)
                If r.Table.Columns.Contains(name) Then v = r(name)
            Else
                Const flags = BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase
                Dim p = rec.GetType().GetProperty(name, flags)
                Dim f = rec.GetType().GetField(name, flags)
                If p IsNot Nothing Then v = p.GetValue(rec) Else If f IsNot Nothing Then v = f.GetValue(rec)
            End If
            Return If(TypeOf v Is DBNull, Nothing, v)
        End Function
    End Class

    ''' <summary>One run of a report: groups, binding, summaries, events and page layout.</summary>
    Friend Class Engine
        Friend Const PageCountMark As String = ChrW(&HE000)
        Private Const Eps As Single = 0.001F
        Friend ReadOnly Band As New Document.Page With {.PaperHeight = 0}
        Private ReadOnly R As ActiveReport3, IsSub As Boolean
        Private ReadOnly Heads As List(Of GroupHeader), Foots As List(Of GroupFooter), Open As New List(Of GroupHeader)
        Private ReadOnly Sums As List(Of TextBox)
        Private Cur As Document.Page, Y As Single, Body, Pending As Boolean

        Friend Sub New(report As ActiveReport3, isSub As Boolean)
            R = report : Me.IsSub = isSub
            Heads = R.Sections.OfType(Of GroupHeader)().ToList()
            Foots = R.Sections.OfType(Of GroupFooter)().Reverse().ToList()
            Sums = R.Sections.SelectMany(Function(s) s.Controls).OfType(Of TextBox)().Where(Function(t) t.SummaryType <> SummaryType.None).ToList()
            Sums.ForEach(Sub(t) t.Total = 0)
        End Sub

        Private Function Find(Of T As Section)() As T
            Return R.Sections.OfType(Of T)().FirstOrDefault()
        End Function

        Friend Sub Render()
            Dim recs = R.Records(), keys(Heads.Count - 1) As Object
            Print(Find(Of ReportHeader)())
            For i = 0 To recs.Count - 1
                Dim level = If(i = 0, 0, -1)
                For h = 0 To Heads.Count - 1
                    If level < 0 AndAlso Not Equals(Key(h, recs(i)), keys(h)) Then level = h
                Next
                If i > 0 AndAlso level >= 0 Then CloseGroups(level)
                If level >= 0 Then
                    For Each t In Sums.Where(Function(s) s.SummaryType = SummaryType.SubTotal OrElse s.SummaryRunning = SummaryRunning.Group)
                        Dim g = Heads.FindIndex(Function(x) x.Name = t.SummaryGroup)
                        If g < 0 OrElse g >= level Then t.Total = 0
                    Next
                End If
                Bind(recs(i))
                If level >= 0 Then
                    For h = level To Heads.Count - 1
                        keys(h) = Key(h, recs(i))
                        Open.Add(Heads(h))
                        Print(Heads(h))
                    Next
                End If
                Print(Find(Of Detail)())
            Next
            If recs.Count > 0 Then CloseGroups(0)
            Print(Find(Of ReportFooter)())
            If IsSub Then Band.PaperHeight = Y : Return
            If Cur Is Nothing AndAlso R.Document.Pages.Count = 0 Then StartPage(Nothing)
            If Cur IsNot Nothing Then EndPage()
        End Sub

        Private Function Key(h As Integer, rec As Object) As Object
            Return ActiveReport3.Field(rec, Heads(h).DataField)
        End Function

        Private Sub CloseGroups(level As Integer)
            For h = Heads.Count - 1 To level Step -1
                Open.Remove(Heads(h))
                If h < Foots.Count Then Print(Foots(h))
            Next
        End Sub

        Private Sub Bind(rec As Object)
            For Each c In R.Sections.SelectMany(Function(s) s.Controls)
                Dim t = TryCast(c, TextBox)
                If t IsNot Nothing AndAlso t.SummaryType = SummaryType.PageCount Then Continue For
                If t IsNot Nothing AndAlso t.SummaryType <> SummaryType.None Then
                    Dim v = ActiveReport3.Field(rec, t.DataField)
                    If t.SummaryFunc = SummaryFunc.Count Then
                        If v IsNot Nothing Then t.Total += 1
                    ElseIf IsNumeric(v) Then
                        t.Total += CDbl(v)
                    End If
                    t.Value = t.Total
                ElseIf c.DataField <> "" Then
                    c.Bind(ActiveReport3.Field(rec, c.DataField))
                End If
            Next
        End Sub

        Private Function Bottom() As Single
            Dim pf = Find(Of PageFooter)()
            Return R.PageSettings.PaperHeight - R.PageSettings.Margins.Bottom - If(pf IsNot Nothing AndAlso pf.Visible, pf.Height, 0)
        End Function

        Private Sub Print(s As Section)
            If s Is Nothing Then Return
            s.OnFormat()
            If Not s.Visible Then Return
            If Not IsSub Then
                If s.NewPage = NewPage.Before AndAlso Body Then Pending = True
                If Pending AndAlso Cur IsNot Nothing Then EndPage()
                Pending = False
                If Cur Is Nothing Then StartPage(s)
            End If
            Dim h As Single, items = Lay(s, h)
            If Not IsSub AndAlso s.KeepTogether AndAlso Body AndAlso Y + h > Bottom() + Eps Then EndPage() : StartPage(s)
            Place(items, h)
            s.OnAfterPrint()
            If s.NewPage = NewPage.After Then Pending = True
        End Sub

        ''' <summary>Grows controls to their content, raises BeforePrint and draws the section (y relative to its top).</summary>
        Private Function Lay(s As Section, ByRef h As Single) As List(Of Document.PageItem)
            Dim grown As New List(Of Tuple(Of ARControl, Single, Single))
            For Each c In s.Controls.Where(Function(v) v.Visible).ToList()
                Dim need = c.Need()
                If need > c.Height Then grown.Add(Tuple.Create(c, c.Height, need)) : c.Height = need
            Next
            s.OnBeforePrint()
            Dim items As New List(Of Document.PageItem), x = If(IsSub, 0, R.PageSettings.Margins.Left)
            h = s.Height
            For Each c In s.Controls.Where(Function(v) v.Visible).ToList()
                c.Draw(items, x, 0)
                If grown.Any(Function(g) g.Item1 Is c) Then h = Math.Max(h, c.Top + c.Height)
            Next
            If s.CanShrink Then h = Math.Min(h, s.Controls.Where(Function(v) v.Visible).Select(Function(v) v.Top + v.Height).DefaultIfEmpty(0).Max())
            For Each g In grown.Where(Function(v) v.Item1.Height = v.Item3)
                g.Item1.Height = g.Item2
            Next
            Return items
        End Function

        ''' <summary>Puts a drawn section at Y; what does not fit goes on the next page(s).</summary>
        Private Sub Place(items As List(Of Document.PageItem), h As Single)
            Do
                Dim room = If(IsSub, Single.MaxValue, Bottom() - Y)
                If h <= room + Eps Then Put(items, Y) : Y += h : Body = True : Return
                Dim cut = room
                For Each it In items
                    If it.Bottom > room + Eps Then cut = Math.Min(cut, it.Top)
                Next
                If cut <= Eps AndAlso Not Body Then Put(items, Y) : Y += h : Body = True : Return
                cut = Math.Max(cut, 0)
                Put(items.Where(Function(it) it.Top < cut).ToList(), Y)
                items = items.Where(Function(it) it.Top >= cut).Select(Function(it) it.Moved(0, -cut)).ToList()
                h -= cut
                EndPage()
                StartPage(Nothing)
            Loop
        End Sub

        Private Sub Put(items As List(Of Document.PageItem), dy As Single)
            Dim target = If(IsSub, Band, Cur)
            For Each it In items
                target.Items.Add(it.Moved(0, dy))
            Next
        End Sub

        ''' <summary>Opens a page: watermark, page numbers, page header and the open group headers that repeat.</summary>
        Private Sub StartPage(s As Section)
            Dim ps = R.PageSettings
            Cur = New Document.Page With {.PaperWidth = ps.PaperWidth, .PaperHeight = ps.PaperHeight}
            R.Document.Pages.Add(Cur)
            R.CurrentPage += 1
            Y = ps.Margins.Top : Body = False
            ' The watermark is drawn zoomed for every size mode except Stretch, so Clip scales the
            ' image here. In ActiveReports, Clip shows the image at its own size and cuts it to
            ' the page.
            If R.Watermark IsNot Nothing Then Cur.Items.Add(New Document.PageItem With {.Kind = Document.ItemKind.Image, .W = ps.PaperWidth, .H = ps.PaperHeight, .Image = R.Watermark, .Zoom = R.WatermarkSizeMode <> SizeModes.Stretch})
            For Each t In Sums.Where(Function(x) x.SummaryType = SummaryType.PageCount)
                If t.SummaryRunning <> SummaryRunning.None Then t.Value = R.CurrentPage Else t.Text = PageCountMark
            Next
            Dim bands As New List(Of Section) From {Find(Of PageHeader)()}
            If Not TypeOf s Is GroupHeader Then bands.AddRange(Open.Where(Function(g) g.RepeatStyle = RepeatStyle.OnPage))
            For Each b In bands.Where(Function(x) x IsNot Nothing)
                b.OnFormat()
                If Not b.Visible Then Continue For
                Dim h As Single, items = Lay(b, h)
                Put(items, Y) : Y += h
                b.OnAfterPrint()
            Next
        End Sub

        Private Sub EndPage()
            Dim pf = Find(Of PageFooter)()
            If pf IsNot Nothing Then
                pf.OnFormat()
                If pf.Visible Then
                    Dim h As Single, items = Lay(pf, h)
                    Put(items, R.PageSettings.PaperHeight - R.PageSettings.Margins.Bottom - h)
                    pf.OnAfterPrint()
                End If
            End If
            Cur = Nothing
        End Sub
    End Class

End Namespace
