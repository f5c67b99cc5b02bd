' Link record that ties one ProjectRows task to an HRPerson. It is hidden from navigation and from
' direct creation. Its ProjectRows property carries the "ProjectRows-ProjectRowsHRPerson"
' association, so assigning it places the link in that row's ProjectRowsHRPerson list.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
<DefaultClassOptions, _
CreatableItem(False), _
NavigationItem(False)> _
Public Class ProjectRowsHRPerson
	Inherits BaseObject
	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub
    Private _ProjectRows As ProjectRows
    <Association("ProjectRows-ProjectRowsHRPerson", GetType(ProjectRowsHRPerson)), VisibleInListView(False)> _
    Public Property ProjectRows() As ProjectRows
        Get
            Return _ProjectRows
        End Get
        Set(ByVal value As ProjectRows)
            SetPropertyValue(Of ProjectRows)("ProjectRows", _ProjectRows, value)
        End Set
    End Property
    ''' <summary>
    ''' This is a plain reference with no association, so HRPerson holds no list of its task links.
    ''' </summary>
    Private _HRPerson As HRPerson
    Public Property HRPerson() As HRPerson
        Get
            Return _HRPerson
        End Get
        Set(ByVal value As HRPerson)
            SetPropertyValue(Of HRPerson)("HRPerson", _HRPerson, value)
        End Set
    End Property

End Class
