' Persistent row that ties a sales-policy header to one product line of the same APC sheet and
' records a contract quantity for sales against it. The header owns a collection of these rows
' through the named association. The product picker is filtered through that header to its APC
' sheet, so the header link has to be set before a product can be chosen.
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Utils

''' <summary>
''' Kept out of navigation and the New menu, so these rows are added from the header side and not as
''' standalone records.
''' </summary>
<DefaultClassOptions, NavigationItem(False), CreatableItem(False)>
Public Class APCSheetByProductsSalesPolicyR
    Inherits BaseObject
    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    Public Overrides Sub AfterConstruction()
        MyBase.AfterConstruction()
    End Sub

    Private _APCSheetByProductsSalesPolicyH As APCSheetByProductsSalesPolicyH
    <VisibleInListView(False)> _
    <Association("APCSheetByProductsSalesPolicyH - APCSheetByProductsSalesPolicyR", GetType(APCSheetByProductsSalesPolicyH))> _
    Public Property APCSheetByProductsSalesPolicyH() As APCSheetByProductsSalesPolicyH
        Get
            Return _APCSheetByProductsSalesPolicyH
        End Get
        Set(ByVal value As APCSheetByProductsSalesPolicyH)
            ' For an association property, SetPropertyValue also updates the header's side of the
            ' relation, so the row appears in or leaves that header's collection.
            SetPropertyValue("APCSheetByProductsSalesPolicyH", _APCSheetByProductsSalesPolicyH, value)
        End Set
    End Property

    Private _APCSheetByProducts As APCSheetByProducts
    ''' <summary>
    ''' The lookup offers only APCSheetByProducts rows whose APCSheetHeader equals the sheet reached
    ''' through this row's header, so products of other sheets cannot be picked.
    ''' </summary>
    <DataSourceCriteria("APCSheetHeader = '@This.APCSheetByProductsSalesPolicyH.APCSheetHeader'")> _
    <RuleRequiredField("APCSheetByProductsSalesPolicyR - APCSheetByProducts", DefaultContexts.Save)> _
    Public Property APCSheetByProducts() As APCSheetByProducts
        Get
            Return _APCSheetByProducts
        End Get
        Set(ByVal Value As APCSheetByProducts)
            SetPropertyValue("APCSheetByProducts", _APCSheetByProducts, Value)
        End Set
    End Property

    Private _ContractQuantityForSales As Double
    ''' <summary>
    ''' Checked only in the Save validation context; the value is stored as entered, with no range
    ''' limit on the quantity.
    ''' </summary>
    <RuleRequiredField("APCSheetByProductsSalesPolicyR - ContractQuantityForSales", DefaultContexts.Save)> _
    Public Property ContractQuantityForSales() As Double
        Get
            Return _ContractQuantityForSales
        End Get
        Set(ByVal value As Double)
            SetPropertyValue("ContractQuantityForSales", _ContractQuantityForSales, value)
        End Set
    End Property

End Class
