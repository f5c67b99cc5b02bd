' Stores one recorded handling activity for a customer as an XPO object: a Customers link, two
' notes, a deadline, an amount and a percentage, and a conversation type. New objects start with a
' sentinel conversation type that the save rule rejects, so the user must pick a real type before
' saving. On the first save only, OnSaving records when and by whom the object was created.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports System.Drawing

<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class AssetsHandlingCPBActivity
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Sets the eNotset sentinel so that the NotEquals rule on ConversationType fails until the
        ' user chooses a value.
        If Me.Session.IsNewObject(Me) = True Then
            Me.ConversationType = eConversationType.eNotset
        End If
    End Sub
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()

        ' Stamps are written only while the object is still new, so later saves keep the original
        ' creation time and user.
        If Me.Session.IsNewObject(Me) = True Then
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Me.Session)

            If SecuritySystem.CurrentUser IsNot Nothing Then
                ' The current user is looked up again by key in this object's session, so the
                ' stored reference belongs to the same session as the activity. With no logged-in
                ' user, UserCreated stays Nothing.
                Me.UserCreated = Me.Session.GetObjectByKey(Of User)(Me.Session.GetKeyValue(SecuritySystem.CurrentUser))
            End If
        End If

    End Sub

    Private _Customers As Customers
    ''' <summary>
    ''' The customer is required for the Save context only, so unsaved objects may briefly lack it.
    ''' </summary>
    <RuleRequiredField("AssetsHandlingCPBActivity-Customers", DefaultContexts.Save)> _
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property

    Private _NoteCustomers As String
    ''' <summary>
    ''' Both notes must be filled before saving, and Size(-1) makes their columns unlimited in
    ''' length.
    ''' </summary>
    <RuleRequiredField("AssetsHandlingCPBActivity-NoteCustomers", DefaultContexts.Save)> _
    <DevExpress.Xpo.Size(-1)> _
    Public Property NoteCustomers As String
        Get
            Return _NoteCustomers
        End Get
        Set(ByVal value As String)
            SetPropertyValue("NoteCustomers", _NoteCustomers, value)
        End Set
    End Property

    Private _NotePrivate As String
    <RuleRequiredField("AssetsHandlingCPBActivity-NotePrivate", DefaultContexts.Save)> _
    <DevExpress.Xpo.Size(-1)> _
    Public Property NotePrivate As String
        Get
            Return _NotePrivate
        End Get
        Set(ByVal value As String)
            SetPropertyValue("NotePrivate", _NotePrivate, value)
        End Set
    End Property

    ''' <summary>
    ''' No rule covers the deadline, so an unset value stays at Date's default minimum.
    ''' </summary>
    Private _DateDeadline As Date
    Public Property DateDeadline As Date
        Get
            Return _DateDeadline
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateDeadline", _DateDeadline, value)
        End Set
    End Property

    ''' <summary>
    ''' Amount and AmountPercent are stored independently, and nothing here derives one from the
    ''' other.
    ''' </summary>
    Private _Amount As Double = 0
    Public Property Amount As Double
        Get
            Return _Amount
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("Amount", _Amount, value)
        End Set
    End Property

    Private _AmountPercent As Double
    Public Property AmountPercent As Double
        Get
            Return _AmountPercent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountPercent", _AmountPercent, value)
        End Set
    End Property

    Private _ConversationType As eConversationType
    <RuleValueComparison("AssetsHandlingCPBActivity-ConversationType", DefaultContexts.Save, ValueComparisonType.NotEquals, eConversationType.eNotset)> _
    Public Property ConversationType() As eConversationType
        Get
            Return _ConversationType
        End Get
        Set(ByVal value As eConversationType)
            SetPropertyValue("ConversationType", _ConversationType, value)
        End Set
    End Property

    Private _ObjectCreated As DateTime
    ''' <summary>
    ''' NonCloneable keeps a cloned copy from inheriting the original's creation stamp and creator.
    ''' </summary>
    <NonCloneable()> _
    Public Property ObjectCreated As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _UserCreated As User
    <NonCloneable()> _
    Public Property UserCreated As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue("UserCreated", _UserCreated, value)
        End Set
    End Property
End Class
