' Keeps one persistent record per account year with a closed flag, and exposes that year's
' chart-of-accounts entries by querying on the year value instead of through an association. Both
' validation rules on AccountYear run only in the Save context, so an invalid or duplicate year
' can stay in memory until a save is attempted.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports System

<DefaultClassOptions(), DefaultProperty("AccountYear"), NavigationItem(False), CreatableItem(False)>
Public Class ChartOfAccountsYear
    Inherits BaseObject
    ' Persistent Field
    Dim _AccountYear As Long
    Dim _IsClosed As Boolean = False

    Public Sub New(ByVal session As DevExpress.Xpo.Session)
        MyBase.New(session)
        ' In your constructor, you can assign values to properties depending on context 
        ' (is object being cloned, inherited or loaded from a database).
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Set DefaultValue to properties here, NOT for a constructor.
    End Sub

    ''' <summary>
    ''' Example: saving 2000 fails the GreaterThan "2000" rule, 2001 passes, and a second record
    ''' with a year already in use fails the uniqueness rule.
    ''' </summary>
    <RuleUniqueValue("RuleUniqueValue ChartOfAccountsYear-AccountYear", DefaultContexts.Save)>
    <RuleValueComparison("RuleValueComparison ChartOfAccountsYear-AccountYear", DefaultContexts.Save, ValueComparisonType.GreaterThan, "2000")>
    Public Property AccountYear As Long
        Get
            Return _AccountYear
        End Get
        Set(ByVal Value As Long)
            SetPropertyValue("AccountYear", _AccountYear, Value)
        End Set
    End Property
    Public Property IsClosed As Boolean
        Get
            Return _IsClosed
        End Get
        Set(value As Boolean)
            SetPropertyValue("IsClosed", _IsClosed, value)
        End Set
    End Property

    <VisibleInListView(False)>
    <VisibleInLookupListView(False)>
    Public ReadOnly Property ChartOfAccounts() As DevExpress.Xpo.XPCollection(Of ChartOfAccounts)
        Get
            ' A new collection is built on every read, so it follows the current AccountYear, and
            ' changing the year changes which rows appear.
            Return New DevExpress.Xpo.XPCollection(Of ChartOfAccounts)(Session, CriteriaOperator.Parse("AccountYear=?", AccountYear))
        End Get
    End Property

End Class
