' Defines the persistent general-ledger document header (an XPO BaseObject). It holds the
' persisted header fields, a set of non-persistent row_ fields that buffer the values of the next
' ledger row, and the GLRows and GLFileData collections. Setters copy values between related
' fields only when the user edits a value, not while the session loads or saves objects. On save,
' the rows are renumbered so a new row goes last. Reconfigure_RateDiff rebuilds one separate
' rate-difference document from the partner rows of a bank, cash or compensation header and
' commits the object space.
Imports System
Imports System.ComponentModel

Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Linq
Imports DevExpress.ExpressApp.Security
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

''' <summary>
''' The appearance rules hide the foreign-currency fields when the currency is HUF for the listed
''' document types, and hide the row_ entry fields once IsEditable is False. The validation rules
''' check the row entry fields in the ToTable contexts. The last rule blocks every save while the
''' ledger year of DateExecution is marked closed.
''' </summary>
<DefaultClassOptionsAttribute(), NavigationItem(False), CreatableItem(False)>
<Appearance("Hide DEV properties when HUF is selected in GeneralLedger", TargetItems:="CurrencyRate; row_AmountDEV", Criteria:="CurrencyName.ShortName = 'HUF' and GLDocumentType in (0,1,3,4,5)", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")>
<Appearance("Hide CustomersFrom", TargetItems:="CustomersFrom", Criteria:="(IsNull(CustomersFrom))=False", Enabled:=False, Context:="DetailView")>
<Appearance("Hide row_ info when IsEditable=False", AppearanceItemType:="ViewItem", TargetItems:="row_GLHeader; row_DebitChartOfAccounts; row_CreditChartOfAccounts; row_AmountHUF; row_AmountDEV; row_LiquidAssets; row_Customer; row_DateVAT; row_VAT; row_NoteRows; row_UniqueObjects; row_Controlling; row_JobNumberObjects;  row_CostPlace; row_CostHolder; row_ConnectInfo;", Criteria:="IsEditable=False", Visibility:=ViewItemVisibility.Hide)>
<RuleCriteria("RuleCriteria GLHeader-row_VAT-GLCassa", "aToTable_GLCassa_Contexts", "row_VAT.InversState=False", "Fordított ÁFA nem választható ki !")>
<RuleCriteria("RuleCriteria GLHeader-row_Controlling", "aToTable_GLAccounts_Contexts", "(row_Controlling.IsParent=False) or (Rule5DMatrix.RequireControlling=False and isnull(row_Controlling)=True)", "Gyüjtő kontrollszám nem választható ki!", SkipNullOrEmptyValues:=False)>
<RuleCriteria("RuleCriteria GLHeader-row_DebitChartOfAccounts", "aToTable_GLMixed_Contexts", "row_DebitChartOfAccounts.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)>
<RuleCriteria("RuleCriteria GLHeader-row_CreditChartOfAccounts", "aToTable_GLMixed_Contexts", "row_CreditChartOfAccounts.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)>
<RuleCriteria("RuleCriteria GLHeader-ChartOfAccountsYearState-Save", "*", "ChartOfAccountsYearState=False", "Zárolt főkönyvi év, nem lehet bizonylatot rögzíteni, módosítani! ", SkipNullOrEmptyValues:=True)>
<DefaultProperty("DocumentNumber")> _
Public Class GLHeader
    Inherits BaseObject
    ''' <summary>
    ''' XPO needs the session constructor both to create new instances and to load existing rows.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    ''' <summary>
    ''' AfterConstruction runs for objects created in code. It sets the currency to the HUF record
    ''' on each construction, and sets the type, editable and storno defaults only for objects not
    ''' yet saved.
    ''' </summary>
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' FindObject returns Nothing when no CurrencyName has ShortName HUF, so CurrencyName can
        ' start empty.
        Me.CurrencyName = Me.Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", "HUF"))
        If Me.Session.IsNewObject(Me) Then
            Me.GLDocumentType = eGLDocumentType.eGLMixed
            Me.IsEditable = True
            Me.IsStorno = False
        End If
    End Sub
    ''' <summary>
    ''' Renumbers rows before the header is written, so the stored RowIndex values stay continuous
    ''' from zero.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        ' A header queued for deletion is skipped, because its rows would be deleted anyway.
        If Not Me.Session.IsObjectToDelete(Me) Then
            If Me.GLRows.Count > 0 Then
                ReorderRows()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Makes RowIndex a gapless sequence 0, 1, 2 and so on. Rows already saved keep their sorted
    ''' order, and a row that is still new goes after them. Only rows whose index changes are saved
    ''' again.
    ''' </summary>
    Private Sub ReorderRows()
        Dim RowOfHeader As GLRows
        Dim newRow As GLRows = Nothing
        Dim newRowNr As Long = 0
        Dim GLRowsTemp As New ArrayList
        ' The RowIndex sort must be in place before the loop, because the loop's order decides the
        ' new numbers.
        Me.GLRows.Sorting.Add(New DevExpress.Xpo.SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
        For Each RowOfHeader In Me.GLRows
            ' A new row is held back rather than added, so it can be placed after all saved rows.
            If Me.Session.IsNewObject(RowOfHeader) Then
                newRow = RowOfHeader
            Else
                GLRowsTemp.Add(RowOfHeader)
            End If
        Next
        If Not newRow Is Nothing Then
            GLRowsTemp.Add(newRow)
        End If
        ' Example: saved rows with indexes 0, 2, 5 and one new row get 0, 1, 2 and 3. The row
        ' already at 0 is not saved again.
        For Each RowOfHeader In GLRowsTemp
            If Not RowOfHeader.RowIndex = newRowNr Then
                RowOfHeader.RowIndex = newRowNr
                RowOfHeader.Save()
            End If
            newRowNr += 1
        Next
    End Sub
    ''' <summary>
    ''' Derives the HUF amount from the foreign amount and the rate, and is called from the
    ''' CurrencyRate and row_AmountDEV setters. A zero foreign amount always clears the HUF amount.
    ''' For document types outside the five listed, a non-zero foreign amount leaves the HUF amount
    ''' as it was.
    ''' </summary>
    Private Sub RecalculateAmountHUF()
        If Not row_AmountDEV = 0 Then
            If Me.GLDocumentType = eGLDocumentType.eGLMixed _
                Or Me.GLDocumentType = eGLDocumentType.eGLAccount _
                    Or Me.GLDocumentType = eGLDocumentType.eGLCassa _
                        Or Me.GLDocumentType = eGLDocumentType.eGLCompensation _
                            Or Me.GLDocumentType = eGLDocumentType.eGLRateDiff Then
                ' Rounds to two decimals with midpoint away from zero. For example, 3 * 0.125 =
                ' 0.375 gives 0.38.
                Me.row_AmountHUF = Math.Round(Me.row_AmountDEV * Me.CurrencyRate, 2, MidpointRounding.AwayFromZero)
            End If
        Else
            row_AmountHUF = 0
        End If
    End Sub
    ''' <summary>
    ''' Aggregated: attached file records belong to the header and are deleted with it.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("GLHeader-GLFileData", GetType(GLFileData))> _
    <Aggregated()> _
    <ExpandObjectMembers(ExpandObjectMembers.Never)> _
    Public ReadOnly Property GLFileData() As XPCollection(Of GLFileData)
        Get
            Return GetCollection(Of GLFileData)("GLFileData")
        End Get
    End Property
    ''' <summary>
    ''' The count goes through the GLRows collection, so reading it loads that collection.
    ''' </summary>
    Public ReadOnly Property GLRowsCount() As Long
        Get
            Return Me.GLRows.Count()
        End Get
    End Property
    Private _GLDocumentType As eGLDocumentType
    ''' <summary>
    ''' Selects the document kind. It decides which HUF recalculation applies, whether
    ''' DocumentNumber is copied to row_ConnectInfo, which Rule5DforGL record Rule5DMatrix finds,
    ''' and which subclass cast Reconfigure_RateDiff uses.
    ''' </summary>
    Public Property GLDocumentType() As eGLDocumentType
        Get
            Return _GLDocumentType
        End Get
        Set(ByVal value As eGLDocumentType)
            SetPropertyValue("GLDocumentType", _GLDocumentType, value)
        End Set
    End Property
    Private _CustomersFrom As CustomersFrom
    <RuleRequiredField("GLAccounts-CustomersFrom", "aFinal_GLAccount_Context")> _
    <RuleRequiredField("GLCassa-CustomersFrom", "aFinal_GLCassa_Context")> _
    <RuleRequiredField("GLCassa-CustomersFrom1", "aFinalAndNew_GLCassa_Context")> _
    <RuleRequiredField("GLMixed-CustomersFrom", "aFinal_GLMixed_Context")> _
    <ImmediatePostData()> _
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _DocumentNumber As String
    <RuleRequiredField("GLHeader.DocumentNumber.GLAccounts", "aFinal_GLAccount_Context")> _
    <RuleRequiredField("GLHeader.DocumentNumber.GLBank.Final", "aFinal_GLBank_Context")> _
    <RuleRequiredField("GLHeader.DocumentNumber.GLBank.FinalAndNew", "aFinalAndNew_GLBank_Context")> _
    <ImmediatePostData(True)> _
    <NonCloneable()> _
    Public Overridable Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            ' SetPropertyValue stores the value first, so the copy below reads the new number.
            SetPropertyValue("DocumentNumber", _DocumentNumber, value)
            ' The copy runs only for user edits. Without this guard, loading or saving an account
            ' document would overwrite row_ConnectInfo.
            If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then
                If Me.GLDocumentType = eGLDocumentType.eGLAccount Then
                    Me.row_ConnectInfo = Me.DocumentNumber
                End If
            End If
        End Set
    End Property
    Private _RegistryNumber As String
    <NonCloneable()> _
    Public Property RegistryNumber() As String
        Get
            Return _RegistryNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("RegistryNumber", _RegistryNumber, value)
        End Set
    End Property
    Private _DateCreated As Date
    <RuleRequiredField("GLHeader.DateCreated", "aFinal_GLAccount_Context")> _
    Public Property DateCreated() As Date
        Get
            Return _DateCreated
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateCreated", _DateCreated, value)
        End Set
    End Property
    Private _DateExecution As Date
    <RuleRequiredField("GLHeader.DateExecution", "aFinal_GLAccount_Context")> _
    <RuleRequiredField("GLBank.DateExecution.Final", "aFinalAndNew_GLBank_Context")> _
    <RuleRequiredField("GLBank.DateExecution.FinalAndNew", "aFinal_GLBank_Context")> _
    <RuleRequiredField("GLMixed-DateExecution", "aFinal_GLMixed_Context")> _
    <RuleRequiredField("GLHeader.DateExecution.Defaultcontexts.Save", DefaultContexts.Save)> _
    Public Property DateExecution() As Date
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As Date)
            ' The steps below the store have no loading or saving guard, so they also run whenever
            ' this property is assigned during load.
            SetPropertyValue("DateExecution", _DateExecution, value)
            ' An unset Date equals Nothing, so the VAT date follows the execution date only until
            ' it is given a value of its own.
            If Me.row_DateVAT = Nothing Then
                row_DateVAT = value
            End If
            ' For GLBank instances with a selected liquid asset, both balances are recalculated as
            ' of the new date.
            If TypeOf Me Is GLBank AndAlso Me.row_LiquidAssets IsNot Nothing Then
                CType(Me, GLBank).BallanceHUF = CType(Me, GLBank).GetBallanceHUF(Me.row_LiquidAssets, value)
                CType(Me, GLBank).BallanceDEV = CType(Me, GLBank).GetBallanceDEV(Me.row_LiquidAssets, value)
            End If
        End Set
    End Property
    Public ReadOnly Property DateExecutionYear() As String
        Get
            ' Year as text, usable for grouping in list views.
            Return Me.DateExecution.Date.Year.ToString
        End Get
    End Property
    Public ReadOnly Property DateExecutionQuarter() As String
        Get
            ' Quarter number from DatePart, padded by AlignStr to width 2 and followed by a fixed
            ' text suffix.
            Return GeneralFunction.AlignStr(DateAndTime.DatePart(DateInterval.Quarter, Me.DateExecution).ToString, GeneralFunction.eDirection.Left, " ", 2) & ". NÉ."
        End Get
    End Property
    Public ReadOnly Property DateExecutionMonth() As String
        Get
            ' Month number padded to width 2, followed by the month name. The name comes from the
            ' current culture through Format with "MMMM".
            Return String.Format("{0}. {1}", GeneralFunction.AlignStr(Me.DateExecution.Date.Month.ToString, GeneralFunction.eDirection.Left, " ", 2), Format(Me.DateExecution, "MMMM"))
        End Get
    End Property
    Public ReadOnly Property DateExecutionWeekOfYear() As String
        Get
            ' Week of the year from DatePart with the default first-day and first-week settings,
            ' padded to width 2 and followed by a fixed text suffix.
            Return GeneralFunction.AlignStr(DateAndTime.DatePart(DateInterval.WeekOfYear, Me.DateExecution), GeneralFunction.eDirection.Left, " ", 2) & ". hét"
        End Get
    End Property
    Public ReadOnly Property DateExecutionString() As Date
        Get
            Return Me.DateExecution.Date.ToString("d")
        End Get
    End Property
    Private _DatePayment As Date
    <RuleRequiredField("GLHeader.DatePayment", "aFinal_GLAccount_Context")> _
    Public Property DatePayment() As Date
        Get
            Return _DatePayment
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DatePayment", _DatePayment, value)
        End Set
    End Property
    Private _NoteHeader As String
    ''' <summary>
    ''' Size(-1) maps the column to unlimited text.
    ''' </summary>
    <Size(-1)> _
    Public Property NoteHeader() As String
        Get
            Return _NoteHeader
        End Get
        Set(ByVal value As String)
            ' The header note is stored before the optional copy below.
            SetPropertyValue("NoteHeader", _NoteHeader, value)
            If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then
                ' The header note is copied to the row note only if the row note is still empty,
                ' so text the user has typed there is never replaced.
                If Not String.IsNullOrEmpty(value) And String.IsNullOrEmpty(Me.row_NoteRows) Then
                    Me.row_NoteRows = value
                End If
            End If
        End Set
    End Property
    Private _CurrencyName As CurrencyName
    <RuleRequiredField("GLHeader.CurrencyName", "aFinal_GLAccount_Context")> _
    Public Property CurrencyName() As CurrencyName
        Get
            Return _CurrencyName
        End Get
        Set(ByVal value As CurrencyName)
            SetPropertyValue("CurrencyName", _CurrencyName, value)
        End Set
    End Property
    ''' <summary>
    ''' Starts at 1, so an amount entered before any rate is set converts one to one.
    ''' </summary>
    Private _CurrencyRate As Double = 1
    ''' <summary>
    ''' For non-HUF currencies in the ToTable account contexts, the rate must be at least 2.
    ''' </summary>
    <RuleRange("GLHeader.CurrencyName.ToTable", "aToTable_GLAccounts_Contexts", 2, 999999999999999999, TargetCriteria:="CurrencyName.ShortName != 'HUF'")> _
    <ImmediatePostData(True)> _
    Public Property CurrencyRate() As Double
        Get
            Return Me._CurrencyRate
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CurrencyRate", _CurrencyRate, value)
            ' Recalculation runs only for user edits. A rate loaded from the database does not
            ' change the stored row amounts.
            If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then RecalculateAmountHUF()
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True. Reconfigure_RateDiff sets it to False on generated documents, and the
    ''' appearance rule then hides the row_ entry fields.
    ''' </summary>
    Private _IsEditable As Boolean = True
    <NonCloneable()> _
    <ImmediatePostData()> _
    Public Property IsEditable() As Boolean
        Get
            Return _IsEditable
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsEditable", _IsEditable, value)
        End Set
    End Property
    Private _IsStorno As Boolean = False
    <NonCloneable()> _
    Public Property IsStorno() As Boolean
        Get
            Return _IsStorno
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsStorno", _IsStorno, value)
        End Set
    End Property
    Private _HUNumberToText As String
    Public Property HUNumberToText() As String
        Get
            Return _HUNumberToText
        End Get
        Set(ByVal value As String)
            SetPropertyValue("HUNumberToText", _HUNumberToText, value)
        End Set
    End Property
    Private _CashHandler As String
    <Size(-1)> _
    <RuleRequiredField("CashType-GLHeader", "aFinal_GLCassa_Context", TargetCriteria:="GLDocumentType=3")> _
    <RuleRequiredField("CashType-GLHeader-FN", "aFinalAndNew_GLCassa_Context", TargetCriteria:="GLDocumentType=3")>
    Public Property CashHandler() As String
        Get
            Return _CashHandler
        End Get
        Set(ByVal value As String)
            SetPropertyValue("CashHandler", _CashHandler, value)
        End Set
    End Property
    ''' <summary>
    ''' Links to the invoice a document was imported from.
    ''' </summary>
    Private _ImportedInvoice As InvoiceHeader
    Public Property ImportedInvoice() As InvoiceHeader
        Get
            Return _ImportedInvoice
        End Get
        Set(ByVal value As InvoiceHeader)
            SetPropertyValue("ImportedInvoice", _ImportedInvoice, value)
        End Set
    End Property
    Private _ImportedRegistryHeader As RegistryHeader
    Public Property ImportedRegistryHeader() As RegistryHeader
        Get
            Return _ImportedRegistryHeader
        End Get
        Set(ByVal value As RegistryHeader)
            SetPropertyValue("ImportedRegistryHeader", _ImportedRegistryHeader, value)
        End Set
    End Property
    ''' <summary>
    ''' Browsable(False) keeps this Guid out of the UI; it is only set and read in code.
    ''' </summary>
    Private _ImportedOther As Guid
    <Browsable(False)> _
    Public Property ImportedOther() As Guid
        Get
            Return _ImportedOther
        End Get
        Set(ByVal value As Guid)
            SetPropertyValue("ImportedOther", _ImportedOther, value)
        End Set
    End Property

    Private _GLOpenCloseHeader As GLOpenCloseHeader
    <Browsable(False)> _
    Public Property GLOpenCloseHeader() As GLOpenCloseHeader
        Get
            Return _GLOpenCloseHeader
        End Get
        Set(ByVal value As GLOpenCloseHeader)
            SetPropertyValue("GLOpenCloseHeader", _GLOpenCloseHeader, value)
        End Set
    End Property

    ''' <summary>
    ''' Backing field with no property here, so nothing in this file reads or writes it.
    ''' </summary>
    Private _row_GLHeader As GLHeader

    ''' <summary>
    ''' The row_ fields are NonPersistent. They hold the values of one row being entered on the
    ''' header form and are never stored with the header.
    ''' </summary>
    Private _row_DebitChartOfAccounts As ChartOfAccounts
    <NonPersistent()> _
    <DataSourceCriteria("AccountYear=GetYear('@This.DateExecution')")>
    <RuleRequiredField("GLMixed-row_DebitChartOfAccounts", "aToTable_GLMixed_Contexts")>
    <VisibleInListView(False)> _
    Public Property row_DebitChartOfAccounts() As ChartOfAccounts
        Get
            Return Me._row_DebitChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("row_DebitChartOfAccounts", _row_DebitChartOfAccounts, value)
        End Set
    End Property
    Private _row_CreditChartOfAccounts As ChartOfAccounts
    <NonPersistent()> _
    <DataSourceCriteria("AccountYear=GetYear('@This.DateExecution')")>
    <RuleRequiredField("GLMixed-row_CreditChartOfAccounts", "aToTable_GLMixed_Contexts")>
    <VisibleInListView(False)> _
    Public Property row_CreditChartOfAccounts() As ChartOfAccounts
        Get
            Return Me._row_CreditChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("row_CreditChartOfAccounts", _row_CreditChartOfAccounts, value)
        End Set
    End Property
    Private _row_AmountHUF As Double
    <NonPersistent()> _
    <ImmediatePostData(True)>
    <RuleValueComparison("GLMixed-row_AmountHUF", "aToTable_GLMixed_Contexts", ValueComparisonType.GreaterThanOrEqual, 0)>
    <RuleValueComparison("GLCassa-row_AmountHUF", "aToTable_GLCassa_Contexts", ValueComparisonType.NotEquals, 0)>
    <RuleValueComparison("GLBank-row_AmountHUF", "aToTable_GLBank_Contexts", ValueComparisonType.NotEquals, 0)>
    <RuleValueComparison("GLCompensation-row_AmountHUF", "aToTable_GLCompensation_Contexts", ValueComparisonType.NotEquals, 0)>
    <VisibleInListView(False)> _
    Public Overridable Property row_AmountHUF() As Double
        Get
            Return Me._row_AmountHUF
        End Get
        Set(ByVal value As Double)
            ' Overridable, so a subclass can change how the HUF amount is stored or derived.
            SetPropertyValue("row_AmountHUF", _row_AmountHUF, value)
        End Set
    End Property
    Private _row_AmountDEV As Double
    <NonPersistent()> _
    <ImmediatePostData(True)>
    <RuleValueComparison("GLMixed-row_AmountDEV", "aToTable_GLMixed_Contexts", ValueComparisonType.GreaterThanOrEqual, 0, TargetCriteria:="CurrencyName.ShortName != 'HUF'")>
    <RuleValueComparison("GLCompensation-row_AmountDEV", "aToTable_GLCompensation_Contexts", ValueComparisonType.NotEquals, 0, TargetCriteria:="CurrencyName.ShortName != 'HUF'")>
    <VisibleInListView(False)> _
    Public Overridable Property row_AmountDEV() As Double
        Get
            Return Me._row_AmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_AmountDEV", _row_AmountDEV, value)
            ' A new foreign amount recomputes row_AmountHUF with the current rate, but only for
            ' user edits.
            If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then RecalculateAmountHUF()
        End Set
    End Property
    Private _row_LiquidAssets As LiquidAssets
    <NonPersistent()> _
    <VisibleInListView(False)> _
    Public Property row_LiquidAssets() As LiquidAssets
        Get
            Return Me._row_LiquidAssets
        End Get
        Set(ByVal value As LiquidAssets)
            SetPropertyValue("row_LiquidAssets", _row_LiquidAssets, value)
        End Set
    End Property
    Private _row_Customer As Customers
    <NonPersistent()> _
    <ImmediatePostData(True)> _
    <VisibleInListView(False)> _
    Public Overridable Property row_Customer() As Customers
        Get
            Return Me._row_Customer
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("row_Customer", _row_Customer, value)
            ' Checks both session flags so this default is not applied while objects load or save.
            If Not Me.Session.IsObjectsSaving And Not Me.Session.IsObjectsLoading Then
                If value IsNot Nothing Then
                    ' In VB, comparing a string to "" is also true when it is Nothing, so an unset
                    ' cash handler gets the customer's name. A handler name already filled in is
                    ' kept.
                    If Me.CashHandler = "" Then
                        Me.CashHandler = value.Name
                    End If
                End If
            End If
        End Set
    End Property
    Private _row_DateVAT As Date
    <NonPersistent()> _
    <RuleRequiredField("GLHeader.row_DateVAT", "aToTable_GLAccounts_Contexts")> _
    <VisibleInListView(False)> _
    Public Property row_DateVAT() As Date
        Get
            Return _row_DateVAT
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("row_DateVAT", _row_DateVAT, value)
        End Set
    End Property
    Private _row_VAT As VAT
    <NonPersistent()> _
    <VisibleInListView(False)> _
    <RuleRequiredField("GLHeader.row_VAT.ToTable", "aToTable_GLAccounts_Contexts")> _
    Public Property row_VAT() As VAT
        Get
            Return _row_VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue("row_VAT", _row_VAT, value)
        End Set
    End Property
    Private _row_NoteRows As String
    <NonPersistent()> _
    <Size(-1)> _
    <VisibleInListView(False)> _
    Public Property row_NoteRows() As String
        Get
            Return _row_NoteRows
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_NoteRows", _row_NoteRows, value)
        End Set
    End Property
    Private _row_Controlling As Controlling
    <NonPersistent()> _
    <VisibleInListView(False)> _
    <RuleRequiredField("GLHeader-row_Controlling-aToTable_GLAccounts_Contexts", "aToTable_GLAccounts_Contexts", TargetCriteria:="Rule5DMatrix.RequireControlling=True")> _
    Public Overridable Property row_Controlling() As Controlling
        Get
            Return _row_Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue("row_Controlling", _row_Controlling, value)
        End Set
    End Property
    Private _row_CostPlace As CostPlace
    <NonPersistent()> _
    <VisibleInListView(False)> _
    <RuleRequiredField("GLHeader-row_CostPlace-aToTable_GLAccounts_Contexts", "aToTable_GLAccounts_Contexts", TargetCriteria:="Rule5DMatrix.RequireCostPlace=True")> _
    Public Property row_CostPlace() As CostPlace
        Get
            Return _row_CostPlace
        End Get
        Set(ByVal value As CostPlace)
            SetPropertyValue("row_CostPlace", _row_CostPlace, value)
        End Set
    End Property
    Private _row_CostHolder As CostHolder
    <NonPersistent()> _
    <VisibleInListView(False)> _
    <RuleRequiredField("GLHeader-row_CostHolder-aToTable_GLAccounts_Contexts", "aToTable_GLAccounts_Contexts", TargetCriteria:="Rule5DMatrix.RequireCostHolder=True")> _
    Public Property row_CostHolder() As CostHolder
        Get
            Return _row_CostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue("row_CostHolder", _row_CostHolder, value)
        End Set
    End Property
    Private _row_UniqueObjects As UniqueObjects
    <NonPersistent()> _
    <VisibleInListView(False)> _
    <RuleRequiredField("GLHeader-row_UniqueObjects-aToTable_GLAccounts_Contexts", "aToTable_GLAccounts_Contexts", TargetCriteria:="Rule5DMatrix.RequireUniqueObjects=True")> _
    Public Property row_UniqueObjects() As UniqueObjects
        Get
            Return _row_UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue("row_UniqueObjects", _row_UniqueObjects, value)
        End Set
    End Property
    Private _row_JobNumberObjects As JobNumberObjects
    <NonPersistent()> _
    <VisibleInListView(False)> _
    <RuleRequiredField("GLHeader-row_JobNumberObjects-aToTable_GLAccounts_Contexts", "aToTable_GLAccounts_Contexts", TargetCriteria:="Rule5DMatrix.RequireJobNumberObjects=True")> _
    Public Property row_JobNumberObjects() As JobNumberObjects
        Get
            Return _row_JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue("row_JobNumberObjects", _row_JobNumberObjects, value)
        End Set
    End Property
    ''' <summary>
    ''' Not cached: each read runs a session lookup for the Rule5DforGL record of the current
    ''' GLDocumentType, so it follows changes to the type. The result is Nothing when that type has
    ''' no record.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property Rule5DMatrix() As Rule5DMatrix
        Get
            Dim oRule5DforGL As Rule5DforGL = Me.Session.FindObject(Of Rule5DforGL)(CriteriaOperator.Parse("GLDocumentType=?", Me.GLDocumentType))
            If Not oRule5DforGL Is Nothing Then
                Return oRule5DforGL.Rule5DMatrix
            Else
                Return Nothing
            End If
        End Get
    End Property
    Private _IsRegistryGLAccounts As Boolean
    <Browsable(False)> _
    Public Property IsRegistryGLAccounts() As Boolean
        Get
            Return _IsRegistryGLAccounts
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsRegistryGLAccounts", _IsRegistryGLAccounts, value)
        End Set
    End Property
    Private _row_ConnectInfo As String
    <NonPersistent()> _
    <ImmediatePostData(True)>
    <RuleRequiredField("GLHeader.row_ConnectInfo", "aFinal_GLAccount_Context")> _
    <RuleRequiredField("GLHeader.row_ConnectInfo.GLCassa", "aToTable_GLCassa_Contexts", TargetCriteria:="row_PartnerType<>-1")> _
    <VisibleInListView(False)> _
    Public Overridable Property row_ConnectInfo() As String
        Get
            Return _row_ConnectInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue("row_ConnectInfo", _row_ConnectInfo, value)
        End Set
    End Property

    ''' <summary>
    ''' One-to-many association to the ledger rows. ReorderRows and Reconfigure_RateDiff both
    ''' enumerate it.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("GLHeader", GetType(GLRows))> _
    Public ReadOnly Property GLRows() As XPCollection(Of GLRows)
        Get
            Return GetCollection(Of GLRows)("GLRows")
        End Get
    End Property

    Public Sub Reconfigure_GLDetail()
    End Sub
    ''' <summary>
    ''' True only when a ChartOfAccountsYear record exists for the year of DateExecution and is
    ''' marked closed. A missing year record reads as open, so the class-level save rule does not
    ''' block it.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property ChartOfAccountsYearState() As Boolean
        Get
            Dim CurrentYear As Integer = Me.DateExecution.Year
            Dim oCurrentchartOfAccountsYear As ChartOfAccountsYear = Me.Session.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", CurrentYear))
            If oCurrentchartOfAccountsYear Is Nothing Then
                Return False
            Else
                Return oCurrentchartOfAccountsYear.IsClosed
            End If
        End Get
    End Property
    ''' <summary>
    ''' Rebuilds the rate-difference document of a bank, cash or compensation header from scratch.
    ''' The old linked document is removed, and for each partner row in foreign currency the row's
    ''' HUF value is compared with the account rate from PCIDetail. One GLMixed of type eGLRateDiff
    ''' then collects a row for each non-zero difference. The object's runtime type must match its
    ''' GLDocumentType, otherwise the CType casts throw. All changes are committed in the object
    ''' space passed in.
    ''' </summary>
    Public Sub Reconfigure_RateDiff(ByVal _p_ocur As XPObjectSpace, ByVal _p_GLHeader As GLHeader)
        Dim oGLMixed As GLMixed = Nothing
        Dim _GLRows As GLRows
        Dim _GLRows_RD As GLRows
        Dim _PCIDetail As PCIDetail
        Dim _PCIDetail_Rate As Double
        Dim _RateDiffAmountDEV As Double
        Dim _DebitChartOfAccounts_RD As ChartOfAccounts
        Dim _CreditChartOfAccounts_RD As ChartOfAccounts
        Dim _Controlling_RD As Controlling
        Dim oGLMixedNG As GLMixedNG
        ' The criteria "1=1" matches any record, so the first parameter record found supplies the
        ' accounts and controlling codes. Without one, nothing is changed.
        Dim oGLHeader_RateDiffParameter As GLHeader_RateDiffParameter = _p_ocur.FindObject(Of GLHeader_RateDiffParameter)(CriteriaOperator.Parse("1=1"))
        If oGLHeader_RateDiffParameter Is Nothing Then
            Exit Sub
        End If
        ' Win and loss accounts are looked up for the year of the header's DateExecution, so they
        ' match that year's chart of accounts.
        Dim RateDiffWinChartOfAccounts As ChartOfAccounts = oGLHeader_RateDiffParameter.GetChartOfAccounts(_p_GLHeader.DateExecution.Year, eWinLoss.eRateDiffWin)
        Dim RateDiffLossChartOfAccounts As ChartOfAccounts = oGLHeader_RateDiffParameter.GetChartOfAccounts(_p_GLHeader.DateExecution.Year, eWinLoss.eRateDiffLoss)
        Dim RateDiffWinControlling As Controlling = oGLHeader_RateDiffParameter.Controlling_RateDiff_Win
        Dim RateDiffLossControlling As Controlling = oGLHeader_RateDiffParameter.Controlling_RateDiff_Loss
        Dim _RateDif_AmountHUF_Win As Double = 0
        Dim _RateDif_AmountHUF_Loss As Double = 0
        ' The old rate-difference link is cleared and saved before the old document is deleted.
        ' The header then no longer points at an object being deleted. Other document types leave
        ' oGLMixed as Nothing.
        Select Case _p_GLHeader.GLDocumentType
            Case eGLDocumentType.eGLBank
                oGLMixed = CType(_p_GLHeader, GLBank).GLHeader_RateDiff
                CType(_p_GLHeader, GLBank).GLHeader_RateDiff = Nothing
                CType(_p_GLHeader, GLBank).Save()
            Case eGLDocumentType.eGLCassa
                oGLMixed = CType(_p_GLHeader, GLCassa).GLHeader_RateDiff
                CType(_p_GLHeader, GLCassa).GLHeader_RateDiff = Nothing
                CType(_p_GLHeader, GLCassa).Save()
            Case eGLDocumentType.eGLCompensation
                oGLMixed = CType(_p_GLHeader, GLCompensation).GLHeader_RateDiff
                CType(_p_GLHeader, GLCompensation).GLHeader_RateDiff = Nothing
                CType(_p_GLHeader, GLCompensation).Save()
        End Select
        If Not oGLMixed Is Nothing Then
            ' The rows are deleted before their header document, so a rerun never leaves
            ' duplicate difference rows from an earlier run; the rows below go on a new document.
            _p_ocur.Delete(oGLMixed.GLRows)
            _p_ocur.Delete(oGLMixed)
            oGLMixed = Nothing
        End If
        ' Only partner rows with a customer are looked at. Other rows never produce a difference.
        For Each _GLRows In _p_GLHeader.GLRows
            If _GLRows.CashType = eCashType.ePartner And Not _GLRows.Customer Is Nothing Then
                ' The last argument searches in the transaction, so changes not yet committed are
                ' seen. The match needs the same issuer, customer, partner type and connection
                ' info, and a non-HUF record of main type '01-Account'.
                _PCIDetail = _p_ocur.FindObject(Of PCIDetail)(CriteriaOperator.Parse("CustomersFrom=? and Customers=? and PartnerType=? and ConnectInfo=? and MainType='01-Account' and CurrencyName.ShortName<>'HUF'", _p_GLHeader.CustomersFrom, _GLRows.Customer, _GLRows.PartnerType, _GLRows.ConnectInfo), True)
                If _PCIDetail IsNot Nothing Then
                    ' A zero foreign account amount is skipped, which avoids a division by zero.
                    If Not _PCIDetail.AmountDEV_Account = 0 Then
                        ' The account rate is kept to four decimals. Example: 4000 HUF over 10
                        ' units gives 400.0000.
                        _PCIDetail_Rate = Math.Round(_PCIDetail.AmountHUF_Account / _PCIDetail.AmountDEV_Account, 4, MidpointRounding.AwayFromZero)
                        If Not _GLRows.AmountDEV = 0 Then
                            _RateDiffAmountDEV = 0
                            ' The difference is the row's foreign amount valued at the account
                            ' rate, minus its booked HUF. Example: 5 units at 400 less 1950 HUF
                            ' gives 50.
                            _RateDiffAmountDEV = (_GLRows.AmountDEV * _PCIDetail_Rate - _GLRows.AmountHUF)
                            ' Payables and receivables test the sign the opposite way. The row's
                            ' outgoing or incoming foreign amount decides whether the row's debit
                            ' or credit account is paired with the loss or win account. The
                            ' absolute difference goes into either the win or the loss amount.
                            Select Case _GLRows.PartnerType
                                Case ePartnerType.ePayabels
                                    If _GLRows.OutAmountDEV > 0 Then
                                        If _RateDiffAmountDEV < 0 Then
                                            _DebitChartOfAccounts_RD = RateDiffLossChartOfAccounts
                                            _CreditChartOfAccounts_RD = _GLRows.DebitChartOfAccounts
                                            _RateDif_AmountHUF_Win = Math.Abs(_RateDiffAmountDEV)
                                            _RateDif_AmountHUF_Loss = 0
                                        Else
                                            _DebitChartOfAccounts_RD = _GLRows.DebitChartOfAccounts
                                            _CreditChartOfAccounts_RD = RateDiffWinChartOfAccounts
                                            _RateDif_AmountHUF_Win = 0
                                            _RateDif_AmountHUF_Loss = Math.Abs(_RateDiffAmountDEV)
                                        End If
                                    ElseIf _GLRows.InAmountDEV > 0 Then
                                        If _RateDiffAmountDEV < 0 Then
                                            _DebitChartOfAccounts_RD = RateDiffLossChartOfAccounts
                                            _CreditChartOfAccounts_RD = _GLRows.CreditChartOfAccounts
                                            _RateDif_AmountHUF_Win = Math.Abs(_RateDiffAmountDEV)
                                            _RateDif_AmountHUF_Loss = 0
                                        Else
                                            _DebitChartOfAccounts_RD = _GLRows.CreditChartOfAccounts
                                            _CreditChartOfAccounts_RD = RateDiffWinChartOfAccounts
                                            _RateDif_AmountHUF_Win = 0
                                            _RateDif_AmountHUF_Loss = Math.Abs(_RateDiffAmountDEV)
                                        End If
                                    End If
                                Case ePartnerType.eReceivables
                                    If _GLRows.OutAmountDEV > 0 Then
                                        If _RateDiffAmountDEV > 0 Then
                                            _DebitChartOfAccounts_RD = RateDiffLossChartOfAccounts
                                            _CreditChartOfAccounts_RD = _GLRows.DebitChartOfAccounts
                                            _RateDif_AmountHUF_Win = Math.Abs(_RateDiffAmountDEV)
                                            _RateDif_AmountHUF_Loss = 0
                                        Else
                                            _DebitChartOfAccounts_RD = _GLRows.DebitChartOfAccounts
                                            _CreditChartOfAccounts_RD = RateDiffWinChartOfAccounts
                                            _RateDif_AmountHUF_Win = 0
                                            _RateDif_AmountHUF_Loss = Math.Abs(_RateDiffAmountDEV)
                                        End If
                                    ElseIf _GLRows.InAmountDEV > 0 Then
                                        If _RateDiffAmountDEV > 0 Then
                                            _DebitChartOfAccounts_RD = RateDiffLossChartOfAccounts
                                            _CreditChartOfAccounts_RD = _GLRows.CreditChartOfAccounts
                                            _RateDif_AmountHUF_Win = Math.Abs(_RateDiffAmountDEV)
                                            _RateDif_AmountHUF_Loss = 0
                                        Else
                                            _DebitChartOfAccounts_RD = _GLRows.CreditChartOfAccounts
                                            _CreditChartOfAccounts_RD = RateDiffWinChartOfAccounts
                                            _RateDif_AmountHUF_Win = 0
                                            _RateDif_AmountHUF_Loss = Math.Abs(_RateDiffAmountDEV)
                                        End If
                                    End If
                            End Select
                            ' A zero difference creates no row. The header is created only once,
                            ' the first time a non-zero difference occurs.
                            If Not _RateDiffAmountDEV = 0 Then
                                If oGLMixed Is Nothing Then oGLMixed = _p_ocur.CreateObject(Of GLMixed)()
                                oGLMixed.CustomersFrom = _p_GLHeader.CustomersFrom
                                ' A document number is drawn from the generator of the same issuer
                                ' only while the number is still empty, so later rows do not use
                                ' up more numbers.
                                oGLMixedNG = _p_ocur.FindObject(Of GLMixedNG)(CriteriaOperator.Parse("CustomersFrom=?", oGLMixed.CustomersFrom), True)
                                If oGLMixedNG IsNot Nothing Then
                                    If oGLMixed.DocumentNumber = "" Then
                                        oGLMixed.DocumentNumber = oGLMixedNG.NumberGenerator.GetNewNumber(oGLMixedNG.NumberGenerator, "", "")
                                    End If
                                End If
                                oGLMixed.DateExecution = _p_GLHeader.DateExecution
                                oGLMixed.DateCreated = _p_GLHeader.DateCreated
                                ' The generated document is always in HUF with rate 1 and is
                                ' marked not editable, so its row_ entry fields stay hidden.
                                oGLMixed.CurrencyRate = 1
                                oGLMixed.GLDocumentType = eGLDocumentType.eGLRateDiff
                                oGLMixed.IsEditable = False
                                oGLMixed.IsStorno = False
                                oGLMixed.CurrencyName = _p_ocur.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
                                oGLMixed.Save()
                                _GLRows_RD = _p_ocur.CreateObject(Of GLRows)()
                                ' The win amount becomes the incoming HUF and the loss amount the
                                ' outgoing HUF; exactly one of them is non-zero.
                                _GLRows_RD.InAmountHUF = _RateDif_AmountHUF_Win
                                _GLRows_RD.OutAmountHUF = _RateDif_AmountHUF_Loss
                                _GLRows_RD.GLHeader = oGLMixed
                                ''GLHeader, DebitChartOfAccounts, CreditChartOfAccounts, _AmountHUF, _AmountDEV, LiquidAssets,Partner, _DateVAT, _VAT,  _Note
                                _GLRows_RD.AddGLRows(oGLMixed, _DebitChartOfAccounts_RD, _CreditChartOfAccounts_RD, 0, Math.Abs(_RateDiffAmountDEV), Nothing, _GLRows.Customer, Nothing, Nothing, "", Nothing, _Controlling_RD, Nothing, Nothing, Nothing, _GLRows.ConnectInfo, eGLRowsTypeVAT.eNettoRow, Guid.NewGuid, _GLRows.TransactionType, eCashType.ePartner, _GLRows.PartnerType)
                                _GLRows_RD.Save()
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' The header is linked to the new document only when at least one difference was booked.
        ' Otherwise the link is cleared, so no empty rate-difference document is left behind.
        If Not oGLMixed Is Nothing Then
            Select Case _p_GLHeader.GLDocumentType
                Case eGLDocumentType.eGLBank
                    CType(_p_GLHeader, GLBank).GLHeader_RateDiff = oGLMixed
                    CType(_p_GLHeader, GLBank).Save()
                Case eGLDocumentType.eGLCassa
                    CType(_p_GLHeader, GLCassa).GLHeader_RateDiff = oGLMixed
                    CType(_p_GLHeader, GLCassa).Save()
                Case eGLDocumentType.eGLCompensation
                    CType(_p_GLHeader, GLCompensation).GLHeader_RateDiff = oGLMixed
                    CType(_p_GLHeader, GLCompensation).Save()
            End Select
        Else
            Select Case _p_GLHeader.GLDocumentType
                Case eGLDocumentType.eGLBank
                    CType(_p_GLHeader, GLBank).GLHeader_RateDiff = Nothing
                    CType(_p_GLHeader, GLBank).Save()
                Case eGLDocumentType.eGLCassa
                    CType(_p_GLHeader, GLCassa).GLHeader_RateDiff = Nothing
                    CType(_p_GLHeader, GLCassa).Save()
                Case eGLDocumentType.eGLCompensation
                    CType(_p_GLHeader, GLCompensation).GLHeader_RateDiff = Nothing
                    CType(_p_GLHeader, GLCompensation).Save()
            End Select

        End If
        ' A single commit writes the deletions, the new document and its rows, and the header link
        ' together.
        _p_ocur.CommitChanges()
    End Sub
End Class
