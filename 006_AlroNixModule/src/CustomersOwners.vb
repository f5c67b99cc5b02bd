Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Written for the build from its one caller (CRMEstateVC declares a CustomersOwners variable and
''' leaves it unused): an owner record of an immovable's customer. No caller reads any member.
''' </summary>
Public Class CustomersOwners
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
End Class
