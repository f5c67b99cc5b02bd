Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A work sheet: work done for a customer at a work place, its rows, documents and cost rows.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("Support")>
Public Class WorkSheet_Header
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    <Association("WorkSheet_Header-WorkSheet_Header_HRPerson"), Aggregated>
    Public ReadOnly Property WorkSheet_Header_HRPerson() As XPCollection(Of WorkSheet_Header_HRPerson)
        Get
            Return GetCollection(Of WorkSheet_Header_HRPerson)("WorkSheet_Header_HRPerson")
        End Get
    End Property

    <Association("WorkSheet_Header-WorkSheet_ReopenReason"), Aggregated>
    Public ReadOnly Property WorkSheet_ReopenReason() As XPCollection(Of WorkSheet_ReopenReason)
        Get
            Return GetCollection(Of WorkSheet_ReopenReason)("WorkSheet_ReopenReason")
        End Get
    End Property

    <Association("WorkSheet_Header-WorkSheet_Rows"), Aggregated>
    Public ReadOnly Property WorkSheet_Rows() As XPCollection(Of WorkSheet_Rows)
        Get
            Return GetCollection(Of WorkSheet_Rows)("WorkSheet_Rows")
        End Get
    End Property

    <Association("Worksheet_Documets-WorkSheet_Header"), Aggregated>
    Public ReadOnly Property Worksheet_Documets() As XPCollection(Of Worksheet_Documets)
        Get
            Return GetCollection(Of Worksheet_Documets)("Worksheet_Documets")
        End Get
    End Property

    <Association("WorkSheet_Header-Worksheet_CostRows"), Aggregated>
    Public ReadOnly Property Worksheet_CostRows() As XPCollection(Of Worksheet_CostRows)
        Get
            Return GetCollection(Of Worksheet_CostRows)("Worksheet_CostRows")
        End Get
    End Property
End Class
