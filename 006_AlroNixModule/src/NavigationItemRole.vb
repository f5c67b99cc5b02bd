Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

' Because the architecture of the persistent classes match the database design and could be easily exposed,
' these classes contain a minimum business logic essential for normal operation. 
' Any order-specific logic, or a logic which could make an impact on the business logic of other modules, 
' should be implemented in a separate module, which is just following the business logic.

''' <summary>
''' Persistent rule that hides one navigation item from users holding any of its roles. It is kept
''' out of navigation and cannot be created from the UI.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
Public Class NavigationItemRole
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
        ' Initialization code, which is executed when a persistent object is created.

    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Initialization code, which is executed when a persistent object is created and undeleted.

    End Sub
    Private _ChoiceActionItemId As String
    ''' <summary>
    ''' The value must equal a ChoiceActionItem.Id exactly for the rule to apply.
    ''' </summary>
    <DataSourceProperty("ChoiceActionItemId_DataSourceProperty")> _
       Public Property ChoiceActionItemId() As String
        Get
            Return _ChoiceActionItemId
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ChoiceActionItemId", _ChoiceActionItemId, value)
        End Set
    End Property

    ''' <summary>
    ''' Role, SubcontractorRoles and SupportRoles may each be null. A null one is skipped, and
    ''' setting several widens the set of users who lose the item.
    ''' </summary>
    Private _Role As Role
    Public Property Role() As Role
        Get
            Return _Role
        End Get
        Set(value As Role)
            SetPropertyValue(Of Role)("Role", _Role, value)
        End Set
    End Property

    Private _SubcontractorRoles As SubcontractorRoles
    Public Property SubcontractorRoles() As SubcontractorRoles
        Get
            Return _SubcontractorRoles
        End Get
        Set(value As SubcontractorRoles)
            SetPropertyValue(Of SubcontractorRoles)("SubcontractorRoles", _SubcontractorRoles, value)
        End Set
    End Property

    Private _SupportRoles As SupportRoles
    Public Property SupportRoles() As SupportRoles
        Get
            Return _SupportRoles
        End Get
        Set(value As SupportRoles)
            SetPropertyValue(Of SupportRoles)("SupportRoles", _SupportRoles, value)
        End Set
    End Property

End Class
