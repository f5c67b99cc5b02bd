' Adds save-context validation to the accept button of the DivideVAT detail-view dialog. The
' handler is attached on activation and removed on deactivation, for that view only, so other
' dialogs keep their plain accept behaviour.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Validation

Partial Public Class DivideVAT_VC
    Inherits ViewController

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Please add any initialization codes after the InitializeComponent() call
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If (View.Id = "DivideVAT_DetailView") Then
            AddHandler (Frame.GetController(Of DialogController).AcceptAction).Executing, AddressOf DivideVAT_AcceptAction_Executing
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If (View.Id = "DivideVAT_DetailView") Then
            RemoveHandler (Frame.GetController(Of DialogController).AcceptAction).Executing, AddressOf DivideVAT_AcceptAction_Executing
        End If
    End Sub

    Sub DivideVAT_AcceptAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Running the Save-context rules here makes checks such as the AmountPercent range apply
        ' before the dialog accepts.
        Validator.RuleSet.ValidateAll(View.ObjectSpace, View.SelectedObjects, DefaultContexts.Save)
    End Sub
End Class
