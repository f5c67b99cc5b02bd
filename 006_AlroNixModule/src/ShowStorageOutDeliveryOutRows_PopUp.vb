' Non-persistent popup that shows the rows linked to one OrderInRows record: storage-out row
' links, delivery note out rows, and delivery note in rows for the same products whose controlled
' quantity differs from their quantity. OrderInRows is the only input, and every collection
' filters on it. Each getter builds a new collection on every read.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance

<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<NonPersistent()>
<Appearance("ShowStorageOutDeliveryOutRows_PopUp - HIde OrderInRows all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="OrderInRows", Visibility:=ViewItemVisibility.Hide)>
Public Class ShowStorageOutDeliveryOutRows_PopUp
    Inherits BaseObject
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _OrderInRows As OrderInRows
    Public Property OrderInRows() As OrderInRows
        Get
            Return _OrderInRows
        End Get
        Set(value As OrderInRows)
            SetPropertyValue(Of OrderInRows)("OrderInRows", _OrderInRows, value)
        End Set
    End Property

    Public ReadOnly Property StorageOutRowsInRows_Collection As XPCollection(Of StorageOutRowsInRows)
        Get
            ' The filter walks from each StorageOutRowsInRows to its StorageOutRows and then to
            ' the order row's key, and the order row is passed in as the parameter.
            Dim str As String = "StorageOutRows.OrderInRows.Oid=?"
            Return New XPCollection(Of StorageOutRowsInRows) _
            (Me.Session _
            , DevExpress.Data.Filtering.CriteriaOperator.Parse(str, Me.OrderInRows))

        End Get
    End Property


    Public ReadOnly Property DeliveryNoteOutRows As XPCollection(Of DeliveryNoteOutRows)
        Get
            ' Matches delivery note out rows three links away and compares the order row reference
            ' directly.
            Return New XPCollection(Of DeliveryNoteOutRows) _
            (Me.Session _
            , DevExpress.Data.Filtering.CriteriaOperator.Parse("StorageOutRowsInRows.StorageOutRows.OrderInRows=?", OrderInRows))
        End Get
    End Property

    Public ReadOnly Property DeliveryNoteInRows As XPCollection(Of DeliveryNoteInRows)
        Get
            ' OrderInRows.Products is read before the query runs, so OrderInRows must be set first
            ' or this getter throws. Rows whose QTT equals QTT_Controlled are left out.
            Return New XPCollection(Of DeliveryNoteInRows) _
            (Me.Session _
            , DevExpress.Data.Filtering.CriteriaOperator.Parse("Products=? AND QTT <> QTT_Controlled", OrderInRows.Products))
        End Get
    End Property

End Class
