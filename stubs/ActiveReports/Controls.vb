' Stand-in for the DataDynamics.ActiveReports (ActiveReports 3) report controls: Label, TextBox, RichTextBox,
' CheckBox, Picture, Line, Shape and SubReport, placed in inches inside their section and drawn onto the pages.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports DataDynamics.ActiveReports.Document

Namespace DataDynamics.ActiveReports

    Public Class Border
        Public Property BottomColor As Color
        Public Property BottomStyle As BorderLineStyle
        Public Property LeftColor As Color
        Public Property LeftStyle As BorderLineStyle
        Public Property RightColor As Color
        Public Property RightStyle As BorderLineStyle
        Public Property TopColor As Color
        Public Property TopStyle As BorderLineStyle
    End Class

    Public MustInherit Class ARControl
        Implements ISupportInitialize
        Friend Shared ReadOnly DefaultFont As New Font("Arial", 10.0F)

        ''' <summary>
        ''' Border is stored but no Draw method here reads it, so no control in this stub draws a
        ''' border. ActiveReports draws the border lines, colors and styles set on a control.
        ''' </summary>
        Public ReadOnly Property Border As New Border
        Public Overridable Property Left As Single
        Public Overridable Property Top As Single
        Public Overridable Property Width As Single = 1.0F
        Public Overridable Property Height As Single = 0.2F
        Public Property Visible As Boolean = True
        Public Property Name As String
        Public Property DataField As String = ""
        Public Property Tag As Object

        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Private Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>Takes the current record's value of DataField.</summary>
        Friend Overridable Sub Bind(value As Object)
        End Sub

        ''' <summary>Height the content needs (controls that can grow), 0 otherwise.</summary>
        Friend Overridable Function Need() As Single
            Return 0
        End Function

        ''' <summary>Adds the control's drawing to items; x, y is the section's origin.</summary>
        Friend MustOverride Sub Draw(items As List(Of PageItem), x As Single, y As Single)

        Friend Sub DrawText(items As List(Of PageItem), x As Single, y As Single, text As String, f As Font, align As TextAlignment, fore As Color, back As Color)
            items.Add(New PageItem With {.Kind = ItemKind.Text, .X = x + Left, .Y = y + Top, .W = Width, .H = Height, .Text = text, .Font = f, .Align = align, .Fore = If(fore.IsEmpty, Color.Black, fore), .Back = back})
        End Sub

        ''' <summary>Applies the designer's CSS-like Style ("font-size: 9.75pt; font-weight: bold; text-align: right; ...").</summary>
        Friend Shared Sub ApplyStyle(style As String, ByRef f As Font, ByRef align As TextAlignment, ByRef fore As Color)
            Dim family = f.Name, size = f.SizeInPoints, fs = f.Style, changed = False
            For Each part In If(style, "").Split(";"c)
                Dim kv = part.Split(":"c)
                If kv.Length < 2 Then Continue For
                Dim v = kv(1).Trim()
                Select Case kv(0).Trim().ToLowerInvariant()
                    Case "font-family" : family = v : changed = True
                    Case "font-size" : size = CSng(Val(v)) : changed = True
                    Case "font-weight" : fs = If(v = "bold", fs Or FontStyle.Bold, fs And Not FontStyle.Bold) : changed = True
                    Case "font-style" : fs = If(v = "italic", fs Or FontStyle.Italic, fs And Not FontStyle.Italic) : changed = True
                    Case "text-align" : [Enum].TryParse(v, True, align)
                    Case "color" : fore = ColorTranslator.FromHtml(v)
                End Select
            Next
            If changed AndAlso size > 0 Then f = New Font(family, size, fs, GraphicsUnit.Point)
        End Sub

        Friend Shared Function FormatValue(value As Object, format As String) As String
            If value Is Nothing Then Return ""
            If String.IsNullOrEmpty(format) Then Return value.ToString()
            Return Strings.Format(value, format)
        End Function
    End Class

    Public Class ControlCollection
        Inherits List(Of ARControl)
    End Class

    Public Class Label
        Inherits ARControl
        Public Property Text As String = ""
        Public Property Font As Font = DefaultFont
        Public Property HyperLink As String
        Public Property Alignment As TextAlignment
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Private _style As String

        Public Property Style As String
            Get
                Return _style
            End Get
            Set(value As String)
                _style = value
                ApplyStyle(value, Font, Alignment, ForeColor)
            End Set
        End Property

        Friend Overrides Sub Bind(value As Object)
            Text = FormatValue(value, Nothing)
        End Sub

        Friend Overrides Sub Draw(items As List(Of PageItem), x As Single, y As Single)
            DrawText(items, x, y, Text, Font, Alignment, ForeColor, BackColor)
        End Sub
    End Class

    Public Class TextBox
        Inherits ARControl
        Public Property Font As Font = DefaultFont
        Public Property OutputFormat As String
        Public Property Alignment As TextAlignment
        Public Property HyperLink As String
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property CanGrow As Boolean = True
        ''' <summary>
        ''' CanShrink on a TextBox is stored but never applied, so the box keeps at least its
        ''' designed height. In ActiveReports, a TextBox with CanShrink set shrinks to fit shorter
        ''' or empty text.
        ''' </summary>
        Public Property CanShrink As Boolean
        Public Property SummaryType As SummaryType
        Public Property SummaryRunning As SummaryRunning
        Public Property SummaryGroup As String = ""
        Public Property SummaryFunc As SummaryFunc
        Friend Total As Double
        Private _text As String = "", _style As String, _value As Object

        Public Property Text As String
            Get
                Return If(_text, "")
            End Get
            Set(value As String)
                _text = value
            End Set
        End Property

        ''' <summary>The bound (or assigned) value; setting it writes Text through OutputFormat.</summary>
        Public Property Value As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                _value = value
                _text = FormatValue(value, OutputFormat)
            End Set
        End Property

        Public Property Style As String
            Get
                Return _style
            End Get
            Set(value As String)
                _style = value
                ApplyStyle(value, Font, Alignment, ForeColor)
            End Set
        End Property

        Friend Overrides Sub Bind(value As Object)
            Me.Value = value
        End Sub

        Friend Overrides Function Need() As Single
            Return If(CanGrow, Page.Measure(Text, Font, Width).Height, 0)
        End Function

        Friend Overrides Sub Draw(items As List(Of PageItem), x As Single, y As Single)
            DrawText(items, x, y, Text, Font, Alignment, ForeColor, BackColor)
        End Sub
    End Class

    Public Class RichTextBox
        Inherits ARControl
        Public Property Font As Font = DefaultFont
        Public Property AutoReplaceFields As Boolean
        Private _text As String = ""

        Public Property Text As String
            Get
                Return If(_text, "")
            End Get
            Set(value As String)
                _text = value
            End Set
        End Property

        ''' <summary>HTML body: kept as its plain text (line breaks at br/p/div).</summary>
        Public WriteOnly Property Html As String
            Set(value As String)
                Dim t = Regex.Replace(If(value, ""), "<br\s*/?>|</p>|</div>", vbCrLf, RegexOptions.IgnoreCase)
                Text = Net.WebUtility.HtmlDecode(Regex.Replace(t, "<[^>]*>", ""))
            End Set
        End Property

        ''' <summary>
        ''' RTF is turned into plain text through a Windows Forms RichTextBox, so fonts, colors and
        ''' layout in the RTF are lost, and the property cannot be read. The ActiveReports control
        ''' keeps and renders that formatting.
        ''' </summary>
        Public WriteOnly Property RTF As String
            Set(value As String)
                Using r As New Windows.Forms.RichTextBox
                    r.Rtf = value
                    Text = r.Text
                End Using
            End Set
        End Property

        Friend Overrides Sub Bind(value As Object)
            Text = FormatValue(value, Nothing)
        End Sub

        Friend Overrides Function Need() As Single
            Return Page.Measure(Text, Font, Width).Height
        End Function

        Friend Overrides Sub Draw(items As List(Of PageItem), x As Single, y As Single)
            DrawText(items, x, y, Text, Font, TextAlignment.Left, Color.Black, Color.Empty)
        End Sub
    End Class

    Public Class CheckBox
        Inherits ARControl
        Public Property Checked As Boolean

        Friend Overrides Sub Bind(value As Object)
            Checked = If(TypeOf value Is Boolean, CBool(value), IsNumeric(value) AndAlso CDbl(value) <> 0)
        End Sub

        Friend Overrides Sub Draw(items As List(Of PageItem), x As Single, y As Single)
            Dim s = Math.Min(Height, 0.13F)
            items.Add(New PageItem With {.Kind = ItemKind.Check, .X = x + Left, .Y = y + Top, .W = s, .H = s, .Checked = Checked})
        End Sub
    End Class

    Public Class Picture
        Inherits ARControl
        Public Property Image As Image
        Public Property SizeMode As SizeModes

        Friend Overrides Sub Draw(items As List(Of PageItem), x As Single, y As Single)
            ' Clip is drawn here the same way as Zoom, because only Stretch turns Zoom off. In
            ' ActiveReports, Clip draws the image at its own size and cuts it to the control's
            ' bounds.
            If Image IsNot Nothing Then items.Add(New PageItem With {.Kind = ItemKind.Image, .X = x + Left, .Y = y + Top, .W = Width, .H = Height, .Image = Image, .Zoom = SizeMode <> SizeModes.Stretch})
        End Sub
    End Class

    ''' <summary>A line from (X1, Y1) to (X2, Y2); Left/Top/Width/Height are views of those ends.</summary>
    Public Class Line
        Inherits ARControl
        Public Property X1 As Single
        Public Property Y1 As Single
        Public Property X2 As Single
        Public Property Y2 As Single
        Public Property LineWeight As Single = 1.0F
        Public Property LineColor As Color = Color.Black
        Public Property LineStyle As LineStyle

        Public Overrides Property Left As Single
            Get
                Return X1
            End Get
            Set(value As Single)
                X2 += value - X1 : X1 = value
            End Set
        End Property

        Public Overrides Property Top As Single
            Get
                Return Y1
            End Get
            Set(value As Single)
                Y2 += value - Y1 : Y1 = value
            End Set
        End Property

        Public Overrides Property Width As Single
            Get
                Return X2 - X1
            End Get
            Set(value As Single)
                X2 = X1 + value
            End Set
        End Property

        Public Overrides Property Height As Single
            Get
                Return Y2 - Y1
            End Get
            Set(value As Single)
                Y2 = Y1 + value
            End Set
        End Property

        Friend Overrides Sub Draw(items As List(Of PageItem), x As Single, y As Single)
            items.Add(New PageItem With {.Kind = ItemKind.Line, .X = x + X1, .Y = y + Y1, .W = X2 - X1, .H = Y2 - Y1, .Fore = LineColor, .Weight = LineWeight, .Dash = LineStyle <> LineStyle.Solid})
        End Sub
    End Class

    Public Class Shape
        Inherits ARControl
        Public Property LineColor As Color = Color.Black
        Public Property RoundingRadius As Single
        Public Property Style As ShapeType

        Friend Overrides Sub Draw(items As List(Of PageItem), x As Single, y As Single)
            items.Add(New PageItem With {.Kind = ItemKind.Box, .X = x + Left, .Y = y + Top, .W = Width, .H = Height, .Fore = LineColor,
                      .Radius = If(Style = ShapeType.RoundRect, RoundingRadius / 100 * Math.Min(Math.Abs(Width), Math.Abs(Height)), 0), .Ellipse = Style = ShapeType.Ellipse})
        End Sub
    End Class

    ''' <summary>Runs its Report (over that report's DataSource) each time its section prints, and draws the result.</summary>
    Public Class SubReport
        Inherits ARControl
        Public Property CanGrow As Boolean = True
        Public Property Report As ActiveReport3
        Private _band As Page

        Friend Overrides Function Need() As Single
            _band = Report?.RunBand()
            Return If(CanGrow AndAlso _band IsNot Nothing, _band.PaperHeight, 0)
        End Function

        Friend Overrides Sub Draw(items As List(Of PageItem), x As Single, y As Single)
            If _band Is Nothing Then Return
            For Each it In _band.Items.Where(Function(i) Math.Max(i.X, i.X + i.W) <= Width + 0.01F)
                items.Add(it.Moved(x + Left, y + Top))
            Next
        End Sub
    End Class

End Namespace
