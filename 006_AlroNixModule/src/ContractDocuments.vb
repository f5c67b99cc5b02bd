' Defines the XPO business objects and parameter objects that an XAF application uses around
' contracts. CertificateofContractHeader is the only class with behaviour. On save it draws a
' document number from its contract template's generator and stamps the creation time and user,
' and Recalculate totals its associated certificate rows from each linked contract row's quantity
' and net prices. The other classes only carry values, with XAF appearance and validation
' attributes. Those attributes decide which fields show and which are required, mostly from the
' linked contract row's currency short name or row type. DocumentFileData attaches files to a
' contract, and ContractMileStone is a named item whose ShortName is required on save.
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Validation

''' <summary>
''' ReportHeader and ReportFooter are hidden from views once IsEditable is False. IsEditable starts
''' True, so a newly created certificate shows both fields.
''' </summary>
<AppearanceAttribute("Hide ReportHeader in COC when IsEditable=False",  AppearanceItemType:="ViewItem", TargetItems:="ReportHeader;ReportFooter", Criteria:="IsEditable=False", Visibility:=DevExpress.ExpressApp.Editors.ViewItemVisibility.Hide)>
<DefaultClassOptions()>
<NavigationItem("Contracts")>
Public Class CertificateofContractHeader
    Inherits BaseObject

    ''' <summary>
    ''' Standard XPO constructor. The session passed in owns this object, and every persistent
    ''' reference assigned to it must belong to that same session.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Runs while XPO writes the object. A number is generated only when none exists yet, so saving
    ''' an existing certificate again keeps its number. With no linked contract, or no generator on
    ''' its template, the number stays Nothing.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Me.DocumentNumber Is Nothing Then
            If Me._Contracts IsNot Nothing Then
                If Me._Contracts.ContractTemplate.COC_NumberGenerator IsNot Nothing Then
                    ' The generator is passed to its own GetNewNumber together with two empty
                    ' strings. The result goes straight into the backing field, bypassing
                    ' SetPropertyValue, but it is still stored by the save in progress.
                    Me._DocumentNumber = Me._Contracts.ContractTemplate.COC_NumberGenerator.GetNewNumber(Me._Contracts.ContractTemplate.COC_NumberGenerator, "", "")
                End If
            End If
        End If

        ' The creation stamps are written only on the first save of a new object. Later saves
        ' leave ObjectCreated and UserCreated unchanged.
        If Me.Session.IsNewObject(Me) Then
            ' The time comes from GeneralFunction.GetSQLTime for this session rather than from the
            ' local clock.
            Me.ObjectCreated = GeneralFunction.GetSQLTime(Session)
            ' The current security user is looked up by key inside this session, because XPO will
            ' not accept a reference to an object owned by a different session.
            Me.UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
        End If
    End Sub

    Private _Contracts As Contracts
    ''' <summary>
    ''' The lookup offers only contracts whose template has PartnerType 1 and IsTechnical False and
    ''' whose State is 1 or 2. The validation rule below also makes a contract mandatory before the
    ''' certificate can be saved.
    ''' </summary>
    <DataSourceCriteriaAttribute("ContractTemplate.PartnerType=1 AND ContractTemplate.IsTechnical=False AND (State = 1 OR State = 2)")>
    <RuleRequiredFieldAttribute("CertificateofContractHeader-Contracts", DefaultContexts.Save)>
    Public Property Contracts() As Contracts
        Get
            Return _Contracts
        End Get
        Set(ByVal value As Contracts)
            SetPropertyValue(Of Contracts)("Contracts", _Contracts, value)
        End Set
    End Property

    Private _DateExecution As Date
    ''' <summary>
    ''' A save is rejected by validation until an execution date is given.
    ''' </summary>
    <RuleRequiredFieldAttribute("CertificateofContractHeader-DateExecution", DefaultContexts.Save)>
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    Private _DocumentNumber As String
    ''' <summary>
    ''' Stays Nothing until OnSaving fills it. NonCloneable keeps a copy made with the clone feature
    ''' from sharing the number, so the copy gets its own number on its first save.
    ''' </summary>
    <NonCloneable()>
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, value)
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

    ''' <summary>
    ''' Drives the appearance rule on the class: setting it to False hides ReportHeader and
    ''' ReportFooter.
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

    Private _DateCreated As Date
    ''' <summary>
    ''' Size(-1) maps the string to an unlimited-length text column instead of the default limited
    ''' size.
    ''' </summary>
    <Size(-1)> _
    Public Property ReportHeader() As String
        Get
            Return _ReportHeader
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ReportHeader", _ReportHeader, value)
        End Set
    End Property

    Private _ReportHeader As String
    <Size(-1)> _
    Public Property ReportFooter() As String
        Get
            Return _ReportFooter
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ReportFooter", _ReportFooter, value)
        End Set
    End Property

    Private _ReportFooter As String
    ''' <summary>
    ''' NonCloneable on the creation time and user lets a cloned certificate receive fresh stamps at
    ''' its first save.
    ''' </summary>
    <NonCloneable()>
    Public Property ObjectCreated() As DateTime
        Get
            Return _ObjectCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ObjectCreated", _ObjectCreated, value)
        End Set
    End Property

    Private _ObjectCreated As DateTime
    <NonCloneable()>
    Public Property UserCreated() As User
        Get
            Return _UserCreated
        End Get
        Set(ByVal value As User)
            SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
        End Set
    End Property

    Private _UserCreated As User
    ''' <summary>
    ''' AmountHUF and AmountDEV are overwritten by Recalculate with sums over the certificate rows,
    ''' so a value typed in by hand lasts only until the next recalculation.
    ''' </summary>
    Public Property AmountHUF() As Double
        Get
            Return _AmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUF", _AmountHUF, value)
        End Set
    End Property

    Private _AmountHUF As Double
    Public Property AmountDEV() As Double
        Get
            Return _AmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountDEV", _AmountDEV, value)
        End Set
    End Property

    ''' <summary>
    ''' Reads as the document number, a comma and the contract's display name, for example "C-12,
    ''' Contract A". When the number is still Nothing, VB concatenation treats it as empty, giving
    ''' ", Contract A". With no contract the text is "&lt;&gt;".
    ''' </summary>
    Public ReadOnly Property DisplayName() As String
        Get
            If Me.Contracts IsNot Nothing Then
                Return Me.DocumentNumber & ", " & Me.Contracts.DisplayName
            End If
            Return "<>"
        End Get
    End Property

    Private _AmountDEV As Double
    ''' <summary>
    ''' One side of the header-to-rows association, hidden from list views. Recalculate walks this
    ''' collection to build the totals.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("CertificateofContractHeader-CertificateofContractRows", GetType(CertificateofContractRows))> _
    Public ReadOnly Property CertificateofContractRows() As XPCollection(Of CertificateofContractRows)
        Get
            Return GetCollection(Of CertificateofContractRows)("CertificateofContractRows")
        End Get
    End Property

    ''' <summary>
    ''' Works on the header passed in, not necessarily on Me, and reads that header's certificate
    ''' rows. The unit of work is committed only when _WidthCommit is True; otherwise the caller
    ''' must commit for the new totals to be stored.
    ''' </summary>
    Public Sub Recalculate(ByVal _uow As UnitOfWork, ByVal _CertificateofContractHeader As CertificateofContractHeader, Optional ByVal _WidthCommit As Boolean = False)
        Dim _CertificateofContractRows As CertificateofContractRows
        Dim _SumHuf As Double = 0
        Dim _SumDev As Double = 0
        ' Errors jump to ErrH below, which decides per error number whether execution continues.
        On Error GoTo ErrH
        ' Both totals are zeroed before the loop, and the sums are assigned only after it. A
        ' header with no rows therefore ends with AmountHUF and AmountDEV both at 0.
        _CertificateofContractHeader.AmountHUF = 0
        _CertificateofContractHeader.AmountDEV = 0
        For Each _CertificateofContractRows In _CertificateofContractHeader.CertificateofContractRows
            ' For each certificate row, the linked contract row's quantity is multiplied by its
            ' net price. Example: rows with QTT 2 at 100 and QTT 3 at 50 give AmountHUF = 2*100 +
            ' 3*50 = 350. The DEV sum is built the same way from NettoPriceDEV.
            _SumHuf += _CertificateofContractRows.ContractRows.QTT * _CertificateofContractRows.ContractRows.NettoPriceHUF
            _SumDev += _CertificateofContractRows.ContractRows.QTT * _CertificateofContractRows.ContractRows.NettoPriceDEV
        Next
        _CertificateofContractHeader.AmountHUF = _SumHuf
        _CertificateofContractHeader.AmountDEV = _SumDev
        If _WidthCommit = True Then
            _uow.CommitChanges()
        End If
        Exit Sub
ErrH:
        ' Errors 13 (type mismatch) and 91 (object reference not set, as with a certificate row
        ' that has no ContractRows) resume at the statement after the failing one. Such a row adds
        ' nothing to the affected sum, and the loop carries on with the next row.
        If Err.Number = 13 Then
            Resume Next
        End If
        If Err.Number = 91 Then
            Resume Next
        End If
    End Sub

End Class


''' <summary>
''' A file attachment that is reachable neither from navigation nor by direct creation, so it
''' appears only through its contract.
''' </summary>
<DefaultClassOptionsAttribute> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class DocumentFileData
    Inherits FileAttachmentBase

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _DocumentFileData As DocumentFileData

    Protected _Contracts As Contracts
    ''' <summary>
    ''' Persistent plus the association name let XPO pair this reference with the matching
    ''' collection end of the "Contracts-DocumentFileData" relation.
    ''' </summary>
    <PersistentAttribute()> _
    <Association("Contracts-DocumentFileData")> _
    Public Property Contracts() As Contracts
        Get
            Return _Contracts
        End Get
        Set(ByVal value As Contracts)
            SetPropertyValue(Of Contracts)("Contracts", _Contracts, value)
        End Set
    End Property

End Class

''' <summary>
''' Exactly one amount field is shown, chosen by the linked contract row's currency. HUF rows show
''' AmountHUF only; any other currency shows AmountDEV only.
''' </summary>
<AppearanceAttribute("Hide DEV parameters if Currency is HUF", AppearanceItemType:="ViewItem", Criteria:="ContractRows.CurrencyName.ShortName = 'HUF'", TargetItems:="AmountDEV", Context:="Any", Visibility:=ViewItemVisibility.Hide)>
<AppearanceAttribute("Hide DEV parameters if Currency is not HUF", AppearanceItemType:="ViewItem", Criteria:="ContractRows.CurrencyName.ShortName != 'HUF'", TargetItems:="AmountHUF", Context:="Any", Visibility:=ViewItemVisibility.Hide)>
<DefaultClassOptionsAttribute> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class ContractRowsDividePopup
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Only calls the base class, so a new instance starts with Percent, AmountHUF and AmountDEV
    ''' all at 0.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _Percent As Double
    Public Property Percent() As Double
        Get
            Return _Percent
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("Percent", _Percent, value)

        End Set
    End Property

    Private _AmountHUF As Double
    Public Property AmountHUF() As Double
        Get
            Return _AmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountHUF", _AmountHUF, value)

        End Set
    End Property

    Private _AmountDEV As Double
    Public Property AmountDEV() As Double
        Get
            Return _AmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("AmountDEV", _AmountDEV, value)

        End Set
    End Property

    Private _ContractRows As ContractRows
    ''' <summary>
    ''' Not browsable, so it cannot be picked in the UI and has to be set from code. The two
    ''' appearance rules above read its currency to choose the visible amount.
    ''' </summary>
    <Browsable(False)>
    Public Property ContractRows() As ContractRows
        Get
            Return _ContractRows
        End Get
        Set(ByVal value As ContractRows)
            SetPropertyValue(Of ContractRows)("ContractRows", _ContractRows, value)
        End Set
    End Property

End Class

''' <summary>
''' Appearance rules keyed on the linked contract row. CurrencyRate is hidden for HUF rows,
''' DateExecution for row types 0 and 2, and DateCreated for row type 3.
''' </summary>
<AppearanceAttribute("Show CurrencyRate when CurrencyName != HUF in FINAL", TargetItems:="CurrencyRate", Criteria:="ContractRows.CurrencyName.ShortName = 'HUF'", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Hide DateExecution when ContractRowsType != 1 in FINAL", TargetItems:="DateExecution", Criteria:="ContractRows.ContractRowsType In(0,2)", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Hide DateCreated when ContractRowsType = 3 in FINAL", TargetItems:="DateCreated", Criteria:="ContractRows.ContractRowsType = 3", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<NavigationItemAttribute(False)> _
<CreatableItem(False)> _
Public Class ContractRowsToFinalInvoice
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Set to the local time when the instance is constructed. The property has no setter, so the
    ''' value cannot be changed afterwards.
    ''' </summary>
    Private _DateCreated As Date = Now
    Public ReadOnly Property DateCreated() As Date
        Get
            Return _DateCreated
        End Get
    End Property

    Private _DateExecution As Date
    ''' <summary>
    ''' DateExecution is required on save only when the linked contract row's type is 1, the same
    ''' case in which the appearance rule leaves it visible.
    ''' </summary>
    <RuleRequiredFieldAttribute("ContractsRowsToFinalInvoice.DateExecution", DefaultContexts.Save, TargetCriteria:="ContractRows.ContractRowsType = 1")>
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    Private _Description As String
    <Size(-1)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 1. Because the field is hidden for HUF rows, those rows keep 1 unless code sets
    ''' another value.
    ''' </summary>
    Private _CurrencyRate As Double = 1
    Public Property CurrencyRate() As Double
        Get
            Return _CurrencyRate
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("CurrencyRate", _CurrencyRate, value)
        End Set
    End Property

    Private _ContractRows As ContractRows
    Public Property ContractRows() As ContractRows
        Get
            Return _ContractRows
        End Get
        Set(ByVal value As ContractRows)
            SetPropertyValue(Of ContractRows)("ContractRows", _ContractRows, value)
        End Set
    End Property

    Private _BankInformation As BankInformation
    <DataSourceCriteriaAttribute("LiquidAssests.CustomerFrom = '@This.ContractRows.Contracts.CustomersFrom' AND LiquidAssests.LiquidAssetsType = 1")>
    Public Property BankInformation() As BankInformation
        Get
            Return _BankInformation
        End Get
        Set(ByVal value As BankInformation)
            SetPropertyValue(Of BankInformation)("BankInformation", _BankInformation, value)
        End Set
    End Property

    <VisibleInListView(False)>
    Public ReadOnly Property InvoiceRows() As XPCollection(Of InvoiceRows)
        Get
            ' A new collection is built on every read. It selects invoice rows of the same
            ' contract, customer and CustomersFrom whose invoice type base is 0 or 1, that have no
            ' InvoiceRowsAdvance, and whose invoice is not editable, not storno and not proforma.
            ' ContractRows and its Contracts must be set before this is read, or the parameter
            ' lookups fail.
            Return New XPCollection(Of InvoiceRows)(Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("InvoiceHeader.Customers=? And InvoiceHeader.CustomersFrom=? And InvoiceHeader.InvoiceType.InvoiceTypeBase in (0,1) And IsNull(InvoiceRowsAdvance)=True And InvoiceHeader.IsEditable=False And InvoiceHeader.IsStorno=False And InvoiceHeader.IsProforma=False AND ContractRows.Contracts=?", Me.ContractRows.Contracts.Customers, Me.ContractRows.Contracts.CustomersFrom, Me.ContractRows.Contracts))
        End Get
    End Property

End Class

''' <summary>
''' Customers is hidden whenever IsMultipleSelection is True, so a single customer is only asked for
''' when one selection applies.
''' </summary>
<AppearanceAttribute("Hide Customers when IsMultipleSelection = True", AppearanceItemType:="ViewItem", Criteria:="IsMultipleSelection = True", TargetItems:="Customers", Context:="DetailView", Visibility:=ViewItemVisibility.Hide)>
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class ContractsCloneView
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _CustomersFrom As CustomersFrom
    ''' <summary>
    ''' ImmediatePostData sends a change at once, so the ContractTemplate lookup below is filtered
    ''' again by the newly chosen CustomersFrom.
    ''' </summary>
    <ImmediatePostData()>
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue(Of Customers)("Customers", _Customers, value)
        End Set
    End Property

    Private _ContractTemplate As ContractTemplate
    ''' <summary>
    ''' Only templates whose CustomersFrom equals this object's CustomersFrom are offered. While
    ''' CustomersFrom is empty, the filter compares against an empty value.
    ''' </summary>
    <DataSourceCriteriaAttribute("CustomersFrom='@This.CustomersFrom'")>
    Public Property ContractTemplate() As ContractTemplate
        Get
            Return _ContractTemplate
        End Get
        Set(ByVal value As ContractTemplate)
            SetPropertyValue(Of ContractTemplate)("ContractTemplate", _ContractTemplate, value)
        End Set
    End Property

    ''' <summary>
    ''' Both flags default to False and are only stored here. This class does not act on them.
    ''' </summary>
    Private _AreContractRowsClone As Boolean = False
    Public Property AreContractRowsClone() As Boolean
        Get
            Return _AreContractRowsClone
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("AreContractRowsClone", _AreContractRowsClone, value)
        End Set
    End Property

    Private _IsMultipleSelection As Boolean = False
    Public Property IsMultipleSelection() As Boolean
        Get
            Return _IsMultipleSelection
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsMultipleSelection", _IsMultipleSelection, value)
        End Set
    End Property

End Class

<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class ContractMileStone
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _ShortName As String
    ''' <summary>
    ''' A milestone cannot be saved without a ShortName.
    ''' </summary>
    <RuleRequiredFieldAttribute("ContractMileStone.ShortName", DefaultContexts.Save)>
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

End Class

''' <summary>
''' The same visibility rules as ContractRowsToFinalInvoice, keyed on the linked contract row's
''' currency and row type.
''' </summary>
<AppearanceAttribute("Show CurrencyRate when CurrencyName != HUF", TargetItems:="CurrencyRate", Criteria:="ContractRows.CurrencyName.ShortName = 'HUF'", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Hide DateExecution when ContractRowsType != 1", TargetItems:="DateExecution", Criteria:="ContractRows.ContractRowsType In(0,2)", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<AppearanceAttribute("Hide DateCreated when ContractRowsType = 3", TargetItems:="DateCreated", Criteria:="ContractRows.ContractRowsType = 3", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<NavigationItemAttribute(False)> _
<CreatableItemAttribute(False)> _
Public Class ContractsRowsToInvoice
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Holds the construction time and has no setter, so it never changes after creation.
    ''' </summary>
    Private _DateCreated As Date = Now
    Public ReadOnly Property DateCreated() As Date
        Get
            Return _DateCreated
        End Get
    End Property

    Private _DateExecution As Date
    ''' <summary>
    ''' Required on save only for contract rows of type 1, matching the visibility rule above.
    ''' </summary>
    <RuleRequiredFieldAttribute("ContractsRowsToInvoice.DateExecution", DefaultContexts.Save, TargetCriteria:="ContractRows.ContractRowsType = 1")>
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    Private _Description As String
    <Size(-1)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 1 and is hidden for HUF rows, so those rows keep that rate unless code changes
    ''' it.
    ''' </summary>
    Private _CurrencyRate As Double = 1
    Public Property CurrencyRate() As Double
        Get
            Return _CurrencyRate
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("CurrencyRate", _CurrencyRate, value)
        End Set
    End Property

    Private _ContractRows As ContractRows
    Public Property ContractRows() As ContractRows
        Get
            Return _ContractRows
        End Get
        Set(ByVal value As ContractRows)
            SetPropertyValue(Of ContractRows)("ContractRows", _ContractRows, value)
        End Set
    End Property

    Private _BankInformation As BankInformation
    <DataSourceCriteriaAttribute("LiquidAssests.CustomerFrom = '@This.ContractRows.Contracts.CustomersFrom' AND LiquidAssests.LiquidAssetsType = 1")>
    Public Property BankInformation() As BankInformation
        Get
            Return _BankInformation
        End Get
        Set(ByVal value As BankInformation)
            SetPropertyValue(Of BankInformation)("BankInformation", _BankInformation, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False. In fields, this class differs from ContractRowsToFinalInvoice by having
    ''' IsProforma instead of the InvoiceRows collection.
    ''' </summary>
    Private _IsProforma As Boolean = False
    Public Property IsProforma() As Boolean
        Get
            Return _IsProforma
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsProforma", _IsProforma, value)
        End Set
    End Property

End Class

''' <summary>
''' With these two rules, ActionFrequency 0, 3 and 4 hide both day fields. Frequency 2 shows only
''' DayOfExecution, and 1 and 5 show only DayOfExecutionInWeek.
''' </summary>
<AppearanceAttribute("Hide DayOfExecutionInWeek", TargetItems:="DayOfExecutionInWeek", Criteria:="ActionFrequency In(0,2,3,4)", Visibility:=ViewItemVisibility.Hide, Context:="Any")>
<AppearanceAttribute("Hide DayOfExecution", TargetItems:="DayOfExecution", Criteria:="ActionFrequency In(0,1,3,4,5)", Visibility:=ViewItemVisibility.Hide, Context:="Any")>
<NavigationItemAttribute(False)> _
<CreatableItemAttribute(False)> _
Public Class ContractRowsCloneView
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _DayOfExecutionInWeek As eDayOfWeek
    Public Property DayOfExecutionInWeek() As eDayOfWeek
        Get
            Return _DayOfExecutionInWeek
        End Get
        Set(ByVal value As eDayOfWeek)
            SetPropertyValue(Of eDayOfWeek)("DayOfExecutionInWeek", _DayOfExecutionInWeek, value)
        End Set
    End Property

    Private _DayOfExecution As eDayOfMonth
    Public Property DayOfExecution() As eDayOfMonth
        Get
            Return _DayOfExecution
        End Get
        Set(ByVal value As eDayOfMonth)
            SetPropertyValue(Of eDayOfMonth)("DayOfExecution", _DayOfExecution, value)
        End Set
    End Property

    ''' <summary>
    ''' A Long that starts at 0. This class applies no range check to it.
    ''' </summary>
    Private _ActionCount As Long
    Public Property ActionCount() As Long
        Get
            Return _ActionCount
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("ActionCount", _ActionCount, value)
        End Set
    End Property

    Private _ActionFrequency As eActionFrequency
    ''' <summary>
    ''' ImmediatePostData sends each change at once, so the two appearance rules re-evaluate and the
    ''' matching day field appears without saving.
    ''' </summary>
    <ImmediatePostData()> _
    Public Property ActionFrequency() As eActionFrequency
        Get
            Return _ActionFrequency
        End Get
        Set(ByVal value As eActionFrequency)
            SetPropertyValue(Of eActionFrequency)("ActionFrequency", _ActionFrequency, value)
        End Set
    End Property

End Class

''' <summary>
''' NonPersistent: instances are never written to the database and hold their values only in memory.
''' </summary>
<DefaultClassOptionsAttribute> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<NonPersistent()> _
Public Class ContractRowsModifyData
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Each value in this class is paired with a Boolean flag named after it, and every flag starts
    ''' False. The class itself neither reads the flags nor applies the values anywhere.
    ''' </summary>
    Private _DateExecution As Date
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property

    Private _IsDateExecution As Boolean = False
    Public Property IsDateExecution() As Boolean
        Get
            Return _IsDateExecution
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsDateExecution", _IsDateExecution, value)
        End Set
    End Property

    Private _PaymentOption As PaymentOption
    Public Property PaymentOption() As PaymentOption
        Get
            Return _PaymentOption
        End Get
        Set(ByVal value As PaymentOption)
            SetPropertyValue(Of PaymentOption)("PaymentOption", _PaymentOption, value)
        End Set
    End Property

    Private _IsPaymentOption As Boolean = False
    Public Property IsPaymentOption() As Boolean
        Get
            Return _IsPaymentOption
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsPaymentOption", _IsPaymentOption, value)
        End Set
    End Property

    ''' <summary>
    ''' NettoPriceHUF and NettoPriceDEV are plain Doubles that start at 0, with no currency rule
    ''' tying them together in this class.
    ''' </summary>
    Private _NettoPriceHUF As Double
    Public Property NettoPriceHUF() As Double
        Get
            Return _NettoPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("NettoPriceHUF", _NettoPriceHUF, value)
        End Set
    End Property

    Private _IsNettoPriceHUF As Boolean = False
    Public Property IsNettoPriceHUF() As Boolean
        Get
            Return _IsNettoPriceHUF
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsNettoPriceHUF", _IsNettoPriceHUF, value)
        End Set
    End Property

    Private _NettoPriceDEV As Double
    Public Property NettoPriceDEV() As Double
        Get
            Return _NettoPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("NettoPriceDEV", _NettoPriceDEV, value)
        End Set
    End Property

    Private _IsNettoPriceDEV As Boolean = False
    Public Property IsNettoPriceDEV() As Boolean
        Get
            Return _IsNettoPriceDEV
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsNettoPriceDEV", _IsNettoPriceDEV, value)
        End Set
    End Property

    Private _InvoicePeriod As String
    Public Property InvoicePeriod() As String
        Get
            Return _InvoicePeriod
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("InvoicePeriod", _InvoicePeriod, value)
        End Set
    End Property

    Private _IsInvoicePeriod As Boolean = False
    Public Property IsInvoicePeriod() As Boolean
        Get
            Return _IsInvoicePeriod
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsInvoicePeriod", _IsInvoicePeriod, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Size(-1) declares unlimited text length for the description.
    ''' </summary>
    <Size(-1)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    Private _IsDescription As Boolean = False
    Public Property IsDescription() As Boolean
        Get
            Return _IsDescription
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsDescription", _IsDescription, value)
        End Set
    End Property

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property

    Private _IsShortName As Boolean = False
    Public Property IsShortName() As Boolean
        Get
            Return _IsShortName
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsShortName", _IsShortName, value)
        End Set
    End Property

    ''' <summary>
    ''' The remaining reference values, from VAT to CostHolder, start as Nothing until set, each
    ''' alongside its own False flag.
    ''' </summary>
    Private _VAT As VAT
    Public Property VAT() As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue(Of VAT)("VAT", _VAT, value)
        End Set
    End Property

    Private _IsVAT As Boolean = False
    Public Property IsVAT() As Boolean
        Get
            Return _IsVAT
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsVAT", _IsVAT, value)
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

    Private _IsJobNumberObjects As Boolean = False
    Public Property IsJobNumberObjects() As Boolean
        Get
            Return _IsJobNumberObjects
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsJobNumberObjects", _IsJobNumberObjects, value)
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

    Private _IsUniqueObjects As Boolean = False
    Public Property IsUniqueObjects() As Boolean
        Get
            Return _IsUniqueObjects
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsUniqueObjects", _IsUniqueObjects, value)
        End Set
    End Property

    Private _Controlling As Controlling
    Public Property Controlling() As Controlling
        Get
            Return _Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue(Of Controlling)("Controlling", _Controlling, value)
        End Set
    End Property

    Private _IsControlling As Boolean = False
    Public Property IsControlling() As Boolean
        Get
            Return _IsControlling
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsControlling", _IsControlling, value)
        End Set
    End Property

    Private _CostHolder As CostHolder
    Public Property CostHolder() As CostHolder
        Get
            Return _CostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue(Of CostHolder)("CostHolder", _CostHolder, value)
        End Set
    End Property

    Private _IsCostHolder As Boolean = False
    Public Property IsCostHolder() As Boolean
        Get
            Return _IsCostHolder
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsCostHolder", _IsCostHolder, value)
        End Set
    End Property

End Class
