Imports System
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Input form of QuestionVC.aCreateWorkSheetfromQuestion: the issuing company and the work sheet
''' type of the work sheet made from a question. Never stored.
''' </summary>
<DefaultClassOptions(), NonPersistent(), NavigationItem(False), CreatableItem(False)>
Public Class WorkSheetfromQuestion_PopUp
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property

    Private _WorkSheetType As WorkSheetType
    Public Property WorkSheetType() As WorkSheetType
        Get
            Return _WorkSheetType
        End Get
        Set(ByVal value As WorkSheetType)
            SetPropertyValue(Of WorkSheetType)("WorkSheetType", _WorkSheetType, value)
        End Set
    End Property
End Class
