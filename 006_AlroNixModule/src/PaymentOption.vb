' Persisted payment terms record under FinancialStock. It holds a short name and long description
' in two variants (plain and _GB), the ePayMode and eDatePaymentMode choices, a PayDay count, a
' business-default flag and an optional in-cash Controlling link. New instances get
' DatePaymentMode = eDateCreated from AfterConstruction, while loaded instances keep their stored
' value.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl


<DefaultClassOptions> _
<NavigationItem("FinancialStock")> _
Public Class PaymentOption
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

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
    ''' Size(-1) maps the column to unlimited-length text instead of XPO's default string size, so
    ''' long descriptions are not cut off. Description_GB uses the same setting.
    ''' </summary>
    <Size(-1)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property

    Private _PayMode As ePayMode
    Public Property PayMode() As ePayMode
        Get
            Return _PayMode
        End Get
        Set(ByVal value As ePayMode)
            SetPropertyValue("PayMode", _PayMode, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as a Long with no range check in this class, so zero or negative values are saved as
    ''' given.
    ''' </summary>
    Private _PayDay As Long
    Public Property PayDay() As Long
        Get
            Return _PayDay
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("PayDay", _PayDay, value)
        End Set
    End Property

    ''' <summary>
    ''' Starts as False; nothing here clears the flag on other PaymentOption rows, so several rows
    ''' can be marked default at once.
    ''' </summary>
    Private _DefaultForBusinnes As Boolean = False
    Public Property DefaultForBusinnes() As Boolean
        Get
            Return _DefaultForBusinnes
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("DefaultForBusinnes", _DefaultForBusinnes, value)
        End Set
    End Property

    Private _ShortName_GB As String
    Public Property ShortName_GB() As String
        Get
            Return _ShortName_GB
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName_GB", _ShortName_GB, value)
        End Set
    End Property

    Private _Description_GB As String
    <Size(-1)> _
    Public Property Description_GB() As String
        Get
            Return _Description_GB
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Description_GB", _Description_GB, value)
        End Set
    End Property

    Private _DatePaymentMode As eDatePaymentMode
    Public Property DatePaymentMode() As eDatePaymentMode
        Get
            Return _DatePaymentMode
        End Get
        Set(ByVal value As eDatePaymentMode)
            SetPropertyValue("DatePaymentMode", _DatePaymentMode, value)
        End Set
    End Property

    ''' <summary>
    ''' This flag and the Controlling_InCash reference are stored independently; setting one does
    ''' not change the other.
    ''' </summary>
    Private _IsControlling_InCash As Boolean
    Public Property IsControlling_InCash() As Boolean
        Get
            Return _IsControlling_InCash
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsControlling_InCash", _IsControlling_InCash, value)
        End Set
    End Property

    Private _Controlling_InCash As Controlling
    Public Property Controlling_InCash() As Controlling
        Get
            Return _Controlling_InCash
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue("Controlling_InCash", _Controlling_InCash, value)
        End Set
    End Property

    ''' <summary>
    ''' XPO calls AfterConstruction only when a new object is created, not when one is loaded, so
    ''' this default never overwrites a saved DatePaymentMode. The base call runs first so
    ''' BaseObject's own setup completes before the default is applied.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        Me.DatePaymentMode = eDatePaymentMode.eDateCreated
    End Sub
End Class
