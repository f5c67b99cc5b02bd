' Persisted currency lookup in the FinancialStock navigation group, shown in lookups by ShortName.
' It also exposes the CurrencyRate rows that point to it and are flagged IsMNB.
Imports System
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl


<DefaultClassOptions> _
<NavigationItem("FinancialStock")> _
<DefaultProperty("ShortName")> _
Public Class CurrencyName
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue("ShortName", _ShortName, value)
        End Set
    End Property

    <VisibleInListView(False)> _
    <VisibleInLookupListView(False)> _
    Public ReadOnly Property MNBCurrencyRate As XPCollection(Of CurrencyRate)
        Get
            If Me IsNot Nothing Then
                ' Builds a new collection on every read, in this object's session. It is filtered
                ' to rates whose CurrencyName is this object and whose IsMNB is True. The
                ' zero-length SortProperty array applies no sorting.
                Return New XPCollection(Of CurrencyRate)(Me.Session, CriteriaOperator.Parse("CurrencyName=? and IsMNB=True", Me), New SortProperty(-1) {})
            Else
                Return Nothing
            End If
        End Get
    End Property

End Class
