' Persistent funding rule for one product. It holds the largest contract quantity, two HUF
' amounts, an expiration held as an eMonths value, and the contract template to use. Each field
' has a required rule in the Save context, so an incomplete record is rejected only when it is
' saved. Its display text comes from the linked product's ShortName through the DefaultProperty
' path, which is what lookups of this type, such as the involved-in popup, show.
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports System.ComponentModel

<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
<DefaultProperty("Products.ShortName")>
Public Class ProductsFunding
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
        ' This constructor is used when an object is loaded from a persistent storage.
        ' Do not place any code here.
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' In this method, you can place code that should be executed each time a new object is created.
        ' Using this method, you can set an object's default property values and create nested objects.
    End Sub

    Private _Products As Products
    ''' <summary>
    ''' Required on save; the product also supplies the record's display text through
    ''' Products.ShortName.
    ''' </summary>
    <RuleRequiredField("ProductsFunding - Products", DefaultContexts.Save)>
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property
    ''' <summary>
    ''' Stored as entered, with no lower or upper bound enforced here.
    ''' </summary>
    Private _MaxContractQuantity As Double
    <RuleRequiredField("ProductsFunding - MaxContractQuantity", DefaultContexts.Save)>
    Public Property MaxContractQuantity() As Double
        Get
            Return _MaxContractQuantity
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("MaxContractQuantity", _MaxContractQuantity, value)
        End Set
    End Property
    ''' <summary>
    ''' Currency amount kept as a Double; it is required on save but not range-checked.
    ''' </summary>
    Private _FundingHatoHUF As Double
    <RuleRequiredField("ProductsFunding - FundingHatoHUF", DefaultContexts.Save)>
    Public Property FundingHatoHUF() As Double
        Get
            Return _FundingHatoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("FundingHatoHUF", _FundingHatoHUF, value)
        End Set
    End Property
    Private _CollateralhatoHUF As Double
    <RuleRequiredField("ProductsFunding - CollateralhatoHUF", DefaultContexts.Save)> _
    Public Property CollateralhatoHUF() As Double
        Get
            Return _CollateralhatoHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CollateralhatoHUF", _CollateralhatoHUF, value)
        End Set
    End Property

    ''' <summary>
    ''' The type is the eMonths enum, not a Date, so this value cannot hold a calendar day.
    ''' </summary>
    Private _ProductExpirationDate As eMonths
    <RuleRequiredField("ProductsFunding - ProductExpirationDate", DefaultContexts.Save)>
    Public Property ProductExpirationDate() As eMonths
        Get
            Return _ProductExpirationDate
        End Get
        Set(ByVal value As eMonths)
            SetPropertyValue("ProductExpirationDate", _ProductExpirationDate, value)
        End Set
    End Property

    ''' <summary>
    ''' Required on save, so every saved funding rule points at a ContractTemplate.
    ''' </summary>
    Private _ContractTemplate As ContractTemplate
    <RuleRequiredField("ProductsFunding - ContractTemplate", DefaultContexts.Save)>
    Public Property ContractTemplate() As ContractTemplate
        Get
            Return _ContractTemplate
        End Get
        Set(ByVal value As ContractTemplate)
            SetPropertyValue("ContractTemplate", _ContractTemplate, value)
        End Set
    End Property
End Class
