' Defines a persistent, navigable cost-place category whose parent is exposed as a typed
' CostPlace. The lookup for choosing that parent is built from a collection that leaves out every
' record whose Oid was collected from this one.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Data.Filtering

<DefaultClassOptions()> _
<NavigationItem("FinancialStock")>
Public Class CostPlace
    Inherits HCategory

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    <DataSourceProperty("CollectionOfCostPlace")> _
   <NonPersistent()> _
 Public Property ParentObject As CostPlace
        Get
            ' CType throws if Parent holds an object that is not a CostPlace; Nothing passes
            ' through as Nothing.
            Return CType(Me.Parent, CostPlace)
        End Get
        Set(ByVal value As CostPlace)
            Me.Parent = value
        End Set
    End Property

    <Browsable(False), _
    NonPersistent(), _
    VisibleInDetailView(False), _
    VisibleInListView(False), _
    VisibleInLookupListView(False)> _
    Private ReadOnly Property CollectionOfCostPlace As XPCollection(Of CostPlace)
        Get
            ' Leaves this record and its descendants out so none of them can be chosen as its parent.
            Dim ids As New System.Collections.Generic.List(Of Object)()
            JobNumberObjects.AddDescendantOids(Me, ids)
            ' The criteria reads Not (Oid In ids), so the lookup offers every CostPlace in this
            ' session whose Oid was not gathered into ids.
            Return New XPCollection(Of CostPlace)(Session, New NotOperator(New InOperator("Oid", ids)))
        End Get

    End Property

End Class
