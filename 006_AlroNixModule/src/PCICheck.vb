' Non-persistent object bundling a registry header, invoice header, GL accounts and GL rows, each
' instance given a process-unique Oid.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model

<DefaultClassOptions> _
<NavigationItem(False)>
<CreatableItem(False)>
<NonPersistent>
Public Class PCICheck
    Inherits XPObject
    Private Shared myOid As Integer = 0

    Public Sub New(ByVal Session As Session)
        MyBase.New(Session)
        ' The counter is incremented before use, so the first instance gets Oid 1 and the second
        ' gets 2, counting across all sessions.
        myOid = myOid + 1
        Me.Oid = myOid
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        'Set-up property values (for non-persistent objects) here.
    End Sub

    Public Property RegistryHeader() As RegistryHeader

    Public Property InvoiceHeader() As InvoiceHeader

    Public Property GLAccounts() As GLAccounts

    Public Property GLRows() As GLRows

End Class
