' Persistent XPO settings record that holds the pieces for composing queued e-mails: a short name,
' a NumberGenerator reference, an HTML body, a subject and a sender address. Validation rules
' block saving while ShortName or NumberGenerator is empty. Like the other queue classes, it is
' hidden from navigation and from new-item menus.
Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
Public Class EMailSendQueueParameters
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _ShortName As String
    ''' <summary>
    ''' The rule fires in the Save context, so a commit fails while ShortName is null or empty. The
    ''' trailing space inside the quotes is part of the rule ID.
    ''' </summary>
    <RuleRequiredField("EMailSendQueueParameters - ShortName ", DefaultContexts.Save)> _
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _NumberGenerator As NumberGenerator
    ''' <summary>
    ''' The same Save-context rule applies to the reference: a record with no NumberGenerator cannot
    ''' be saved.
    ''' </summary>
    <RuleRequiredField("EMailSendQueueParameters - NumberGenerator ", DefaultContexts.Save)> _
    Public Property NumberGenerator As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property

    Private _HTMLBody As String
    ''' <summary>
    ''' Size(-1) maps to an unlimited-length column, so long HTML bodies are not truncated.
    ''' </summary>
    <Size(-1)>
    Public Property HTMLBody As String
        Get
            Return _HTMLBody
        End Get
        Set(ByVal value As String)
            SetPropertyValue("HTMLBody", _HTMLBody, value)
        End Set
    End Property

    Private _Subject As String
    <Size(255)>
    Public Property Subject As String
        Get
            Return _Subject
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Subject", _Subject, value)
        End Set
    End Property

    Private _EMailFrom As String
    ''' <summary>
    ''' Without a Size attribute, this string uses XPO's default column length rather than the 255
    ''' used for Subject.
    ''' </summary>
    Public Property EMailFrom As String
        Get
            Return _EMailFrom
        End Get
        Set(ByVal value As String)
            SetPropertyValue("EMailFrom", _EMailFrom, value)
        End Set
    End Property

End Class
