' Persistent follow-up task built on the framework's Task type. It belongs to at most one lead
' activity through a two-way association and may also point straight at an opportunity. The
' opportunity's task list finds tasks by either route, the activity's lead or the direct link.
' Creation stamps are written in OnSaving.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.BaseImpl
Imports System.ComponentModel

''' <summary>
''' The appearance rule hides the Results item whenever Status differs from 4, so the field shows
''' for that one status value only.
''' </summary>
<DefaultClassOptions>
<Appearance("Hide Results if Status<>General.TaskStatus.Completed", AppearanceItemType.ViewItem, "Status<>4", TargetItems:="Results", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
Public Class CRM_Leads_Activity_Task
    Inherits Task


#Region "Constructor"

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' The stamps are written only when the object is still new, so later saves keep the first
    ''' creation time and user. The user is fetched by key into this task's own session, so the
    ''' stored reference belongs to the same session as the task.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

#End Region


#Region "Properties"

    Private _CRM_Leads_Activity As CRM_Leads_Activity
    <Association("CRM_Leads_Activity-CRM_Leads_Activity_Task", GetType(CRM_Leads_Activity))>
    Public Property CRM_Leads_Activity() As CRM_Leads_Activity
        Get
            Return _CRM_Leads_Activity
        End Get
        Set(ByVal value As CRM_Leads_Activity)
            SetPropertyValue(Of CRM_Leads_Activity)("CRM_Leads_Activity", _CRM_Leads_Activity, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    ''' <summary>
    ''' Cloning skips this value, so a copy starts blank and gets its own stamp when it is first
    ''' saved as a new object.
    ''' </summary>
    <NonCloneable()>
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As User
    <NonCloneable()>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _HRPerson As HRPerson
    Public Property HRPerson() As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue(Of HRPerson)("HRPerson", _HRPerson, value)
        End Set
    End Property

    Private _Results As String = ""
    ''' <summary>
    ''' Size Unlimited maps the text to an unbounded column, so long results are not cut to the
    ''' default string length.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property Results() As String
        Get
            Return _Results
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Results", _Results, value)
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

    Private _MasterKey As Guid
    <Browsable(False)>
    Public Property MasterKey() As Guid
        Get
            Return _MasterKey
        End Get
        Set(ByVal value As Guid)
            SetPropertyValue(Of Guid)("MasterKey", _MasterKey, value)
        End Set
    End Property

    ''' <summary>
    ''' This direct link is what the opportunity's task query matches as its second condition, next
    ''' to tasks reached through an activity with the same lead.
    ''' </summary>
    Private _CRM_Opportunities As CRM_Opportunities
    Public Property CRM_Opportunities() As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set(ByVal value As CRM_Opportunities)
            SetPropertyValue(Of CRM_Opportunities)("CRM_Opportunities", _CRM_Opportunities, value)
        End Set
    End Property

#End Region

End Class
