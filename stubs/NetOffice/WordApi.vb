' Stand-in for NetOffice.WordApi (Word automation), also made by CreateObject("Word.Application") through the
' ProgId of Application: documents opened from .docx templates (even named .doc) and edited through a Selection
' over the text of the body's paragraphs (Find, replace, table rows copied, pasted and removed, bookmarks,
' pictures, shapes), handing on to DocumentFormat.OpenXml; SaveAs writes .docx, ExportAsFixedFormat a PDF through
' LibreOffice. GoTo(page) goes to the start of the document; a "line" is a paragraph, or a whole row in a table.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports NetOffice.WordApi.Enums
Imports W = DocumentFormat.OpenXml.Wordprocessing

Namespace NetOffice.WordApi.Enums
    Public Enum WdExportFormat
        wdExportFormatPDF = 17
    End Enum
    Public Enum WdFindWrap
        wdFindContinue = 1
    End Enum
    Public Enum WdGoToDirection
        wdGoToPrevious = 3
    End Enum
    Public Enum WdGoToItem
        wdGoToPage = 1
    End Enum
    Public Enum WdMovementType
        wdExtend = 1
    End Enum
    Public Enum WdRecoveryType
        wdPasteDefault = 0
    End Enum
    Public Enum WdReplace
        wdReplaceAll = 2
    End Enum
    Public Enum WdUnits
        wdCharacter = 1
        wdLine = 5
    End Enum
End Namespace

Namespace NetOffice.WordApi
    <System.Runtime.InteropServices.ProgId("Word.Application")>
    Public Class Application
        Implements IDisposable
        Friend Docs As New List(Of Document), Active As Document, Clip As Object

        Public ReadOnly Property Documents As Documents
            Get
                Return New Documents(Me)
            End Get
        End Property
        Public ReadOnly Property ActiveDocument As Document
            Get
                Return Active
            End Get
        End Property
        Public ReadOnly Property Selection As Selection
            Get
                Return Active?.Sel
            End Get
        End Property
        Public Sub Quit()
            For Each d In Docs.ToList() : d.Close() : Next
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Quit()
        End Sub
    End Class

    Public Class Documents
        ReadOnly App As Application
        Friend Sub New(app As Application)
            Me.App = app
        End Sub
        Public Function Open(fileName As String) As Document
            Return New Document(App, WordFile.Open(fileName))
        End Function
        Public Function Add() As Document
            Return New Document(App, WordFile.CreateEmpty())
        End Function
    End Class

    Public Class Document
        Implements IDisposable
        Friend ReadOnly App As Application, Sel As Selection
        Friend Pkg As WordprocessingDocument
        Friend Sub New(app As Application, pkg As WordprocessingDocument)
            Me.App = app : Me.Pkg = pkg : Sel = New Selection(Me)
            app.Docs.Add(Me) : app.Active = Me
        End Sub
        Friend Function View() As WordText
            Return New WordText(WordFile.Paras(Pkg, False))
        End Function
        Public ReadOnly Property Shapes As Shapes
            Get
                Return New Shapes(Me)
            End Get
        End Property
        Public Sub Activate()
            App.Active = Me
        End Sub
        Public Sub SaveAs(fileName As String)
            WordFile.Save(Pkg, fileName, False)
        End Sub
        Public Sub ExportAsFixedFormat(outputFileName As String, exportFormat As WdExportFormat)
            WordFile.Save(Pkg, outputFileName, True)
        End Sub
        ''' <summary>
        ''' saveChanges is not read: closing never writes the file, while Word given wdSaveChanges
        ''' would save it first.
        ''' </summary>
        Public Sub Close(Optional saveChanges As Object = Nothing)
            App.Docs.Remove(Me)
            If App.Active Is Me Then App.Active = App.Docs.LastOrDefault()
            Pkg?.Dispose() : Pkg = Nothing
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            If Pkg IsNot Nothing Then Close()
        End Sub
    End Class

    Public Class Selection
        Friend ReadOnly Doc As Document
        Friend Start, [End] As Integer
        Public ReadOnly Property Find As New Find(Me)
        Friend Sub New(doc As Document)
            Me.Doc = doc
        End Sub
        Friend Function View() As WordText
            Return Doc.View()
        End Function
        Friend Sub SetRange(s As Integer, e As Integer)
            Start = s : [End] = System.Math.Max(s, e)
        End Sub

        Public Property Text As String
            Get
                Dim v = View()
                Return v.Value.Substring(Start, [End] - Start)
            End Get
            Set(value As String)
                View().Replace(Start, [End], value)
                SetRange(Start, Start + If(value, "").Length)
            End Set
        End Property

        Public Sub [GoTo](what As WdGoToItem, which As WdGoToDirection, count As Integer)
            SetRange(0, 0)
        End Sub
        Public Sub WholeStory()
            SetRange(0, View().Value.Length)
        End Sub
        Public Sub HomeKey(Optional unit As Object = Nothing, Optional extend As Object = Nothing)
            Dim v = View()
            ' unit and extend are not read: the selection always collapses to its paragraph start,
            ' where Word with wdExtend would keep the selection's end and extend it back, and with
            ' wdStory would go to the document start.
            SetRange(v.ParaStarts(v.ParaAt(Start)), v.ParaStarts(v.ParaAt(Start)))
        End Sub
        Public Sub EndKey(Optional unit As Object = Nothing, Optional extend As Object = Nothing)
            ' unit is not read, so even wdStory stops at the end of the current paragraph instead
            ' of the end of the document as in Word.
            Dim v = View(), e = v.ParaEnds(v.ParaAt([End]))
            SetRange(If(CInt(If(extend, 0)) = WdMovementType.wdExtend, Start, e), e)
        End Sub
        ' One line down: to the start of the paragraph after the current one, or after the current table row.
        Public Sub MoveDown(Optional unit As Object = Nothing, Optional count As Object = 1, Optional extend As Object = 0)
            Dim v = View(), e = [End]
            For n = 1 To CInt(count)
                Dim k = v.ParaAt(e), row = v.Paras(k).Ancestors(Of W.TableRow)().FirstOrDefault()
                If row IsNot Nothing Then k = v.Paras.FindLastIndex(Function(p) p.Ancestors(Of W.TableRow)().FirstOrDefault() Is row)
                e = System.Math.Min(v.ParaEnds(k) + 1, v.ParaEnds(v.Paras.Count - 1))
            Next
            SetRange(If(CInt(extend) = WdMovementType.wdExtend, Start, e), e)
        End Sub
        Public Sub MoveLeft(Optional unit As Object = Nothing, Optional count As Object = 1, Optional extend As Object = 0)
            If CInt(extend) = WdMovementType.wdExtend Then SetRange(Start, System.Math.Max(Start, [End] - CInt(count))) Else SetRange(System.Math.Max(0, Start - CInt(count)), System.Math.Max(0, Start - CInt(count)))
        End Sub
        Public Sub MoveRight(Optional unit As Object = Nothing, Optional count As Object = 1, Optional extend As Object = 0)
            Dim e = System.Math.Min([End] + CInt(count) - If(Start < [End], 1, 0), View().Value.Length)
            SetRange(If(CInt(extend) = WdMovementType.wdExtend, Start, e), e)
        End Sub

        ' The table rows the selection spans, when it runs from one cell paragraph into another.
        Private Function Rows(v As WordText) As List(Of W.TableRow)
            Dim a = v.ParaAt(Start), b = v.ParaAt([End])
            If a = b Then Return New List(Of W.TableRow)
            Dim rs = Enumerable.Range(a, b - a + 1).Select(Function(k) v.Paras(k).Ancestors(Of W.TableRow)().FirstOrDefault()).ToList()
            If rs.Contains(Nothing) Then Return New List(Of W.TableRow)
            Return rs.Distinct().ToList()
        End Function

        Public Sub Copy()
            Dim v = View(), rs = Rows(v)
            If Start = 0 AndAlso [End] >= v.Value.Length - 1 Then
                ' The copy is held on the Application object rather than the system clipboard, so
                ' only a paste through the same Application sees it.
                Doc.App.Clip = WordFile.Bytes(Doc.Pkg)
            ElseIf rs.Count > 0 Then
                Doc.App.Clip = rs.Select(Function(r) r.CloneNode(True)).ToList()
            Else
                Doc.App.Clip = Text
            End If
        End Sub
        Public Sub PasteAndFormat(type As WdRecoveryType)
            If TypeOf Doc.App.Clip Is Byte() Then
                ' A whole-document copy replaces the target document wholesale instead of being
                ' inserted at the selection as in Word.
                Doc.Pkg.Dispose()
                Doc.Pkg = WordFile.FromBytes(DirectCast(Doc.App.Clip, Byte()))
                SetRange(0, 0)
            ElseIf TypeOf Doc.App.Clip Is String Then
                Text = DirectCast(Doc.App.Clip, String)
            Else
                PasteAppendTable()
            End If
        End Sub
        ' Puts the copied rows after the table row at (or just before) the insertion point.
        Public Sub PasteAppendTable()
            Dim rows = TryCast(Doc.App.Clip, List(Of OpenXmlElement))
            If rows Is Nothing Then Return
            Dim v = View(), p = v.Paras(v.ParaAt([End]))
            Dim row = If(p.Ancestors(Of W.TableRow)().FirstOrDefault(), v.Paras(v.ParaAt(System.Math.Max(0, [End] - 1))).Ancestors(Of W.TableRow)().FirstOrDefault())
            If row Is Nothing Then Return
            For Each r In rows.AsEnumerable().Reverse()
                row.InsertAfterSelf(r.CloneNode(True))
            Next
        End Sub
        Public Sub Delete(Optional unit As Object = Nothing, Optional count As Object = 1)
            Dim v = View()
            ' On a collapsed selection the deletion stops at the paragraph end, where Word would
            ' go on past the paragraph mark into the next paragraph.
            If Start = [End] Then [End] = System.Math.Min(Start + CInt(count), v.ParaEnds(v.ParaAt(Start)))
            v.Replace(Start, [End], "")
            SetRange(Start, Start)
        End Sub
        ' With whole rows selected the rows go; otherwise the selection, or the character before the insertion point.
        Public Sub TypeBackspace()
            Dim v = View(), rs = Rows(v)
            If rs.Count > 0 Then
                For Each r In rs : r.Remove() : Next
                SetRange(v.ParaStarts(v.ParaAt(Start)), v.ParaStarts(v.ParaAt(Start)))
            ElseIf Start < [End] Then
                Delete()
            ElseIf Start > v.ParaStarts(v.ParaAt(Start)) Then
                ' At a paragraph start nothing happens, where Word would join the paragraph to the
                ' one before.
                v.Replace(Start - 1, Start, "")
                SetRange(Start - 1, Start - 1)
            End If
        End Sub

        Public ReadOnly Property Bookmarks As Bookmarks
            Get
                Dim v = View()
                Return New Bookmarks(Me, v.Marks.Where(Function(m) m.Value(0) >= Start AndAlso m.Value(1) <= [End]).Select(Function(m) m.Key).ToList())
            End Get
        End Property
        Public ReadOnly Property InlineShapes As InlineShapes
            Get
                Return New InlineShapes(Me)
            End Get
        End Property

        ' Replaces the selection with the picture.
        Friend Sub AddPicture(fileName As String)
            Using img = System.Drawing.Image.FromFile(fileName.Replace("\"c, IO.Path.DirectorySeparatorChar))
                Dim v = View(), p = v.Paras(v.ParaAt(Start))
                Dim run = WordFile.PictureRun(WordFile.PartOf(Doc.Pkg, p), img)
                v.Replace(Start, [End], "")
                View().InsertRun(Start, run)
                SetRange(Start, Start)
            End Using
        End Sub
    End Class

    Public Class Find
        ReadOnly Sel As Selection
        Public Property Text As String
        Public ReadOnly Property Replacement As New Replacement
        Public Property Forward As Boolean = True
        Public Property Wrap As WdFindWrap
        Public Property Format As Boolean
        Public Property MatchCase As Boolean
        Public Property MatchWholeWord As Boolean
        Public Property MatchWildcards As Boolean
        Public Property MatchSoundsLike As Boolean
        Public Property MatchAllWordForms As Boolean
        Public ReadOnly Property Found As Boolean

        Friend Sub New(sel As Selection)
            Me.Sel = sel
        End Sub
        Public Sub ClearFormatting()
        End Sub

        ' Finds Text forward from the selection (wrapping with wdFindContinue) and selects it; with
        ' Replace:=wdReplaceAll replaces every occurrence in the document with Replacement.Text.
        Public Function Execute(Optional Replace As Object = Nothing) As Boolean
            If Replace IsNot Nothing AndAlso CInt(Replace) = WdReplace.wdReplaceAll Then
                _Found = WordText.ReplaceAll(WordFile.Paras(Sel.Doc.Pkg, False), Text, Replacement.Text, MatchCase, MatchWholeWord) > 0
                Return Found
            End If
            ' Forward, Format, MatchWildcards, MatchSoundsLike and MatchAllWordForms are not read:
            ' the search always runs forward over plain text, where Word would search backward or
            ' treat Text as a wildcard pattern.
            Dim v = Sel.View(), i = v.Find(Text, Sel.End, MatchCase, MatchWholeWord)
            If i < 0 AndAlso Wrap = WdFindWrap.wdFindContinue Then i = v.Find(Text, 0, MatchCase, MatchWholeWord)
            _Found = i >= 0
            If Found Then Sel.SetRange(i, i + Text.Length)
            Return Found
        End Function
    End Class

    Public Class Replacement
        Public Property Text As String
        Public Sub ClearFormatting()
        End Sub
    End Class

    Public Class Bookmarks
        ReadOnly Sel As Selection, Names As List(Of String)
        Friend Sub New(sel As Selection, names As List(Of String))
            Me.Sel = sel : Me.Names = names
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return Names.Count
            End Get
        End Property
        Public Function Exists(name As String) As Boolean
            Return Names.Contains(name, StringComparer.OrdinalIgnoreCase)
        End Function
        Default Public ReadOnly Property Item(name As String) As Bookmark
            Get
                If Not Exists(name) Then Throw New ArgumentException("No bookmark " & name)
                Return New Bookmark With {.Sel = Sel, .Name = name}
            End Get
        End Property
    End Class

    Public Class Bookmark
        Friend Sel As Selection, Name As String
        Public Sub [Select]()
            Dim r = Sel.View().Marks(Name)
            Sel.SetRange(r(0), r(1))
        End Sub
    End Class

    Public Class InlineShapes
        ReadOnly Sel As Selection
        Friend Sub New(sel As Selection)
            Me.Sel = sel
        End Sub
        ''' <summary>
        ''' linkToFile and saveWithDocument are not read: the picture is always embedded, never
        ''' linked.
        ''' </summary>
        Public Sub AddPicture(fileName As String, Optional linkToFile As Object = Nothing, Optional saveWithDocument As Object = Nothing)
            Sel.AddPicture(fileName)
        End Sub
    End Class

    ' Floating shapes: DrawingML anchors and VML pictures (the VML copy kept as fallback of an anchor is left out).
    Public Class Shapes
        Implements IEnumerable
        ReadOnly Items As List(Of Shape)
        Friend Sub New(doc As Document)
            Items = doc.Pkg.MainDocumentPart.Document.Body.Descendants().
                Where(Function(e) (TypeOf e Is DocumentFormat.OpenXml.Drawing.Wordprocessing.Anchor OrElse TypeOf e Is W.Picture) AndAlso Not e.Ancestors(Of AlternateContentFallback)().Any()).
                Select(Function(e) New Shape(doc, e)).ToList()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class Shape
        ReadOnly Doc As Document, El As OpenXmlElement
        Friend Sub New(doc As Document, el As OpenXmlElement)
            Me.Doc = doc : Me.El = el
        End Sub
        ' Selects the shape's text, or the paragraph it is anchored in.
        Public Sub [Select]()
            Dim v = Doc.View(), inner = El.Descendants(Of W.Paragraph)().ToList()
            If inner.Count = 0 Then inner.Add(El.Ancestors(Of W.Paragraph)().First())
            Dim a = v.Paras.IndexOf(inner.First()), b = v.Paras.IndexOf(inner.Last())
            Doc.Sel.SetRange(v.ParaStarts(a), v.ParaEnds(b))
        End Sub
    End Class
End Namespace
