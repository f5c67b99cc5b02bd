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

''' <summary>
''' A job number. It is a node in the inherited category tree.
''' </summary>
<DefaultClassOptions, NavigationItem("FinancialStock")> _
Public Class JobNumberObjects
    Inherits HCategory

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Typed view of the inherited Parent, with lookup choices from CollectionOfJobNumberObjects.
    ''' </summary>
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
            ' Leaves out only this object itself, so it cannot be picked as its own parent.
            Dim cs As New XPCollection(Of JobNumberObjects)(Session, CriteriaOperator.Parse("Oid != ?", Me.Oid))
            Return cs
        End Get
    End Property
End Class
