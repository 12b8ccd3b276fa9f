' Stand-in for DataDynamics.ActiveReports.Viewer.Viewer and its toolbar (ActiveReports 3): a control that shows the
' rendered pages one at a time, with a toolbar (print, previous, next, plus the tools the program adds) raising ToolClick.
Imports WinForms = System.Windows.Forms

Namespace DataDynamics.ActiveReports.Toolbar

    Public Enum ButtonStyle
        Text
        Image
        TextAndImage
    End Enum

    Public Class Button
        Public Property Caption As String
        Public Property ButtonStyle As ButtonStyle = ButtonStyle.TextAndImage
        Public Property Id As Integer
        Public Property ImageIndex As Integer = -1
    End Class

    Public Class Separator
    End Class

    Public Class ToolClickEventArgs
        Inherits EventArgs
        Public ReadOnly Property Tool As Object

        Public Sub New(tool As Object)
            Me.Tool = tool
        End Sub
    End Class

    Public Class Toolbar
        Friend ReadOnly Strip As New WinForms.ToolStrip With {.Dock = WinForms.DockStyle.Top, .CanOverflow = False}
        Public ReadOnly Property Images As New WinForms.ImageList
        Public ReadOnly Property Tools As New ToolsCollection(Me)
        Friend Clicked As Action(Of Object)

        Friend Sub New()
            Strip.ImageList = Images
        End Sub
    End Class

    ''' <summary>The toolbar's tools; each added Button or Separator appears on the toolbar.</summary>
    Public Class ToolsCollection
        Inherits ObjectModel.Collection(Of Object)
        Private ReadOnly _bar As Toolbar

        Friend Sub New(bar As Toolbar)
            _bar = bar
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As Object)
            MyBase.InsertItem(index, item)
            Dim b = TryCast(item, Button)
            If b Is Nothing Then _bar.Strip.Items.Insert(index, New WinForms.ToolStripSeparator) : Return
            ' A button styled Text still gets ImageAndText here, so it shows its image when
            ' ImageIndex is set, and only Image with an image index shows the picture alone. In
            ' ActiveReports the Text style shows the caption alone.
            Dim t As New WinForms.ToolStripButton(b.Caption) With {.ImageIndex = b.ImageIndex, .ToolTipText = b.Caption,
                .DisplayStyle = If(b.ButtonStyle = ButtonStyle.Image AndAlso b.ImageIndex >= 0, WinForms.ToolStripItemDisplayStyle.Image, WinForms.ToolStripItemDisplayStyle.ImageAndText)}
            AddHandler t.Click, Sub() _bar.Clicked?.Invoke(b)
            _bar.Strip.Items.Insert(index, t)
        End Sub
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Viewer

    Public Class Viewer
        Inherits WinForms.UserControl
        Private Const PrintId = 1, PreviousId = 2, NextId = 3
        Public Event ToolClick As EventHandler(Of Global.DataDynamics.ActiveReports.Toolbar.ToolClickEventArgs)
        Public ReadOnly Property Toolbar As New Global.DataDynamics.ActiveReports.Toolbar.Toolbar
        Private ReadOnly _scroll As New WinForms.Panel With {.Dock = WinForms.DockStyle.Fill, .AutoScroll = True, .BackColor = Color.Gray}
        Private ReadOnly _canvas As New WinForms.PictureBox With {.Location = New Point(10, 10), .BackColor = Color.White}
        Private _document As Global.DataDynamics.ActiveReports.Document.Document
        Private _index As Integer

        Public Sub New()
            Controls.Add(_scroll)
            Controls.Add(Toolbar.Strip)
            _scroll.Controls.Add(_canvas)
            AddHandler _canvas.Paint, AddressOf PaintPage
            Toolbar.Clicked = AddressOf OnTool
            ' Only print, previous page and next page are built in, and pages are shown one at a
            ' time at the screen's DPI. The ActiveReports viewer's toolbar also has its own tools,
            ' such as zoom and find.
            For Each t In {Tuple.Create("Stampa", PrintId), Tuple.Create("<", PreviousId), Tuple.Create(">", NextId)}
                Toolbar.Tools.Add(New Global.DataDynamics.ActiveReports.Toolbar.Button With {.Caption = t.Item1, .Id = t.Item2})
            Next
        End Sub

        Public Property Document As Global.DataDynamics.ActiveReports.Document.Document
            Get
                Return _document
            End Get
            Set(value As Global.DataDynamics.ActiveReports.Document.Document)
                _document = value
                ShowPage(0)
            End Set
        End Property

        Private Sub ShowPage(index As Integer)
            If _document Is Nothing OrElse _document.Pages.Count = 0 Then Return
            _index = Math.Max(0, Math.Min(index, _document.Pages.Count - 1))
            Dim p = _document.Pages(_index)
            Using g = CreateGraphics()
                _canvas.Size = New Size(CInt(p.PaperWidth * g.DpiX), CInt(p.PaperHeight * g.DpiY))
            End Using
            _canvas.Invalidate()
        End Sub

        Private Sub PaintPage(sender As Object, e As WinForms.PaintEventArgs)
            If _document Is Nothing OrElse _index >= _document.Pages.Count Then Return
            _document.Pages(_index).Draw(e.Graphics, e.Graphics.DpiX)
        End Sub

        Private Sub OnTool(tool As Object)
            Dim b = TryCast(tool, Global.DataDynamics.ActiveReports.Toolbar.Button)
            If b IsNot Nothing AndAlso _document IsNot Nothing Then
                Select Case b.Id
                    Case PrintId : _document.Print(True, False)
                    Case PreviousId : ShowPage(_index - 1)
                    Case NextId : ShowPage(_index + 1)
                End Select
            End If
            RaiseEvent ToolClick(Me, New Global.DataDynamics.ActiveReports.Toolbar.ToolClickEventArgs(tool))
        End Sub
    End Class

End Namespace
