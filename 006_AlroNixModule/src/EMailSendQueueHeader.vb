' Persistent header of an e-mail send queue entry. It owns a collection of EMailSendQueueRows
' through a one-to-many association and points to a required EMailSendQueueParameters record. On
' save it fills in missing data: a queue number from the parameters' number generator whenever
' QueueNumber is empty, and, on the first save only, the creation time and the creating user.
' Always-true Appearance rules disable those generated fields and IsExecuted in detail views, so
' users can see them but cannot edit them. New headers start with IsExecuted False.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' Context DetailView limits these rules to detail views, so list views are not affected by them.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
<Appearance("EMailSendQueueHeader - Disable QueueNumber", TargetItems:="QueueNumber", Criteria:="1=1", Context:="DetailView", Enabled:=False)>
<Appearance("EMailSendQueueHeader - Disable ObjectCreated", TargetItems:="ObjectCreated", Criteria:="1=1", Context:="DetailView", Enabled:=False)>
<Appearance("EMailSendQueueHeader - Disable UserCreated", TargetItems:="UserCreated", Criteria:="1=1", Context:="DetailView", Enabled:=False)>
<Appearance("EMailSendQueueHeader - Disable IsExecuted", TargetItems:="IsExecuted", Criteria:="1=1", Context:="DetailView", Enabled:=False)>
Public Class EMailSendQueueHeader
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        IsExecuted = False
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' EmailSendQueueParameters must be set before any save, because its NumberGenerator is
        ' read here; the Save-context required-field rule on that property states the same need. A
        ' number that is already present is kept.
        If String.IsNullOrEmpty(QueueNumber) Then
            QueueNumber = EmailSendQueueParameters.NumberGenerator.GetNewNumber(EmailSendQueueParameters.NumberGenerator, "", "")
        End If

        ' IsNewObject is true only until the first commit, so later saves leave ObjectCreated and
        ' UserCreated untouched.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is reloaded by key in this object's own session, because the object
            ' from SecuritySystem.CurrentUser belongs to another session and cannot be assigned
            ' across sessions.
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If

    End Sub

#Region "PROPERTIES"
    Private _QueueNumber As String
    Public Property QueueNumber As String
        Get
            Return _QueueNumber
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("QueueNumber", _QueueNumber, value)
        End Set
    End Property

    Private _ShortName As String
    <Size(255)>
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _EmailSendQueueParameters As EMailSendQueueParameters
    <RuleRequiredField("EMailSendQueueHeader - EmailSendQueueParameters ", DefaultContexts.Save)>
    Public Property EmailSendQueueParameters As EMailSendQueueParameters
        Get
            Return _EmailSendQueueParameters
        End Get
        Set(value As EMailSendQueueParameters)
            SetPropertyValue(Of EMailSendQueueParameters)("EmailSendQueueParameters", _EmailSendQueueParameters, value)
        End Set
    End Property

    Private _UserCreated As User
    ''' <summary>
    ''' NonCloneable stops the creating user and time from being copied when the object is cloned,
    ''' so the copy gets its own values on its first save.
    ''' </summary>
    <NonCloneable()>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _ObjectCreated As DateTime
    <NonCloneable()>
    Public Property ObjectCreated As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(value As DateTime)
            SetPropertyValue(Of DateTime)("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _ScheduleDateTime As DateTime
    Public Property ScheduleDateTime As DateTime
        Get
            Return _ScheduleDateTime
        End Get
        Set(value As DateTime)
            SetPropertyValue(Of DateTime)("ScheduleDateTime", _ScheduleDateTime, value)
        End Set
    End Property

    Private _IsExecuted As Boolean
    Public Property IsExecuted As Boolean
        Get
            Return _IsExecuted
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("IsExecuted", _IsExecuted, value)
        End Set
    End Property
#End Region
    
    ''' <summary>
    ''' The association name must match the one declared on EMailSendQueueRows; GetCollection
    ''' returns the rows linked to this header.
    ''' </summary>
    <Association("EMailSendQueueHeader-EMailSendQueueRows", GetType(EMailSendQueueRows)), VisibleInListView(False)>
    Public ReadOnly Property EMailSendQueueRows As XPCollection(Of EMailSendQueueRows)
        Get
            Return GetCollection(Of EMailSendQueueRows)("EMailSendQueueRows")
        End Get
    End Property
    
End Class
