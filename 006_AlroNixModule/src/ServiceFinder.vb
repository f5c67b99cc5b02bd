' Serves as an in-memory search form for services; nothing in it is stored. MasterKey ties the
' form to the ServiceSelected rows picked in it. ServiceSelect offers every service in the
' session. ServiceFinderInfo always starts empty and is meant for rows added in memory. Each list
' is rebuilt every time it is read.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System.ComponentModel

<DefaultClassOptions()>
<NonPersistent()>
<CreatableItem(False)>
<NavigationItem(False)>
Public Class ServiceFinder
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Grouping key for ServiceSelected rows. It must be assigned before ServiceSelected is read,
    ''' because the filter uses its value at read time.
    ''' </summary>
    Private _MasterKey As Guid
    <Browsable(False)>
    Public Property MasterKey As Guid
        Get
            Return _MasterKey
        End Get
        Set(value As Guid)
            SetPropertyValue(Of Guid)("MasterKey", _MasterKey, value)
        End Set
    End Property

    Private _Services As Services
    ''' <summary>
    ''' ImmediatePostData makes the editor write the chosen service back as soon as it changes, not
    ''' when focus leaves the editor.
    ''' </summary>
    <ImmediatePostData()>
    <Browsable(False)>
    Public Property Services As Services
        Get
            Return _Services
        End Get
        Set(value As Services)
            SetPropertyValue(Of Services)("Services", _Services, value)

            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                Dim oServiceFinderInfo As XPCollection(Of ServiceFinderInfo) = Me.ServiceFinderInfo
            End If
        End Set
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property ServiceSelect As XPCollection(Of Services)
        Get
            ' Has no criteria, so every Services object is listed; a fresh collection is built on
            ' each read.
            Return New XPCollection(Of Services)(Session)
        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property ServiceSelected As XPCollection(Of ServiceSelected)
        Get
            Return New XPCollection(Of ServiceSelected)(Session, CriteriaOperator.Parse("MasterKey=?", MasterKey), New SortProperty() {})
        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property ServiceFinderInfo As XPCollection(Of ServiceFinderInfo)
        Get
            ' The criteria 1=2 never holds, so nothing is loaded from the database and the
            ' collection is empty on every read.
            Return New XPCollection(Of ServiceFinderInfo)(Session, CriteriaOperator.Parse("1=2"), New SortProperty() {})
        End Get
    End Property

End Class
