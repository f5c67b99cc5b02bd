Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A cost row of a work sheet (work or material to invoice).
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class Worksheet_CostRows
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    <Association("WorkSheet_Header-Worksheet_CostRows")>
    Public Property WorkSheet_Header() As WorkSheet_Header
        Get
            Return _WorkSheet_Header
        End Get
        Set(ByVal value As WorkSheet_Header)
            SetPropertyValue(Of WorkSheet_Header)("WorkSheet_Header", _WorkSheet_Header, value)
        End Set
    End Property
    Private _WorkSheet_Header As WorkSheet_Header
End Class
