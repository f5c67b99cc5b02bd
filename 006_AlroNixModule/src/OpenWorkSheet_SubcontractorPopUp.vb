' Holds the popup's inputs as plain properties, each set through SetPropertyValue so that changes
' raise notification. The only derived member is WorkSheet_Header_Collection. It builds a fresh
' XPCollection on every read from whichever of Question or WorkPlace is set, so it reflects those
' two values at the moment it is read.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' Input form with which a subcontractor opens a work sheet
''' (WorkSheet_VC.aOpenWorkSheet_Subcontractor, QuestionVC.aOpenWorkSheet_Subcontractor_Question):
''' the values copied into the new WorkSheet_Header. Never stored.
''' </summary>
<DefaultClassOptions(), NonPersistent(), NavigationItem(False), CreatableItem(False)>
Public Class OpenWorkSheet_SubcontractorPopUp
    Inherits BaseObject

    ''' <summary>
    ''' Instances are made with the session of the object space that shows the popup, and
    ''' WorkSheet_Header_Collection queries through that same session.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Private _Question As Question
    ''' <summary>
    ''' Once a question is set, the next read of WorkSheet_Header_Collection filters by question
    ''' instead of by work place.
    ''' </summary>
    Public Property Question() As Question
        Get
            Return _Question
        End Get
        Set(ByVal value As Question)
            SetPropertyValue(Of Question)("Question", _Question, value)
        End Set
    End Property

    Private _Subcontractor As Subcontractor
    Public Property Subcontractor() As Subcontractor
        Get
            Return _Subcontractor
        End Get
        Set(ByVal value As Subcontractor)
            SetPropertyValue(Of Subcontractor)("Subcontractor", _Subcontractor, value)
        End Set
    End Property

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

    Private _WorkPlace As WorkPlace
    ''' <summary>
    ''' WorkSheet_Header_Collection consults this only while Question is Nothing.
    ''' </summary>
    Public Property WorkPlace() As WorkPlace
        Get
            Return _WorkPlace
        End Get
        Set(ByVal value As WorkPlace)
            SetPropertyValue(Of WorkPlace)("WorkPlace", _WorkPlace, value)
        End Set
    End Property

    ''' <summary>
    ''' When unset this holds DateTime.MinValue, just as the Double fields below hold 0 and
    ''' InvoiceState holds its zero member.
    ''' </summary>
    Private _DateCreated As DateTime
    Public Property DateCreated() As DateTime
        Get
            Return _DateCreated
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue(Of DateTime)("DateCreated", _DateCreated, value)
        End Set
    End Property

    ''' <summary>
    ''' No code here checks the range of work hours or travel kilometres, so negative or fractional
    ''' values are accepted.
    ''' </summary>
    Private _WorkHour As Double
    Public Property WorkHour() As Double
        Get
            Return _WorkHour
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("WorkHour", _WorkHour, value)
        End Set
    End Property

    Private _WorkTravelKm As Double
    Public Property WorkTravelKm() As Double
        Get
            Return _WorkTravelKm
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("WorkTravelKm", _WorkTravelKm, value)
        End Set
    End Property

    Private _InvoiceState As eInvoiceState
    Public Property InvoiceState() As eInvoiceState
        Get
            Return _InvoiceState
        End Get
        Set(ByVal value As eInvoiceState)
            SetPropertyValue(Of eInvoiceState)("InvoiceState", _InvoiceState, value)
        End Set
    End Property

    Private _Description As String
    ''' <summary>
    ''' Size Unlimited lifts the default string length limit for this text and for the three
    ''' description fields below.
    ''' </summary>
    <Size(SizeAttribute.Unlimited)>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property

    Private _WorkDescription As String
    <Size(SizeAttribute.Unlimited)>
    Public Property WorkDescription() As String
        Get
            Return _WorkDescription
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("WorkDescription", _WorkDescription, value)
        End Set
    End Property

    Private _WorkUsedMaterialDescription As String
    <Size(SizeAttribute.Unlimited)>
    Public Property WorkUsedMaterialDescription() As String
        Get
            Return _WorkUsedMaterialDescription
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("WorkUsedMaterialDescription", _WorkUsedMaterialDescription, value)
        End Set
    End Property

    Private _WorkDescriptionOther As String
    <Size(SizeAttribute.Unlimited)>
    Public Property WorkDescriptionOther() As String
        Get
            Return _WorkDescriptionOther
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("WorkDescriptionOther", _WorkDescriptionOther, value)
        End Set
    End Property

    ''' <summary>
    ''' The work sheets already opened for the chosen question, or, without a question, at the
    ''' chosen work place (the popup's nested list).
    ''' </summary>
    Public ReadOnly Property WorkSheet_Header_Collection() As XPCollection(Of WorkSheet_Header)
        Get
            ' Question takes precedence over WorkPlace. With question Q and place P both set, only
            ' the sheets of Q are returned. Each branch filters by the referenced object's Oid,
            ' passed as a positional parameter.
            If Question IsNot Nothing Then Return New XPCollection(Of WorkSheet_Header)(Session, CriteriaOperator.Parse("Question.Oid=?", Question.Oid))
            If WorkPlace IsNot Nothing Then Return New XPCollection(Of WorkSheet_Header)(Session, CriteriaOperator.Parse("WorkPlace.Oid=?", WorkPlace.Oid))
            ' The condition 1=2 is never true, so with neither value chosen the nested list gets
            ' an empty collection bound to the session rather than Nothing.
            Return New XPCollection(Of WorkSheet_Header)(Session, CriteriaOperator.Parse("1=2"))
        End Get
    End Property
End Class
