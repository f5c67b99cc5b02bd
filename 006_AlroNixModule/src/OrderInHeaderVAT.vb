' Stores one VAT breakdown line of an OrderInHeader: a VAT reference plus net, VAT and gross
' amounts in two sets, HUF and DEV. Every setter goes through SetPropertyValue, so changes are
' tracked and saved with the session. No amount is computed from another here, and the HUF and DEV
' figures are stored independently without any conversion between them. Whatever creates the line
' fills all six values.
Imports System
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
''' Not offered in navigation or the New action, so lines are attached to a header rather than
''' created on their own.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)> _
Public Class OrderInHeaderVAT
	Inherits BaseObject

	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub
	Private _OrderInHeader As OrderInHeader
	''' <summary>
	''' This is the reference end of the OrderInHeader association, and the name must equal the one
	''' on the header's collection. Assigning a header here makes XPO add this line to that header's
	''' collection.
	''' </summary>
	<Association("OrderInHeader-OrderInHeaderVAT", GetType(OrderInHeader))> _
	Public Property OrderInHeader() As OrderInHeader
		Get
			Return _OrderInHeader
		End Get
		Set(value As OrderInHeader)
			SetPropertyValue("OrderInHeader", _OrderInHeader, value)
		End Set
	End Property

	Private _VAT As VAT
	Public Property VAT() As VAT
		Get
			Return _VAT
		End Get
		Set(value As VAT)
			SetPropertyValue("VAT", _VAT, value)
		End Set
	End Property
	
	''' <summary>
	''' The amounts are binary Double values, so decimal sums are inexact: 0.1 + 0.2 gives
	''' 0.30000000000000004. Totals built from several lines should be rounded or compared with a
	''' tolerance.
	''' </summary>
	Private _AmountNettoHUF As Double
	Public Property AmountNettoHUF() As Double
		Get
			Return _AmountNettoHUF
		End Get
		Set(value As Double)
			SetPropertyValue("AmountNettoHUF", _AmountNettoHUF, value)
		End Set
	End Property
	
	Private _AmountVATHUF As Double
	Public Property AmountVATHUF() As Double
		Get
			Return _AmountVATHUF
		End Get
		Set(value As Double)
			SetPropertyValue("AmountVATHUF", _AmountVATHUF, value)
		End Set
	End Property
	
	Private _AmountBruttoHUF As Double
	Public Property AmountBruttoHUF() As Double
		Get
			Return _AmountBruttoHUF
		End Get
		Set(value As Double)
			SetPropertyValue("AmountBruttoHUF", _AmountBruttoHUF, value)
		End Set
	End Property
	
	''' <summary>
	''' The DEV set mirrors the HUF set field for field. Nothing links it to the HUF values, so each
	''' pair must be assigned explicitly.
	''' </summary>
	Private _AmountNettoDEV As Double
	Public Property AmountNettoDEV() As Double
		Get
			Return _AmountNettoDEV
		End Get
		Set(value As Double)
			SetPropertyValue("AmountNettoDEV", _AmountNettoDEV, value)
		End Set
	End Property
	
	Private _AmountVATDEV As Double
	Public Property AmountVATDEV() As Double
		Get
			Return _AmountVATDEV
		End Get
		Set(value As Double)
			SetPropertyValue("AmountVATDEV", _AmountVATDEV, value)
		End Set
	End Property
	
	Private _AmountBruttoDEV As Double
	Public Property AmountBruttoDEV() As Double
		Get
			Return _AmountBruttoDEV
		End Get
		Set(value As Double)
			SetPropertyValue("AmountBruttoDEV", _AmountBruttoDEV, value)
		End Set
	End Property
	
End Class
