' Stores a short name paired with a NumberGenerator as a standalone record under the Customers
' navigation group. It has no association to a customer.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering


<DefaultClassOptions(), NavigationItem("Customers")> _
Public Class CustomersNG
	Inherits BaseObject
	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub

	Private fShortName As String
	Public Property ShortName() As String
		Get
			Return fShortName
		End Get
		Set(ByVal Value As String)
			SetPropertyValue("ShortName", fShortName, Value)
		End Set
	End Property

	''' <summary>
	''' A plain reference with no association, so the generator can be shared by many records and
	''' outlives them.
	''' </summary>
	Dim fNumberGenerator As NumberGenerator
	Public Property NumberGenerator() As NumberGenerator
		Get
			Return fNumberGenerator
		End Get
		Set(ByVal Value As NumberGenerator)
			SetPropertyValue("NumberGenerator", fNumberGenerator, Value)
		End Set
	End Property
End Class
