' A non-persistent parameter object that lets a user choose where an incoming email is routed: CRM
' leads or opportunities, a registry entry, or an estate lead. EmailTo selects the target, and the
' appearance rules hide the fields that do not belong to that target. The chosen references are
' only held on the object and are never saved, since the class is non-persistent.
Imports System
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors

''' <summary>
''' EmailTo 0 leaves CRM_Leads and CRM_Opportunities visible, 1 leaves the registry fields, and 2
''' leaves only CRMEstate_Leads; the criteria compare the enum's numeric value.
''' </summary>
<NonPersistent(), DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
<Appearance("OutlookEmailIn_To_CRMLeads - Hide Registry properties when EmailTo=0", AppearanceItemType:="ViewItem", Criteria:="EmailTo=0", TargetItems:="CustomersFrom; RegistryType; DeliveryType; CRMEstate_Leads", Visibility:=ViewItemVisibility.Hide)>
<Appearance("OutlookEmailIn_To_CRMLeads - Hide CRM properties when EmailTo=1", AppearanceItemType:="ViewItem", Criteria:="EmailTo=1", TargetItems:="CRM_Leads; CRM_Opportunities; CRMEstate_Leads", Visibility:=ViewItemVisibility.Hide)>
<Appearance("OutlookEmailIn_To_CRMLeads - Hide CRM properties when EmailTo=2", AppearanceItemType:="ViewItem", Criteria:="EmailTo=2", TargetItems:="CRM_Leads; CRM_Opportunities; CustomersFrom; RegistryType; DeliveryType;", Visibility:=ViewItemVisibility.Hide)>
Public Class OutlookEmailIn_To_CRMLeads
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _EmailTo As eEmailTo

    ''' <summary>
    ''' Posting the value immediately makes the appearance rules re-evaluate as soon as the user
    ''' changes the selection, not only after the editor loses focus.
    ''' </summary>
    <ImmediatePostData()>
    Public Property EmailTo As eEmailTo
        Get
            Return _EmailTo
        End Get
        Set(value As eEmailTo)
            ' SetPropertyValue stores the value and raises change notification, which the UI and
            ' the appearance rules rely on.
            SetPropertyValue(Of eEmailTo)(NameOf(EmailTo), _EmailTo, value)

        End Set
    End Property

    Private _EMail As String
    ''' <summary>
    ''' Hidden from generated views, so it is set only from code.
    ''' </summary>
    <Browsable(False)>
    Public Property EMail() As String
        Get
            Return _EMail
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)(NameOf(EMail), _EMail, value)
        End Set
    End Property

    Private _CRM_Leads As CRM_Leads
    Public Property CRM_Leads As CRM_Leads
        Get
            Return _CRM_Leads
        End Get
        Set(value As CRM_Leads)
            SetPropertyValue(Of CRM_Leads)(NameOf(CRM_Leads), _CRM_Leads, value)

        End Set
    End Property

    Private _CRM_Opportunities As CRM_Opportunities
    Public Property CRM_Opportunities As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set(value As CRM_Opportunities)
            SetPropertyValue(Of CRM_Opportunities)(NameOf(CRM_Opportunities), _CRM_Opportunities, value)

        End Set
    End Property
    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)(NameOf(CustomersFrom), _CustomersFrom, value)

        End Set
    End Property

    Private _RegistryType As RegistryType
    ''' <summary>
    ''' Limits the lookup to registry types whose CustomersFrom equals this object's current
    ''' CustomersFrom, so CustomersFrom should be chosen first.
    ''' </summary>
    <DataSourceCriteria("CustomersFrom = '@This.CustomersFrom'")>
    Public Property RegistryType As RegistryType
        Get
            Return _RegistryType
        End Get
        Set(value As RegistryType)
            SetPropertyValue(Of RegistryType)(NameOf(RegistryType), _RegistryType, value)

        End Set
    End Property

    Private _CRMEstate_Leads As CRMEstate_Leads
    Public Property CRMEstate_Leads As CRMEstate_Leads
        Get
            Return _CRMEstate_Leads
        End Get
        Set(value As CRMEstate_Leads)
            SetPropertyValue(Of CRMEstate_Leads)(NameOf(CRMEstate_Leads), _CRMEstate_Leads, value)

        End Set
    End Property

End Class
