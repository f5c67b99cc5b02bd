' Holds one other-cost row that a recipe uses: a short name, a long description, a unit, a
' quantity, two price figures and two grouping labels. It has no product or storage reference,
' which is what separates it from RecipeFrom. Its Recipe reference pairs with
' Recipe.RecipeFromOther, and because the class is not creatable from navigation, rows are added
' through that collection.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' An other cost (service) a recipe uses.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class RecipeFromOther
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Must use the same association name as Recipe.RecipeFromOther. Because that side is
    ''' aggregated, the row is deleted together with its recipe.
    ''' </summary>
    <Association("Recipe-RecipeFromOther")>
    Public Property Recipe() As Recipe
        Get
            Return _Recipe
        End Get
        Set(ByVal value As Recipe)
            SetPropertyValue(Of Recipe)("Recipe", _Recipe, value)
        End Set
    End Property
    Private _Recipe As Recipe


    ''' <summary>
    ''' Unlimited size maps to an unlimited-length text column, unlike ShortName and the group
    ''' fields, which keep the default length of 100.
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
    Private _Description As String


    ''' <summary>
    ''' Stored as entered; this class derives no total from these prices and QTT.
    ''' </summary>
    Public Property ListPriceDEV() As Double
        Get
            Return _ListPriceDEV
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("ListPriceDEV", _ListPriceDEV, value)
        End Set
    End Property
    Private _ListPriceDEV As Double


    Public Property ListPriceHUF() As Double
        Get
            Return _ListPriceHUF
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("ListPriceHUF", _ListPriceHUF, value)
        End Set
    End Property
    Private _ListPriceHUF As Double


    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)
        End Set
    End Property
    Private _QTT As Double


    Public Property RowGroup1() As String
        Get
            Return _RowGroup1
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup1", _RowGroup1, value)
        End Set
    End Property
    Private _RowGroup1 As String


    Public Property RowGroup2() As String
        Get
            Return _RowGroup2
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("RowGroup2", _RowGroup2, value)
        End Set
    End Property
    Private _RowGroup2 As String


    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            SetPropertyValue(Of String)("ShortName", _ShortName, value)
        End Set
    End Property
    Private _ShortName As String


    ''' <summary>
    ''' Unlike RecipeFrom, this row names its unit directly instead of going through a product.
    ''' </summary>
    Public Property Units() As Units
        Get
            Return _Units
        End Get
        Set(ByVal value As Units)
            SetPropertyValue(Of Units)("Units", _Units, value)
        End Set
    End Property
    Private _Units As Units
End Class
