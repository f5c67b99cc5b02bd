' Holds one used-product row of a recipe: which product, how many, which storage, two price
' figures and two free-text grouping labels. The row belongs to its recipe through the Recipe
' reference, which pairs with Recipe.RecipeFrom. CreatableItem(False) and NavigationItem(False)
' keep it out of the New menu and navigation, so rows are added from the recipe's own collection.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A product a recipe uses.
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class RecipeFrom
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' The association name must match the one on Recipe.RecipeFrom. Assigning a recipe here also
    ''' puts the row into that collection, and setting Nothing takes it out.
    ''' </summary>
    <Association("Recipe-RecipeFrom")>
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
    ''' Both price fields are stored independently, and nothing in this class converts between them
    ''' or multiplies them by QTT.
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


    Public Property Products() As Products
        Get
            Return _Products
        End Get
        Set(ByVal value As Products)
            SetPropertyValue(Of Products)("Products", _Products, value)
        End Set
    End Property
    Private _Products As Products


    Public Property QTT() As Double
        Get
            Return _QTT
        End Get
        Set(ByVal value As Double)
            SetPropertyValue(Of Double)("QTT", _QTT, value)
        End Set
    End Property
    Private _QTT As Double


    ''' <summary>
    ''' Without a Size attribute these strings use XPO's default column length of 100 characters.
    ''' </summary>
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


    Public Property Storage() As Storage
        Get
            Return _Storage
        End Get
        Set(ByVal value As Storage)
            SetPropertyValue(Of Storage)("Storage", _Storage, value)
        End Set
    End Property
    Private _Storage As Storage
End Class
