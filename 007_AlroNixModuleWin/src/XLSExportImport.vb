' Persistent XPO record holding a type reference, a short name, free-text description, the
' creating user and creation date, and an ExcelProperty text of unlimited length. Each setter uses
' SetPropertyValue, which updates the field and raises change notification so the session tracks
' the edit for saving.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports System
Imports System.ComponentModel

''' <summary>
''' Listed among business classes but kept out of navigation and the New action, so users cannot
''' create records directly from the UI.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class XLSExportImport
    Inherits DevExpress.Persistent.BaseImpl.BaseObject


    Public Sub New(ByVal session As Session)
        MyBase.New(session)

    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub
    Private _ObjectType As Type
    Public Property ObjectType() As Type
        Get
            Return _ObjectType
        End Get
        Set(ByVal value As Type)
            SetPropertyValue("ObjectType", _ObjectType, value)
        End Set
    End Property
    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Unlimited size maps the column to an unbounded text type instead of XPO's default
    ''' 100-character string limit.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    ''' <summary>
    ''' NonCloneable keeps the creator and creation date from being copied when the object is
    ''' cloned, so a clone does not inherit another record's audit values.
    ''' </summary>
    <NonCloneableAttribute()> _
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    <NonCloneableAttribute()> _
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Dim _ExcelProperty As String
    ''' <summary>
    ''' Unlimited size, like Description, so long text is stored without truncation.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property ExcelProperty() As String
        Get
            Return _ExcelProperty
        End Get

        Set(ByVal value As String)
            SetPropertyValue("ExcelProperty", _ExcelProperty, value)
        End Set
    End Property

End Class
