' Persists one reservation record linked to a CRMEstate_Leads_Immovables object. It holds a
' DateFrom–DateTo span, a creation time and user, and a task entry string. Every setter goes
' through SetPropertyValue, so XPO tracks each change and raises change notifications. The class
' sets no defaults of its own and puts no ordering rule on the two dates.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Hiding the class from navigation and from the New menu means reservations are not started from
''' those places in the UI.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class CRMEstate_Leads_Immovables_Reservation
    Inherits BaseObject
    Private fCRMEstate_Leads_Immovables As CRMEstate_Leads_Immovables
    Private fDateFrom As Date
    Private fDateTo As Date
    Private fObjectCreated As Date
    Private fUserCreated As User
    ''' <summary>
    ''' A plain string field with no Size attribute, so it gets XPO's default string column length.
    ''' </summary>
    Private fTask_EntryID As String
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' XPO pairs this reference with the matching collection on CRMEstate_Leads_Immovables by the
    ''' association name, so the string must be identical on both sides.
    ''' </summary>
    <Association("CRMEstate_Leads_Immovables-CRMEstate_Leads_Immovables_Reservation", GetType(CRMEstate_Leads_Immovables))>
    Public Property CRMEstate_Leads_Immovables() As CRMEstate_Leads_Immovables
        Get
            Return fCRMEstate_Leads_Immovables
        End Get
        Set(ByVal value As CRMEstate_Leads_Immovables)
            SetPropertyValue("CRMEstate_Leads_Immovables", fCRMEstate_Leads_Immovables, value)
        End Set
    End Property
    Public Property DateFrom() As Date
        Get
            Return fDateFrom
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateFrom", fDateFrom, value)
        End Set
    End Property
    Public Property DateTo() As Date
        Get
            Return fDateTo
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateTo", fDateTo, value)
        End Set
    End Property
    ''' <summary>
    ''' NonCloneable keeps the creation time and, below, the creating user out of copies made by the
    ''' object cloner, so a cloned reservation does not inherit the source's stamp.
    ''' </summary>
    <NonCloneable()>
    Public Property ObjectCreated() As Date
        Get
            Return fObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", fObjectCreated, value)
        End Set
    End Property
    <NonCloneable()>
    Public Property UserCreated() As User
        Get
            Return fUserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", fUserCreated, value)
        End Set
    End Property
    Public Property Task_EntryID As String
        Get
            Return fTask_EntryID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Task_EntryID", fTask_EntryID, value)
        End Set
    End Property
End Class
