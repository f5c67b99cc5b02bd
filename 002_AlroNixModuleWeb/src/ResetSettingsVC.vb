' Gives list views a reset action that drops the changes recorded on the view's model. The action
' sets a global reset flag and cancels every later model save from this view. It then closes the
' main window's view, undoes the model node's changes and closes the view again. Activation clears
' the flag.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Web
Imports System.ComponentModel
Partial Public Class ResetSettingsVC
    Inherits ViewController(Of ListView)
    Public Sub New()
        InitializeComponent()
        Me.RegisterActions(components)
    End Sub
    ' Override the ViewController.OnActivated method, where you can place 
    ' your initialization code for actions and event handlers. 
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        GeneralFunction.GLOBAL_ListViewReset = False
    End Sub

    Private Sub aResetView_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aResetView.Execute
        GeneralFunction.GLOBAL_ListViewReset = True
        Dim _model As IModelView = View.Model
        ' Cancelling ModelSaving stops the closing view from writing its current layout back into
        ' the model before the undo runs.
        AddHandler View.ModelSaving, AddressOf View_ModelSaving
        Application.MainWindow.SetView(Nothing)
        CType(_model, DevExpress.ExpressApp.Model.Core.ModelNode).Undo()
        Application.MainWindow.SetView(Nothing)
    End Sub
    Private Sub View_ModelSaving(ByVal sender As Object, ByVal e As CancelEventArgs)
        e.Cancel = True
    End Sub
End Class
