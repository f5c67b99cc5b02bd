' Models unique objects as a tree of HCategory nodes that can each be tied to a car, a phone and
' an HR person. Those three references are stored but hidden from the user interface. The parent
' is picked through a typed property backed by the base Parent. The lookup list behind it leaves
' out this object and its whole subtree, using the descendant walk in JobNumberObjects.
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
Public Class UniqueObjects
    Inherits HCategory

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Browsable(False) keeps this reference and the two below out of generated views, while they
    ''' are still saved with the object.
    ''' </summary>
    <Browsable(False)>
    Public Property Cars As Cars
        Get
            Return _Cars
        End Get
        Set(ByVal value As Cars)
            SetPropertyValue("Cars", _Cars, value)
        End Set
    End Property

    <Browsable(False)>
    Public Property Phones As Phones
        Get
            Return _Phones
        End Get
        Set(ByVal value As Phones)
            SetPropertyValue("Phones", _Phones, value)
        End Set
    End Property

    <Browsable(False)>
    Public Property HRPerson As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue("HRPerson", _HRPerson, value)
        End Set
    End Property

    Private _Cars As Cars
    Private _Phones As Phones
    Private _HRPerson As HRPerson

    <NonPersistent()> _
    <DataSourceProperty("CollectionOfUniqueObjects")> _
    Public Shadows Property ParentObject() As UniqueObjects
        Get
            Return CType(MyBase.Parent, UniqueObjects)
        End Get
        Set(ByVal value As UniqueObjects)
            MyBase.Parent = value
        End Set
    End Property


    <VisibleInListView(False), _
    VisibleInDetailView(False), _
    VisibleInLookupListView(False), _
    System.ComponentModel.Browsable(False), _
    NonPersistent()> _
    Private ReadOnly Property CollectionOfUniqueObjects As XPCollection(Of UniqueObjects)
        Get
            ' Leaves out this object and its descendants, so none of them can be picked as its parent.
            Dim ids As New System.Collections.Generic.List(Of Object)()
            JobNumberObjects.AddDescendantOids(Me, ids)
            ' A new collection is built on every read, so it reflects the current subtree when the
            ' lookup opens.
            Return New XPCollection(Of UniqueObjects)(Session, New NotOperator(New InOperator("Oid", ids)))
        End Get
    End Property
End Class
