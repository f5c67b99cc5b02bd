' Persistent lookup record whose only field points at a stored XAF report definition (ReportData),
' which may stay null since nothing here requires it.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' Kind of work sheet: its printed report.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("Support")>
Public Class WorkSheetType
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Without an Association, a report gets no list of work sheet types.
    ''' </summary>
    Public Property ReportData() As ReportData
        Get
            Return _ReportData
        End Get
        Set(ByVal value As ReportData)
            SetPropertyValue(Of ReportData)("ReportData", _ReportData, value)
        End Set
    End Property
    Private _ReportData As ReportData
End Class
