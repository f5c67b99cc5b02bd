' Defines a persistent XPO business object that links one line of a registry header to a contract
' row and to that line's controlling, cost-holder, cost-place, unique-object and job-number
' dimensions. Choosing Contracts narrows the ContractRows lookup. Choosing a contract row copies
' its dimensions, payment option, description and HUF amount into this object. Later edits to
' Controlling, CostHolder, UniqueObjects and JobNumberObjects are pushed back into that contract
' row and saved. OnSaving rejects amounts that differ from the contract row by more than 5, and
' OnDeleting removes or releases the contract row and deletes linked DeliveryNoteInRRFC records.
' Class-level rules read the header's current workflow step and its registry type's Rule5DMatrix
' to decide which fields are required, visible or editable.
Imports System
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors

''' <summary>
''' Controlling must not be a parent item, and it may stay empty only when the registry type's
''' Rule5DMatrix does not require controlling. Because SkipNullOrEmptyValues is False, an empty
''' value fails the first branch and can pass only through the second. The appearance rules below
''' show the re-invoice fields only when IsReInvoice is set and ReInvoiceMode is neither 0 nor 2.
''' They lock most fields unless StepFinancialType is 2 or 5, and lock every field once StepIndex
''' exceeds 4. Save and Delete stay enabled only for StepFinancialType 2, 3 or 5, and New is
''' disabled when NettoAmountRemaining is exactly 0.
''' </summary>
<RuleCriteria("RuleCriteria RegistryRowsFinancialControlling-Controlling", DefaultContexts.Save,
              "(Controlling.IsParent=False) or (RegistryHeader.RegistryType.Rule5DMatrix.RequireControlling=False and isnull(Controlling)=True)",
              "Gyüjtő kontrollszám nem választható ki!",
              SkipNullOrEmptyValues:=False
                    )>
<RuleCriteria("RuleCriteria RegistryRowsFinancialControlling-Controlling-II", "aCreateContractsRowsfromControllingRows",
              "(Controlling.IsParent=False) or (RegistryHeader.RegistryType.Rule5DMatrix.RequireControlling=False and isnull(Controlling)=True)",
              "Gyüjtő kontrollszám nem választható ki!",
              SkipNullOrEmptyValues:=False
                    )>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
<DefaultProperty("DisplayName")>
<Appearance("Hide reinvoice info",
        TargetItems:="ReInvoiceMode;ReInvoice_ExtraCharge;ReInvoice_Customers;ReInvoice_ContractRows;ReInvoiceReason",
        Criteria:="IsReInvoice=False",
        Visibility:=ViewItemVisibility.Hide,
        Context:="DetailView"
        )> _
<Appearance("Hide reinvoice info 2",
        TargetItems:="ReInvoice_ExtraCharge;ReInvoice_Customers;ReInvoice_ContractRows;ReInvoiceReason",
        Criteria:="ReInvoiceMode=2",
        Visibility:=ViewItemVisibility.Hide,
        Context:="DetailView"
        )> _
<Appearance("Hide reinvoice info 3",
        TargetItems:="ReInvoice_ExtraCharge;ReInvoice_Customers;ReInvoice_ContractRows;ReInvoiceReason",
        Criteria:="ReInvoiceMode=0",
        Visibility:=ViewItemVisibility.Hide,
        Context:="DetailView"
        )> _
<Appearance("Hide contractrows when from COC",
            TargetItems:="Contracts;ContractRows",
            Criteria:="ChoiceRowMode=1",
            Visibility:=ViewItemVisibility.Hide,
            Context:="DetailView"
            )> _
<Appearance("Disable properties in RegistryRowsFinancialControlling",
            TargetItems:="RegistryHeader;UniqueObjects;JobNumberObjects;ChoiceRowMode;Controlling;ChartOfAccounts;Contracts;ContractRows;PaymentOption;Note;Amount;CostHolder;CostPlace;IsReInvoice;ReInvoiceReason;ReInvoice_Customers;ReInvoice_ContractRows;ReInvoice_ExtraCharge;IsGuaranteeBack;ReInvoiceMode",
            Criteria:="RegistryHeader.CurrentWorkflowSystemSteps.StepFinancialType in (2,5) = False",
            Enabled:=False,
            Context:="DetailView"
            )> _
 <Appearance("Disable properties in RegistryRowsFinancialControlling2",
            TargetItems:="*",
            Criteria:="RegistryHeader.CurrentWorkflowSystemSteps.StepIndex>4",
            Enabled:=False,
            Context:="DetailView"
            )> _
<Appearance("HIDE aCreateTechnicalContractFromRegistry StepIndex>3",
            AppearanceItemType.Action,
            "(RegistryHeader.CurrentWorkflowSystemSteps.StepFinancialType in (2,5) = False) Or !IsNull(ContractRows) Or ! IsNull(Contracts)",
            TargetItems:="aCreateTechnicalContractFromRegistry",
            Visibility:=ViewItemVisibility.Hide
            )> _
<Appearance("HIDE aCreateContracts",
            AppearanceItemType.Action,
            "ChoiceRowMode=1",
            TargetItems:="aCreateContracts",
            Visibility:=ViewItemVisibility.Hide
            )> _
<Appearance("HIDE aCreateContractsRowsfromControllingRows",
            AppearanceItemType.Action,
            "ChoiceRowMode=1 or IsNull(Contracts)",
            TargetItems:="aCreateContractsRowsfromControllingRows",
            Visibility:=ViewItemVisibility.Hide
            )> _
<Appearance("HIDE aCreateTechnicalContractFromRegistry",
            AppearanceItemType.Action,
            "ChoiceRowMode=1",
            TargetItems:="aCreateTechnicalContractFromRegistry",
            Visibility:=ViewItemVisibility.Hide
            )> _
<Appearance("HIDE @COCManipulation",
            AppearanceItemType.LayoutItem,
            "ChoiceRowMode=1",
            TargetItems:="@COCManipulation",
            Visibility:=ViewItemVisibility.Hide
            )> _
<Appearance("HIDE aGenerateCOC",
            AppearanceItemType.Action,
            "ChoiceRowMode=1",
            TargetItems:="aGenerateCOC",
            Visibility:=ViewItemVisibility.Hide
            )> _
<Appearance("HIDE ContractRows",
            AppearanceItemType.ViewItem,
            "isnull(Contracts)=True",
            TargetItems:="ContractRows",
            Visibility:=ViewItemVisibility.Hide
            )> _
<Appearance("Hide RegistryBankTransfer_Group when IsGuaranteeBack = false",
            AppearanceItemType.LayoutItem,
            "IsGuaranteeBack = False",
            TargetItems:="RegistryBankTransfer_Group",
            Visibility:=ViewItemVisibility.Hide
            )> _
 <Appearance("Hide RegistryBankTransfer_Group when RegistryHeader.F_PayMode!=1",
            AppearanceItemType.ViewItem,
            "RegistryHeader.F_PayMode!=1",
            TargetItems:="IsGuaranteeBack",
            Visibility:=ViewItemVisibility.Hide
            )> _
<Appearance("Disable actions if currentstep is not eCheckControlling", AppearanceItemType:="Action", Criteria:="RegistryHeader.CurrentWorkflowSystemSteps.StepFinancialType In (2,3,5) = False ", TargetItems:="Save;SaveAndNew;SaveAndClose;Delete", Enabled:=False, Context:="Any")> _
<Appearance("HIDE New action - RegistryRowsFinancialControlling", AppearanceItemType:="Action", TargetItems:="New", Enabled:=False, Criteria:="RegistryHeader.NettoAmountRemaining=0 and isnull(RegistryHeader.NettoAmountRemaining)=False", Context:="Any")> _
Public Class RegistryRowsFinancialControlling
    Inherits BaseObject

    Private _ReInvoice_Contracts As Contracts

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Defaults for a new object: rows start in eFromContractRows mode, with re-invoicing,
    ''' guarantee-back and book-entry readiness off. RegistryHeader is normally still unset here, so
    ''' OnSaving fills an unset DateExecution from the header later.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction
        ChoiceRowMode = eChoiceRowMode.eFromContractRows
        If Me.RegistryHeader IsNot Nothing Then DateExecution = RegistryHeader.F_DateExecution
        IsGuaranteeBack = False
        F_ReadyforBookEntryRows = False
        IsReInvoice = False
    End Sub
    ''' <summary>
    ''' Deleted objects skip every check. When a contract row is linked, the absolute values of its
    ''' NettoPriceHUF and of Amount may differ by at most 5; otherwise the save is aborted with an
    ''' exception whose text starts with "*" and ends with the header's DocumentNumber. Example with
    ''' a contract row of 1000: Amount 1004 passes, Amount 1006 fails the first check and Amount 994
    ''' fails the second. Signs are ignored, so -1000 against 1000 passes.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Not IsDeleted Then
            If Me.ContractRows IsNot Nothing Then
                Dim temp As Double = 1
                If Math.Abs(Me.ContractRows.NettoPriceHUF) < Math.Abs(Me.Amount) Then
                    'Sa beírt összeg nagyobb mint a Szerződési sorben lépkedő amount akkor figyelj a textre.
                    If Math.Abs(Math.Abs(Me.ContractRows.NettoPriceHUF) - Math.Abs(Me.Amount)) > 5 Then
                        Dim newMessage As String = "*" & "A leigazolni kívánt összeg meghaladja, az igazoláshoz felhasznált szerződési sor összegét, módosítsa a szerződési sort ! Iktatószám : " & Me.RegistryHeader.DocumentNumber
                        Throw New Exception(newMessage)
                    End If
                End If
                If Math.Abs(Me.ContractRows.NettoPriceHUF) > Math.Abs(Me.Amount) Then
                    If Math.Abs(Math.Abs(Me.ContractRows.NettoPriceHUF) - Math.Abs(Me.Amount)) > 5 Then
                        Dim newMessage As String = "*" & "A leigazoláshoz felhasználni kívánt szerződési sor összege meghaladja a számla sor összegét. Módosítsa a szerződési sort ! Iktatószám : " & Me.RegistryHeader.DocumentNumber
                        Throw New Exception(newMessage)
                    End If
                End If
            End If
            If Me.RegistryHeader IsNot Nothing Then
                ' #12:00:00 AM# is the default Date value, meaning DateExecution was never set.
                ' Only then is the header's F_DateExecution copied in, so a date entered by the
                ' user is kept.
                If DateExecution = #12:00:00 AM# Then
                    DateExecution = Me.RegistryHeader.F_DateExecution
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Before this row is deleted, its contract row is either deleted too, when its contract's
    ''' template is technical, or released by clearing its back-reference. A released row is offered
    ''' again by the ContractRows lookup, which requires IsNull(RegistryRowsFinancialControlling). A
    ''' linked row needs Contracts and ContractTemplate set for this test.
    ''' </summary>
    Protected Overrides Sub OnDeleting()
        MyBase.OnDeleting()

        If Me.ContractRows IsNot Nothing Then
            If Me.ContractRows.Contracts.ContractTemplate.IsTechnical Then
                Me.ContractRows.Delete()
            End If
            ' The field still points at the contract row after Delete(), so a deleted technical
            ' row also has its back-reference cleared.
            If Me.ContractRows IsNot Nothing Then
                Me.ContractRows.RegistryRowsFinancialControlling = Nothing
            End If
        End If

        ' InTransaction evaluation makes the query include DeliveryNoteInRRFC objects created or
        ' changed in this session but not yet committed, so those are deleted along with this row.
        Dim newDeliveryNoteInRRFCCollection As _
              New XPCollection(Of DeliveryNoteInRRFC)(PersistentCriteriaEvaluationBehavior.InTransaction, Session, CriteriaOperator.Parse("RegistryRowsFinancialControlling=?", Me))
        Session.Delete(newDeliveryNoteInRRFCCollection)
    End Sub

    Private _RegistryHeader As RegistryHeader
    <Association("RegistryHeader-RegistryRowsFinancialControlling", GetType(RegistryHeader))>
    Public Property RegistryHeader As RegistryHeader
        Get
            Return _RegistryHeader
        End Get
        Set(value As RegistryHeader)
            ' For a new object, assigning a header outside loading and saving copies the header's
            ' ShortName into Note. A contract row chosen afterwards replaces Note with its own
            ' Description.
            SetPropertyValue(Of RegistryHeader)("RegistryHeader", _RegistryHeader, value)
            If Session.IsNewObject(Me) And Not Session.IsObjectsLoading And Not Session.IsObjectsSaving And Me.RegistryHeader IsNot Nothing Then
                Note = Me.RegistryHeader.ShortName
            End If
        End Set
    End Property

    Private _ChoiceRowMode As eChoiceRowMode
    <ImmediatePostData(True)>
    Public Property ChoiceRowMode As eChoiceRowMode
        Get
            Return _ChoiceRowMode
        End Get
        Set(value As eChoiceRowMode)
            SetPropertyValue(Of eChoiceRowMode)("ChoiceRowMode", _ChoiceRowMode, value)
        End Set
    End Property

    ''' <summary>
    ''' The getter returns, and the setter stores, only the date part, so any time of day is
    ''' dropped.
    ''' </summary>
    Private _DateExecution As Date
    Public Property DateExecution As Date
        Get
            Return _DateExecution.Date
        End Get
        Set(value As Date)
            SetPropertyValue(Of Date)("DateExecution", _DateExecution, value.Date)
        End Set
    End Property

    ''' <summary>
    ''' Required on save and in the aCreateContractsRowsfromControllingRows context, but only when
    ''' the header's registry type has RequireControlling set in its Rule5DMatrix.
    ''' </summary>
    Private _Controlling As Controlling
    <RuleRequiredField("RegistryRowsFinancialControlling-Controlling", DefaultContexts.Save, TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireControlling")>
    <RuleRequiredField("RegistryRowsFinancialControlling-Controlling_2", "aCreateContractsRowsfromControllingRows", TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireControlling")>
    Public Property Controlling As Controlling
        Get
            Return _Controlling
        End Get
        Set(value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling", _Controlling, value)
            ' Outside loading and saving, a new value is pushed into the linked contract row and
            ' that row is saved. When the ContractRows setter copies the row's own Controlling in
            ' here, the values are already equal, so the IsNot test skips a second save.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Me.ContractRows IsNot Nothing Then
                    If Me.ContractRows.Controlling IsNot value Then
                        Me.ContractRows.Controlling = value
                        Me.ContractRows.Save()
                    End If
                End If
            End If
        End Set
    End Property

    Private _CostHolder As CostHolder
    ''' <summary>
    ''' Required only in the aCreateContractsRowsfromControllingRows context and only when
    ''' RequireCostHolder is set; no save-time rule checks it.
    ''' </summary>
    <RuleRequiredField("RegistryRowsFinancialControlling-CostHolder", "aCreateContractsRowsfromControllingRows", TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireCostHolder")>
    Public Property CostHolder As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(value As CostHolder)
            SetPropertyValue(Of CostHolder)("CostHolder", _CostHolder, value)
            ' Kept in step with the linked contract row in the same way as Controlling.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Me.ContractRows IsNot Nothing Then
                    If Me.ContractRows.CostHolder IsNot value Then
                        Me.ContractRows.CostHolder = value
                        Me.ContractRows.Save()
                    End If
                End If
            End If
        End Set
    End Property

    Private _CostPlace As CostPlace
    ''' <summary>
    ''' Unlike the neighbouring dimensions, a new cost place is not written back to the contract
    ''' row; it is only copied from it when ContractRows is chosen.
    ''' </summary>
    <RuleRequiredField("RegistryRowsFinancialControlling-CostPlace", "aCreateContractsRowsfromControllingRows", TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireCostPlace")>
    Public Property CostPlace As CostPlace
        Get
            Return _CostPlace
        End Get
        Set(value As CostPlace)
            SetPropertyValue(Of CostPlace)("CostPlace", _CostPlace, value)
        End Set
    End Property

    Private _UniqueObjects As UniqueObjects
    ''' <summary>
    ''' Required only in the aCreateContractsRowsfromControllingRows context, when the matrix's
    ''' RequireUniqueObjects is set.
    ''' </summary>
    <RuleRequiredField("RegistryRowsFinancialControlling-UniqueObjects", "aCreateContractsRowsfromControllingRows", TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireUniqueObjects")>
    Public Property UniqueObjects As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(value As UniqueObjects)
            SetPropertyValue(Of UniqueObjects)("UniqueObjects", _UniqueObjects, value)
            ' Mirrored into the linked contract row like Controlling, with a save only when the
            ' values differ.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Me.ContractRows IsNot Nothing Then
                    If Me.ContractRows.UniqueObjects IsNot value Then
                        Me.ContractRows.UniqueObjects = value
                        Me.ContractRows.Save()
                    End If
                End If
            End If
        End Set
    End Property

    Private _JobNumberObjects As JobNumberObjects
    ''' <summary>
    ''' Required only in the aCreateContractsRowsfromControllingRows context, when
    ''' RequireJobNumberObjects is set.
    ''' </summary>
    <RuleRequiredField("RegistryRowsFinancialControlling-JobNumberObjects", "aCreateContractsRowsfromControllingRows", TargetCriteria:="RegistryHeader.RegistryType.Rule5DMatrix.RequireJobNumberObjects")>
    Public Property JobNumberObjects As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("JobNumberObjects", _JobNumberObjects, value)
            ' Mirrored into the linked contract row like Controlling.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Me.ContractRows IsNot Nothing Then
                    If Me.ContractRows.JobNumberObjects IsNot value Then
                        Me.ContractRows.JobNumberObjects = value
                        Me.ContractRows.Save()
                    End If
                End If
            End If
        End Set
    End Property

    Private _ChartOfAccounts As ChartOfAccounts
    ''' <summary>
    ''' Not copied when the row is cloned. The lookup offers only accounts with IsParent False,
    ''' matching the non-parent rule applied to Controlling.
    ''' </summary>
    <NonCloneable()>
    <DataSourceCriteria("IsParent=False")>
    Public Property ChartOfAccounts As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get
        Set(value As ChartOfAccounts)
            SetPropertyValue(Of ChartOfAccounts)("ChartOfAccounts", _ChartOfAccounts, value)
        End Set
    End Property

    Private _Contracts As Contracts
    ''' <summary>
    ''' Not stored: this value only narrows the ContractRows lookup and drives action visibility.
    ''' After a reload it is empty, which hides the ContractRows item and the
    ''' aCreateContractsRowsfromControllingRows action until a contract is chosen again. The lookup
    ''' offers non-technical contracts with PartnerType 1 and State 1 or 2 whose Customers and
    ''' CustomersFrom match the header's.
    ''' </summary>
    <NonPersistent()>
    <NonCloneable()>
    <DataSourceCriteria("ContractTemplate.PartnerType=1 and Customers='@This.RegistryHeader.Customers' and CustomersFrom ='@This.RegistryHeader.CustomersFrom' AND ContractTemplate.IsTechnical=False AND (State = 1 OR State = 2)")>
    <ImmediatePostData(True)>
    Public Property Contracts As Contracts
        Get
            Return _Contracts
        End Get
        Set(value As Contracts)
            SetPropertyValue(Of Contracts)("Contracts", _Contracts, value)
        End Set
    End Property

    Private _ContractRows As ContractRows
    ''' <summary>
    ''' The lookup offers rows of the chosen Contracts that no other financial-controlling row has
    ''' claimed yet and whose currency short name matches the header's. A contract row is mandatory
    ''' on every save, independent of the matrix.
    ''' </summary>
    <DataSourceCriteria("Contracts='@This.Contracts' AND IsNull(RegistryRowsFinancialControlling)=TRue and CurrencyName.ShortName='@This.RegistryHeader.F_CurrencyName.ShortName'")>
    <RuleRequiredField("RegistryRowsFinancialControlling.ContractRows", DefaultContexts.Save)>
    <ImmediatePostData(True)>
    <NonCloneable()>
    Public Property ContractRows As ContractRows
        Get
            Return _ContractRows
        End Get
        Set(value As ContractRows)
            SetPropertyValue(Of ContractRows)("ContractRows", _ContractRows, value)
            ' Choosing a row outside loading and saving copies its payment option, dimensions and
            ' Description. Clearing the value to Nothing copies nothing and leaves the earlier
            ' values in place. The header and its F_CurrencyName must be set at this point.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If value IsNot Nothing Then
                    Me.PaymentOption = value.PaymentOption
                    Me.Controlling = value.Controlling
                    Me.UniqueObjects = value.UniqueObjects
                    Note = value.Description
                    Me.CostHolder = value.CostHolder
                    Me.CostPlace = value.CostPlace
                    Me.JobNumberObjects = value.JobNumberObjects
                    ' For a foreign currency, the HUF amount is recomputed from NettoPriceDEV at
                    ' the header's rate, rounded to whole units away from zero. It is written both
                    ' here and into the contract row, which is then saved. Example: 100.5 at rate
                    ' 3 gives 301.5, stored as 302.
                    If Me.RegistryHeader.F_CurrencyName.ShortName <> "HUF" Then
                        Amount = Math.Round(value.NettoPriceDEV * Me.RegistryHeader.F_CurrencyRate, 0, MidpointRounding.AwayFromZero)
                        value.NettoPriceHUF = Math.Round(value.NettoPriceDEV * Me.RegistryHeader.F_CurrencyRate, 0, MidpointRounding.AwayFromZero)
                        value.Save()
                    Else
                        ' For HUF, the row's NettoPriceHUF is taken as is. Because _ContractRows
                        ' is already assigned, the Amount setter also applies its two-decimal
                        ' rounding in both branches.
                        Amount = value.NettoPriceHUF
                    End If
                End If
            End If
        End Set
    End Property

    Private _PaymentOption As PaymentOption
    Public Property PaymentOption As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(value As PaymentOption)
            SetPropertyValue(Of PaymentOption)("PaymentOption", _PaymentOption, value)
        End Set
    End Property

    Private _Note As String
    Public Property Note As String
        Get
            Return _Note
        End Get
        Set(value As String)
            SetPropertyValue(Of String)("Note", _Note, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Me.ContractRows IsNot Nothing Then
                End If
            End If
        End Set
    End Property

    Private _Amount As Double
    ''' <summary>
    ''' Not copied to clones, so a cloned row starts with no amount.
    ''' </summary>
    <NonCloneable()>
    Public Property Amount As Double
        Get
            Return _Amount
        End Get
        Set(value As Double)
            ' The entered amount is rounded to two decimals, away from zero, only when a contract
            ' row is linked and the session is not loading or saving; for example 10.125 becomes
            ' 10.13.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Me.ContractRows IsNot Nothing Then
                    value = Math.Round(value, 2, MidpointRounding.AwayFromZero)
                End If
            End If
            SetPropertyValue(Of Double)("Amount", _Amount, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Me.ContractRows IsNot Nothing Then
                    ' The contract row is touched only when its NettoPriceHUF already equals the
                    ' rounded amount, in which case that price is re-rounded to two decimals. Any
                    ' other amount leaves the contract row unchanged and is judged by the
                    ' tolerance check in OnSaving.
                    If Me.ContractRows.NettoPriceHUF = value Then
                        Me.ContractRows.NettoPriceHUF = value
                        Me.ContractRows.NettoPriceHUF = Math.Round(Me.ContractRows.NettoPriceHUF, 2, MidpointRounding.AwayFromZero)
                    End If
                End If
            End If
        End Set
    End Property

    Private _File As FileData
    ''' <summary>
    ''' Attached file, not carried over when the row is cloned.
    ''' </summary>
    <NonCloneable()>
    Public Property File As FileData
        Get
            Return _File
        End Get
        Set(value As FileData)
            SetPropertyValue(Of FileData)("File", _File, value)
        End Set
    End Property

    Private _IsReInvoice As Boolean
    ''' <summary>
    ''' ImmediatePostData makes the re-invoice fields appear or disappear as soon as the flag is
    ''' toggled.
    ''' </summary>
    <ImmediatePostData(True)>
    Public Property IsReInvoice As Boolean
        Get
            Return _IsReInvoice
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("IsReInvoice", _IsReInvoice, value)
        End Set
    End Property

    Private _ReInvoiceMode As eReinvoiceMode
    ''' <summary>
    ''' While IsReInvoice is set, saving requires a mode other than eNotSet; with IsReInvoice off,
    ''' the mode is not checked.
    ''' </summary>
    <ImmediatePostData(True)>
    <RuleValueComparison("RegistryRowsFinancialControlling.ReInvoiceMode",
                         DefaultContexts.Save,
                         ValueComparisonType.NotEquals,
                         eReinvoiceMode.eNotSet,
                         TargetCriteria:="IsReInvoice = True"
                          )>
    Public Property ReInvoiceMode As eReinvoiceMode
        Get
            Return _ReInvoiceMode
        End Get
        Set(value As eReinvoiceMode)
            SetPropertyValue(Of eReinvoiceMode)("ReInvoiceMode", _ReInvoiceMode, value)
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
            End If
        End Set
    End Property

    Private _ReInvoiceReason As Controlling
    ''' <summary>
    ''' Required only when re-invoicing in mode 1, a mode for which the appearance rules keep this
    ''' field visible. The lookup offers Controlling items with Controllingdirection 0 that are
    ''' flagged IsReInvoiceReason.
    ''' </summary>
    <RuleRequiredField("RegistryRowsFinancialControlling", DefaultContexts.Save, TargetCriteria:="IsReInvoice=True AND ReInvoiceMode=1")>
    <DataSourceCriteria("Controllingdirection = 0 And IsReInvoiceReason = True")>
    Public Property ReInvoiceReason As Controlling
        Get
            Return _ReInvoiceReason
        End Get
        Set(value As Controlling)
            SetPropertyValue(Of Controlling)("ReInvoiceReason", _ReInvoiceReason, value)
        End Set
    End Property

    Private _ReInvoice_Customers As Customers
    Public Property ReInvoice_Customers As Customers
        Get
            Return _ReInvoice_Customers
        End Get
        Set(value As Customers)
            SetPropertyValue(Of Customers)("ReInvoice_Customers", _ReInvoice_Customers, value)
        End Set
    End Property

    Private _ReInvoice_ContractRows As ContractRows
    ''' <summary>
    ''' This lookup depends on ReInvoice_Customers being chosen first. It offers rows of PartnerType
    ''' 0 contracts between the header's CustomersFrom and that customer, the other partner type
    ''' from the one the Contracts lookup uses.
    ''' </summary>
    <NonCloneable()>
    <DataSourceCriteria("Contracts.CustomersFrom = '@This.RegistryHeader.CustomersFrom' And Contracts.Customers = '@This.ReInvoice_Customers' And Contracts.ContractTemplate.PartnerType = 0")>
    Public Property ReInvoice_ContractRows As ContractRows
        Get
            Return _ReInvoice_ContractRows
        End Get
        Set(value As ContractRows)
            SetPropertyValue(Of ContractRows)("ReInvoice_ContractRows", _ReInvoice_ContractRows, value)
        End Set
    End Property

    Private _ReInvoice_ExtraCharge As Double
    ''' <summary>
    ''' Visible only together with the other re-invoice fields, under the same IsReInvoice and
    ''' ReInvoiceMode conditions.
    ''' </summary>
    Public Property ReInvoice_ExtraCharge As Double
        Get
            Return _ReInvoice_ExtraCharge
        End Get
        Set(value As Double)
            SetPropertyValue(Of Double)("ReInvoice_ExtraCharge", _ReInvoice_ExtraCharge, value)
        End Set
    End Property

    Private _IsGuaranteeBack As Boolean
    ''' <summary>
    ''' ImmediatePostData refreshes RegistryBankTransfer_Group, which stays hidden while this flag
    ''' is False. The flag itself is hidden unless the header's F_PayMode is 1.
    ''' </summary>
    <ImmediatePostData()>
    Public Property IsGuaranteeBack As Boolean
        Get
            Return _IsGuaranteeBack
        End Get
        Set(value As Boolean)
            SetPropertyValue(Of Boolean)("IsGuaranteeBack", _IsGuaranteeBack, value)
        End Set
    End Property

    Private _F_ReadyforBookEntryRows As Boolean
    ''' <summary>
    ''' Starts False for new rows and is not copied to clones.
    ''' </summary>
    <NonCloneable()>
    Public Property F_ReadyforBookEntryRows As Boolean
        Get
            Return _F_ReadyforBookEntryRows
        End Get
        Set(value As Boolean)
            SetPropertyValue("F_ReadyforBookEntryRows", _F_ReadyforBookEntryRows, value)
        End Set
    End Property

    Private _WorkflowMessage As String
    ''' <summary>
    ''' Hidden from the detail, list and lookup views and unlimited in length, so it is not edited
    ''' through any standard view.
    ''' </summary>
    <NonCloneable()>
    <VisibleInDetailView(False)>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <Size(SizeAttribute.Unlimited)>
    Public Property WorkflowMessage As String
        Get
            Return _WorkflowMessage
        End Get
        Set(value As String)
            SetPropertyValue("WorkflowMessage", _WorkflowMessage, value)
        End Set
    End Property

    <VisibleInListView(False)>
    Public ReadOnly Property RegistryBankTransfer As XPCollection(Of RegistryBankTransfer)
        Get
            Return New XPCollection(Of RegistryBankTransfer)(Session, CriteriaOperator.Parse("RegistryHeader=?", Me.RegistryHeader))
        End Get
    End Property

    ''' <summary>
    ''' Serves as the DefaultProperty, returning the header's "RegistryNumber, DocumentNumber", or
    ''' an empty string while no header is set.
    ''' </summary>
    Public ReadOnly Property DisplayName As String
        Get
            If Me.RegistryHeader IsNot Nothing Then
                Return RegistryHeader.RegistryNumber & ", " & RegistryHeader.DocumentNumber
            Else
                Return ""
            End If
        End Get
    End Property

End Class
