' Splits one existing GL row into several child rows. GLRowsDivideH keeps only the Guid of the
' source GLRows and looks that row up whenever it is needed. Setting GLRows_Oid copies the source
' row's analytic fields and amounts into the in-memory row_ properties, which act as entry fields.
' The GLRowsDivideR children are gathered through an association, and AmountDiffHUF and
' AmountDiffDEV subtract their totals from the source amounts. The class attributes show, hide or
' require fields depending on the header's document type, currency and the chosen cash or partner
' type.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo

''' <summary>
''' Appearance rules are evaluated per object, so hiding or showing changes as the header document
''' type, currency or row_CashType/row_PartnerType change. The RuleCriteria entries run in the
''' aToTable_GLRowsDivide context and accept only accounts with no children.
''' SkipNullOrEmptyValues:=False means a missing account is also checked against the criterion. The
''' first rule applies only while row_PartnerType is -1.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
<Appearance("GLRowsDivideH-row_AmountDEV disable", TargetItems:="row_AmountDEV;AmountDiffDEV", Criteria:="GLRowsBase.GLHeader.CurrencyName.ShortName='HUF'", Visibility:=ViewItemVisibility.Show)>
<Appearance("GLRowsDivideH-row_CashType disable", TargetItems:="row_ChartOfAccounts", Criteria:="row_CashType=0", Visibility:=ViewItemVisibility.Show)>
<RuleCriteria("RuleCriteria GLRowsDivideH-row_Controlling.IsParent=False", "aToTable_GLRowsDivide", "row_Controlling.IsParent=False", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False, TargetCriteria:="row_PartnerType=-1")>
<Appearance("GLRowsDivideH-hide if not GLMixed", "ViewItem", TargetItems:="row_DebitChartOfAccounts;row_CreditChartOfAccounts", Criteria:="GLRowsBase.GLHeader.GLDocumentType != 0", Visibility:=ViewItemVisibility.Hide)>
<Appearance("GLRowsDivideH-hide if GLMixed", "ViewItem", TargetItems:="row_ChartOfAccounts", Criteria:="GLRowsBase.GLHeader.GLDocumentType = 0", Visibility:=ViewItemVisibility.Hide)>
<Appearance("GLRowsDivideH-hide if not Partner ViewItem", "ViewItem", TargetItems:="row_Customers;row_ConnectInfo", Criteria:="row_PartnerType=-1", Visibility:=ViewItemVisibility.Hide)>
<Appearance("GLRowsDivideH-hide if not Partner Action", AppearanceItemType:="Action", TargetItems:="aFindPCI", Criteria:="row_PartnerType=-1", Visibility:=ViewItemVisibility.Hide)>
<RuleCriteria("RuleCriteria GLRowsDivideH-row_ChartOfAccounts", "aToTable_GLRowsDivide", "row_ChartOfAccounts.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)>
<RuleCriteria("RuleCriteria GLRowsDivideH-row_DebitChartOfAccounts", "aToTable_GLRowsDivide", "row_DebitChartOfAccounts.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)>
<RuleCriteria("RuleCriteria GLRowsDivideH-row_CreditChartOfAccounts", "aToTable_GLRowsDivide", "row_CreditChartOfAccounts.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)>
Public Class GLRowsDivideH
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' Only the Guid is stored, not a reference, so every access to the source row goes through a
    ''' session lookup by this value. It is Guid.Empty until GLRows_Oid is set.
    ''' </summary>
    Private _GLRows_Oid As Guid
    Public ReadOnly Property GLRowsBase() As GLRows
        Get
            ' Runs a FindObject query on every read and returns Nothing when no GLRows has this
            ' Oid. The GLRows_Oid setter and row_AmountDEV read this property several times, and
            ' each read is a separate lookup.
            GLRowsBase = Session.FindObject(Of GLRows)(CriteriaOperator.Parse("Oid=?", GLRows_Oid))
        End Get
    End Property
    ''' <summary>
    ''' The 0..0 range in the DialogOk_Contexts context means validation passes only when the
    ''' children's HUF amounts add up exactly to the source amount. For example, a source of 1000
    ''' with children of 600 and 400 gives 0 and passes, while 600 and 300 gives 100 and fails.
    ''' </summary>
    <RuleRange("GLRowsDivideH-AmountDiffHUF", "DialogOk_Contexts", 0, 0)>
    Public ReadOnly Property AmountDiffHUF() As Double
        Get
            Dim nAct As Double = 0
            Dim rAct As GLRows = Session.FindObject(Of GLRows)(CriteriaOperator.Parse("Oid=?", GLRows_Oid))
            ' Adds up AmountHUF over every child currently in the association; with no children
            ' the sum stays 0.
            For Each child As GLRowsDivideR In GLRowsDivideR
                nAct += child.AmountHUF
            Next
            ' Without a source row the difference is the negated child total, so children of 250
            ' give -250. With a source of 1000 and no children the result is 1000.
            If Not rAct Is Nothing Then
                AmountDiffHUF = rAct.AmountHUF - nAct
            Else
                AmountDiffHUF = -nAct
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same zero-difference check as AmountDiffHUF, applied to the foreign-currency amounts.
    ''' </summary>
    <RuleRange("GLRowsDivideH-AmountDiffDEV", "DialogOk_Contexts", 0, 0)>
    Public ReadOnly Property AmountDiffDEV() As Double
        Get
            ' The sum is accumulated in Decimal, each Double being converted with CDec, and the
            ' result is converted back to Double when the property returns.
            Dim nAct As Decimal = 0
            Dim rAct As GLRows = Session.FindObject(Of GLRows)(CriteriaOperator.Parse("Oid=?", GLRows_Oid))
            For Each child As GLRowsDivideR In GLRowsDivideR
                nAct += CDec(child.AmountDEV)
            Next
            If Not rAct Is Nothing Then
                AmountDiffDEV = CDec(rAct.AmountDEV) - nAct
            Else
                AmountDiffDEV = -nAct
            End If
        End Get
    End Property

    ''' <summary>
    ''' Setting this is the step that fills the entry fields from the source row, so it has to
    ''' happen before the user edits the row_ values; setting it again overwrites their edits.
    ''' </summary>
    Public Property GLRows_Oid() As Guid
        Get
            GLRows_Oid = _GLRows_Oid
        End Get
        Set(ByVal value As Guid)
            ' The new Oid must be stored first, because GLRowsBase reads GLRows_Oid to find the
            ' row whose values are copied below.
            SetPropertyValue("GLRows_Oid", _GLRows_Oid, value)
            ' Copying is skipped while the session is loading or saving objects, so only
            ' assignments made from code or the UI pull data from the source row.
            If Not Session.IsObjectsLoading And Not Session.IsObjectsSaving Then
                If Not GLRowsBase Is Nothing Then
                    row_Controlling = GLRowsBase.Controlling
                    row_CostHolder = GLRowsBase.CostHolder
                    row_CostPlace = GLRowsBase.CostPlace
                    row_UniqueObjects = GLRowsBase.UniqueObjects
                    row_JobNumberObjects = GLRowsBase.JobNumberObjects
                    row_NoteRow = GLRowsBase.NoteRows
                    ' row_AmountDEV is assigned before row_AmountHUF because its setter may
                    ' recompute HUF from the currency rate. The next line then replaces that
                    ' computed value with the source row's own HUF amount.
                    row_AmountDEV = GLRowsBase.AmountDEV
                    row_AmountHUF = GLRowsBase.AmountHUF
                    ' Reads GLRowsBase.GLHeader without a null check, so the source row must have
                    ' a header. Debit/credit accounts and cash/partner type are copied only for
                    ' eGLMixed documents; for any other type those fields keep their previous
                    ' values.
                    If GLRowsBase.GLHeader.GLDocumentType = eGLDocumentType.eGLMixed Then
                        row_DebitChartOfAccounts = GLRowsBase.DebitChartOfAccounts
                        row_CreditChartOfAccounts = GLRowsBase.CreditChartOfAccounts
                        ' A source row with no partner type maps to eNormal cash type. Any other
                        ' partner type maps to ePartner, and the partner type itself is carried
                        ' over. row_Customers and row_ConnectInfo are not copied in either case.
                        If GLRowsBase.PartnerType = ePartnerType.eNotSet Then
                            row_CashType = eCashType.eNormal
                            row_PartnerType = ePartnerType.eNotSet
                        Else
                            row_CashType = eCashType.ePartner
                            row_PartnerType = GLRowsBase.PartnerType
                        End If
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' The row_ properties are NonPersistent, so their values live only in this object instance.
    ''' ImmediatePostData makes the editor post each change at once, so appearance and validation
    ''' criteria that read row_CashType or row_PartnerType are re-evaluated right away.
    ''' </summary>
    <NonPersistent()> 
    <ImmediatePostData(True)> 
    <VisibleInListView(False)>
    Public Property row_CashType() As eCashType
    Get
        row_CashType = _row_CashType
    End Get
    Set(ByVal value As eCashType)
        SetPropertyValue("row_CashType", _row_CashType, value)
    End Set
    End Property
    Private _row_CashType As eCashType
    <NonPersistent()> 
    <ImmediatePostData(True)> 
    <VisibleInListView(False)>
    Public Property row_PartnerType() As ePartnerType
    Get
        row_PartnerType = _row_PartnerType
    End Get
    Set(ByVal value As ePartnerType)
        SetPropertyValue("row_PartnerType", _row_PartnerType, value)
    End Set
    End Property
    Private _row_PartnerType As ePartnerType
    <NonPersistent()> 
    <ImmediatePostData(True)> 
    <RuleRequiredField("GLRowsDivideH-row_Customers", "aToTable_GLRowsDivide", TargetCriteria:="row_CashType=0")>
    <VisibleInListView(False)>
    Public Property row_Customers() As Customers
    Get
        row_Customers = _row_Customers
    End Get
    Set(ByVal value As Customers)
        SetPropertyValue("row_Customers", _row_Customers, value)
    End Set
    End Property
    Private _row_Customers As Customers
    <NonPersistent()> 
    <ImmediatePostData(True)> 
    <RuleRequiredField("GLRowsDivideH-row_ConnectInfo", "aToTable_GLRowsDivide", TargetCriteria:="row_CashType=0 and GLRowsBase.GLHeader.GLDocumentType != 0")>
    <VisibleInListView(False)>
    Public Property row_ConnectInfo() As String
    Get
        row_ConnectInfo = _row_ConnectInfo
    End Get
    Set(ByVal value As String)
        SetPropertyValue("row_ConnectInfo", _row_ConnectInfo, value)
    End Set
    End Property
    Private _row_ConnectInfo As String
    <NonPersistent()> 
    <ImmediatePostData(True)> 
    <DataSourceCriteria("AccountYear=GetYear('@This.GLRowsBase.GLHeader.DateExecution')")>
    <RuleRequiredField("GLRowsDivideH-row_CashType", "aToTable_GLRowsDivide", TargetCriteria:="row_CashType=1 and GLRowsBase.GLHeader.GLDocumentType != 0")>
    <VisibleInListView(False)>
    Public Property row_ChartOfAccounts() As ChartOfAccounts
    Get
        row_ChartOfAccounts = _row_ChartOfAccounts
    End Get
    Set(ByVal value As ChartOfAccounts)
        SetPropertyValue("row_ChartOfAccounts", _row_ChartOfAccounts, value)
    End Set
    End Property
    Private _row_ChartOfAccounts As ChartOfAccounts
    <NonPersistent()> 
    <DataSourceCriteria("AccountYear=GetYear('@This.GLRowsBase.GLHeader.DateExecution')")>
    <RuleRequiredField("GLRowsDivideH-row_DebitChartOfAccounts", "aToTable_GLRowsDivide", TargetCriteria:="GLRowsBase.GLHeader.GLDocumentType = 0")>
    Public Property row_DebitChartOfAccounts() As ChartOfAccounts
    Get
        row_DebitChartOfAccounts = _row_DebitChartOfAccounts
    End Get
    Set(ByVal value As ChartOfAccounts)
        SetPropertyValue("row_DebitChartOfAccounts", _row_DebitChartOfAccounts, value)
    End Set
    End Property
    Private _row_DebitChartOfAccounts As ChartOfAccounts
    <NonPersistent()> 
    <DataSourceCriteria("AccountYear=GetYear('@This.GLRowsBase.GLHeader.DateExecution')")>
    <RuleRequiredField("GLRowsDivideH-row_CreditChartOfAccounts", "aToTable_GLRowsDivide", TargetCriteria:="GLRowsBase.GLHeader.GLDocumentType = 0")>
    Public Property row_CreditChartOfAccounts() As ChartOfAccounts
    Get
        row_CreditChartOfAccounts = _row_CreditChartOfAccounts
    End Get
    Set(ByVal value As ChartOfAccounts)
        SetPropertyValue("row_CreditChartOfAccounts", _row_CreditChartOfAccounts, value)
    End Set
    End Property
    Private _row_CreditChartOfAccounts As ChartOfAccounts
    <NonPersistent()> 
    <ImmediatePostData(True)> 
    <VisibleInListView(False)>
    Public Property row_Controlling() As Controlling
    Get
        row_Controlling = _row_Controlling
    End Get
    Set(ByVal value As Controlling)
        SetPropertyValue("row_Controlling", _row_Controlling, value)
    End Set
    End Property
    Private _row_Controlling As Controlling
    <NonPersistent()> 
    <ImmediatePostData(True)> 
    <VisibleInListView(False)>
    Public Property row_CostHolder() As CostHolder
    Get
        row_CostHolder = _row_CostHolder
    End Get
    Set(ByVal value As CostHolder)
        SetPropertyValue("row_CostHolder", _row_CostHolder, value)
    End Set
    End Property
    Private _row_CostHolder As CostHolder
    <NonPersistent()> 
    <ImmediatePostData(True)> 
    <VisibleInListView(False)>
    Public Property row_CostPlace() As CostPlace
    Get
        row_CostPlace = _row_CostPlace
    End Get
    Set(ByVal value As CostPlace)
        SetPropertyValue("row_CostPlace", _row_CostPlace, value)
    End Set
    End Property
    Private _row_CostPlace As CostPlace
    <NonPersistent()> 
    <ImmediatePostData(True)> 
    <VisibleInListView(False)>
    Public Property row_JobNumberObjects() As JobNumberObjects
    Get
        row_JobNumberObjects = _row_JobNumberObjects
    End Get
    Set(ByVal value As JobNumberObjects)
        SetPropertyValue("row_JobNumberObjects", _row_JobNumberObjects, value)
    End Set
    End Property
    Private _row_JobNumberObjects As JobNumberObjects
    <NonPersistent()> 
    <ImmediatePostData(True)> 
    <VisibleInListView(False)>
    Public Property row_UniqueObjects() As UniqueObjects
    Get
        row_UniqueObjects = _row_UniqueObjects
    End Get
    Set(ByVal value As UniqueObjects)
        SetPropertyValue("row_UniqueObjects", _row_UniqueObjects, value)
    End Set
    End Property
    Private _row_UniqueObjects As UniqueObjects
    ''' <summary>
    ''' row_Cars, row_HRPerson and row_Phones are not filled by the GLRows_Oid setter, so they start
    ''' as Nothing on every new object.
    ''' </summary>
    <NonPersistent()> 
    <ImmediatePostData(True)> 
    <VisibleInListView(False)>
    Public Property row_Cars() As Cars
    Get
        row_Cars = _row_Cars
    End Get
    Set(ByVal value As Cars)
        SetPropertyValue("row_Cars", _row_Cars, value)
    End Set
    End Property
    Private _row_Cars As Cars
    <NonPersistent()> 
    <ImmediatePostData(True)> 
    <VisibleInListView(False)>
    Public Property row_HRPerson() As HRPerson
    Get
        row_HRPerson = _row_HRPerson
    End Get
    Set(ByVal value As HRPerson)
        SetPropertyValue("row_HRPerson", _row_HRPerson, value)
    End Set
    End Property
    Private _row_HRPerson As HRPerson
    <NonPersistent()> 
    <ImmediatePostData(True)> 
    <VisibleInListView(False)>
    Public Property row_Phones() As Phones
    Get
        row_Phones = _row_Phones
    End Get
    Set(ByVal value As Phones)
        SetPropertyValue("row_Phones", _row_Phones, value)
    End Set
    End Property
    Private _row_Phones As Phones
    <NonPersistent()> 
    <ImmediatePostData(True)> 
    <RuleRange("GLRowsDivideH-row_AmountHUF", "aToTable_GLRowsDivide", 0, 999999999)>
    <VisibleInListView(False)>
    Public Property row_AmountHUF() As Double
    Get
        row_AmountHUF = _row_AmountHUF
    End Get
    Set(ByVal value As Double)
        SetPropertyValue("row_AmountHUF", _row_AmountHUF, value)
    End Set
    End Property
    Private _row_AmountHUF As Double
    <NonPersistent()> 
    <ImmediatePostData(True)> 
    <RuleRange("GLRowsDivideH-row_AmountDEV", "aToTable_GLRowsDivide", 0, 999999999, TargetCriteria:="GLRowsBase.GLHeader.CurrencyName.ShortName<>'HUF'")>
    <VisibleInListView(False)>
    Public Property row_AmountDEV() As Double
    Get
        row_AmountDEV = _row_AmountDEV
    End Get
    Set(ByVal value As Double)
        SetPropertyValue("row_AmountDEV", _row_AmountDEV, value)
        ' Converts to HUF only outside load/save, when a source row exists, its CurrencyRate is
        ' nonzero and the header currency is not HUF. The rate is taken from the source GLRows,
        ' not the header. For example, 100 at a rate of 390 sets row_AmountHUF to 39000; otherwise
        ' row_AmountHUF is left unchanged.
        If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
            If Not GLRowsBase Is Nothing AndAlso Not GLRowsBase.CurrencyRate = 0 AndAlso Not GLRowsBase.GLHeader.CurrencyName.ShortName = "HUF" Then
                row_AmountHUF = value * GLRowsBase.CurrencyRate
            End If
        End If
    End Set
    End Property
    Private _row_AmountDEV As Double
    <Size(255)> 
    <NonPersistent()> 
    <VisibleInListView(False)>
    Public Property row_NoteRow() As String
    Get
        row_NoteRow = _row_NoteRow
    End Get
    Set(ByVal value As String)
        SetPropertyValue("row_NoteRow", _row_NoteRow, value)
    End Set
    End Property
    Private _row_NoteRow As String

    ''' <summary>
    ''' The children linked through GLRowsDivideR.GLRowsDivideH; both AmountDiff properties iterate
    ''' this collection.
    ''' </summary>
    <VisibleInListView(False)>
    <Association("GLRowsDivideH-GLRowsDivideR", GetType(GLRowsDivideR))>
    Public ReadOnly Property GLRowsDivideR() As XPCollection(Of GLRowsDivideR)
        Get
            GLRowsDivideR = GetCollection(Of GLRowsDivideR)("GLRowsDivideR")
        End Get
    End Property
    <VisibleInListView(False)>
    Public ReadOnly Property GLRows() As XPCollection(Of GLRows)
        Get
            ' Builds a new collection on every read, holding the source row if one exists and
            ' nothing otherwise.
            GLRows = New XPCollection(Of GLRows)(Session, CriteriaOperator.Parse("Oid=?", GLRows_Oid))
        End Get
    End Property
End Class
''' <summary>
''' Persistent result row of a split, holding one share of the account, partner, analytic and amount
''' data. It has no logic of its own; the header only reads AmountHUF and AmountDEV from it to check
''' the totals.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
Public Class GLRowsDivideR
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    ''' <summary>
    ''' The other end of the header association; assigning a header here also places this row in
    ''' that header's GLRowsDivideR collection.
    ''' </summary>
    <Association("GLRowsDivideH-GLRowsDivideR", GetType(GLRowsDivideH))> _
    Public Property GLRowsDivideH() As GLRowsDivideH
        Get
            GLRowsDivideH = _GLRowsDivideH
        End Get
        Set(ByVal value As GLRowsDivideH)
            SetPropertyValue("GLRowsDivideH", _GLRowsDivideH, value)
        End Set
    End Property
    Private _GLRowsDivideH As GLRowsDivideH

    ''' <summary>
    ''' The lookup for this field offers only accounts with IsParent=False.
    ''' </summary>
    <DataSourceCriteria("IsParent=False")> _
    Public Property ChartOfAccounts() As ChartOfAccounts
        Get
            ChartOfAccounts = _ChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts", _ChartOfAccounts, value)
        End Set
    End Property
    Private _ChartOfAccounts As ChartOfAccounts

    Public Property CreditChartOfAccounts() As ChartOfAccounts
        Get
            CreditChartOfAccounts = _CreditChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("CreditChartOfAccounts", _CreditChartOfAccounts, value)
        End Set
    End Property
    Private _CreditChartOfAccounts As ChartOfAccounts

    Public Property DebitChartOfAccounts() As ChartOfAccounts
        Get
            DebitChartOfAccounts = _DebitChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("DebitChartOfAccounts", _DebitChartOfAccounts, value)
        End Set
    End Property
    Private _DebitChartOfAccounts As ChartOfAccounts

    Public Property CashType() As eCashType
        Get
            CashType = _CashType
        End Get
        Set(ByVal value As eCashType)
            SetPropertyValue("CashType", _CashType, value)
        End Set
    End Property
    Private _CashType As eCashType

    Private _PartnerType As ePartnerType

    Public Property Customers() As Customers
        Get
            Customers = _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property
    Private _Customers As Customers

    Public Property ConnectInfo() As String
        Get
            ConnectInfo = _ConnectInfo
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ConnectInfo", _ConnectInfo, value)
        End Set
    End Property
    Private _ConnectInfo As String


    ''' <summary>
    ''' As with ChartOfAccounts, only non-parent controlling objects are offered in the lookup.
    ''' </summary>
    <DataSourceCriteria("IsParent=False")> _
    Public Property Controlling() As Controlling
        Get
            Controlling = _Controlling
        End Get
        Set(ByVal value As Controlling)
            SetPropertyValue("Controlling", _Controlling, value)
        End Set
    End Property
    Private _Controlling As Controlling

    Public Property CostHolder() As CostHolder
        Get
            CostHolder = _CostHolder
        End Get
        Set(ByVal value As CostHolder)
            SetPropertyValue("CostHolder", _CostHolder, value)
        End Set
    End Property
    Private _CostHolder As CostHolder

    Public Property CostPlace() As CostPlace
        Get
            CostPlace = _CostPlace
        End Get
        Set(ByVal value As CostPlace)
            SetPropertyValue("CostPlace", _CostPlace, value)
        End Set
    End Property
    Private _CostPlace As CostPlace

    Public Property UniqueObjects() As UniqueObjects
        Get
            UniqueObjects = _UniqueObjects
        End Get
        Set(ByVal value As UniqueObjects)
            SetPropertyValue("UniqueObjects", _UniqueObjects, value)
        End Set
    End Property
    Private _UniqueObjects As UniqueObjects

    Public Property JobNumberObjects() As JobNumberObjects
        Get
            JobNumberObjects = _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property
    Private _JobNumberObjects As JobNumberObjects

    ''' <summary>
    ''' Limits the stored note to 255 characters.
    ''' </summary>
    <Size(255)>
    Public Property NoteRows() As String
        Get
            NoteRows = _NoteRows
        End Get
        Set(ByVal value As String)
            SetPropertyValue("NoteRows", _NoteRows, value)
        End Set
    End Property
    Private _NoteRows As String

    ''' <summary>
    ''' Summed by GLRowsDivideH.AmountDiffHUF against the source row's AmountHUF.
    ''' </summary>
    Public Property AmountHUF() As Double
        Get
            AmountHUF = _AmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountHUF", _AmountHUF, value)
        End Set
    End Property
    Private _AmountHUF As Double

    ''' <summary>
    ''' Summed by GLRowsDivideH.AmountDiffDEV, after conversion to Decimal, against the source row's
    ''' AmountDEV.
    ''' </summary>
    Public Property AmountDEV() As Double
        Get
            AmountDEV = _AmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountDEV", _AmountDEV, value)
        End Set
    End Property
    Private _AmountDEV As Double

End Class
