' UpdateAllowSort is overridden with an empty body, so the call made after view controls are
' created, like any base-class call, changes no sort settings.
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp
Imports System.Reflection
Imports DevExpress.ExpressApp.Utils

Public Class WebAllowSortListViewController
    Inherits AllowSortListViewController
    Public Sub New()
        MyBase.New()

    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        UpdateAllowSort()
    End Sub
    Protected Overrides Sub UpdateAllowSort()

    End Sub

End Class
