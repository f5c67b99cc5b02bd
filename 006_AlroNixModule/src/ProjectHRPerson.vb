' Link record that ties a ProjectHeader to one HRPerson. It is hidden from navigation and from
' direct creation. The ProjectHeader property is tagged with the "ProjectHeader-ProjectHRPerson"
' association, whose collection end is ProjectHeader.ProjectHRPerson.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
<DefaultClassOptions> _
<CreatableItem(False), NavigationItem(False)> _
Public Class ProjectHRPerson
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _ProjectHeader As ProjectHeader
    <Association("ProjectHeader-ProjectHRPerson", GetType(ProjectHRPerson)), VisibleInListView(False)> _
    Public Property ProjectHeader() As ProjectHeader
        Get
            Return _ProjectHeader
        End Get
        Set(ByVal value As ProjectHeader)
            SetPropertyValue(Of ProjectHeader)("ProjectHeader", _ProjectHeader, value)
        End Set
    End Property
    ''' <summary>
    ''' This is a plain reference with no association, so HRPerson holds no list of the projects it
    ''' is linked to.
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
