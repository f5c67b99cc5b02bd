' Stores one persistent balance row per account: the customer source, the account year, the
' account number with its short name, and debit, credit and balance amounts in HUF. Every setter
' goes through SetPropertyValue, so XPO tracks the change and raises property-change notifications
' before the row is saved. No value here is derived from another: BallanceHUF is stored as given
' and is not recomputed from DebitAmountHUF and CreditAmountHUF.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Data
Imports System
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp

''' <summary>
''' NavigationItem(False) and CreatableItem(False) keep the class out of the navigation panel and
''' out of the types offered for creation.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class ChartOfAccountsBallance
    Inherits BaseObject
    Dim _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' Declared as Int64 while the AccountYear property uses Long; both are the same 64-bit type,
    ''' so no conversion happens.
    ''' </summary>
    Dim _AccountYear As Int64
    Dim _AccountNumber As String
    Dim _ShortName As String
    Dim _DebitAmountHUF As Double
    Dim _CreditAmountHUF As Double
    Dim _BallanceHUF As Double

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' In your constructor, you can assign values to properties depending on context 
        ' (is object being cloned, inherited or loaded from a database).
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Set DefaultValue to properties here, NOT for a constructor.
    End Sub

    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Public Property AccountYear As Long
        Get
            Return _AccountYear
        End Get
        Set(value As Long)
            SetPropertyValue("AccountYear", _AccountYear, value)
        End Set
    End Property


    Public Property AccountNumber As String
        Get
            Return _AccountNumber
        End Get
        Set(value As String)
            SetPropertyValue("AccountNumber", _AccountNumber, value)
        End Set
    End Property

    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    Public Property DebitAmountHUF As Double
        Get
            Return _DebitAmountHUF
        End Get
        Set(value As Double)
            SetPropertyValue("DebitAmountHUF", _DebitAmountHUF, value)
        End Set
    End Property

    Public Property CreditAmountHUF As Double
        Get
            Return _CreditAmountHUF
        End Get
        Set(value As Double)
            SetPropertyValue("CreditAmountHUF", _CreditAmountHUF, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored apart from the debit and credit amounts, so a caller that changes either has to set
    ''' this as well for the three to agree.
    ''' </summary>
    Public Property BallanceHUF As Double
        Get
            Return _BallanceHUF
        End Get
        Set(value As Double)
            SetPropertyValue("BallanceHUF", _BallanceHUF, value)
        End Set
    End Property


End Class
