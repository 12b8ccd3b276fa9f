' Stand-in for DataDynamics.ActiveReports.Export.Pdf.PdfExport (ActiveReports 3): writes a rendered Document's pages to
' a PDF file through PDFsharp, with the text as real (extractable) PDF text in TrueType fonts found on the machine.
Imports System.ComponentModel
Imports System.IO
Imports PdfSharp.Drawing
Imports PdfSharp.Drawing.Layout
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf
Imports DataDynamics.ActiveReports.Document

Namespace DataDynamics.ActiveReports.Export.Pdf

    Public Class PdfExport
        Inherits Component

        Public Sub Export(document As Global.DataDynamics.ActiveReports.Document.Document, filePath As String)
            FontFiles.Install()
            Dim images As New Dictionary(Of Image, XImage)
            Using pdf As New PdfDocument
                For Each p In document.Pages
                    Dim page = pdf.AddPage()
                    page.Width = XUnit.FromInch(p.PaperWidth)
                    page.Height = XUnit.FromInch(p.PaperHeight)
                    Using g = XGraphics.FromPdfPage(page)
                        For Each it In p.Items
                            DrawItem(g, it, images)
                        Next
                    End Using
                Next
                If pdf.PageCount = 0 Then pdf.AddPage()
                pdf.Save(filePath)
            End Using
        End Sub

        Private Shared Sub DrawItem(g As XGraphics, it As PageItem, images As Dictionary(Of Image, XImage))
            ' A line runs from (X, Y) by (W, H), either way; a box may be given a negative size too (r is normalised),
            ' and a text starts at (x, y) whatever the size the report's code gives it.
            Dim x = it.X * 72, y = it.Y * 72, w = it.W * 72, h = it.H * 72
            Dim r As New XRect(Math.Min(x, x + w), Math.Min(y, y + h), Math.Abs(w), Math.Abs(h))
            Dim pen As New XPen(XColor.FromArgb(it.Fore.ToArgb()), If(it.Kind = ItemKind.Line, it.Weight, 1)) With {.DashStyle = If(it.Dash, XDashStyle.Dash, XDashStyle.Solid)}
            Select Case it.Kind
                Case ItemKind.Text
                    If it.Back.A > 0 Then g.DrawRectangle(New XSolidBrush(XColor.FromArgb(it.Back.ToArgb())), r)
                    If String.IsNullOrEmpty(it.Text) Then Return
                    ' Only bold and italic carry over to the PDF font, so underlined or struck-out
                    ' text is written plain here. The ActiveReports PDF export keeps those styles.
                    Dim font As New XFont(it.Font.Name, it.Font.SizeInPoints, CType(it.Font.Style And (FontStyle.Bold Or FontStyle.Italic), XFontStyleEx))
                    Dim brush As New XSolidBrush(XColor.FromArgb(it.Fore.ToArgb()))
                    If it.W <= 0 Then g.DrawString(it.Text, font, brush, x, y, XStringFormats.TopLeft) : Return
                    ' One-line text keeps the width it was laid out with: squeezed a little if the PDF font runs wider.
                    Dim tw = g.MeasureString(it.Text, font).Width
                    If Not it.Text.Contains(vbLf) AndAlso tw <= r.Width * 1.3 Then
                        Dim sx = If(tw > r.Width, r.Width / tw, 1.0), free = r.Width - tw * sx
                        Dim st = g.Save()
                        g.TranslateTransform(x + If(it.Align = TextAlignment.Right, free, If(it.Align = TextAlignment.Center, free / 2, 0)), y)
                        g.ScaleTransform(sx, 1)
                        g.DrawString(it.Text, font, brush, 0, 0, XStringFormats.TopLeft)
                        g.Restore(st)
                        Return
                    End If
                    Dim tf As New XTextFormatter(g) With {.Alignment = {XParagraphAlignment.Left, XParagraphAlignment.Right, XParagraphAlignment.Center, XParagraphAlignment.Justify}(it.Align)}
                    tf.DrawString(it.Text.Replace(vbCrLf, vbLf), font, brush, New XRect(x, y, r.Width, 72000), XStringFormats.TopLeft)
                Case ItemKind.Line
                    g.DrawLine(pen, x, y, x + w, y + h)
                Case ItemKind.Box, ItemKind.Check
                    If it.Ellipse Then
                        g.DrawEllipse(pen, r)
                    ElseIf it.Radius > 0 Then
                        g.DrawRoundedRectangle(pen, r, New XSize(it.Radius * 144, it.Radius * 144))
                    Else
                        g.DrawRectangle(pen, r)
                    End If
                    If it.Checked Then g.DrawLine(pen, r.TopLeft, r.BottomRight) : g.DrawLine(pen, r.BottomLeft, r.TopRight)
                Case ItemKind.Image
                    If Not images.ContainsKey(it.Image) Then
                        Dim ms As New MemoryStream
                        it.Image.Save(ms, Imaging.ImageFormat.Png)
                        ms.Position = 0
                        images(it.Image) = XImage.FromStream(ms)
                    End If
                    Dim f = it.Fit()
                    g.DrawImage(images(it.Image), f.X * 72, f.Y * 72, f.Width * 72, f.Height * 72)
            End Select
        End Sub
    End Class

    ''' <summary>Finds TrueType files for a family under the system font folders (same family, else a close standard one,
    ''' else the Segoe WP fonts PDFsharp ships).</summary>
    Friend Class FontFiles
        Implements IFontResolver
        Private Shared ReadOnly Files As New Dictionary(Of String, String)

        Friend Shared Sub Install()
            If GlobalFontSettings.FontResolver IsNot Nothing Then Return
            For Each folder In {"/usr/share/fonts", "/usr/local/share/fonts", Environment.GetFolderPath(Environment.SpecialFolder.Fonts)}
                If folder <> "" AndAlso Directory.Exists(folder) Then
                    For Each f In Directory.GetFiles(folder, "*.ttf", SearchOption.AllDirectories)
                        Files(Path.GetFileNameWithoutExtension(f).ToLowerInvariant().Replace(" ", "")) = f
                    Next
                End If
            Next
            GlobalFontSettings.FontResolver = New FontFiles
        End Sub

        Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Dim fam = familyName.ToLowerInvariant().Replace(" ", "")
            Dim kind = If(fam.Contains("mono") OrElse fam.Contains("console") OrElse fam.Contains("courier"), {"liberationmono", "dejavusansmono", "notosansmono"},
                       If(fam.Contains("times") OrElse fam.Contains("serif") OrElse fam.Contains("georgia"), {"liberationserif", "dejavuserif", "notoserif"},
                       {"arial", "liberationsans", "dejavusans", "notosans"}))
            Dim suffixes = If(bold, If(italic, {"bolditalic", "boldoblique", "bi", "z"}, {"bold", "bd", "b"}), If(italic, {"italic", "oblique", "i", "it"}, {"", "regular", "book", "roman", "r"}))
            For Each f In {fam}.Concat(kind)
                For Each s In suffixes
                    For Each sep In {"", "-", "_"}
                        Dim file As String = Nothing
                        If Files.TryGetValue(f & If(s = "", "", sep & s), file) Then Return New FontResolverInfo(file)
                    Next
                Next
            Next
            Return New FontResolverInfo(If(bold, "segoewp-bold", "segoewp"), False, italic)
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            If faceName = "segoewp" Then Return PdfSharp.WPFonts.FontDataHelper.SegoeWP
            If faceName = "segoewp-bold" Then Return PdfSharp.WPFonts.FontDataHelper.SegoeWPBold
            Return File.ReadAllBytes(faceName)
        End Function
    End Class

End Namespace
