' Holds one other-cost row belonging to what a recipe makes: short name, long description, unit,
' quantity and two grouping labels. Unlike RecipeFromOther, it has no price fields at all. Its
' Recipe reference pairs with Recipe.RecipeToOther, and like the other row classes it is reached
' only through the recipe's aggregated collection.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' An other cost (service) of what a recipe makes; RecipeVC adds services to a recipe as these
''' rows (written for the build from that caller).
''' </summary>
<DefaultClassOptions()>
<NavigationItem(False)>
<CreatableItem(False)>
Public Class RecipeToOther
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' The association name must match Recipe.RecipeToOther. A row whose Recipe is Nothing belongs
    ''' to no recipe and is not shown in any recipe's list.
    ''' </summary>
    <Association("Recipe-RecipeToOther")>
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
    ''' Unlimited text column, while ShortName keeps XPO's default length of 100 characters.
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
    ''' QTT is the only number kept on this row.
    ''' </summary>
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
    ''' Reference to a Units object; Nothing is allowed, since no rule here requires a value.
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
