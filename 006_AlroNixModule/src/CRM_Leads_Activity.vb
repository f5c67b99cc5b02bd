' Persistent activity record built on the scheduling base type; it can hang off a lead, an
' opportunity, or both. The lead link is one end of a two-way XPO association paired by name.
' Follow-up tasks hang off a second association and are loaded from the session on first read.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports System.ComponentModel
Imports DevExpress.Persistent.Validation

<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class CRM_Leads_Activity
    Inherits MySchedule
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

#Region "Properties"
    Private _CRM_Leads As CRM_Leads
    <Association("CRM_Leads-CRM_Leads_Activity", GetType(CRM_Leads))>
    Public Property CRM_Leads() As CRM_Leads
        Get
            Return _CRM_Leads
        End Get
        Set(ByVal value As CRM_Leads)
            SetPropertyValue(Of CRM_Leads)("CRM_Leads", _CRM_Leads, value)
        End Set
    End Property

    ''' <summary>
    ''' This is a plain reference with no Association attribute, so no collection on the opportunity
    ''' is kept in sync with it. The opportunity finds activities by querying on its own lead
    ''' instead.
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

    ''' <summary>
    ''' This is the other end of the association declared on the task's CRM_Leads_Activity property,
    ''' and both name strings must match exactly.
    ''' </summary>
    <Association("CRM_Leads_Activity-CRM_Leads_Activity_Task", GetType(CRM_Leads_Activity_Task))>
    Public ReadOnly Property CRM_Leads_Activity_Task() As XPCollection(Of CRM_Leads_Activity_Task)
        Get
            Return GetCollection(Of CRM_Leads_Activity_Task)("CRM_Leads_Activity_Task")
        End Get
    End Property

#End Region

End Class
