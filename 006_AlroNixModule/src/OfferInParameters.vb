' Persistent XPO settings record that appears under the BusinessStocks navigation group. Each
' record bundles a customer source, two main-type enum values, a short name, a free-text
' description, a number generator and report data. Every setter goes through SetPropertyValue, so
' the session sees each change and marks the object modified. The class has no other logic and no
' shared state. A record can be saved only once ShortName and NumberGenerator are both filled,
' because those two carry save-context required-field rules.
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports System.ComponentModel
Imports DevExpress.ExpressApp.ConditionalAppearance
''' <summary>
''' DefaultClassOptions exposes the class in generated list and detail views, and NavigationItem
''' places its list in the BusinessStocks navigation group.
''' </summary>
<DefaultClassOptions, NavigationItem("BusinessStocks")> _
Public Class OfferInParameters
    Inherits BaseObject

    Private _CustomersFrom As CustomersFrom
    Private _OfferInMainType As eOfferOutMainType
    Private _OfferInMainType2 As eOfferOutMainType2
    Private _ShortName As String
    Private _Description As String
    Private _NumberGenerator As NumberGenerator
    Private _ReportData As ReportData

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Property CustomersFrom As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            ' SetPropertyValue stores the value and raises the change notification, which is how
            ' XPO learns that this field needs to be written on the next commit.
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Public Property OfferInMainType As eOfferOutMainType
        Get
            Return _OfferInMainType
        End Get
        Set(ByVal value As eOfferOutMainType)
            SetPropertyValue(Of eOfferOutMainType)("OfferInMainType", _OfferInMainType, value)
        End Set
    End Property
    Public Property OfferInMainType2 As eOfferOutMainType2
        Get
            Return _OfferInMainType2
        End Get
        Set(ByVal value As eOfferOutMainType2)
            SetPropertyValue(Of eOfferOutMainType2)("OfferInMainType2", _OfferInMainType2, value)
        End Set
    End Property

    ''' <summary>
    ''' The rule runs in the Save context, so an empty ShortName blocks committing the record but
    ''' does not block editing it in memory.
    ''' </summary>
    <RuleRequiredField("", DefaultContexts.Save)> _
    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property
    ''' <summary>
    ''' Unlimited size maps to a column with no length limit, so long descriptions are stored whole.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)> _
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    <RuleRequiredField("", DefaultContexts.Save)> _
    Public Property NumberGenerator As NumberGenerator
        Get
            Return _NumberGenerator
        End Get
        Set(ByVal value As NumberGenerator)
            SetPropertyValue(Of NumberGenerator)("NumberGenerator", _NumberGenerator, value)
        End Set
    End Property
    Public Property ReportData As ReportData
        Get
            Return _ReportData
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue(Of ReportData)("ReportData", _ReportData, value)
        End Set
    End Property

End Class
