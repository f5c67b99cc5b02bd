' Persistent object, hidden from navigation and not creatable from the UI, that links one
' RegistryRowsFinancial row to a contract, a controlling entry, a unique object, a cost holder and
' a cost place. The contract lookup is filtered through the linked row, so RegistryRowsFinancial
' has to be assigned before a contract is picked. The other references are plain selections,
' tracked through SetPropertyValue.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation

<DefaultClassOptions(), NavigationItem(False), CreatableItem(False)>
Public Class RegistryRowsFinancialControllingPopupWindow
    Inherits DevExpress.Persistent.BaseImpl.BaseObject
    Public Sub New(session As Session)
        MyBase.New(session)
    End Sub
    Private _RegistryRowsFinancial As RegistryRowsFinancial
    Public Property RegistryRowsFinancial As RegistryRowsFinancial
        Get
            Return _RegistryRowsFinancial
        End Get
        Set(Value As RegistryRowsFinancial)
            SetPropertyValue(Of RegistryRowsFinancial)("RegistryRowsFinancial", _RegistryRowsFinancial, Value)
        End Set
    End Property
    Private _Contracts As Contracts
    ''' <summary>
    ''' Only contracts are offered whose CustomersFrom and Customers equal those of the linked row's
    ''' registry header and whose template has PartnerType 1. The linked row and its header
    ''' therefore decide which contracts can be chosen.
    ''' </summary>
    <DataSourceCriteria("CustomersFrom ='@This.RegistryRowsFinancial.RegistryHeader.CustomersFrom' AND Customers = '@This.RegistryRowsFinancial.RegistryHeader.Customers' AND ContractTemplate.PartnerType = 1")>
    Public Property Contracts As Contracts
        Get
            Return _Contracts
        End Get
        Set(Value As Contracts)
            SetPropertyValue(Of Contracts)("Contracts", _Contracts, Value)
        End Set
    End Property
    Private _Controlling As Controlling
    ''' <summary>
    ''' Entries with IsParent set are never offered, so only non-parent controlling entries can be
    ''' assigned.
    ''' </summary>
    <DataSourceCriteria("IsParent=False")>
    Public Property Controlling As Controlling
        Get
            Return _Controlling
        End Get
        Set(Value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling", _Controlling, Value)
        End Set
    End Property
    Private _UniqueObjects As UniqueObjects
    Public Property UniqueObjects As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(Value As UniqueObjects)
            SetPropertyValue(Of UniqueObjects)("UniqueObjects", _UniqueObjects, Value)
        End Set
    End Property
    Private _CostHolder As CostHolder
    Public Property CostHolder As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(Value As CostHolder)
            SetPropertyValue(Of CostHolder)("CostHolder", _CostHolder, Value)
        End Set
    End Property
    Private _CostPlace As CostPlace
    Public Property CostPlace As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(Value As CostPlace)
            SetPropertyValue(Of CostPlace)("CostPlace", _CostPlace, Value)
        End Set
    End Property
End Class
