''' <summary>
''' The template editor's choices: the Contracts and APCSheetByProducts property paths to insert as
''' document variables (cleared after each insert), whether contracts of the template have an APC sheet,
''' and whether it is a product contract template (IsProducts: ContractProduct_VC picks these, contract
''' rows of other templates need an execution date). Its own company and name: the contracts' template
''' lookup, the technical contract of the registry rows and the imports find a template by CustomersFrom;
''' whether it is a CRM or a real estate template (the contracts' and rows' appearance rules read IsCRM and
''' IsImmovables).
''' </summary>
Partial Public Class ContractTemplate

    <DevExpress.Xpo.NonPersistent>
    Public Property ContractsProperties() As String
        Get
            Return _ContractsProperties
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ContractsProperties", _ContractsProperties, value)
        End Set
    End Property
    Private _ContractsProperties As String

    <DevExpress.Xpo.NonPersistent>
    Public Property APCSheetByProductsProperties() As String
        Get
            Return _APCSheetByProductsProperties
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("APCSheetByProductsProperties", _APCSheetByProductsProperties, value)
        End Set
    End Property
    Private _APCSheetByProductsProperties As String

    Public Property IsAPCSheet() As Boolean
        Get
            Return _IsAPCSheet
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsAPCSheet", _IsAPCSheet, value)
        End Set
    End Property
    Private _IsAPCSheet As Boolean

    Public Property IsProducts() As Boolean
        Get
            Return _IsProducts
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsProducts", _IsProducts, value)
        End Set
    End Property
    Private _IsProducts As Boolean

    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _CustomersFrom As CustomersFrom

    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property
    Private _ShortName As String

    Public Property IsCRM() As Boolean
        Get
            Return _IsCRM
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsCRM", _IsCRM, value)
        End Set
    End Property
    Private _IsCRM As Boolean

    Public Property IsImmovables() As Boolean
        Get
            Return _IsImmovables
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsImmovables", _IsImmovables, value)
        End Set
    End Property
    Private _IsImmovables As Boolean
End Class
