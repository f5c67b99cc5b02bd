Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A general ledger document (header) of the accounts kind.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
Public Class GLAccounts
    Inherits GLHeader

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
End Class
