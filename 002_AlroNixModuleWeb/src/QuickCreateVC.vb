Imports Microsoft.VisualBasic
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Web.SystemModule

Partial Public Class QuickCreateVC
    Inherits ViewController
    Public Sub New()
        InitializeComponent()
        Me.RegisterActions(components)
    End Sub
    ' Override the ViewController.OnActivated method, where you can place 
    ' your initialization code for actions and event handlers. 
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        Frame.GetController(Of WebNewObjectViewController).QuickCreateAction.Active.SetItemValue("", False)
    End Sub

End Class
