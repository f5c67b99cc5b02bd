' Link record that ties one ProjectRows task to a Contacts entry. It is hidden from navigation and
' from direct creation. Its ProjectRows property carries the "ProjectRows-ProjectRowsContacts"
' association, so assigning it places the link in that row's ProjectRowsContacts list.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class ProjectRowsContacts
	Inherits BaseObject
	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub
    Private _ProjectRows As ProjectRows
    <Association("ProjectRows-ProjectRowsContacts", GetType(ProjectRowsContacts)), VisibleInListView(False)> _
    Public Property ProjectRows() As ProjectRows
        Get
            Return _ProjectRows
        End Get
        Set(ByVal value As ProjectRows)
            SetPropertyValue(Of ProjectRows)("ProjectRows", _ProjectRows, value)
        End Set
    End Property
    ''' <summary>
    ''' This is a plain reference with no association, so Contacts holds no list of its task links.
    ''' </summary>
    Private _Contacts As Contacts
    Public Property Contacts() As Contacts
        Get
            Return _Contacts
        End Get
        Set(ByVal value As Contacts)
            SetPropertyValue(Of Contacts)("Contacts", _Contacts, value)
        End Set
    End Property
End Class
