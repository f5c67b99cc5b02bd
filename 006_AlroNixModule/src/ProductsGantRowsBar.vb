' The leaf level of the chart hierarchy: one bar with a start date, an end date, a type from
' eBarType and a caption. Each bar belongs to one ProductsGantRows through a named association.
' The class keeps no rules between its fields.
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

<DefaultClassOptionsAttribute()> _
<NavigationItemAttribute(False)> _
<CreatableItemAttribute(False)> _
Public Class ProductsGantRowsBar
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _ProductsGantRows As ProductsGantRows
    ''' <summary>
    ''' Assigning a row here adds this bar to that row's ProductsGantRowsBar collection, because
    ''' both ends carry the same association name.
    ''' </summary>
    <Association("ProductsGantRows - ProductsGantRowsBar", GetType(ProductsGantRows))> _
    Public Property ProductsGantRows() As ProductsGantRows
        Get
            Return _ProductsGantRows
        End Get
        Set(ByVal value As ProductsGantRows)
            SetPropertyValue("ProductsGantRows", _ProductsGantRows, value)
        End Set
    End Property


    ''' <summary>
    ''' Nothing enforces FromDate not being later than ToDate. An unset date reads as
    ''' DateTime.MinValue.
    ''' </summary>
    Private _FromDate As DateTime
    Public Property FromDate() As DateTime
        Get
            Return _FromDate
        End Get
        Set(ByVal value As DateTime)
            SetPropertyValue("FromDate", _FromDate, value)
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


    ''' <summary>
    ''' An unset bar type reads as the enum member whose value is 0.
    ''' </summary>
    Private _BarType As eBarType
    Public Property BarType() As eBarType
        Get
            Return _BarType
        End Get
        Set(ByVal value As eBarType)
            SetPropertyValue("BarType", _BarType, value)
        End Set
    End Property


    Private _Caption As String
    Public Property Caption() As String
        Get
            Return _Caption
        End Get
        Set(ByVal value As String)
            SetPropertyValue("Caption", _Caption, value)
        End Set
    End Property


End Class
