' Stores one configuration record tied to a CustomersFrom entry. It holds an AP number, an Active
' flag, and four strings named for a send queue, a receive queue, a direct exchange and a binding
' key. New records start active. Every other value is stored as entered through SetPropertyValue,
' and nothing in the class reads or checks those values.
Imports Microsoft.VisualBasic
Imports System

Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance

''' <summary>
''' The class is hidden from the navigation menu and the New action, so records are not created from
''' the main menus.
''' </summary>
<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class OnlineCassa
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' XPO calls AfterConstruction only when a new object is created, not when a stored one is
    ''' loaded. Active = True therefore sets the default for new records without overwriting a saved
    ''' False.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        Active = True
    End Sub

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    ''' <summary>
    ''' APNumber is free text. Nothing here checks that it is filled in or unique.
    ''' </summary>
    Private _APNumber As String
    Public Property APNumber() As String
        Get
            Return _APNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("APNumber", _APNumber, value)
        End Set
    End Property

    Private _Active As Boolean
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("Active", _Active, value)
        End Set
    End Property

    ''' <summary>
    ''' The queue, exchange and binding key values are plain strings in default-size columns.
    ''' Nothing here checks that they are filled in or consistent with each other.
    ''' </summary>
    Private _QueueForSend As String
    Public Property QueueForSend() As String
        Get
            Return _QueueForSend
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("QueueForSend", _QueueForSend, value)
        End Set
    End Property

    Private _QueueForReceive As String
    Public Property QueueForReceive() As String
        Get
            Return _QueueForReceive
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("QueueForReceive", _QueueForReceive, value)
        End Set
    End Property

    Private _DirectExchange As String
    Public Property DirectExchange() As String
        Get
            Return _DirectExchange
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DirectExchange", _DirectExchange, value)
        End Set
    End Property

    Private _DirectBindingKey As String
    Public Property DirectBindingKey() As String
        Get
            Return _DirectBindingKey
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DirectBindingKey", _DirectBindingKey, value)
        End Set
    End Property

End Class
