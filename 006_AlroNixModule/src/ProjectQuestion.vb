' Link record that ties a ProjectHeader to one Question. It is hidden from navigation and from
' direct creation. The ProjectHeader property is the single end of the
' "ProjectHeader-ProjectQuestion" association, so setting it puts this link into the header's
' ProjectQuestion collection.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
<DefaultClassOptions> _
<CreatableItem(False), NavigationItem(False)> _
Public Class ProjectQuestion
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _ProjectHeader As ProjectHeader
    <Association("ProjectHeader-ProjectQuestion", GetType(ProjectHeader)), VisibleInListView(False)> _
    Public Property ProjectHeader() As ProjectHeader
        Get
            Return _ProjectHeader
        End Get
        Set(ByVal value As ProjectHeader)
            SetPropertyValue(Of ProjectHeader)("ProjectHeader", _ProjectHeader, value)
        End Set
    End Property
    ''' <summary>
    ''' This is a plain reference with no association, so Question holds no list of the projects
    ''' that use it.
    ''' </summary>
    Private _Question As Question
    Public Property Question() As Question
        Get
            Return _Question
        End Get
        Set(ByVal value As Question)
            SetPropertyValue(Of Question)("Question", _Question, value)
        End Set
    End Property
End Class
