' Wraps single-file FTP operations on ftpSito, each calling MainClass.TestaConnessione first, so
' MainClass must be set before use; the listing methods read the same GetFileInfos result in
' different ways.
Imports EnterpriseDT

Public Class FileWebClass

#Region " Variabili "

    Public ftpSito As New EnterpriseDT.Net.Ftp.ExFTPConnection

    Public MainClass As GestioneWeb

#End Region

    ''' <summary>
    ''' Matches any entry name exactly, files and directories alike, unlike the directory-only check
    ''' in DirectoryWebClass.
    ''' </summary>
    Public Function TestaEsistenza(ByVal CartellaFind As String, ByVal FileName As String) As Boolean
        MainClass.TestaConnessione()
        For Each el As Net.Ftp.FTPFile In ftpSito.GetFileInfos(CartellaFind)
            If el.Name = FileName Then
                Return True
            End If
        Next
        Return False
    End Function
    Public Function ListaFiles(ByVal CartellaFind As String) As Specialized.StringCollection
        MainClass.TestaConnessione()
        Dim listFiles As New Specialized.StringCollection
        ' Directories are included along with files.
        For Each el As Net.Ftp.FTPFile In ftpSito.GetFileInfos(CartellaFind)
            listFiles.Add(el.Name)
        Next
        Return listFiles
    End Function
    ''' <summary>
    ''' Builds FtpFileClass items for files only, skipping directories, and copies each name and
    ''' LastModified time.
    ''' </summary>
    Public Function GetListaFiles(ByVal CartellaFind As String) As List(Of FtpFileClass)
        MainClass.TestaConnessione()
        Dim listFiles As New List(Of FtpFileClass)
        For Each el As Net.Ftp.FTPFile In ftpSito.GetFileInfos(CartellaFind)
            If Not el.Dir Then
                Dim tmpf As New FtpFileClass
                tmpf.FileName = el.Name
                tmpf.LastUpdate = el.LastModified
                listFiles.Add(tmpf)
            End If
        Next
        Return listFiles
    End Function
    ''' <summary>
    ''' Parameters go to DownloadFile as local path then remote path; Upload below uses the same
    ''' order.
    ''' </summary>
    Public Sub Download(ByVal FileLocale As String, ByVal FileDownload As String)
        MainClass.TestaConnessione()
        ftpSito.DownloadFile(FileLocale, FileDownload)
    End Sub
    Public Sub Upload(ByVal FileLocale As String, ByVal FileUpload As String)
        MainClass.TestaConnessione()
        ftpSito.UploadFile(FileLocale, FileUpload)
    End Sub
    Public Sub Delete(ByVal FileDelete As String)
        MainClass.TestaConnessione()
        ftpSito.DeleteFile(FileDelete)
    End Sub

End Class
