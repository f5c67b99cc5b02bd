Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' One row of the person picker of WorkSheet_VC.aAddHRPerson_WorkSheet_Header: wraps an HR person;
''' the selected rows are linked to the work sheet. Never stored.
''' </summary>
<DefaultClassOptions(), NonPersistent(), NavigationItem(False), CreatableItem(False)>
Public Class WorkSheet_Header_AddHRPerson_PopUp
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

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
