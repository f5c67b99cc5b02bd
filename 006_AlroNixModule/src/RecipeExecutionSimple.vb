' Records one run of a recipe as four plain references and a quantity. Nothing here moves stock or
' reads the recipe's rows, so any processing of an execution happens outside this class. Every
' setter goes through SetPropertyValue, which updates the field and raises the change notification
' only when the value differs.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
''' <summary>
''' Execution of a recipe: storage out of the used products, storage in of the made ones.
''' </summary>
<DefaultClassOptions()>
<NavigationItem("StorageTransactions")>
Public Class RecipeExecutionSimple
    Inherits BaseObject

    Public Sub New(ByVal session As Session)
        MyBase.New(session)
    End Sub


    Public Property CustomersFrom() As CustomersFrom
        Get
            Return _CustomersFrom
        End Get
        Set(ByVal value As CustomersFrom)
            SetPropertyValue(Of CustomersFrom)("CustomersFrom", _CustomersFrom, value)
        End Set
    End Property
    Private _CustomersFrom As CustomersFrom


    ''' <summary>
    ''' QTT starts at 0 for a new object and has no validation rule here, so zero or negative values
    ''' are accepted.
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


    ''' <summary>
    ''' A plain reference with no Association attribute, so a recipe has no collection of its
    ''' executions.
    ''' </summary>
    Public Property Recipe() As Recipe
        Get
            Return _Recipe
        End Get
        Set(ByVal value As Recipe)
            SetPropertyValue(Of Recipe)("Recipe", _Recipe, value)
        End Set
    End Property
    Private _Recipe As Recipe


    Public Property RecipeExecutionSimpleType() As RecipeExecutionSimpleType
        Get
            Return _RecipeExecutionSimpleType
        End Get
        Set(ByVal value As RecipeExecutionSimpleType)
            SetPropertyValue(Of RecipeExecutionSimpleType)("RecipeExecutionSimpleType", _RecipeExecutionSimpleType, value)
        End Set
    End Property
    Private _RecipeExecutionSimpleType As RecipeExecutionSimpleType
End Class
