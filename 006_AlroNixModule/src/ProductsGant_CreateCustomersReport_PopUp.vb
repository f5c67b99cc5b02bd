' A non-persistent pop-up object that gathers quantity records for one customer and one execution
' day. The customer, seller (CustomersFrom) and product are hidden from views, so code must set
' them before the report list is read. Each read of ProductsGantCustomersReport queries the
' invoice rows again, then reuses or creates quantity records in the pop-up's session. Because
' DateExecution posts immediately, a new day shows its own records.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Model
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.Data
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json.Converters
Imports Newtonsoft.Json
Imports System.Xml.Serialization
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Win.Editors

<DefaultClassOptionsAttribute()> _
<NavigationItemAttribute(False)> _
<CreatableItemAttribute(False)> _
<NonPersistent()> _
Public Class ProductsGant_CreateCustomersReport_PopUp
    Inherits BaseObject


    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _Customers As Customers
    <VisibleInDetailView(False)> _
    <VisibleInListView(False)> _
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property


    Private _CustomersFrom As CustomersFrom
    <VisibleInDetailView(False)> _
    <VisibleInListView(False)> _
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property


    Private _Products As Products
    <VisibleInDetailView(False)> _
    <VisibleInListView(False)> _
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property


    Private _ProductsGantRows As ProductsGantRows
    Public Property ProductsGantRows() As ProductsGantRows
        Get
            Return _ProductsGantRows
        End Get
        Set(ByVal value As ProductsGantRows)
            SetPropertyValue("ProductsGantRows", _ProductsGantRows, value)
        End Set
    End Property


    Private _DateExecution As DateTime
    ''' <summary>
    ''' ImmediatePostData pushes the value as soon as the editor changes, so views bound to the
    ''' report list below re-read it for the new day.
    ''' </summary>
    <ImmediatePostData()> _
    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateExecution", _DateExecution, value)
            If Not Session.IsObjectsSaving And Not Session.IsObjectsLoading Then
            End If
        End Set
    End Property


    ''' <summary>
    ''' This is rebuilt on every read. For each invoiced product it holds the rows already in the
    ''' session or database for this customer and day, or a new unsaved row when there are none.
    ''' </summary>
    Public ReadOnly Property ProductsGantCustomersReport() As XPCollection(Of ProductsGantCustomersReport)
        Get

            ' The criteria 1=2 matches no record, so this collection starts empty and holds only
            ' the objects added to it below.
            Dim tmpProductsGantCustomersReportCollection As New XPCollection(Of ProductsGantCustomersReport)(Session, CriteriaOperator.Parse("1=2"))

            ' Picks each distinct product that appears on invoice rows that have an order row with
            ' a product, belong to non-storno invoices, and match both the pop-up's CustomersFrom
            ' and Customers.
            Dim mInvoiceRowsXPQ As XPQuery(Of InvoiceRows) = New XPQuery(Of InvoiceRows)(Session)
            Dim mProductsQuery = From _InvoiceRowsXPQ In mInvoiceRowsXPQ
                                 Where _InvoiceRowsXPQ.OrderInRows IsNot Nothing And
                                 _InvoiceRowsXPQ.OrderInRows.Products IsNot Nothing And
                                 _InvoiceRowsXPQ.InvoiceHeader.IsStorno = False And
                                 _InvoiceRowsXPQ.InvoiceHeader.CustomersFrom.Oid = Me.CustomersFrom.Oid And
                                 _InvoiceRowsXPQ.InvoiceHeader.Customers.Oid = Me.Customers.Oid
                                 Group _InvoiceRowsXPQ By _InvoiceRowsXPQ.OrderInRows.Products _
                                 Into g = Group
                                 Select New With {Products}

            ' If no invoices match, only the pop-up's own Products can contribute rows, through
            ' the final block.
            If mProductsQuery.Count > 0 Then
                For Each mProductRow In mProductsQuery
                    ' InTransaction also evaluates objects that are unsaved in this session, so
                    ' rows created by an earlier read are found again instead of being duplicated.
                    ' The GetDate comparison matches on the calendar day, so any time on that date
                    ' counts.
                    Dim mProductReportCollection As New XPCollection(Of ProductsGantCustomersReport)(PersistentCriteriaEvaluationBehavior.InTransaction, Session, CriteriaOperator.Parse("Customers=? AND Products=? AND GetDate(DateExecution)=?", Customers, mProductRow.Products, DateExecution.Date))
                    If mProductReportCollection.Count > 0 Then
                        For Each mReportRow As ProductsGantCustomersReport In mProductReportCollection
                            tmpProductsGantCustomersReportCollection.Add(mReportRow)
                        Next
                        ' A product that already has rows for the day gets no new row.
                        Continue For
                    End If
                    ' The new row is created in the pop-up's session but not committed, and it is
                    ' saved only if that session is committed later. Its DateExecution uses only
                    ' the date part of the pop-up's date.
                    Dim tmpProductsGantCustomersReport As New ProductsGantCustomersReport(Session)
                    With tmpProductsGantCustomersReport
                        .Customers = Me.Customers
                        .Products = mProductRow.Products
                        .DateExecution = Me.DateExecution.Date
                    End With
                    tmpProductsGantCustomersReportCollection.Add(tmpProductsGantCustomersReport)
                Next
            End If

            ' Saved rows of the pop-up's own Products are also appended, unless they are
            ' already in the list.
            Dim mExistingReportCollection As New XPCollection(Of ProductsGantCustomersReport)(Session, CriteriaOperator.Parse("Customers=? AND Products=? AND GetDate(DateExecution)=?", Customers, Products, DateExecution.Date))
            If mExistingReportCollection.Count > 0 Then
                For Each item As ProductsGantCustomersReport In mExistingReportCollection
                    If Not tmpProductsGantCustomersReportCollection.Contains(item) Then
                        tmpProductsGantCustomersReportCollection.Add(item)
                    End If
                Next
            End If
            Return tmpProductsGantCustomersReportCollection

        End Get
    End Property


End Class
