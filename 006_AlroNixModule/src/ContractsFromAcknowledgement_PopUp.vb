' Holds the choices of a pop-up in which a contract template is picked for an acknowledgement
' header. The header and the CustomersFrom value are hidden, non-persistent references that the
' caller fills in. The visible ContractTemplate lookup is filtered by that CustomersFrom value, so
' CustomersFrom must be set before the lookup list is shown. Validation in the PopUpOK context
' rejects confirming without a template.
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports System.ComponentModel
Imports DevExpress.Persistent.Validation

<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class ContractsFromAcknowledgement_PopUp
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

    End Sub

    Private _OrderInAcknowledgementHeader As OrderInAcknowledgementHeader
    <NonPersistent(), Browsable(False)>
    Public Property OrderInAcknowledgementHeader() As OrderInAcknowledgementHeader
        Get
            OrderInAcknowledgementHeader = _OrderInAcknowledgementHeader
        End Get
        Set(ByVal value As OrderInAcknowledgementHeader)
            _OrderInAcknowledgementHeader = value
        End Set
    End Property

    Private _ContractTemplate As ContractTemplate
    ''' <summary>
    ''' The required-field rule fires only in the PopUpOK context, so other contexts do not demand a
    ''' template. The lookup criteria compare each template with this object's CustomersFrom and
    ''' admit only those with PartnerType 0.
    ''' </summary>
    <RuleRequiredField("ContractsFromAcknowledgement_PopUp.CustomersFrom", "PopUpOK"), NonPersistent(), DataSourceCriteria("CustomersFrom='@This.CustomersFrom' AND PartnerType=0")>
    Public Property ContractTemplate() As ContractTemplate
        Get
            ContractTemplate = _ContractTemplate
        End Get
        Set(ByVal value As ContractTemplate)
            _ContractTemplate = value
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    <NonPersistent(), Browsable(False)>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            _CustomersFrom = value
        End Set
    End Property


End Class
