' Contracts is the XAF persistent object for one contract. Its appearance rules switch editors on
' and off based on State, the chosen ContractTemplate and whether DocumentNumber exists yet. The
' expected order is to pick CustomersFrom first, since it filters the template lookup, then the
' template, then save. On save, OnSaving draws a number from the template's generator and stamps
' the creator. Lookups for bank information, customer accounts and CRM opportunities are filtered
' by the already chosen parties. The file also holds VELTEVIK_Top10_Customers, a plain persistent
' row of amounts, and EmailSender, which exports the empty XtraReport1 to PDF and mails it.
Imports System.ComponentModel
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo

''' <summary>
''' The detail-view rules lock each of ContractTemplate, CustomersFrom and Customers once it holds a
''' value. DateClosed, DateTerminating and DateWaiting appear only when State is 4, 3 or 5
''' respectively. Once State is not 0 almost every field is disabled, and File stays editable only
''' while State is 0 or 1. ContractRows and AuditTrail stay hidden, and DocumentNumber read-only,
''' until a number exists. Template flags (PartnerType, IsCRM, IsImmovables) hide the fields that do
''' not apply.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("Contracts")>
<DefaultProperty("DisplayName")>
<FileAttachment("File")>
<Appearance("Disable ContractTemplate", TargetItems:="ContractTemplate", Criteria:="(IsNull(ContractTemplate))=False", Enabled:=False, Context:="DetailView")>
<Appearance("Hide DateClosed", TargetItems:="DateClosed", Criteria:="State != 4", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<Appearance("Hide DateWaiting", TargetItems:="DateWaiting", Criteria:="State != 5", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<Appearance("Hide DateTerminating", TargetItems:="DateTerminating", Criteria:="State != 3", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<Appearance("Hide BankInformation, CurrencyName_Invoice when ContractTemplate.PartnerType=1",
            AppearanceItemType.ViewItem,
            "ContractTemplate.PartnerType=1",
            TargetItems:="BankInformation;CurrencyName_Invoice",
            Visibility:=ViewItemVisibility.Hide)>
<Appearance("Hide ContractRows;AuditTrail property when DocumentNumber is nothing",
            AppearanceItemType.ViewItem,
            "IsNull(DocumentNumber)=True",
            TargetItems:="ContractRows;AuditTrail",
            Visibility:=ViewItemVisibility.Hide)>
<Appearance("Disable Contracts-DocumentBody when IsNull(DocumentNumber)=True",
            AppearanceItemType.ViewItem,
            "IsNull(DocumentNumber)=True",
            TargetItems:="DocumentNumber",
            Enabled:=False)>
<Appearance("Disable Contracts-CustomersFrom when is not nothing",
            AppearanceItemType.ViewItem,
            "IsNull(CustomersFrom)=False",
            TargetItems:="CustomersFrom",
            Enabled:=False)>
<Appearance("Disable Contracts-Customers when is not nothing",
            AppearanceItemType.ViewItem,
            "IsNull(Customers)=False",
            TargetItems:="Customers",
            Enabled:=False)>
<Appearance("Disable CRM_Opportunities,OrderInAcknowledgementHeader, OfferInHeader when ContractTemplate.IsCRM=False",
            AppearanceItemType.ViewItem,
            "ContractTemplate.IsCRM=False",
            TargetItems:="CRM_Opportunities;OrderInAcknowledgementHeader;OfferInHeader",
            Visibility:=ViewItemVisibility.Hide)>
<Appearance("Disable CRMEstate_Opportunity_Immovables, DatePreContractSigned, DateWaiting, DateTerminating when ContractTemplate.IsImmovables=False",
     AppearanceItemType.ViewItem,
     "ContractTemplate.IsImmovables=False",
     TargetItems:="CRMEstate_Opportunity_Immovables;DatePreContractSigned;DateWaiting;DateTerminating",
     Visibility:=ViewItemVisibility.Hide)>
<Appearance("Disable Contract any property when State<>0",
        AppearanceItemType.ViewItem,
        "State<>0",
        TargetItems:="CustomersFrom;Customers;DateCreated;DatePreContractSigned;DateClosed;DateWaiting;DateExecution;" &
                     "DateExpectClose;ContractTemplate;State;DocumentNumber;ObjectCreated;UserCreated;" &
                     "CurrencyName;CurrencyName_Invoice;BankInformation;JobNumberObjects;UniqueObjects;ShortName;HRResponsible;" &
                     "CRMEstate_Opportunity_Immovables;CRM_Opportunities;OfferInHeader;OrderInAcknowledgementHeader;Definite;TerminateDay",
        Enabled:=False)>
<Appearance("Disable Contracts-File when State<>0 and State<>1",
    AppearanceItemType.ViewItem,
    "State<>0 AND State<>1",
    TargetItems:="File",
    Enabled:=False)>
Public Class Contracts
    Inherits BaseObject

    ''' <summary>
    ''' The field is set directly, so no change notification fires. For a contract loaded from the
    ''' database, XPO overwrites this value with the stored State after the constructor runs.
    ''' </summary>
    Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
        _State = State.Preparation
    End Sub

    Protected Overrides Sub OnSaving()

        MyBase.OnSaving()

        ' A number is drawn only while DocumentNumber is empty and the template has a generator,
        ' so each contract is numbered once. A contract saved without a template or generator
        ' stays unnumbered and is tried again on every later save. The field is written directly,
        ' bypassing SetPropertyValue.
        If String.IsNullOrEmpty(DocumentNumber) Then
            If Not ContractTemplate Is Nothing Then
                If Not ContractTemplate.NumberGenerator Is Nothing Then
                    _DocumentNumber = ContractTemplate.NumberGenerator.GetNewNumber(ContractTemplate.NumberGenerator, "", "")
                End If
            End If
        End If

        ' These stamps run only on the first commit. The current user is re-read by key so that
        ' the reference belongs to this object's Session.
        If Session.IsNewObject(Me) Then
            ObjectCreated = GeneralFunction.GetSQLTime(Session)
            UserCreated = Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
        End If

    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()

        ' AfterConstruction runs only for newly created objects, so loaded contracts keep their
        ' stored currency. InTransaction makes the search include currency objects created but not
        ' yet committed in this session. If no record has ShortName HUF, CurrencyName stays
        ' Nothing.
        CurrencyName = Session.FindObject(Of CurrencyName)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("ShortName='HUF'"))

    End Sub

    Dim _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' Required on save. It also filters the ContractTemplate lookup and drives
    ''' ContractsBankInformation, so it must be set before either is used.
    ''' </summary>
    <RuleRequiredField("Contracts-CustomersFrom", DefaultContexts.Save)>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Dim _Customers As Customers
    ''' <summary>
    ''' Required on save. It also filters the CustomerBankAccounts and CRM_Opportunities lookups.
    ''' </summary>
    <RuleRequiredField("Contracts-Customers", DefaultContexts.Save)>
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property


    Dim _ContractGroup As ContractGroup
    Public Property ContractGroup() As ContractGroup
        Get
            Return _ContractGroup
        End Get
        Set(ByVal value As ContractGroup)
            SetPropertyValue(Of ContractGroup)("ContractGroup", _ContractGroup, value)
        End Set
    End Property

    Dim _DateCreated As DateTime
    Public Property DateCreated() As DateTime
        Get
            Return _DateCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateCreated", _DateCreated, value)
        End Set
    End Property

    ''' <summary>
    ''' Hidden from every view and kept for formatting elsewhere. It uses the current culture's
    ''' short date pattern. An unset DateCreated formats as DateTime.MinValue.
    ''' </summary>
    <VisibleInListView(False)>
    <VisibleInDetailView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property DateCreated_ShortDate As String
        Get
            Return Format(DateCreated, "Short Date")
        End Get
    End Property

    Dim _DatePreContractSigned As DateTime
    Public Property DatePreContractSigned() As DateTime
        Get
            Return _DatePreContractSigned
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DatePreContractSigned", _DatePreContractSigned, value)
        End Set
    End Property

    Dim _DateClosed As DateTime
    Public Property DateClosed() As DateTime
        Get
            Return _DateClosed
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateClosed", _DateClosed, value)
        End Set
    End Property

    Dim _DateWaiting As DateTime
    Public Property DateWaiting() As DateTime
        Get
            Return _DateWaiting
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateWaiting", _DateWaiting, value)
        End Set
    End Property

    Dim _DateTerminating As DateTime
    Public Property DateTerminating() As DateTime
        Get
            Return _DateTerminating
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateTerminating", _DateTerminating, value)
        End Set
    End Property

    Dim _DateExecution As DateTime
    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateExecution", _DateExecution, value)
        End Set
    End Property

    Dim _DateExpectClose As DateTime
    Public Property DateExpectClose() As DateTime
        Get
            Return _DateExpectClose
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateExpectClose", _DateExpectClose, value)
        End Set
    End Property

    Dim _ContractTemplate As ContractTemplate
    ''' <summary>
    ''' ImmediatePostData sends the choice to the object at once, so the rules reading
    ''' ContractTemplate.PartnerType, IsCRM and IsImmovables refresh without a save. It is required
    ''' only in the aMarkAsReady_Context validation context, not on an ordinary save. The lookup
    ''' offers only non-technical templates of the same CustomersFrom.
    ''' </summary>
    <ImmediatePostData(True)>
    <RuleRequiredField("Contracts.ContractTemplate", "aMarkAsReady_Context")>
    <DataSourceCriteria("CustomersFrom='@This.CustomersFrom' And IsTechnical = False")>
    Public Property ContractTemplate() As ContractTemplate
        Get
            Return _ContractTemplate
        End Get
        Set(ByVal value As ContractTemplate)
            SetPropertyValue(Of ContractTemplate)("ContractTemplate", _ContractTemplate, value)
        End Set
    End Property

    Dim _File As DevExpress.Persistent.BaseImpl.FileData
    ''' <summary>
    ''' Aggregated makes the FileData owned by the contract, so it is saved and deleted with it.
    ''' ExpandObjectMembers.Never keeps it as a single file editor instead of separate sub-fields.
    ''' </summary>
    <Aggregated, ExpandObjectMembers(ExpandObjectMembers.Never)>
    Public Property File As DevExpress.Persistent.BaseImpl.FileData
        Get
            Return _File
        End Get
        Set(value As DevExpress.Persistent.BaseImpl.FileData)
            SetPropertyValue("File", _File, value)
        End Set
    End Property

    Dim _State As State
    ''' <summary>
    ''' State is the value every State-based appearance rule compares against, so changing it
    ''' instantly locks or unlocks the detail view.
    ''' </summary>
    Public Property State() As State
        Get
            Return _State
        End Get
        Set(ByVal value As State)
            SetPropertyValue(Of State)("State", _State, value)
        End Set
    End Property

    Dim _DocumentNumber As String
    ''' <summary>
    ''' NonCloneable leaves a cloned contract with an empty number, so its first save draws a fresh
    ''' one from the generator.
    ''' </summary>
    <NonCloneable>
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, value)
        End Set
    End Property

    Dim _ObjectCreated As DateTime
    ''' <summary>
    ''' Not cloned, so a copy receives its own creation time when it is first saved.
    ''' </summary>
    <NonCloneable()>
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Dim _UserCreated As DevExpress.Persistent.BaseImpl.User
    <NonCloneable()>
    Public Property UserCreated() As DevExpress.Persistent.BaseImpl.User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As DevExpress.Persistent.BaseImpl.User)
            SetPropertyValue(Of DevExpress.Persistent.BaseImpl.User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Dim _CurrencyName As CurrencyName
    ''' <summary>
    ''' Required on save only when the template's PartnerType is 1. For every other template,
    ''' leaving it empty passes validation.
    ''' </summary>
    <ImmediatePostData(True)>
    <RuleRequiredField("Contracts.CurrencyName", DefaultContexts.Save, TargetCriteria:="ContractTemplate.PartnerType = 1")>
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(value As CurrencyName)
            SetPropertyValue("CurrencyName", _CurrencyName, value)
        End Set
    End Property

    Dim _CurrencyName_Invoice As CurrencyName
    ''' <summary>
    ''' ImmediatePostData pushes changes at once. The same PartnerType 1 rule that hides
    ''' BankInformation also hides this editor.
    ''' </summary>
    <ImmediatePostData(True)>
    Public Property CurrencyName_Invoice() As CurrencyName
        Get
            Return _CurrencyName_Invoice
        End Get
        Set(value As CurrencyName)
            SetPropertyValue("CurrencyName_Invoice", _CurrencyName_Invoice, value)
        End Set
    End Property

    Dim _BankInformation As BankInformation
    ''' <summary>
    ''' The lookup list comes from ContractsBankInformation, so it is empty of choices until
    ''' CustomersFrom is set.
    ''' </summary>
    <DataSourceProperty("ContractsBankInformation")>
    Public Property BankInformation() As BankInformation
        Get
            Return _BankInformation
        End Get
        Set(value As BankInformation)
            SetPropertyValue("BankInformation", _BankInformation, value)
        End Set
    End Property

    Dim _CustomerBankAccounts As CustomerBankAccounts
    <DataSourceCriteria("Customers='@This.Customers'")>
    Public Property CustomerBankAccounts() As CustomerBankAccounts
        Get
            Return _CustomerBankAccounts
        End Get
        Set(value As CustomerBankAccounts)
            SetPropertyValue("CustomerBankAccounts", _CustomerBankAccounts, value)
        End Set
    End Property

    Dim _DocumentBody As String
    <Size(-1)>
    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public Property DocumentBody As String
        Get
            ' While the contract is unsaved and has a template, every read copies the template's
            ' current DocumentBody into the field. Reads before the first commit therefore return
            ' the template text. After the commit the stored text is returned unchanged.
            If Session.IsNewObject(Me) Then
                If Not _ContractTemplate Is Nothing Then
                    _DocumentBody = _ContractTemplate.DocumentBody
                End If
            End If
            Return _DocumentBody
        End Get
        Set(ByVal value As String)
            SetPropertyValue("DocumentBody", _DocumentBody, value)
        End Set
    End Property

    Dim _JobNumberObjects As JobNumberObjects
    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property

    Dim _UniqueObjects As UniqueObjects
    Public Property UniqueObjects() As UniqueObjects
        Get
            Return _UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue(Of UniqueObjects)("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property

    Dim _ShortName As String
    ''' <summary>
    ''' Required on save. It also forms the last part of DisplayName.
    ''' </summary>
    <RuleRequiredField("Contract-ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Dim _HRResponsible As HRPerson
    Public Property HRResponsible() As HRPerson
        Get
            Return _HRResponsible
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue(Of HRPerson)("HRResponsible", _HRResponsible, value)
        End Set
    End Property

    Dim _CRMEstate_Opportunity_Immovables As CRMEstate_Opportunity_Immovables
    Public Property CRMEstate_Opportunity_Immovables() As CRMEstate_Opportunity_Immovables
        Get
            Return _CRMEstate_Opportunity_Immovables
        End Get
        Set(ByVal value As CRMEstate_Opportunity_Immovables)
            SetPropertyValue(Of CRMEstate_Opportunity_Immovables)("CRMEstate_Opportunity_Immovables", _CRMEstate_Opportunity_Immovables, value)
        End Set
    End Property

    Dim _CRM_Opportunities As CRM_Opportunities
    ''' <summary>
    ''' The association pairs with a collection on CRM_Opportunities. The lookup is narrowed to
    ''' opportunities whose CustomersFrom and Customers match this contract's, so both parties
    ''' should be chosen first.
    ''' </summary>
    <Association("CRM_Opportunities-Contract", GetType(CRM_Opportunities))>
    <DataSourceCriteria("CRM_Opportunities.CustomersFrom='@This.CustomersFrom' AND Customers='@This.Customers'")>
    Public Property CRM_Opportunities() As CRM_Opportunities
        Get
            Return _CRM_Opportunities
        End Get
        Set(ByVal value As CRM_Opportunities)
            SetPropertyValue(Of CRM_Opportunities)("CRM_Opportunities", _CRM_Opportunities, value)
        End Set
    End Property

    Dim _OfferInHeader As OfferInHeader
    Public Property OfferInHeader() As OfferInHeader
        Get
            Return _OfferInHeader
        End Get
        Set(ByVal value As OfferInHeader)
            SetPropertyValue(Of OfferInHeader)("OfferInHeader", _OfferInHeader, value)
        End Set
    End Property

    Dim _OfferOutHeader As OfferOutHeader
    Public Property OfferOutHeader() As OfferOutHeader
        Get
            Return _OfferOutHeader
        End Get
        Set(ByVal value As OfferOutHeader)
            SetPropertyValue(Of OfferOutHeader)("OfferOutHeader", _OfferOutHeader, value)
        End Set
    End Property

    Dim _OrderInAcknowledgementHeader As OrderInAcknowledgementHeader
    Public Property OrderInAcknowledgementHeader() As OrderInAcknowledgementHeader
        Get
            Return _OrderInAcknowledgementHeader
        End Get
        Set(ByVal value As OrderInAcknowledgementHeader)
            SetPropertyValue(Of OrderInAcknowledgementHeader)("OrderInAcknowledgementHeader", _OrderInAcknowledgementHeader, value)
        End Set
    End Property

    Dim _Definite As eDefinite
    ''' <summary>
    ''' Definite is listed among the fields locked once State is not 0.
    ''' </summary>
    Public Property Definite() As eDefinite
        Get
            Return _Definite
        End Get
        Set(ByVal value As eDefinite)
            SetPropertyValue(Of eDefinite)("Definite", _Definite, value)
        End Set
    End Property

    Dim _TerminateDay As Long
    ''' <summary>
    ''' TerminateDay is a count of days consumed by DateEstimatedTermination.
    ''' </summary>
    Public Property TerminateDay() As Long
        Get
            Return _TerminateDay
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("TerminateDay", _TerminateDay, value)
        End Set
    End Property

    ''' <summary>
    ''' This value is recomputed from the current local time on every read and is never stored. For
    ''' example, TerminateDay 30 gives the moment thirty days after the read, 0 gives now, and a
    ''' negative count gives a past time.
    ''' </summary>
    Public ReadOnly Property DateEstimatedTermination As DateTime
        Get
            Return DateAdd(DateInterval.Day, TerminateDay, Now())
        End Get
    End Property

    ''' <summary>
    ''' This is the DefaultProperty, so it is the caption in lookups and titles. For example,
    ''' DocumentNumber K-12, Customers.FullName Customer A and ShortName Lease give K-12, Customer
    ''' A, Lease. Without a customer the middle part is dropped: K-12, Lease.
    ''' </summary>
    Public ReadOnly Property DisplayName As String
        Get
            If Customers Is Nothing Then
                Return DocumentNumber & ", " & ShortName
            Else
                Return DocumentNumber & ", " & Customers.FullName & ", " & ShortName
            End If
        End Get
    End Property

    ''' <summary>
    ''' Aggregated makes the document files children of the contract, created and deleted with it.
    ''' The association name must match the one on DocumentFileData.
    ''' </summary>
    <VisibleInListView(False)>
    <Aggregated()>
    <Association("Contracts-DocumentFileData", GetType(DocumentFileData))>
    Public ReadOnly Property DocumentFile() As XPCollection(Of DocumentFileData)
        Get
            Return GetCollection(Of DocumentFileData)("DocumentFile")
        End Get
    End Property

    <VisibleInListView(False)>
    Public ReadOnly Property AuditTrail() As XPCollection(Of AuditDataItemPersistent)
        Get
            ' The audit records for this object are queried anew on each read through
            ' AuditedObjectWeakReference, not held in a stored collection.
            Return AuditedObjectWeakReference.GetAuditTrail(Session, Me)
        End Get
    End Property

    ''' <summary>
    ''' The association name must match the one declared on ContractRows. The collection stays
    ''' hidden until the contract has a number.
    ''' </summary>
    <VisibleInListView(False)>
    <Association("Contracts-ContractRows", GetType(ContractRows))>
    Public ReadOnly Property ContractRows() As XPCollection(Of ContractRows)
        Get
            Return GetCollection(Of ContractRows)("ContractRows")
        End Get
    End Property

    Public ReadOnly Property ContractsBankInformation() As XPCollection(Of BankInformation)
        Get
            ' The list is rebuilt on every read and takes one query per liquid asset. It starts
            ' empty through the always-false criterion 1=2. Assets of this CustomersFrom with
            ' LiquidAssetsType 1 are loaded, and for each one the first BankInformation whose
            ' LiquidAssests points to it is added. For example, three assets where two have bank
            ' records give two entries. Without CustomersFrom the result is Nothing.
            If Not CustomersFrom Is Nothing Then
                Dim _ContractsBankInformation As XPCollection(Of BankInformation) = New XPCollection(Of BankInformation)(Session, CriteriaOperator.Parse("1=2"))

                Dim _XPCustomersFromLoanAssets As XPCollection(Of LiquidAssets) = New XPCollection(Of LiquidAssets)(Session, CriteriaOperator.Parse("CustomerFrom=? AND LiquidAssetsType=1", CustomersFrom))
                For Each _LiquidAssets As LiquidAssets In _XPCustomersFromLoanAssets
                    ' FindObject returns a single match, so an asset with several bank records
                    ' contributes only one. The name LiquidAssests must stay as spelled on
                    ' BankInformation.
                    Dim _BankInformation As BankInformation = Session.FindObject(Of BankInformation)(CriteriaOperator.Parse("LiquidAssests=?", _LiquidAssets))
                    If Not _BankInformation Is Nothing Then
                        _ContractsBankInformation.Add(_BankInformation)
                    End If
                Next
                Return _ContractsBankInformation

            Else
                Return Nothing
            End If
        End Get
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    <Association("Contracts-ContractProductsCredit", GetType(ContractProductsCredit))>
    Public ReadOnly Property ContractProductsCredit() As XPCollection(Of ContractProductsCredit)
        Get
            ' The association name must match the one declared on ContractProductsCredit.
            Return GetCollection(Of ContractProductsCredit)("ContractProductsCredit")
        End Get
    End Property

End Class


''' <summary>
''' Persistent row pairing a customer with an execution date, two Double amounts and a currency. It
''' is hidden from navigation and UI creation. DeferredDeletion(False) makes XPO delete rows
''' physically instead of marking them for deferred removal.
''' </summary>
<DefaultClassOptions>
<NavigationItem(False)>
<CreatableItem(False)>
<DeferredDeletion(False)>
Public Class VELTEVIK_Top10_Customers
    Inherits BaseObject

    Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub

    Dim _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Dim _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    Dim _DateExecution As DateTime
    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateExecution", _DateExecution, value)
        End Set
    End Property

    Dim _AmountHUF As Double
    Public Property AmountHUF() As Double
        Get
            Return _AmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUF", _AmountHUF, value)
        End Set
    End Property

    Dim _AmountDEV As Double
    Public Property AmountDEV() As Double
        Get
            Return _AmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountDEV", _AmountDEV, value)
        End Set
    End Property

    Dim _CurrencyName As CurrencyName
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue(Of CurrencyName)("CurrencyName", _CurrencyName, value)
        End Set
    End Property
End Class

<NavigationItem(False)>
<CreatableItem(False)>
Public Class EmailSender
    Inherits BaseObject

    Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' A report is exported to PDF in memory, attached to a message and sent over SMTP. The Using
    ''' blocks dispose the client and the message, and disposing the message also disposes its
    ''' attachment. Any failure is rethrown with its original stack trace.
    ''' </summary>
    Public Sub Sendmail()
        Try
            Dim report As New XtraReport1

            Dim ExportStream As New System.IO.MemoryStream()

            'Export
            report.ExportToPdf(ExportStream)
            ' The export leaves the stream positioned at its end. Rewinding lets the attachment
            ' read the whole PDF from the start.
            ExportStream.Seek(0, System.IO.SeekOrigin.Begin)

            Dim attachment As New System.Net.Mail.Attachment(ExportStream, "TestReport.pdf", "application/pdf")

            'Create the msg object to be sent
            Using msg As New System.Net.Mail.MailMessage()

            msg.Attachments.Add(attachment)

            '---Sending e-mail address
            msg.From = New System.Net.Mail.MailAddress("tester@mail.example", "Someone")

            '---E-mail address to where to send this mail
            msg.[To].Add(New System.Net.Mail.MailAddress("tester@mail.example", "Someone"))

            '---Subject of the mail
            msg.Subject = "Próba"

            '---Body of the mail
            msg.Body = "This is a test e-mail message sent by an application."

            'Outgoing email SMTP server
            Using smt As New System.Net.Mail.SmtpClient("smtp.gmail.com")

            'send
            smt.Send(msg)
            End Using
            ExportStream.Close()
            ExportStream.Flush()
            End Using

        Catch exp As Exception
            Throw
        End Try
    End Sub

End Class

''' <summary>
''' The report class defines no bands or data in this code, so Sendmail exports it with nothing
''' added here.
''' </summary>
Public Class XtraReport1
    Inherits DevExpress.XtraReports.UI.XtraReport

End Class
