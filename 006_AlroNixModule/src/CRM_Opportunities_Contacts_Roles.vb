' Persisted row that gives one contact a role on a CRM opportunity. The opportunity reference is
' one end of a named XPO association, the contact lookup is filtered by that opportunity's
' customer, and the role is an eContactsRoles value. CreatableItem(False) and
' NavigationItem(False) keep these rows out of the New menu and navigation.
Imports Microsoft.VisualBasic
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions, CreatableItem(False), NavigationItem(False)>
Public Class CRM_Opportunities_Contacts_Roles
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _CRM_Opportunities As CRM_Opportunities
    <Association("CRM_Opportunities-CRM_Opportunities_Contacts_Roles", GetType(CRM_Opportunities))>
    Public Property CRM_Opportunities() As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set(ByVal value As CRM_Opportunities)
            SetPropertyValue(Of CRM_Opportunities)(NameOf(CRM_Opportunities), _CRM_Opportunities, value)
        End Set
    End Property

    Private _Contacts As Contacts
    ''' <summary>
    ''' The lookup offers only contacts whose Customers equals the Customers of this row's
    ''' opportunity; for example, an opportunity for customer A lists only A's contacts. The filter
    ''' applies to the lookup editor, not to values assigned in code, and it needs CRM_Opportunities
    ''' to be set first.
    ''' </summary>
    <DataSourceCriteria("'@This.CRM_Opportunities.Customers' = Customers")>
    Public Property Contacts() As Contacts
        Get
            Return _Contacts
        End Get
        Set(ByVal value As Contacts)
            SetPropertyValue(Of Contacts)(NameOf(Contacts), _Contacts, value)
        End Set
    End Property

    Private _ContactsRoles As eContactsRoles
    Public Property ContactsRoles() As eContactsRoles
        Get
            Return _ContactsRoles
        End Get
        Set(ByVal value As eContactsRoles)
            SetPropertyValue(Of eContactsRoles)(NameOf(ContactsRoles), _ContactsRoles, value)
        End Set
    End Property

End Class
