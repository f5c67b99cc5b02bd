' Holds the inputs of one bank-payment split as an XPO object. Every declared property is marked
' NonPersistent, so none of these values is written to the database, and only the key inherited
' from BaseObject is mapped. The object carries a percentage, the split amounts in HUF and in DEV,
' the payment date, the transfer's HUF and DEV amounts with its currency name, and a note. Each
' setter goes through SetPropertyValue, which updates the backing field and raises a change
' notification under the given property name. The class is kept out of navigation and cannot be
' created from the UI.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
''' <exclude />
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), DeferredDeletion(False)> _
Public Class GLBankDivide
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' The explicit 0.0 matches the language default; the other numeric fields also start at zero
    ''' and DatePayment starts at DateTime.MinValue.
    ''' </summary>
    Dim _AmountPercent As Double = 0.0
    Dim _AmountDEV As Double
    Dim _AmountHUF As Double
    Dim _DatePayment As DateTime
    Dim _RegistryBankTransfer_AmountHUF As Double
    Dim _RegistryBankTransfer_AmountDEV As Double
    Dim _RegistryBankTransfer_RegistryHeader_CurrencyName As String
    Dim _Note As String

    <NonPersistent()>
    Public Property AmountPercent As Double
        Get
            Return _AmountPercent
        End Get
        Set(ByVal Value As Double)
            ' The name passed here must equal the property name, or editors bound to AmountPercent
            ' will not see the change.
            SetPropertyValue(Of Double)("AmountPercent", _AmountPercent, Value)
        End Set
    End Property
    <NonPersistent()>
    Public Property AmountDEV As Double
        Get
            Return _AmountDEV
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("AmountDEV", _AmountDEV, Value)
        End Set
    End Property
    <NonPersistent()>
    Public Property AmountHUF As Double
        Get
            Return _AmountHUF
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("AmountHUF", _AmountHUF, Value)
        End Set
    End Property
    ''' <summary>
    ''' Save validation demands a payment date even though the value itself is never stored.
    ''' </summary>
    <NonPersistent()>
    <RuleRequiredField("GLBankDivide.DatePayment", DefaultContexts.Save)>
    Public Property DatePayment As DateTime
        Get
            Return _DatePayment
        End Get
        Set(ByVal Value As DateTime)
            SetPropertyValue("DatePayment", _DatePayment, Value)
        End Set
    End Property
    <NonPersistent()>
    Public Property RegistryBankTransfer_AmountHUF As Double
        Get
            Return _RegistryBankTransfer_AmountHUF
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("RegistryBankTransfer_AmountHUF", _RegistryBankTransfer_AmountHUF, Value)
        End Set
    End Property
    <NonPersistent()>
    Public Property RegistryBankTransfer_AmountDEV As Double
        Get
            Return _RegistryBankTransfer_AmountDEV
        End Get
        Set(ByVal Value As Double)
            SetPropertyValue(Of Double)("RegistryBankTransfer_AmountDEV", _RegistryBankTransfer_AmountDEV, Value)
        End Set
    End Property
    <NonPersistent()>
    Public Property RegistryBankTransfer_RegistryHeader_CurrencyName As String
        Get
            Return _RegistryBankTransfer_RegistryHeader_CurrencyName
        End Get
        Set(ByVal Value As String)
            SetPropertyValue(Of String)("RegistryBankTransfer_RegistryHeader_CurrencyName", _RegistryBankTransfer_RegistryHeader_CurrencyName, Value)
        End Set
    End Property
    <NonPersistent()>
    Public Property Note As String
        Get
            Return _Note
        End Get
        Set(ByVal Value As String)
            SetPropertyValue(Of String)("Note", _Note, Value)
        End Set
    End Property
End Class
