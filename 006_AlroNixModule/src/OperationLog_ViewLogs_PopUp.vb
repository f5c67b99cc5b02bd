' Holds the filter parameters for viewing operation logs, as a non-persistent popup object: a
' workplace plus a from/to window split into date, hour and minute. AfterConstruction fills the
' window with the last seven days, ending at the current server time. The workplace lookup list is
' limited to workplaces the logged-in user's customer may see, by way of that customer's
' subcontractor links.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering

<DefaultClassOptions(), _
NavigationItem(False), _
CreatableItem(False), _
NonPersistent()> _
Public Class OperationLog_ViewLogs_PopUp
    Inherits BaseObject

    Private _CollectionSource As CollectionSource

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
        ' Each bound comes from the database server's clock through GeneralFunction, not from the
        ' client's clock. For example, a server time of 14:35 on day D gives To = D, 14, 35 and
        ' From = D minus 7 days, 14, 35.
        ToDate = GeneralFunction.GetSQLTime(Session).Date
        ToDateHour = GeneralFunction.GetSQLTime(Session).Hour
        ToDateMin = GeneralFunction.GetSQLTime(Session).Minute

        FromDate = ToDate.AddDays(-7)
        FromDateHour = ToDateHour
        FromDateMin = ToDateMin
    End Sub

    Private _WorkPlace As WorkPlace
    <DataSourceProperty("WorkPlace_Collection")> _
    Public Property WorkPlace() As WorkPlace
        Get
            Return _WorkPlace
        End Get
        Set(ByVal value As WorkPlace)
            SetPropertyValue(Of WorkPlace)("WorkPlace", _WorkPlace, value)
        End Set
    End Property

    Private _FromDate As DateTime
    Public Property FromDate() As DateTime
        Get
            Return _FromDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("FromDate", _FromDate, value)
        End Set
    End Property

    Private _FromDateHour As Long
    ''' <summary>
    ''' Hours and minutes are kept as separate numbers, range-checked on save to 0–23 and 0–59,
    ''' rather than as part of the DateTime values.
    ''' </summary>
    <RuleRange("OperationLog_ViewLogs_PopUp - FromDateHour", DefaultContexts.Save, 0, 23)> _
    Public Property FromDateHour() As Long
        Get
            Return _FromDateHour
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("FromDateHour", _FromDateHour, value)
        End Set
    End Property

    Private _FromDateMin As Long
    <RuleRange("OperationLog_ViewLogs_PopUp - FromDateMin", DefaultContexts.Save, 0, 59)> _
    Public Property FromDateMin() As Long
        Get
            Return _FromDateMin
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("FromDateMin", _FromDateMin, value)
        End Set
    End Property

    Private _ToDate As DateTime
    Public Property ToDate() As DateTime
        Get
            Return _ToDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("ToDate", _ToDate, value)
        End Set
    End Property

    Private _ToDateHour As Long
    <RuleRange("OperationLog_ViewLogs_PopUp - ToDateHour", DefaultContexts.Save, 0, 23)> _
    Public Property ToDateHour() As Long
        Get
            Return _ToDateHour
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("ToDateHour", _ToDateHour, value)
        End Set
    End Property

    Private _ToDateMin As Long
    <RuleRange("OperationLog_ViewLogs_PopUp - ToDateMin", DefaultContexts.Save, 0, 59)> _
    Public Property ToDateMin() As Long
        Get
            Return _ToDateMin
        End Get
        Set(ByVal value As Long)
            SetPropertyValue(Of Long)("ToDateMin", _ToDateMin, value)
        End Set
    End Property

    Private _CustomersFrom As CustomersFrom
    <VisibleInListView(False), VisibleInDetailView(False)> _
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property


    ''' <summary>
    ''' Supplies the candidate list for the WorkPlace lookup. An empty result is produced with the
    ''' always-false criterion "1=2" whenever the user has no contact record, or has a subcontractor
    ''' with no linked customers.
    ''' </summary>
    <VisibleInListView(False), VisibleInDetailView(False)> _
    Private ReadOnly Property WorkPlace_Collection() As XPCollection(Of WorkPlace)
        Get
            'Ricerco il subcontrcator legato al responsabile.
            Dim UserLogged = Session.GetObjectByKey(Of User)(Session.GetKeyValue(SecuritySystem.CurrentUser))

            Dim LoggedContact As Contacts = Session.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", UserLogged))
            If LoggedContact Is Nothing Then
                ' With no Contacts row for the current user, the lookup is empty instead of
                ' unfiltered.
                Return New XPCollection(Of WorkPlace)(Session, CriteriaOperator.Parse("1=2"))
            End If
            Dim Subcontractor As Subcontractor = Session.FindObject(Of Subcontractor)(CriteriaOperator.Parse("Customers=?", LoggedContact.Customers))
            Dim Filter As String = "1=2"
            If Not Subcontractor Is Nothing Then
                'We need to find the subcontractor customers list.
                'Then we can use this list to filter the Customers property of the WorkPlace class.
                If Subcontractor.SubcontractorCustomers.Count > 0 Then
                    ' Builds an IN list of the subcontractor's customer Oids. The first entry
                    ' replaces the "1=2" placeholder and opens the list, and later entries are
                    ' appended. For example, Oids a and b give "Customers.Oid in ('a','b'", and
                    ' the closing parenthesis is added below.
                    For Each SCC As SubcontractorCustomers In Subcontractor.SubcontractorCustomers
                        If Filter = "1=2" Then
                            Filter = "Customers.Oid in ('" & SCC.Customers.Oid.ToString & "'"
                        Else
                            Filter += ",'" & SCC.Customers.Oid.ToString & "'"
                        End If
                    Next
                End If
                ' The parenthesis is added only when at least one Oid was written, so a
                ' subcontractor without customers keeps "1=2".
                If Filter <> "1=2" Then
                    Filter += ")"
                End If
            Else
                ' When the user's customer is not a subcontractor, workplaces are limited to that
                ' customer and to the CustomersFrom value. That branch reads CustomersFrom.Oid, so
                ' CustomersFrom must be set before the lookup is built.
                Filter = "Customers.Oid='" & LoggedContact.Customers.Oid.ToString & "' AND CustomersFrom.Oid='" & CustomersFrom.Oid.ToString & "'"
            End If
            Dim xpc As New XPCollection(Of WorkPlace)(Session, CriteriaOperator.Parse(Filter))
            Return xpc
        End Get
    End Property

End Class
