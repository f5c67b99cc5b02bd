' Models an account in a yearly chart of accounts as a node in the HCategory tree, and keeps
' tree-derived data in step when records are saved or deleted. Each account's number comes from
' the first word of its Name. On save, every account's IsParent flag is made to match whether it
' has children. The current account's eight prefix links are also filled in. Each link points to
' the same-year account whose number equals the first one to eight characters of this number.
' Reconfigure_ChartOfAccounts repeats that prefix lookup for every stored account and commits
' once.
Imports Microsoft.VisualBasic


Imports System
Imports System.Drawing

Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Model

''' <summary>
''' Accounts numbered 1, 2, 3, 4, 5, 8 or 9 are shown in bold in every view; a longer number such as
''' "38" does not match the list.
''' </summary>
<DefaultClassOptions(), NavigationItem("FinancialStock")>
<Appearance("ChartOfAccounts 1", AppearanceItemType:="ViewItem", TargetItems:="*", FontStyle:=FontStyle.Bold, Criteria:="AccountNumber in ('1','2','3','4','5','8','9')", Context:="*")>
Public Class ChartOfAccounts
    Inherits HCategory

    ''' <summary>
    ''' Rebuilds the eight prefix links on every account through the given object space, then
    ''' commits all of them together in one call at the end.
    ''' </summary>
    Public Sub Reconfigure_ChartOfAccounts(_ObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace)
        ' An empty criteria string and an empty sort array select every ChartOfAccounts in the
        ' session's store, in no set order.
        Dim _locchartofaccount_coll As XPCollection(Of ChartOfAccounts) = New XPCollection(Of ChartOfAccounts)(_ObjectSpace.Session, CriteriaOperator.Parse(""), New SortProperty(-1) {})
        For Each _locchartofaccount As ChartOfAccounts In _locchartofaccount_coll
            ' Mid takes a leading substring; for AccountNumber "3811" in year 2020 this looks up
            ' account "3" of 2020, and a miss leaves the link Nothing.
            _locchartofaccount.ChartOfAccounts1 = _ObjectSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_locchartofaccount.AccountNumber, 1, 1), _locchartofaccount.AccountYear))
            _locchartofaccount.ChartOfAccounts2 = _ObjectSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_locchartofaccount.AccountNumber, 1, 2), _locchartofaccount.AccountYear))
            _locchartofaccount.ChartOfAccounts3 = _ObjectSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_locchartofaccount.AccountNumber, 1, 3), _locchartofaccount.AccountYear))
            _locchartofaccount.ChartOfAccounts4 = _ObjectSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_locchartofaccount.AccountNumber, 1, 4), _locchartofaccount.AccountYear))
            ' Mid returns the whole string when the length asked for exceeds it, so for "3811" the
            ' links for five to eight characters all resolve to account "3811" itself.
            _locchartofaccount.ChartOfAccounts5 = _ObjectSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_locchartofaccount.AccountNumber, 1, 5), _locchartofaccount.AccountYear))
            _locchartofaccount.ChartOfAccounts6 = _ObjectSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_locchartofaccount.AccountNumber, 1, 6), _locchartofaccount.AccountYear))
            _locchartofaccount.ChartOfAccounts7 = _ObjectSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_locchartofaccount.AccountNumber, 1, 7), _locchartofaccount.AccountYear))
            _locchartofaccount.ChartOfAccounts8 = _ObjectSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(_locchartofaccount.AccountNumber, 1, 8), _locchartofaccount.AccountYear))
            ' Save only marks the object; nothing reaches the database until CommitChanges after
            ' the loop.
            _locchartofaccount.Save()
        Next
        _ObjectSpace.CommitChanges()
    End Sub

    ''' <summary>
    ''' Runs before this account is written; deleted accounts skip all of it. The IsParent passes
    ''' touch every account in the session, not just this one.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Not IsDeleted Then
            ' InTransaction makes the criteria see uncommitted changes in this session, so
            ' children added or removed in the same save are counted.
            Dim _locXPCoils3 As XPCollection = New XPCollection(PersistentCriteriaEvaluationBehavior.InTransaction, Session, GetType(ChartOfAccounts), CriteriaOperator.Parse("Children.Count=0 and IsParent=True"))
            For Each _locChartOfAccounts As ChartOfAccounts In _locXPCoils3
                ' Children.Count is checked again on the loaded object before the flag is cleared.
                If _locChartOfAccounts.Children.Count = 0 Then
                    _locChartOfAccounts.IsParent = False
                    _locChartOfAccounts.Save()
                End If
            Next

            ' This mirror pass raises IsParent on any account that has gained children but is
            ' still flagged as a leaf.
            Dim _locXPCoils2 As XPCollection = New XPCollection(PersistentCriteriaEvaluationBehavior.InTransaction, Session, GetType(ChartOfAccounts), CriteriaOperator.Parse("Children.Count<>0 and IsParent=False"))
            For Each _locChartOfAccounts As ChartOfAccounts In _locXPCoils2
                If _locChartOfAccounts.Children.Count <> 0 Then
                    _locChartOfAccounts.IsParent = True
                    _locChartOfAccounts.Save()
                End If
            Next


            ' The ancestor links are recomputed from the current AccountNumber and AccountYear on
            ' each save, so renaming an account moves its links.
            Me.ChartOfAccounts1 = Session.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(AccountNumber, 1, 1), AccountYear))
            Me.ChartOfAccounts2 = Session.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(AccountNumber, 1, 2), AccountYear))
            Me.ChartOfAccounts3 = Session.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(AccountNumber, 1, 3), AccountYear))
            Me.ChartOfAccounts4 = Session.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(AccountNumber, 1, 4), AccountYear))
            Me.ChartOfAccounts5 = Session.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(AccountNumber, 1, 5), AccountYear))
            Me.ChartOfAccounts6 = Session.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(AccountNumber, 1, 6), AccountYear))
            Me.ChartOfAccounts7 = Session.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(AccountNumber, 1, 7), AccountYear))
            Me.ChartOfAccounts8 = Session.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountNumber=? and AccountYear=?", Mid(AccountNumber, 1, 8), AccountYear))
        End If
    End Sub
    ''' <summary>
    ''' Before deletion, clears IsParent on the parent when this account is its last child, so a
    ''' childless node is not left flagged as a parent.
    ''' </summary>
    Protected Overrides Sub OnDeleting()
        MyBase.OnDeleting()

        If Me.Parent IsNot Nothing Then
            ' A count of one means this account is the only child, because it is not yet removed
            ' from the collection.
            If Me.Parent.Children.Count = 1 Then
                TryCast(Me.Parent, ChartOfAccounts).IsParent = False
            End If
        End If
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' New accounts default to the current calendar year, taken from the system clock.
        AccountYear = Year(Now)
    End Sub


    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    <RuleRequiredField("ChartOfAccounts-AccountYear", DefaultContexts.Save)>
    Public Property AccountYear As Long
        Get
            Return _AccountYear
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("AccountYear", _AccountYear, value)
        End Set
    End Property

    ''' <summary>
    ''' The number is read from Name, not kept separately; while the session is saving, the stored
    ''' value is returned unchanged.
    ''' </summary>
    Public Property AccountNumber As String
        Get
            If Not Session.IsObjectsSaving Then
                If Name IsNot Nothing Then
                    ' The field is overwritten directly with the text before the first space; Name
                    ' "381 Cash" yields "381", and a Name with no space yields the whole Name.
                    _AccountNumber = Me.Name.Split(New Char() {" "c})(0)
                End If
            End If
            Return _AccountNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue("AccountNumber", _AccountNumber, value)
        End Set
    End Property


    Private _AccountNumber As String

    Private _AccountYear As Long

    Public Property IsParent As Boolean
        Get
            Return _IsParent
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue("IsParent", _IsParent, value)
        End Set
    End Property
    Private _IsParent As Boolean = False

    ''' <summary>
    ''' The parent picker lists only accounts of the same year as this account.
    ''' </summary>
    <DataSourceCriteria("AccountYear='@This.AccountYear'")>
    Public Property ChartOfAccounts_Parent As ChartOfAccounts
        Get
            ' The getter reads the HCategory Parent, so the backing field set below is not what it
            ' returns.
            Return TryCast(Me.Parent, ChartOfAccounts)
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts_Parent", _ChartOfAccounts_Parent, value)

            ' Assigning Parent is what actually moves this account in the tree.
            Me.Parent = value
        End Set
    End Property
    Private _ChartOfAccounts_Parent As ChartOfAccounts

    ''' <summary>
    ''' ChartOfAccounts1 through ChartOfAccounts8 hold the accounts whose numbers equal this
    ''' number's first one to eight characters. They are filled by OnSaving and
    ''' Reconfigure_ChartOfAccounts.
    ''' </summary>
    Public Property ChartOfAccounts1 As ChartOfAccounts
        Get
            Return _ChartOfAccounts1
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts1", _ChartOfAccounts1, value)
        End Set
    End Property
    Public Property ChartOfAccounts2 As ChartOfAccounts
        Get
            Return _ChartOfAccounts2
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts2", _ChartOfAccounts2, value)
        End Set
    End Property
    Public Property ChartOfAccounts3 As ChartOfAccounts
        Get
            Return _ChartOfAccounts3
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts3", _ChartOfAccounts3, value)
        End Set
    End Property
    Public Property ChartOfAccounts4 As ChartOfAccounts
        Get
            Return _ChartOfAccounts4
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts4", _ChartOfAccounts4, value)
        End Set
    End Property
    Public Property ChartOfAccounts5 As ChartOfAccounts
        Get
            Return _ChartOfAccounts5
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts5", _ChartOfAccounts5, value)
        End Set
    End Property
    Public Property ChartOfAccounts6 As ChartOfAccounts
        Get
            Return _ChartOfAccounts6
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts6", _ChartOfAccounts6, value)
        End Set
    End Property
    Public Property ChartOfAccounts7 As ChartOfAccounts
        Get
            Return _ChartOfAccounts7
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts7", _ChartOfAccounts7, value)
        End Set
    End Property
    Public Property ChartOfAccounts8 As ChartOfAccounts
        Get
            Return _ChartOfAccounts8
        End Get
        Set(ByVal value As ChartOfAccounts)
            SetPropertyValue("ChartOfAccounts8", _ChartOfAccounts8, value)
        End Set
    End Property
    Private _ChartOfAccounts1 As ChartOfAccounts
    Private _ChartOfAccounts2 As ChartOfAccounts
    Private _ChartOfAccounts3 As ChartOfAccounts
    Private _ChartOfAccounts4 As ChartOfAccounts
    Private _ChartOfAccounts5 As ChartOfAccounts
    Private _ChartOfAccounts6 As ChartOfAccounts
    Private _ChartOfAccounts7 As ChartOfAccounts
    Private _ChartOfAccounts8 As ChartOfAccounts

    Public Property RecordCount As Long
        Get
            Return _RecordCount
        End Get
        Set(ByVal value As Long)
            SetPropertyValue("RecordCount", _RecordCount, value)
        End Set
    End Property
    Private _RecordCount As Long = 0

    Private _DebitAmountHUF As Double
    Private _CreditAmountHUF As Double

End Class
