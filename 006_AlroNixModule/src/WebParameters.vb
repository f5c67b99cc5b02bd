' Stored SMTP and notification settings: server, port, login, SSL flag, the support admin address,
' and three HTMLMailTemplate references for question, status and answer mails. WebParameters_VC
' reads all of them to send a test mail. It rejects the record if the host, login, password, admin
' address or any template is missing, or if the port is below 1. New records get port 25 from the
' field initializer and SSL switched on in AfterConstruction. Records loaded from the database
' keep their stored values.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports System.Net.Mail

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class WebParameters
    Inherits BaseObject

    Private _SMTPHost As String
    ''' <summary>
    ''' Int64 here, while SmtpClient.Port takes an Integer, so the value is narrowed when
    ''' WebParameters_VC assigns it.
    ''' </summary>
    Private _SMTPPort As Int64 = 25
    Private _SMTPUserName As String
    Private _SMTPPassword As String
    Private _EnableSsl As Boolean
    Private _Email_SupportAdmin As String
    Private _HTMLMailTemplate_QuestionUpdate As HTMLMailTemplate
    Private _HTMLMailTemplate_QuestionStatusUpdate As HTMLMailTemplate
    Private _HTMLMailTemplate_AnswerUpdate As HTMLMailTemplate

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' AfterConstruction runs only for newly created objects, so this default does not override
        ' a stored False.
        EnableSsl = True
    End Sub
    Public Property SMTPHost() As String
        Get
            Return _SMTPHost
        End Get
        Set(ByVal value As String)
            SetPropertyValue("SMTPHost", _SMTPHost, value)
        End Set
    End Property
    Public Property SMTPPort() As Int64
        Get
            Return _SMTPPort
        End Get
        Set(ByVal value As Int64)
            SetPropertyValue("SMTPPort", _SMTPPort, value)
        End Set
    End Property
    Public Property SMTPUserName() As String
        Get
            Return _SMTPUserName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("SMTPUserName", _SMTPUserName, value)
        End Set
    End Property
    ''' <summary>
    ''' PasswordPropertyText only makes editors mask the value on display.
    ''' </summary>
    <PasswordPropertyText(True)>
    Public Property SMTPPassword() As String
        Get
            Return _SMTPPassword
        End Get
        Set(ByVal value As String)
            SetPropertyValue("SMTPPassword", _SMTPPassword, value)
        End Set
    End Property
    Public Property EnableSsl() As Boolean
        Get
            Return _EnableSsl
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("EnableSsl", _EnableSsl, value)
        End Set
    End Property
    Public Property Email_SupportAdmin() As String
        Get
            Return _Email_SupportAdmin
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Email_SupportAdmin", _Email_SupportAdmin, value)
        End Set
    End Property
    ''' <summary>
    ''' Each template is optional here but required by the SMTP test action, which appends its
    ''' HTMLBody to the test mail.
    ''' </summary>
    Public Property HTMLMailTemplate_QuestionUpdate() As HTMLMailTemplate
        Get
            Return _HTMLMailTemplate_QuestionUpdate
        End Get
        Set(ByVal Value As HTMLMailTemplate)
            SetPropertyValue("HTMLMailTemplate_QuestionUpdate", _HTMLMailTemplate_QuestionUpdate, Value)
        End Set
    End Property
    Public Property HTMLMailTemplate_QuestionStatusUpdate() As HTMLMailTemplate
        Get
            Return _HTMLMailTemplate_QuestionStatusUpdate
        End Get
        Set(ByVal Value As HTMLMailTemplate)
            SetPropertyValue("HTMLMailTemplate_QuestionStatusUpdate", _HTMLMailTemplate_QuestionStatusUpdate, Value)
        End Set
    End Property
    Public Property HTMLMailTemplate_AnswerUpdate() As HTMLMailTemplate
        Get
            Return _HTMLMailTemplate_AnswerUpdate
        End Get
        Set(ByVal Value As HTMLMailTemplate)
            SetPropertyValue("HTMLMailTemplate_AnswerUpdate", _HTMLMailTemplate_AnswerUpdate, Value)
        End Set
    End Property

End Class
