' Models cost holders as a tree of HCategory nodes and exposes the HR person links that point at
' each one. The typed parent property stores its value in the base Parent. Its lookup list leaves
' out this holder and everything below it, using the descendant walk in JobNumberObjects.
Imports Microsoft.VisualBasic


Imports System
Imports System.ComponentModel

Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model

<DefaultClassOptions, NavigationItem("FinancialStock")> _
Public Class CostHolder
    Inherits HCategory

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    <VisibleInListView(False), VisibleInLookupListView(False)> _
    Public ReadOnly Property HRPersonCostHolder As XPCollection(Of HRPersonCostHolder)
        Get
            ' A new collection is queried on every read, listing the HRPersonCostHolder records
            ' whose CostHolder is this object.
            Return New XPCollection(Of HRPersonCostHolder)(Session, CriteriaOperator.Parse("CostHolder=?", Me))
        End Get
    End Property

    <NonPersistent()> _
    <DataSourceProperty("CollectionOfCostHolder")> _
    Public Shadows Property ParentObject() As CostHolder
        Get
            Return CType(MyBase.Parent, CostHolder)
        End Get
        Set(ByVal value As CostHolder)
            MyBase.Parent = value
        End Set
    End Property


    <VisibleInListView(False), _
    VisibleInDetailView(False), _
    VisibleInLookupListView(False), _
    System.ComponentModel.Browsable(False), _
    NonPersistent()> _
    Private ReadOnly Property CollectionOfCostHolder As XPCollection(Of CostHolder)
        Get
            ' Leaves out this object and its descendants, so none of them can be picked as its parent.
            Dim ids As New System.Collections.Generic.List(Of Object)()
            JobNumberObjects.AddDescendantOids(Me, ids)
            ' Every CostHolder whose Oid is not in the excluded list is offered; for a new holder
            ' with no children, only its own Oid is excluded.
            Dim cs As New XPCollection(Of CostHolder)(Session, New NotOperator(New InOperator("Oid", ids)))
            Return cs
        End Get
    End Property
End Class
