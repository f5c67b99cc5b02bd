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
End Class
