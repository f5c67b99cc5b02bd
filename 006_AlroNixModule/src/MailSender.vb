' Sends a plain-text mail through SMTP using the host, port and credentials stored on an HRPerson,
' with that person's Email as the sender. Failures are shown in a message box with the full
' exception text instead of being rethrown. The message and client are disposed in Finally whether
' sending succeeded or not.
Imports System.Net.Mail
Imports System.Net
Imports System.Security.Cryptography
Imports DevExpress.ExpressApp.Xpo
Module MailSender

    Sub SendSMTPMail(ByVal _ocur As XPObjectSpace, _HRPerson As HRPerson, _ToAddress As String, _Subject As String, _Body As String)
        Dim MySmtp As New SmtpClient
        Dim MyMailMessage As New MailMessage()
        Try
            Dim NetworkCredentials = New Net.NetworkCredential(_HRPerson.SMTPUserName, _HRPerson.SMTPPassword)
            MySmtp.Credentials = NetworkCredentials
            MySmtp.Port = _HRPerson.SMTPPort
            MySmtp.Host = _HRPerson.SMTPHost
            MyMailMessage.From = New MailAddress(_HRPerson.Email)
            MyMailMessage.To.Add(_ToAddress)
            MyMailMessage.Subject = _Subject
            MyMailMessage.Body = _Body
            MySmtp.Send(MyMailMessage)
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            MyMailMessage.Dispose()
            MySmtp.Dispose()
        End Try
    End Sub

End Module
