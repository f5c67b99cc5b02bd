' Persists one detail row of a SpecTranRevaluation through XPO, tying a LiquidAssets record to
' four Double amounts. No amount is computed here, so whatever creates the row must fill
' BallanceDEV, BallanceHUF, BallanceHUF_Revaluation and DifferenceHUF. Each setter goes through
' SetPropertyValue, which raises change notification so the session tracks the value for saving.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

<DefaultClassOptions> _
<NavigationItem(false)> _
<CreatableItem(false)> _
Public Class SpecTranRevaluationLiquidAssets
	Inherits BaseObject
	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
		' Place your initialization code here (https://documentation.devexpress.com/eXpressAppFramework/CustomDocument112834.aspx).
	End Sub

	Private _SpecTranRevaluation As SpecTranRevaluation
	''' <summary>
	''' XPO pairs this reference with the collection end that carries the same association name, so
	''' both names must stay identical.
	''' </summary>
	<Association("SpecTranRevaluation-SpecTranRevaluationLiquidAssets", GetType(SpecTranRevaluation))> _
	Public Property SpecTranRevaluation() As SpecTranRevaluation
		Get
			Return _SpecTranRevaluation
		End Get
		Set(ByVal value As SpecTranRevaluation)
			SetPropertyValue(Nameof(SpecTranRevaluation), _SpecTranRevaluation, value)
		End Set
	End Property

	Private _LiquidAssets As LiquidAssets
	''' <summary>
	''' Without an association attribute, XPO stores only a plain reference, with no collection back
	''' on LiquidAssets.
	''' </summary>
	Public Property LiquidAssets() As LiquidAssets
		Get
			Return _LiquidAssets
		End Get
		Set(ByVal value As LiquidAssets)
			SetPropertyValue(Nameof(LiquidAssets), _LiquidAssets, value)
		End Set
	End Property

	Private _BallanceDEV As Double
	Public Property BallanceDEV() As Double
		Get
			Return _BallanceDEV
		End Get
		Set(ByVal value As Double)
			SetPropertyValue(Nameof(BallanceDEV), _BallanceDEV, value)
		End Set
	End Property

	Private _BallanceHUF As Double
	Public Property BallanceHUF() As Double
		Get
			Return _BallanceHUF
		End Get
		Set(ByVal value As Double)
			SetPropertyValue(Nameof(BallanceHUF), _BallanceHUF, value)
		End Set
	End Property

	Private _BallanceHUF_Revaluation As Double
	Public Property BallanceHUF_Revaluation() As Double
		Get
			Return _BallanceHUF_Revaluation
		End Get
		Set(ByVal value As Double)
			SetPropertyValue(Nameof(BallanceHUF_Revaluation), _BallanceHUF_Revaluation, value)
		End Set
	End Property

	Private _DifferenceHUF As Double
	Public Property DifferenceHUF() As Double
		Get
			Return _DifferenceHUF
		End Get
		Set(ByVal value As Double)
			SetPropertyValue(Nameof(DifferenceHUF), _DifferenceHUF, value)
		End Set
	End Property
End Class
