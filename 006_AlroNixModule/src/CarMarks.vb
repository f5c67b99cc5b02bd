' Defines a persistent record with a short name and creator fields. It is hidden from navigation
' and cannot be created from the UI.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)> _
Public Class CarMarks
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Dim _ShortName As String
    ''' <summary>
    ''' Size(255) sets the stored column length for the name.
    ''' </summary>
    <Size(255)> _
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    Dim _ObjectCreated As Date
    ''' <summary>
    ''' NonCloneable keeps the creation stamp out of cloned copies. Nothing in this class sets it.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated() As Date
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Dim _UserCreated As User
    ''' <summary>
    ''' Also excluded from cloning, so a copy does not inherit the original's creator.
    ''' </summary>
    <NonCloneable()> _
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property


End Class
