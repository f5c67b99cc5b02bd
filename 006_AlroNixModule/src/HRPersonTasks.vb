' An XPO persistent task, built on the base Task, that ties a required HR person and a required
' alias HR person together and mirrors itself into two HRPersonEvent calendar entries, one for
' each person. On construction the alias defaults to the HRPerson linked to the logged-in security
' user. On save, new objects get a creation stamp, and both events are created if missing and
' refreshed from DueDate, Subject and Description. Deleting the task deletes both events. IsView
' drives the appearance rules that hide the ViewID item and the set-view action.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Security
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports System.ComponentModel


<DefaultClassOptions()> _
<NavigationItem(False), CreatableItem(False)> _
<Appearance("Hide HRPersonTasks View info", TargetItems:="ViewID", Criteria:="IsView=False", AppearanceItemType:="ViewItem", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)> _
<Appearance("Hide HRPersonTasks View action", TargetItems:="aHRPersonTask_SetViewID", Criteria:="IsView=False", AppearanceItemType:="Action", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)> _
Public Class HRPersonTasks
    Inherits DevExpress.Persistent.BaseImpl.Task

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

        ' Looks up the current security user by key in this object's own session, so the reference
        ' belongs to the same session. If no User is found, HRPersonAlias stays empty and the
        ' required-field rule blocks saving until one is picked.
        Dim cUser As User = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        If cUser IsNot Nothing Then
            ' Takes the first HRPerson whose User equals the current user, or Nothing when none is
            ' linked.
            Me.HRPersonAlias = Session.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", cUser))
        End If
    End Sub


    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' The creation time and user are recorded only on the first save and left untouched on
        ' later saves.
        If Session.IsNewObject(Me) Then
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Me.Session)
            Me.UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If

        If Me.HRPersonEvent Is Nothing Then
            ' The event is created once with HRPerson as its resource. Later saves refresh its
            ' times and text but not its resources, so changing HRPerson afterwards leaves the
            ' event on the first person.
            Me.HRPersonEvent = New HRPersonEvent(Me.Session) : Me.HRPersonEvent.Resources.Add(Me.HRPerson)
        End If
        ' Only the calendar day of DueDate is used. A DueDate at 15:30 still gives an event from
        ' 08:00 to 10:00 on that day.
        Me.HRPersonEvent.StartOn = New Date(Me.DueDate.Year, Me.DueDate.Month, Me.DueDate.Day, 08, 0, 0)
        Me.HRPersonEvent.EndOn = New Date(Me.DueDate.Year, Me.DueDate.Month, Me.DueDate.Day, 10, 0, 0)
        Me.HRPersonEvent.Subject = Me.Subject
        Me.HRPersonEvent.Description = Me.Description

        If Me.HRPersonEventAlias Is Nothing Then
            ' Same handling for the alias event, whose resource is HRPersonAlias as it was at the
            ' first save.
            Me.HRPersonEventAlias = New HRPersonEvent(Me.Session) : Me.HRPersonEventAlias.Resources.Add(Me.HRPersonAlias)
        End If
        Me.HRPersonEventAlias.StartOn = New Date(Me.DueDate.Year, Me.DueDate.Month, Me.DueDate.Day, 08, 0, 0)
        Me.HRPersonEventAlias.EndOn = New Date(Me.DueDate.Year, Me.DueDate.Month, Me.DueDate.Day, 10, 0, 0)
        Me.HRPersonEventAlias.Subject = Me.Subject
        Me.HRPersonEventAlias.Description = Me.Description

    End Sub

    Protected Overrides Sub OnDeleting()
        MyBase.OnDeleting()
        ' Both linked events go with the task. The checks cover events that were never created.
        If Me.HRPersonEvent IsNot Nothing Then Session.Delete(Me.HRPersonEvent)
        If Me.HRPersonEventAlias IsNot Nothing Then Session.Delete(Me.HRPersonEventAlias)
    End Sub

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub


    Private _HRPerson As HRPerson
    <RuleRequiredField("HRPersonTasks-HRPerson", DefaultContexts.Save)> _
    Public Property HRPerson As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(value As HRPerson)
            SetPropertyValue(Of HRPerson)("HRPerson", _HRPerson, value)
        End Set
    End Property

    Private _HRPersonAlias As HRPerson
    <RuleRequiredField("HRPersonTasks-HRPersonAlias", DefaultContexts.Save)> _
    Public Property HRPersonAlias As HRPerson
        Get
            Return _HRPersonAlias
        End Get
        Set(value As HRPerson)
            SetPropertyValue(Of HRPerson)("HRPersonAlias", _HRPersonAlias, value)
        End Set
    End Property

    ''' <summary>
    ''' Shadows the base AssignedTo only to hide it from the UI; reads and writes still go straight
    ''' to the base property.
    ''' </summary>
    <Browsable(False)> _
    Public Shadows Property AssignedTo() As DevExpress.Persistent.BaseImpl.Party
        Get
            Return MyBase.AssignedTo
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.Party)
            MyBase.AssignedTo = value
        End Set
    End Property

    Private _ObjectCreated As DateTime
    ''' <summary>
    ''' NonCloneable keeps the creation stamp from being copied into a cloned task, which gets its
    ''' own stamp on its first save.
    ''' </summary>
    <NonCloneable> _
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As User
    <NonCloneable> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _AlertPeriod As AlertPeriod
    Public Property AlertPeriod() As AlertPeriod
        Get
            Return _AlertPeriod
        End Get
        Set(ByVal value As AlertPeriod)
            SetPropertyValue(Of AlertPeriod)("AlertPeriod", _AlertPeriod, value)
        End Set
    End Property

    Private _AlertPeriodAlias As AlertPeriod
    Public Property AlertPeriodAlias() As AlertPeriod
        Get
            Return _AlertPeriodAlias
        End Get
        Set(ByVal value As AlertPeriod)
            SetPropertyValue(Of AlertPeriod)("AlertPeriodAlias", _AlertPeriodAlias, value)
        End Set
    End Property

    Private _HRPersonEvent As HRPersonEvent
    ''' <summary>
    ''' Hidden from the UI because OnSaving and OnDeleting manage these event links.
    ''' </summary>
    <Browsable(False)> _
    Public Property HRPersonEvent() As HRPersonEvent
        Get
            Return _HRPersonEvent
        End Get
        Set(ByVal value As HRPersonEvent)
            SetPropertyValue(Of HRPersonEvent)("HRPersonEvent", _HRPersonEvent, value)
        End Set
    End Property

    Private _HRPersonEventAlias As HRPersonEvent
    <Browsable(False)> _
    Public Property HRPersonEventAlias() As HRPersonEvent
        Get
            Return _HRPersonEventAlias
        End Get
        Set(ByVal value As HRPersonEvent)
            SetPropertyValue(Of HRPersonEvent)("HRPersonEventAlias", _HRPersonEventAlias, value)
        End Set
    End Property


#Region "Help for Popup View"
    Private _IsView As Boolean = False
    ''' <summary>
    ''' ImmediatePostData posts each change at once, so the IsView=False appearance rules hide or
    ''' show ViewID and the action without waiting for a save.
    ''' </summary>
    <ImmediatePostData()> _
    Public Property IsView() As Boolean
        Get
            Return _IsView
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsView", _IsView, value)
        End Set
    End Property

    Private _ViewID As String
    ''' <summary>
    ''' Stored with a 255-character limit.
    ''' </summary>
    <Size(255), ImmediatePostData()> _
    Public Property ViewID() As String
        Get
            Return _ViewID
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ViewID", _ViewID, value)
        End Set
    End Property
#End Region

End Class
