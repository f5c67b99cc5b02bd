' Persistent header record for one GL check, storing a customer source, a closing date, a short
' name and a partner type, plus audit fields for who created it and when. Those audit fields are
' stamped by OnSaving on the first save only. The record owns a one-to-many association to
' PCIGLCheckerRows, where each row carries a customer's GL and PCI balances.
Imports System
Imports System.Linq
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Security

''' <summary>
''' With deferred deletion off, deleting a checker removes its database record outright instead of
''' marking it as deleted.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)>
<CreatableItem(False)>
<DeferredDeletion(False)> _
Public Class PCIGLChecker
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Place here your initialization code.
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' The check runs only for an unsaved object, so later saves keep the original creator and
        ' creation time.
        If Session.IsNewObject(Me) Then
            ' The timestamp comes from GeneralFunction.GetSQLTime with this session, not from the
            ' local DateTime.Now.
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current user is reloaded by key through this object's Session, because XPO
            ' requires a referenced object to belong to the same session as the object that holds
            ' it.
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Dim _CustomersFrom As CustomersFrom
    Dim _DateClose As DateTime
    Dim _ShortName As String
    Dim _PartnerType As ePartnerType
    Dim _UserCreated As User
    Dim _ObjectCreated As DateTime

    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(Value As CustomersFrom)
            ' SetPropertyValue stores the value, raises the change notification and marks the
            ' object modified, and every persistent setter here relies on that.
            SetPropertyValue(Of CustomersFrom)(nameof(CustomersFrom), _CustomersFrom, Value)
        End Set
    End Property


    Public Property DateClose() As DateTime
        Get
            Return _DateClose
        End Get
        Set(value As DateTime)
            SetPropertyValue(nameof(DateClose), _DateClose, value)
        End Set
    End Property

    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(Value As String)
            SetPropertyValue(Of String)(nameof(ShortName), _ShortName, Value)
        End Set
    End Property

    Public Property PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(Value As ePartnerType)
            SetPropertyValue(Of ePartnerType)(nameof(PartnerType), _PartnerType, Value)
        End Set
    End Property

    ''' <summary>
    ''' AllowEdit False makes the field read-only in UI views only, so code can still assign it
    ''' through the public setter.
    ''' </summary>
    <ModelDefault("AllowEdit", "False")>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(Value As User)
            SetPropertyValue(Of User)(nameof(UserCreated), _UserCreated, Value)
        End Set
    End Property

    <ModelDefault("AllowEdit", "False")>
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(value As DateTime)
            SetPropertyValue(nameof(ObjectCreated), _ObjectCreated, value)
        End Set
    End Property


    ''' <summary>
    ''' The association name must match the one on PCIGLCheckerRows.PCIGLChecker, so setting a row's
    ''' parent adds it to this collection.
    ''' </summary>
    <Association("PCIGLChecker-PCIGLCheckerRows", GetType(PCIGLCheckerRows))>
    Public ReadOnly Property PCIGLCheckerRows As XPCollection(Of PCIGLCheckerRows)
        Get
            Return GetCollection(Of PCIGLCheckerRows)(NameOf(PCIGLCheckerRows))
        End Get
    End Property

End Class
