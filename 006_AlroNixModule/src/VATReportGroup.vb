' Persistent XPO row attached to one VATReport through the VATReport-VATReportGroup association,
' holding four amount columns: output and input VAT and their bases. Rows cannot be created from
' navigation or the New action, so code adds them, and the Aggregated collection on the report
' deletes them along with it.
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

''' <summary>
''' Stored totals of a VATReport per partner type and VAT. Nothing here computes them from the
''' detail rows, so changing details does not update a group.
''' </summary>
<DefaultClassOptions(), NavigationItem(False), CreatableItem(False), ImageName("BO_Report"), DeferredDeletion(False)>
Public Class VATReportGroup
    Inherits BaseObject

    Private _PartnerType As ePartnerType
    Private _VATReport As VATReport
    Private _VAT As VAT
    Private _AmountVATOut As Double
    Private _AmountVATIn As Double
    Private _AmountVATOutBase As Double
    Private _AmountVATInBase As Double

    ''' <summary>
    ''' Standard XPO constructor. The group must share a session with its report.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' The association name must match VATReport.VATReportGroup on the other end.
    ''' </summary>
    <Association("VATReport-VATReportGroup", GetType(VATReport))>
    Public Property VATReport As VATReport
        Get
            Return _VATReport
        End Get
        Set(ByVal value As VATReport)
            ' Setting the reference also puts the group into that report's VATReportGroup
            ' collection.
            SetPropertyValue("VATReport", _VATReport, value)
        End Set
    End Property
    ''' <summary>
    ''' PartnerType and VAT together identify the group. Nothing here prevents two groups with the
    ''' same pair under one report, so the code that fills them must avoid duplicates.
    ''' </summary>
    Public Property PartnerType As ePartnerType
        Get
            Return _PartnerType
        End Get
        Set(ByVal value As ePartnerType)
            SetPropertyValue("PartnerType", _PartnerType, value)
        End Set
    End Property
    Public Property VAT As VAT
        Get
            Return _VAT
        End Get
        Set(ByVal value As VAT)
            SetPropertyValue("VAT", _VAT, value)
        End Set
    End Property
    ''' <summary>
    ''' Doubles, like the detail amounts. A group filled by summing details can differ from a fresh
    ''' sum in the last digits.
    ''' </summary>
    Public Property AmountVATOut As Double
        Get
            Return _AmountVATOut
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATOut", _AmountVATOut, value)
        End Set
    End Property
    Public Property AmountVATIn As Double
        Get
            Return _AmountVATIn
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATIn", _AmountVATIn, value)
        End Set
    End Property
    Public Property AmountVATOutBase As Double
        Get
            Return _AmountVATOutBase
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATOutBase", _AmountVATOutBase, value)
        End Set
    End Property
    Public Property AmountVATInBase As Double
        Get
            Return _AmountVATInBase
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("AmountVATInBase", _AmountVATInBase, value)
        End Set
    End Property
End Class
