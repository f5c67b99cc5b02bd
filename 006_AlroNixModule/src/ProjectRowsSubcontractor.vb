' Link record that ties one ProjectRows task to a Subcontractor. It is hidden from navigation and
' from direct creation. Its ProjectRows property carries the
' "ProjectRows-ProjectRowsSubcontractor" association, so assigning it places the link in that
' row's ProjectRowsSubcontractor collection.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
<DefaultClassOptions, _
CreatableItem(False), _
NavigationItem(False)> _
Public Class ProjectRowsSubcontractor
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    Private _ProjectRows As ProjectRows
    <Association("ProjectRows-ProjectRowsSubcontractor", GetType(ProjectRowsSubcontractor)), VisibleInListView(False)> _
    Public Property ProjectRows() As ProjectRows
        Get
            Return _ProjectRows
        End Get
        Set(ByVal value As ProjectRows)
            SetPropertyValue(Of ProjectRows)("ProjectRows", _ProjectRows, value)
        End Set
    End Property
    ''' <summary>
    ''' This is a plain reference with no association, so Subcontractor keeps no list of the task
    ''' rows it is linked to.
    ''' </summary>
    Private _Subcontractor As Subcontractor
    Public Property Subcontractor() As Subcontractor
        Get
            Return _Subcontractor
        End Get
        Set(ByVal value As Subcontractor)
            SetPropertyValue(Of Subcontractor)("Subcontractor", _Subcontractor, value)
        End Set
    End Property

End Class
