''' <summary>
''' Internet check and one FTP connection, shared by the Directory and File objects.
''' </summary>
Public Class GestioneWeb

    ''' <summary>Host whose port 80 is tried by WebSiteIsAvailable: the program's site (Constants.Site.WebUrl), or the environment variable GESTIONALE_WEB_HOST.</summary>
    Public Shared WebHost As String = If(Environment.GetEnvironmentVariable("GESTIONALE_WEB_HOST"), "www.softwarehouse.example")

    Public Sito As String = String.Empty
    Public Login As String = String.Empty
    Public Password As String = String.Empty
    Public Port As Integer

    Private ReadOnly ftp As New EnterpriseDT.Net.Ftp.ExFTPConnection
    Public ReadOnly Directory As New DirectoryWebClass
    Public ReadOnly File As New FileWebClass

    Public Sub New()
        Directory.MainClass = Me
        Directory.ftpSito = ftp
        File.MainClass = Me
        File.ftpSito = ftp
    End Sub

    ''' <summary>True when WebHost answers on port 80 within 3 seconds.</summary>
    Public Function WebSiteIsAvailable() As Boolean
        If Not Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() Then Return False
        Dim t = Task.Run(Function()
                             Using c As New Net.Sockets.TcpClient
                                 c.Connect(WebHost, 80)
                                 Return c.Connected
                             End Using
                         End Function)
        Try
            Return t.Wait(3000) AndAlso t.Result
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Opens the FTP connection and keeps its data for later reconnections; False when it cannot connect.</summary>
    Public Function ApriFtp(ByVal host As String, ByVal user As String, ByVal password As String, ByVal port As Integer) As Boolean
        Sito = host
        Login = user
        Me.Password = password
        Me.Port = port
        Try
            ftp.ServerAddress = host
            ftp.UserName = user
            ftp.Password = password
            ftp.ServerPort = port
            ftp.Connect()
            Return True
        Catch
            Return False
        End Try
    End Function

    Public Sub Close()
        ftp.Close()
    End Sub

    ''' <summary>Reopens the connection when it has dropped; throws when it cannot.</summary>
    Public Sub TestaConnessione()
        If Not ftp.IsConnected AndAlso Not ApriFtp(Sito, Login, Password, Port) Then
            Throw New InvalidOperationException("FTP: no connection to " & Sito)
        End If
    End Sub

End Class
