Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' Handling of a customer's assets (IT invoicing).
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
Public Class AssetsHandling
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    <Association("AssetsHandlin-AssetsHandlingPCI"), Aggregated>
    Public ReadOnly Property AssetsHandlingPCI() As XPCollection(Of AssetsHandlingPCI)
        Get
            Return GetCollection(Of AssetsHandlingPCI)("AssetsHandlingPCI")
        End Get
    End Property
End Class
