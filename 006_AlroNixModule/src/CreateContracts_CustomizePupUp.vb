' Non-persistent popup object for choosing how contracts are created for a CRM opportunity: a
' contract template, a source document, a controlling entry and a WithOfferInRows flag. The hidden
' CRM_Opportunities reference must be set first, because the template, acknowledgement and offer
' lookups all filter on it. CreateContractsFrom drives two appearance rules that each hide one of
' the two source-document fields, and ImmediatePostData applies that switch as soon as the value
' changes.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel

Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
''' <summary>
''' When CreateContractsFrom is 0, the OfferOutHeader field is hidden and
''' OrderInAcknowledgementHeader stays; when it is 1, the reverse happens; any other value hides
''' neither field.
''' </summary>
<DefaultClassOptions, NonPersistent(), NavigationItem(False), CreatableItem(False)>
<Appearance("Hide CreateContracts_CustomizePupUp-OfferOutHeader properties, when CreateContractsFrom=0 ", AppearanceItemType.ViewItem,
            "CreateContractsFrom=0", TargetItems:="OfferOutHeader", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<Appearance("Hide CreateContracts_CustomizePupUp-OrderInAcknowledgementHeader properties, when CreateContractsFrom=1 ", AppearanceItemType.ViewItem,
            "CreateContractsFrom=1", TargetItems:="OrderInAcknowledgementHeader", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
Public Class CreateContracts_CustomizePupUp
    Inherits BaseObject


    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Each new instance starts with the flag cleared.
        WithOfferInRows = False
    End Sub


    Private _CRM_Opportunities As CRM_Opportunities
    ''' <summary>
    ''' Browsable(False) keeps the opportunity out of the view, so it has to be assigned in code.
    ''' </summary>
    <Browsable(False)>
    Public Property CRM_Opportunities() As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set(ByVal value As CRM_Opportunities)
            ' These setters pass the property name as a string literal rather than NameOf, so
            ' renaming a property means changing the string too, or the change notification will
            ' carry the old name.
            SetPropertyValue("CRM_Opportunities", _CRM_Opportunities, value)
        End Set
    End Property


    Private _ContractTemplate As ContractTemplate
    ''' <summary>
    ''' Lists only templates whose CustomersFrom matches the opportunity's, with IsCRM true and
    ''' PartnerType 0.
    ''' </summary>
    <DataSourceCriteria("'@This.CRM_Opportunities.CustomersFrom'=CustomersFrom AND IsCRM='True' AND PartnerType='0'")>
    Public Property ContractTemplate() As ContractTemplate
        Get
            Return _ContractTemplate
        End Get
        Set(ByVal value As ContractTemplate)
            SetPropertyValue("ContractTemplate", _ContractTemplate, value)
        End Set
    End Property


    Private _OrderInAcknowledgementHeader As OrderInAcknowledgementHeader
    ''' <summary>
    ''' Matches acknowledgements whose OrderInHeader belongs to this popup's opportunity, which
    ''' takes one more reference hop than the OfferOutHeader filter.
    ''' </summary>
    <DataSourceCriteria("'@This.CRM_Opportunities'=OrderInHeader.CRM_Opportunities")>
    Public Property OrderInAcknowledgementHeader() As OrderInAcknowledgementHeader
        Get
            Return _OrderInAcknowledgementHeader
        End Get
        Set(ByVal value As OrderInAcknowledgementHeader)
            SetPropertyValue("OrderInAcknowledgementHeader", _OrderInAcknowledgementHeader, value)
        End Set
    End Property


    Private _OfferOutHeader As OfferOutHeader
    <DataSourceCriteria("'@This.CRM_Opportunities'=CRM_Opportunities")>
    Public Property OfferOutHeader() As OfferOutHeader
        Get
            Return _OfferOutHeader
        End Get
        Set(ByVal value As OfferOutHeader)
            SetPropertyValue("OfferOutHeader", _OfferOutHeader, value)
        End Set
    End Property


    Private _WithOfferInRows As Boolean
    Public Property WithOfferInRows() As Boolean
        Get
            Return _WithOfferInRows
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("WithOfferInRows", _WithOfferInRows, value)
        End Set
    End Property


    Private _CreateContractsFrom As eCreateContractsFrom
    <ImmediatePostData()>
    Public Property CreateContractsFrom() As eCreateContractsFrom
        Get
            Return _CreateContractsFrom
        End Get
        Set(ByVal value As eCreateContractsFrom)
            SetPropertyValue("CreateContractsFrom", _CreateContractsFrom, value)
        End Set
    End Property

    ''' <summary>
    ''' No DataSourceCriteria is declared, so this lookup is not filtered by the opportunity; its
    ''' setter uses NameOf, unlike the others in this class.
    ''' </summary>
    Private _Controlling As Controlling
    Public Property Controlling() As Controlling
        Get
            Return _Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue(Of Controlling)(NameOf(Controlling), _Controlling, value)
        End Set
    End Property
End Class
