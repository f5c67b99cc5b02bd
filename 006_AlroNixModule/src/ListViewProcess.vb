' List view controller that deactivates the standard ListViewProcessCurrentObjectController in the
' same frame unless the view's model node sets IsListViewProcess. It reactivates that controller
' when the view deactivates.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Model

Partial Public Class ListViewProcess
    Inherits ViewController(Of ListView)


    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The empty Then branch leaves the other controller untouched for flagged views.
        ' OnDeactivated uses the same activation key, so the disable and enable calls pair up.
        If CType(View.Model, IModelListViewAllowSort).IsListViewProcess Then
        Else
            Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If CType(View.Model, IModelListViewAllowSort).IsListViewProcess Then
        Else
            Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", True)
        End If
    End Sub

End Class
