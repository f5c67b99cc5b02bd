' Persistent header of a partner account query that holds a date range and owns four child
' collections: result rows, partners, selected customers and selected CustomersFrom records. When
' a new header is constructed, AfterConstruction sets the range to run from the start of the
' current year until now. It also creates one
' PartnerAccountConnectionInfoQuerySelectedCustomersFrom child for every CustomersFrom record in
' the session. On the first save only, OnSaving stamps ObjectCreated from
' GeneralFunction.GetSQLTime and UserCreated from the current security user. Each child links back
' through a named association, and that name must match exactly on both classes.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports System.Windows.Forms
Imports DevExpress.Data.Filtering

<DefaultClassOptions>
<DeferredDeletion(False)>
<NavigationItem("FinancialTransactions")>
Public Class PartnerAccountConnectionInfoQueryHeader
    Inherits BaseObject

    Public Sub New(session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'Place here your initialization code.
        If Me.Session.IsNewObject(Me) Then
            Me.DateClose = Now()
            ' The year of the current time is joined with "/01/01" and converted implicitly to
            ' Date, so DateOpen starts on January 1 of the creation year while DateClose starts at
            ' the creation moment.
            Me.DateOpen = Year(Now).ToString & "/01/01"

            Dim CustomersFromSelectedCustomersFrom As PartnerAccountConnectionInfoQuerySelectedCustomersFrom
            ' The collection covers every CustomersFrom record this session can load, so a new
            ' header starts with all of them selected. If there are no records, the loop creates
            ' nothing.
            Dim xpcCustomersFrom As XPCollection(Of CustomersFrom) = New XPCollection(Of CustomersFrom)(Me.Session)
            For Each crCustomersFrom As CustomersFrom In xpcCustomersFrom
                ' Each child is a new object in the same session, so it is saved or discarded
                ' together with the header. Setting its header reference also adds it to this
                ' header's PartnerAccountConnectionInfoQuerySelectedCustomersFrom collection
                ' through the shared association.
                CustomersFromSelectedCustomersFrom = New PartnerAccountConnectionInfoQuerySelectedCustomersFrom(Me.Session)
                CustomersFromSelectedCustomersFrom.PartnerAccountConnectionInfoQueryHeader = Me
                CustomersFromSelectedCustomersFrom.CustomersFrom = crCustomersFrom
            Next crCustomersFrom
        End If
    End Sub

    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' The audit fields are stamped only on the first save; later saves leave them unchanged.
        If Me.Session.IsNewObject(Me) Then
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Me.Session)
            ' The current security user is reloaded by key into this session, so the stored
            ' reference belongs to the same session as the header.
            Me.UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Private _DateOpen As Date
    ''' <summary>
    ''' Start of the query range; it defaults to January 1 of the year in which the header was
    ''' created.
    ''' </summary>
    Public Property DateOpen As Date
        Get
            Return _DateOpen
        End Get
        Set(value As Date)
            SetPropertyValue("DateOpen", _DateOpen, value)
        End Set
    End Property

    Private _DateClose As Date
    ''' <summary>
    ''' End of the query range; it defaults to the moment of creation.
    ''' </summary>
    Public Property DateClose As Date
        Get
            Return _DateClose
        End Get
        Set(value As Date)
            SetPropertyValue("DateClose", _DateClose, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _InfoType As eInfoType
    Public Property InfoType As eInfoType
        Get
            Return _InfoType
        End Get
        Set(value As eInfoType)
            SetPropertyValue(Of eInfoType)("InfoType", _InfoType, value)
        End Set
    End Property

    Private _PartnerType As ePartnerType
    Public Property PartnerType As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(value As ePartnerType)
            SetPropertyValue(Of ePartnerType)("PartnerType", _PartnerType, value)
        End Set
    End Property

    Private _PACIQType As ePACIQType
    Public Property PACIQType As ePACIQType
        Get
            Return _PACIQType
        End Get
        Set(value As ePACIQType)
            SetPropertyValue(Of ePACIQType)("PACIQType", _PACIQType, value)
        End Set
    End Property

    Private _UserCreated As User
    ''' <summary>
    ''' NonCloneable keeps the creator from being copied when the object is cloned, so a clone gets
    ''' its own stamp on its first save.
    ''' </summary>
    <NonCloneable()>
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _ObjectCreated As Date
    <NonCloneable()>
    Public Property ObjectCreated As Date
        Get
            Return _ObjectCreated
        End Get
        Set(value As Date)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    ''' <summary>
    ''' The result rows are hidden in list views, and each row joins this collection by setting its
    ''' back reference under the same association name.
    ''' </summary>
    <VisibleInListView(False)>
    <Association("PartnerAccountConnectionInfoQueryHeader-PartnerAccountConnectionInfoQueryRows", GetType(PartnerAccountConnectionInfoQueryRows))>
    Public ReadOnly Property PartnerAccountConnectionInfoQueryRows As XPCollection(Of PartnerAccountConnectionInfoQueryRows)
        Get
            Return GetCollection(Of PartnerAccountConnectionInfoQueryRows)("PartnerAccountConnectionInfoQueryRows")
        End Get
    End Property

    <VisibleInListView(False)>
    <Association("PartnerAccountConnectionInfoQueryHeader-PartnerAccountConnectionInfoQueryPartner", GetType(PartnerAccountConnectionInfoQueryPartner))>
    Public ReadOnly Property PartnerAccountConnectionInfoQueryPartner As XPCollection(Of PartnerAccountConnectionInfoQueryPartner)
        Get
            Return GetCollection(Of PartnerAccountConnectionInfoQueryPartner)("PartnerAccountConnectionInfoQueryPartner")
        End Get
    End Property

    <VisibleInListView(False)>
    <Association("PartnerAccountConnectionInfoQueryHeader-PartnerAccountConnectionInfoQuerySelectedCustomers", GetType(PartnerAccountConnectionInfoQuerySelectedCustomers))>
    Public ReadOnly Property PartnerAccountConnectionInfoQuerySelectedCustomers As XPCollection(Of PartnerAccountConnectionInfoQuerySelectedCustomers)
        Get
            Return GetCollection(Of PartnerAccountConnectionInfoQuerySelectedCustomers)("PartnerAccountConnectionInfoQuerySelectedCustomers")
        End Get
    End Property

    ''' <summary>
    ''' Filled by AfterConstruction with one entry per CustomersFrom record when the header is
    ''' created.
    ''' </summary>
    <VisibleInListView(False)>
    <Association("PartnerAccountConnectionInfoQueryHeader-PartnerAccountConnectionInfoQuerySelectedCustomersFrom", GetType(PartnerAccountConnectionInfoQuerySelectedCustomersFrom))>
    Public ReadOnly Property PartnerAccountConnectionInfoQuerySelectedCustomersFrom As XPCollection(Of PartnerAccountConnectionInfoQuerySelectedCustomersFrom)
        Get
            Return GetCollection(Of PartnerAccountConnectionInfoQuerySelectedCustomersFrom)("PartnerAccountConnectionInfoQuerySelectedCustomersFrom")
        End Get
    End Property

End Class
