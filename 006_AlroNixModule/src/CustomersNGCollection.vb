' Child row of a Customers owner that pairs a ContractTemplate with the NumberGenerator used for
' it. Both references must be set before the row can be saved. Rows are not created from
' navigation or the New menu, so they are added through the owner's collection.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

<DefaultClassOptions()> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class CustomersNGCollection
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' The association name pairs this reference with the matching collection on Customers. Setting
    ''' it adds the row to that collection.
    ''' </summary>
    <Association("Customers-CustomersNGCollection", GetType(Customers))> _
    Public Property Customers() As Customers
        Get
            Return fCustomers
        End Get
        Set(ByVal Value As Customers)
            SetPropertyValue("Customers", fCustomers, Value)
        End Set
    End Property
    Dim fCustomers As Customers


    ''' <summary>
    ''' The save fails without a template, and the NumberGenerator below has the same rule.
    ''' </summary>
    <RuleRequiredField("CustomersNGCollection-ContractTemplate", DefaultContexts.Save)> _
Public Property ContractTemplate() As ContractTemplate
        Get
            Return fContractTemplate
        End Get
        Set(ByVal Value As ContractTemplate)
            SetPropertyValue("ContractTemplate", fContractTemplate, Value)
        End Set
    End Property
    Dim fContractTemplate As ContractTemplate

    <RuleRequiredField("CustomersNGCollection-NumberGenerator", DefaultContexts.Save)> _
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
