''' <summary>
''' String helpers.
''' </summary>
Public Class FormattaStringhe

    ''' <summary>The rightmost n characters; the whole string when it is shorter than n.</summary>
    Public Function Stringa_Destra(ByVal s As String, ByVal n As Integer) As String
        If s Is Nothing OrElse n <= 0 Then Return String.Empty
        Return If(s.Length <= n, s, s.Substring(s.Length - n))
    End Function

    ''' <summary>s written count times in a row.</summary>
    Public Function String_Repeat(ByVal s As String, ByVal count As Integer) As String
        Return String.Concat(Enumerable.Repeat(s, Math.Max(count, 0)))
    End Function

    ''' <summary>
    ''' The mail address as a folder name: lower case, every character other than a letter or a
    ''' digit becomes "_" (mario.rossi@example.it gives mario_rossi_example_it).
    ''' </summary>
    Public Function Mail_to_String(ByVal mail As String) As String
        Return New String(If(mail, String.Empty).Trim.ToLower.Select(Function(c) If(Char.IsLetterOrDigit(c), c, "_"c)).ToArray)
    End Function

    ''' <summary>
    ''' s as literal text inside a quoted RowFilter LIKE pattern: single quotes are doubled, and
    ''' [, * and % are bracketed so each matches itself (D'Amico [50%] gives D''Amico [[]50[%]]).
    ''' </summary>
    Public Function Like_Letterale(ByVal s As String) As String
        Return s.Replace("'", "''").Replace("[", "[[]").Replace("*", "[*]").Replace("%", "[%]")
    End Function

End Class
