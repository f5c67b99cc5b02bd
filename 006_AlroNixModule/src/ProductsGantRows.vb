' The middle level of the chart hierarchy: each row belongs to one ProductsGant through a named
' association and owns a collection of ProductsGantRowsBar. A row links a customer and a product
' and carries two rotation figures, one calculated and one manual. No code here derives one from
' the other or from the bars. Property setters use SetPropertyValue so that changes are tracked
' and saved by the session.
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp
Imports System.ComponentModel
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
Public Class ProductsGantRows
    Inherits BaseObject

    ''' <summary>
    ''' XPO needs this session constructor to load existing rows and to create new ones inside a
    ''' session.
    ''' </summary>
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _ProductsGant As ProductsGant
    ''' <summary>
    ''' This is the single-object end of the 'ProductsGant - ProductsGantRows' association.
    ''' Assigning a parent here keeps the parent's ProductsGantRows collection in step, and
    ''' assigning Nothing removes the row from it.
    ''' </summary>
    <Association("ProductsGant - ProductsGantRows", GetType(ProductsGant))> _
    Public Property ProductsGant() As ProductsGant
        Get
            Return _ProductsGant
        End Get
        Set(ByVal value As ProductsGant)
            SetPropertyValue("ProductsGant", _ProductsGant, value)
        End Set
    End Property


    Private _Customers As Customers
    Public Property Customers() As Customers
        Get
            Return _Customers
        End Get
        Set(ByVal value As Customers)
            SetPropertyValue("Customers", _Customers, value)
        End Set
    End Property


    Private _Products As Products
    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue("Products", _Products, value)
        End Set
    End Property


    ''' <summary>
    ''' Stored as it is set; nothing in this class computes it or compares it with ManualRotation.
    ''' An unset value reads as 0.
    ''' </summary>
    Private _CalculatedRotation As Double
    Public Property CalculatedRotation() As Double
        Get
            Return _CalculatedRotation
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("CalculatedRotation", _CalculatedRotation, value)
        End Set
    End Property


    Private _ManualRotation As Double
    Public Property ManualRotation() As Double
        Get
            Return _ManualRotation
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ManualRotation", _ManualRotation, value)
        End Set
    End Property


    ''' <summary>
    ''' This is the collection end of the association whose reference end is
    ''' ProductsGantRowsBar.ProductsGantRows. It is hidden from list and lookup views, so bars are
    ''' reached through the row's detail view.
    ''' </summary>
    <Association("ProductsGantRows - ProductsGantRowsBar", GetType(ProductsGantRowsBar))> _
    <VisibleInLookupListView(False)> _
    <VisibleInListView(False)> _
    Public ReadOnly Property ProductsGantRowsBar() As XPCollection(Of ProductsGantRowsBar)
        Get
            Return GetCollection(Of ProductsGantRowsBar)("ProductsGantRowsBar")
        End Get
    End Property


End Class
