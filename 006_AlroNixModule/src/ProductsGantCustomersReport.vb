' A persistent record of a quantity for one customer and product on an execution date. The
' customer-report pop-up finds these records by customer, product and calendar day, and creates
' new ones for invoiced products that have no record for that day. Both references are required
' when the record is saved.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp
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

''' <summary>
''' With deferred deletion switched off, deleting a record removes its row from the database instead
''' of only marking it as deleted.
''' </summary>
<DefaultClassOptionsAttribute()> _
<NavigationItemAttribute(False)> _
<DeferredDeletion(False)> _
<CreatableItemAttribute(False)> _
Public Class ProductsGantCustomersReport
    Inherits BaseObject


    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub
    ''' <summary>
    ''' Only calls the base implementation, so saving adds nothing beyond the validation rules on
    ''' the properties below.
    ''' </summary>
    Protected Overrides Sub OnSaving()
        MyBase.OnSaving()
    End Sub

    Private _Customers As Customers
    ''' <summary>
    ''' Checked in the Save context, so a record with no customer, or (below) no product, fails
    ''' validation when it is saved. It can still exist unsaved in the session without them.
    ''' </summary>
    <RuleRequiredField("ProductsGantCustomersReport - Customers", DefaultContexts.Save)> _
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property


    Private _Products As Products
    <RuleRequiredField("ProductsGantCustomersReport - Products", DefaultContexts.Save)> _
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property


    Private _QTT As Double
    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("QTT", _QTT, value)
        End Set
    End Property


    ''' <summary>
    ''' The pop-up filters on GetDate(DateExecution) and stores only the date part. A record saved
    ''' with 14:30 therefore still matches that day, and new records carry midnight.
    ''' </summary>
    Private _DateExecution As DateTime
    Public Property DateExecution() As DateTime
        Get
            Return _DateExecution
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("DateExecution", _DateExecution, value)
        End Set
    End Property


End Class
