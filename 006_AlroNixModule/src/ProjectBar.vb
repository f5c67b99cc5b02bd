' Persistent XPO record that links one ProjectRows entry to a start date and an end date. It is
' hidden from navigation, and users cannot create it directly in the UI. Each setter goes through
' SetPropertyValue, which raises change notification and marks the object modified for the
' session's next commit.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
<DefaultClassOptions, _
CreatableItem(False), _
NavigationItem(False)> _
Public Class ProjectBar
	Inherits BaseObject	' For more information: https://documentation.devexpress.com/#Xaf/CustomDocument2658
	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub
	''' <summary>
	''' This is a plain reference with no Association attribute, so ProjectRows keeps no matching
	''' list of bars.
	''' </summary>
	Private _ProjectRows As ProjectRows
	Public Property ProjectRows() As ProjectRows
		Get
			Return _ProjectRows
		End Get
		Set(ByVal value As ProjectRows)
            SetPropertyValue(Of ProjectRows)("ProjectRows", _ProjectRows, value)
		End Set
	End Property

	Private _DateStart As Date
	Public Property DateStart() As Date
		Get
			Return _DateStart
		End Get
		Set(ByVal value As Date)
			SetPropertyValue(Of Date)("DateStart", _DateStart, value)
		End Set
	End Property

	Private _DateEnd As Date
	Public Property DateEnd() As Date
		Get
			Return _DateEnd
		End Get
		Set(ByVal value As Date)
			SetPropertyValue(Of Date)("DateEnd", _DateEnd, value)
		End Set
	End Property
End Class
