' Holds the values a user fills in on a bank import popup: transaction type, a chart of accounts
' entry, controlling, customer, amounts, a second currency, a PCI group and notes. The class is
' marked NonPersistent and is kept out of navigation and item creation, so it serves as a dialog
' data holder rather than a stored record. Every property setter goes through SetPropertyValue, so
' views and validation rules see each change. On save, the chosen ChartOfAccounts entry is
' required and must have no children, and its lookup list depends on the PCIGroup's execution
' date.
Imports System
Imports System.Drawing
Imports System.Linq
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Data
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Filtering
Imports DevExpress.ExpressApp.Localization
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation

''' <summary>
''' The Save-context rule passes only when the selected ChartOfAccounts has zero Children, so a
''' parent account is rejected with the given message. SkipNullOrEmptyValues:=False keeps the rule
''' from being skipped when the property is empty.
''' </summary>
<DefaultClassOptions, NonPersistent(), NavigationItem(False), CreatableItem(False), RuleCriteria("BankImportPopup-ChartOfAccounts", DefaultContexts.Save, "ChartOfAccounts.Children.Count=0", "Csak gyermek objektum választható ki!", SkipNullOrEmptyValues:=False)> _
Public Class BankImportPopup
	Inherits DevExpress.Persistent.BaseImpl.BaseObject

	Public Sub New(session As Session)
		MyBase.New(session)
	End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub

	Private _TransactionType As eTransactionType
	Public Property TransactionType() As eTransactionType
		Get
			Return Me._TransactionType
		End Get
		Set(ByVal Value As eTransactionType)
			' SetPropertyValue stores the value and raises the change notification that the
			' editors and rules rely on.
			SetPropertyValue(Of eTransactionType)("TransactionType", Me._TransactionType, Value)
		End Set
	End Property

	Private _ChartOfAccounts As ChartOfAccounts
	''' <summary>
	''' The lookup list shows only accounts whose AccountYear equals the year of this object's
	''' PCIGroup.DateExecution_Account. PCIGroup should therefore be set before an account is
	''' picked. The required-field rule blocks saving with no account.
	''' </summary>
	<RuleRequiredField("Require BankImportPopup-ChartOfAccounts", DefaultContexts.Save), DataSourceCriteria("AccountYear=GetYear('@This.PCIGroup.DateExecution_Account')")> _
	Public Property ChartOfAccounts() As ChartOfAccounts
		Get
			Return Me._ChartOfAccounts
		End Get
		Set(ByVal Value As ChartOfAccounts)
			SetPropertyValue(Of ChartOfAccounts)("ChartOfAccounts", Me._ChartOfAccounts, Value)
		End Set
	End Property

	Private _Controlling As Controlling
	''' <summary>
	''' The lookup list offers only Controlling entries whose IsParent is False.
	''' </summary>
	<DataSourceCriteria("IsParent=False")> _
	Public Property Controlling() As Controlling
		Get
			Return Me._Controlling
		End Get
		Set(ByVal Value As Controlling)
			SetPropertyValue(Of Controlling)("Controlling", Me._Controlling, Value)
		End Set
	End Property

	Private _Customers As Customers
	Public Property Customers() As Customers
		Get
			Return Me._Customers
		End Get
		Set(ByVal Value As Customers)
			SetPropertyValue(Of Customers)("Customers", Me._Customers, Value)
		End Set
	End Property

	Private _ConnectInfo As String
	Public Property ConnectInfo() As String
		Get
			Return Me._ConnectInfo
		End Get
		Set(ByVal Value As String)
			SetPropertyValue(Of String)("ConnectInfo", Me._ConnectInfo, Value)
		End Set
	End Property

	''' <summary>
	''' The three amounts start at zero, so an untouched field reads as 0 rather than unset.
	''' </summary>
	Private _AmountHUF As Double = 0
	Public Property AmountHUF() As Double
		Get
			Return Me._AmountHUF
		End Get
		Set(ByVal Value As Double)
			SetPropertyValue(Of Double)("AmountHUF", Me._AmountHUF, Value)
		End Set
	End Property

	Private _AmountDEV As Double = 0
	Public Property AmountDEV() As Double
		Get
			Return Me._AmountDEV
		End Get
		Set(ByVal Value As Double)
			SetPropertyValue(Of Double)("AmountDEV", Me._AmountDEV, Value)
		End Set
	End Property

	Private _AmountDEV2 As Double = 0
	Public Property AmountDEV2() As Double
		Get
			Return Me._AmountDEV2
		End Get
		Set(ByVal Value As Double)
			SetPropertyValue(Of Double)("AmountDEV2", Me._AmountDEV2, Value)
		End Set
	End Property

	Private _CurrencyName2 As CurrencyName
	Public Property CurrencyName2() As CurrencyName
		Get
			Return Me._CurrencyName2
		End Get
		Set(ByVal Value As CurrencyName)
			SetPropertyValue(Of CurrencyName)("CurrencyName2", Me._CurrencyName2, Value)
		End Set
	End Property

	Private _PCIGroup As PCIGroup
	Public Property PCIGroup() As PCIGroup
		Get
			Return Me._PCIGroup
		End Get
		Set(ByVal Value As PCIGroup)
			SetPropertyValue(Of PCIGroup)("PCIGroup", Me._PCIGroup, Value)
		End Set
	End Property

	Private _NoteRows As String
	''' <summary>
	''' Size(-1) lifts the default string length limit, so the notes can hold long multi-line text.
	''' </summary>
	<DevExpress.Xpo.Size(-1)> _
	Public Property NoteRows() As String
		Get
			Return Me._NoteRows
		End Get
		Set(ByVal Value As String)
			SetPropertyValue(Of String)("NoteRows", Me._NoteRows, Value)
		End Set
	End Property

End Class
