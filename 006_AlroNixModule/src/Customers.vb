Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A customer or partner (also the base of CustomersFrom, the own companies, and CustomersOrder). Stored in Organization/Customers.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("Customers")>
Public Class Customers
    Inherits Organization

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    <Association("Contacts")>
    Public ReadOnly Property Contacts() As XPCollection(Of Contacts)
        Get
            Return GetCollection(Of Contacts)("Contacts")
        End Get
    End Property

    <Association("CustomerBankAccounts"), Aggregated>
    Public ReadOnly Property CustomerBankAccounts() As XPCollection(Of CustomerBankAccounts)
        Get
            Return GetCollection(Of CustomerBankAccounts)("CustomerBankAccounts")
        End Get
    End Property

    <Association("Customers-CustomersAddress"), Aggregated>
    Public ReadOnly Property CustomersAddress() As XPCollection(Of CustomersAddress)
        Get
            Return GetCollection(Of CustomersAddress)("CustomersAddress")
        End Get
    End Property

    <Association("Customers-CustomersFileAttachment"), Aggregated>
    Public ReadOnly Property CustomersFileAttachment() As XPCollection(Of CustomersFileAttachment)
        Get
            Return GetCollection(Of CustomersFileAttachment)("CustomersFileAttachment")
        End Get
    End Property

    <Association("Customers-CustomersNGCollection"), Aggregated>
    Public ReadOnly Property CustomersNGCollection() As XPCollection(Of CustomersNGCollection)
        Get
            Return GetCollection(Of CustomersNGCollection)("CustomersNGCollection")
        End Get
    End Property

    <Association("Customers-CustomersNGCollectionWorkSheetType"), Aggregated>
    Public ReadOnly Property CustomersNGCollectionWorkSheetType() As XPCollection(Of CustomersNGCollectionWorkSheetType)
        Get
            Return GetCollection(Of CustomersNGCollectionWorkSheetType)("CustomersNGCollectionWorkSheetType")
        End Get
    End Property
End Class
