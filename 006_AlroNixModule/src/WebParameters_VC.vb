' Provides the SMTP test action for WebParameters. It checks the first selected record setting by
' setting and stops at the first one missing. It then sends one HTML mail from the support admin
' address to itself, holding the server settings with the password masked and the bodies of all
' three templates. Every outcome, failure or success, ends as an exception whose message is shown
' in one message box titled SMTP teszt, so no exception leaves the handler.
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Editors
Imports System.Linq
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports System.Net.Mail
Imports System.Net

Public Class WebParameters_VC
    Inherits ViewController

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' InitializeComponent must run before RegisterActions so the action objects exist to be
        ' registered.
        Me.RegisterActions(components)
    End Sub

    Private Sub aSMTPTest_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aSMTPTest.Execute
        Try
            Dim objspc As XPObjectSpace = View.ObjectSpace
            ' Index 0 assumes a selection. With none, the indexing throws and the catch shows that
            ' message instead.
            Dim mWebParameters As WebParameters = TryCast(View.SelectedObjects(0), WebParameters)
            If mWebParameters Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If
            If String.IsNullOrEmpty(mWebParameters.SMTPHost) = True Then
                Throw New Exception("*Nincs megadva SMTP szerver!")
            End If
            ' Rejects zero and negative ports, such as a port cleared to 0.
            If mWebParameters.SMTPPort < 1 Then
                Throw New Exception("*Érvénytelen SMTP Port!")
            End If
            If String.IsNullOrEmpty(mWebParameters.SMTPUserName) = True Then
                Throw New Exception("*Nincs megadva SMTP Felhasználói név!")
            End If
            If String.IsNullOrEmpty(mWebParameters.SMTPPassword) = True Then
                Throw New Exception("*Nincs megadva SMTP jelszó!")
            End If
            If String.IsNullOrEmpty(mWebParameters.Email_SupportAdmin) = True Then
                Throw New Exception("*Nincs megadva Support Admin e-mail cím!")
            End If
            If mWebParameters.HTMLMailTemplate_QuestionUpdate Is Nothing Then
                Throw New Exception("*Nincs beállítva Kérdés e-mail sablon!")
            End If
            If mWebParameters.HTMLMailTemplate_QuestionStatusUpdate Is Nothing Then
                Throw New Exception("*Nincs beállítva Státusz e-mail sablon!")
            End If
            If mWebParameters.HTMLMailTemplate_AnswerUpdate Is Nothing Then
                Throw New Exception("*Nincs beállítva Válasz e-mail sablon!")
            End If

            Using mMail As New MailMessage()
            Using mSmtpClient As New System.Net.Mail.SmtpClient(mWebParameters.SMTPHost)
            mMail.From = New MailAddress(mWebParameters.Email_SupportAdmin)
            mMail.To.Add(mWebParameters.Email_SupportAdmin)
            mMail.Subject = "Sis Business SMTP beállítások - T E S Z T    E M A I L"
            mMail.IsBodyHtml = True
            Dim mBody As String = ""
            ' The fourth argument is a fixed mask, so the real password never appears in the mail.
            mBody += String.Format("<b>SMTP szerver: </b>{0}<br><b>SMTP Port: </b>{1}<br><b>SMTP Felhasználó: </b>{2}<br><b>SMTP jelszó: </b>{3}<br><br>",
                                   mWebParameters.SMTPHost, mWebParameters.SMTPPort, mWebParameters.SMTPUserName, "********")

            mBody += "<h1><b><u>Kérdés sablon:</h1></b></u><br><br>"
            mBody += mWebParameters.HTMLMailTemplate_QuestionUpdate.HTMLBody

            mBody += "<h1><b><u>Státusz sablon:</h1></b></u><br><br>"
            mBody += mWebParameters.HTMLMailTemplate_QuestionStatusUpdate.HTMLBody

            mBody += "<h1><b><u>Válasz sablon:</h1></b></u><br><br>"
            mBody += mWebParameters.HTMLMailTemplate_AnswerUpdate.HTMLBody

            mMail.Body = mBody
            ' SMTPPort is Int64 and is narrowed to Integer here, so port 25 passes unchanged and a
            ' value too large for Integer fails into the catch.
            mSmtpClient.Port = mWebParameters.SMTPPort
            mSmtpClient.Credentials = New Net.NetworkCredential(mWebParameters.SMTPUserName, mWebParameters.SMTPPassword)
            ' Taken from the record, so a new record with the default True tries SSL.
            mSmtpClient.EnableSsl = mWebParameters.EnableSsl

            mSmtpClient.Send(mMail)
            ' Success is reported by throwing as well, so the success text reaches the same
            ' message box. The Using blocks still dispose the client and the message on the way
            ' out.
            Throw New Exception("*A teszt sikeres!" + vbNewLine + "Kérem ellenőrizze az e-mail-t!" + vbNewLine +
                                String.Format("A címzett: {0}", mWebParameters.Email_SupportAdmin))
            End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, , "SMTP teszt")
        End Try
    End Sub
End Class
