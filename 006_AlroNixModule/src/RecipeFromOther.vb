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
End Class
