' Serves as a non-persistent search object whose collection properties feed the views that show
' it. Each collection getter builds a new XPCollection on every read, so nothing is cached, and
' items added to one returned collection are not seen on the next read. ProductSelect returns
' every ProductSelect in the session, and ProductSelected returns only those sharing this object's
' MasterKey. The remaining three use the criterion 1=2, which matches no row, so they come back
' empty.
Imports System
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp
Imports AlroNix

<DefaultClassOptions(), NonPersistent(), CreatableItem(False), NavigationItem(False)> _
Public Class ProductFinder
    Inherits DevExpress.Persistent.BaseImpl.BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' MasterKey is hidden from the UI. ProductSelected filters on it, so it must be set before
    ''' that collection is read.
    ''' </summary>
    <Browsable(False)> _
    Public Property MasterKey() As Guid
        Get
            Return _MasterKey
        End Get
        Set(ByVal value As Guid)
            SetPropertyValue(Of Guid)("MasterKey", _MasterKey, value)
        End Set
    End Property
    Dim _MasterKey As Guid

    ''' <summary>
    ''' Products is hidden but posts immediately when changed, so its setter runs while the view is
    ''' open. During loading or saving only the value is stored.
    ''' </summary>
    <ImmediatePostData()> _
    <Browsable(False)> _
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue(Of Products)("Products", _Products, value)
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                Dim hFilter As XPCollection(Of ProductFinderInfo) = Me.ProductFinderInfo
            End If
        End Set
    End Property
    Dim _Products As Products

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property ProductSelect() As XPCollection(Of ProductSelect)
        Get
            Return New XPCollection(Of ProductSelect)(Session)
        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property ProductSelected() As XPCollection(Of ProductSelected)
        Get
            Return New XPCollection(Of ProductSelected)(Session, CriteriaOperator.Parse("MasterKey=?", MasterKey))
        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property StorageOutCirculation() As XPCollection(Of StorageOutCirculation)
        Get
            Return New XPCollection(Of StorageOutCirculation)(Session, CriteriaOperator.Parse("1=2"))
        End Get
    End Property

    ''' <summary>
    ''' Unlike the collections around it, StorageComputedInfo has no visibility attributes.
    ''' </summary>
    Public ReadOnly Property StorageComputedInfo() As XPCollection(Of StorageComputedInfo)
        Get
            Return New XPCollection(Of StorageComputedInfo)(Session, CriteriaOperator.Parse("1=2"))
        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property ProductFinderInfo() As XPCollection(Of ProductFinderInfo)
        Get
            Return New XPCollection(Of ProductFinderInfo)(Session, CriteriaOperator.Parse("1=2"))
        End Get
    End Property

End Class
