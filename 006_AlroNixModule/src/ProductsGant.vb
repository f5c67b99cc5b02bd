' A persistent XPO object that is the root of a three-level chart hierarchy. It owns many
' ProductsGantRows through a named association, and each row in turn owns its bars. The object
' also keeps a CustomersFrom reference and an unlimited-length text value, G2antt, and the code
' here does not interpret that text.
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

''' <summary>
''' The appearance rule's criteria 1=1 is true for every object, so the CustomersFrom editor is
''' disabled in every view context.
''' </summary>
<DefaultClassOptionsAttribute()> _
<NavigationItemAttribute(False)> _
<CreatableItemAttribute(False)> _
<Appearance("ProductsGant - CustomersFrom all time", Criteria:="1=1", TargetItems:="CustomersFrom", Enabled:=False, Context:="Any")> _
Public Class ProductsGant
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub
    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub


    Private _CustomersFrom As CustomersFrom
    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property


    Private _G2antt As String
    ''' <summary>
    ''' Size -1 makes XPO map the column as unlimited-length text, so long values are not cut to the
    ''' default string size.
    ''' </summary>
    <Size(-1)> _
    Public Property G2antt() As String
        Get
            Return _G2antt
        End Get
        Set(ByVal value As String)
            SetPropertyValue("G2antt", _G2antt, value)
        End Set
    End Property


    ''' <summary>
    ''' This association name must match the one on ProductsGantRows.ProductsGant exactly; XPO pairs
    ''' the two ends by that name. Setting a row's ProductsGant therefore adds the row to this
    ''' collection.
    ''' </summary>
    <Association("ProductsGant - ProductsGantRows", GetType(ProductsGantRows))> _
    <VisibleInLookupListView(False)> _
    <VisibleInListView(False)> _
    Public ReadOnly Property ProductsGantRows() As XPCollection(Of ProductsGantRows)
        Get
            Return GetCollection(Of ProductsGantRows)("ProductsGantRows")
        End Get
    End Property


End Class
