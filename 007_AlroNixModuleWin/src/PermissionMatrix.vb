' Holds one persistent row that pairs a Role with an object type name and an ePermissionType for
' each of create, read, write, delete and navigate. Every setter goes through SetPropertyValue, so
' the session tracks the change and saves it on commit. DeferredDeletion(False) makes a delete
' remove the row outright instead of marking it.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base

''' <summary>
''' One row of the permission matrix: what a role may do with an object type.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), DeferredDeletion(False)> _
Public Class PermissionMatrix
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' A plain reference with no Association attribute, so Role gets no collection of these rows
    ''' from this class.
    ''' </summary>
    Private _Role As Role
    Public Property Role() As Role
        Get
            Return _Role
        End Get
        Set(ByVal value As Role)
            SetPropertyValue(Of Role)("Role", _Role, value)
        End Set
    End Property
    ''' <summary>
    ''' Holds a type name as text of up to 255 characters; nothing here checks that the name matches
    ''' a real type.
    ''' </summary>
    Private _ObjectType As String
    <Size(255)> _
    Public Property ObjectType() As String
        Get
            Return _ObjectType
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ObjectType", _ObjectType, value)
        End Set
    End Property
    ''' <summary>
    ''' Each Is* property holds an ePermissionType rather than a Boolean, so a row can record more
    ''' than yes or no for each operation.
    ''' </summary>
    Private _IsCreate As ePermissionType
    Public Property IsCreate() As ePermissionType
        Get
            Return _IsCreate
        End Get
        Set(ByVal value As ePermissionType)
            SetPropertyValue(Of ePermissionType)("IsCreate", _IsCreate, value)
        End Set
    End Property
    Private _IsRead As ePermissionType
    Public Property IsRead() As ePermissionType
        Get
            Return _IsRead
        End Get
        Set(ByVal value As ePermissionType)
            SetPropertyValue(Of ePermissionType)("IsRead", _IsRead, value)
        End Set
    End Property
    Private _IsWrite As ePermissionType
    Public Property IsWrite() As ePermissionType
        Get
            Return _IsWrite
        End Get
        Set(ByVal value As ePermissionType)
            SetPropertyValue(Of ePermissionType)("IsWrite", _IsWrite, value)
        End Set
    End Property
    Private _IsDelete As ePermissionType
    Public Property IsDelete() As ePermissionType
        Get
            Return _IsDelete
        End Get
        Set(ByVal value As ePermissionType)
            SetPropertyValue(Of ePermissionType)("IsDelete", _IsDelete, value)
        End Set
    End Property
    Private _IsNavigate As ePermissionType
    Public Property IsNavigate() As ePermissionType
        Get
            Return _IsNavigate
        End Get
        Set(ByVal value As ePermissionType)
            SetPropertyValue(Of ePermissionType)("IsNavigate", _IsNavigate, value)
        End Set
    End Property
End Class
