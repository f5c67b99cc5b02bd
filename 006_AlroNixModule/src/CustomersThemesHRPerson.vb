' Persists one record joining a Customers, a Themes and an HRPerson object through XPO. Each
' reference is written through SetPropertyValue, so the owning Session tracks the change and saves
' it when the session is committed.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
''' <summary>
''' Links a customer, a Themes topic and an HRPerson contact. Nothing here stops the same
''' combination from being stored more than once.
''' </summary>
<DefaultClassOptions()> _
<CreatableItem(False)> _
<NavigationItem(False)> _
Public Class CustomersThemesHRPerson
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    ''' <summary>
    ''' XPO creates and loads instances through this Session constructor, and the object then
    ''' belongs to that session.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _Customers As Customers
    Public Property Customers As Customers
        Get
            Return _Customers
        End Get
        Set(value As Customers)
            ' SetPropertyValue stores the new value in the backing field and raises change
            ' notification when it differs, marking the object modified.
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    Private _Themes As Themes
    Public Property Themes As Themes
        Get
            Return _Themes
        End Get
        Set(value As Themes)
            SetPropertyValue(Of Themes)("Themes", _Themes, value)
        End Set
    End Property

    Private _HRPerson As HRPerson
    Public Property HRPerson As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(value As HRPerson)
            SetPropertyValue(Of HRPerson)("HRPerson", _HRPerson, value)
        End Set
    End Property
End Class
