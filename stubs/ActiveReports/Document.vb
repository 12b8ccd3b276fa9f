' Stand-in for DataDynamics.ActiveReports.Document (ActiveReports 3): the rendered pages (text, lines, shapes and
' pictures at their positions in inches), the measuring Page, and a Document that prints them through a PrintDocument.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Namespace DataDynamics.ActiveReports.Document

    Public Class Document
        Public ReadOnly Property Pages As New PagesCollection
        Public ReadOnly Property Printer As New Printer

        Public Sub Print(showPrintDialog As Boolean, showStatusDialog As Boolean)
            Printer.Pages = Pages
            If showPrintDialog Then
                Using d As New PrintDialog With {.Document = Printer}
                    If d.ShowDialog() <> DialogResult.OK Then Return
                End Using
            End If
            If Not showStatusDialog Then Printer.PrintController = New StandardPrintController
            For Each ps As PaperSize In Printer.PrinterSettings.PaperSizes
                If ps.Kind = Printer.PaperKind Then Printer.DefaultPageSettings.PaperSize = ps : Exit For
            Next
            Printer.Print()
        End Sub
    End Class

    Public Class Printer
        Inherits PrintDocument
        Public Property PaperKind As PaperKind = PaperKind.A4
        Friend Pages As PagesCollection
        Private _next As Integer

        Protected Overrides Sub OnBeginPrint(e As PrintEventArgs)
            _next = 0
            MyBase.OnBeginPrint(e)
        End Sub

        Protected Overrides Sub OnPrintPage(e As PrintPageEventArgs)
            MyBase.OnPrintPage(e)
            If Pages Is Nothing OrElse Pages.Count = 0 Then Return
            ' Mono's printer Graphics places text in points and takes a font's size in 1/96 inch
            ' (20 pt as 26.67) whatever the page unit: drawn in 1/96 inch (points scaled by 0.75),
            ' text, fonts and lines sit where the exported PDF has them.
            e.Graphics.PageUnit = GraphicsUnit.Point
            e.Graphics.ScaleTransform(0.75F, 0.75F)
            e.Graphics.TranslateTransform(-e.PageSettings.HardMarginX * 0.96F, -e.PageSettings.HardMarginY * 0.96F)
            Pages(_next).Draw(e.Graphics, 96)
            _next += 1
            e.HasMorePages = _next < Pages.Count
        End Sub
    End Class

    Public Class PagesCollection
        Inherits List(Of Page)
    End Class

    ''' <summary>A rendered page (items in inches from the paper's top-left corner) and a text measurer.</summary>
    Public Class Page
        Friend ReadOnly Items As New List(Of PageItem)
        Friend PaperWidth As Single = 8.5F
        Friend PaperHeight As Single = 11.0F
        Private Shared ReadOnly Measurer As Graphics = NewMeasurer()
        Private Shared ReadOnly GdiAlign As StringAlignment() = {StringAlignment.Near, StringAlignment.Far, StringAlignment.Center, StringAlignment.Near}

        Public Property Font As Font = New Font("Arial", 10.0F)

        Public ReadOnly Property Height As Single
            Get
                Return PaperHeight
            End Get
        End Property

        Private Shared Function NewMeasurer() As Graphics
            Dim g = Graphics.FromImage(New Bitmap(1, 1))
            g.PageUnit = GraphicsUnit.Pixel
            Return g
        End Function

        Public Function MeasureText(text As String) As SizeF
            Return Measure(text, Font, 0)
        End Function

        Public Function MeasureParagraphHeight(text As String, width As Single) As SizeF
            Return New SizeF(width, Measure(text, Font, width).Height)
        End Function

        Friend Shared Function Measure(text As String, f As Font, width As Single) As SizeF
            SyncLock Measurer
                Dim k = Measurer.DpiX, s = If(width > 0, Measurer.MeasureString(If(text, ""), f, New SizeF(width * k, 100000.0F)), Measurer.MeasureString(If(text, ""), f))
                Return New SizeF(s.Width / k, s.Height / k)
            End SyncLock
        End Function

        ''' <summary>Draws the page; k is the graphics' units per inch (its DPI in pixels, 96 for the printer).</summary>
        Friend Sub Draw(g As Graphics, k As Single)
            g.SmoothingMode = SmoothingMode.AntiAlias
            For Each it In Items
                Dim x = it.X * k, y = it.Y * k, w = it.W * k, h = it.H * k
                Select Case it.Kind
                    Case ItemKind.Text
                        If it.Back.A > 0 Then
                            Using b As New SolidBrush(it.Back)
                                g.FillRectangle(b, x, y, w, h)
                            End Using
                        End If
                        Using b As New SolidBrush(it.Fore), sf As New StringFormat With {.Alignment = GdiAlign(it.Align)}
                            If w > 0 Then g.DrawString(it.Text, it.Font, b, New RectangleF(x, y, w, 100000.0F), sf) Else g.DrawString(it.Text, it.Font, b, x, y)
                        End Using
                    Case ItemKind.Line
                        Using p As New Pen(it.Fore, it.Weight * k / 72.0F) With {.DashStyle = If(it.Dash, DashStyle.Dash, DashStyle.Solid)}
                            g.DrawLine(p, x, y, x + w, y + h)
                        End Using
                    Case ItemKind.Box, ItemKind.Check
                        Using p As New Pen(it.Fore, k / 72.0F), path As New GraphicsPath
                            Dim r = Math.Min(it.Radius * k, Math.Min(Math.Abs(w), Math.Abs(h)) / 2)
                            If it.Ellipse Then
                                path.AddEllipse(x, y, w, h)
                            ElseIf r > 0 Then
                                path.AddArc(x, y, 2 * r, 2 * r, 180, 90) : path.AddArc(x + w - 2 * r, y, 2 * r, 2 * r, 270, 90)
                                path.AddArc(x + w - 2 * r, y + h - 2 * r, 2 * r, 2 * r, 0, 90) : path.AddArc(x, y + h - 2 * r, 2 * r, 2 * r, 90, 90)
                                path.CloseFigure()
                            Else
                                path.AddRectangle(New RectangleF(Math.Min(x, x + w), Math.Min(y, y + h), Math.Abs(w), Math.Abs(h)))
                            End If
                            g.DrawPath(p, path)
                            If it.Checked Then g.DrawLine(p, x, y, x + w, y + h) : g.DrawLine(p, x, y + h, x + w, y)
                        End Using
                    Case ItemKind.Image
                        Dim f = it.Fit()
                        g.DrawImage(it.Image, f.X * k, f.Y * k, f.Width * k, f.Height * k)
                End Select
            Next
        End Sub
    End Class

    Friend Enum ItemKind
        Text
        Line
        Box
        Image
        Check
    End Enum

    ''' <summary>One drawn element; Line items run from (X, Y) to (X + W, Y + H).</summary>
    Friend Class PageItem
        Friend Kind As ItemKind
        Friend X, Y, W, H, Radius As Single
        Friend Weight As Single = 1
        Friend Text As String
        Friend Font As Font
        Friend Fore As Color = Color.Black
        Friend Back As Color = Color.Empty
        Friend Align As TextAlignment
        Friend Image As Image
        Friend Zoom, Dash, Ellipse, Checked As Boolean

        Friend ReadOnly Property Top As Single
            Get
                Return Math.Min(Y, Y + H)
            End Get
        End Property

        Friend ReadOnly Property Bottom As Single
            Get
                Return Math.Max(Y, Y + H)
            End Get
        End Property

        Friend Function Moved(dx As Single, dy As Single) As PageItem
            Dim c = CType(MemberwiseClone(), PageItem)
            c.X += dx : c.Y += dy
            Return c
        End Function

        ''' <summary>Image rectangle: stretched over the item, or (Zoom) scaled to fit and centred.</summary>
        Friend Function Fit() As RectangleF
            If Not Zoom OrElse Image.Width = 0 OrElse Image.Height = 0 Then Return New RectangleF(X, Y, W, H)
            Dim s = Math.Min(W / Image.Width, H / Image.Height)
            Return New RectangleF(X + (W - Image.Width * s) / 2, Y + (H - Image.Height * s) / 2, Image.Width * s, Image.Height * s)
        End Function
    End Class

End Namespace
