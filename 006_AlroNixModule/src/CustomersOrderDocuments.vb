' Holds one document setting of a CustomersOrder: the main order type, report layout, currency,
' and numbering generator to use. Only the owner reference is an association. The ReportData,
' CurrencyName, and NumberGenerator references are plain links that can be shared across rows.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions()> _
<NavigationItem("Customers")> _
Public Class CustomersOrderDocuments
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Property OrderOutMainType() As eOrderOutMainType
        Get
            Return fOrderOutMainType
        End Get
        Set(ByVal Value As eOrderOutMainType)
            SetPropertyValue("OrderOutMainType", fOrderOutMainType, Value)
        End Set
    End Property
    Dim fOrderOutMainType As eOrderOutMainType
    ''' <summary>
    ''' This name matches the collection on CustomersOrder, so setting this property also places the
    ''' row in that owner's CustomersOrderDocuments collection.
    ''' </summary>
    <Association("CustomersOrderDocuments", GetType(CustomersOrder))> _
    Public Property CustomersOrder() As CustomersOrder
        Get
            Return fCustomersOrder
        End Get
        Set(ByVal Value As CustomersOrder)
            SetPropertyValue("CustomersOrder", fCustomersOrder, Value)
        End Set
    End Property
    Dim fCustomersOrder As CustomersOrder

    ''' <summary>
    ''' A plain reference to a stored report, not an association, so deleting this row leaves the
    ''' report in place.
    ''' </summary>
    Public Property ReportData() As ReportData
        Get
            Return fReportData
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue("ReportData", fReportData, value)
        End Set
    End Property
    Private fReportData As ReportData

    Public Property CurrencyName() As CurrencyName
        Get
            Return fCurrencyName
        End Get
        Set(ByVal Value As CurrencyName)
            SetPropertyValue("CurrencyName", fCurrencyName, Value)
        End Set
    End Property
    Dim fCurrencyName As CurrencyName

    ''' <summary>
    ''' No required-field rule applies here, so a row can be saved without a generator.
    ''' </summary>
    Public Property NumberGenerator() As NumberGenerator
        Get
            Return fNumberGenerator
        End Get
        Set(ByVal Value As NumberGenerator)
            SetPropertyValue("NumberGenerator", fNumberGenerator, Value)
        End Set
    End Property
    Dim fNumberGenerator As NumberGenerator


End Class
