' Holds five permission choices in memory: create, delete, write, read and navigate. Each is an
' ePermissionType that starts as NotSet. Every setter passes through SetPropertyValue, so an
' editor bound to this object sees each change as soon as it is made.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
''' <summary>
''' Like the role/object-type holder, the object is never saved, and it can be reached neither from
''' navigation nor from the New menu.
''' </summary>
<DefaultClassOptions()>
<NonPersistent()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class CustomRoleGroupSetUpPopUp
    Inherits BaseObject

    ''' <summary>
    ''' The session is handed to the base class, so the object belongs to that session even though
    ''' it is never written to the database.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Starting at NotSet lets later code tell a choice the user never touched from one set on
    ''' purpose. Each of the five fields repeats this default, so any added permission kind should
    ''' do the same.
    ''' </summary>
    Private _IsCreate As ePermissionType = ePermissionType.NotSet
    Public Property IsCreate() As ePermissionType
        Get
            Return _IsCreate
        End Get
        Set(ByVal value As ePermissionType)
            ' The name passed must match the property name, since it is the name carried by the
            ' change notification.
            SetPropertyValue(Of ePermissionType)("IsCreate", _IsCreate, value)
        End Set
    End Property

    Private _IsDelete As ePermissionType = ePermissionType.NotSet
    Public Property IsDelete() As ePermissionType
        Get
            Return _IsDelete
        End Get
        Set(ByVal value As ePermissionType)
            SetPropertyValue(Of ePermissionType)("IsDelete", _IsDelete, value)
        End Set
    End Property

    Private _IsWrite As ePermissionType = ePermissionType.NotSet
    Public Property IsWrite() As ePermissionType
        Get
            Return _IsWrite
        End Get
        Set(ByVal value As ePermissionType)
            SetPropertyValue(Of ePermissionType)("IsWrite", _IsWrite, value)
        End Set
    End Property

    Private _IsRead As ePermissionType = ePermissionType.NotSet
    Public Property IsRead() As ePermissionType
        Get
            Return _IsRead
        End Get
        Set(ByVal value As ePermissionType)
            SetPropertyValue(Of ePermissionType)("IsRead", _IsRead, value)
        End Set
    End Property

    Private _IsNavigate As ePermissionType = ePermissionType.NotSet
    Public Property IsNavigate() As ePermissionType
        Get
            Return _IsNavigate
        End Get
        Set(ByVal value As ePermissionType)
            SetPropertyValue(Of ePermissionType)("IsNavigate", _IsNavigate, value)
        End Set
    End Property
End Class
