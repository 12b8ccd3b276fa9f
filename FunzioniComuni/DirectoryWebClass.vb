' Manages folders on an FTP server through the ExFTPConnection in ftpSito, calling
' MainClass.TestaConnessione before any server access, so MainClass must be assigned first.
' TestaEsistenza is the check the others build on: Create and Delete act only after it, and
' FindFreePath probes it for an unused name. Upload uses it on the final segment of a
' slash-separated path, after creating each parent folder with Create.
Imports EnterpriseDT

Public Class DirectoryWebClass

#Region " Variabili "

    Public ftpSito As New EnterpriseDT.Net.Ftp.ExFTPConnection

    Public MainClass As GestioneWeb

#End Region

    ''' <summary>
    ''' Only a directory entry whose name equals CartellaWeb exactly, with a case-sensitive
    ''' comparison, counts; a plain file of that name does not.
    ''' </summary>
    Public Function TestaEsistenza(ByVal PathWeb As String, ByVal CartellaWeb As String) As Boolean
        MainClass.TestaConnessione()
        For Each el As Net.Ftp.FTPFile In ftpSito.GetFileInfos(PathWeb)
            If el.Dir AndAlso el.Name = CartellaWeb Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Names of five characters or fewer are dropped, so "img", "." and ".." never appear.
    ''' </summary>
    Public Function ListaCartelle(ByVal CartellaFind As String) As Specialized.StringCollection
        MainClass.TestaConnessione()
        Dim listFiles As New Specialized.StringCollection
        For Each el As Net.Ftp.FTPFile In ftpSito.GetFileInfos(CartellaFind)
            If el.Dir AndAlso el.Name.Length > 5 Then
                listFiles.Add(el.Name)
            End If
        Next
        Return listFiles
    End Function
    Public Sub Create(ByVal PathWeb As String, ByVal PercorsoCartella As String)
        MainClass.TestaConnessione()
        If Not Me.TestaEsistenza(PathWeb, PercorsoCartella) Then
            ' ("web", "img") gives "web/img"; ("", "img") gives "img".
            If PathWeb.Length > 0 AndAlso Not PathWeb.EndsWith("/") Then
                PathWeb &= "/"
            End If
            ftpSito.CreateDirectory(PathWeb & PercorsoCartella)
        End If
    End Sub
    ''' <summary>
    ''' With "foto" and "foto_1" taken, foto_1 then foto_2 are tried and "foto_2" is returned; if
    ''' every suffix up to 9999 is taken, the _9999 name is returned.
    ''' </summary>
    Public Function FindFreePath(ByVal PathWeb As String, ByVal PercorsoCartella As String) As String
        MainClass.TestaConnessione()
        If Not Me.TestaEsistenza(PathWeb, PercorsoCartella) Then
            Return PercorsoCartella
        End If
        Dim NewP As String = String.Empty
        For i As Integer = 1 To 9999
            NewP = PercorsoCartella & "_" & i.ToString
            If Not Me.TestaEsistenza(PathWeb, NewP) Then
                Exit For
            End If
        Next
        Return NewP
    End Function
    Public Sub Download(ByVal DirectoryLocale As String, ByVal DirectoryDownload As String)
        MainClass.TestaConnessione()
        Me.ftpSito.DownloadMultiple(DirectoryLocale, DirectoryDownload, "*.*", True)
        ' The reopen uses MainClass's stored Sito, Login, Password and Port, so these must be set.
        MainClass.Close()
        MainClass.ApriFtp(MainClass.Sito, MainClass.Login, MainClass.Password, MainClass.Port)
    End Sub
    ''' <summary>
    ''' For "a/b/c", Create("", "a") and Create("a/", "b") run, and then c is uploaded only if it is
    ''' absent under "a/b/". True comes only from a finished upload; an existing final folder or an
    ''' exception gives False.
    ''' </summary>
    Public Function Upload(ByVal CartellaLocale As String, ByVal CartellaUpload As String, Optional Wildcard As String = "*.xml", Optional AlsoFilesDir As Boolean = True) As Boolean
        MainClass.TestaConnessione()
        Dim path As String = String.Empty
        For Each el As String In CartellaUpload.Split("/"c)
            If path & el = CartellaUpload Then
                If Not Me.TestaEsistenza(path, el) Then
                    Try
                        'caricamento di tutti i files principali
                        ftpSito.UploadMultiple(CartellaLocale, path & el, "*.nothing", True)
                        ftpSito.UploadMultiple(CartellaLocale, el, Wildcard, False)

                        'upload delle cartelle e dei sottofile
                        Dim CartelleL As New IO.DirectoryInfo(CartellaLocale)
                        ' A subfolder named "files", in any case, is sent recursively with all its
                        ' files only when AlsoFilesDir is set; other subfolders get only Wildcard
                        ' matches.
                        For Each dc As IO.DirectoryInfo In CartelleL.GetDirectories
                            If dc.Name.ToLower = "files" Then
                                If AlsoFilesDir Then
                                    'upload con tutti i files 
                                    ftpSito.UploadMultiple(dc.FullName, el & "/" & dc.Name, "*.*", True)
                                End If
                            Else
                                'carica la prima riga dei files
                                ftpSito.UploadMultiple(dc.FullName, el & "/" & dc.Name, Wildcard, False)
                            End If

                            If dc.Name.ToLower <> "files" OrElse AlsoFilesDir Then
                                'carica la seconda riga, se esiste
                                Me.ftpSito.ChangeWorkingDirectory(dc.Name)
                                Dim secdir As New IO.DirectoryInfo(dc.FullName)
                                For Each sdir As IO.DirectoryInfo In secdir.GetDirectories
                                    ftpSito.UploadMultiple(sdir.FullName, sdir.Name, Wildcard, False)
                                Next
                            End If
                            ' Runs after every subfolder, so relative names resolve from the same
                            ' directory on the next pass.
                            Me.ftpSito.ChangeWorkingDirectory("/" & path)
                        Next

                        Return True
                    Catch ex As Exception
                    End Try
                End If
            Else
                'CREO
                Me.Create(path, el)
            End If
            ' path gains each processed segment plus "/", and the equality test compares that
            ' value with CartellaUpload.
            path &= el & "/"
        Next
        Return False
    End Function
    Public Sub Delete(ByVal PathWeb As String, ByVal PercorsoCartella As String)
        MainClass.TestaConnessione()
        If Me.TestaEsistenza(PathWeb, PercorsoCartella) Then
            Try
                ' An empty PathWeb stays empty, so the folder is taken relative to the current
                ' working directory, as in TestaEsistenza. An
                ' empty folder is removed with DeleteDirectory, otherwise the whole tree is
                ' removed; exceptions do not reach the caller.
                If PathWeb.Length > 0 AndAlso Not PathWeb.EndsWith("/") Then
                    PathWeb &= "/"
                End If
                If ftpSito.GetFileInfos(PathWeb & PercorsoCartella).Length = 0 Then
                    Me.ftpSito.DeleteDirectory(PathWeb & PercorsoCartella)
                Else
                    Me.ftpSito.DeleteDirectoryTree(PathWeb & PercorsoCartella)
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

End Class
