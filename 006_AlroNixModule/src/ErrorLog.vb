' Persists one logged error as an unlimited description plus a short SubName. It is hidden from
' navigation and the New action. On its first save, OnSaving stamps it with the time from
' GeneralFunction.GetSQLTime and with the current user, so later saves keep both values as first
' written.
Imports System.ComponentModel.DataAnnotations.Schema
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
<DeferredDeletion(False)>
Public Class ErrorLog
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' IsNewObject is true only until the first commit, so the stamp is written once.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            If SecuritySystem.CurrentUser IsNot Nothing Then
                ' The user is fetched by key into this object's own session, because XPO rejects
                ' references to objects held by another session. With nobody logged on,
                ' UserCreated stays Nothing.
                UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Size -1 maps to an unlimited text column, so long error texts are not cut.
    ''' </summary>
    <Size(-1)>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property
    Private _Description As String

    <Size(255)>
    Public Property SubName As String
        Get
            Return _SubName
        End Get
        Set
            SetPropertyValue("SubName", _SubName, Value)
        End Set
    End Property
    Private _SubName As String

    <NonCloneable()>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property
    Private _UserCreated As User

    <NonCloneable()>
    Public Property ObjectCreated As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property
    Private _ObjectCreated As DateTime
End Class
