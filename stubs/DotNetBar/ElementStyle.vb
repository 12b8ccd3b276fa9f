' Stand-in for DevComponents.DotNetBar: ElementStyle (the look of labels, panels and text boxes),
' its enums and the renderer classes. Every change is reported to the owning control.
Imports System.Drawing.Drawing2D
Imports System.Runtime.CompilerServices

Namespace DevComponents.DotNetBar
    Public Enum eStyleTextAlignment : Near : Center : Far : End Enum
    Public Enum eStyleBorderType : None : Solid : [Double] : End Enum
    Public Enum eCornerType : Rounded = 1 : End Enum
    Public Enum eStyleBackgroundImage : Stretch : End Enum
    Public Enum eRenderMode : Custom : End Enum
    Public Enum eDotNetBarStyle : Office2007 : End Enum

    Public Class ElementStyle
        Private ReadOnly Values As New Dictionary(Of String, Object)
        Friend Event Changed(name As String)

        Private Function V(Of T)(<CallerMemberName> Optional name As String = "") As T
            Dim o As Object = Nothing
            Return If(Values.TryGetValue(name, o), CType(o, T), Nothing)
        End Function
        Private Sub S(value As Object, <CallerMemberName> Optional name As String = "")
            Values(name) = value
            RaiseEvent Changed(name)
        End Sub

        ' Fills the background (colour, then image) or draws the border of rectangle r.
        Friend Sub Paint(g As Graphics, r As Rectangle, background As Boolean)
            If r.Width < 2 OrElse r.Height < 2 Then Return
            Dim d As Integer = If(CornerType = eCornerType.Rounded, If(CornerDiameter > 0, CornerDiameter, 6), 0)
            g.SmoothingMode = SmoothingMode.AntiAlias
            Using p As GraphicsPath = Outline(r, d)
                If background Then
                    If Not BackColor.IsEmpty Then
                        Using b As New SolidBrush(BackColor)
                            g.FillPath(b, p)
                        End Using
                    End If
                    If BackgroundImage IsNot Nothing Then g.DrawImage(BackgroundImage, r)
                ElseIf Border <> eStyleBorderType.None Then
                    Using pen As New Pen(If(BorderColor.IsEmpty, Color.Gray, BorderColor), Math.Max(1, BorderWidth))
                        g.DrawPath(pen, p)
                        If Border = eStyleBorderType.Double AndAlso r.Width > 8 AndAlso r.Height > 8 Then
                            r.Inflate(-pen.Width - 1, -pen.Width - 1)
                            If Not BorderColor2.IsEmpty Then pen.Color = BorderColor2
                            Using p2 As GraphicsPath = Outline(r, d)
                                g.DrawPath(pen, p2)
                            End Using
                        End If
                    End Using
                End If
            End Using
        End Sub

        Private Shared Function Outline(r As Rectangle, d As Integer) As GraphicsPath
            Dim p As New GraphicsPath
            r = New Rectangle(r.X, r.Y, r.Width - 1, r.Height - 1)
            d = Math.Min(d, Math.Min(r.Width, r.Height))
            If d < 2 Then
                p.AddRectangle(r)
            Else
                p.AddArc(r.X, r.Y, d, d, 180, 90)
                p.AddArc(r.Right - d, r.Y, d, d, 270, 90)
                p.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90)
                p.AddArc(r.X, r.Bottom - d, d, d, 90, 90)
                p.CloseFigure()
            End If
            Return p
        End Function

        Public Property Border As eStyleBorderType
            Get
                Return V(Of eStyleBorderType)()
            End Get
            Set(value As eStyleBorderType)
                S(value)
            End Set
        End Property
        Public Property TextAlignment As eStyleTextAlignment
            Get
                Return V(Of eStyleTextAlignment)()
            End Get
            Set(value As eStyleTextAlignment)
                S(value)
            End Set
        End Property
        Public Property TextColor As Color
            Get
                Return V(Of Color)()
            End Get
            Set(value As Color)
                S(value)
            End Set
        End Property
        Public Property BackColor As Color
            Get
                Return V(Of Color)()
            End Get
            Set(value As Color)
                S(value)
            End Set
        End Property
        ''' <summary>
        ''' Only stored: Paint fills BackColor as a solid colour with no gradient, and there is no
        ''' BackColor2 here as in DotNetBar's ElementStyle.
        ''' </summary>
        Public Property BackColorGradientAngle As Integer
            Get
                Return V(Of Integer)()
            End Get
            Set(value As Integer)
                S(value)
            End Set
        End Property
        Public Property BorderColor As Color
            Get
                Return V(Of Color)()
            End Get
            Set(value As Color)
                S(value)
            End Set
        End Property
        Public Property BorderColor2 As Color
            Get
                Return V(Of Color)()
            End Get
            Set(value As Color)
                S(value)
            End Set
        End Property
        Public Property BorderWidth As Integer
            Get
                Return V(Of Integer)()
            End Get
            Set(value As Integer)
                S(value)
            End Set
        End Property
        Public Property CornerType As eCornerType
            Get
                Return V(Of eCornerType)()
            End Get
            Set(value As eCornerType)
                S(value)
            End Set
        End Property
        Public Property CornerDiameter As Integer
            Get
                Return V(Of Integer)()
            End Get
            Set(value As Integer)
                S(value)
            End Set
        End Property
        Public Property BackgroundImage As Image
            Get
                Return V(Of Image)()
            End Get
            Set(value As Image)
                S(value)
            End Set
        End Property
        Public Property BackgroundImagePosition As eStyleBackgroundImage
            Get
                Return V(Of eStyleBackgroundImage)()
            End Get
            Set(value As eStyleBackgroundImage)
                S(value)
            End Set
        End Property
        Public Property Font As Font
            Get
                Return V(Of Font)()
            End Get
            Set(value As Font)
                S(value)
            End Set
        End Property
        ''' <summary>
        ''' There is no PaddingLeft here, unlike DotNetBar's ElementStyle, so ReflectionLabel keeps
        ''' its own left padding.
        ''' </summary>
        Public Property PaddingTop As Integer
            Get
                Return V(Of Integer)()
            End Get
            Set(value As Integer)
                S(value)
            End Set
        End Property
        Public Property PaddingRight As Integer
            Get
                Return V(Of Integer)()
            End Get
            Set(value As Integer)
                S(value)
            End Set
        End Property
        Public Property PaddingBottom As Integer
            Get
                Return V(Of Integer)()
            End Get
            Set(value As Integer)
                S(value)
            End Set
        End Property
    End Class

    Public Class ColorScheme
        Public Property CustomizeBackground As Color
    End Class
End Namespace

Namespace DevComponents.DotNetBar.Rendering
    Public Class Office2007ColorTable
    End Class
    ''' <summary>
    ''' Empty here, so assigning it to a ButtonX or ProgressBarX changes nothing, whereas
    ''' DotNetBar's renderer paints the control in its styled look.
    ''' </summary>
    Public Class Office2007Renderer
    End Class
End Namespace
