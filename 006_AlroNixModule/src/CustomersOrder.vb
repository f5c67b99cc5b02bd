' Extends Customers with an owned collection of order document settings, linked by the shared
' "CustomersOrderDocuments" association name.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base


<DefaultClassOptions()> _
<NavigationItem("Customers")> _
Public Class CustomersOrder
    Inherits Customers
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' The collection is hidden from list views. Rows added here get their CustomersOrder reference
    ''' set by XPO.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("CustomersOrderDocuments", GetType(CustomersOrderDocuments))> _
    Public ReadOnly Property CustomersOrderDocuments() As XPCollection(Of CustomersOrderDocuments)
        Get
            Return GetCollection(Of CustomersOrderDocuments)("CustomersOrderDocuments")
        End Get
    End Property


End Class
