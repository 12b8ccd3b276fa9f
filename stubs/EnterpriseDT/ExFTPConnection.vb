' Stand-in for EnterpriseDT.Net.Ftp (edtFTPnet): placeholder, to be written.
Namespace EnterpriseDT.Net.Ftp
    Public Class ExFTPConnection
    End Class
    Public Class FTPFile
    End Class
End Namespace
