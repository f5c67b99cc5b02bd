' In-memory popup object pairing one main Customers record with a collection of other Customers;
' being non-persistent, it is never saved.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), NonPersistent()> _
Public Class CustomersMergePopup
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Property CustomersMain As Customers
    Public Property Customers As XPCollection(Of Customers)
End Class
