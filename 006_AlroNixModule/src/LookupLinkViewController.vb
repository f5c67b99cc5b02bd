' Base for detail-view controllers that act on each property editor once its control exists:
' activation subscribes to ControlCreated on every PropertyEditor in the view, deactivation
' unsubscribes, and each event hands the editor to the subclass's ProcessLookupEditor.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors


Public MustInherit Class LookupLinkViewController
    Inherits ViewController(Of DetailView)

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        For Each editor As PropertyEditor In View.GetItems(Of PropertyEditor)()
            AddHandler editor.ControlCreated, AddressOf editor_ControlCreated
        Next
    End Sub

    Protected Overrides Sub OnDeactivated()
        For Each editor As PropertyEditor In View.GetItems(Of PropertyEditor)()
            RemoveHandler editor.ControlCreated, AddressOf editor_ControlCreated
        Next
        MyBase.OnDeactivated()
    End Sub

    Private Sub editor_ControlCreated(sender As Object, e As EventArgs)
        ProcessLookupEditor(DirectCast(sender, PropertyEditor))
    End Sub

    Protected MustOverride Sub ProcessLookupEditor(editor As PropertyEditor)
End Class
