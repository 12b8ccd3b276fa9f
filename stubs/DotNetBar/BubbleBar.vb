' Stand-in for DevComponents.DotNetBar BubbleBar: a toolbar panel that lays out and draws the
' buttons of its tabs (centred, the one under the mouse enlarged), shows their tooltip text and
' raises a button's Click when it is clicked.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace DevComponents.DotNetBar
    Public Class BubbleBar : Inherits Panel
        Private ReadOnly Tip As New ToolTip With {.OwnerDraw = True}
        Private TipText As String
        Private Hot As Integer = -1

        Public ReadOnly Property Tabs As BubbleBarTabCollection
        Public Property ImageSizeNormal As New Size(24, 24)
        Public Property ImageSizeLarge As New Size(48, 48)
        Public Property TooltipFont As Font
        Public Property TooltipOutlineColor As Color = Color.Gray
        Public Property TooltipTextColor As Color = Color.White
        Public Property LicenseKey As String

        Public Sub New()
            Tabs = New BubbleBarTabCollection(Me)
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
            AddHandler Tip.Popup, Sub(s, e) e.ToolTipSize = TextRenderer.MeasureText(TipText, If(TooltipFont, Font)) + New Size(12, 8)
            AddHandler Tip.Draw, AddressOf DrawTip
        End Sub

        Private Function Buttons() As List(Of BubbleButton)
            ' Buttons of all tabs are drawn together in one row, whereas DotNetBar's BubbleBar
            ' shows tab headers and only the selected tab's buttons.
            Return Tabs.SelectMany(Function(t) t.Buttons).ToList()
        End Function

        ' The slot of button i of n: the buttons sit side by side in the middle of the bar.
        Private Function Slot(i As Integer, n As Integer) As Rectangle
            Dim w As Integer = ImageSizeNormal.Width + 8
            Return New Rectangle((ClientSize.Width - n * w) \ 2 + i * w, 0, w, ClientSize.Height)
        End Function

        Private Function HitTest(p As Point) As Integer
            Dim n As Integer = Buttons().Count
            For i As Integer = 0 To n - 1
                If Slot(i, n).Contains(p) Then Return i
            Next
            Return -1
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim b As List(Of BubbleButton) = Buttons()
            For i As Integer = 0 To b.Count - 1
                Dim s As Rectangle = Slot(i, b.Count)
                ' Only the button under the mouse switches straight to ImageSizeLarge, with none
                ' of the animated magnification of DotNetBar's BubbleBar.
                Dim z As Size = If(i = Hot, ImageSizeLarge, ImageSizeNormal)
                z = New Size(Math.Min(z.Width, s.Height), Math.Min(z.Height, s.Height))
                Dim r As New Rectangle(s.X + (s.Width - z.Width) \ 2, (s.Height - z.Height) \ 2, z.Width, z.Height)
                If b(i).Image IsNot Nothing Then
                    e.Graphics.DrawImage(b(i).Image, r)
                Else
                    ControlPaint.DrawButton(e.Graphics, r, ButtonState.Normal)
                End If
            Next
        End Sub

        Private Sub DrawTip(sender As Object, e As DrawToolTipEventArgs)
            Using back As New SolidBrush(TooltipOutlineColor)
                e.Graphics.FillRectangle(back, e.Bounds)
            End Using
            TextRenderer.DrawText(e.Graphics, TipText, If(TooltipFont, Font), e.Bounds, TooltipTextColor,
                                  TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPrefix)
        End Sub

        Private Sub SetHot(i As Integer)
            If i = Hot Then Return
            Hot = i
            Invalidate()
            Tip.Hide(Me)
            If i < 0 Then Return
            TipText = Buttons()(i).TooltipText
            If Not String.IsNullOrEmpty(TipText) Then Tip.Show(TipText, Me, Slot(i, Buttons().Count).X, ClientSize.Height)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            SetHot(HitTest(e.Location))
        End Sub
        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            SetHot(-1)
        End Sub
        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim i As Integer = HitTest(e.Location)
            If e.Button <> MouseButtons.Left OrElse i < 0 Then Return
            SetHot(-1)
            Buttons()(i).RaiseClick()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class BubbleBarTab : Inherits Component
        Friend Bar As BubbleBar
        Public ReadOnly Property Buttons As BubbleButtonCollection
        Public Sub New()
            Buttons = New BubbleButtonCollection(Me)
        End Sub
    End Class

    Public Class BubbleButton : Inherits Component
        Public Event Click As EventHandler
        Public Property TooltipText As String
        Public Property Image As Image
        Friend Sub RaiseClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class BubbleBarTabCollection : Inherits Collection(Of BubbleBarTab)
        Private ReadOnly Bar As BubbleBar
        Friend Sub New(bar As BubbleBar)
            Me.Bar = bar
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As BubbleBarTab)
            MyBase.InsertItem(index, item)
            item.Bar = Bar
            Bar.Invalidate()
        End Sub
    End Class

    Public Class BubbleButtonCollection : Inherits Collection(Of BubbleButton)
        Private ReadOnly Tab As BubbleBarTab
        Friend Sub New(tab As BubbleBarTab)
            Me.Tab = tab
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As BubbleButton)
            MyBase.InsertItem(index, item)
            Tab.Bar?.Invalidate()
        End Sub
    End Class
End Namespace
