' Persistent XPO record holding per-group settings for immovables. It holds references to a
' customer source, a VAT rate, three Controlling entries, a payment option, a cost holder and a
' cost place. It also stores two unlimited-length document bodies and a ReportData reference.
' Every setter goes through SetPropertyValue, which updates the field, raises the change
' notification and marks the object modified in its session.
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo

''' <summary>
''' DefaultClassOptions still generates the views for this class, while the two attributes below
''' remove the New entry and the navigation item.
''' </summary>
<DefaultClassOptions()> _
<CreatableItem(False)> _
<NavigationItem(False)> _
Public Class ImmovablesGroupsParameters
    Inherits BaseObject

#Region "Parameters"

    Public Sub New(ByVal session As Session)
        MyBase.New(session)


    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub


    Private _ImmovablesGroups As ImmovablesGroups
    ''' <summary>
    ''' Checked on save: saving a second record that references an ImmovablesGroups object already
    ''' used by another record fails validation, which keeps at most one parameter record per group.
    ''' </summary>
    <RuleUniqueValue("ImmovablesGroupsParameters-RuleUniqueValue", DefaultContexts.Save)> _
    Public Property ImmovablesGroups() As ImmovablesGroups
        Get
            Return _ImmovablesGroups
        End Get
        Set(ByVal value As ImmovablesGroups)
            SetPropertyValue("ImmovablesGroups", _ImmovablesGroups, value)
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _VAT As VAT
    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue("VAT", _VAT, value)
        End Set
    End Property


#Region "Export_Report"

    Private _DocumentBody As String
    ''' <summary>
    ''' Unlimited size maps the column to a large text type instead of XPO's default short string
    ''' column, so long document text is not cut off.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)> _
    Public Property DocumentBody() As String
        Get
            Return _DocumentBody
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentBody", _DocumentBody, value)
        End Set
    End Property

    Private _DocumentBodyPriceList As String
    <Size(SizeAttribute.Unlimited)> _
    Public Property DocumentBodyPriceList() As String
        Get
            Return _DocumentBodyPriceList
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentBodyPriceList", _DocumentBodyPriceList, value)
        End Set
    End Property

    ''' <summary>
    ''' A reference to a persistent ReportData object, stored as a foreign key; setting it to
    ''' Nothing only clears the link and leaves the report in place.
    ''' </summary>
    Private _ReportData_Contract_Temp As ReportData
    Public Property ReportData_Contract_Temp() As ReportData
        Get
            Return _ReportData_Contract_Temp
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue("ReportData_Contract_Temp", _ReportData_Contract_Temp, value)
        End Set
    End Property

#End Region
    'parcella
    Private _Controlling_AdvanceMoney As AlroNix.[Module].Controlling
    ''' <summary>
    ''' The three Controlling references are independent: setting one leaves the other two
    ''' unchanged, and each may be Nothing.
    ''' </summary>
    Public Property Controlling_AdvanceMoney() As AlroNix.[Module].Controlling
        Get
            Return _Controlling_AdvanceMoney
        End Get
        Set(ByVal value As AlroNix.[Module].Controlling)
            SetPropertyValue("Controlling_AdvanceMoney", _Controlling_AdvanceMoney, value)
        End Set
    End Property

    Private _Controlling_Final As AlroNix.[Module].Controlling
    Public Property Controlling_Final() As AlroNix.[Module].Controlling
        Get
            Return _Controlling_Final
        End Get
        Set(ByVal value As AlroNix.[Module].Controlling)
            SetPropertyValue("Controlling_Final", _Controlling_Final, value)
        End Set
    End Property

    Private _Controlling_Rent As AlroNix.[Module].Controlling
    Public Property Controlling_Rent() As AlroNix.[Module].Controlling
        Get
            Return _Controlling_Rent
        End Get
        Set(ByVal value As AlroNix.[Module].Controlling)
            SetPropertyValue("Controlling_Rent", _Controlling_Rent, value)
        End Set
    End Property

    ''' <summary>
    ''' Like the other references here, PaymentOption, CostHolder and CostPlace are plain links with
    ''' no association collection on the other side declared in this class.
    ''' </summary>
    Private _PaymentOption As PaymentOption
    Public Property PaymentOption() As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue("PaymentOption", _PaymentOption, value)
        End Set
    End Property
    Private _CostHolder As CostHolder
    Public Property CostHolder() As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(value As CostHolder)
            SetPropertyValue("CostHolder", _CostHolder, value)
        End Set
    End Property
    Private _CostPlace As CostPlace
    Public Property CostPlace() As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(value As CostPlace)
            SetPropertyValue("CostPlace", _CostPlace, value)
        End Set
    End Property

#End Region
End Class
