' A persistent business object, listed in navigation under FinancialTransactions, that stores one
' CustomersFrom reference; the setter goes through SetPropertyValue so the session sees each
' change.
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Model

<DefaultClassOptions()> _
<NavigationItem("FinancialTransactions")> _
Public Class GLResetAll
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Dim _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

End Class
