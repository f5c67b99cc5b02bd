' Defines a persistent XPO header object that owns a set of AssetsPCIRows and, when first created
' in code, links itself to every existing CustomersFrom record. Construction sets both dates to
' the current local time and builds the links. Saving a new instance then stamps the creation time
' and the current security user.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' DeferredDeletion(false) makes XPO delete records physically rather than marking them as deleted.
''' </summary>
<DefaultClassOptions> _
<NavigationItem("FinancialTransactions")> _
<DeferredDeletion(false)> _
Public Class AssetsPCIHeader
	Inherits BaseObject
	
	Public Sub New(session As Session)
		MyBase.New(session)
	End Sub
	
	''' <summary>
	''' AfterConstruction runs only for objects newly created in code, not for ones loaded from the
	''' database, so the dates and links are set just once.
	''' </summary>
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction
		DateClose = Now
		DateExecution = Now
		
		' Loads every CustomersFrom in the session and creates one link object per record, each
		' pointing back to this header; if there are none, the header starts with no links.
		Dim xpCPF As New XPCollection(Of CustomersFrom)(Session)
		For Each row As CustomersFrom In xpCPF
			Dim newrow As New AssetsPCICustomersFrom(Session)
			newrow.AssetsPCIHeader = Me
			newrow.CustomersFrom = row
		Next
	End Sub
	
	Private _DateClose As DateTime
	Private _DateExecution As DateTime
	Private _ShortName As String
	Private _QueryCustomersFrom As Boolean = False
	Private _ObjectCreated As DateTime
	Private _UserCreated As User
	
	Protected Overrides Sub OnSaving()
		MyBase.OnSaving
		
		If (Session.IsNewObject(Me)) Then
			' IsNewObject is true only before the first commit, so later saves keep the original
			' creation stamp and user.
			ObjectCreated = GetSQLTime(Session)
			If Not SecuritySystem.CurrentUser Is Nothing Then
				' The current user is fetched by key into this object's session, because an XPO
				' reference must live in the same session as its owner.
				_UserCreated = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))
			End If
		End If
	End Sub

	Public Property DateClose() As DateTime
		Get
			Return _DateClose
		End Get
		Set(ByVal value As DateTime)
			SetPropertyValue("DateClose", _DateClose, value)
		End Set
	End Property

	Public Property DateExecution() As DateTime
		Get
			Return _DateExecution
		End Get
		Set(ByVal value As DateTime)
			SetPropertyValue("DateExecution", _DateExecution, value)
		End Set
	End Property

	Public Property ShortName() As String
		Get
			Return _ShortName
		End Get
		Set(ByVal Value As String)
			SetPropertyValue(Of String)("ShortName", _ShortName, value)
		End Set
	End Property

	Public Property QueryCustomersFrom() As Boolean
		Get
			Return _QueryCustomersFrom
		End Get
		Set(ByVal Value As Boolean)
			SetPropertyValue(Of Boolean)("QueryCustomersFrom", _QueryCustomersFrom, value)
		End Set
	End Property

	''' <summary>
	''' NonCloneable leaves the creation stamp and user out of clones, so a clone gets its own
	''' values when it is first saved.
	''' </summary>
	<NonCloneable()> _
	Public Property ObjectCreated() As DateTime
		Get
			Return _ObjectCreated
		End Get
		Set(ByVal value As DateTime)
			SetPropertyValue("ObjectCreated", _ObjectCreated, value)
		End Set
	End Property

	<NonCloneable()> _
	Public Property UserCreated() As User
		Get
			Return _UserCreated
		End Get
		Set(ByVal Value As User)
			SetPropertyValue(Of User)("UserCreated", _UserCreated, value)
		End Set
	End Property
	
	<VisibleInListView(False)> _
	<Association("AssetsPCIHeader-AssetsPCIRows",GetType(AssetsPCIRows))> _
	Public ReadOnly Property AssetsPCIRows ()As XPCollection(Of AssetsPCIRows)
		Get
			Return GetCollection(Of AssetsPCIRows)("AssetsPCIRows")
		End Get
	End Property
	
	<VisibleInListView(False), VisibleInLookupListView(False)> _
	<Association("AssetsPCIHeader-AssetsPCICustomersFrom",GetType(AssetsPCICustomersFrom))> _
	Public ReadOnly Property AssetsPCICustomersFrom ()As XPCollection(Of AssetsPCICustomersFrom)
		Get
			Return GetCollection(Of AssetsPCICustomersFrom)("AssetsPCICustomersFrom")
		End Get
	End Property
	
End Class
