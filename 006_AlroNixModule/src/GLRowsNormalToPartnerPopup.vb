' Holds a partner type, a customer, connection text and a transaction type as an in-memory object,
' with no logic of its own.
Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Xpo.DB.Helpers


''' <summary>
''' NonPersistent keeps these values out of the database; they live only on the instance and are
''' lost when it is discarded.
''' </summary>
<DefaultClassOptions(), _
NavigationItem(False), CreatableItem(False)> _
<NonPersistent()> _
   Public Class GLRowsNormalToPartnerPopup
       Inherits BaseObject

	Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub


       Public Property PartnerType() As ePartnerType

       Public Property Customers() As Customers


       Public Property ConnectInfo() As String

       Public Property TransactionType() As eTransactionType

   End Class
