Imports System.Net.Mail

''' <summary>
''' Sends a MailObjectClass through the SMTP server of a SmtpClientClass. The result is an empty
''' string when the mail went out, otherwise the error text.
''' </summary>
Public Class GestioneMail

    Public Function SendMail(ByVal smtp As SmtpClientClass, ByVal mail As MailObjectClass, ByVal confermaLettura As Boolean) As String
        Return Invia(smtp, mail, confermaLettura, False)
    End Function

    ''' <summary>Certified mail (PEC): the same, over an encrypted connection.</summary>
    Public Function SendMailCertified(ByVal smtp As SmtpClientClass, ByVal mail As MailObjectClass, ByVal confermaLettura As Boolean) As String
        Return Invia(smtp, mail, confermaLettura, True)
    End Function

    Private Function Invia(ByVal smtp As SmtpClientClass, ByVal mail As MailObjectClass, ByVal confermaLettura As Boolean, ByVal ssl As Boolean) As String
        Try
            ' The attachments are disposed by themselves too: Mono's MailMessage leaves their files open.
            Using msg As New MailMessage, client As New SmtpClient(smtp.Dominio), allegati As AttachmentCollection = msg.Attachments
                msg.From = New MailAddress(mail.FromAddress, mail.FromName)
                For Each a As String In mail.ToAddress.Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                    msg.To.Add(a.Trim)
                Next
                msg.Subject = mail.Subject
                msg.Body = mail.Body
                msg.IsBodyHtml = mail.BodyIsHtml
                For Each p As String In mail.Attachments
                    If p.Length > 0 Then allegati.Add(New Attachment(p))
                Next
                If confermaLettura Then msg.Headers.Add("Disposition-Notification-To", mail.FromAddress)
                If smtp.Port > 0 Then client.Port = smtp.Port
                client.EnableSsl = ssl
                ' The sender's address is the account name on the server.
                If smtp.Password.Length > 0 Then client.Credentials = New Net.NetworkCredential(mail.FromAddress, smtp.Password)
                client.Send(msg)
            End Using
            Return String.Empty
        Catch ex As Exception
            Return mail.ToAddress & ": " & ex.Message & If(ex.InnerException Is Nothing, "", " " & ex.InnerException.Message)
        End Try
    End Function

End Class

Public Class MailObjectClass
    Public FromAddress As String = String.Empty
    Public FromName As String = String.Empty
    Public ToAddress As String = String.Empty
    Public Subject As String = String.Empty
    Public Body As String = String.Empty
    Public BodyIsHtml As Boolean
    Public ReadOnly Attachments As New List(Of String)
End Class

Public Class SmtpClientClass
    ''' <summary>Host name of the SMTP server.</summary>
    Public Dominio As String = String.Empty
    Public Password As String = String.Empty
    ''' <summary>0 keeps the client's own port.</summary>
    Public Port As Integer
End Class
