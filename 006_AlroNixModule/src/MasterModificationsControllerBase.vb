' View controller base that activates only for root list views; its OnActivated just calls the
' base and adds nothing.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule

Partial Public Class MasterModificationsControllerBase
    Inherits ViewController

    Public Sub New()
        Me.TargetViewType = ViewType.ListView
        Me.TargetViewNesting = Nesting.Root
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub
End Class
