' For list views whose model does not set IsListViewProcess, turns off the web list view's Edit
' action and the controller that processes the current object, so rows cannot be opened from the
' list. Deactivation turns them back on. Both steps write the same empty key, so each call
' overwrites the earlier value for that key instead of adding a new one.
Imports Microsoft.VisualBasic
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Web.SystemModule
Partial Public Class ListViewProcessVC
    Inherits ViewController(Of ListView)
    Public Sub New()
        InitializeComponent()
        Me.RegisterActions(components)
    End Sub
    ' Override the ViewController.OnActivated method, where you can place 
    ' your initialization code for actions and event handlers. 
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' IModelListViewAllowSort is the interface that carries the IsListViewProcess flag checked
        ' below.
        Dim _lv As IModelListViewAllowSort = View.Model

        If _lv.IsListViewProcess Then
        Else
            Me.Frame.GetController(Of DevExpress.ExpressApp.Web.SystemModule.ListViewController)().EditAction.Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
        End If

    End Sub
    ' Override the Controller.OnDeactivated method to free resources and deattach 
    ' event handlers if required.
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()


        Dim _lv As IModelListViewAllowSort = View.Model
        If _lv.IsListViewProcess Then
        Else
            Me.Frame.GetController(Of DevExpress.ExpressApp.Web.SystemModule.ListViewController)().EditAction.Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController)().Active.SetItemValue("", True)
        End If
    End Sub
End Class
