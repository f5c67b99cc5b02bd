' Persists one product line of an APC sheet through XPO. It belongs to an APCSheetHeader through a
' two-sided association and carries references to a contract and a product, plus quantities, HUF
' amounts and dates. Every setter goes through SetPropertyValue, which writes the backing field
' and raises the change notice that marks the row modified. CreatableItem(False) and
' NavigationItem(False) keep the class off the New action's type list and out of navigation.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A product row of an APC sheet.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class APCSheetByProducts
    Inherits BaseObject

    ''' <summary>
    ''' XPO calls this Session constructor when it loads rows, and a new row joins the session
    ''' passed here.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' XPO pairs the two ends by this association name, so it must match the name on
    ''' APCSheetHeader's collection side exactly; setting this property adds the row to that
    ''' collection.
    ''' </summary>
    <Association("APCSheetHeader-APCSheetByProducts")>
    Public Property APCSheetHeader() As APCSheetHeader
        Get
            Return _APCSheetHeader
        End Get
        Set(ByVal value As APCSheetHeader)
            SetPropertyValue(Of APCSheetHeader)("APCSheetHeader", _APCSheetHeader, value)
        End Set
    End Property
    Private _APCSheetHeader As APCSheetHeader


    ''' <summary>
    ''' Amounts are Doubles, so sums of HUF values can carry binary rounding error; nothing here
    ''' rounds them.
    ''' </summary>
    Public Property ColleteralHatoHUF() As Double
        Get
            Return _ColleteralHatoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("ColleteralHatoHUF", _ColleteralHatoHUF, value)
        End Set
    End Property
    Private _ColleteralHatoHUF As Double


    Public Property ContractQuantity() As Double
        Get
            Return _ContractQuantity
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("ContractQuantity", _ContractQuantity, value)
        End Set
    End Property
    Private _ContractQuantity As Double


    ''' <summary>
    ''' Contracts and Products are plain references without an Association, so those objects get no
    ''' collection of sheet rows.
    ''' </summary>
    Public Property Contracts() As Contracts
        Get
            Return _Contracts
        End Get
        Set(ByVal value As Contracts)
            SetPropertyValue(Of Contracts)("Contracts", _Contracts, value)
        End Set
    End Property
    Private _Contracts As Contracts


    ''' <summary>
    ''' DateTime is not nullable: a date never set holds DateTime.MinValue, so an unset date cannot
    ''' be told apart by a Nothing check.
    ''' </summary>
    Public Property ContractsSignatureDate() As DateTime
        Get
            Return _ContractsSignatureDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("ContractsSignatureDate", _ContractsSignatureDate, value)
        End Set
    End Property
    Private _ContractsSignatureDate As DateTime


    ''' <summary>
    ''' FundingAmountHUF, FundingAmountUsedHUF and FundingAmountAvailableHUF are independent
    ''' columns: nothing in this class derives one from the others, so they agree only if the code
    ''' that fills them keeps them in agreement.
    ''' </summary>
    Public Property FundingAmountAvailableHUF() As Double
        Get
            Return _FundingAmountAvailableHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("FundingAmountAvailableHUF", _FundingAmountAvailableHUF, value)
        End Set
    End Property
    Private _FundingAmountAvailableHUF As Double


    Public Property FundingAmountHUF() As Double
        Get
            Return _FundingAmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("FundingAmountHUF", _FundingAmountHUF, value)
        End Set
    End Property
    Private _FundingAmountHUF As Double


    Public Property FundingAmountUsedHUF() As Double
        Get
            Return _FundingAmountUsedHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("FundingAmountUsedHUF", _FundingAmountUsedHUF, value)
        End Set
    End Property
    Private _FundingAmountUsedHUF As Double


    Public Property FundingDate() As DateTime
        Get
            Return _FundingDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("FundingDate", _FundingDate, value)
        End Set
    End Property
    Private _FundingDate As DateTime


    Public Property FundingHatoHUF() As Double
        Get
            Return _FundingHatoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("FundingHatoHUF", _FundingHatoHUF, value)
        End Set
    End Property
    Private _FundingHatoHUF As Double


    ''' <summary>
    ''' MaxContractQuantity, ContractQuantity and SumContractQuantity are also stored separately,
    ''' and no check here relates the sum to the maximum.
    ''' </summary>
    Public Property MaxContractQuantity() As Double
        Get
            Return _MaxContractQuantity
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("MaxContractQuantity", _MaxContractQuantity, value)
        End Set
    End Property
    Private _MaxContractQuantity As Double


    Public Property ProductExpirationDate() As DateTime
        Get
            Return _ProductExpirationDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("ProductExpirationDate", _ProductExpirationDate, value)
        End Set
    End Property
    Private _ProductExpirationDate As DateTime


    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue(Of Products)("Products", _Products, value)
        End Set
    End Property
    Private _Products As Products


    ''' <summary>
    ''' RowIndex is stored as given; nothing here makes it unique or keeps it in step with the row's
    ''' position in the header's collection.
    ''' </summary>
    Public Property RowIndex() As Long
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("RowIndex", _RowIndex, value)
        End Set
    End Property
    Private _RowIndex As Long


    Public Property SumContractQuantity() As Double
        Get
            Return _SumContractQuantity
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("SumContractQuantity", _SumContractQuantity, value)
        End Set
    End Property
    Private _SumContractQuantity As Double
End Class
