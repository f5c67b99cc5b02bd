' Controller for splitting one ledger row, edited as a GLRowsDivideH, into GLRowsDivideR part
' rows. OnActivated switches its three actions off, turns them back on only on GLRowsDivideH
' detail views, and hooks dialog-accept validation there. It also locks the nested row lists
' against link, new, delete and clone, and OnDeactivated undoes these settings.
' OnViewControlsCreated seeds the row_ editing fields from the base row. aFindPCI then adds part
' rows from open PCIGroup balances, aToTable_GLRowsDivide adds one part row from the row_ fields,
' and aToTableD_GLRowsDivide deletes the focused part row.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Validation

Public Partial Class GLRowsDivideVC
    Inherits ViewController
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' All three actions share the empty-string Active key, so this default off is overwritten,
        ' not added to, when the detail-view branch below sets the same key to True.
        Frame.GetController(Of GLRowsDivideVC).aFindPCI.Active.SetItemValue("", False)
        Frame.GetController(Of GLRowsDivideVC).aToTable_GLRowsDivide.Active.SetItemValue("", False)
        Frame.GetController(Of GLRowsDivideVC).aToTableD_GLRowsDivide.Active.SetItemValue("", False)
        ' Like with a trailing * matches any view id starting with this prefix, including the
        ' _ConnectionDivide variant handled further down.
        If View.Id Like "GLRowsDivideH_GLRows_ListView*" Then
            ' Part rows shown here may not be linked, created, deleted or cloned from the list;
            ' OnDeactivated sets the same key back to True.
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If
        If View.Id Like "GLRowsDivideH_GLRowsDivideR_ListView*" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If
        If View.Id Like "GLRowsDivideH_DetailView*" Then
            Frame.GetController(Of GLRowsDivideVC).aFindPCI.Active.SetItemValue("", True)
            Frame.GetController(Of GLRowsDivideVC).aToTable_GLRowsDivide.Active.SetItemValue("", True)
            Frame.GetController(Of GLRowsDivideVC).aToTableD_GLRowsDivide.Active.SetItemValue("", True)
            ' Validation runs before the dialog's OK executes; the handler is removed in
            ' OnDeactivated so repeated activations do not stack subscriptions.
            AddHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DialogController).AcceptAction.Executing, AddressOf GLRowsDivideH_DetailView_AcceptAction_Executing
        End If

        ' Exact match, so only this variant also loses opening a row from the list.
        If View.Id = "GLRowsDivideH_GLRows_ListView_ConnectionDivide" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If
        If View.Id = "GLRowsDivideH_GLRowsDivideR_ListView_ConnectionDivide" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If
    End Sub
    Public Sub GLRowsDivideH_DetailView_AcceptAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' ValidateAll throws when a rule in the DialogOk_Contexts context fails, and that
        ' exception ends the accept action before it executes.
        Validator.RuleSet.ValidateAll(View.ObjectSpace, View.SelectedObjects, "DialogOk_Contexts")
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id Like "GLRowsDivideH_GLRows_ListView*" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id Like "GLRowsDivideH_GLRowsDivideR_ListView*" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If
        ' Switches the three actions back off, restoring the default that OnActivated sets for
        ' every other view.
        If View.Id Like "GLRowsDivideH_DetailView*" Then
            Frame.GetController(Of GLRowsDivideVC).aFindPCI.Active.SetItemValue("", False)
            Frame.GetController(Of GLRowsDivideVC).aToTable_GLRowsDivide.Active.SetItemValue("", False)
            Frame.GetController(Of GLRowsDivideVC).aToTableD_GLRowsDivide.Active.SetItemValue("", False)
            RemoveHandler Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DialogController).AcceptAction.Executing, AddressOf GLRowsDivideH_DetailView_AcceptAction_Executing
        End If
    End Sub
    ''' <summary>
    ''' Runs only for the exact detail view id and only when the base row has a customer; otherwise
    ''' the row_ fields are left as they are.
    ''' </summary>
    Protected Overrides Sub OnViewControlsCreated()
        Dim xos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        MyBase.OnViewControlsCreated()
        If View.Id = "GLRowsDivideH_DetailView" Then
            Dim row As GLRowsDivideH = TryCast(View.SelectedObjects(0), GLRowsDivideH)

            If row.GLRowsBase IsNot Nothing Then
                If row.GLRowsBase.Customer IsNot Nothing Then
                    ' The customer is re-fetched by Oid in this view's object space so the
                    ' reference assigned to row_Customers belongs to the same session as row.
                    row.row_Customers = xos.FindObject(Of Customers)(CriteriaOperator.Parse("Oid=?", row.GLRowsBase.Customer.Oid))
                    row.row_CashType = row.GLRowsBase.CashType
                    row.row_PartnerType = row.GLRowsBase.PartnerType
                    row.row_ConnectInfo = row.GLRowsBase.ConnectInfo
                    row.row_Controlling = row.GLRowsBase.Controlling
                    row.row_CostHolder = row.GLRowsBase.CostHolder
                    row.row_CostPlace = row.GLRowsBase.CostPlace
                    row.row_UniqueObjects = row.GLRowsBase.UniqueObjects
                    row.row_JobNumberObjects = row.GLRowsBase.JobNumberObjects
                    row.row_NoteRow = row.GLRowsBase.NoteRows
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The popup lists PCIGroup records from a fresh object space, so picked objects must be
    ''' brought back into the view's space in aFindPCI_Execute.
    ''' </summary>
    Private Sub aFindPCI_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aFindPCI.CustomizePopupWindowParams
        Dim os As XPObjectSpace = Application.CreateObjectSpace
        Dim xos As XPObjectSpace = View.ObjectSpace
        Dim row As GLRowsDivideH = TryCast(View.SelectedObjects(0), GLRowsDivideH)
        Dim dataSource As CollectionSource = New CollectionSource(os, GetType(PCIGroup))
        If row IsNot Nothing Then
            ' With a customer the list is narrowed by five named criteria: that customer, the
            ' row's partner type, the header's CustomersFrom, a non-zero balance in either
            ' currency, and an account currency equal to the liquid asset's or HUF. Without a
            ' customer only partner type and CustomersFrom filter it.
            If row.row_Customers IsNot Nothing Then
                dataSource.Criteria.Clear()
                ' Begin/EndUpdateCriteria batch the criteria assignments so the collection applies
                ' them together instead of reloading after each.
                dataSource.BeginUpdateCriteria()
                dataSource.Criteria("1") = CriteriaOperator.Parse("Customers.Oid=?", row.row_Customers.Oid)
                dataSource.Criteria("2") = CriteriaOperator.Parse("PartnerType=?", row.row_PartnerType)
                dataSource.Criteria("3") = CriteriaOperator.Parse("CustomersFrom.Oid=?", row.GLRowsBase.GLHeader.CustomersFrom.Oid)
                dataSource.Criteria("4") = CriteriaOperator.Parse("(BallanceHUF<>0 or BallanceDEV<>0)")
                dataSource.Criteria("5") = CriteriaOperator.Parse("(CurrencyName_Account.ShortName=? or CurrencyName_Account.ShortName='HUF')", row.GLRowsBase.LiquidAssets.CurrencyName.ShortName)
                dataSource.EndUpdateCriteria()
                e.View = Application.CreateListView("PCIGroup_ListView_Find", dataSource, True)
            Else
                dataSource.Criteria.Clear()
                dataSource.BeginUpdateCriteria()
                dataSource.Criteria("1") = CriteriaOperator.Parse("PartnerType=?", row.row_PartnerType)
                dataSource.Criteria("2") = CriteriaOperator.Parse("CustomersFrom.Oid=?", row.GLRowsBase.GLHeader.CustomersFrom.Oid)
                dataSource.EndUpdateCriteria()
                e.View = Application.CreateListView("PCIGroup_ListView_Find", dataSource, True)
            End If
        Else

        End If
    End Sub
    Private Sub aFindPCI_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aFindPCI.Execute
        Dim xos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim row As GLRowsDivideH = TryCast(View.SelectedObjects(0), GLRowsDivideH)
        ' One partner-type part row is created per picked group, each under the same GLRowsDivideH
        ' and with no chart of accounts.
        For Each r As PCIGroup In e.PopupWindow.View.SelectedObjects
            Dim res As GLRowsDivideR = xos.CreateObject(Of GLRowsDivideR)()
            res.GLRowsDivideH = row
            res.CashType = eCashType.ePartner
            res.ChartOfAccounts = Nothing
            ' GetObject maps the customer from the popup's object space into this one, since the
            ' popup used a separately created space.
            res.Customers = xos.GetObject(Of Customers)(r.Customers)
            res.ConnectInfo = r.ConnectInfo
            ' Amounts are taken as absolute values: a group balance of -12500 HUF gives AmountHUF
            ' 12500.
            res.AmountDEV = Math.Abs(r.BallanceDEV)
            res.AmountHUF = Math.Abs(r.BallanceHUF)
            res.Save()
        Next
        ' One commit after the loop saves all new part rows together, along with any other pending
        ' change in the view's object space.
        xos.CommitChanges()
        View.Refresh()
    End Sub
    Private Sub aToTable_GLRowsDivide_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aToTable_GLRowsDivide.Execute
        Dim xos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim row As GLRowsDivideH = TryCast(View.SelectedObjects(0), GLRowsDivideH)
        If row IsNot Nothing Then
            ' In mixed documents the debit and credit accounts must differ; Is compares object
            ' references, and throwing here stops the action before any part row is created.
            If row.GLRowsBase.GLHeader.GLDocumentType = eGLDocumentType.eGLMixed Then
                If row.row_CreditChartOfAccounts Is row.row_DebitChartOfAccounts Then
                    Throw New Exception("*Nem lehet ugyan az a tartozik és a követel főkönyvi szám !")
                End If
            End If
            Dim row_1 As GLRowsDivideR = xos.CreateObject(Of GLRowsDivideR)()
            row_1.GLRowsDivideH = row
            row_1.CashType = row.row_CashType
            ' Only normal cash rows carry a chart of accounts; other cash types get none.
            If row.row_CashType = eCashType.eNormal Then
                row_1.ChartOfAccounts = row.row_ChartOfAccounts
            Else
                row_1.ChartOfAccounts = Nothing
            End If
            ' Debit and credit accounts are copied only for mixed documents.
            If row.GLRowsBase.GLHeader.GLDocumentType = eGLDocumentType.eGLMixed Then
                row_1.DebitChartOfAccounts = row.row_DebitChartOfAccounts
                row_1.CreditChartOfAccounts = row.row_CreditChartOfAccounts
            End If
            row_1.AmountHUF = row.row_AmountHUF
            row_1.AmountDEV = row.row_AmountDEV
            row_1.ConnectInfo = row.row_ConnectInfo
            row_1.Customers = row.row_Customers
            row_1.NoteRows = row.row_NoteRow
            row_1.Controlling = row.row_Controlling
            row_1.CostHolder = row.row_CostHolder
            row_1.CostPlace = row.row_CostPlace
            row_1.JobNumberObjects = row.row_JobNumberObjects
            row_1.UniqueObjects = row.row_UniqueObjects
            ' Save marks the new row in the object space but does not commit it; it is committed
            ' together with the view's object space.
            row_1.Save()
            View.Refresh()
            ' After the refresh the editing amounts are reset to AmountDiffDEV and AmountDiffHUF,
            ' so the next part row starts from those values.
            row.row_AmountDEV = row.AmountDiffDEV
            row.row_AmountHUF = row.AmountDiffHUF
        End If
    End Sub
    Private Sub aToTableD_GLRowsDivide_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aToTableD_GLRowsDivide.Execute
        Dim xos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim row_Master As GLRowsDivideH = TryCast(View.SelectedObjects(0), GLRowsDivideH)
        ' The focused row of the nested GLRowsDivideR list editor in the detail view is the one
        ' removed.
        Dim ListEditor As ListPropertyEditor = TryCast(View, DevExpress.ExpressApp.DetailView).FindItem("GLRowsDivideR")
        Dim row As GLRowsDivideR = TryCast(ListEditor.ListView.CurrentObject, GLRowsDivideR)
        ' Nothing happens when no part row is focused; the deletion, like the added rows, is left
        ' uncommitted.
        If row IsNot Nothing Then
            row.Delete()
            View.Refresh()
        End If

    End Sub
End Class
