' Two link classes attach items to a ProductsCredit. ProductsCreditGroups points to a product
' group and ProductsCreditProducts points to a single product. Each class sits on the many side of
' a named association with ProductsCredit, which XPO pairs with the collection of the same name on
' ProductsCredit. The second reference in each class is a plain lookup. Neither class appears in
' navigation or in the New action.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class ProductsCreditGroups
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _ProductsCredit As ProductsCredit
    ''' <summary>
    ''' The association name must stay identical to the name on the ProductsCredit side, or XPO
    ''' cannot pair the two ends.
    ''' </summary>
    <Association("ProductsCredit-ProductsCreditGroups", GetType(ProductsCredit))>
    Public Property ProductsCredit() As ProductsCredit
        Get
            Return _ProductsCredit
        End Get
        Set(ByVal value As ProductsCredit)
            SetPropertyValue("ProductsCredit", _ProductsCredit, value)
        End Set
    End Property

    Private _ProductsGroups As ProductsGroups
    ''' <summary>
    ''' This is a plain reference with no back collection, so one group can be linked from any
    ''' number of credit rows.
    ''' </summary>
    Public Property ProductsGroups() As ProductsGroups
        Get
            Return _ProductsGroups
        End Get
        Set(ByVal value As ProductsGroups)
            SetPropertyValue("ProductsGroups", _ProductsGroups, value)
        End Set
    End Property
End Class

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class ProductsCreditProducts
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _ProductsCredit As ProductsCredit
    <Association("ProductsCredit-ProductsCreditProducts", GetType(ProductsCredit))>
    Public Property ProductsCredit() As ProductsCredit
        Get
            Return _ProductsCredit
        End Get
        Set(ByVal value As ProductsCredit)
            SetPropertyValue("ProductsCredit", _ProductsCredit, value)
        End Set
    End Property

    Private _Products As Products
    ''' <summary>
    ''' This is a plain reference like ProductsGroups in the sibling class, so the same product may
    ''' be linked to many credits.
    ''' </summary>
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property

End Class
