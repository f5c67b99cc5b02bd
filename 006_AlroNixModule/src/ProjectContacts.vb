' Link record that ties a ProjectHeader to one Contacts entry. It is hidden from navigation and
' from direct creation. The ProjectHeader property is the single end of the
' "ProjectHeader-ProjectContacts" association, so setting it puts this link into that header's
' ProjectContacts collection.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
Public Class ProjectContacts
	Inherits BaseObject
	Public Sub New(ByVal session As Session)
		MyBase.New(session)
	End Sub
	Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub
    Private _ProjectHeader As ProjectHeader
    <Association("ProjectHeader-ProjectContacts", GetType(ProjectHeader)), VisibleInListView(False)> _
    Public Property ProjectHeader() As ProjectHeader
        Get
            Return _ProjectHeader
        End Get
        Set(ByVal value As ProjectHeader)
            SetPropertyValue(Of ProjectHeader)("ProjectHeader", _ProjectHeader, value)
        End Set
    End Property
    ''' <summary>
    ''' This is a plain reference with no association, so Contacts holds no list of its project
    ''' links.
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
