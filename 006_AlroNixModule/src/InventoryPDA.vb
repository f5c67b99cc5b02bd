' Links an InventoryHeader to one StoragePDACollectionHeader. The rows of that collection header
' are exposed through a query instead of an association, so they can be read from the inventory
' side without a back-reference on the row class.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports System.ComponentModel
Imports DevExpress.ExpressApp.ConditionalAppearance
<CreatableItem(False)> _
<NavigationItem(False)> _
<DefaultClassOptions()> _
Public Class InventoryPDA
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Dim _InventoryHeader As InventoryHeader
    <Association("InventoryHeader-InventoryPDA")> _
    Public Property InventoryHeader() As InventoryHeader
        Get
            Return _InventoryHeader
        End Get
        Set(ByVal value As InventoryHeader)
            SetPropertyValue("InventoryHeader", _InventoryHeader, value)
        End Set
    End Property
    Dim _StoragePDACollectionHeader As StoragePDACollectionHeader
    Public Property StoragePDACollectionHeader() As StoragePDACollectionHeader
        Get
            Return _StoragePDACollectionHeader
        End Get
        Set(ByVal value As StoragePDACollectionHeader)
            SetPropertyValue("StoragePDACollectionHeader", _StoragePDACollectionHeader, value)
        End Set
    End Property
    <VisibleInDetailView(False)> _
    <VisibleInListView(False)> _
    Public ReadOnly Property StoragePDACollectionRows() As XPCollection(Of StoragePDACollectionRows)
        Get
            ' Each read builds a new XPCollection filtered on the StoragePDACollectionHeader
            ' currently set, so changing that reference changes what the next read returns. The
            ' property is hidden from both detail and list views.
            Return New XPCollection(Of StoragePDACollectionRows)(Session, XpoObjectInCriteriaProcessingHelper.ParseCriteria(Session, "StoragePDACollectionHeader=?", New Object() {StoragePDACollectionHeader}))
        End Get
    End Property
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

End Class
