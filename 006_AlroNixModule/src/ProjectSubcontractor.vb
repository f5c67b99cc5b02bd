' Stores one link between a project header and a subcontractor, kept out of navigation and the New
' menu.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class ProjectSubcontractor
	Inherits BaseObject
	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub

	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub
	Private _ProjectHeader As ProjectHeader
    ''' <summary>
    ''' The association name must match the one on the ProjectHeader collection end for XPO to pair
    ''' them.
    ''' </summary>
    <Association("ProjectHeader-ProjectSubcontractor", GetType(ProjectHeader)), VisibleInListView(False)> _
	Public Property ProjectHeader() As ProjectHeader
		Get
			Return _ProjectHeader
		End Get
		Set(ByVal value As ProjectHeader)
            SetPropertyValue(Of ProjectHeader)("ProjectHeader", _ProjectHeader, value)
		End Set
	End Property
	Private _Subcontractor As Subcontractor
	Public Property Subcontractor() As Subcontractor
		Get
			Return _Subcontractor
		End Get
		Set(ByVal value As Subcontractor)
			' SetPropertyValue stores the value and raises change notification, so the session
			' saves the edit.
			SetPropertyValue(Of Subcontractor)("Subcontractor", _Subcontractor, value)
		End Set
	End Property
End Class
