' Project header record. It holds the project's type, customer source, document number, short
' name, description and two unlimited text fields. It also exposes the project's task rows and its
' linked questions, HR persons, subcontractors, customers and contacts. The document number is
' filled on the first save from the NumberGenerator of the chosen ProjectType. Until that number
' exists, an Appearance rule hides the add, edit and delete row actions. Rows are found by a query
' on their ProjectHeader reference, while the other five child lists are XPO associations.
Imports System
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
''' <summary>
''' A new header shows the three row actions only after its first save, because OnSaving is what
''' fills DocumentNumber.
''' </summary>
<DefaultClassOptions> _
<NavigationItem(False)> _
<CreatableItem(False)> _
<Appearance("Hide detail action when DocumentNumber is empty", AppearanceItemType:="Action", Criteria:="isnull(DocumentNumber)=True or DocumentNumber=''", Visibility:=ViewItemVisibility.Hide, TargetItems:="aProjectDeleteRow;aProjectAddRow;aProjectEditRow")>
Public Class ProjectHeader
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' VB's = treats Nothing as equal to "", so both an unset and an empty number get a new one,
    ''' and an existing number is never replaced. The call goes through ProjectType, which the Save
    ''' rule on that property requires, and then through its NumberGenerator, which also has to be
    ''' set. The generator is passed to its own GetNewNumber with two empty strings, and the result
    ''' is converted with CStr.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
        If Me.DocumentNumber = "" Then
            DocumentNumber = CStr(Me.ProjectType.NumberGenerator.GetNewNumber(Me.ProjectType.NumberGenerator, "", ""))
        End If
    End Sub
    Private _JobNumberObjects As JobNumberObjects
    Public Property JobNumberObjects() As JobNumberObjects
        Get
            Return _JobNumberObjects
        End Get
        Set(ByVal value As JobNumberObjects)
            SetPropertyValue(Of JobNumberObjects)("JobNumberObjects", _JobNumberObjects, value)
        End Set
    End Property
    Private _ProjectType As ProjectType
    ''' <summary>
    ''' The lookup lists only types whose CustomersFrom equals this header's, so CustomersFrom is
    ''' best chosen first. Changing CustomersFrom later does not clear a type that was already
    ''' picked.
    ''' </summary>
    <RuleRequiredField("ProjectHeader-ProjectType", DefaultContexts.Save)> _
    <DataSourceCriteria("CustomersFrom='@This.CustomersFrom'")> _
    Public Property ProjectType() As ProjectType
        Get
            Return _ProjectType
        End Get
        Set(ByVal value As ProjectType)
            SetPropertyValue(Of ProjectType)("ProjectType", _ProjectType, value)
        End Set
    End Property
    Private _DocumentNumber As String
    Public Property DocumentNumber() As String
        Get
            Return _DocumentNumber
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("DocumentNumber", _DocumentNumber, value)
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
    Private _G2antt As String
    ''' <summary>
    ''' Size(-1) makes the column unlimited, like the SizeAttribute.Unlimited used on Description
    ''' below.
    ''' </summary>
    <Size(-1)> _
    Public Property G2antt() As String
        Get
            Return _G2antt
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("G2antt", _G2antt, value)
        End Set
    End Property
    Private _GanttChart As String
    <Size(-1)> _
    Public Property GanttChart() As String
        Get
            Return _GanttChart
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("GanttChart", _GanttChart, value)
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

    ''' <summary>
    ''' This is not an association. Each read runs a new query on ProjectRows.ProjectHeader, so two
    ''' reads return separate collections. Rows at every depth of the tree are included, parents and
    ''' children alike.
    ''' </summary>
    Public ReadOnly Property ProjectRows() As XPCollection(Of ProjectRows)
        Get
            Return New XPCollection(Of ProjectRows)(Session, CriteriaOperator.Parse("ProjectHeader=?", Me))
        End Get
    End Property
    ''' <summary>
    ''' Each list returns the XPO-managed collection for its named association. XPO keeps the list
    ''' and the reference on the child side in step when items are added or removed.
    ''' </summary>
    <Association("ProjectHeader-ProjectQuestion", GetType(ProjectQuestion)), VisibleInListView(False)> _
    Public ReadOnly Property ProjectQuestion() As XPCollection(Of ProjectQuestion)
        Get
            Return GetCollection(Of ProjectQuestion)("ProjectQuestion")
        End Get
    End Property
    <Association("ProjectHeader-ProjectHRPerson", GetType(ProjectHRPerson)), VisibleInListView(False)> _
    Public ReadOnly Property ProjectHRPerson() As XPCollection(Of ProjectHRPerson)
        Get
            Return GetCollection(Of ProjectHRPerson)("ProjectHRPerson")
        End Get
    End Property
    <Association("ProjectHeader-ProjectSubcontractor", GetType(ProjectSubcontractor)), VisibleInListView(False)> _
    Public ReadOnly Property ProjectSubcontractor() As XPCollection(Of ProjectSubcontractor)
        Get
            Return GetCollection(Of ProjectSubcontractor)("ProjectSubcontractor")
        End Get
    End Property
    <Association("ProjectHeader-ProjectCustomers", GetType(ProjectCustomers)), VisibleInListView(False)> _
    Public ReadOnly Property ProjectCustomers() As XPCollection(Of ProjectCustomers)
        Get
            Return GetCollection(Of ProjectCustomers)("ProjectCustomers")
        End Get
    End Property
    <Association("ProjectHeader-ProjectContacts", GetType(ProjectContacts)), VisibleInListView(False)> _
    Public ReadOnly Property ProjectContacts() As XPCollection(Of ProjectContacts)
        Get
            Return GetCollection(Of ProjectContacts)("ProjectContacts")
        End Get
    End Property

End Class
