' Models job-number objects as a tree of HCategory nodes with a typed parent property. The parent
' lookup offers only nodes outside the object's own subtree. The shared AddDescendantOids walk
' that builds this exclusion list is also used by CostHolder and UniqueObjects.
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
Public Class JobNumberObjects
    Inherits HCategory

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    <NonPersistent()> _
    <DataSourceProperty("CollectionOfJobNumberObjects")> _
    Public Shadows Property ParentObject() As JobNumberObjects
        Get
            Return CType(MyBase.Parent, JobNumberObjects)
        End Get
        Set(ByVal value As JobNumberObjects)
            MyBase.Parent = value
        End Set
    End Property


    <VisibleInListView(False), _
    VisibleInDetailView(False), _
    VisibleInLookupListView(False), _
    System.ComponentModel.Browsable(False), _
    NonPersistent()> _
    Private ReadOnly Property CollectionOfJobNumberObjects As XPCollection(Of JobNumberObjects)
        Get
            ' Leaves out this object and its descendants, so none of them can be picked as its parent.
            Dim ids As New System.Collections.Generic.List(Of Object)()
            AddDescendantOids(Me, ids)
            ' The NotOperator over an InOperator on Oid keeps every JobNumberObjects outside the
            ' collected subtree.
            Dim cs As New XPCollection(Of JobNumberObjects)(Session, New NotOperator(New InOperator("Oid", ids)))
            Return cs
        End Get
    End Property

    ''' <summary>
    ''' Collects the Oid of the node and of all its descendants, depth-first. For A with children B
    ''' and C, where B has child D, the list becomes A, B, D, C.
    ''' </summary>
    Friend Shared Sub AddDescendantOids(ByVal node As HCategory, ByVal ids As System.Collections.Generic.List(Of Object))
        ids.Add(node.Oid)
        For Each child As HCategory In node.Children
            ' An Oid already in the list is not walked again, so a loop in the Parent links cannot
            ' make the recursion run forever.
            If Not ids.Contains(child.Oid) Then AddDescendantOids(child, ids)
        Next
    End Sub
End Class
