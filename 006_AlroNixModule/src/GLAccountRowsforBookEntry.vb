' Maps each row of the vv_GLAccountRowsforBookEntry database object onto a lightweight XPO class
' with public fields for general-ledger posting data. These cover debit and credit accounts,
' controlling dimensions, amounts in HUF and in another currency with its rate, and links to
' registry, invoice, contract and workflow records. The findrows method chains three collections.
' It goes from open registry tasks at one financial step, to their registry headers, to the
' financial controlling rows of those headers.
Imports Microsoft.VisualBasic
Imports DevExpress.Persistent.Validation
Imports System
Imports System.Collections
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.DC

<DefaultClassOptions(), Persistent("vv_GLAccountRowsforBookEntry"), NavigationItem(False), CreatableItem(False), ImageName("BO_Report")>
Public Class GLAccountRowsforBookEntry
    Inherits XPLiteObject

    <Key(True), Persistent("Oid")>
    Public Oid As Guid
    <Persistent("PartnerType")>
    Public PartnerType As ePartnerType
    <Persistent("GLRowsTypeVAT")>
    Public GLRowsTypeVAT As eGLRowsTypeVAT
    <Persistent("CustomersFrom")>
    Public CustomersFrom As CustomersFrom
    <Persistent("Customers")>
    Public Customers As Customers
    <Persistent("DateExecution")>
    Public DateExecution As Date
    <Persistent("DocumentNumber")>
    Public DocumentNumber As String
    <Persistent("RegistryNumber")>
    Public RegistryNumber As String
    <Persistent("DebitChartOfAccounts")>
    Public DebitChartOfAccounts As ChartOfAccounts
    <Persistent("CreditChartOfAccounts")>
    Public CreditChartOfAccounts As ChartOfAccounts
    <Persistent("Controlling")>
    Public Controlling As Controlling
    <Persistent("JobNumberObjects")>
    Public JobNumberObjects As JobNumberObjects
    <Persistent("UniqueObjects")>
    Public UniqueObjects As UniqueObjects
    <Persistent("CostPlace")>
    Public CostPlace As CostPlace
    <Persistent("CostHolder")>
    Public CostHolder As CostHolder
    ''' <summary>
    ''' The rate and both amounts are Double, so converted values carry binary floating-point
    ''' rounding.
    ''' </summary>
    <Persistent("CurrencyRate")>
    Public CurrencyRate As [Double]
    <Persistent("AmountHUF")>
    Public AmountHUF As [Double]
    <Persistent("AmountDEV")>
    Public AmountDEV As [Double]
    <Persistent("Note1")>
    Public Note1 As String
    <Persistent("Note2")>
    Public Note2 As String
    <Persistent("VAT")>
    Public VAT As VAT
    <Persistent("ChartOfAccounts2")>
    Public ChartOfAccounts2 As ChartOfAccounts
    ''' <summary>
    ''' IsReinvoice is read from its column as text, not as a Boolean.
    ''' </summary>
    <Persistent("IsReinvoice")>
    Public IsReinvoice As String
    <Persistent("ContractRows")>
    Public ContractRows As ContractRows
    <Persistent("RegistryHeader")>
    Public RegistryHeader As RegistryHeader
    <Persistent("InvoiceHeader")>
    Public InvoiceHeader As InvoiceHeader
    <Persistent("WorkflowSystemSteps")>
    Public WorkflowSystemSteps As WorkflowSystemSteps
    <Persistent("WorkflowMessage")>
    Public WorkflowMessage As String

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Sub findrows()
        ' Selects tasks whose current workflow step has StepFinancialType 4 and whose Status is 0.
        Dim tasks As XPCollection = New XPCollection(GetType(RegistryTasks), CriteriaOperator.Parse("CurrentWorkflowSystemSteps.StepFinancialType=4 AND Status=0"))
        Dim regs As ArrayList = New ArrayList()
        For Each itm As RegistryTasks In tasks
            ' Every matched task must have a RegistryHeader, because its Oid is read without a
            ' null check. A header shared by several tasks is added once per task, which the IN
            ' filter tolerates.
            regs.Add(itm.RegistryHeader.Oid)
        Next
        Dim regscol As XPCollection = New XPCollection(GetType(RegistryHeader), New InOperator("Oid", regs))
        ' Filters controlling rows by their RegistryHeader reference against the header collection
        ' loaded on the previous line.
        Dim rowsfc As XPCollection = New XPCollection(GetType(RegistryRowsFinancialControlling), New InOperator("RegistryHeader", regscol))

    End Sub

End Class
