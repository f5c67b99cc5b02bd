' Persistent project plan record shown under the FinancialTransactions navigation group. It
' belongs to a CustomersFrom owner and has a short name, a date range, an editable flag, an Excel
' payload and a one-to-many set of ProjectPlanRows. Every setter goes through SetPropertyValue,
' which stores the value, marks the object as modified and raises change notification, so XPO
' includes the change when the session is saved.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System.ComponentModel
Imports DevExpress.Persistent.Validation
<DefaultClassOptions()> _
<NavigationItem("FinancialTransactions")> _
Public Class ProjectPlan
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
    Private _ShortName As String
    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property
    Private _IsEditable As Boolean
    Public Property IsEditable() As Boolean
        Get
            Return _IsEditable
        End Get
        Set(ByVal value As Boolean)
            SetPropertyValue(Of Boolean)("IsEditable", _IsEditable, value)
        End Set
    End Property
    Private _DateFrom As Date
    Public Property DateFrom() As Date
        Get
            Return _DateFrom
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateFrom", _DateFrom, value)
        End Set
    End Property
    Private _DateTo As Date
    Public Property DateTo() As Date
        Get
            Return _DateTo
        End Get
        Set(ByVal value As Date)
            SetPropertyValue("DateTo", _DateTo, value)
        End Set
    End Property
    ''' <summary>
    ''' Owning side of the ProjectPlan-ProjectPlanRows association. GetCollection returns an
    ''' XPO-managed collection of the linked rows, and the reference property on ProjectPlanRows
    ''' must carry the same association name for the pairing to work.
    ''' </summary>
    <VisibleInListView(False)> _
    <Association("ProjectPlan-ProjectPlanRows", GetType(ProjectPlanRows))> _
    Public ReadOnly Property ProjectPlanRows() As XPCollection(Of ProjectPlanRows)
        Get
            Return GetCollection(Of ProjectPlanRows)("ProjectPlanRows")
        End Get
    End Property

    Private _ExcelProperty As System.IO.Stream
    ''' <summary>
    ''' Unlimited size removes the default length cap, so the whole Excel content can be stored.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)> _
    Public Property ExcelProperty() As System.IO.Stream
        Get
            Return _ExcelProperty
        End Get
        Set(ByVal value As System.IO.Stream)
            SetPropertyValue("ExcelProperty", _ExcelProperty, value)
        End Set
    End Property
End Class
