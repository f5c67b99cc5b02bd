' Models one registry document: its company and partner, registry type and number, workflow step,
' gross amounts in HUF and in a foreign currency, and payment, execution and VAT dates. The class
' attributes hide or lock view items by type, state and editability, and add validation against
' closed ledger years and closed VAT periods. Property setters cascade when the user edits:
' execution date feeds the VAT date, payment date and exchange rate, and the rate and foreign
' amount feed the HUF amount. Each cascade is skipped while the session is loading or saving, so
' data read from the database does not trigger them. BookEntry, BookEntryCheck and BookEntryRemove
' build or drop the general ledger header and rows inside a caller's UnitOfWork, and
' RecalculateVAT rescales controlling rows to the netto total.
Imports System.ComponentModel

Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports DevExpress.Xpo.DB
Imports DevExpress.Data.Filtering

Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base.ModelAdapter
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Editors


''' <summary>
''' Conditional appearance rules are checked against the current object, most of them only in the
''' detail view. While RegistryType is null every financial item and tab is hidden, so a new record
''' shows only the base fields until a type is picked. CustomersFrom and RegistryType are disabled
''' as soon as they hold a value, so in the UI each can be chosen once. IsEditable=False locks the
''' whole header, and a bank transfer that has a saved file locks the amount, partner and payment
''' fields. The two criteria rules block the next step on a closed ledger year and block Save in a
''' closed VAT period.
''' </summary>
<AppearanceAttribute("Disable registry type when CustromersFrom is nothing",
 AppearanceItemType:="ViewItem", TargetItems:="RegistryType",
 Criteria:="isnull(CustomersFrom)", Enabled:=False, Context:="DetailView")>
<AppearanceAttribute("Hide when Currency is HUF",
 AppearanceItemType:="ViewItem", TargetItems:="F_AmountBruttoDEV",
 Criteria:="F_CurrencyName.ShortName='HUF'", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Hide return state if RegistryAcceptState=0",
 AppearanceItemType:="ViewItem", TargetItems:="ReturnType;DateReturn",
 Criteria:="RegistryAcceptState=0", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Hide Financial infos ViewItem",
 AppearanceItemType:="ViewItem",
 TargetItems:="PCIDetail;" &
              "DocumentNumber;" &
              "F_DateCreated;" &
              "F_DateExecution;" &
              "F_DatePayment;" &
              "F_AmountBruttoHUF;" &
              "F_AmountBruttoDEV;" &
              "F_CurrencyName;" &
              "F_CustomerBankAccounts;" &
              "F_PayMode;" &
              "F_DateVAT;" &
              "F_VATAvowalType;" &
              "RegistryRowsFinancial;" &
              "RegistryRowsFinancialControlling;" &
              "BruttoAmountRemaining;" &
              "NettoAmountRemaining;" &
              "BruttoAmountRemainingBank",
 Criteria:="isnull(RegistryType) or (RegistryType.RegistryMainType in (1,5))", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Hide Financial infos LayoutItem",
 AppearanceItemType:="LayoutItem",
 TargetItems:="TabRegistryRowsFinancial;" &
              "RegistryRowsFinancialControlling;" &
              "PCIDetail",
 Criteria:="isnull(RegistryType) or (RegistryType.RegistryMainType in (1,5))",
 Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Hide Financial infos when RegistryType.RegistryMainType=3 LayoutItem",
 AppearanceItemType:="LayoutItem",
 TargetItems:="TabRegistryRowsFinancial;" &
              "RegistryRowsFinancialControlling;" &
              "PCIDetail",
 Criteria:="RegistryType.RegistryMainType=3",
 Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Hide Financial infos Action",
 AppearanceItemType:="Action",
 Criteria:="(IsEditable=False) or (RegistryType.RegistryMainType in (1,3,5)) or (CurrentWorkflowSystemSteps.StepFinancialType in (0,2,3,4))",
 TargetItems:="aToTable_RRF;aToTableD_RRF;aControllRegistryTelephone",
 Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Disabled all properties if IsEditable=False",
 AppearanceItemType:="ViewItem",
 TargetItems:="CustomersFrom;" &
      "Customers;" &
      "Contacts;" &
      "RegistryType;" &
      "RegistryAcceptState;" &
      "ShortName;" &
      "DocumentNumber;" &
      "RegistryNumber;" &
      "JobNumberObjects;" &
      "UniqueObjects;" &
      "DateCreated;" &
      "DeliveryType;" &
      "ReturnType;" &
      "DateReturn;" &
      "RegistryRows;" &
      "DocumentFile;" &
      "IsEditable;" &
      "IsStorno;" &
      "CurrentWorkflowSystemSteps;" &
      "HRResponsible;" &
      "F_DateCreated;" &
      "F_DateExecution;" &
      "F_DatePayment;" &
      "F_AmountBruttoHUF;" &
      "F_AmountBruttoDEV;" &
      "F_CurrencyName;" &
      "F_CustomerBankAccounts;" &
      "F_IsImported;" &
      "F_CurrencyRate;" &
      "F_PayMode;" &
      "F_DateVAT;" &
      "F_VATAvowalType",
      Criteria:="IsEditable=False", Enabled:=False, Context:="DetailView")>
<AppearanceAttribute("Hide F_CustomerBankAccounts",
 AppearanceItemType:="ViewItem", TargetItems:="F_CustomerBankAccounts",
  Criteria:="F_PayMode = 0", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Disable CustomresFrom when is not empty",
 AppearanceItemType:="ViewItem", TargetItems:="CustomersFrom",
 Criteria:="IsNull(CustomersFrom) = False", Enabled:=False, Context:="DetailView")>
<AppearanceAttribute("Disable RegistryType when it is not empty",
 AppearanceItemType:="ViewItem", TargetItems:="RegistryType",
 Criteria:="IsNull(RegistryType) = False", Enabled:=False, Context:="DetailView")>
<AppearanceAttribute("Hide CauseOfRefuse when RegistryAcceptState = 0",
  AppearanceItemType:="ViewItem", Criteria:="RegistryAcceptState = 0",
  TargetItems:="CauseOfRefuse", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Disable RegistryHeader.F_BruttoAmountHUF and DEV if registry has a transfered bank!",
  AppearanceItemType:="ViewItem",
  TargetItems:="Customers;" &
               "F_DatePayment;" &
                "F_AmountBruttoHUF;" &
               "F_AmountBruttoDEV;" &
               "F_CurrencyName;" &
               "F_CustomerBankAccounts;" &
               "F_PayMode",
               Criteria:="HasTransferedBank = True", Enabled:=False, Context:="DetailView")>
<AppearanceAttribute("Disable IC Invoice Import if not editable and CustomersFrom Is not null and RegistryMainType.RegistryType is not 1",
 AppearanceItemType:="Action",
 TargetItems:="aImportICInvoice", Criteria:="IsEditable=False OR RegistryType.RegistryMainType=1 Or IsNull(CustomersFrom)", Enabled:=False, Context:="Any")>
<AppearanceAttribute("Hide RRFC infos Action",
 AppearanceItemType:="Action",
 Criteria:="(IsEditable=False) or (RegistryType.RegistryMainType != 0) or (CurrentWorkflowSystemSteps.StepFinancialType in (0,1,2,3,4))",
 TargetItems:="aToTable_RRFC;aToTableD_RRFC;aToTable_RRFC_With_TContract;aToTable_RRFC_With_RContract",
 Visibility:=ViewItemVisibility.Hide)>
<AppearanceAttribute("Hide Financial infos row_*",
 AppearanceItemType:="ViewItem",
 Criteria:="(IsEditable=False) or (RegistryType.RegistryMainType in (1,5)) or (CurrentWorkflowSystemSteps.StepFinancialType in (0,2,3,4))",
 TargetItems:="row_VAT;row_VAT_BruttoAmount",
 Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Hide RRFC infos row_*",
 AppearanceItemType:="ViewItem",
 Criteria:="(IsEditable=False) or (RegistryType.RegistryMainType in (1,5)) or (CurrentWorkflowSystemSteps.StepFinancialType in (0,1,2,3,4))",
 TargetItems:="row_RRFC_JobNumberObjects;" &
              "row_RRFC_UniqueObjects;" &
              "row_RRFC_Controlling;" &
              "row_RRFC_CostPlace;" &
              "row_RRFC_CostHolder;" &
              "row_RRFC_Note;" &
              "row_RRFC_Amount;" &
              "row_RRFC_ContractRows",
 Visibility:=ViewItemVisibility.Hide)>
<AppearanceAttribute("Hide RegistryBankTransfer when not BANK LayoutItem",
 AppearanceItemType:="LayoutItem",
 Criteria:="F_PayMode != 1",
 TargetItems:="RegistryBankTransfer",
 Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Hide RegistryBankTransfer when not BANK ViewItem",
 AppearanceItemType:="ViewItem",
 Criteria:="F_PayMode != 1",
 TargetItems:="RegistryBankTransfer",
 Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Hide CurrencyRate if CurrencyName is HUF",
 AppearanceItemType:="ViewItem", TargetItems:="F_CurrencyRate",
 Criteria:="F_CurrencyName.ShortName = 'HUF'",
 Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("EFR_RegistryBankTransfer", AppearanceItemType:="ViewItem",
 TargetItems:="RegistryBankTransfer;BruttoAmountRemainingBank",
 Criteria:="Not ((F_PayMode = 'InTransfer' Or F_PayMode = 'InContinuous') And RegistryType.RegistryMainType = 'eAccount')",
 Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Hide Bank information when InvoiceAdvance ViewItem",
 AppearanceItemType:="ViewItem",
 TargetItems:="F_CustomerBankAccounts;RegistryBankTransfer;BruttoAmountRemainingBank",
 Criteria:="RegistryType.RegistryMainType=2",
 Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Hide Bank information when InvoiceAdvance LayoutItem",
 AppearanceItemType:="LayoutItem",
 TargetItems:="RegistryBankTransfer",
 Criteria:="RegistryType.RegistryMainType=2",
 Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Disable UserCreated all",
 AppearanceItemType:="ViewItem",
 TargetItems:="UserCreated",
 Criteria:="1=1", Enabled:=False)>
<RuleCriteria("RuleCriteria RegistryHeader-ChartOfAccountsYearIsClosed-RegistryNextStep_Context",
 "RegistryNextStep_Context", "ChartOfAccountsYearIsClosed=False",
 "Zárolt főkönyvi évre nem lehet rögzíteni!",
 SkipNullOrEmptyValues:=False)>
<RuleCriteria("RuleCriteria RegistryHeader-DateExecution",
 "Save", "IsVATClosed=False", "ÁFA időszak zárva, nem lehet rögzíteni !", SkipNullOrEmptyValues:=False)>
<DefaultClassOptions, NavigationItem("FinancialTransactions"), DefaultProperty("DisplayName")>
Public Class RegistryHeader
    Inherits BaseObject

    Private _RegistryRows As XPCollection(Of RegistryRows)
    Private _F_AdvanceAsk As RegistryHeader
    Private _F_FinalInvoice As RegistryHeader

    ''' <summary>
    ''' XPO calls this constructor for new objects and for objects read from the database, so this
    ''' accept state is only a starting value that loaded data then overwrites.
    ''' </summary>
    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
        RegistryAcceptState = eRegistryAcceptState.eAccept
    End Sub
    ''' <summary>
    ''' AfterConstruction runs only for newly created objects. Postal delivery and HUF become the
    ''' defaults here. If no CurrencyName with short name HUF exists, F_CurrencyName stays Nothing
    ''' and every HUF comparison later on has no currency to read.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        DeliveryType = eDeliveryType.ePostal
        ' InTransaction makes the lookup also see currency objects created but not yet committed
        ' in this session. Because the value found is HUF, the F_CurrencyName setter does no rate
        ' lookup.
        F_CurrencyName = Session.FindObject(Of CurrencyName)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("ShortName='HUF'"))
    End Sub
    ''' <summary>
    ''' OnSaving runs before every save. It fills the creation date, the registry number and, for
    ''' new objects, the responsible person and the creator, in that order, so the number is built
    ''' from the final DateCreated.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Session.IsNewObject(Me) Then
            ' Only a new, non-editable record with no number gets the database server time.
            ' Editable records keep the DateCreated that was set at construction or by the user.
            If RegistryNumber = "" And IsEditable = False Then
                DateCreated = GeneralFunction.GetSQLTime(Session)
            End If
        End If
        ' In Visual Basic a Nothing string compares equal to "", so this branch also runs when the
        ' number was never set. The generator gets the year and month of DateCreated as plain
        ' strings, so a March record passes "3" with no leading zero. When the RegistryType setter
        ' has already generated a number, this branch is skipped.
        If RegistryNumber = "" Then
            If RegistryType IsNot Nothing Then
                RegistryNumber = RegistryType.NumberGenerator.GetNewNumber(RegistryType.NumberGenerator, Year(DateCreated).ToString, Month(DateCreated).ToString)
            End If
        End If
        ' Responsible Auto
        If Session.IsNewObject(Me) Then
            ' The current security user is resolved by key inside this session, so the stored
            ' reference belongs to the same session as the header.
            Dim _userCreater As User = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))

            ' The backing field is read here, so no property logic runs. Automatic responsibility
            ' applies only when the type asks for it, and HRResponsible is left as it was if no
            ' HRPerson is linked to the creating user.
            If _RegistryType IsNot Nothing Then
                If _RegistryType.AutomaticSetResponsible Then
                    Dim t_HR As HRPerson = Session.FindObject(Of HRPerson)(CriteriaOperator.Parse("User=?", _userCreater))
                    If t_HR IsNot Nothing Then
                        HRResponsible = t_HR
                    End If
                End If
            End If
            ' Every new header records its creator, whatever its type. The UserCreated item is
            ' hidden in the detail view and disabled by a rule whose criteria always hold.
            UserCreated = _userCreater
        End If
    End Sub
    ' Objectum -----------------------------------------------------------------------------
    Private _CustomersFrom As CustomersFrom
    <RuleRequiredField("Registry-CustomersFrom", "RegistryNextStep_Context"), ImmediatePostData(True)>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _Customers As Customers
    <RuleRequiredField("Registry-Customers", "RegistryNextStep_Context"), ImmediatePostData>
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
            ' F_CustomerBankAccounts is filtered by the current Customers, so any interactive set
            ' of Customers clears the chosen bank account, even if the same partner is set again.
            ' The guard keeps the stored account when the object is loaded or saved.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                F_CustomerBankAccounts = Nothing
            End If
        End Set
    End Property
    Private _Contacts As Contacts
    Public Property Contacts() As Contacts
        Get
            Return _Contacts
        End Get
        Set(ByVal value As Contacts)
            SetPropertyValue(Of Contacts)("Contacts", _Contacts, value)
        End Set
    End Property
    Private _ShortName As String
    <RuleRequiredField("Registry-ShortName", "RegistryNextStep_Context"),
     Size(100)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property
    Private _RegistryType As RegistryType
    ''' <summary>
    ''' The lookup offers only types of the same company, excluding main type 4 and types flagged as
    ''' GL-account types. A type is required both on Save and in the next-step context.
    ''' </summary>
    <RuleRequiredField("Registry-RegistryType Save", DefaultContexts.Save),
     RuleRequiredField("Registry-RegistryType", "RegistryNextStep_Context"),
     ImmediatePostData(True), DataSourceCriteria("CustomersFrom = '@This.CustomersFrom' and RegistryMainType<>4 and RegistryGLAccount=False")>
    Public Property RegistryType() As RegistryType
        Get
            Return _RegistryType
        End Get
        Set(ByVal value As RegistryType)
            SetPropertyValue(Of RegistryType)("RegistryType", _RegistryType, value)
            ' The interactive side effects run only when the user or code sets the type, not
            ' during load or save. A workflow step is assigned only when the header has none yet,
            ' so changing the type later keeps the current step.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If CurrentWorkflowSystemSteps Is Nothing Then
                    If Me.RegistryType.WorkflowSystem Is Nothing Then
                    Else
                        ' The first step is the one whose StepIndex is 1 in the type's workflow.
                        ' The InTransaction lookup also sees steps not yet committed.
                        CurrentWorkflowSystemSteps = Session.FindObject(Of WorkflowSystemSteps)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("StepIndex=1 and WorkflowSystem=?", Me.RegistryType.WorkflowSystem))
                    End If
                End If

                ' Start generate RegistryNumber from Customers_FromTolto
                If Me.CustomersFrom IsNot Nothing And value IsNot Nothing Then
                    ' An editable header that has both a company and a type gets its number at the
                    ' moment the type is chosen, from the year and month of DateCreated. Once the
                    ' number exists, the numbering step in OnSaving finds it set and does nothing.
                    If IsEditable Then
                        If RegistryNumber = "" Or RegistryNumber Is Nothing Then
                            RegistryNumber = Me.RegistryType.NumberGenerator.GetNewNumber(Me.RegistryType.NumberGenerator, DateCreated.Date.Year.ToString, DateCreated.Date.Month.ToString)
                            ' The header is saved and the session's transaction committed right
                            ' here, so the record and its new number are written when the type is
                            ' selected, not when the user later saves the view.
                            Me.Save
                            session.CommitTransaction
                        End If
                    End If
                End If
                ' end generate RegistryNumber from Customers_FromTolto
            End If
        End Set
    End Property
    Private _RegistryAcceptState As eRegistryAcceptState
    ''' <summary>
    ''' Immediate posting lets the appearance rules that hide ReturnType, DateReturn and
    ''' CauseOfRefuse at state 0 react as soon as the state changes.
    ''' </summary>
    <ImmediatePostData(True)>
    Public Property RegistryAcceptState() As eRegistryAcceptState
        Get
            Return _RegistryAcceptState
        End Get
        Set(ByVal value As eRegistryAcceptState)
            SetPropertyValue(Of eRegistryAcceptState)("RegistryAcceptState", _RegistryAcceptState, value)
        End Set
    End Property
    Private _DocumentNumber As String
    ''' <summary>
    ''' The document number is required in the next-step context only for accept state 0 together
    ''' with main type 0.
    ''' </summary>
    <RuleRequiredField("Registry-DocumentNumber", "RegistryNextStep_Context", TargetCriteria:="RegistryAcceptState=0 AND RegistryType.RegistryMainType = 0")>
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' DocumentNumber is mirrored into F_ConnectInfo. BookEntry copies F_ConnectInfo
                ' into the GL header and every GL row, and PCIDetail matches ConnectInfo against
                ' DocumentNumber, so the two must stay in step. The comparison avoids a change
                ' notification when nothing differs.
                If F_ConnectInfo <> value Then
                    F_ConnectInfo = value
                End If
            End If
        End Set
    End Property
    Private _RegistryNumber As String
    Public Property RegistryNumber() As String
        Get
            Return _RegistryNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RegistryNumber", _RegistryNumber, value)
        End Set
    End Property
    Private _JobNumberObjects As JobNumberObjects
    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property
    Private _UniqueObjects As UniqueObjects
    Public Property UniqueObjects() As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue(Of UniqueObjects)("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property
    ''' <summary>
    ''' The field starts at the local time of construction, so both the RegistryType setter and
    ''' OnSaving always have a date to number with. OnSaving may replace it with the server time for
    ''' non-editable new records.
    ''' </summary>
    Private _DateCreated As Date = Now
    Public Property DateCreated() As DateTime
        Get
            Return _DateCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("DateCreated", _DateCreated, value)
        End Set
    End Property
    Private _DeliveryType As eDeliveryType
    <RuleRequiredField("RegistryHeader-DeliveryType", "RegistryNextStep_Context")>
    Public Property DeliveryType() As eDeliveryType
        Get
            Return _DeliveryType
        End Get
        Set(ByVal value As eDeliveryType)
            SetPropertyValue(Of eDeliveryType)("DeliveryType", _DeliveryType, value)
        End Set
    End Property
    Private _ReturnType As eDeliveryType
    Public Property ReturnType() As eDeliveryType
        Get
            Return _ReturnType
        End Get
        Set(ByVal value As eDeliveryType)
            SetPropertyValue(Of eDeliveryType)("ReturnType", _ReturnType, value)
        End Set
    End Property
    Private _DateReturn As Date
    Public Property DateReturn() As DateTime
        Get
            Return _DateReturn
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("DateReturn", _DateReturn, value)
        End Set
    End Property
    Private _DocumentFile As FileData
    ''' <summary>
    ''' The file is required in the next-step context unless delivery is by phone. Aggregated makes
    ''' the FileData part of this header, so XPO deletes it together with the header.
    ''' </summary>
    <RuleRequiredField("RegistryHeader.DocumentFile_If_Financial_Registry", "RegistryNextStep_Context", TargetCriteria:="DeliveryType<>'ePhone'"),
     Aggregated, ExpandObjectMembers(ExpandObjectMembers.Never)>
    Public Property DocumentFile() As FileData
        Get
            Return _DocumentFile
        End Get
        Set(ByVal value As FileData)
            SetPropertyValue(Of FileData)("DocumentFile", _DocumentFile, value)
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True. When it turns False the appearance rules lock nearly every item and hide
    ''' the row helper fields and table actions, and OnSaving stamps the server time on a new
    ''' record.
    ''' </summary>
    Private _IsEditable As Boolean = True
    Public Property IsEditable() As Boolean
        Get
            Return _IsEditable
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsEditable", _IsEditable, value)
        End Set
    End Property
    Private _IsStorno As Boolean = False
    Public Property IsStorno() As Boolean
        Get
            Return _IsStorno
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsStorno", _IsStorno, value)
        End Set
    End Property
    Private _IsTemplate As Boolean = False
    Public Property IsTemplate() As Boolean
        Get
            Return _IsTemplate
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsTemplate", _IsTemplate, value)
        End Set
    End Property
    ''' <summary>
    ''' Filled with the first workflow step by the RegistryType setter. Its StepFinancialType feeds
    ''' the appearance rules that show or hide the financial actions and row helper fields.
    ''' </summary>
    Private _CurrentWorkflowSystemSteps As WorkflowSystemSteps
    Public Property CurrentWorkflowSystemSteps() As WorkflowSystemSteps
        Get
            Return _CurrentWorkflowSystemSteps
        End Get
        Set(ByVal value As WorkflowSystemSteps)
            SetPropertyValue(Of WorkflowSystemSteps)("CurrentWorkflowSystemSteps", _CurrentWorkflowSystemSteps, value)
        End Set
    End Property
    ''' <summary>
    ''' Set automatically by OnSaving on new records when the registry type has
    ''' AutomaticSetResponsible turned on.
    ''' </summary>
    Private _HRResponsible As HRPerson
    <RuleRequiredField("RegistryHeader.HRResponsible_If_Financial_Registry", "RegistryNextStep_Context", "RegistryType.RegistryMainType = 0")>
    Public Property HRResponsible() As HRPerson
        Get
            Return _HRResponsible
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue(Of HRPerson)("HRResponsible", _HRResponsible, value)
        End Set
    End Property
    Private _UserCreated As User
    <VisibleInDetailView(False)>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property
    Private _F_DateCreated As Date
    ''' <summary>
    ''' Like the other financial dates, required only in the next-step context and only for main
    ''' type 0.
    ''' </summary>
    <RuleRequiredField("RegistryHeader.F_DateCreated_If_Financial_Registry", "RegistryNextStep_Context", targetCriteria:="RegistryType.RegistryMainType = 0")>
    Public Property F_DateCreated() As DateTime
        Get
            Return _F_DateCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("F_DateCreated", _F_DateCreated, value)
        End Set
    End Property
    Private _F_DateExecution As Date
    <RuleRequiredField("RegistryHeader.F_DateExecution_If_Financial_Registry", "RegistryNextStep_Context", TargetCriteria:="RegistryType.RegistryMainType = 0")>
    Public Property F_DateExecution() As DateTime
        Get
            Return _F_DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("F_DateExecution", _F_DateExecution, value)
            ' Outside load and save, a new execution date also becomes the VAT date, which the
            ' F_DateVAT setter passes on to each financial row. With continuous pay mode it also
            ' becomes the payment date.
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                F_DateVAT = value
                If F_PayMode = ePayMode.InContinuous Then
                    F_DatePayment = value
                End If
                'F_CurrencyRate
                If F_CurrencyName IsNot Nothing Then
                    ' A rate is looked up only for a currency other than HUF. For HUF the rate
                    ' keeps its current value, which starts at 1.
                    If F_CurrencyName.ShortName <> "HUF" Then
                        ' Only rates flagged IsMNB for this currency whose DateValid falls on or
                        ' before the execution day are fetched, newest first. With rates valid 20
                        ' days before, 5 days before and 3 days after the execution day, the query
                        ' returns the first two, and the rate from 5 days before comes first.
                        Dim t_CurrencyRates As XPCollection(Of CurrencyRate) = New XPCollection(Of CurrencyRate)(Session, CriteriaOperator.Parse("CurrencyName=? and IsMNB=True and GetDate(DateValid)<=?", F_CurrencyName, value.Date))
                        t_CurrencyRates.Sorting.Add(New SortProperty("DateValid", DevExpress.Xpo.DB.SortingDirection.Descending))

                        ' When no rate qualifies, F_CurrencyRate keeps its previous value and the
                        ' HUF amount is not recomputed.
                        If t_CurrencyRates.Count > 0 Then
                            For Each t_CurrencyRate As CurrencyRate In t_CurrencyRates
                                ' The loop looks at the newest rate only and exits after one
                                ' pass. That newest rate dated on or before the execution day
                                ' is taken. Taking a rate also recomputes
                                ' F_AmountBruttoHUF through the rate setter.
                                If t_CurrencyRate.DateValid.Date <= F_DateExecution.Date Then
                                    F_CurrencyRate = t_CurrencyRate.RateAverage
                                Else
                                End If
                                Exit For
                            Next
                        End If
                    End If
                End If
            End If
        End Set
    End Property
    Private _F_DateVAT As Date
    ''' <summary>
    ''' Immediate posting refreshes the IsVATClosed check and the financial rows as soon as the VAT
    ''' date changes.
    ''' </summary>
    <ImmediatePostData(True)>
    Public Property F_DateVAT() As DateTime
        Get
            Return _F_DateVAT
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("F_DateVAT", _F_DateVAT, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Each financial row gets the header's VAT date, and a row is touched only when
                ' its date differs. BookEntry posts each VAT row with the row's own DateVAT, so a
                ' row changed by hand after this keeps its own date.
                If Me.RegistryRowsFinancial.Count > 0 Then
                    For Each t_RRF As RegistryRowsFinancial In RegistryRowsFinancial
                        If t_RRF.DateVAT <> value Then t_RRF.DateVAT = value
                    Next
                End If
            End If
        End Set
    End Property
    Private _F_VATAvowalType As eVATAvowalType
    Public Property F_VATAvowalType() As eVATAvowalType
        Get
            Return _F_VATAvowalType
        End Get
        Set(ByVal value As eVATAvowalType)
            SetPropertyValue(Of eVATAvowalType)("F_VATAvowalType", _F_VATAvowalType, value)
        End Set
    End Property
    Private _F_DatePayment As Date
    <RuleRequiredField("RegistryHeader.F_DatePayment_If_Financial_Registry", "RegistryNextStep_Context", targetCriteria:="RegistryType.RegistryMainType = 0")>
    Public Property F_DatePayment() As DateTime
        Get
            Return _F_DatePayment
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("F_DatePayment", _F_DatePayment, value)
        End Set
    End Property
    Private _F_AmountBruttoHUF As Double
    <ImmediatePostData()>
    Public Property F_AmountBruttoHUF() As Double
        Get
            Return _F_AmountBruttoHUF
        End Get
        Set(ByVal value As Double)
            ' Both F_AmountBruttoDEV and F_CurrencyRate call this setter, so a change in either
            ' also runs the block below.
            SetPropertyValue(Of Double)("F_AmountBruttoHUF", _F_AmountBruttoHUF, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' For account registries the helper fields are refilled on each change: row_VAT
                ' gets the VAT marked DefaultForBusinnes, and row_VAT_BruttoAmount gets the whole
                ' gross HUF amount.
                If Me.RegistryType.RegistryMainType = eRegistryMainType.eAccount Then
                    row_VAT = Session.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes=True"))
                    row_VAT_BruttoAmount = value
                End If
            End If
        End Set
    End Property
    Private _F_AmountBruttoDEV As Double
    Public Property F_AmountBruttoDEV() As Double
        Get
            Return _F_AmountBruttoDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F_AmountBruttoDEV", _F_AmountBruttoDEV, value)
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                ' HUF amount = foreign amount × rate, rounded to a whole number with midpoints
                ' away from zero. For example 123.45 × 390.5 = 48207.225 gives 48207, and 2.5 × 1
                ' gives 3 where banker's rounding would give 2.
                F_AmountBruttoHUF = Math.Round(F_AmountBruttoDEV * F_CurrencyRate, 0, MidpointRounding.AwayFromZero)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The default rate of 1 makes the HUF amount equal the foreign amount until a rate is fetched.
    ''' BookEntry treats a rate of 0 as no conversion and books a foreign amount of 0.
    ''' </summary>
    Private _F_CurrencyRate As Double = 1
    <ImmediatePostData(True)>
    Public Property F_CurrencyRate() As Double
        Get
            Return _F_CurrencyRate
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("F_CurrencyRate", _F_CurrencyRate, value)
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                ' Whether the rate comes from a lookup or is typed in, the HUF amount is derived
                ' again from the foreign amount, and through the HUF setter the VAT helper fields
                ' are refreshed.
                F_AmountBruttoHUF = Math.Round(F_AmountBruttoDEV * F_CurrencyRate, 0, MidpointRounding.AwayFromZero)
            End If
        End Set
    End Property
    Private _F_CurrencyName As CurrencyName
    <RuleRequiredField("RegistryHeader.F_CurrencyName_If_Financial_Registry", "RegistryNextStep_Context", targetCriteria:="RegistryType.RegistryMainType = 0"),
     ImmediatePostData(True)>
    Public Property F_CurrencyName() As CurrencyName
        Get
            Return _F_CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            ' Choosing a currency other than HUF runs the same rate lookup as the execution-date
            ' setter, but keyed on the current F_DateExecution. If no execution date has been
            ' entered yet, its default value lies before any rate, so nothing qualifies and the
            ' rate stays as it was.
            SetPropertyValue(Of CurrencyName)("F_CurrencyName", _F_CurrencyName, value)
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                If F_CurrencyName IsNot Nothing Then
                    If F_CurrencyName.ShortName <> "HUF" Then
                        Dim t_CurrencyRates As XPCollection(Of CurrencyRate) = New XPCollection(Of CurrencyRate)(Session, CriteriaOperator.Parse("CurrencyName=? and IsMNB=True and GetDate(DateValid)<=?", F_CurrencyName, F_DateExecution.Date))
                        t_CurrencyRates.Sorting.Add(New SortProperty("DateValid", DevExpress.Xpo.DB.SortingDirection.Descending))

                        If t_CurrencyRates.Count > 0 Then
                            For Each t_CurrencyRate As CurrencyRate In t_CurrencyRates
                                If t_CurrencyRate.DateValid.Date <= F_DateExecution.Date Then
                                    F_CurrencyRate = t_CurrencyRate.RateAverage
                                Else

                                End If
                                Exit For
                            Next
                        End If
                    End If
                End If
            End If
        End Set
    End Property
    Private _F_CustomerBankAccounts As CustomerBankAccounts
    ''' <summary>
    ''' Required in the next-step context for main types 0 and 3 when pay mode is 1. The lookup
    ''' lists only the current partner's accounts, and it is hidden when pay mode is 0.
    ''' </summary>
    <RuleRequiredField("RegistryHeader.F_CustomerBankAccount_If_Financial_Registry", "RegistryNextStep_Context", targetCriteria:="RegistryType.RegistryMainType in (0,3) AND F_PayMode = 1"),
     DataSourceCriteria("Customers='@This.Customers'")>
    Public Property F_CustomerBankAccounts() As CustomerBankAccounts
        Get
            Return _F_CustomerBankAccounts
        End Get
        Set(ByVal value As CustomerBankAccounts)
            SetPropertyValue(Of CustomerBankAccounts)("F_CustomerBankAccounts", _F_CustomerBankAccounts, value)
        End Set
    End Property
    Private _F_IsImported As Boolean = False
    Public Property F_IsImported() As Boolean
        Get
            Return _F_IsImported
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("F_IsImported", _F_IsImported, value)
        End Set
    End Property
    ''' <summary>
    ''' Link to the GL header that BookEntry creates. When it is set, F_IsBookEntry is True,
    ''' BookEntryCheck refuses to book again, and BookEntry removes the old booking first.
    ''' </summary>
    Private _F_GLAccounts As GLAccounts
    Public Property F_GLAccounts() As GLAccounts
        Get
            Return _F_GLAccounts
        End Get
        Set(ByVal value As GLAccounts)
            SetPropertyValue(Of GLAccounts)("F_GLAccounts", _F_GLAccounts, value)
        End Set
    End Property
    ''' <summary>
    ''' Holds the last reason BookEntryCheck or BookEntryRemove found for not booking. It starts
    ''' empty and is limited to 255 characters.
    ''' </summary>
    Private _F_BookEntryErrorString As String = ""
    <Size(255)>
    Public Property F_BookEntryErrorString() As String
        Get
            Return _F_BookEntryErrorString
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("F_BookEntryErrorString", _F_BookEntryErrorString, value)
        End Set
    End Property
    ''' <summary>
    ''' Cleared by BookEntryRemove. The row-level ready flags are the ones BookEntryCheck reads.
    ''' </summary>
    Private _F_ReadyforBookEntry As Boolean = False
    Public Property F_ReadyforBookEntry() As Boolean
        Get
            Return _F_ReadyforBookEntry
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("F_ReadyforBookEntry", _F_ReadyforBookEntry, value)
        End Set
    End Property
    Private _F_Paymode As ePayMode = ePayMode.NotSet
    ''' <summary>
    ''' For main type 0 the next-step validation rejects NotSet, which is also the default.
    ''' </summary>
    <RuleValueComparison("RuleValue-PayMode-RegistryHeader", "RegistryNextStep_Context", ValueComparisonType.NotEquals, ePayMode.NotSet, TargetCriteria:="RegistryType.RegistryMainType=0"),
     ImmediatePostData>
    Public Property F_PayMode() As ePayMode
        Get
            Return _F_Paymode
        End Get
        Set(ByVal value As ePayMode)
            SetPropertyValue(Of ePayMode)("F_PayMode", _F_Paymode, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                ' Continuous payment takes its payment date from the stored execution date.
                If value = ePayMode.InContinuous Then
                    F_DatePayment = _F_DateExecution
                End If
                ' Cash payment sets both execution and payment dates to F_DateCreated. The
                ' execution date is assigned first, so its cascade runs too (VAT date, and a rate
                ' lookup for foreign currencies). Because the pay mode is already InCash at that
                ' point, that cascade leaves the payment date alone, and the next line sets it.
                If value = ePayMode.InCash Then
                    F_DateExecution = F_DateCreated
                    F_DatePayment = F_DateCreated
                End If
            End If
        End Set
    End Property
    Private _F_ConnectInfo As String
    <VisibleInDetailView(False)>
    Public Property F_ConnectInfo() As String
        Get
            Return _F_ConnectInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("F_ConnectInfo", _F_ConnectInfo, value)
        End Set
    End Property
    ''' <summary>
    ''' True exactly when a GL header is linked, that is, when the header has been booked.
    ''' </summary>
    Public ReadOnly Property F_IsBookEntry() As Boolean
        Get
            If _F_GLAccounts IsNot Nothing Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Non-persistent and recomputed on every read, so a value written through the setter only
    ''' reaches the backing field and the next read replaces it.
    ''' </summary>
    <NonPersistent, ImmediatePostData()>
    Public Property BruttoAmountRemaining() As Double
        Get
            Dim t_AmountMost As Double = 0
            ' Only financial rows already saved are subtracted. With a gross of 12700 and saved
            ' rows of 10000 and 1000 plus an unsaved row of 500, the result is 1700.
            For Each t_RegistryRowsFinancial As RegistryRowsFinancial In Me.RegistryRowsFinancial
                If Session.IsNewObject(t_RegistryRowsFinancial) = False Then
                    t_AmountMost += t_RegistryRowsFinancial.BruttoAmount
                End If
            Next
            _BruttoAmountRemaining = F_AmountBruttoHUF - t_AmountMost
            ' Rounded to two decimals with midpoints away from zero.
            Return Math.Round(_BruttoAmountRemaining, 2, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("BruttoAmountRemaining", _BruttoAmountRemaining, value)
        End Set
    End Property
    Dim _BruttoAmountRemaining As Double
    <NonPersistent(), ImmediatePostData()>
    Public Property NettoAmountRemaining() As Double
        Get
            ' Computes the netto still not assigned to controlling rows: gross HUF minus the VAT
            ' content of the financial rows minus the saved controlling amounts.
            Dim t_AmountMost As Double = 0
            Dim t_VAT As Double = 0
            For Each _itemRF As RegistryRowsFinancial In RegistryRowsFinancial
                If _itemRF.VAT IsNot Nothing Then
                    ' The VAT content is taken from the gross amount at the row's percent: 12700
                    ' at 27 gives 12700 / 127 × 27 = 2700. Rows with no VAT add nothing, and here
                    ' unsaved rows count too.
                    t_VAT += _itemRF.BruttoAmount / (100 + _itemRF.VAT.KeyValuePercent) * _itemRF.VAT.KeyValuePercent
                Else
                End If
            Next
            ' The VAT total is rounded to whole units before it is subtracted.
            t_VAT = Math.Round(t_VAT, 0, MidpointRounding.AwayFromZero)
            For Each t_RegistryRowsFinancialControlling As RegistryRowsFinancialControlling In Me.RegistryRowsFinancialControlling
                ' Only saved controlling rows count. With a gross of 12700, VAT of 2700 and saved
                ' controlling rows of 8000, the remainder is 2000.
                If Session.IsNewObject(t_RegistryRowsFinancialControlling) = False Then
                    t_AmountMost += t_RegistryRowsFinancialControlling.Amount
                End If
            Next
            _NettoAmountRemaining = F_AmountBruttoHUF - t_VAT - t_AmountMost
            Return Math.Round(_NettoAmountRemaining, 2, MidpointRounding.AwayFromZero)
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("NettoAmountRemaining", _NettoAmountRemaining, value)
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                If Not Me.RegistryType Is Nothing Then
                    If Me.RegistryType.RegistryMainType = eRegistryMainType.eAccount Then
                        If row_RRFC_ContractRows Is Nothing Then
                        Else
                        End If
                    End If
                End If
                value = Math.Round(value, 2, MidpointRounding.AwayFromZero)
            End If
        End Set
    End Property
    Dim _NettoAmountRemaining As Double
    <NonPersistent()>
    Public Property BruttoAmountRemainingBank() As Double
        Get
            ' Only the InTransfer pay mode computes a remainder: the gross HUF amount minus the
            ' HUF amount of each bank transfer row, saved or not, with no rounding. Every other
            ' pay mode reads 0.
            If _F_Paymode = ePayMode.InTransfer Then
                Dim t_AmountMost As Double = 0
                For Each t_RegistryBankTransfer As RegistryBankTransfer In Me.RegistryBankTransfer
                    t_AmountMost += t_RegistryBankTransfer.AmountHUF
                Next
                _BruttoAmountRemainingBank = F_AmountBruttoHUF - t_AmountMost
                Return _BruttoAmountRemainingBank
            Else
                Return 0
            End If
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("BruttoAmountRemainingBank", _BruttoAmountRemainingBank, value)
        End Set
    End Property
    Dim _BruttoAmountRemainingBank As Double = 0
    Private _CauseOfRefuse As String
    Public Property CauseOfRefuse() As String
        Get
            Return _CauseOfRefuse
        End Get
        Set(ByVal value As String)
            SetPropertyValue("CauseOfRefuse", _CauseOfRefuse, value)
        End Set
    End Property
    Private _CRM_Opportunities As CRM_Opportunities
    ''' <summary>
    ''' The lookup lists only opportunities of the same company and partner as this header.
    ''' </summary>
    <DataSourceCriteria("CustomersFrom='@This.CustomersFrom' and Customers='@This.Customers'")>
    Public Property CRM_Opportunities() As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set(ByVal value As CRM_Opportunities)
            SetPropertyValue("CRM_Opportunities", _CRM_Opportunities, value)
        End Set
    End Property
    ' Utils Property for Bank Import Begin ------
    Public ReadOnly Property HasTransferedBank() As Boolean
        Get
            ' Any bank transfer with a non-empty BankSavedFileName makes this True, and a Nothing
            ' file name counts as empty in Visual Basic. While the session is loading or saving it
            ' reads False. An appearance rule uses it to lock the partner, amount, currency and
            ' payment fields.
            Dim t_ReturnValue As Boolean = False
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Me.RegistryBankTransfer.Count > 0 Then
                    For Each t_RBT As RegistryBankTransfer In Me.RegistryBankTransfer
                        If t_RBT.BankSavedFileName <> "" Then
                            t_ReturnValue = True
                        End If
                    Next
                End If
            End If
            Return t_ReturnValue
        End Get
    End Property
    ' Utils Property for Bank Import end   ------
    'Combine NyKKsz - Customerfrom - Customers
    <VisibleInDetailView(False)>
    Public ReadOnly Property DisplayName() As String
        Get
            ' Gives type short name, registry number and partner full name joined by ", ". If any
            ' one of the three is missing it gives "". Because it is the DefaultProperty, this is
            ' the text lookups show.
            If Not Me.RegistryType Is Nothing And Not RegistryNumber Is Nothing And Not Me.Customers Is Nothing Then
                Return Me.RegistryType.ShortName + ", " + RegistryNumber + ", " + Me.Customers.FullName
            Else
                Return ""
            End If
        End Get
    End Property
    ' Nem persistent
    Private _row_VAT As VAT
    ''' <summary>
    ''' Non-persistent helper inputs for entering a VAT row on the header. The F_AmountBruttoHUF
    ''' setter prefills them for account registries, and the appearance rules show them only on
    ''' editable headers at a matching workflow step.
    ''' </summary>
    <NonPersistent>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property row_VAT() As VAT
        Get
            Return _row_VAT
        End Get
        Set(value As VAT)
            SetPropertyValue("row_VAT", _row_VAT, value)
        End Set
    End Property
    Private _row_VAT_BruttoAmount As Double
    <NonPersistent>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property row_VAT_BruttoAmount() As Double
        Get
            Return _row_VAT_BruttoAmount
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("row_VAT_BruttoAmount", _row_VAT_BruttoAmount, value)
        End Set
    End Property
    ' Nem persistent
    Private _row_RRFC_Controlling As Controlling
    ''' <summary>
    ''' The row_RRFC helper fields hold the draft of one controlling row. Their required rules run
    ''' only when the named action contexts are validated, and only when the type's Rule5DMatrix
    ''' flag for that dimension is set, so Save never checks them.
    ''' </summary>
    <NonPersistent>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <RuleRequiredField("RegistryHeader-row_RRFC_Controlling", "aToTable_RRFC_Contexts", TargetCriteria:="RegistryType.Rule5DMatrix.RequireControlling")>
    <RuleRequiredField("RegistryHeader-row_RRFC_Controlling_T", "aToTable_RRFC_With_TContract_Contexts", TargetCriteria:="RegistryType.Rule5DMatrix.RequireControlling")>
    Public Property row_RRFC_Controlling() As Controlling
        Get
            Return _row_RRFC_Controlling
        End Get
        Set(value As Controlling)
            SetPropertyValue(Of Controlling)("row_RRFC_Controlling", _row_RRFC_Controlling, value)
        End Set
    End Property
    Private _row_RRFC_CostPlace As CostPlace
    <NonPersistent>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <RuleRequiredField("RegistryHeader-row_RRFC_CostPlace", "aToTable_RRFC_Contexts", TargetCriteria:="RegistryType.Rule5DMatrix.RequireCostPlace")>
    <RuleRequiredField("RegistryHeader-row_RRFC_CostPlace_T", "aToTable_RRFC_With_TContract_Contexts", TargetCriteria:="RegistryType.Rule5DMatrix.RequireCostPlace")>
    Public Property row_RRFC_CostPlace() As CostPlace
        Get
            Return _row_RRFC_CostPlace
        End Get
        Set(value As CostPlace)
            SetPropertyValue(Of CostPlace)("row_RRFC_CostPlace", _row_RRFC_CostPlace, value)
        End Set
    End Property
    Private _row_RRFC_CostHolder As CostHolder
    <NonPersistent>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <RuleRequiredField("RegistryHeader-row_RRFC_CostHolder", "aToTable_RRFC_Contexts", TargetCriteria:="RegistryType.Rule5DMatrix.RequireCostHolder")>
    <RuleRequiredField("RegistryHeader-row_RRFC_CostHolder_T", "aToTable_RRFC_With_TContract_Contexts", TargetCriteria:="RegistryType.Rule5DMatrix.RequireCostHolder")>
    Public Property row_RRFC_CostHolder() As CostHolder
        Get
            Return _row_RRFC_CostHolder
        End Get
        Set(value As CostHolder)
            SetPropertyValue(Of CostHolder)("row_RRFC_CostHolder", _row_RRFC_CostHolder, value)
        End Set
    End Property
    Private _row_RRFC_JobNumberObjects As JobNumberObjects
    <NonPersistent>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <RuleRequiredField("RegistryHeader-row_RRFC_JobNumberObjects", "aToTable_RRFC_RegistryTask_Contexts", TargetCriteria:="RegistryType.Rule5DMatrix.RequireJobNumberObjects")>
    <RuleRequiredField("RegistryHeader-row_RRFC_JobNumberObjects_T", "aToTable_RRFC_With_TContract_RegistryTask_Contexts", TargetCriteria:="RegistryType.Rule5DMatrix.RequireJobNumberObjects")>
    Public Property row_RRFC_JobNumberObjects() As JobNumberObjects
        Get
            Return _row_RRFC_JobNumberObjects
        End Get
        Set(value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("row_RRFC_JobNumberObjects", _row_RRFC_JobNumberObjects, value)
        End Set
    End Property
    Private _row_RRFC_UniqueObjects As UniqueObjects
    <NonPersistent>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <RuleRequiredField("RegistryHeader-row_RRFC_UniqueObjects", "aToTable_RRFC_RegistryTask_Contexts", TargetCriteria:="RegistryType.Rule5DMatrix.RequireUniqueObjects")>
    <RuleRequiredField("RegistryHeader-row_RRFC_UniqueObjects_T", "aToTable_RRFC_With_TContract_RegistryTask_Contexts", TargetCriteria:="RegistryType.Rule5DMatrix.RequireUniqueObjects")>
    Public Property row_RRFC_UniqueObjects() As UniqueObjects
        Get
            Return _row_RRFC_UniqueObjects
        End Get
        Set(value As UniqueObjects)
            SetPropertyValue(Of UniqueObjects)("row_RRFC_UniqueObjects", _row_RRFC_UniqueObjects, value)
        End Set
    End Property
    Private _row_RRFC_Note As String
    <NonPersistent>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property row_RRFC_Note() As String
        Get
            Return _row_RRFC_Note
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("row_RRFC_Note", _row_RRFC_Note, value)
        End Set
    End Property
    Private _row_RRFC_Amount As Double
    <NonPersistent>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property row_RRFC_Amount() As Double
        Get
            Return _row_RRFC_Amount
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("row_RRFC_Amount", _row_RRFC_Amount, value)
        End Set
    End Property
    Private _row_RRFC_ContractRows As ContractRows
    <NonPersistent>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <RuleRequiredField("RegistryHeader-row_RRFC_ContractRows", "aToTable_RRFC_Contexts"),
     DataSourceCriteria("Contracts.ContractTemplate.PartnerType=1 and Contracts.Customers='@This.Customers' and Contracts.CustomersFrom ='@This.CustomersFrom' AND Contracts.ContractTemplate.IsTechnical=False AND (Contracts.State = 1 OR Contracts.State = 2) and IsNull(RegistryRowsFinancialControlling)=True and Contracts.CurrencyName.ShortName='@This.F_CurrencyName.ShortName'"),
    ImmediatePostData>
    Public Property row_RRFC_ContractRows() As ContractRows
        Get
            Return _row_RRFC_ContractRows
        End Get
        Set(ByVal value As ContractRows)
            SetPropertyValue(Of ContractRows)("row_RRFC_ContractRows", _row_RRFC_ContractRows, value)
            ' Choosing a contract row copies its controlling, unique object, note, cost holder,
            ' cost place and job number into the draft fields. Setting the row to Nothing leaves
            ' the earlier copies in place.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If value IsNot Nothing Then
                    row_RRFC_Controlling = value.Controlling
                    row_RRFC_UniqueObjects = value.UniqueObjects
                    row_RRFC_Note = value.Description
                    row_RRFC_CostHolder = value.CostHolder
                    row_RRFC_CostPlace = value.CostPlace
                    row_RRFC_JobNumberObjects = value.JobNumberObjects
                    ' For a foreign currency the draft amount is the contract's foreign netto
                    ' price times the header rate, rounded to whole HUF: 100.5 × 400 gives 40200.
                    ' For HUF the HUF netto price is used as it is.
                    If F_CurrencyName.ShortName <> "HUF" Then
                        row_RRFC_Amount = Math.Round(value.NettoPriceDEV * F_CurrencyRate, 0, MidpointRounding.AwayFromZero)
                    Else
                        row_RRFC_Amount = value.NettoPriceHUF
                    End If
                End If
            End If
        End Set
    End Property
    <VisibleInListView(False), VisibleInLookupListView(False), VisibleInDetailView(False)>
    Public ReadOnly Property IsVATClosed() As Boolean
        Get
            ' True only when company and type are both set, the main type is account, invoice
            ' advance or invoice final, and a VAT report for that company is closed and covers the
            ' F_DateVAT day. The Save rule on the class then blocks saving.
            Dim t_Retval As Boolean = False
            If Not Me.CustomersFrom Is Nothing Then
                If Not Me.RegistryType Is Nothing Then
                    Select Case Me.RegistryType.RegistryMainType
                        Case eRegistryMainType.eAccount, eRegistryMainType.eInvoiceAdvance, eRegistryMainType.eInvoiceFinal
                            Dim t_VatReport As VATReport = Session.FindObject(Of VATReport)(CriteriaOperator.Parse("GetDate(DateFrom)<=? and GetDate(DateTo)>=? and CustomersFrom=? and Closed=True", F_DateVAT.Date, F_DateVAT.Date, Me.CustomersFrom))
                            If Not t_VatReport Is Nothing Then
                                t_Retval = t_VatReport.Closed
                            End If
                    End Select
                End If
            End If
            Return t_Retval
        End Get
    End Property

    ''' <summary>
    ''' Rögzítés
    ''' </summary>
    ''' <param name="_p_RegistryHeader">Objektum</param>
    ''' <param name="_uow">Alapértelmezett UnitOfWork</param>
    ''' <remarks></remarks>
    Sub BookEntryRemove(_p_RegistryHeader As RegistryHeader, _uow As UnitOfWork, Optional _WithCommit As Boolean = False, Optional _KeepReady As Boolean = False)
        ' _p_RegistryHeader, az aktuális rekord lesz, amire szükségünk van.
        Dim t_RegistryHeader As RegistryHeader = _uow.GetObjectByKey(Of RegistryHeader)(_p_RegistryHeader.Oid)

        'Kontrolling BEGIN
        Dim t_ChartOfAccountsYear As ChartOfAccountsYear = _uow.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", t_RegistryHeader.F_DateExecution.Year))
        ' In a closed year nothing is deleted; only the error string, which names the year, is
        ' saved. The UnitOfWork is committed only when _WithCommit is set.
        If t_ChartOfAccountsYear.IsClosed = True Then
            t_RegistryHeader.F_BookEntryErrorString = String.Format("Zárolt főkönyvi év ! {0}", t_RegistryHeader.F_DateExecution.Year.ToString())
            t_RegistryHeader.Save()
            If _WithCommit Then
                _uow.CommitTransaction()
            End If
        Else
            ' Töröljük a Főkönyvi sorokat
            Dim t_GLRows As XPCollection(Of GLRows) = New XPCollection(Of GLRows)(_uow, CriteriaOperator.Parse("GLHeader.Oid=?", t_RegistryHeader.F_GLAccounts.Oid))
            ' The GL rows are deleted before their header, and both are found by the header's Oid.
            _uow.Delete(t_GLRows)
            ' Töröljük a Főkönyvi fejet
            Dim t_GLHeader As XPCollection(Of GLAccounts) = New XPCollection(Of GLAccounts)(_uow, CriteriaOperator.Parse("Oid=?", t_RegistryHeader.F_GLAccounts.Oid))
            _uow.Delete(t_GLHeader)
            ' Üresítjük a mezőket
            t_RegistryHeader.F_GLAccounts = Nothing
            ' After the link is cleared the header counts as unbooked again. Unless _KeepReady is
            ' set, each financial and controlling row also loses its ready flag, so it must be
            ' marked ready again before BookEntryCheck passes.
            t_RegistryHeader.F_ReadyforBookEntry = False
            Dim t_RegistryRowsFinancial As RegistryRowsFinancial
            Dim t_RegistryRowsFinancialControlling As RegistryRowsFinancialControlling
            For Each t_RegistryRowsFinancial In t_RegistryHeader.RegistryRowsFinancial
                If _KeepReady = False Then
                    t_RegistryRowsFinancial.F_ReadyforBookEntryRows = False
                End If
            Next
            For Each t_RegistryRowsFinancialControlling In t_RegistryHeader.RegistryRowsFinancialControlling
                If _KeepReady = False Then
                    t_RegistryRowsFinancialControlling.F_ReadyforBookEntryRows = False
                End If
            Next
            If _WithCommit = True Then
                _uow.CommitChanges()
            End If
        End If
        'Kontrolling END

    End Sub

    ''' <summary>
    ''' Főkönyvi rögzítés
    ''' </summary>
    ''' <param name="_p_BookEntryMode">Fkjöveg</param>
    ''' <param name="_p_RegistryHeader">Objektum</param>
    ''' <param name="_uow">Alapértelmezett UnitOfWork</param>
    ''' <remarks></remarks>
    Sub BookEntry(_p_BookEntryMode As Long, _p_RegistryHeader As RegistryHeader, _uow As UnitOfWork, Optional _WithCommit As Boolean = False)
        ' A Nothing header ends the call with no change.
        If _p_RegistryHeader Is Nothing Then
            Exit Sub
        End If
        ' _p_RegistryHeader, az aktuális rekord lesz, amire szükségünk van.
        Dim t_RegistryHeader As RegistryHeader = _uow.GetObjectByKey(Of RegistryHeader)(_p_RegistryHeader.Oid)
        ' Töröljük az eddigi főkönyvi elemeket
        If Not t_RegistryHeader.F_GLAccounts Is Nothing Then
            ' Any earlier booking is removed first, with no commit and with the row ready flags
            ' cleared, so at most one GL header stays linked to the header.
            BookEntryRemove(t_RegistryHeader, _uow, False, False)
        End If
        ' BookEntryCheck may have already saved an error string and committed the UnitOfWork's
        ' transaction before it returns False.
        If BookEntryCheck(_p_BookEntryMode, t_RegistryHeader, _uow, _WithCommit) = False Then
            Exit Sub
        End If
        ' Mode 0 builds the booking. Mode 1 and any other value create no GL data, though the
        ' final commit still runs when requested.
        If _p_BookEntryMode = 0 Then
            Dim t_GLAccounts As New GLAccounts(_uow)
            t_GLAccounts.AmountDEVBrutto = t_RegistryHeader.F_AmountBruttoDEV
            t_GLAccounts.AmountHUFBrutto = t_RegistryHeader.F_AmountBruttoHUF
            t_GLAccounts.ImportedRegistryHeader = t_RegistryHeader
            t_GLAccounts.Customers = t_RegistryHeader.Customers

            'ePartnerType beállítása, a chartofaccount is ehhez 
            Dim t_chartofaccounts As ChartOfAccounts                '3 vagy 9-es {4-es ha Nincs áfa!}
            Dim t_chartofaccountspartner As ChartOfAccounts         '4 vagy 8-as


            ' The registry direction sets the partner type and one side of the posting. Output
            ' registries fill the partner-side account from the partner's GL parameters in out
            ' mode; input registries fill the other account in in mode. The controlling loop below
            ' fills the opposite side row by row.
            If t_RegistryHeader.RegistryType.RegistryDirection = eRegistryDirection.eOutput Then
                t_GLAccounts.PartnerType = ePartnerType.eReceivables
                t_chartofaccountspartner = t_RegistryHeader.Customers.CustomersGLParameters.GetChartOfAccounts(t_RegistryHeader.F_DateExecution.Year, eVATMode.eOut)
            Else
                t_GLAccounts.PartnerType = ePartnerType.ePayabels
                t_chartofaccounts = t_RegistryHeader.Customers.CustomersGLParameters.GetChartOfAccounts(t_RegistryHeader.F_DateExecution.Year, eVATMode.eIn)
            End If
            t_GLAccounts.CurrencyName = t_RegistryHeader.F_CurrencyName
            t_GLAccounts.CurrencyRate = t_RegistryHeader.F_CurrencyRate
            t_GLAccounts.CustomersFrom = t_RegistryHeader.CustomersFrom
            t_GLAccounts.DateCreated = t_RegistryHeader.F_DateCreated.Date
            t_GLAccounts.DateExecution = t_RegistryHeader.F_DateExecution.Date
            ' The True argument is XPO's selectDeleted flag, so a payment option marked as deleted
            ' can still match the pay mode.
            t_GLAccounts.PaymentOption = _uow.FindObject(Of PaymentOption)(CriteriaOperator.Parse("PayMode=?", t_RegistryHeader.F_PayMode), True)
            t_GLAccounts.DatePayment = t_RegistryHeader.F_DatePayment.Date
            t_GLAccounts.DocumentFile = t_RegistryHeader.DocumentFile
            t_GLAccounts.DocumentNumber = t_RegistryHeader.DocumentNumber
            t_GLAccounts.ConnectInfo = t_RegistryHeader.F_ConnectInfo
            t_GLAccounts.IsEditable = False
            t_GLAccounts.IsStorno = False
            t_GLAccounts.NoteHeader = t_RegistryHeader.ShortName
            t_GLAccounts.RegistryNumber = t_RegistryHeader.RegistryNumber
            ' The GL header is saved and linked to the registry before any row is created, so
            ' every row can point to it and the registry counts as booked.
            t_GLAccounts.Save()
            t_RegistryHeader.F_GLAccounts = t_GLAccounts
            t_RegistryHeader.Save()
            Dim t_Geology As GLRows
            ' One group Guid is made per booking and passed to each controlling and VAT row, so
            ' all rows from one call share it.
            Dim t_GLAccountingGroupControlling_cpy As Guid = Guid.NewGuid()
            For Each t_RegistryRowsFinancialControlling As RegistryRowsFinancialControlling In t_RegistryHeader.RegistryRowsFinancialControlling
                t_Geology = New GLRows(_uow)

                ' A controlling row with no execution date of its own uses the header's execution
                ' date.
                If t_RegistryRowsFinancialControlling.DateExecution = Nothing Then
                    t_Geology.DateExecution = t_RegistryRowsFinancialControlling.RegistryHeader.F_DateExecution
                Else
                    t_Geology.DateExecution = t_RegistryRowsFinancialControlling.DateExecution
                End If

                t_Geology.RegistryRowsFinancialControlling = t_RegistryRowsFinancialControlling
                'Ha a RRFC-nek nincs Számlaszáma, akkor vegyük a Controllingtól! 
                If t_RegistryRowsFinancialControlling.ChartOfAccounts Is Nothing Then
                    If t_RegistryHeader.RegistryType.RegistryDirection = eRegistryDirection.eOutput Then
                        t_chartofaccounts = t_RegistryRowsFinancialControlling.Controlling.GetChartOfAccounts(t_RegistryHeader.F_DateExecution.Year, False)
                    Else
                        If t_RegistryRowsFinancialControlling.IsReInvoice Then
                            t_chartofaccountspartner = t_RegistryRowsFinancialControlling.Controlling.GetChartOfAccounts(t_RegistryHeader.F_DateExecution.Year, True)
                        Else
                            t_chartofaccountspartner = t_RegistryRowsFinancialControlling.Controlling.GetChartOfAccounts(t_RegistryHeader.F_DateExecution.Year, False)
                        End If

                    End If
                Else
                    If t_RegistryHeader.RegistryType.RegistryDirection = eRegistryDirection.eOutput Then
                        t_chartofaccounts = t_RegistryRowsFinancialControlling.ChartOfAccounts
                    Else
                        t_chartofaccountspartner = t_RegistryRowsFinancialControlling.ChartOfAccounts
                    End If
                End If

                'Ha nem HUF, akkor számoljon át devizáról HUF-re!

                If t_RegistryRowsFinancialControlling.RegistryHeader.F_CurrencyName.ShortName = "HUF" Then
                    t_Geology.AddGLRows(t_GLAccounts, t_chartofaccountspartner, t_chartofaccounts, 0, t_RegistryRowsFinancialControlling.Amount, Nothing, t_RegistryHeader.Customers, t_RegistryHeader.F_DateVAT, Nothing, t_RegistryRowsFinancialControlling.Note, t_RegistryRowsFinancialControlling.UniqueObjects, t_RegistryRowsFinancialControlling.Controlling, t_RegistryRowsFinancialControlling.JobNumberObjects, t_RegistryRowsFinancialControlling.CostPlace, t_RegistryRowsFinancialControlling.CostHolder, t_RegistryHeader.F_ConnectInfo, eGLRowsTypeVAT.eNettoRow, t_GLAccountingGroupControlling_cpy, eTransactionType.eNotSet, eCashType.ePartner, ePartnerType.ePayabels)
                Else
                    If t_RegistryRowsFinancialControlling.RegistryHeader.F_CurrencyRate = 0 Then
                        t_Geology.AddGLRows(t_GLAccounts, t_chartofaccountspartner, t_chartofaccounts, 0, t_RegistryRowsFinancialControlling.Amount, Nothing, t_RegistryHeader.Customers, t_RegistryHeader.F_DateVAT, Nothing, t_RegistryRowsFinancialControlling.Note, t_RegistryRowsFinancialControlling.UniqueObjects, t_RegistryRowsFinancialControlling.Controlling, t_RegistryRowsFinancialControlling.JobNumberObjects, t_RegistryRowsFinancialControlling.CostPlace, t_RegistryRowsFinancialControlling.CostHolder, t_RegistryHeader.F_ConnectInfo, eGLRowsTypeVAT.eNettoRow, t_GLAccountingGroupControlling_cpy, eTransactionType.eNotSet, eCashType.ePartner, ePartnerType.ePayabels)
                    Else
                        t_Geology.AddGLRows(t_GLAccounts, t_chartofaccountspartner, t_chartofaccounts, (t_RegistryRowsFinancialControlling.Amount / t_RegistryRowsFinancialControlling.RegistryHeader.F_CurrencyRate), t_RegistryRowsFinancialControlling.Amount, Nothing, t_RegistryHeader.Customers, t_RegistryHeader.F_DateVAT, Nothing, t_RegistryRowsFinancialControlling.Note, t_RegistryRowsFinancialControlling.UniqueObjects, t_RegistryRowsFinancialControlling.Controlling, t_RegistryRowsFinancialControlling.JobNumberObjects, t_RegistryRowsFinancialControlling.CostPlace, t_RegistryRowsFinancialControlling.CostHolder, t_RegistryHeader.F_ConnectInfo, eGLRowsTypeVAT.eNettoRow, t_GLAccountingGroupControlling_cpy, eTransactionType.eNotSet, eCashType.ePartner, ePartnerType.ePayabels)
                    End If

                End If
            Next
            ' ÁFA
            For Each t_RegistryRowsFinancial As RegistryRowsFinancial In t_RegistryHeader.RegistryRowsFinancial
                ' The foreign VAT amount stays 0 for HUF or a rate of 0. Otherwise it is the row's
                ' VAT amount divided by the rate and rounded to two decimals: 2700 / 390 = 6.923…
                ' gives 6.92.
                Dim t_VATAmount As Double = 0
                If t_RegistryRowsFinancial.RegistryHeader.F_CurrencyRate = 0 Then
                Else
                    If t_RegistryRowsFinancial.RegistryHeader.F_CurrencyName.ShortName <> "HUF" Then
                        'ÁFA ide-oda átszámolása
                        t_VATAmount = Math.Round(t_RegistryRowsFinancial.VATAmount / t_RegistryRowsFinancial.RegistryHeader.F_CurrencyRate, 2, MidpointRounding.AwayFromZero)
                    End If
                End If
                ' For an inverse VAT key, one row is posted between the VAT's in and out accounts.
                ' Its HUF amount is the netto times InversKeyValue, rounded to a whole number, and
                ' its foreign amount is 0.
                If t_RegistryRowsFinancial.VAT.InversState = True Then
                    ' Inverz ÁFA esetén csak a Kontrollszámos soron lévő ÁFA kulcsból számolunk egy adóalapot, ami ugyanez, mint ami a nettó, de ÁFA is szerepel a kiállított számlán!!
                    'Nem kell az ÁFA értéket a számlán felül rögzíteni!
                    t_Geology = New GLRows(_uow)
                    t_Geology.AddGLRows(t_GLAccounts, t_RegistryRowsFinancial.VAT.GetChartOfAccounts(t_RegistryHeader.F_DateExecution.Year, eVATMode.eIn), t_RegistryRowsFinancial.VAT.GetChartOfAccounts(t_RegistryHeader.F_DateExecution.Year, eVATMode.eOut), 0, Math.Round(t_RegistryRowsFinancial.NettoAmount * t_RegistryRowsFinancial.VAT.InversKeyValue, 0, MidpointRounding.AwayFromZero), Nothing, t_RegistryHeader.Customers, t_RegistryRowsFinancial.DateVAT, t_RegistryRowsFinancial.VAT, t_RegistryRowsFinancial.Note, Nothing, Nothing, Nothing, Nothing, Nothing, t_RegistryHeader.F_ConnectInfo, eGLRowsTypeVAT.eVATRow, t_GLAccountingGroupControlling_cpy, eTransactionType.eNotSet, eCashType.ePartner, ePartnerType.ePayabels)
                    t_Geology = New GLRows(_uow)
                Else
                    'Ha belföldi áfás sor
                    t_Geology = New GLRows(_uow)

                    ' ÁFA kiírás a Partnerekkel ellenkező oldalra!
                    If t_RegistryHeader.RegistryType.RegistryDirection = eRegistryDirection.eOutput Then
                        ' Here both accounts are set again from the partner's GL parameters and
                        ' the VAT key, using out mode for output registries and in mode for input
                        ' registries. The VAT row therefore never uses accounts left over from the
                        ' controlling loop.
                        t_chartofaccountspartner = t_RegistryHeader.Customers.CustomersGLParameters.GetChartOfAccounts(t_RegistryHeader.F_DateExecution.Year, eVATMode.eOut)
                        t_chartofaccounts = t_RegistryRowsFinancial.VAT.GetChartOfAccounts(t_RegistryHeader.F_DateExecution.Year, eVATMode.eOut)
                    Else
                        t_chartofaccountspartner = t_RegistryRowsFinancial.VAT.GetChartOfAccounts(t_RegistryHeader.F_DateExecution.Year, eVATMode.eIn)
                        t_chartofaccounts = t_RegistryHeader.Customers.CustomersGLParameters.GetChartOfAccounts(t_RegistryHeader.F_DateExecution.Year, eVATMode.eIn)
                    End If

                    t_Geology.AddGLRows(t_GLAccounts, t_chartofaccountspartner, t_chartofaccounts, t_VATAmount, t_RegistryRowsFinancial.VATAmount, Nothing, t_RegistryHeader.Customers, t_RegistryRowsFinancial.DateVAT, t_RegistryRowsFinancial.VAT, t_RegistryRowsFinancial.Note, Nothing, Nothing, Nothing, Nothing, Nothing, t_RegistryHeader.F_ConnectInfo, eGLRowsTypeVAT.eVATRow, t_GLAccountingGroupControlling_cpy, eTransactionType.eNotSet, eCashType.ePartner, ePartnerType.ePayabels)

                End If

            Next
        ElseIf _p_BookEntryMode = 1 Then
        End If
        ' Without _WithCommit the caller has to commit the UnitOfWork for the GL header and rows
        ' to be stored.
        If _WithCommit = True Then
            _uow.CommitChanges()
        End If
    End Sub

    ''' <summary>
    ''' Könyvelhetőség check
    ''' </summary>
    ''' <param name="_BookEntryMode">Főkönyvi mód</param>
    ''' <param name="_RegistryHeader">Objektum</param>
    ''' <param name="_uow">Alapértelmezett UnitOfWork</param>
    ''' <param name="WithCommit">Azonnali rögzítés</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function BookEntryCheck(_BookEntryMode As Long, _RegistryHeader As RegistryHeader, _uow As UnitOfWork, Optional WithCommit As Boolean = False)
        'Kontrolling BEGIN
        Dim t_ChartOfAccountsYear As ChartOfAccountsYear = _uow.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", _RegistryHeader.F_DateExecution.Year))
        ' Callers must make sure a ChartOfAccountsYear exists for the execution year, since its
        ' IsClosed flag is read directly.
        If t_ChartOfAccountsYear.IsClosed = True Then
            _RegistryHeader.F_BookEntryErrorString = String.Format("Zárolt főkönyvi év ! {0}", _RegistryHeader.F_DateExecution.Year.ToString())
            _RegistryHeader.Save()
            _uow.CommitTransaction()
            Return False
        Else
            Dim t_RegistryRowsFinancialControlling As RegistryRowsFinancialControlling
            Dim t_RegistryRowsFinancial As RegistryRowsFinancial
            Dim t_Finished As Boolean = False
            ' The open tasks are fetched before the checks; tasks with status 4 are left out and
            ' do not block booking.
            Dim t_TaskCriteria As XPCollection(Of RegistryTasks) = New XPCollection(Of RegistryTasks)(_uow, CriteriaOperator.Parse("RegistryHeader=? and Status<>4", _RegistryHeader))

            ' An already linked GL header blocks a second booking. BookEntry avoids this by
            ' calling BookEntryRemove first.
            If Not _RegistryHeader.F_GLAccounts Is Nothing Then
                _RegistryHeader._F_BookEntryErrorString = String.Format("Könyvelve")
                _RegistryHeader.Save()
                _uow.CommitTransaction()
                Return False
            End If
            For Each t_RegistryRowsFinancialControlling In _RegistryHeader.RegistryRowsFinancialControlling
                ' The flag is set inside the loop, so it ends True only when the header has at
                ' least one controlling row.
                t_Finished = True
                If t_RegistryRowsFinancialControlling.Controlling Is Nothing Then
                    _RegistryHeader._F_BookEntryErrorString = String.Format("Nincs kontrollszám {0}", t_RegistryRowsFinancialControlling.Note)
                    _RegistryHeader.Save()
                    _uow.CommitTransaction()
                    Return False
                End If
                ' This is the same year lookup, with the row's IsReInvoice flag, that BookEntry
                ' uses for input registries, so a missing account stops the booking here rather
                ' than producing a row with no account.
                If t_RegistryRowsFinancialControlling.Controlling.GetChartOfAccounts(_RegistryHeader.F_DateExecution.Year, t_RegistryRowsFinancialControlling.IsReInvoice) Is Nothing Then
                    _RegistryHeader._F_BookEntryErrorString = String.Format("Nincs fk. számla száma {0}", t_RegistryRowsFinancialControlling.Controlling.Name)
                    _RegistryHeader.Save()
                    _uow.CommitTransaction()
                    Return False
                End If
                If t_RegistryRowsFinancialControlling.F_ReadyforBookEntryRows = False Then
                    _RegistryHeader._F_BookEntryErrorString = String.Format("Nem könyvelhetõ minden nettó sora !")
                    _RegistryHeader.Save()
                    _uow.CommitTransaction()
                    Return False
                End If
            Next
            If t_Finished = False Then
                _RegistryHeader._F_BookEntryErrorString = String.Format("Nincs teljesítési igazolási sor !")
                _RegistryHeader.Save()
                _uow.CommitTransaction()
                Return False
            End If
            ' Every financial (VAT) row must be marked ready too.
            For Each t_RegistryRowsFinancial In _RegistryHeader.RegistryRowsFinancial
                If t_RegistryRowsFinancial.F_ReadyforBookEntryRows = False Then
                    _RegistryHeader._F_BookEntryErrorString = String.Format("Nem könyvelhető minden ÁFA sora !")
                    _RegistryHeader.Save()
                    _uow.CommitTransaction()
                    Return False
                End If
            Next
            ' Feladatok vizsgálata Exporthoz
            Dim t_RegistryTask As RegistryTasks
            For Each t_RegistryTask In t_TaskCriteria
                ' Each task that is still open must be at a workflow step flagged
                ' IsReadyForImport.
                If Not t_RegistryTask.CurrentWorkflowSystemSteps.IsReadyForImport Then
                    _RegistryHeader._F_BookEntryErrorString = String.Format("Nem a lekönyvelhető lépésen van a feladat !")
                    _RegistryHeader.Save()
                    _uow.CommitTransaction()
                    Return False
                End If
            Next
            'Kontrolling END
            Return True
        End If
    End Function

    ''' <summary>
    ''' Sor értékek újraszámolása
    ''' </summary>
    ''' <param name="_ocur">ObjectSpace</param>
    ''' <param name="_RegistryHeader">Aktuális objektum</param>
    ''' <remarks></remarks>
    Sub RecalculateVAT(_ocur As DevExpress.ExpressApp.Xpo.XPObjectSpace, _RegistryHeader As RegistryHeader)
        Dim t_RRFNettoAmount As Double = 0
        Dim t_RRFCAmount As Double = 0
        Dim t_Abs As Double = 0
        For Each itemRF As RegistryRowsFinancial In _RegistryHeader.RegistryRowsFinancial
            t_RRFNettoAmount += itemRF.NettoAmount
        Next
        For Each itemRFC As RegistryRowsFinancialControlling In _RegistryHeader.RegistryRowsFinancialControlling
            t_RRFCAmount += itemRFC.Amount
        Next
        ' Nothing changes when the totals already match.
        t_Abs = t_RRFNettoAmount - t_RRFCAmount
        If t_Abs <> 0 Then
            For Each itemRFC As RegistryRowsFinancialControlling In _RegistryHeader.RegistryRowsFinancialControlling
                ' Each amount is scaled by netto total ÷ controlling total and rounded to whole
                ' units. With a netto of 10000 and rows of 3000 and 4000, the factor is 10000 /
                ' 7000, giving 4286 and 5714, which add up to 10000.
                itemRFC.Amount = Math.Round(itemRFC.Amount * (t_RRFNettoAmount / t_RRFCAmount), 0, MidpointRounding.AwayFromZero)
                ' A linked contract row gets the new amount as its HUF netto price. For a foreign
                ' contract, the foreign price becomes HUF ÷ header rate, and it is left unchanged
                ' when the rate is 0.
                If itemRFC.ContractRows IsNot Nothing Then
                    If itemRFC.ContractRows.CurrencyName.ShortName = "HUF" Then
                        itemRFC.ContractRows.NettoPriceHUF = itemRFC.Amount
                    Else
                        itemRFC.ContractRows.NettoPriceHUF = itemRFC.Amount
                        If Not _RegistryHeader.F_CurrencyRate = 0 Then itemRFC.ContractRows.NettoPriceDEV = itemRFC.ContractRows.NettoPriceHUF / _RegistryHeader.F_CurrencyRate
                    End If
                End If
            Next
            ' Both totals are summed again to find the difference rounding left behind.
            t_RRFNettoAmount = 0
            t_RRFCAmount = 0
            For Each itemRF As RegistryRowsFinancial In _RegistryHeader.RegistryRowsFinancial
                t_RRFNettoAmount += itemRF.NettoAmount
            Next
            For Each itemRFC As RegistryRowsFinancialControlling In _RegistryHeader.RegistryRowsFinancialControlling
                t_RRFCAmount += itemRFC.Amount
            Next
            t_Abs = t_RRFNettoAmount - t_RRFCAmount
            ' With a netto of 10000 and three rows of 1000, each becomes 3333, leaving a
            ' difference of 1. That 1 is added to the first row in ascending Amount order, giving
            ' 3334.
            If t_Abs <> 0 Then
                Dim t_CollectionResults As DevExpress.Xpo.XPCollection
                ' The rows are read through the object space by header criteria, sorted on Amount
                ' so that the row picked for the residue does not depend on storage order.
                t_CollectionResults = _ocur.CreateCollection(GetType(RegistryRowsFinancialControlling), CriteriaOperator.Parse("RegistryHeader=?", _RegistryHeader))
                'Mindig kell Rendezési szempont!
                t_CollectionResults.Sorting.Add(New SortProperty("Amount", DevExpress.Xpo.DB.SortingDirection.Ascending))
                ' With no controlling rows in the collection there is nothing to adjust.
                If t_CollectionResults.Count = 0 Then Exit Sub
                CType(t_CollectionResults.Object(0), RegistryRowsFinancialControlling).Amount += t_Abs
                ' The adjusted row's contract prices are updated in the same way as in the first
                ' pass.
                If t_CollectionResults.Object(0).ContractRows IsNot Nothing Then
                    If t_CollectionResults.Object(0).ContractRows.CurrencyName.ShortName = "HUF" Then
                        t_CollectionResults.Object(0).ContractRows.NettoPriceHUF = t_CollectionResults.Object(0).Amount
                    Else
                        t_CollectionResults.Object(0).ContractRows.NettoPriceHUF = t_CollectionResults.Object(0).Amount
                        If Not _RegistryHeader.F_CurrencyRate = 0 Then t_CollectionResults.Object(0).ContractRows.NettoPriceDEV = t_CollectionResults.Object(0).Amount / _RegistryHeader.F_CurrencyRate
                    End If
                End If
            End If
        End If

    End Sub

#Region "Collections"
    ' Kolleckciók -----------------------------------------------------------------------------
    <Association("RegistryHeader-RegistryRows", GetType(RegistryRows)), VisibleInListView(False)>
    Public ReadOnly Property RegistryRows() As XPCollection(Of RegistryRows)
        Get
            ' XPO association collections, kept in step with the reference property on the row
            ' classes.
            Return GetCollection(Of RegistryRows)("RegistryRows")
        End Get
    End Property
    <Association("RegistryHeader-RegistryRowsFinancial", GetType(RegistryRowsFinancial)), VisibleInListView(False)>
    Public ReadOnly Property RegistryRowsFinancial() As XPCollection(Of RegistryRowsFinancial)
        Get
            Return GetCollection(Of RegistryRowsFinancial)("RegistryRowsFinancial")
        End Get
    End Property
    <Association("RegistryHeader-RegistryRowsFinancialControlling", GetType(RegistryRowsFinancialControlling)), VisibleInListView(False)>
    Public ReadOnly Property RegistryRowsFinancialControlling() As XPCollection(Of RegistryRowsFinancialControlling)
        Get
            Return GetCollection(Of RegistryRowsFinancialControlling)("RegistryRowsFinancialControlling")
        End Get
    End Property
    <VisibleInListView(False)>
    Public ReadOnly Property RegistryTasks() As XPCollection(Of RegistryTasks)
        Get
            ' Not an association: a new query for this header's tasks is built on every read.
            Return New XPCollection(Of RegistryTasks)(Session, CriteriaOperator.Parse("RegistryHeader=?", Me))
        End Get
    End Property
    <Association("RegistryHeader-RegistryFileData", GetType(RegistryFileData)), VisibleInListView(False)>
    Public ReadOnly Property RegistryFileData() As XPCollection(Of RegistryFileData)
        Get
            Return GetCollection(Of RegistryFileData)("RegistryFileData")
        End Get
    End Property
    <VisibleInListView(False)>
    Public ReadOnly Property PCIDetail() As XPCollection(Of PCIDetail)
        Get
            ' New headers and registries other than account type return Nothing. Otherwise the
            ' query matches the company, the partner, partner type 1, and a ConnectInfo equal to
            ' this DocumentNumber.
            If Not Session.IsNewObject(Me) Then
                If Me.RegistryType.RegistryMainType = eRegistryMainType.eAccount Then
                    Return New XPCollection(Of PCIDetail)(Session, CriteriaOperator.Parse("CustomersFrom=? and Customers=? and PartnerType=1 and ConnectInfo=?", Me.CustomersFrom, Me.Customers, DocumentNumber))
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property
    <VisibleInListView(False)>
    Public ReadOnly Property WorkFlowCollection() As XPCollection(Of WorkflowSystemSteps)
        Get
            ' Lists every step of the registry type's workflow, or Nothing when there is no type
            ' or no workflow.
            If Me.RegistryType Is Nothing Then
                Return Nothing
            Else
                If Me.RegistryType.WorkflowSystem Is Nothing Then
                    Return Nothing
                Else
                    Return New XPCollection(Of WorkflowSystemSteps)(Session, CriteriaOperator.Parse("WorkflowSystem=?", Me.RegistryType.WorkflowSystem))
                End If
            End If
        End Get
    End Property
    ' Intelligens kiírás -----------------------------------------------------------------------------
    <Association("RegistryHeader-RegistryBankTransfer", GetType(RegistryBankTransfer)), VisibleInListView(False)>
    Public ReadOnly Property RegistryBankTransfer() As XPCollection(Of RegistryBankTransfer)
        Get
            Return GetCollection(Of RegistryBankTransfer)("RegistryBankTransfer")
        End Get
    End Property
#End Region

    <Browsable(False)>
    Public ReadOnly Property ChartOfAccountsYearIsClosed() As Boolean
        Get
            ' Only account registries are checked. A missing ChartOfAccountsYear for the execution
            ' year counts as closed, so the next-step rule fails in that case too. Every other
            ' main type returns False.
            If Me.RegistryType.RegistryMainType = eRegistryMainType.eAccount Then
                Dim t_ChartOfAccountsYear As ChartOfAccountsYear = Session.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", F_DateExecution.Year))
                If t_ChartOfAccountsYear Is Nothing Then
                    Return True
                Else
                    Return t_ChartOfAccountsYear.IsClosed
                End If
            Else
                Return False
            End If
        End Get
    End Property
End Class
