' Stand-in for Spire.Doc: Document (open a .docx template, even one named .doc; find and replace in the body,
' headers and footers; sections, tables and rows to clone and add; save as .docx or as PDF through LibreOffice),
' Paragraph (Replace, AppendHTML, AppendPicture), TextSelection and TextRange, handing on to DocumentFormat.OpenXml.
Imports DocumentFormat.OpenXml.Packaging
Imports Spire.Doc.Documents
Imports W = DocumentFormat.OpenXml.Wordprocessing

Namespace Spire.Doc
    Public Enum FileFormat
        Auto
        Doc
        PDF
    End Enum

    Public Class Document
        Implements IDisposable
        Friend Pkg As WordprocessingDocument
        Public ReadOnly Property Sections As New SectionCollection

        Public Sub New()
            Pkg = WordFile.CreateEmpty()
        End Sub

        Public Sub New(fileName As String)
            InsertTextFromFile(fileName, FileFormat.Auto)
        End Sub

        ' Loads the file's content in place of this document's (the callers use it on new documents).
        Public Sub InsertTextFromFile(fileName As String, fileFormat As FileFormat)
            Pkg?.Dispose()
            Pkg = WordFile.Open(fileName)
            Sections.Clear()
            Sections.Add(New Section(Me))
        End Sub

        Public Function AddSection() As Section
            ' Every Section here works on the same single body, so AddSection adds no section
            ' break and tables reached through any Section are the body's tables, unlike
            ' Spire.Doc, where each section holds its own body.
            Sections.Add(New Section(Me))
            Return Sections(Sections.Count - 1)
        End Function

        Public Function Replace(matchString As String, newValue As String, caseSensitive As Boolean, wholeWord As Boolean) As Integer
            Return WordText.ReplaceAll(WordFile.Paras(Pkg, True), matchString, newValue, caseSensitive, wholeWord)
        End Function

        Public Function FindString(matchString As String, caseSensitive As Boolean, wholeWord As Boolean) As TextSelection
            Dim v As New WordText(WordFile.Paras(Pkg, True))
            Dim i = v.Find(matchString, 0, caseSensitive, wholeWord)
            If i < 0 Then Return Nothing
            Return New TextSelection(New Paragraph(Me, v.Paras(v.ParaAt(i))))
        End Function

        Public Sub SaveToFile(fileName As String, fileFormat As FileFormat)
            ' FileFormat.Doc still writes a .docx package, where Spire.Doc would write the older
            ' binary .doc format.
            WordFile.Save(Pkg, fileName, fileFormat = FileFormat.PDF)
        End Sub

        Public Sub Close()
            Pkg?.Dispose()
            Pkg = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class SectionCollection
        Inherits List(Of Section)
    End Class

    Public Class Section
        ReadOnly Doc As Document
        Friend Sub New(doc As Document)
            Me.Doc = doc
        End Sub
        Friend ReadOnly Property Body As W.Body
            Get
                Return Doc.Pkg.MainDocumentPart.Document.Body
            End Get
        End Property
        Public ReadOnly Property Tables As TableCollection
            Get
                Return New TableCollection(Body)
            End Get
        End Property
        Public ReadOnly Property PageSetup As PageSetup
            Get
                Return New PageSetup(Body)
            End Get
        End Property
    End Class

    Public Class PageSetup
        ReadOnly Body As W.Body
        Friend Sub New(body As W.Body)
            Me.Body = body
        End Sub
        Public WriteOnly Property Orientation As PageOrientation
            Set(value As PageOrientation)
                ' The value is not read: any setting turns the page to landscape by making the
                ' longer side the width, where Spire.Doc would honour a portrait value.
                Dim sp = If(Body.GetFirstChild(Of W.SectionProperties)(), Body.AppendChild(New W.SectionProperties()))
                Dim sz = If(sp.GetFirstChild(Of W.PageSize)(), sp.AppendChild(New W.PageSize()))
                Dim a = If(sz.Width?.Value, 11906UI), b = If(sz.Height?.Value, 16838UI)
                sz.Width = Math.Max(a, b) : sz.Height = Math.Min(a, b) : sz.Orient = W.PageOrientationValues.Landscape
            End Set
        End Property
    End Class

    Public Class TableCollection
        ReadOnly Body As W.Body
        Friend Sub New(body As W.Body)
            Me.Body = body
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As Table
            Get
                Return New Table(Body.Elements(Of W.Table)().ElementAt(index))
            End Get
        End Property
        ' Appends the table (and an empty paragraph, so that tables added in a row stay apart).
        Public Function Add(table As Table) As Integer
            Dim t = If(table.El.Parent Is Nothing, table.El, table.El.CloneNode(True))
            Dim sp = Body.GetFirstChild(Of W.SectionProperties)()
            If sp Is Nothing Then Body.Append(t, New W.Paragraph()) Else sp.InsertBeforeSelf(t).InsertAfterSelf(New W.Paragraph())
            Return Body.Elements(Of W.Table)().Count() - 1
        End Function
    End Class

    Public Class Table
        Friend ReadOnly El As W.Table
        Friend Sub New(el As W.Table)
            Me.El = el
        End Sub
        Public ReadOnly Property Rows As RowCollection
            Get
                Return New RowCollection(El)
            End Get
        End Property
        Public Function Clone() As Table
            Return New Table(DirectCast(El.CloneNode(True), W.Table))
        End Function
    End Class

    Public Class RowCollection
        ReadOnly Tbl As W.Table
        Friend Sub New(tbl As W.Table)
            Me.Tbl = tbl
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As TableRow
            Get
                Return New TableRow(Tbl.Elements(Of W.TableRow)().ElementAt(index))
            End Get
        End Property
        Public Function Add(row As TableRow) As Integer
            Tbl.AppendChild(If(row.El.Parent Is Nothing, row.El, row.El.CloneNode(True)))
            Return Tbl.Elements(Of W.TableRow)().Count() - 1
        End Function
    End Class

    Public Class TableRow
        Friend ReadOnly El As W.TableRow
        Friend Sub New(el As W.TableRow)
            Me.El = el
        End Sub
        Public Function Clone() As TableRow
            Return New TableRow(DirectCast(El.CloneNode(True), W.TableRow))
        End Function
    End Class
End Namespace

Namespace Spire.Doc.Documents
    Public Enum PageOrientation
        Landscape = 1
    End Enum

    Public Class Paragraph
        ReadOnly Doc As Document, El As W.Paragraph
        Friend Sub New(doc As Document, el As W.Paragraph)
            Me.Doc = doc : Me.El = el
        End Sub
        Public Function Replace(matchString As String, newValue As String, caseSensitive As Boolean, wholeWord As Boolean) As Integer
            Return WordText.ReplaceAll({El}.Concat(El.Descendants(Of W.Paragraph)()), matchString, newValue, caseSensitive, wholeWord)
        End Function
        Public Sub AppendHTML(html As String)
            WordFile.AppendHtml(El, If(html, ""))
        End Sub
        Public Sub AppendPicture(image As System.Drawing.Image)
            El.AppendChild(WordFile.PictureRun(WordFile.PartOf(Doc.Pkg, El), image))
        End Sub
    End Class

    Public Class TextSelection
        ReadOnly Owner As Paragraph
        Friend Sub New(owner As Paragraph)
            Me.Owner = owner
        End Sub
        Public Function GetAsOneRange() As Fields.TextRange
            Return New Fields.TextRange(Owner)
        End Function
    End Class
End Namespace

Namespace Spire.Doc.Fields
    Public Class TextRange
        Public ReadOnly Property OwnerParagraph As Paragraph
        Friend Sub New(owner As Paragraph)
            OwnerParagraph = owner
        End Sub
    End Class
End Namespace
