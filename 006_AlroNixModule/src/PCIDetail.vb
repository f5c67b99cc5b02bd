' Defines an XPO persistent record for one detail line: partner and document references, a HUF
' balance alongside a BallanceDEV amount and the rate between them, account payment fields,
' general-ledger links and delay fields. Every property stores its value through SetPropertyValue,
' so each change raises a change notification and marks the object modified in its Session.
' AfterConstruction zeroes the balances and account amounts on new objects. The BallanceHUF setter
' derives CurrencyRate from BallanceHUF and BallanceDEV, so callers should assign CurrencyName and
' BallanceDEV before BallanceHUF.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl


''' <summary>
''' Hidden from navigation and from New-object menus, so records are created only in code.
''' DeferredDeletion(False) makes a delete remove the row physically instead of marking it as
''' deleted.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), DeferredDeletion(False)>
Public Class PCIDetail
    Inherits BaseObject
    ''' <summary>
    ''' XPO calls this session constructor when it loads stored rows, so it must stay and must only
    ''' pass the session to the base class.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' XPO runs this only for newly created objects, never for loaded ones. BallanceDEV is set
    ''' before BallanceHUF, and CurrencyName is still Nothing here, so the BallanceHUF setter sets
    ''' CurrencyRate to 1 for every new record.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        Me.BallanceDEV = 0
        Me.BallanceHUF = 0
        Me.AmountHUF_Account = 0
        Me.AmountDEV_Account = 0
    End Sub

#Region "PCI Detail Info"
    Dim _PCIGroup As PCIGroup
    Public Property [PCIGroup] As PCIGroup
        Get
            Return _PCIGroup
        End Get
        Set(value As PCIGroup)
            SetPropertyValue("PCIGroup", _PCIGroup, value)
        End Set
    End Property
    Dim _MainType As String
    Public Property [MainType] As String
        Get
            Return _MainType
        End Get
        Set(value As String)
            SetPropertyValue("MainType", _MainType, value)
        End Set
    End Property
    Dim _CustomersFrom As CustomersFrom
    Public Property [CustomersFrom] As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Dim _Customers As Customers
    Public Property [Customers] As Customers
        Get
            Return _Customers
        End Get
        Set(value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property
    Dim _PartnerType As ePartnerType
    Public Property [PartnerType] As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(value As ePartnerType)
            SetPropertyValue("PartnerType", _PartnerType, value)
        End Set
    End Property
    Dim _ConnectInfo As String
    Public Property [ConnectInfo] As String
        Get
            Return _ConnectInfo
        End Get
        Set(value As String)
            SetPropertyValue("ConnectInfo", _ConnectInfo, value)
        End Set
    End Property
    ''' <summary>
    ''' DocumentNumber and RegistryNumber start as empty strings, while the other string fields
    ''' start as Nothing.
    ''' </summary>
    Dim _DocumentNumber As String = ""
    Public Property [DocumentNumber] As String
        Get
            Return _DocumentNumber
        End Get
        Set(value As String)
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property
    Dim _RegistryNumber As String = ""
    Public Property [RegistryNumber] As String
        Get
            Return _RegistryNumber
        End Get
        Set(value As String)
            SetPropertyValue("RegistryNumber", _RegistryNumber, value)
        End Set
    End Property
    Dim _CurrencyName As CurrencyName
    Public Property [CurrencyName] As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(value As CurrencyName)
            SetPropertyValue("CurrencyName", _CurrencyName, value)
        End Set
    End Property
    ''' <summary>
    ''' CurrencyRate can be assigned directly, but the next BallanceHUF assignment made outside save
    ''' or load overwrites it.
    ''' </summary>
    Dim _CurrencyRate As Double
    Public Property [CurrencyRate] As Double
        Get
            Return _CurrencyRate
        End Get
        Set(value As Double)
            SetPropertyValue("CurrencyRate", _CurrencyRate, value)
        End Set
    End Property
    Dim _BallanceHUF As Double
    Public Property [BallanceHUF] As Double
        Get
            Return _BallanceHUF
        End Get
        Set(value As Double)
            SetPropertyValue("BallanceHUF", _BallanceHUF, value)
            ' Outside saving and loading, each assignment recomputes CurrencyRate. While the
            ' session saves or loads objects, the stored rate is kept.
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                ' A record with no currency gets a neutral rate of 1.
                If Not Me.CurrencyName Is Nothing Then
                    ' For HUF records the rate is left as it was, because the branch has no Else.
                    If Me.CurrencyName.ShortName <> "HUF" Then
                        ' Example: BallanceHUF 10000 and BallanceDEV 30 give 333.333…, which is
                        ' stored as 333.33. If BallanceDEV changes later, the rate stays stale
                        ' until BallanceHUF is assigned again.
                        If BallanceDEV <> 0 Then
                            Me.CurrencyRate = Math.Round(BallanceHUF / BallanceDEV, 2, MidpointRounding.AwayFromZero)
                        Else
                            ' A zero BallanceDEV would make the Double division yield Infinity or
                            ' NaN, so the rate falls back to 1.
                            Me.CurrencyRate = 1
                        End If
                    End If
                Else
                    Me.CurrencyRate = 1
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike BallanceHUF, assigning BallanceDEV does not recompute CurrencyRate.
    ''' </summary>
    Dim _BallanceDEV As Double
    Public Property [BallanceDEV] As Double
        Get
            Return _BallanceDEV
        End Get
        Set(value As Double)
            SetPropertyValue("BallanceDEV", _BallanceDEV, value)
        End Set
    End Property
    ''' <summary>
    ''' DateExecution and DateCreated have no initial value, so new objects hold DateTime.MinValue
    ''' until they are assigned.
    ''' </summary>
    Dim _DateExecution As DateTime
    Public Property [DateExecution] As DateTime
        Get
            Return _DateExecution
        End Get
        Set(value As DateTime)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property
    Dim _DateCreated As DateTime
    Public Property [DateCreated] As DateTime
        Get
            Return _DateCreated
        End Get
        Set(value As DateTime)
            SetPropertyValue("DateCreated", _DateCreated, value)
        End Set
    End Property
#End Region

#Region "Account"
    Dim _DatePayment_Account As Date
    Public Property [DatePayment_Account] As Date
        Get
            Return _DatePayment_Account
        End Get
        Set(value As Date)
            SetPropertyValue("DatePayment_Account", _DatePayment_Account, value)
        End Set
    End Property
    Dim _DateExecution_Account As Date
    Public Property [DateExecution_Account] As Date
        Get
            Return _DateExecution_Account
        End Get
        Set(value As Date)
            SetPropertyValue("DateExecution_Account", _DateExecution_Account, value)
        End Set
    End Property
    ''' <summary>
    ''' CurrencyName_Account is separate from CurrencyName and plays no part in the CurrencyRate
    ''' calculation.
    ''' </summary>
    Dim _CurrencyName_Account As CurrencyName
    Public Property [CurrencyName_Account] As CurrencyName
        Get
            Return _CurrencyName_Account
        End Get
        Set(value As CurrencyName)
            SetPropertyValue("CurrencyName_Account", _CurrencyName_Account, value)
        End Set
    End Property
    Dim _Paymode_Account As ePayMode
    Public Property [Paymode_Account] As ePayMode
        Get
            Return _Paymode_Account
        End Get
        Set(value As ePayMode)
            SetPropertyValue("Paymode_Account", _Paymode_Account, value)
        End Set
    End Property
    ''' <summary>
    ''' The account amounts are zeroed in AfterConstruction but are never derived from the balances
    ''' or from CurrencyRate; each must be set explicitly.
    ''' </summary>
    Dim _AmountHUF_Account As Double
    Public Property [AmountHUF_Account] As Double
        Get
            Return _AmountHUF_Account
        End Get
        Set(value As Double)
            SetPropertyValue("AmountHUF_Account", _AmountHUF_Account, value)
        End Set
    End Property
    Dim _AmountDEV_Account As Double
    Public Property [AmountDEV_Account] As Double
        Get
            Return _AmountDEV_Account
        End Get
        Set(value As Double)
            SetPropertyValue("AmountDEV_Account", _AmountDEV_Account, value)
        End Set
    End Property
#End Region

#Region "GL REGISTRY"

    ''' <summary>
    ''' This ShortName belongs to the record itself and is unrelated to the CurrencyName.ShortName
    ''' that the BallanceHUF setter compares with "HUF".
    ''' </summary>
    Dim _ShortName As String
    Public Property [ShortName] As String
        Get
            Return _ShortName
        End Get
        Set(value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property
    Dim _Description As String
    ''' <summary>
    ''' SizeAttribute.Unlimited makes XPO map Description to an unlimited-length text column instead
    ''' of the default limited string size.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property [Description] As String
        Get
            Return _Description
        End Get
        Set(value As String)
            SetPropertyValue("Description", _Description, value)
        End Set
    End Property
    ''' <summary>
    ''' BallanceState and BallanceRateDiff are stored as whole numbers (Long), unlike the Double
    ''' balance and amount fields.
    ''' </summary>
    Dim _BallanceState As Long
    Public Property [BallanceState] As Long
        Get
            Return _BallanceState
        End Get
        Set(value As Long)
            SetPropertyValue("BallanceState", _BallanceState, value)
        End Set
    End Property
    Dim _BallanceRateDiff As Long
    Public Property [BallanceRateDiff] As Long
        Get
            Return _BallanceRateDiff
        End Get
        Set(value As Long)
            SetPropertyValue("BallanceRateDiff", _BallanceRateDiff, value)
        End Set
    End Property
    ''' <summary>
    ''' GLRows, InvoiceHeader, GLAccounts and RegistryHeader are plain references with no
    ''' Association attribute, so XPO keeps no collection on the other side.
    ''' </summary>
    Dim _GLRows As GLRows
    Public Property [GLRows] As GLRows
        Get
            Return _GLRows
        End Get
        Set(value As GLRows)
            SetPropertyValue("GLRows", _GLRows, value)
        End Set
    End Property

    Dim _InvoiceHeader As InvoiceHeader
    ''' <summary>
    ''' Browsable(False) keeps this reference out of the generated views; VisibleInListView(False)
    ''' also keeps it out of list columns.
    ''' </summary>
    <Browsable(False), VisibleInListView(False)>
    Public Property [InvoiceHeader] As InvoiceHeader
        Get
            Return _InvoiceHeader
        End Get
        Set(value As InvoiceHeader)
            SetPropertyValue("InvoiceHeader", _InvoiceHeader, value)
        End Set
    End Property
    Dim _GLAccounts As GLAccounts
    <Browsable(False)>
    Public Property [GLAccounts] As GLAccounts
        Get
            Return _GLAccounts
        End Get
        Set(value As GLAccounts)
            SetPropertyValue("GLAccounts", _GLAccounts, value)
        End Set
    End Property

    Dim _RegistryHeader As RegistryHeader
    <Browsable(False)>
    Public Property [RegistryHeader] As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(value As RegistryHeader)
            SetPropertyValue("RegistryHeader", _RegistryHeader, value)
        End Set
    End Property
#End Region

#Region "Chưa thanh toán đến hạn"
    ''' <summary>
    ''' DelayedDay and DelayedRange are stored as given; this class does not compute either one from
    ''' DateExecution or any other field.
    ''' </summary>
    Dim _DelayedDay As Long
    Public Property [DelayedDay] As Long
        Get
            Return _DelayedDay
        End Get
        Set(value As Long)
            SetPropertyValue("DelayedDay", _DelayedDay, value)
        End Set
    End Property
    Dim _DelayedRange As String
    Public Property [DelayedRange] As String
        Get
            Return _DelayedRange
        End Get
        Set(value As String)
            SetPropertyValue("DelayedRange", _DelayedRange, value)
        End Set
    End Property
#End Region

#Region "System"
    Dim _ChartOfAccounts_Customers As ChartOfAccounts
#End Region
End Class
