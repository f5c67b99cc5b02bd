' Groups a recipe's four kinds of rows. Each kind is kept in its own aggregated one-to-many
' collection, paired by association name with the Recipe reference on the row class. A row is
' linked by setting that reference, and XPO then shows it in the matching collection.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' A recipe: products used (From), other costs (FromOther), products made (To) and their
''' other costs (ToOther).
''' </summary>
<DefaultClassOptions()>
<NavigationItem("BusinessStocks")>
Public Class Recipe
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub

    ''' <summary>
    ''' Aggregated makes these rows part of the recipe: they are saved and deleted with it, so
    ''' removing a recipe also removes its rows.
    ''' </summary>
    <Association("Recipe-RecipeFrom"), Aggregated>
    Public ReadOnly Property RecipeFrom() As XPCollection(Of RecipeFrom)
        Get
            ' The name passed to GetCollection must equal the property name, or XPO cannot find
            ' the association member.
            Return GetCollection(Of RecipeFrom)("RecipeFrom")
        End Get
    End Property

    <Association("Recipe-RecipeFromOther"), Aggregated>
    Public ReadOnly Property RecipeFromOther() As XPCollection(Of RecipeFromOther)
        Get
            Return GetCollection(Of RecipeFromOther)("RecipeFromOther")
        End Get
    End Property

    <Association("Recipe-RecipeToOther"), Aggregated>
    Public ReadOnly Property RecipeToOther() As XPCollection(Of RecipeToOther)
        Get
            Return GetCollection(Of RecipeToOther)("RecipeToOther")
        End Get
    End Property

    <Association("Recipe-RecipeTo"), Aggregated>
    Public ReadOnly Property RecipeTo() As XPCollection(Of RecipeTo)
        Get
            Return GetCollection(Of RecipeTo)("RecipeTo")
        End Get
    End Property
End Class
