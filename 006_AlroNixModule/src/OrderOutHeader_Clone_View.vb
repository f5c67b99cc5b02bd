' Non-persistent holder for four lookup choices: a CustomersFrom, a CustomersOrder, a
' CustomersOrderDocuments and a Contacts. The two lookups below CustomersOrder are filtered by it
' through DataSourceCriteria, so the CustomersOrder should be chosen first to narrow the other
' lists. Because the class is non-persistent, its values live only as long as the object in
' memory.
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
<DefaultClassOptions, NavigationItem(False), CreatableItem(False), NonPersistent()> _
Partial Public Class OrderOutHeader_Clone_View
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
#Region "Field"
    Private _CustomersFrom As CustomersFrom
    Private _CustomersOrder As CustomersOrder
    Private _CustomersOrderDocuments As CustomersOrderDocuments
    Private _Contacts As Contacts
#End Region
#Region "Properties"
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    ''' <summary>
    ''' Changing this does not clear CustomersOrderDocuments or Contacts; earlier picks stay even if
    ''' they no longer match the new filter.
    ''' </summary>
    Public Property CustomersOrder() As CustomersOrder
        Get
            Return _CustomersOrder
        End Get
        Set(ByVal value As CustomersOrder)
            SetPropertyValue(Of CustomersOrder)("CustomersOrder", _CustomersOrder, value)
        End Set
    End Property
    ''' <summary>
    ''' The lookup lists only documents whose CustomersOrder equals this object's CustomersOrder;
    ''' while CustomersOrder is Nothing the filter compares against Nothing.
    ''' </summary>
    <DataSourceCriteria("CustomersOrder='@This.CustomersOrder'")> _
    Public Property CustomersOrderDocuments() As CustomersOrderDocuments
        Get
            Return _CustomersOrderDocuments
        End Get
        Set(ByVal value As CustomersOrderDocuments)
            SetPropertyValue(Of CustomersOrderDocuments)("CustomersOrderDocuments", _CustomersOrderDocuments, value)
        End Set
    End Property
    ''' <summary>
    ''' Contacts are filtered by their Customers property matching this object's CustomersOrder
    ''' value.
    ''' </summary>
    <DataSourceCriteria("Customers='@This.CustomersOrder'")> _
    Public Property Contacts() As Contacts
        Get
            Return _Contacts
        End Get
        Set(ByVal value As Contacts)
            SetPropertyValue(Of Contacts)("Contacts", _Contacts, value)
        End Set
    End Property
#End Region
End Class
