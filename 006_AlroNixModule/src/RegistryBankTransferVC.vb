' View controller that adds a block and unblock action for bank-transfer registry rows and hides
' cloning on bank-transfer views. Activation enables the action only on the
' RegistryBankTransfer_ListView_Not_Transfered view and switches off the clone controller on any
' view whose Id contains RegistryBankTransfer; deactivation reverses both. The action edits the
' selected rows in its own unit of work, commits, and then refreshes the frame.
Partial Class RegistryBankTransferVC
    Inherits DevExpress.ExpressApp.ViewController

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Every call uses the same empty key, so the later call for the matching view overrides
        ' this inactive default.
        Me.Frame.GetController(Of RegistryBankTransferVC)().aBlockBankTransfer.Active.SetItemValue("", False)
        If Me.View.Id = "RegistryBankTransfer_ListView_Not_Transfered" Then
            Me.Frame.GetController(Of RegistryBankTransferVC)().aBlockBankTransfer.Active.SetItemValue("", True)
        End If
        If Me.View.Id Like "*RegistryBankTransfer*" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)().Active.SetItemValue("", False)
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        Me.Frame.GetController(Of RegistryBankTransferVC)().aBlockBankTransfer.Active.SetItemValue("", True)
        If Me.View.Id = "RegistryBankTransfer_ListView_Not_Transfered" Then
            Me.Frame.GetController(Of RegistryBankTransferVC)().aBlockBankTransfer.Active.SetItemValue("", False)
        End If
        If Me.View.Id Like "*RegistryBankTransfer*" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)().Active.SetItemValue("", True)
        End If
    End Sub
    Private Sub aBlockBankTransfer_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBlockBankTransfer.Execute
        Dim xpView As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        ' This UnitOfWork commits on the data layer independently of the view's object space, so
        ' the refresh at the end is needed to show the change.
        Using uow As New DevExpress.Xpo.UnitOfWork(xpView.Session.DataLayer)
        For Each rowview As RegistryBankTransferView In Me.View.SelectedObjects
            Dim bank As RegistryBankTransfer = uow.GetObjectByKey(Of RegistryBankTransfer)(rowview.Oid)
            If (bank IsNot Nothing) Then
                ' Only records without a saved bank file are toggled. With one blocked and one
                ' unblocked row selected, the two swap states, while a row with a file name keeps
                ' its flag.
                If (bank.BankSavedFileName = "") Then
                    If (bank.IsBlocked) Then
                        bank.IsBlocked = False
                    Else
                        bank.IsBlocked = True
                    End If
                End If
            End If
        Next
        uow.CommitChanges()
        End Using
        Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController)().RefreshAction.DoExecute()
    End Sub
End Class
