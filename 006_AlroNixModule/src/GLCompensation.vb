' Models a compensation ledger document that extends GLHeader, plus a small row class that ties a
' return header to a cash document. The compensation class keeps a set of non-persistent "row_"
' inputs that the detail view uses to build a new ledger row, and their setters feed values into
' each other. Choosing a liquid asset sets the currency, the balances and possibly a document
' number. Choosing a partner group fills the customer, the amount and the second currency, and
' changing the rate recomputes the second amount. RecalculateTotal rebuilds the totals from
' GLRows, and CloseHUF or CloseDEV must round to zero in the final validation context.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Utils
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model


''' <summary>
''' The appearance rules lock LiquidAssets_Main once it has a value and hide the second rate when
''' both currencies match or either one is 'HUF'. They show only the HUF totals or only the DEV
''' totals, depending on CurrencyName. The criteria rule lets a chart of accounts be picked in the
''' row contexts only if it has no children.
''' </summary>
<DefaultClassOptions, NavigationItem("FinancialTransactions") > _
<Appearance("GLCompensation-Hide GLCompensation-LiquidAssets", TargetItems:="LiquidAssets_Main", Criteria:="(IsNull(LiquidAssets_Main))=False", Enabled:=False, Context:="DetailView")> _
<Appearance("Disable GLCompensation.row_AmountHUF when DEV != HUF", TargetItems:="row_AmountHUF", Criteria:="LiquidAssets_Main.CurrencyName.ShortName != 'HUF'", Enabled:=False, Context:="DetailView")> _
<Appearance("GLCompensation-Partner-hide", TargetItems:="row_ChartOfAccounts", Criteria:="row_TransactionType in (0,1)", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")> _
<Appearance("GLCompensation-Partnerconnection-hide", TargetItems:="row_PCIGroup;row_PartnerType", Criteria:="row_TransactionType in (2,3) OR IsEditable=False", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")> _
<Appearance("Hide row_CurrencyRate2  in GLCompensation", TargetItems:="row_CurrencyRate2", Criteria:="LiquidAssets_Main.CurrencyName.ShortName =  row_CurrencyName2.ShortName", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")> _
<Appearance("Hide row_CurrencyRate2  in GLCompensation and HUF", TargetItems:="row_CurrencyRate2", Criteria:="LiquidAssets_Main.CurrencyName.ShortName ='HUF' or row_CurrencyName2.ShortName='HUF'", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")> _
<Appearance("GLCompensation-Hide DEV info in HUF", TargetItems:="TotalInAmountDEV;TotalOutAmountDEV;BallanceDEV;CloseDEV", Criteria:="CurrencyName.ShortName='HUF'", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")> _
<Appearance("GLCompensation-Hide HUF info in DEV", TargetItems:="TotalInAmountHUF;TotalOutAmountHUF;BallanceHUF;CloseHUF", Criteria:="CurrencyName.ShortName!='HUF'", Visibility:=ViewItemVisibility.Hide, Context:="DetailView")> _
<Appearance("Hide in GLCompensation row_Amount2 when CurrencyName2=CurrencyName", DevExpress.ExpressApp.ConditionalAppearance.AppearanceItemType.ViewItem, "row_CurrencyName2.ShortName=LiquidAssets_Main.CurrencyName.ShortName", TargetItems:="row_CurrencyRate2;row_AmountDEV2", Visibility:=ViewItemVisibility.Hide)> _
<Appearance("Hide row_ info when IsEditable=False", DevExpress.ExpressApp.ConditionalAppearance.AppearanceItemType.ViewItem, "IsEditable=False", TargetItems:="row_PartnerType; row_TransactionType; row_ChartOfAccounts;row_PCIGroup;", Visibility:=ViewItemVisibility.Hide)> _
<RuleCriteria("RuleCriteria GLCompensation-row_ChartOfAccounts", "aToTable_GLCompensation_Contexts", "row_ChartOfAccounts.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)> _
Public Class GLCompensation
    Inherits GLHeader
    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' The type is set only for objects not yet saved, so a record loaded from the database
        ' keeps its stored document type.
        If Session.IsNewObject(Me) Then GLDocumentType = eGLDocumentType.eGLCompensation
    End Sub
#Region "table property"
    ''' <summary>
    ''' The row_ inputs marked NonPersistent are not stored by XPO, so their values last only while
    ''' the object is in memory.
    ''' </summary>
    Private _PartnerType As ePartnerType
    <NonPersistent, VisibleInListView(False)> Public Property row_PartnerType() As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue("row_PartnerType", _PartnerType, value)
        End Set
    End Property

    Private _TransactionType As eTransactionType
    <NonPersistent, VisibleInListView(False), ImmediatePostData()> Public Property row_TransactionType() As eTransactionType
        Get
            Return _TransactionType
        End Get
        Set(ByVal value As eTransactionType)
            SetPropertyValue("row_TransactionType", _TransactionType, value)
            ' Every cascading setter in this class has this guard, so assigning values while XPO
            ' loads or saves objects does not rewrite the other inputs.
            If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then
                Select Case value
                    ' For the normal credit, normal debit and unset types, the second currency
                    ' falls back to the main asset's currency. LiquidAssets_Main is read here, so
                    ' it needs to be chosen before one of these types is picked.
                    Case eTransactionType.eNormalCredit, eTransactionType.eNormalDebit, eTransactionType.eNotSet
                        row_CurrencyName2 = LiquidAssets_Main.CurrencyName
                End Select
                ' The same three types also clear the partner type, which the appearance rules
                ' then hide along with the partner group.
                Select Case value
                    Case eTransactionType.eNormalCredit, eTransactionType.eNormalDebit, eTransactionType.eNotSet
                        row_PartnerType = ePartnerType.eNotSet
                End Select
            End If
        End Set
    End Property

    Private _ChartOfAccounts As ChartOfAccounts
    ''' <summary>
    ''' The lookup lists only accounts whose AccountYear equals the year of DateExecution. A value
    ''' is required in the row contexts when row_TransactionType is 2, 3 or 4.
    ''' </summary>
    <NonPersistent, VisibleInListView(False), DataSourceCriteria("AccountYear=GetYear('@This.DateExecution')"), RuleRequiredField("GLCompensation-row_ChartOfAccounts", "aToTable_GLCompensation_Contexts", TargetCriteria:="row_TransactionType in (2,3,4)")> Public Property row_ChartOfAccounts() As ChartOfAccounts
        Get
            Return _ChartOfAccounts
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("row_ChartOfAccounts", _ChartOfAccounts, value)
        End Set
    End Property

    Private _PCIGroup As PCIGroup
    ''' <summary>
    ''' The lookup offers only groups with the same CustomersFrom and the current row_PartnerType,
    ''' with BallanceState 0, and with an account currency set. Setting the partner type first
    ''' therefore narrows this list.
    ''' </summary>
    <NonPersistent, VisibleInListView(False), DataSourceCriteria("CustomersFrom='@This.CustomersFrom' and PartnerType='@This.row_PartnerType' and BallanceState=0 and isnull(CurrencyName_Account)=False "), ImmediatePostData(True)> Public Property row_PCIGroup() As PCIGroup
        Get
            Return _PCIGroup
        End Get
        Set(ByVal value As PCIGroup)
            SetPropertyValue("row_PCIGroup", _PCIGroup, value)
            If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then
                ' Clearing the group to Nothing leaves the previously copied customer, connection
                ' info and amounts as they were.
                If Not value Is Nothing Then
                    row_ConnectInfo = value.ConnectInfo
                    row_Customer = value.Customers
                    row_PartnerType = value.PartnerType
                    ' For a HUF account, the amount is prefilled only when the document is also in
                    ' HUF, using the absolute balance; a balance of -1500 gives 1500. In either
                    ' case the second currency becomes the HUF record found in the session.
                    If value.CurrencyName_Account.ShortName = "HUF" Then
                        If Me.CurrencyName.ShortName = "HUF" Then
                            row_AmountHUF = Math.Abs(value.BallanceHUF)
                            row_CurrencyName2 = Me.Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
                        Else
                            row_CurrencyName2 = Me.Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
                        End If
                    Else
                        ' For a non-HUF account, the DEV amount is prefilled from the absolute DEV
                        ' balance only if the document currency has the same short name. The
                        ' second currency is looked up by the account's short name in both cases.
                        If Me.CurrencyName.ShortName = value.CurrencyName_Account.ShortName Then
                            row_AmountDEV = Math.Abs(value.BallanceDEV)
                            row_CurrencyName2 = Me.Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", value.CurrencyName_Account.ShortName))
                        Else
                            row_CurrencyName2 = Me.Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", value.CurrencyName_Account.ShortName))
                        End If
                    End If
                End If
            End If
        End Set
    End Property

    Private _LiquidAssets As LiquidAssets
    ''' <summary>
    ''' The lookup lists only liquid assets with LiquidAssetsType 3 that belong to the document's
    ''' CustomersFrom. The field is required in both bank validation contexts.
    ''' </summary>
    <DataSourceCriteria("LiquidAssetsType=3 and CustomerFrom='@This.CustomersFrom'"), RuleRequiredField("GLCompensation-LiquidAssets_Main", "aFinal_GLBank_Context"), RuleRequiredField("GLCompensation-LiquidAssets_Main_2", "aFinalAndNew_GLBank_Context"), ImmediatePostData(True), VisibleInListView(False)> Public Property LiquidAssets_Main() As LiquidAssets
        Get
            Return _LiquidAssets
        End Get
        Set(ByVal value As LiquidAssets)
            SetPropertyValue("LiquidAssets_Main", _LiquidAssets, value)
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
                ' The chosen asset is mirrored into row_LiquidAssets, and this happens even when
                ' the value is Nothing.
                row_LiquidAssets = value
                If Not value Is Nothing Then
                    Me.CurrencyName = value.CurrencyName
                    row_CurrencyName2 = Me.CurrencyName
                    ' These balances are taken as of the current time from finalized compensations
                    ' of the asset. RecalculateTotal later overwrites BallanceHUF and BallanceDEV
                    ' with totals from this document's own rows.
                    BallanceHUF = GetBallanceHUF(value, Now)
                    BallanceDEV = GetBallanceDEV(value, Now)
                    If Not Me.CustomersFrom Is Nothing Then
                        ' A number is drawn from the asset's incoming generator only when
                        ' CustomersFrom is set and the document has no number yet, so a later
                        ' change of asset keeps the first number.
                        If DocumentNumber Is Nothing Then
                            If Not value.NumberGeneratorIn Is Nothing Then
                                DocumentNumber = value.NumberGeneratorIn.GetNewNumber(value.NumberGeneratorIn, "", "")
                                ' Saving and committing here writes the document, together with
                                ' every other pending change in this session, as soon as an asset
                                ' is picked.
                                Me.Save()
                                Me.Session.CommitTransaction()
                            End If
                        End If
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The amount in the second currency. The rate setter calculates it, and it is hidden when the
    ''' second currency equals the main one.
    ''' </summary>
    Private _row_AmountDEV2 As Double = 0
    <NonPersistent, VisibleInListView(False), ImmediatePostData()> Public Property row_AmountDEV2() As Double
        Get
            Return _row_AmountDEV2
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_AmountDEV2", _row_AmountDEV2, value)
        End Set
    End Property

    ''' <summary>
    ''' The rate defaults to 1. The 0.01 to 9999999 range is checked only when the two currencies
    ''' differ and neither of them is 'HUF'.
    ''' </summary>
    Private _row_CurrencyRate2 As Double = 1
    <NonPersistent, VisibleInListView(False), RuleRange("GLCompensation.CurrencyName.ToTable", "aToTable_GLCompensation_Contexts", 0.01, 9999999, TargetCriteria:="LiquidAssets_Main.CurrencyName.ShortName != row_CurrencyName2.ShortName and row_CurrencyName2.ShortName !='HUF' and LiquidAssets_Main.CurrencyName.ShortName !='HUF'"), ImmediatePostData()> Public Property row_CurrencyRate2() As Double
        Get
            Return _row_CurrencyRate2
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("row_CurrencyRate2", _row_CurrencyRate2, value)
            If Not Me.Session.IsObjectsLoading And Not Me.Session.IsObjectsSaving Then
                ' An empty second currency defaults to the main asset's currency, which then
                ' matches and makes the setter exit without computing anything.
                If row_CurrencyName2 Is Nothing Then row_CurrencyName2 = LiquidAssets_Main.CurrencyName
                ' With the same currency on both sides there is nothing to convert. Otherwise the
                ' base amount is the HUF amount for a HUF asset or the DEV amount for any other
                ' asset.
                If LiquidAssets_Main.CurrencyName.ShortName = "HUF" Then
                    If LiquidAssets_Main.CurrencyName.ShortName = row_CurrencyName2.ShortName Then Exit Property
                    ' The rate is rounded to two places away from zero before multiplying. A rate
                    ' of 1.125 becomes 1.13, so a base of 200 gives 226.
                    row_AmountDEV2 = row_AmountHUF * Math.Round(row_CurrencyRate2, 2, MidpointRounding.AwayFromZero)
                Else
                    If LiquidAssets_Main.CurrencyName.ShortName = row_CurrencyName2.ShortName Then Exit Property
                    row_AmountDEV2 = row_AmountDEV * Math.Round(row_CurrencyRate2, 2, MidpointRounding.AwayFromZero)
                End If

            End If

        End Set
    End Property

    ''' <summary>
    ''' Filled by the transaction type, partner group, liquid asset and rate setters. The appearance
    ''' rules compare it with the main currency to decide what is shown.
    ''' </summary>
    Private _row_CurrencyName2 As CurrencyName
    <NonPersistent, VisibleInListView(False), ImmediatePostData()> Public Property row_CurrencyName2() As CurrencyName
        Get
            Return _row_CurrencyName2
        End Get

        Set(ByVal value As CurrencyName)
            SetPropertyValue("row_CurrencyName2", _row_CurrencyName2, value)
        End Set
    End Property
#End Region
#Region "combine"
    ''' <summary>
    ''' Unlike the row_ inputs, the totals and balances have no NonPersistent attribute, so XPO
    ''' stores them with the document.
    ''' </summary>
    Private _TotalInAmountHUF As Double = 0
    Public Property TotalInAmountHUF() As Double
        Get
            Return _TotalInAmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TotalInAmountHUF", _TotalInAmountHUF, value)
        End Set
    End Property

    Private _TotalOutAmountHUF As Double = 0
    Public Property TotalOutAmountHUF() As Double
        Get
            Return _TotalOutAmountHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TotalOutAmountHUF", _TotalOutAmountHUF, value)
        End Set
    End Property

    Private _TotalInAmountDEV As Double = 0
    Public Property TotalInAmountDEV() As Double
        Get
            Return _TotalInAmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TotalInAmountDEV", _TotalInAmountDEV, value)
        End Set
    End Property

    Private _TotalOutAmountDEV As Double = 0
    Public Property TotalOutAmountDEV() As Double
        Get
            Return _TotalOutAmountDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("TotalOutAmountDEV", _TotalOutAmountDEV, value)
        End Set
    End Property


    Private _BallanceHUF As Double
    Public Property BallanceHUF() As Double
        Get
            Return _BallanceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BallanceHUF", _BallanceHUF, value)
        End Set
    End Property

    Private _BallanceDEV As Double
    Public Property BallanceDEV() As Double
        Get
            Return _BallanceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("BallanceDEV", _BallanceDEV, value)
        End Set
    End Property

    ''' <summary>
    ''' Sets all four totals to zero, then adds every GLRows entry's in and out amounts. Each
    ''' balance is in minus out; rows of 1000 in and 400 out give 600. Call it after rows change,
    ''' because CloseHUF and CloseDEV read these totals.
    ''' </summary>
    Public Sub RecalculateTotal()
        TotalInAmountHUF = 0
        TotalOutAmountHUF = 0
        TotalInAmountDEV = 0
        TotalOutAmountDEV = 0
        ' With no rows, every total and both balances end at zero.
        For Each _GLRows As GLRows In GLRows
            TotalInAmountHUF += _GLRows.InAmountHUF
            TotalOutAmountHUF += _GLRows.OutAmountHUF

            TotalInAmountDEV += _GLRows.InAmountDEV
            TotalOutAmountDEV += _GLRows.OutAmountDEV
        Next
        BallanceHUF = TotalInAmountHUF - TotalOutAmountHUF
        BallanceDEV = TotalInAmountDEV - _TotalOutAmountDEV
    End Sub

    Public Function GetBallanceHUF(ByVal _LiquidAssets As LiquidAssets, ByVal _ToDate As Date) As Double
        ' Selects compensations that use the given asset, dated on or before _ToDate, with
        ' IsEditable False. The local totals shadow the properties of the same name, so this
        ' document's stored totals are not changed.
        Dim _GLCompensations As XPCollection(Of GLCompensation) = New XPCollection(Of GLCompensation)(Session, CriteriaOperator.Parse("LiquidAssets_Main=? and DateExecution<=? and IsEditable=False", _LiquidAssets, _ToDate))
        Dim TotalInAmountHUF As Double = 0
        Dim TotalOutAmountHUF As Double = 0
        For Each _GLCompensation As GLCompensation In _GLCompensations
            For Each sRow As GLRows In _GLCompensation.GLRows
                TotalInAmountHUF += sRow.InAmountHUF
                TotalOutAmountHUF += sRow.OutAmountHUF
            Next
        Next
        ' Returns 0 when no document matches. Each matching document's rows collection is loaded
        ' in turn while summing.
        Return TotalInAmountHUF - TotalOutAmountHUF
    End Function
    ''' <summary>
    ''' Works like GetBallanceHUF on the DEV columns, with the same filter and the same zero result
    ''' when nothing matches.
    ''' </summary>
    Public Function GetBallanceDEV(ByVal _LiquidAssets As LiquidAssets, ByVal _ToDate As Date) As Double
        Dim _GLCompensations As XPCollection(Of GLCompensation) = New XPCollection(Of GLCompensation)(Session, CriteriaOperator.Parse("LiquidAssets_Main=? and DateExecution<=? and IsEditable=False", _LiquidAssets, _ToDate))
        Dim TotalInAmountDEV As Double = 0
        Dim TotalOutAmountDEV As Double = 0
        For Each _GLCompensation As GLCompensation In _GLCompensations
            For Each sRow As GLRows In _GLCompensation.GLRows
                TotalInAmountDEV += sRow.InAmountDEV
                TotalOutAmountDEV += sRow.OutAmountDEV
            Next
        Next
        Return TotalInAmountDEV - TotalOutAmountDEV
    End Function


    ''' <summary>
    ''' Each total is rounded to two places before subtracting, so small floating residues do not
    ''' fail the zero rule. For example, 100.004 in and 100.001 out give 100.00 minus 100.00, which
    ''' is 0. The rule applies in the final context when the main asset's currency is 'HUF'.
    ''' </summary>
    <RuleRange("Zero for GLCompensation HUF", "aFinal_GLCompensation_Context", 0, 0, TargetCriteria:="LiquidAssets_Main.CurrencyName.ShortName = 'HUF'")> Public ReadOnly Property CloseHUF() As Double
        Get
            Return Math.Round(TotalInAmountHUF, 2, MidpointRounding.AwayFromZero) - Math.Round(TotalOutAmountHUF, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property

    ''' <summary>
    ''' The same rounding and zero check as CloseHUF, on the DEV totals, applied when the main
    ''' asset's currency is not 'HUF'.
    ''' </summary>
    <RuleRange("Zero for GLCompensation DEV", "aFinal_GLCompensation_Context", 0, 0, TargetCriteria:="LiquidAssets_Main.CurrencyName.ShortName != 'HUF'")> Public ReadOnly Property CloseDEV() As Double
        Get
            Return Math.Round(TotalInAmountDEV, 2, MidpointRounding.AwayFromZero) - Math.Round(TotalOutAmountDEV, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property

    ''' <summary>
    ''' A reference to another ledger header, with no cascading logic of its own.
    ''' </summary>
    Private _GLHeader_RateDiff As GLHeader
    Public Property GLHeader_RateDiff() As GLHeader
        Get
            Return _GLHeader_RateDiff
        End Get
        Set(ByVal value As GLHeader)
            SetPropertyValue("GLHeader_RateDiff", _GLHeader_RateDiff, value)
        End Set
    End Property

    Public Overrides Property row_Controlling() As Controlling
        Get
            Return MyBase.row_Controlling
        End Get
        Set(ByVal value As Controlling)
            ' The base property stores the value first. The chart of accounts is then taken for
            ' the year of DateExecution, and only when the controlling item has a chart of
            ' accounts.
            MyBase.row_Controlling = value
            If Not Me.Session.IsObjectsSaving And Not Me.Session.IsObjectsLoading Then
                If Not value Is Nothing AndAlso Not value.ChartOfAccounts Is Nothing Then
                    row_ChartOfAccounts = value.GetChartOfAccounts(Me.DateExecution.Year, False)
                End If
            End If
        End Set
    End Property
#End Region
End Class

''' <summary>
''' Rows are not offered in navigation or for direct creation. DeferredDeletion(false) makes XPO
''' delete them physically instead of marking them.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False),DeferredDeletion(false)> _
Public Class LiquidAssetsReturnRows
    Inherits BaseObject
    Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
#Region "table property"

    Private _LiquidAssetsReturnHeader As LiquidAssetsReturnHeader
    ''' <summary>
    ''' The association name has to match the one on the collection side of
    ''' LiquidAssetsReturnHeader, or XPO cannot pair the two ends.
    ''' </summary>
    <Association("LiquidAssetsReturnHeader-LiquidAssetsReturnRows", GetType(LiquidAssetsReturnHeader))> Public Property LiquidAssetsReturnHeader() As LiquidAssetsReturnHeader
        Get
            Return _LiquidAssetsReturnHeader
        End Get
        Set(ByVal value As LiquidAssetsReturnHeader)
            SetPropertyValue("LiquidAssetsReturnHeader", _LiquidAssetsReturnHeader, value)
        End Set
    End Property

    Private _GLCassa As GLCassa
    ''' <summary>
    ''' A plain reference to a cash document, with no association or cascade.
    ''' </summary>
    Public Property GLCassa() As GLCassa
        Get
            Return _GLCassa
        End Get
        Set(ByVal value As GLCassa)
            SetPropertyValue("GLCassa", _GLCassa, value)
        End Set
    End Property

#End Region
End Class
