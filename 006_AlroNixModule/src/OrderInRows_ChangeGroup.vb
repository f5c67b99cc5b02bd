' Carries the user's input for a bulk change of ordinary order rows. It uses the same
' non-persistent value and Change_ flag pattern as the other-rows variant, with six pairs. Setters
' assign fields directly, so nothing is saved or reported as changed, and setting a value leaves
' its flag untouched.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Editors
''' <summary>
''' NonPersistent keeps instances in memory only, and they are hidden from navigation and the New
''' action.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), NonPersistent()> _
Public Class OrderInRows_ChangeGroup
	Inherits BaseObject

	''' <summary>
	''' Clears the six Change_ flags, which already default to False. A new value pair needs its
	''' flag added here to keep the list complete.
	''' </summary>
	Public Sub New(ByVal session As Session)
		MyBase.New(session)
		Change_RowGroup1 = False
		Change_RowGroup2 = False
		Change_QualityOption = False
		Change_FinalPricePercent = False
		Change_Description = False
		Change_DiscountPercent = False
	End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub

	
	Private _RowGroup1 As String
	Public Property RowGroup1() As String
		Get
			Return _RowGroup1
		End Get
		Set(value As String)
			_RowGroup1 = value
		End Set
	End Property
	
	Private _Change_RowGroup1 As Boolean
	Public Property Change_RowGroup1() As Boolean
		Get
			Return _Change_RowGroup1
		End Get
		Set(value As Boolean)
			_Change_RowGroup1 = value
		End Set
	End Property
	
	Private _RowGroup2 As String
	Public Property RowGroup2() As String
		Get
			Return _RowGroup2
		End Get
		Set(value As String)
			_RowGroup2 = value
		End Set
	End Property
	
	Private _Change_RowGroup2 As Boolean
	Public Property Change_RowGroup2() As Boolean
		Get
			Return _Change_RowGroup2
		End Get
		Set(value As Boolean)
			_Change_RowGroup2 = value
		End Set
	End Property
	
	Private _QualityOption As QualityOption
	Public Property QualityOption() As QualityOption
		Get
			Return _QualityOption
		End Get
		Set(value As QualityOption)
			_QualityOption = value
		End Set
	End Property
	
	Private _Change_QualityOption As Boolean
	Public Property Change_QualityOption() As Boolean
		Get
			Return _Change_QualityOption
		End Get
		Set(value As Boolean)
			_Change_QualityOption = value
		End Set
	End Property
	
	Private _FinalPricePercent As Double
	Public Property FinalPricePercent() As Double
		Get
			Return _FinalPricePercent
		End Get
		Set(value As Double)
			_FinalPricePercent = value
		End Set
	End Property
	
	Private _Change_FinalPricePercent As Boolean
	Public Property Change_FinalPricePercent() As Boolean
		Get
			Return _Change_FinalPricePercent
		End Get
		Set(value As Boolean)
			_Change_FinalPricePercent = value
		End Set
	End Property
	
	
	Private _Description As String
	Public Property Description() As String
		Get
			Return _Description
		End Get
		Set(value As String)
			_Description = value
		End Set
	End Property
	
	Private _Change_Description As Boolean
	Public Property Change_Description() As Boolean
		Get
			Return _Change_Description
		End Get
		Set(value As Boolean)
			_Change_Description = value
		End Set
	End Property

	''' <summary>
	''' DiscountPercent exists only in this variant, not in the other-rows one. Like
	''' FinalPricePercent it defaults to 0.
	''' </summary>
	Private _DiscountPercent As Double
	Public Property DiscountPercent() As Double
		Get
			Return _DiscountPercent
		End Get
		Set(value As Double)
			_DiscountPercent = value
		End Set
	End Property

	Private _Change_DiscountPercent As Boolean
	Public Property Change_DiscountPercent() As Boolean
		Get
			Return _Change_DiscountPercent
		End Get
		Set(value As Boolean)
			_Change_DiscountPercent = value
		End Set
	End Property

End Class
