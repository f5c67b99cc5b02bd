Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' Template of contracts: partner side, numbering, invoice types and the certificate of contract report.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("Contracts")>
Public Class ContractTemplate
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
End Class
