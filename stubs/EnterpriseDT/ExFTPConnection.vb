' Stand-in for EnterpriseDT.Net.Ftp (edtFTPnet): ExFTPConnection and FTPFile, handing the transfers on to FluentFTP.
' Remote paths are relative to the working directory. As DirectoryWebClass.Upload relies on,
' UploadMultiple/DownloadMultiple leave the working directory at the parent of their remote folder.
' ServerAddress, ServerPort, UserName, Password, Connect, Close and IsConnected are used by GestioneWeb.
Imports FluentFTP

Namespace EnterpriseDT.Net.Ftp

    Public Class ExFTPConnection
        Inherits System.ComponentModel.Component

        Private ftp As FtpClient
        Private cwd As String = "/"
        Public Property ServerAddress As String
        Public Property ServerPort As Integer = 21
        Public Property UserName As String
        Public Property Password As String
        Public Property Timeout As Integer = 10000

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return ftp IsNot Nothing AndAlso ftp.IsConnected
            End Get
        End Property

        Public Sub Connect()
            Close()
            ftp = New FtpClient(ServerAddress, UserName, Password, ServerPort)
            ftp.Config.ConnectTimeout = Timeout
            ftp.Config.ReadTimeout = Timeout
            ftp.Config.DataConnectionConnectTimeout = Timeout
            ftp.Connect()
            cwd = ftp.GetWorkingDirectory()
        End Sub

        Public Sub Close()
            If ftp Is Nothing Then Return
            Try
                ftp.Disconnect()
            Catch
            End Try
            ftp.Dispose()
            ftp = Nothing
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        ' Absolute form of a path given relative to the working directory.
        Private Function Full(path As String) As String
            Dim parts As New List(Of String)
            If Not (path & "").StartsWith("/") Then parts.AddRange(cwd.Split("/"c))
            parts.AddRange((path & "").Split("/"c))
            Dim res As New List(Of String)
            For Each p In parts
                If p = ".." Then
                    If res.Count > 0 Then res.RemoveAt(res.Count - 1)
                ElseIf p <> "" AndAlso p <> "." Then
                    res.Add(p)
                End If
            Next
            Return "/" & String.Join("/", res)
        End Function

        Private Shared Function Parent(abs As String) As String
            Dim i = abs.LastIndexOf("/"c)
            Return If(i <= 0, "/", abs.Substring(0, i))
        End Function

        Public Function GetFileInfos(directory As String) As FTPFile()
            ' FTPFile is filled with name, folder flag and modification time only; the size that
            ' edtFTPnet's FTPFile reports is not carried.
            Return ftp.GetListing(Full(directory)).Select(Function(it) New FTPFile(it.Name, it.Type = FtpObjectType.Directory, it.Modified)).ToArray()
        End Function

        Public Sub ChangeWorkingDirectory(directory As String)
            Dim abs = Full(directory)
            ftp.SetWorkingDirectory(abs)
            cwd = abs
        End Sub

        Public Sub CreateDirectory(directory As String)
            ftp.CreateDirectory(Full(directory))
        End Sub

        Public Sub DeleteDirectory(directory As String)
            ' A refused RMD, such as on a folder that still has contents, throws IOException here,
            ' where edtFTPnet raises its FTPException.
            Dim r = ftp.Execute("RMD " & Full(directory))
            If Not r.Success Then Throw New IO.IOException(r.ErrorMessage)
        End Sub

        Public Sub DeleteDirectoryTree(directory As String)
            ftp.DeleteDirectory(Full(directory))
        End Sub

        Public Sub DeleteFile(remoteFile As String)
            ftp.DeleteFile(Full(remoteFile))
        End Sub

        Public Sub DownloadFile(localPath As String, remoteFile As String)
            If ftp.DownloadFile(localPath, Full(remoteFile), FtpLocalExists.Overwrite) = FtpStatus.Failed Then Throw New IO.IOException("Download failed: " & remoteFile)
        End Sub

        Public Sub UploadFile(localPath As String, remoteFile As String)
            If ftp.UploadFile(localPath, Full(remoteFile), FtpRemoteExists.Overwrite, True) = FtpStatus.Failed Then Throw New IO.IOException("Upload failed: " & remoteFile)
        End Sub

        ' Sends the local folder's files matching wildcard (and, when recursive, its subfolders) into remoteDirectory, creating it.
        Public Sub UploadMultiple(localDirectory As String, remoteDirectory As String, wildcard As String, recursive As Boolean)
            Dim abs = Full(remoteDirectory)
            Send(New IO.DirectoryInfo(localDirectory), abs, wildcard, recursive)
            cwd = Parent(abs)
        End Sub

        Private Sub Send(local As IO.DirectoryInfo, abs As String, wildcard As String, recursive As Boolean)
            abs = Full(abs)
            If Not ftp.DirectoryExists(abs) Then ftp.CreateDirectory(abs)
            For Each f In local.GetFiles(wildcard)
                UploadFile(f.FullName, abs & "/" & f.Name)
            Next
            If recursive Then
                For Each d In local.GetDirectories()
                    Send(d, abs & "/" & d.Name, wildcard, True)
                Next
            End If
        End Sub

        ' Fetches the remote folder's files matching wildcard (and, when recursive, its subfolders) into localDirectory.
        Public Sub DownloadMultiple(localDirectory As String, remoteDirectory As String, wildcard As String, recursive As Boolean)
            Dim abs = Full(remoteDirectory)
            Fetch(localDirectory, abs, wildcard, recursive)
            cwd = Parent(abs)
        End Sub

        Private Sub Fetch(local As String, abs As String, wildcard As String, recursive As Boolean)
            abs = Full(abs)
            IO.Directory.CreateDirectory(local)
            Dim pattern = If(wildcard = "*.*", "*", wildcard.ToLower)
            For Each it In ftp.GetListing(abs)
                Dim target = IO.Path.Combine(local, it.Name)
                If it.Type = FtpObjectType.Directory Then
                    If recursive Then Fetch(target, abs & "/" & it.Name, wildcard, True)
                ElseIf it.Name.ToLower Like pattern Then
                    DownloadFile(target, abs & "/" & it.Name)
                End If
            Next
        End Sub

    End Class

    Public Class FTPFile
        Public Sub New(name As String, isDir As Boolean, modified As Date)
            Me.Name = name
            Me.Dir = isDir
            Me.LastModified = modified
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property Dir As Boolean
        Public ReadOnly Property LastModified As Date
    End Class

End Namespace
