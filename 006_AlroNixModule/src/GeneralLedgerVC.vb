' Shows or hides the actions of this controller for each general-ledger view, and marks ledger
' headers as final or editable again. OnActivated first switches off the actions it manages, then
' switches subsets back on according to View.Id, the current GLHeader's IsEditable and IsStorno
' flags, and whether the user holds the GLMaintener role. Finalizing sets IsEditable to False on
' the selected headers, saves them and commits the view's session. The "and new" variant then
' opens a fresh header in a modal window. The rows list view listens for master-object changes so
' that its row action is hidden once the parent header is final.
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module.AccountingDocument
Imports DevExpress.Xpo


Partial Public Class GeneralLedgerVC
    Inherits DevExpress.ExpressApp.ViewController
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Every Active.SetItemValue call below uses the same key "", so a later call overwrites an
        ' earlier one. That is what lets the blanket False here be undone selectively by the True
        ' calls that follow.
        Dim icGLVC As GeneralLedgerVC = Frame.GetController(Of GeneralLedgerVC)()
        icGLVC.aToTable.Active.SetItemValue("", False)
        icGLVC.aFinalizeAll.Active.SetItemValue("", False)
        icGLVC.aStorno.Active.SetItemValue("", False)
        icGLVC.aGLStorno.Active.SetItemValue("", False)
        icGLVC.aGLFinal.Active.SetItemValue("", False)
        icGLVC.aGLToTable.Active.SetItemValue("", False)
        icGLVC.aGLFinalAndNew.Active.SetItemValue("", False)
        icGLVC.aFinalizeAllAndNew.Active.SetItemValue("", False)
        icGLVC.MakeEditable.Active.SetItemValue("", False)

        ' Because this uses And rather than AndAlso, the role lookup runs even when the view id
        ' does not match.
        If View.Id = "GLHeader_ListView" And SecuritySystemHelper.IsUserInRoleCurrentUser("GLMaintener") Then
              icGLVC.MakeEditable.Active.SetItemValue("", True)
        End If


        ' A Like pattern with no wildcard characters matches only that exact id, subject to the
        ' module's Option Compare setting.
        If View.Id Like "GLAccountsHeader_GLAccountsRows_ListView" Then

            icGLVC.aToTable.Active.SetItemValue("", True)

            ' Link/unlink and new-object commands are hidden in the nested rows list, so rows
            ' cannot be attached or created from here.
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)

            Dim lv As ListView = CType(View, ListView)
            Dim cs As PropertyCollectionSource = CType(lv.CollectionSource, PropertyCollectionSource)
            ' The handler reacts when the parent header behind this nested list is set or
            ' replaced.
            AddHandler cs.MasterObjectChanged, AddressOf cs_MasterObjectChanged
        End If

        If View.Id Like "GLHeader_GLRows_ListView" Then

            icGLVC.aGLToTable.Active.SetItemValue("", True)

            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)

            Dim lv As ListView = CType(View, ListView)
            Dim cs As PropertyCollectionSource = CType(lv.CollectionSource, PropertyCollectionSource)
            AddHandler cs.MasterObjectChanged, AddressOf GLcs_MasterObjectChanged
        End If

        If View.Id = "GLAccountsHeader_DetailView" Then

            ' The standard save/cancel commands are turned off in the accounts detail view,
            ' leaving only the finalize and storno actions shown below.
            Frame.GetController(Of ModificationsController)().Active.SetItemValue("", False)
            icGLVC.aFinalizeAll.Active.SetItemValue("", True)
            icGLVC.aStorno.Active.SetItemValue("", True)
            icGLVC.aFinalizeAllAndNew.Active.SetItemValue("", True)

        End If

        If View.Id = "GLHeader_DetailView" Then

            Frame.GetController(Of ModificationsController)().Active.SetItemValue("", False)
            icGLVC.aGLFinal.Active.SetItemValue("", True)
            icGLVC.aGLStorno.Active.SetItemValue("", True)
            icGLVC.aGLFinalAndNew.Active.SetItemValue("", True)

            ' This is Nothing when the view has no GLHeader as its current object. In that case
            ' only the role check further down changes anything.
            Dim Detailview As GLHeader = TryCast(View.CurrentObject, GLHeader)

            If Detailview Is Nothing Then

            Else
                ' A finalized header loses editing, deletion and both finalize actions but keeps
                ' storno. An editable header keeps the finalize actions but loses storno.
                If Not Detailview.IsEditable Then
                   
                        Frame.GetController(Of ModificationsController)().Active.SetItemValue("", False)
                        Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
                        icGLVC.aGLFinal.Active.SetItemValue("", False)
                        icGLVC.aGLFinalAndNew.Active.SetItemValue("", False)
                Else
                    icGLVC.aGLStorno.Active.SetItemValue("", False)
                End If


                ' This runs after the IsEditable branch and overrides it. For example, a finalized
                ' header that is also storno ends with none of the three GL actions, while a
                ' finalized non-storno header keeps only aGLStorno.
                If Detailview.IsStorno Then
                    icGLVC.aGLStorno.Active.SetItemValue("", False)
                    icGLVC.aGLFinal.Active.SetItemValue("", False)
                    icGLVC.aGLFinalAndNew.Active.SetItemValue("", False)
               
                End If

            End If
            ' Maintainers get deletion and MakeEditable back even on finalized headers, because
            ' this runs after the restrictions above.
            If SecuritySystemHelper.IsUserInRoleCurrentUser("GLMaintener") Then

                Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
                icGLVC.MakeEditable.Active.SetItemValue("", True)
            End If
        End If

        
    End Sub

    Private Sub cs_MasterObjectChanged(ByVal sender As Object, ByVal e As EventArgs)

    End Sub


    Private Sub GLcs_MasterObjectChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The sender is the PropertyCollectionSource subscribed in OnActivated.
        Dim cs As PropertyCollectionSource = CType(sender, PropertyCollectionSource)
        Dim HeaderObject As GLHeader = TryCast(cs.MasterObject, GLHeader)

        ' With no master header, or an editable one, the action keeps whatever state OnActivated
        ' gave it.
        If HeaderObject IsNot Nothing AndAlso Not HeaderObject.IsEditable Then
            Frame.GetController(Of GeneralLedgerVC)().aGLToTable.Active.SetItemValue("", False)
        End If
    End Sub

    Private Sub aToTable_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable.Execute

    End Sub

    Private Sub aStorno_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aStorno.Execute

    End Sub
    Private Sub aFinalizeAll_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinalizeAll.Execute, aFinalizeAll.Execute

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub

    Private Sub aGLFinal_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGLFinal.Execute
        ' The finalize step commits the session before the view is closed.
        Call veltevik_aGLFinal(e)
        View.Close(False)


    End Sub

    Private Sub aGLToTable_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGLToTable.Execute

    End Sub

    Private Sub aGLStorno_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGLStorno.Execute

    End Sub

    Private Sub aGLFinalAndNew_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGLFinalAndNew.Execute
        If View.Id = "GLHeader_DetailView" Then
            ' Outside the header detail view this action does nothing.
            Call veltevik_aGLFinal(e)

            ' A separate object space is created, so the new header is unaffected by the session
            ' just committed, and the new view owns its own changes.
            Dim icNewObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim icNewGLHeader As GLHeader = icNewObjectSpace.CreateObject(Of GLHeader)()
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(icNewObjectSpace, icNewGLHeader)
            ' The new header opens as a modal window, replacing the default target.
            e.ShowViewParameters.TargetWindow = TargetWindow.NewModalWindow



        End If
    End Sub
    Private Sub veltevik_aGLFinal(ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs)
        If View Is Nothing Then
            Exit Sub
        End If

        ' Finalizing is skipped silently while the session is loading or saving objects. In that
        ' case no header changes and nothing is committed.
        If (TryCast(View.ObjectSpace, XPObjectSpace)).Session.IsObjectsLoading = False And (TryCast(View.ObjectSpace, XPObjectSpace)).Session.IsObjectsSaving = False Then
            For Each GL As GLHeader In e.SelectedObjects
                GL.IsEditable = False
                GL.Save()
            Next
            ' A single commit after the loop writes every finalized header together.
            TryCast(View.ObjectSpace, XPObjectSpace).Session.CommitTransaction()
        End If
    End Sub

    Private Sub MakeEditable_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles MakeEditable.Execute
        For Each GL As GLHeader In e.SelectedObjects
            GL.IsEditable = True
            GL.Save()
            ' Here the commit happens inside the loop, once per header, unlike the single commit
            ' used when finalizing.
            TryCast(View.ObjectSpace, XPObjectSpace).Session.CommitTransaction()
            If View.Id = "GLHeader_DetailView" Then
                ' Only the header detail view is closed after the change; list views stay open.
                View.Close(False)
            End If
        Next
    End Sub
End Class
