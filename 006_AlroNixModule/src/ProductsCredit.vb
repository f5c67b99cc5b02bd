' Defines a persistent credit record identified by a short name. It owns two one-to-many lists,
' product rows and product-group rows. Both lists are exposed through XPO associations and hidden
' from list and lookup views, so they show only in the detail view.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Utils


<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class ProductsCredit
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    ''' <summary>
    ''' XPO pairs this collection with the member that carries the same association name on
    ''' ProductsCreditProducts. GetCollection hands back the collection the object keeps for this
    ''' property and loads the linked rows on first access.
    ''' </summary>
    <Association("ProductsCredit-ProductsCreditProducts", GetType(ProductsCreditProducts))>
    <DevExpress.Persistent.Base.VisibleInListView(False)>
    <DevExpress.Persistent.Base.VisibleInLookupListView(False)>
    Public ReadOnly Property ProductsCreditProducts As XPCollection(Of ProductsCreditProducts)
        Get
            Return GetCollection(Of ProductsCreditProducts)("ProductsCreditProducts")
        End Get
    End Property

    ''' <summary>
    ''' Follows the same pattern as the product list under its own association name, so group rows
    ''' and product rows stay in separate classes.
    ''' </summary>
    <Association("ProductsCredit-ProductsCreditGroups", GetType(ProductsCreditGroups))>
    <DevExpress.Persistent.Base.VisibleInListView(False)>
    <DevExpress.Persistent.Base.VisibleInLookupListView(False)>
    Public ReadOnly Property ProductsCreditGroups As XPCollection(Of ProductsCreditGroups)
        Get
            Return GetCollection(Of ProductsCreditGroups)("ProductsCreditGroups")
        End Get
    End Property

    Private _CurrencyName As CurrencyName
    Private _AmountHUF As Double
    Private _AmountDEV As Double

End Class
