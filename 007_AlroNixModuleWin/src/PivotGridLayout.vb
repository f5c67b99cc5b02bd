' Persistent XPO object that stores a layout as XML text together with the MasterKey and ViewID it
' belongs to, plus the creating user and the creation time. Each setter goes through
' SetPropertyValue, which updates the field and raises change notification so the session knows
' the object must be saved. The class is hidden from navigation and cannot be created from the UI.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class PivotGridLayout
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

#Region "Properties"

    Private _MasterKey As Guid
    Public Property MasterKey() As Guid
        Get
            Return _MasterKey
        End Get
        Set(ByVal value As Guid)
            SetPropertyValue("MasterKey", _MasterKey, value)
        End Set
    End Property


    Private _ViewID As String
    <Size(255)>
    Public Property ViewID() As String
        Get
            Return _ViewID
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ViewID", _ViewID, value)
        End Set
    End Property

    Private _LayoutXML As String
    ''' <summary>
    ''' Size(-1) maps the column to unlimited-length text, so large layout XML is not truncated.
    ''' </summary>
    <Size(-1)>
    Public Property LayoutXML() As String
        Get
            Return _LayoutXML
        End Get
        Set(ByVal value As String)
            SetPropertyValue("LayoutXML", _LayoutXML, value)
        End Set
    End Property
    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    ''' <summary>
    ''' NonCloneable keeps the creator and creation time out of copies made by the object cloner.
    ''' </summary>
    <NonCloneable>
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
    Private _ObjectCreated As DateTime
    <NonCloneable>
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

#End Region

End Class
