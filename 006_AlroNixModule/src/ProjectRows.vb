' Task row of a project. It holds dates, bar type, duty, progress, alert period and description,
' and sits in a tree of rows under one ProjectHeader. A row may point to a parent row in the same
' header. RowPos is an outline number such as "2.1." that is built only by code, because its
' editor is always disabled. Choosing a parent numbers the row under that parent, and on save a
' row still without a number gets a top-level number counted from the header's root rows. Children
' are read by query through ProjectRows_Child, and four association lists attach customers,
' contacts, HR persons and subcontractors to the row.
Imports System
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<Appearance("ProjectRows - Disable RowPos all time", AppearanceItemType.ViewItem, "1=1", TargetItems:="RowPos", Enabled:=False)>
Public Class ProjectRows
	Inherits BaseObject
	Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
		MyBase.AfterConstruction()
	End Sub
    ''' <summary>
    ''' Root rows of the header are counted, including those that exist only in this session's
    ''' transaction. A parentless row being saved matches the query itself. So the first root row
    ''' counts 1 and gets "1.", and a row saved beside two other root rows counts 3 and gets "3.".
    ''' ProjectHeader and its ProjectType must both be set, because the separator is read through
    ''' them.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If String.IsNullOrEmpty(RowPos) Then
            Dim d As XPCollection(Of ProjectRows) = New XPCollection(Of ProjectRows)(PersistentCriteriaEvaluationBehavior.InTransaction, Session, CriteriaOperator.Parse("ProjectHeader=? AND IsNull(ProjectRows)=True", Me.ProjectHeader))
            If d.Count = 0 Then
                Me.RowPos = "1" & Me.ProjectHeader.ProjectType.SeparatorChar
            Else
                Me.RowPos = d.Count.ToString & Me.ProjectHeader.ProjectType.SeparatorChar
            End If
        End If
    End Sub
    Private _ProjectRows As ProjectRows
    ''' <summary>
    ''' Candidate parents are limited to other rows of the same header. ImmediatePostData posts the
    ''' choice at once, so the new RowPos shows without leaving the editor.
    ''' </summary>
    <ImmediatePostData, DataSourceCriteria("ProjectHeader='@This.ProjectHeader' and Oid<>'@This.Oid'")> _
    Public Property ProjectRows() As ProjectRows
        Get
            Return _ProjectRows
        End Get
        Set(ByVal value As ProjectRows)
            SetPropertyValue(Of ProjectRows)("ProjectRows", _ProjectRows, value)
            ' Renumbering is skipped while XPO loads or saves, so stored RowPos values are not
            ' rewritten when fields are filled from the database. Siblings are counted including
            ' uncommitted ones in this session, leaving out this row. A parent "2." with one other
            ' child gives "2.2."; with none it gives "2.1.".
            If (Not Session.IsObjectsLoading) And (Not Session.IsObjectsSaving) Then
                Dim d As XPCollection(Of ProjectRows) = New XPCollection(Of ProjectRows)(PersistentCriteriaEvaluationBehavior.InTransaction, Session, CriteriaOperator.Parse("ProjectHeader=? AND ProjectRows=? AND Oid<>?", Me.ProjectHeader, value, Me.Oid))
                ' Clearing the parent also clears RowPos, and OnSaving then fills it again as a
                ' root number.
                If value Is Nothing Then
                    Me.RowPos = Nothing
                Else
                    ' The parent's RowPos is copied in as a prefix. Renumbering a parent later
                    ' therefore leaves the numbers already given to its children unchanged.
                    If d.Count = 0 Then
                        Me.RowPos = value.RowPos & "1" & Me.ProjectHeader.ProjectType.SeparatorChar
                    Else
                        Me.RowPos = value.RowPos & (d.Count + 1).ToString & Me.ProjectHeader.ProjectType.SeparatorChar
                    End If
                End If
            End If
        End Set
    End Property
    Private _ProjectHeader As ProjectHeader
    Public Property ProjectHeader() As ProjectHeader
        Get
            Return _ProjectHeader
        End Get
        Set(ByVal value As ProjectHeader)
            SetPropertyValue(Of ProjectHeader)("ProjectHeader", _ProjectHeader, value)
        End Set
    End Property
    Private _RowPos As String
    ''' <summary>
    ''' Outline number made of segments, each ending in the header type's SeparatorChar. For
    ''' example, "3.1.4." is three levels deep.
    ''' </summary>
    Public Property RowPos() As String
        Get
            Return _RowPos
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowPos", _RowPos, value)
        End Set
    End Property
    Private _TaskName As String
    <Size(255)> _
    Public Property TaskName() As String
        Get
            Return _TaskName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("TaskName", _TaskName, value)
        End Set
    End Property
    Private _DateStart As Date
    Public Property DateStart() As Date
        Get
            Return _DateStart
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("DateStart", _DateStart, value)
        End Set
    End Property
    Private _DateEnd As Date
    Public Property DateEnd() As Date
        Get
            Return _DateEnd
        End Get
        Set(ByVal value As Date)
            SetPropertyValue(Of Date)("DateEnd", _DateEnd, value)
        End Set
    End Property
    Private _ProjectBarType As eProjectBarType
    Public Property ProjectBarType() As eProjectBarType
        Get
            Return _ProjectBarType
        End Get
        Set(ByVal value As eProjectBarType)
            SetPropertyValue(Of eProjectBarType)("ProjectBarType", _ProjectBarType, value)
        End Set
    End Property
    ''' <summary>
    ''' Computed on each read. DateDiff by day counts calendar-day boundaries from DateStart to
    ''' DateEnd. A task starting and ending on the same day gives 0, one ending the next day gives
    ''' 1, and an end before the start gives a negative value.
    ''' </summary>
    Public ReadOnly Property SumDay() As Long
        Get
            Return DateDiff(DateInterval.Day, Me.DateStart, Me.DateEnd)
        End Get
    End Property
    Private _AlertPeriod As AlertPeriod
    Public Property AlertPeriod() As AlertPeriod
        Get
            Return _AlertPeriod
        End Get
        Set(ByVal value As AlertPeriod)
            SetPropertyValue(Of AlertPeriod)("AlertPeriod", _AlertPeriod, value)
        End Set
    End Property

    Private _TaskDuty As eTaskDuty
    <ImmediatePostData()> _
    Public Property TaskDuty() As eTaskDuty
        Get
            Return _TaskDuty
        End Get
        Set(ByVal value As eTaskDuty)
            SetPropertyValue(Of eTaskDuty)("TaskDuty", _TaskDuty, value)
        End Set
    End Property
    Private _Description As String
    <Size(SizeAttribute.Unlimited)> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("Description", _Description, value)
        End Set
    End Property
    Private _PercentCompleted As Double
    Public Property PercentCompleted() As Double
        Get
            Return _PercentCompleted
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("PercentCompleted", _PercentCompleted, value)
        End Set
    End Property

    ''' <summary>
    ''' Returns the direct children of this row, found by querying their parent reference. It is
    ''' hidden from the UI and rebuilt on every read, and it returns only one level, not
    ''' grandchildren.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property ProjectRows_Child() As DevExpress.Xpo.XPCollection(Of ProjectRows)
        Get
            Dim returnCollection As New XPCollection(Of ProjectRows)(Session, CriteriaOperator.Parse("ProjectRows=?", Me))
            If returnCollection Is Nothing Then
                Return Nothing
            End If
            Return returnCollection
        End Get
    End Property
    ''' <summary>
    ''' The other end of each of these associations is the ProjectRows property on the matching link
    ''' class. XPO sets that reference when an item is added here.
    ''' </summary>
    <Association("ProjectRows-ProjectRowsCustomers", GetType(ProjectRowsCustomers)), VisibleInListView(False)> _
    Public ReadOnly Property ProjectRowsCustomers() As XPCollection(Of ProjectRowsCustomers)
        Get
            Return GetCollection(Of ProjectRowsCustomers)("ProjectRowsCustomers")
        End Get
    End Property
    <Association("ProjectRows-ProjectRowsContacts", GetType(ProjectRowsContacts)), VisibleInListView(False)> _
    Public ReadOnly Property ProjectRowsContacts() As XPCollection(Of ProjectRowsContacts)
        Get
            Return GetCollection(Of ProjectRowsContacts)("ProjectRowsContacts")
        End Get
    End Property
    <Association("ProjectRows-ProjectRowsHRPerson", GetType(ProjectRowsHRPerson)), VisibleInListView(False)> _
    Public ReadOnly Property ProjectRowsHRPerson() As XPCollection(Of ProjectRowsHRPerson)
        Get
            Return GetCollection(Of ProjectRowsHRPerson)("ProjectRowsHRPerson")
        End Get
    End Property
    <Association("ProjectRows-ProjectRowsSubcontractor", GetType(ProjectRowsSubcontractor)), VisibleInListView(False)> _
    Public ReadOnly Property ProjectRowsSubcontractor() As XPCollection(Of ProjectRowsSubcontractor)
        Get
            Return GetCollection(Of ProjectRowsSubcontractor)("ProjectRowsSubcontractor")
        End Get
    End Property

End Class
