' Stand-in for DevComponents.DotNetBar: the form, the styled controls (on their nearest WinForms
' controls), the tab control and the focus highlighter.
Imports System.ComponentModel

Namespace DevComponents.DotNetBar.Metro
    Public Class MetroForm : Inherits Form
        ''' <summary>
        ''' CaptionFont is only stored: the form keeps the standard Windows caption, whereas
        ''' DotNetBar's MetroForm draws its own title bar.
        ''' </summary>
        Public Property CaptionFont As Font
        Private Chiusura As Boolean

        ' The code disposes modal forms to close them (as on Windows); Mono would leave the owner
        ' disabled, so a modal form is closed first.
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso Modal AndAlso Not Chiusura Then
                Chiusura = True
                Close()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace

Namespace DevComponents.DotNetBar.Controls
    ' A label drawn with its BackgroundStyle; AutoSize really resizes it to its text.
    Public Class ReflectionLabel : Inherits Label
        Public ReadOnly Property BackgroundStyle As New ElementStyle
        ''' <summary>
        ''' ReflectionEnabled is only stored and no mirrored reflection of the text is drawn, unlike
        ''' DotNetBar's ReflectionLabel.
        ''' </summary>
        Public Property ReflectionEnabled As Boolean

        Public Sub New()
            AutoSize = True
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
            AddHandler BackgroundStyle.Changed, AddressOf ApplyStyle
        End Sub

        Private Sub ApplyStyle(name As String)
            With BackgroundStyle
                Select Case name
                    Case "TextAlignment"
                        TextAlign = If(.TextAlignment = eStyleTextAlignment.Center, ContentAlignment.MiddleCenter,
                                    If(.TextAlignment = eStyleTextAlignment.Far, ContentAlignment.MiddleRight, ContentAlignment.MiddleLeft))
                    Case "TextColor"
                        ForeColor = .TextColor
                    Case "PaddingTop", "PaddingRight", "PaddingBottom"
                        Padding = New Padding(Padding.Left, .PaddingTop, .PaddingRight, .PaddingBottom)
                End Select
            End With
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            MyBase.OnPaintBackground(e)
            BackgroundStyle.Paint(e.Graphics, ClientRectangle, True)
        End Sub
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            BackgroundStyle.Paint(e.Graphics, ClientRectangle, False)
        End Sub
    End Class

    Public Class TextBoxX : Inherits TextBox
        Public ReadOnly Property Border As New ElementStyle

        Public Sub New()
            ' Only the border type is mapped, to None or FixedSingle, and the other border
            ' settings of the style are not drawn, unlike DotNetBar's TextBoxX.
            AddHandler Border.Changed, Sub(name) If name = "Border" Then BorderStyle = If(Border.Border = eStyleBorderType.None, System.Windows.Forms.BorderStyle.None, System.Windows.Forms.BorderStyle.FixedSingle)
        End Sub
    End Class

    ' Draws its own items, so that owner-draw modes set by callers still show the list.
    Public Class ComboBoxEx : Inherits ComboBox
        Public Property Style As Integer

        ' A list bound before the combo has a parent is connected when it gets one (as on Windows);
        ' Mono skips this once the form holds another combo.
        Protected Overrides Sub OnParentChanged(e As EventArgs)
            MyBase.OnParentChanged(e)
            If DataSource IsNot Nothing AndAlso Parent IsNot Nothing Then OnBindingContextChanged(EventArgs.Empty)
        End Sub
        Protected Overrides Sub OnMeasureItem(e As MeasureItemEventArgs)
            e.ItemHeight = Font.Height + 2
            MyBase.OnMeasureItem(e)
        End Sub
        Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index >= 0 AndAlso e.Index < Items.Count Then
                TextRenderer.DrawText(e.Graphics, GetItemText(Items(e.Index)), If(e.Font, Font), e.Bounds, e.ForeColor,
                                      TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPrefix)
            End If
            e.DrawFocusRectangle()
            MyBase.OnDrawItem(e)
        End Sub
    End Class

    ' A panel drawn with its Style (background, border, and Text as caption).
    Public Class GroupPanel : Inherits Panel
        Public ReadOnly Property Style As New ElementStyle

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
            AddHandler Style.Changed, Sub(name) Invalidate()
        End Sub

        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            MyBase.OnPaintBackground(e)
            Style.Paint(e.Graphics, ClientRectangle, True)
        End Sub
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Style.Paint(e.Graphics, ClientRectangle, False)
            If Not String.IsNullOrEmpty(Text) Then
                TextRenderer.DrawText(e.Graphics, Text, If(Style.Font, Font), New Point(4, 2), If(Style.TextColor.IsEmpty, ForeColor, Style.TextColor))
            End If
        End Sub
        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub
    End Class

    Public Class ProgressBarX : Inherits ProgressBar
        ''' <summary>
        ''' RenderMode and Renderer are only stored, and the bar keeps the plain WinForms look
        ''' instead of DotNetBar's rendered style; ButtonX below is the same.
        ''' </summary>
        Public Property RenderMode As eRenderMode
        Public Property Renderer As Rendering.Office2007Renderer
    End Class
End Namespace

Namespace DevComponents.DotNetBar
    Public Class ButtonX : Inherits Button
        Public Property RenderMode As eRenderMode
        Public Property Renderer As Rendering.Office2007Renderer
    End Class

    ' On click (with AutoExpandOnClick) lets the user pick a colour, which it keeps as BackColor.
    Public Class ColorPickerButton : Inherits ButtonX
        Public Property AutoExpandOnClick As Boolean
        Public ReadOnly Property ColorScheme As New ColorScheme

        Protected Overrides Sub OnClick(e As EventArgs)
            If AutoExpandOnClick Then
                ' A standard ColorDialog opens here in place of the drop-down colour palette of
                ' DotNetBar's ColorPickerButton, and ColorScheme is not used.
                Using dlg As New ColorDialog With {.Color = BackColor}
                    If dlg.ShowDialog(Me) = DialogResult.OK Then BackColor = dlg.Color
                End Using
            End If
            MyBase.OnClick(e)
        End Sub
    End Class

    Public Class SuperTabControl : Inherits TabControl
        ' Adds a page with the given caption; the returned item's AttachedControl is that page.
        Public Function CreateTab(text As String) As SuperTabItem
            Dim page As New SuperTabControlPanel With {.Text = text}
            TabPages.Add(page)
            Return New SuperTabItem(page)
        End Function
    End Class

    Public Class SuperTabControlPanel : Inherits TabPage
        Public Property ColorSchemeStyle As eDotNetBarStyle

        ' A page takes the size the layout gives it: its tab control grows to show it whole.
        Protected Overrides Sub SetBoundsCore(x As Integer, y As Integer, width As Integer, height As Integer, specified As BoundsSpecified)
            Dim Owner = TryCast(Parent, TabControl)
            If Owner IsNot Nothing Then
                Dim r = Owner.DisplayRectangle
                If (specified And BoundsSpecified.Width) <> 0 AndAlso width > r.Width Then Owner.Width += width - r.Width
                If (specified And BoundsSpecified.Height) <> 0 AndAlso height > r.Height Then Owner.Height += height - r.Height
            End If
            MyBase.SetBoundsCore(x, y, width, height, specified)
        End Sub
    End Class

    Public Class SuperTabItem
        Public ReadOnly Property AttachedControl As SuperTabControlPanel
        Friend Sub New(page As SuperTabControlPanel)
            AttachedControl = page
        End Sub
    End Class
End Namespace

Namespace DevComponents.DotNetBar.Validator
    ''' <summary>
    ''' Only Orange exists here, and its index in Colors maps it to one fixed colour, whereas
    ''' DotNetBar offers further highlight colours.
    ''' </summary>
    Public Enum eHighlightColor : Orange : End Enum

    ' Colours the background of each enabled control while it holds the focus.
    Public Class Highlighter : Inherits Component
        Private Shared ReadOnly Colors() As Color = {Color.FromArgb(255, 222, 173)}
        Private ReadOnly Saved As New Dictionary(Of Control, Color)
        Private ReadOnly Watched As New HashSet(Of Control)
        Public Property ContainerControl As Control
        Public Property LicenseKey As String
        Public Property FocusHighlightColor As eHighlightColor

        Public Sub SetHighlightOnFocus(control As Control, highlight As Boolean)
            If highlight AndAlso Watched.Add(control) Then
                AddHandler control.Enter, AddressOf OnEnter
                AddHandler control.Leave, AddressOf OnLeave
                If control.Focused Then OnEnter(control, EventArgs.Empty)
            ElseIf Not highlight AndAlso Watched.Remove(control) Then
                RemoveHandler control.Enter, AddressOf OnEnter
                RemoveHandler control.Leave, AddressOf OnLeave
                OnLeave(control, EventArgs.Empty)
            End If
        End Sub

        Private Sub OnEnter(sender As Object, e As EventArgs)
            Dim c As Control = DirectCast(sender, Control)
            If Not Saved.ContainsKey(c) Then Saved(c) = c.BackColor
            c.BackColor = Colors(FocusHighlightColor)
        End Sub
        Private Sub OnLeave(sender As Object, e As EventArgs)
            Dim c As Control = DirectCast(sender, Control), old As Color
            If Saved.TryGetValue(c, old) Then
                c.BackColor = old
                Saved.Remove(c)
            End If
        End Sub
    End Class
End Namespace
