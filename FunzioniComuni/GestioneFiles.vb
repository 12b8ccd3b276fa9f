''' <summary>
''' File and folder helpers used through the .File and .Directory child objects.
''' </summary>
Public Class GestioneFiles

    Public ReadOnly File As New FileClass
    Public ReadOnly Directory As New DirectoryClass

    Public Class FileClass

        Public Function TestaEsistenza(ByVal path As String) As Boolean
            Return IO.File.Exists(path)
        End Function

        ''' <summary>A missing file is not an error.</summary>
        Public Sub Delete(ByVal path As String)
            If IO.File.Exists(path) Then IO.File.Delete(path)
        End Sub

        ''' <summary>Drops the characters a Windows file name cannot hold (\ / : * ? " &lt; &gt; | and control characters).</summary>
        Public Function GetValidName(ByVal name As String) As String
            Dim sb As New Text.StringBuilder
            For Each c As Char In If(name, String.Empty)
                If Not Char.IsControl(c) AndAlso "\/:*?""<>|".IndexOf(c) < 0 Then sb.Append(c)
            Next
            Return sb.ToString.Trim.TrimEnd("."c)
        End Function

        ''' <summary>
        ''' The path, or, when Scritti already holds it, the path with "_" and its number among the
        ''' files of the run before the extension. The path returned is added to Scritti, the paths
        ''' already written in the run.
        ''' </summary>
        Public Function GetUnusedName(ByVal path As String, ByVal scritti As HashSet(Of String)) As String
            If Not scritti.Add(path) Then
                path = path.Substring(0, path.Length - IO.Path.GetExtension(path).Length) & "_" & (scritti.Count + 1) & IO.Path.GetExtension(path)
                scritti.Add(path)
            End If
            Return path
        End Function

        ''' <summary>
        ''' Gives the file the dates of the program's own files, so they do not show when it was last
        ''' written. Never throws.
        ''' </summary>
        Public Sub ChangeFileDates(ByVal path As String)
            Try
                Dim d As Date = IO.File.GetLastWriteTime(GetType(GestioneFiles).Assembly.Location)
                IO.File.SetCreationTime(path, d)
                IO.File.SetLastWriteTime(path, d)
                IO.File.SetLastAccessTime(path, d)
            Catch
            End Try
        End Sub

        Public Function GetFileSize(ByVal path As String) As Long
            Return New IO.FileInfo(path).Length
        End Function

    End Class

    Public Class DirectoryClass

        Public Function TestaEsistenza(ByVal path As String) As Boolean
            Return IO.Directory.Exists(path)
        End Function

        ''' <summary>An existing folder is left as it is.</summary>
        Public Sub Create(ByVal path As String)
            IO.Directory.CreateDirectory(path)
        End Sub

        ''' <summary>Removes the folder with everything in it; a missing folder is not an error.</summary>
        Public Sub Delete(ByVal path As String)
            If IO.Directory.Exists(path) Then IO.Directory.Delete(path, True)
        End Sub

        ''' <summary>Copies the folder's files and subfolders into dest, overwriting files there.</summary>
        Public Sub Copy(ByVal source As String, ByVal dest As String)
            IO.Directory.CreateDirectory(dest)
            Dim src As New IO.DirectoryInfo(source)
            For Each f As IO.FileInfo In src.GetFiles()
                f.CopyTo(IO.Path.Combine(dest, f.Name), True)
            Next
            For Each d As IO.DirectoryInfo In src.GetDirectories()
                Copy(d.FullName, IO.Path.Combine(dest, d.Name))
            Next
        End Sub

    End Class

End Class
