' Defines XPO persistent classes for financial registry work items and their bank transfers, with
' XAF attributes controlling their views. RegistryTasks is a task tied to a RegistryHeader. Its
' non-persistent row_RRFC_* properties act as an in-memory input form, checked only in
' action-specific validation contexts. Picking a contract row copies its values into the other
' fields and converts its amount with the header's currency rate. RegistryBankTransferView maps to
' the database view vv_RegistryBankTransfer, and RegistryBankTransfer is the editable row
' associated with a header. Setting a transfer's header or its AmountDEV recalculates AmountHUF
' from values on that header.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model
Imports System.Reflection
Imports DevExpress.ExpressApp.SystemModule


''' <summary>
''' A workflow task bound to one RegistryHeader. The class-level appearance rules run in the detail
''' view and read through RegistryHeader, so most of them only take effect once a header is
''' assigned. When the Status is 4, the header, person and step editors are locked. The financial
''' tables and every row_RRFC_* editor and action are hidden while the header is editable, or for
''' the listed main types or step financial types. The re-invoice editors stay hidden until
''' row_RRFC_IsReInvoice is ticked, and aPaymentCertificates stays hidden until a controlling is
''' chosen. ObjectCreatedRegistry is always disabled because its criteria is 1=1.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("FinancialTransactions")>
<ConditionalAppearance.Appearance("Disable all properties whenStatus=Completed", Criteria:="Status=4", Context:="DetailView", TargetItems:="RegistryHeader;HRPerson;CurrentWorkflowSystemSteps", Enabled:=False)>
<ConditionalAppearance.Appearance("Hide financial infos2 when RegistryHeader.RegistryType.RegistryMainType in (1,3,4,5)", AppearanceItemType:="LayoutItem", Criteria:="RegistryHeader.RegistryType.RegistryMainType in (1,3,4,5)", TargetItems:="RegistryRowsFinancial;RegistryRowsFinancialControlling", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<ConditionalAppearance.Appearance("Hide RRFC infos row_* RegistryTask", AppearanceItemType:="ViewItem", Criteria:="(RegistryHeader.IsEditable=True) or (RegistryHeader.RegistryType.RegistryMainType in (1,3,4,5)) or (RegistryHeader.CurrentWorkflowSystemSteps.StepFinancialType in (0,1,3,4,5))", TargetItems:="row_RRFC_ReInvoiceMode;row_RRFC_ReInvoice_Customers;row_RRFC_ReInvoiceReason;row_RRFC_IsReInvoice;row_RRFC_File;row_RRFC_JobNumberObjects;row_RRFC_UniqueObjects;row_RRFC_Controlling;row_RRFC_CostPlace;row_RRFC_CostHolder;row_RRFC_Note;row_RRFC_Amount;row_RRFC_ContractRows;row_RRFC_Contracts", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<ConditionalAppearance.Appearance("Hide RRFC infos Action RegistryTask", AppearanceItemType:="Action", Criteria:="(RegistryHeader.IsEditable=True) or (RegistryHeader.RegistryType.RegistryMainType in (1,3,4,5)) or (RegistryHeader.CurrentWorkflowSystemSteps.StepFinancialType in (0,1,3,4,5))", TargetItems:="aToTable_RRFC_RegistryTask;aToTableD_RRFC_RegistryTask;aToTable_RRFC_With_TContract_RegistryTask;aToTable_RRFC_With_RContract_RegistryTask;aPaymentCertificates;aImport_RRFC", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<ConditionalAppearance.Appearance("Hide ReInvoice info", AppearanceItemType:="ViewItem", Criteria:="row_RRFC_IsReInvoice=False", TargetItems:="row_RRFC_ReInvoiceReason;row_RRFC_ReInvoice_Customers;row_RRFC_ReInvoiceMode", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<ConditionalAppearance.Appearance("Hide RRF and RRFC when Invoice Advance Ask LayoutItem", AppearanceItemType:="LayoutItem", Criteria:="RegistryHeader.RegistryType.RegistryMainType=3", TargetItems:="RegistryRowsFinancial;RegistryRowsFinancialControlling", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<ConditionalAppearance.Appearance("Hide RRF and RRFC when Invoice Advance Ask Actions", AppearanceItemType:="Action", Criteria:="RegistryHeader.RegistryType.RegistryMainType=3", TargetItems:="aToTable_RRFC_RegistryTask;aToTableD_RRFC_RegistryTask;aToTable_RRFC_With_TContract_RegistryTask;aToTable_RRFC_With_RContract_RegistryTask;aPaymentCertificates;aImport_RRFC", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<ConditionalAppearance.Appearance("Hide RRFC aPaymentCertificates Action", AppearanceItemType:="Action", Criteria:="isnull(row_RRFC_Controlling)=True", TargetItems:="aPaymentCertificates", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<ConditionalAppearance.Appearance("Disable ObjectCreatedRegistry all", AppearanceItemType:="ViewItem", Criteria:="1=1", TargetItems:="ObjectCreatedRegistry", Enabled:=False)>
Public Class RegistryTasks
    Inherits DevExpress.Persistent.BaseImpl.Task

#Region "Standard"

    ''' <summary>
    ''' XPO needs this session constructor both to create new instances and to materialize loaded
    ''' ones.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub


    Private _RegistryHeader As RegistryHeader
    ''' <summary>
    ''' SetPropertyValue raises the change notification. The appearance criteria and
    ''' DataSourceCriteria that go through RegistryHeader depend on it to re-evaluate after the
    ''' header changes.
    ''' </summary>
    Public Property RegistryHeader() As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(ByVal value As RegistryHeader)
            SetPropertyValue("RegistryHeader", _RegistryHeader, value)
        End Set
    End Property


    Private _HRPerson As HRPerson
    Public Property HRPerson() As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue("HRPerson", _HRPerson, value)
        End Set
    End Property

    Private _CurrentWorkflowSystemSteps As WorkflowSystemSteps
    Public Property CurrentWorkflowSystemSteps() As WorkflowSystemSteps
        Get
            Return _CurrentWorkflowSystemSteps
        End Get
        Set(ByVal value As WorkflowSystemSteps)
            SetPropertyValue("CurrentWorkflowSystemSteps", _CurrentWorkflowSystemSteps, value)
        End Set
    End Property

    ''' <summary>
    ''' Has no setter, so XPO does not store it. It mirrors the header's value and returns Nothing
    ''' while no header is assigned.
    ''' </summary>
    Public ReadOnly Property CustomersFrom() As CustomersFrom
        Get
            If Me.RegistryHeader IsNot Nothing Then
                Return Me.RegistryHeader.CustomersFrom
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Same pass-through as CustomersFrom: the header's Customers, or Nothing without a header.
    ''' </summary>
    Public ReadOnly Property Customers() As Customers
        Get
            If Me.RegistryHeader IsNot Nothing Then
                Return Me.RegistryHeader.Customers
            End If
            Return Nothing
        End Get
    End Property

#End Region

#Region "Table TO Task Create"


    ''' <summary>
    ''' Buffer field for the row being prepared. Because it is NonPersistent, its value lives only
    ''' on this in-memory instance and is lost on reload. It is required only in the two named
    ''' action contexts, and only when the header type's Rule5DMatrix sets RequireControlling.
    ''' ImmediatePostData makes the rule that hides aPaymentCertificates while this is null react at
    ''' once.
    ''' </summary>
    <NonPersistent()>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <ImmediatePostData(True)>
    <RuleRequiredField("RegistryTask-row_RRFC_Controlling", "aToTable_RRFC_RegistryTask_Contexts", TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireControlling")>
    <RuleRequiredField("RegistryTask-row_RRFC_Controlling_T", "aToTable_RRFC_With_TContract_RegistryTask_Contexts", TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireControlling")>
    Public Property row_RRFC_Controlling() As Controlling
        Get
            Return _row_RRFC_Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue(Of Controlling)("row_RRFC_Controlling", _row_RRFC_Controlling, value)
        End Set
    End Property
    Dim _row_RRFC_Controlling As Controlling

    ''' <summary>
    ''' Required under the RequireCostPlace flag, but only in the plain and T-contract contexts; the
    ''' R-contract context never checks it.
    ''' </summary>
    <NonPersistent()>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <RuleRequiredField("RegistryTask-row_RRFC_CostPlace", "aToTable_RRFC_RegistryTask_Contexts", TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireCostPlace")>
    <RuleRequiredField("RegistryTask-row_RRFC_CostPlace_T", "aToTable_RRFC_With_TContract_RegistryTask_Contexts", TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireCostPlace")>
    Public Property row_RRFC_CostPlace() As CostPlace
        Get
            Return _row_RRFC_CostPlace
        End Get
        Set(ByVal value As CostPlace)
            SetPropertyValue(Of CostPlace)("row_RRFC_CostPlace", _row_RRFC_CostPlace, value)
        End Set
    End Property
    Dim _row_RRFC_CostPlace As CostPlace

    ''' <summary>
    ''' Required under the RequireCostHolder flag in the plain and T-contract contexts only. It is
    ''' overwritten whenever a contract row is picked.
    ''' </summary>
    <NonPersistent()>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <RuleRequiredField("RegistryTask-row_RRFC_CostHolder", "aToTable_RRFC_RegistryTask_Contexts", TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireCostHolder")>
    <RuleRequiredField("RegistryTask-row_RRFC_CostHolder_T", "aToTable_RRFC_With_TContract_RegistryTask_Contexts", TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireCostHolder")>
    Public Property row_RRFC_CostHolder() As CostHolder
        Get
            Return _row_RRFC_CostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue(Of CostHolder)("row_RRFC_CostHolder", _row_RRFC_CostHolder, value)
        End Set
    End Property
    Dim _row_RRFC_CostHolder As CostHolder

    ''' <summary>
    ''' Free text with no validation. Picking a contract row replaces it with that row's
    ''' Description.
    ''' </summary>
    <NonPersistent()>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property row_RRFC_Note() As String
        Get
            Return _row_RRFC_Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("row_RRFC_Note", _row_RRFC_Note, value)
        End Set
    End Property
    Dim _row_RRFC_Note As String

    ''' <summary>
    ''' Starts at 0 and has no validation. The row_RRFC_ContractRows setter fills it with either a
    ''' converted or a direct HUF amount.
    ''' </summary>
    <NonPersistent()>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property row_RRFC_Amount() As Double
        Get
            Return _row_RRFC_Amount
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("row_RRFC_Amount", _row_RRFC_Amount, value)
        End Set
    End Property
    Dim _row_RRFC_Amount As Double

    <NonPersistent()>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <DataSourceCriteria("(State = 1 OR State = 2) and ContractTemplate.PartnerType=1 and ContractTemplate.IsTechnical=False and CurrencyName.ShortName='@This.RegistryHeader.F_CurrencyName.ShortName' and CustomersFrom='@This.RegistryHeader.CustomersFrom' and Customers='@This.RegistryHeader.Customers'")>
    Public Property row_RRFC_Contracts() As Contracts
        Get
            Return _row_RRFC_Contracts
        End Get
        Set(ByVal value As Contracts)
            SetPropertyValue(Of Contracts)("row_RRFC_Contracts", _row_RRFC_Contracts, value)
        End Set
    End Property
    Dim _row_RRFC_Contracts As Contracts

    ''' <summary>
    ''' Required without any condition, but only in the plain action context. The lookup uses the
    ''' same contract filters as row_RRFC_Contracts and also excludes rows already attached to a
    ''' RegistryRowsFinancialControlling. ImmediatePostData sends the pick to the object at once, so
    ''' the values the setter copies appear right away.
    ''' </summary>
    <NonPersistent()>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <RuleRequiredField("RegistryTask-row_RRFC_RegistryTask_ContractRows", "aToTable_RRFC_RegistryTask_Contexts")>
    <DataSourceCriteria("(Contracts.State = 1 OR Contracts.State = 2) and Contracts.ContractTemplate.PartnerType=1 and Contracts.ContractTemplate.IsTechnical=False and IsNull(RegistryRowsFinancialControlling)=True and CurrencyName.ShortName='@This.RegistryHeader.F_CurrencyName.ShortName' and Contracts.CustomersFrom='@This.RegistryHeader.CustomersFrom' and Contracts.Customers='@This.RegistryHeader.Customers'")>
    <ImmediatePostData()>
    Public Property row_RRFC_ContractRows() As ContractRows
        Get
            Return _row_RRFC_ContractRows
        End Get
        Set(ByVal value As ContractRows)
            SetPropertyValue(Of ContractRows)("row_RRFC_ContractRows", _row_RRFC_ContractRows, value)
            ' Copying happens only on edits made outside XPO load and save, so persistence passes
            ' never trigger these side effects.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Clearing the row to Nothing leaves the previously copied values in place; they
                ' are not reset.
                If value IsNot Nothing Then
                    Me.row_RRFC_Controlling = value.Controlling
                    Me.row_RRFC_Note = value.Description
                    Me.row_RRFC_CostHolder = value.CostHolder
                    Me.row_RRFC_CostPlace = value.CostPlace
                    Me.row_RRFC_JobNumberObjects = value.JobNumberObjects
                    Me.row_RRFC_UniqueObjects = value.UniqueObjects
                    ' RegistryHeader and its F_CurrencyName are dereferenced without a check, so
                    ' both must be set before a row is picked. For a non-HUF header the DEV net
                    ' price is multiplied by the header rate and rounded to a whole number,
                    ' midpoints away from zero. For example, 12.34 × 400.5 = 4942.17 becomes 4942.
                    ' A product of exactly 12.5 becomes 13, not the 12 that default banker's
                    ' rounding would give.
                    If Me.RegistryHeader.F_CurrencyName.ShortName <> "HUF" Then
                        Me.row_RRFC_Amount = Math.Round(value.NettoPriceDEV * Me.RegistryHeader.F_CurrencyRate, 0, MidpointRounding.AwayFromZero)
                    Else
                        ' In HUF the row's HUF net price is taken unchanged, with no rounding.
                        Me.row_RRFC_Amount = value.NettoPriceHUF
                    End If

                End If
            End If
        End Set
    End Property
    Dim _row_RRFC_ContractRows As ContractRows


    ''' <summary>
    ''' Required under the RequireJobNumberObjects flag in the plain and T-contract contexts. It is
    ''' overwritten from the picked contract row.
    ''' </summary>
    <NonPersistent()>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <RuleRequiredField("RegistryTask-row_RRFC_JobNumberObjects", "aToTable_RRFC_RegistryTask_Contexts", TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireJobNumberObjects")>
    <RuleRequiredField("RegistryTask-row_RRFC_JobNumberObjects_T", "aToTable_RRFC_With_TContract_RegistryTask_Contexts", TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireJobNumberObjects")>
    Public Property row_RRFC_JobNumberObjects() As JobNumberObjects
        Get
            Return _row_RRFC_JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("row_RRFC_JobNumberObjects", _row_RRFC_JobNumberObjects, value)
        End Set
    End Property
    Dim _row_RRFC_JobNumberObjects As JobNumberObjects


    ''' <summary>
    ''' Required under the RequireUniqueObjects flag in the plain and T-contract contexts. It is
    ''' overwritten from the picked contract row.
    ''' </summary>
    <NonPersistent()>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <RuleRequiredField("RegistryTask-row_RRFC_UniqueObjects", "aToTable_RRFC_RegistryTask_Contexts", TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireUniqueObjects")>
    <RuleRequiredField("RegistryTask-row_RRFC_UniqueObjects_T", "aToTable_RRFC_With_TContract_RegistryTask_Contexts", TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireUniqueObjects")>
    Public Property row_RRFC_UniqueObjects() As UniqueObjects
        Get
            Return _row_RRFC_UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue(Of UniqueObjects)("row_RRFC_UniqueObjects", _row_RRFC_UniqueObjects, value)
        End Set
    End Property
    Dim _row_RRFC_UniqueObjects As UniqueObjects

    ''' <summary>
    ''' Attachment held only in memory on this instance; no rule or setter logic uses it.
    ''' </summary>
    <NonPersistent()>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property row_RRFC_File() As FileData
        Get
            Return _row_RRFC_File
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)("row_RRFC_File", _row_RRFC_File, value)
        End Set
    End Property
    Dim _row_RRFC_File As FileData

    ''' <summary>
    ''' Defaults to False. ImmediatePostData lets the appearance rule that shows the reason,
    ''' customer and mode editors re-evaluate as soon as the box is toggled. It is also the gate for
    ''' the re-invoice validation rules below.
    ''' </summary>
    <NonPersistent()>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <ImmediatePostData>
    Public Property row_RRFC_IsReInvoice() As Boolean
        Get
            Return _row_RRFC_IsReInvoice
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("row_RRFC_IsReInvoice", _row_RRFC_IsReInvoice, value)
        End Set
    End Property
    Dim _row_RRFC_IsReInvoice As Boolean = False

    ''' <summary>
    ''' The lookup lists only Controlling records with Controllingdirection 0 that are flagged as
    ''' re-invoice reasons. It is required in all three action contexts, but only when re-invoicing
    ''' is ticked and the mode value is 1.
    ''' </summary>
    <NonPersistent()>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <DataSourceCriteria("Controllingdirection = 0 And IsReInvoiceReason = True")>
    <RuleRequiredField("RegistryTask-row_RRFC_ReInvoiceReason", "aToTable_RRFC_RegistryTask_Contexts", TargetCriteria:="row_RRFC_IsReInvoice=True AND row_RRFC_ReInvoiceMode=1")>
    <RuleRequiredField("RegistryTask-row_RRFC_ReInvoiceReason_T", "aToTable_RRFC_With_TContract_RegistryTask_Contexts", TargetCriteria:="row_RRFC_IsReInvoice=True AND row_RRFC_ReInvoiceMode=1")>
    <RuleRequiredField("RegistryTask-row_RRFC_ReInvoiceReason_R", "aToTable_RRFC_With_RContract_RegistryTask_Contexts", TargetCriteria:="row_RRFC_IsReInvoice=True AND row_RRFC_ReInvoiceMode=1")>
    Public Property row_RRFC_ReInvoiceReason() As Controlling
        Get
            Return _row_RRFC_ReInvoiceReason
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue(Of Controlling)("row_RRFC_ReInvoiceReason", _row_RRFC_ReInvoiceReason, value)
        End Set
    End Property
    Dim _row_RRFC_ReInvoiceReason As Controlling


    ''' <summary>
    ''' Same trigger as the reason: required in all three contexts only when re-invoicing is ticked
    ''' and the mode value is 1.
    ''' </summary>
    <NonPersistent()>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <RuleRequiredField("RegistryTask-row_RRFC_ReInvoice_Customers", "aToTable_RRFC_RegistryTask_Contexts", TargetCriteria:="row_RRFC_IsReInvoice=True AND row_RRFC_ReInvoiceMode=1")>
    <RuleRequiredField("RegistryTask-row_RRFC_ReInvoice_Customers_T", "aToTable_RRFC_With_TContract_RegistryTask_Contexts", TargetCriteria:="row_RRFC_IsReInvoice=True AND row_RRFC_ReInvoiceMode=1")>
    <RuleRequiredField("RegistryTask-row_RRFC_ReInvoice_Customers_R", "aToTable_RRFC_With_RContract_RegistryTask_Contexts", TargetCriteria:="row_RRFC_IsReInvoice=True AND row_RRFC_ReInvoiceMode=1")>
    Public Property row_RRFC_ReInvoice_Customers() As Customers
        Get
            Return _row_RRFC_ReInvoice_Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("row_RRFC_ReInvoice_Customers", _row_RRFC_ReInvoice_Customers, value)
        End Set
    End Property
    Dim _row_RRFC_ReInvoice_Customers As Customers

    ''' <summary>
    ''' When re-invoicing is ticked, the mode must differ from eNotSet in every context.
    ''' ImmediatePostData posts it at once, so the reason and customer rules, which test mode 1, see
    ''' the current value.
    ''' </summary>
    <NonPersistent()>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <RuleValueComparison("RegistryTask-row_RRFC_ReInvoiceMode", "aToTable_RRFC_RegistryTask_Contexts", ValueComparisonType.NotEquals, eReinvoiceMode.eNotSet, TargetCriteria:="row_RRFC_IsReInvoice = True")>
    <RuleValueComparison("RegistryTask-row_RRFC_ReInvoiceMode_T", "aToTable_RRFC_With_TContract_RegistryTask_Contexts", ValueComparisonType.NotEquals, eReinvoiceMode.eNotSet, TargetCriteria:="row_RRFC_IsReInvoice = True")>
    <RuleValueComparison("RegistryTask-row_RRFC_ReInvoiceMode_R", "aToTable_RRFC_With_RContract_RegistryTask_Contexts", ValueComparisonType.NotEquals, eReinvoiceMode.eNotSet, TargetCriteria:="row_RRFC_IsReInvoice = True")>
    <ImmediatePostData(True)>
    Public Property row_RRFC_ReInvoiceMode() As eReinvoiceMode
        Get
            Return _row_RRFC_ReInvoiceMode
        End Get
        Set(ByVal value As eReinvoiceMode)
            SetPropertyValue(Of eReinvoiceMode)("row_RRFC_ReInvoiceMode", _row_RRFC_ReInvoiceMode, value)
        End Set
    End Property
    Dim _row_RRFC_ReInvoiceMode As eReinvoiceMode


    ''' <summary>
    ''' Returns the header's own file collection rather than a separate one, so files added here
    ''' belong to the header. It is Nothing without a header.
    ''' </summary>
    <VisibleInListView(False)>
    Public ReadOnly Property FileData_Collection() As XPCollection(Of RegistryFileData)
        Get
            If Me.RegistryHeader Is Nothing Then
                Return Nothing
            End If
            Return Me.RegistryHeader.RegistryFileData
        End Get
    End Property

#End Region

#Region "Nesting"

    ''' <summary>
    ''' Each read builds a new XPCollection in this task's session, filtered to rows whose
    ''' RegistryHeader equals this task's header. Two reads therefore return two distinct collection
    ''' instances.
    ''' </summary>
    <VisibleInListView(False)>
    Public ReadOnly Property RegistryRowsFinancial() As XPCollection(Of RegistryRowsFinancial)
        Get
            Return New XPCollection(Of RegistryRowsFinancial)(Session, CriteriaOperator.Parse("RegistryHeader=?", Me.RegistryHeader))
        End Get
    End Property

    ''' <summary>
    ''' Built the same way as RegistryRowsFinancial: a new header-filtered collection in this
    ''' session on every read.
    ''' </summary>
    <VisibleInListView(False)>
    Public ReadOnly Property RegistryRowsFinancialControlling() As XPCollection(Of RegistryRowsFinancialControlling)
        Get
            Return New XPCollection(Of RegistryRowsFinancialControlling)(Session, CriteriaOperator.Parse("RegistryHeader=?", Me.RegistryHeader))
        End Get
    End Property


#End Region

End Class


''' <summary>
''' A read model over the database view vv_RegistryBankTransfer. XPLiteObject adds no
''' optimistic-locking or deferred-deletion columns, so it can map onto a view. It is hidden from
''' navigation and cannot be created from the UI. Its public fields map columns by name, and beyond
''' the RegistryBankTransfer data they add Offered and Difference amounts.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<Persistent("vv_RegistryBankTransfer")>
<ImageName("BO_Report")>
Public Class RegistryBankTransferView
    Inherits XPLiteObject

#Region "Standard"

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Rows are identified by the view's Oid column; autoGenerate only matters if an instance were
    ''' ever saved as new.
    ''' </summary>
    <Key(autoGenerate:=True), Persistent("Oid")> Public Oid As Guid
    <Persistent("RegistryHeader")> Public RegistryHeader As RegistryHeader

    <Persistent("AmountHUF")> Public AmountHUF As Double
    <Persistent("AmountDEV")> Public AmountDEV As Double
    <Persistent("DatePayment")> Public DatePayment As DateTime
    <Persistent("IsBlocked")> Public IsBlocked As Boolean

    <Persistent("Note")> Public Note As String
    <Persistent("BankSavedFileName")> Public BankSavedFileName As String

    <Persistent("BallanceHUF")> Public BallanceHUF As Double
    <Persistent("BallanceDEV")> Public BallanceDEV As Double
    <Persistent("DifferenceHUF")> Public DifferenceHUF As Double
    <Persistent("DifferenceDEV")> Public DifferenceDEV As Double

    <Persistent("OfferedHUF")> Public OfferedHUF As Double
    <Persistent("OfferedDEV")> Public OfferedDEV As Double
    <Persistent("BankPrepareName")> Public BankPrepareName As String

#End Region

End Class

''' <summary>
''' An editable bank transfer row under a RegistryHeader. Its appearance rules make the two amounts
''' and the two bank names always read-only. New and Delete are disabled unless the header's current
''' step index is 1. Once BankSavedFileName is non-empty, every item is disabled, in any context.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<ConditionalAppearance.Appearance("Disable non editable properties", AppearanceItemType:="ViewItem", Criteria:="1=1", TargetItems:="BankSavedFileName;BankPrepareName;AmountHUF;AmountDEV", Enabled:=False)>
<ConditionalAppearance.Appearance("Disable actions if currentstep is not first", AppearanceItemType:="Action", Criteria:="RegistryHeader.CurrentWorkflowSystemSteps.StepIndex <> 1", TargetItems:="New;Delete", Context:="Any", Enabled:=False)>
<ConditionalAppearance.Appearance("Disable all property when transfered", AppearanceItemType:="ViewItem", Criteria:="BankSavedFileName != ''", TargetItems:="*", Context:="Any", Enabled:=False)>
Public Class RegistryBankTransfer
    Inherits DevExpress.Persistent.BaseImpl.BaseObject

#Region "Standard"

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Only brand-new objects get empty strings, so an untransferred row always holds the value the
    ''' "!= ''" appearance rule tests. Loaded rows keep their stored names.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        If Session.IsNewObject(Me) Then
            Me.BankSavedFileName = ""
            Me.BankPrepareName = ""
        End If
    End Sub

    ''' <summary>
    ''' Browsable(False) hides the reference from the UI. The association name pairs it with the
    ''' matching collection on RegistryHeader.
    ''' </summary>
    Dim _RegistryHeader As RegistryHeader
    <Browsable(False), Association("RegistryHeader-RegistryBankTransfer", GetType(RegistryHeader))>
    Public Property RegistryHeader() As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(ByVal value As RegistryHeader)
            ' When assigned outside load and save, AmountHUF is reset to the header's
            ' BruttoAmountRemainingBank, replacing any amount already entered. Order matters:
            ' setting AmountDEV before the header loses its HUF conversion once the header is then
            ' assigned.
            SetPropertyValue(Of RegistryHeader)("RegistryHeader", _RegistryHeader, value)
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                If Me.RegistryHeader IsNot Nothing Then
                    Me.AmountHUF = Me.RegistryHeader.BruttoAmountRemainingBank
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read-only in the UI, so its value comes from the RegistryHeader and AmountDEV setters or
    ''' from code.
    ''' </summary>
    Dim _AmountHUF As Double = 0
    Public Property AmountHUF() As Double
        Get
            Return _AmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUF", _AmountHUF, value)
        End Set
    End Property

    Dim _AmountDEV As Double = 0
    Public Property AmountDEV() As Double
        Get
            Return _AmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountDEV", _AmountDEV, value)
            ' AmountDEV is stored first, then converted, and only for user or code edits with a
            ' header present.
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                If Me.RegistryHeader IsNot Nothing Then
                    ' Only for a non-HUF header is AmountHUF recomputed as AmountDEV ×
                    ' F_CurrencyRate, rounded to whole units with midpoints away from zero. For
                    ' example, 250.5 at a rate of 400 gives 100200. For HUF headers AmountHUF is
                    ' left as it was.
                    If Me.RegistryHeader.F_CurrencyName.ShortName <> "HUF" Then
                        Me.AmountHUF = Math.Round(value * Me.RegistryHeader.F_CurrencyRate, 0, MidpointRounding.AwayFromZero)
                    End If
                End If
            End If
        End Set
    End Property

    Dim _DatePayment As DateTime
    ''' <summary>
    ''' Checked on save. An unset DateTime still holds DateTime.MinValue, which the required-field
    ''' rule counts as empty.
    ''' </summary>
    <RuleRequiredField("RegistryBankTransfer.DatePayment", DefaultContexts.Save)>
    Public Property DatePayment() As DateTime
        Get
            Return _DatePayment
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DatePayment", _DatePayment, value)
        End Set
    End Property

    Dim _IsBlocked As Boolean = False
    Public Property IsBlocked() As Boolean
        Get
            Return _IsBlocked
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsBlocked", _IsBlocked, value)
        End Set
    End Property

    Dim _Note As String
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Note", _Note, value)
        End Set
    End Property


    ''' <summary>
    ''' Saved with an empty string by AfterConstruction. Any non-empty value triggers the rule that
    ''' disables every item of the row.
    ''' </summary>
    Dim _BankSavedFileName As String
    Public Property BankSavedFileName() As String
        Get
            Return _BankSavedFileName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("BankSavedFileName", _BankSavedFileName, value)
        End Set
    End Property

    ''' <summary>
    ''' Already has an empty-string initializer, which AfterConstruction repeats for new objects.
    ''' </summary>
    Dim _BankPrepareName As String = ""
    Public Property BankPrepareName() As String
        Get
            Return _BankPrepareName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("BankPrepareName", _BankPrepareName, value)
        End Set
    End Property

    ''' <summary>
    ''' New rows start as Normal; nothing in this class changes it.
    ''' </summary>
    Dim _RowType As eHoldRowType = eHoldRowType.Normal
    Public Property RowType() As eHoldRowType
        Get
            Return _RowType
        End Get
        Set(ByVal value As eHoldRowType)
            SetPropertyValue(Of eHoldRowType)("RowType", _RowType, value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as entered; no code here derives or checks the balance fields.
    ''' </summary>
    Dim _BallanceHUF As Double
    Public Property BallanceHUF() As Double
        Get
            Return _BallanceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceHUF", _BallanceHUF, value)
        End Set
    End Property

    Dim _BallanceDEV As Double
    Public Property BallanceDEV() As Double
        Get
            Return _BallanceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("BallanceDEV", _BallanceDEV, value)
        End Set
    End Property

    ''' <summary>
    ''' Unlimited size gives an unbounded text column instead of XPO's default string length limit.
    ''' </summary>
    Dim _Description_Private As String
    <Size(SizeAttribute.Unlimited)>
    Public Property Description_Private() As String
        Get
            Return _Description_Private
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description_Private", _Description_Private, value)
        End Set
    End Property

#End Region

End Class
