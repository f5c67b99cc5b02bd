' Records one reason for reopening a worksheet, tied to its WorkSheet_Header through an XPO
' association and classified by a WorkSheet_ReopenReason_Type. Besides the free-text description,
' each record stamps its own creation time and creating user. The stamps are set in OnSaving on
' the first save only, so the values written then stay fixed on later edits.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC

<DefaultClassOptions>
<CreatableItem(False)>
<NavigationItem(False)>
Public Class WorkSheet_ReopenReason
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _WorkSheet_Header As WorkSheet_Header
    <Association("WorkSheet_Header-WorkSheet_ReopenReason")>
    Public Property WorkSheet_Header As WorkSheet_Header
        Get
            Return _WorkSheet_Header
        End Get
        Set(value As WorkSheet_Header)
            SetPropertyValue(Of WorkSheet_Header)(NameOf(WorkSheet_Header), _WorkSheet_Header, value)
        End Set
    End Property

    ''' <summary>
    ''' Ordinary reference to the lookup type, so any number of reasons can share one type.
    ''' </summary>
    Private _WorkSheet_ReopenReason_Type As WorkSheet_ReopenReason_Type
    Public Property WorkSheet_ReopenReason_Type As WorkSheet_ReopenReason_Type
        Get
            Return _WorkSheet_ReopenReason_Type
        End Get
        Set(value As WorkSheet_ReopenReason_Type)
            SetPropertyValue(Of WorkSheet_ReopenReason_Type)(NameOf(WorkSheet_ReopenReason_Type), _WorkSheet_ReopenReason_Type, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    ''' <summary>
    ''' Not copied when the object is cloned, so a copy gets its own stamp on its first save.
    ''' </summary>
    <NonCloneable>
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue(Of Date)(NameOf(ObjectCreated), _ObjectCreated, value)
        End Set
    End Property
    Private _UserCreated As DevExpress.Persistent.BaseImpl.User
    <NonCloneable>
    Public Property UserCreated As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.User)(NameOf(UserCreated), _UserCreated, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Size -1 maps to an unlimited-length text column instead of the default bounded string
    ''' length.
    ''' </summary>
    <Size(-1)>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue(Of String)(NameOf(Description), _Description, value)
        End Set
    End Property

    ''' <summary>
    ''' Session.IsNewObject stays true until the object is first committed, so both stamps are
    ''' written once and never overwritten on later saves.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            ' The time comes from GeneralFunction.GetSQLTime for this session, not from the local
            ' clock.
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is reloaded by key in this session, because XPO rejects assigning
            ' an object that belongs to a different session.
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub
End Class
