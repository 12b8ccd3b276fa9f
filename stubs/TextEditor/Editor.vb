' Stand-in for TextEditor.Editor (an HTML text editor): a RichTextBox showing the text of BodyHtml.
' BodyHtml gives back the HTML it was given while the text is unchanged, else the edited text as HTML.
Imports System.Net
Imports System.Text.RegularExpressions

Namespace TextEditor
    Public Class Editor : Inherits RichTextBox
        Private Html As String = ""
        Private Shown As String = ""

        Public Property BodyHtml As String
            Get
                If MyBase.Text = Shown Then Return Html
                Return String.Join("<br>", MyBase.Text.Replace(vbCr, "").Split(CChar(vbLf)).Select(Function(l) WebUtility.HtmlEncode(l)))
            End Get
            Set(value As String)
                Dim t As String = If(value, "")
                If Regex.IsMatch(t, "<[a-zA-Z/!]") Then
                    t = Regex.Replace(t, "<(head|style|script)\b.*?</\1\s*>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                    t = Regex.Replace(t, "\s+", " ")
                    t = Regex.Replace(t, "<br\s*/?>|</(p|div|li|tr|h\d)\s*>", vbLf, RegexOptions.IgnoreCase)
                    t = Regex.Replace(WebUtility.HtmlDecode(Regex.Replace(t, "<[^>]*>", "")), " *\n *", vbLf).Trim()
                End If
                MyBase.Text = t
                Shown = MyBase.Text
                Html = If(value, "")
            End Set
        End Property
    End Class
End Namespace
