' Shared by the stand-ins for Spire.Doc and NetOffice.WordApi (compiled into both): Word files kept in memory
' through DocumentFormat.OpenXml, a flat text view of their paragraphs for finding and replacing, pictures,
' simple HTML, and saving as .docx (whatever the name) or as PDF through `libreoffice --headless --convert-to pdf`.
Imports System.IO
Imports System.Text.RegularExpressions
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing

Friend Module WordFile
    Private PictureId As Integer = 1000

    Function CreateEmpty() As WordprocessingDocument
        Dim d = WordprocessingDocument.Create(New MemoryStream, WordprocessingDocumentType.Document)
        d.AddMainDocumentPart().Document = New W.Document(New W.Body())
        Return d
    End Function

    ''' <summary>
    ''' Only Open XML packages load here, so a binary .doc, which Spire.Doc reads, makes
    ''' WordprocessingDocument.Open throw. A template or macro-enabled package is switched to the
    ''' plain document type.
    ''' </summary>
    Function FromBytes(bytes As Byte()) As WordprocessingDocument
        Dim ms As New MemoryStream
        ms.Write(bytes, 0, bytes.Length)
        Dim d = WordprocessingDocument.Open(ms, True)
        If d.DocumentType <> WordprocessingDocumentType.Document Then d.ChangeDocumentType(WordprocessingDocumentType.Document)
        Return d
    End Function

    Function Open(path As String) As WordprocessingDocument
        Return FromBytes(File.ReadAllBytes(path))
    End Function

    Function Bytes(d As WordprocessingDocument) As Byte()
        Using ms As New MemoryStream
            d.Clone(ms).Dispose()
            Return ms.ToArray()
        End Using
    End Function

    ' Writes the document as .docx; for a PDF the .docx goes through LibreOffice, and without it this throws.
    Sub Save(d As WordprocessingDocument, path As String, pdf As Boolean)
        If Not pdf Then File.WriteAllBytes(path, Bytes(d)) : Return
        Dim exe = {"libreoffice", "soffice"}.FirstOrDefault(Function(n) If(Environment.GetEnvironmentVariable("PATH"), "").Split(IO.Path.PathSeparator).Any(Function(dir) File.Exists(IO.Path.Combine(dir, n))))
        If exe Is Nothing Then Throw New NotSupportedException("PDF export needs LibreOffice ('libreoffice --headless --convert-to pdf'), which is not installed.")
        Dim tmp = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(tmp)
        Try
            File.WriteAllBytes(IO.Path.Combine(tmp, "doc.docx"), Bytes(d))
            Dim psi As New ProcessStartInfo(exe, "--headless --convert-to pdf --outdir """ & tmp & """ """ & IO.Path.Combine(tmp, "doc.docx") & """") With {.UseShellExecute = False}
            Process.Start(psi).WaitForExit()
            If Not File.Exists(IO.Path.Combine(tmp, "doc.pdf")) Then Throw New IOException("LibreOffice did not convert the document to PDF.")
            File.Copy(IO.Path.Combine(tmp, "doc.pdf"), path, True)
        Finally
            Directory.Delete(tmp, True)
        End Try
    End Sub

    Function Paras(d As WordprocessingDocument, withHeaders As Boolean) As List(Of W.Paragraph)
        Dim roots As New List(Of OpenXmlElement) From {d.MainDocumentPart.Document.Body}
        If withHeaders Then
            roots.AddRange(d.MainDocumentPart.HeaderParts.Select(Function(h) CType(h.Header, OpenXmlElement)))
            roots.AddRange(d.MainDocumentPart.FooterParts.Select(Function(f) CType(f.Footer, OpenXmlElement)))
        End If
        Return roots.SelectMany(Function(r) r.Descendants(Of W.Paragraph)()).ToList()
    End Function

    ' The part (document, header or footer) that holds an element.
    Function PartOf(d As WordprocessingDocument, el As OpenXmlElement) As OpenXmlPart
        Dim root = If(el.Ancestors().LastOrDefault(), el)
        Dim parts = New OpenXmlPart() {d.MainDocumentPart}.Concat(d.MainDocumentPart.HeaderParts).Concat(d.MainDocumentPart.FooterParts)
        Return parts.First(Function(p) p.RootElement Is root)
    End Function

    ' A run holding the picture inline at its pixel size (96 dpi).
    Function PictureRun(part As OpenXmlPart, img As System.Drawing.Image) As W.Run
        Dim ip = part.AddNewPart(Of ImagePart)("image/png", Nothing)
        Using ms As New MemoryStream
            img.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            ms.Position = 0
            ip.FeedData(ms)
        End Using
        Dim cx = CLng(img.Width) * 9525, cy = CLng(img.Height) * 9525
        Dim id = Threading.Interlocked.Increment(PictureId)
        Return New W.Run(New W.Drawing(
            "<w:drawing xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main""><wp:inline xmlns:wp=""http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing"">" &
            $"<wp:extent cx=""{cx}"" cy=""{cy}""/><wp:docPr id=""{id}"" name=""Picture {id}""/><a:graphic xmlns:a=""http://schemas.openxmlformats.org/drawingml/2006/main"">" &
            "<a:graphicData uri=""http://schemas.openxmlformats.org/drawingml/2006/picture""><pic:pic xmlns:pic=""http://schemas.openxmlformats.org/drawingml/2006/picture"">" &
            $"<pic:nvPicPr><pic:cNvPr id=""{id}"" name=""image{id}.png""/><pic:cNvPicPr/></pic:nvPicPr><pic:blipFill><a:blip r:embed=""{part.GetIdOfPart(ip)}"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""/>" &
            $"<a:stretch><a:fillRect/></a:stretch></pic:blipFill><pic:spPr><a:xfrm><a:off x=""0"" y=""0""/><a:ext cx=""{cx}"" cy=""{cy}""/></a:xfrm><a:prstGeom prst=""rect""><a:avLst/></a:prstGeom></pic:spPr>" &
            "</pic:pic></a:graphicData></a:graphic></wp:inline></w:drawing>"))
    End Function

    ' Appends HTML as runs: b/strong, i/em and u become formatting, br and the end of a block a line break.
    Sub AppendHtml(p As W.Paragraph, html As String)
        ' Attributes and every other tag, such as tables, images, links, fonts and colours, are
        ' dropped here and only their text is kept. Spire.Doc's AppendHTML, by contrast, renders
        ' tables and images.
        Dim b = 0, i = 0, u = 0
        html = Regex.Replace(html, "<(head|style|script)\b[\s\S]*?</\1>", "", RegexOptions.IgnoreCase)
        For Each m As Match In Regex.Matches(html, "<(/?)(\w+)[^>]*>|<[^>]*>|[^<]+")
            Dim tag = m.Groups(2).Value.ToLowerInvariant(), d = If(m.Groups(1).Value = "/", -1, 1)
            If tag = "b" OrElse tag = "strong" Then
                b += d
            ElseIf tag = "i" OrElse tag = "em" Then
                i += d
            ElseIf tag = "u" Then
                u += d
            ElseIf tag = "br" OrElse (d < 0 AndAlso Regex.IsMatch(tag, "^(p|div|li|tr|h\d)$")) Then
                p.AppendChild(New W.Run(New W.Break()))
            ElseIf Not m.Value.StartsWith("<") Then
                Dim t = Regex.Replace(Net.WebUtility.HtmlDecode(m.Value), "\s+", " ")
                If t.Trim().Length = 0 AndAlso Not p.Elements(Of W.Run).Any() Then Continue For
                Dim rp As New W.RunProperties()
                If b > 0 Then rp.AppendChild(New W.Bold())
                If i > 0 Then rp.AppendChild(New W.Italic())
                If u > 0 Then rp.AppendChild(New W.Underline() With {.Val = W.UnderlineValues.Single})
                p.AppendChild(New W.Run(rp, New W.Text(t) With {.Space = SpaceProcessingModeValues.Preserve}))
            End If
        Next
    End Sub
End Module

' The text of a list of paragraphs as one string, each paragraph's own text followed by vbCr, with the
' w:t elements and bookmarks at their offsets. Offsets are those of the moment it was built.
Friend Class WordText
    ReadOnly Texts As New List(Of W.Text), Starts As New List(Of Integer)
    Friend ReadOnly Paras As List(Of W.Paragraph), ParaStarts As New List(Of Integer), ParaEnds As New List(Of Integer)
    Friend ReadOnly Marks As New Dictionary(Of String, Integer())(StringComparer.OrdinalIgnoreCase)
    Friend ReadOnly Value As String

    Sub New(paragraphs As IEnumerable(Of W.Paragraph))
        Paras = paragraphs.ToList()
        Dim sb As New Text.StringBuilder, ids As New Dictionary(Of String, String)
        For Each p In Paras
            ParaStarts.Add(sb.Length)
            For Each el In p.Descendants().Where(Function(x) x.Ancestors(Of W.Paragraph)().First() Is p)
                If TypeOf el Is W.Text Then
                    Texts.Add(DirectCast(el, W.Text)) : Starts.Add(sb.Length) : sb.Append(el.InnerText)
                ElseIf TypeOf el Is W.BookmarkStart Then
                    Dim bs = DirectCast(el, W.BookmarkStart)
                    If bs.Name?.Value IsNot Nothing AndAlso Not Marks.ContainsKey(bs.Name.Value) Then ids(bs.Id.Value) = bs.Name.Value : Marks(bs.Name.Value) = {sb.Length, sb.Length}
                ElseIf TypeOf el Is W.BookmarkEnd AndAlso ids.ContainsKey(DirectCast(el, W.BookmarkEnd).Id.Value) Then
                    Marks(ids(DirectCast(el, W.BookmarkEnd).Id.Value))(1) = sb.Length
                End If
            Next
            ParaEnds.Add(sb.Length) : sb.Append(vbCr)
        Next
        Value = sb.ToString()
    End Sub

    Function Find(what As String, from As Integer, matchCase As Boolean, wholeWord As Boolean) As Integer
        If String.IsNullOrEmpty(what) Then Return -1
        Dim i = System.Math.Max(from, 0) - 1
        Do
            i = Value.IndexOf(what, System.Math.Min(i + 1, Value.Length), If(matchCase, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
            If i < 0 OrElse Not wholeWord Then Return i
            Dim okL = i = 0 OrElse Not (Char.IsLetterOrDigit(what(0)) AndAlso Char.IsLetterOrDigit(Value(i - 1)))
            Dim e = i + what.Length
            Dim okR = e = Value.Length OrElse Not (Char.IsLetterOrDigit(what(what.Length - 1)) AndAlso Char.IsLetterOrDigit(Value(e)))
            If okL AndAlso okR Then Return i
        Loop
    End Function

    ' Replaces every match; returns how many.
    Shared Function ReplaceAll(paragraphs As IEnumerable(Of W.Paragraph), what As String, repl As String, matchCase As Boolean, wholeWord As Boolean) As Integer
        Dim list = paragraphs.ToList(), n = 0, i = 0
        Do
            Dim v As New WordText(list)
            i = v.Find(what, i, matchCase, wholeWord)
            If i < 0 Then Return n
            v.Replace(i, i + what.Length, repl)
            i += If(repl, "").Length : n += 1
        Loop
    End Function

    Function ParaAt(pos As Integer) As Integer
        For k = 0 To Paras.Count - 1
            If pos <= ParaEnds(k) Then Return k
        Next
        Return Paras.Count - 1
    End Function

    ' Replaces the text between two offsets (vbCr/vbLf in the new text become line breaks).
    Sub Replace(s As Integer, e As Integer, repl As String)
        repl = If(repl, "")
        Dim host = -1
        For k = 0 To Texts.Count - 1
            If Starts(k) <= s AndAlso s < Starts(k) + Texts(k).Text.Length Then host = k : Exit For
            If host < 0 AndAlso Starts(k) <= s AndAlso s = Starts(k) + Texts(k).Text.Length AndAlso ParaAt(Starts(k)) = ParaAt(s) Then host = k
        Next
        If host < 0 Then
            Dim t As New W.Text()
            Texts.Add(t) : Starts.Add(s) : host = Texts.Count - 1
            InsertRun(s, New W.Run(t))
        End If
        For k = 0 To Texts.Count - 1
            Dim a = Starts(k), t = Texts(k), txt = If(t.Text, ""), b = a + txt.Length
            If k = host Then
                Dim lines = repl.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(CChar(vbLf)), rest = If(e < b, txt.Substring(e - a), "")
                SetText(t, txt.Substring(0, s - a) & lines(0) & If(lines.Length = 1, rest, ""))
                Dim after As OpenXmlElement = t
                For j = 1 To lines.Length - 1
                    after = after.InsertAfterSelf(New W.Break())
                    after = after.InsertAfterSelf(New W.Text())
                    SetText(DirectCast(after, W.Text), lines(j) & If(j = lines.Length - 1, rest, ""))
                Next
            ElseIf a < e AndAlso b > s Then
                SetText(t, txt.Substring(0, System.Math.Max(s, a) - a) & txt.Substring(System.Math.Min(b, e) - a))
            End If
        Next
    End Sub

    Private Shared Sub SetText(t As W.Text, s As String)
        t.Text = s : t.Space = SpaceProcessingModeValues.Preserve
    End Sub

    ' Puts a run at an offset, splitting the run there if needed.
    Sub InsertRun(pos As Integer, run As W.Run)
        Dim pi = ParaAt(pos)
        For k = 0 To Texts.Count - 1
            Dim t = Texts(k), a = Starts(k), b = a + If(t.Text, "").Length, r = TryCast(t.Parent, W.Run)
            If r Is Nothing OrElse ParaAt(a) <> pi OrElse pos < a OrElse pos > b Then Continue For
            If pos = a Then r.InsertBeforeSelf(run) : Return
            If pos = b Then r.InsertAfterSelf(run) : Return
            Dim r2 = DirectCast(r.CloneNode(True), W.Run), idx = r.ChildElements.ToList().IndexOf(t)
            For Each c In r.ChildElements.Skip(idx + 1).ToList() : c.Remove() : Next
            For Each c In r2.ChildElements.Take(idx).Where(Function(x) Not TypeOf x Is W.RunProperties).ToList() : c.Remove() : Next
            SetText(DirectCast(r2.ChildElements.First(Function(x) TypeOf x Is W.Text), W.Text), t.Text.Substring(pos - a))
            SetText(t, t.Text.Substring(0, pos - a))
            r.InsertAfterSelf(r2) : r.InsertAfterSelf(run)
            Return
        Next
        Paras(pi).AppendChild(run)
    End Sub
End Class
