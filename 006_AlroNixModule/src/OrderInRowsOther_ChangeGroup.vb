' Carries the user's input for a bulk change of other-type order rows. Each editable value is
' paired with a Boolean Change_ flag. The class is non-persistent, and its setters assign fields
' directly instead of calling SetPropertyValue, so nothing is saved and no change notification
' comes from these setters. Setting a value never sets its flag, and nothing here reads either.
' Any code that applies this object to rows must inspect each Change_ flag and value itself.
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
''' NonPersistent means no table is created and instances live only in memory for the session that
''' builds them.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), NonPersistent()> _
Public Class OrderInRowsOther_ChangeGroup
	Inherits BaseObject

	''' <summary>
	''' The constructor clears all twelve Change_ flags, one for each value property. Boolean fields
	''' already default to False, so the result matches the field defaults, and new flags should be
	''' added to this list too.
	''' </summary>
	Public Sub New(ByVal session As Session)
		MyBase.New(session)

		Change_VAT = False
		Change_Units = False

		Change_RowGroup1 = False
		Change_RowGroup2 = False
		Change_QualityOption = False
		Change_FinalPricePercent = False
		Change_ShortName = False
		Change_Description = False
		Change_WorkState = False
		Change_WorkStateGroup = False
		Change_WorkStateExpiration = False
		Change_WorkStateStatus = False
	End Sub
	
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub
	
	''' <summary>
	''' The value properties have no defaults of their own: references start as Nothing, strings as
	''' Nothing, and FinalPricePercent as 0.
	''' </summary>
	Private _VAT As VAT
	Public Property VAT() As VAT
		Get
			Return _VAT
		End Get
		Set(value As VAT)
			' A direct assignment stores the value only. Change_VAT keeps whatever it held, so for
			' example setting VAT alone leaves Change_VAT False.
			_VAT = value
		End Set
	End Property
	
	Private _Change_VAT As Boolean
	Public Property Change_VAT() As Boolean
		Get
			Return _Change_VAT
		End Get
		Set(value As Boolean)
			_Change_VAT = value
		End Set
	End Property
	
	Private _Units As Units
	Public Property Units() As Units
		Get
			Return _Units
		End Get
		Set(value As Units)
			_Units = value
		End Set
	End Property
	
	Private _Change_Units As Boolean
	Public Property Change_Units() As Boolean
		Get
			Return _Change_Units
		End Get
		Set(value As Boolean)
			_Change_Units = value
		End Set
	End Property
	
	
	''' <summary>
	''' RowGroup1 and RowGroup2 are free strings with no validation. An empty string and Nothing are
	''' distinct values, and either may be passed on when its flag is set.
	''' </summary>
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
	
	''' <summary>
	''' A Double that defaults to 0. If the flag is set without a value, 0 is what reaches the
	''' consumer.
	''' </summary>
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
	
	Private _ShortName As String
	Public Property ShortName() As String
		Get
			Return _ShortName
		End Get
		Set(value As String)
			_ShortName = value
		End Set
	End Property
	
	Private _Change_ShortName As Boolean
	Public Property Change_ShortName() As Boolean
		Get
			Return _Change_ShortName
		End Get
		Set(value As Boolean)
			_Change_ShortName = value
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

	Private _WorkState As WorkState
	Public Property WorkState() As WorkState
		Get
			Return _WorkState
		End Get
		Set(value As WorkState)
			_WorkState = value
		End Set
	End Property

	Private _Change_WorkState As Boolean
	Public Property Change_WorkState() As Boolean
		Get
			Return _Change_WorkState
		End Get
		Set(value As Boolean)
			_Change_WorkState = value
		End Set
	End Property
	

	Private _WorkStateGroup As String
	Public Property WorkStateGroup() As String
		Get
			Return _WorkStateGroup
		End Get
		Set(value As String)
			_WorkStateGroup = value
		End Set
	End Property

	Private _Change_WorkStateGroup As Boolean
	Public Property Change_WorkStateGroup() As Boolean
		Get
			Return _Change_WorkStateGroup
		End Get
		Set(value As Boolean)
			_Change_WorkStateGroup = value
		End Set
	End Property

	''' <summary>
	''' An unset Date holds Date.MinValue, not Nothing, so a consumer cannot tell an unset expiry
	''' from a chosen one by the value alone.
	''' </summary>
	Private _WorkStateExpiration As Date
	Public Property WorkStateExpiration() As Date
		Get
			Return _WorkStateExpiration
		End Get
		Set(value As Date)
			_WorkStateExpiration = value
		End Set
	End Property

	Private _Change_WorkStateExpiration As Boolean
	Public Property Change_WorkStateExpiration() As Boolean
		Get
			Return _Change_WorkStateExpiration
		End Get
		Set(value As Boolean)
			_Change_WorkStateExpiration = value
		End Set
	End Property

	''' <summary>
	''' TaskStatus is an enum, so an unset status is its zero member.
	''' </summary>
	Private _WorkStateStatus As DevExpress.Persistent.Base.General.TaskStatus
	Public Property WorkStateStatus() As DevExpress.Persistent.Base.General.TaskStatus
		Get
			Return _WorkStateStatus
		End Get
		Set(value As DevExpress.Persistent.Base.General.TaskStatus)
			_WorkStateStatus = value
		End Set
	End Property

	''' <summary>
	''' This is the last of the twelve value and flag pairs.
	''' </summary>
	Private _Change_WorkStateStatus As Boolean
	Public Property Change_WorkStateStatus() As Boolean
		Get
			Return _Change_WorkStateStatus
		End Get
		Set(value As Boolean)
			_Change_WorkStateStatus = value
		End Set
	End Property
	
End Class
