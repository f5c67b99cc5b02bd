' A DevExpress XAF view controller that switches on five actions only in the PCIDetail list view
' and handles them. The actions open the GL document behind the selected row, show attachments or
' registry entries for its customers, rerun the PCI reconfiguration, and set a new second-currency
' rate on the linked GL row. Each handler starts from the first selected object of the current
' view. Reconfiguration runs in its own UnitOfWork on the view's data layer. The currency change
' needs its popup built first and applied in the Execute handler.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base

Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule

Partial Public Class PCIDetailVC
    Inherits ViewController

    Public Sub New()
        InitializeComponent()
        ' Registers the designer-created actions held in components with this controller.
        Me.RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' All five actions are first switched off under the empty key, so they stay hidden in any
        ' view other than PCIDetail_ListView; the block below turns them back on only for that
        ' view.
        Frame.GetController(Of PCIDetailVC).aOpenObjectPCIDetail.Active.SetItemValue("", False)
        Frame.GetController(Of PCIDetailVC).aViewAttachmentsPCIDetail.Active.SetItemValue("", False)
        Frame.GetController(Of PCIDetailVC).aViewRegistryPCIDetail.Active.SetItemValue("", False)
        Frame.GetController(Of PCIDetailVC).aPCICheckDetail.Active.SetItemValue("", False)
        Frame.GetController(Of PCIDetailVC).aChangeCurrencyRatePCIDetail.Active.SetItemValue("", False)

        If (View.Id = "PCIDetail_ListView") Then
            Frame.GetController(Of PCIDetailVC).aOpenObjectPCIDetail.Active.SetItemValue("", True)
            Frame.GetController(Of PCIDetailVC).aViewAttachmentsPCIDetail.Active.SetItemValue("", True)
            Frame.GetController(Of PCIDetailVC).aViewRegistryPCIDetail.Active.SetItemValue("", True)
            Frame.GetController(Of PCIDetailVC).aPCICheckDetail.Active.SetItemValue("", True)
            Frame.GetController(Of PCIDetailVC).aChangeCurrencyRatePCIDetail.Active.SetItemValue("", True)
            ' RefreshAction is switched on under the same key in the list view but is never
            ' switched off here.
            Frame.GetController(Of RefreshController).RefreshAction.Active.SetItemValue("", True)
        End If

    End Sub

    Private Sub aViewAttachmentsPCIDetail_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewAttachmentsPCIDetail.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' TryCast gives Nothing when the first selected object is not a PCIDetail, and the call is
        ' then skipped.
        Dim currentgl As PCIDetail = TryCast(Me.View.SelectedObjects(0), PCIDetail)
        If (currentgl IsNot Nothing) Then
            ' Passes the row's CustomersFrom, Customers and ConnectInfo, followed by an empty
            ' string and Nothing, to ViewAttachments.
            ViewAttachments.ViewAttachments(os, Me.Frame, currentgl.CustomersFrom, currentgl.Customers _
                               , currentgl.ConnectInfo, "", Nothing)
        End If

    End Sub

    Private Sub aViewRegistryPCIDetail_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewRegistryPCIDetail.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim currentgl As PCIDetail = TryCast(Me.View.SelectedObjects(0), PCIDetail)
        If (currentgl IsNot Nothing) Then
            ' Unlike the attachments handler, this also passes the Application and the event
            ' arguments to ViewRegistry.
            ViewRegistry.ViewRegistry(os, Me.Application, e, currentgl.CustomersFrom, currentgl.Customers _
                            , currentgl.ConnectInfo)
        End If


    End Sub

    Private Sub aOpenObjectPCIDetail_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOpenObjectPCIDetail.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' The header opens in a new object space, apart from the list's, and GetObject loads it
        ' there so the detail view edits its own copy.
        Dim currentos As XPObjectSpace = CType(Me.Application.CreateObjectSpace, XPObjectSpace)
        Dim currentgl As PCIDetail = TryCast(Me.View.SelectedObjects(0), PCIDetail)

        If currentgl IsNot Nothing Then
            If currentgl.GLRows IsNot Nothing Then
                ' Each header type maps to a detail view of the same name; for example, a GLBank
                ' header opens GLBank_DetailView. If no type matches, CreatedView stays unset and
                ' nothing opens.
                If TypeOf (currentgl.GLRows.GLHeader) Is GLAccounts Then
                    e.ShowViewParameters.CreatedView = Application.CreateDetailView(currentos, "GLAccounts_DetailView", True, currentos.GetObject(TryCast(currentgl.GLRows.GLHeader, GLAccounts)))
                End If
                If TypeOf (currentgl.GLRows.GLHeader) Is GLCassa Then
                    e.ShowViewParameters.CreatedView = Application.CreateDetailView(currentos, "GLCassa_DetailView", True, currentos.GetObject(TryCast(currentgl.GLRows.GLHeader, GLCassa)))
                End If
                If TypeOf (currentgl.GLRows.GLHeader) Is GLBank Then
                    e.ShowViewParameters.CreatedView = Application.CreateDetailView(currentos, "GLBank_DetailView", True, currentos.GetObject(TryCast(currentgl.GLRows.GLHeader, GLBank)))
                End If
                If TypeOf (currentgl.GLRows.GLHeader) Is GLCompensation Then
                    e.ShowViewParameters.CreatedView = Application.CreateDetailView(currentos, "GLCompensation_DetailView", True, currentos.GetObject(TryCast(currentgl.GLRows.GLHeader, GLCompensation)))
                End If
                If TypeOf (currentgl.GLRows.GLHeader) Is GLMixed Then
                    e.ShowViewParameters.CreatedView = Application.CreateDetailView(currentos, "GLMixed_DetailView", True, currentos.GetObject(TryCast(currentgl.GLRows.GLHeader, GLMixed)))
                End If
            End If
        End If


    End Sub

    Private Sub aPCICheckDetail_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPCICheckDetail.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' The reconfiguration works in this separate UnitOfWork on the view's data layer, which is
        ' disposed at the end even when no row was selected.
        Dim currentuow As New UnitOfWork(os.Session.DataLayer)
        ' Checking Count first makes an empty selection yield Nothing instead of indexing into it.
        Dim currentgl As PCIDetail = If(Me.View.SelectedObjects.Count > 0, TryCast(Me.View.SelectedObjects(0), PCIDetail), Nothing)
        If (currentgl IsNot Nothing) Then
            GLFunctions.ReconfigurePCI(currentuow, currentgl.CustomersFrom, currentgl.Customers, currentgl.PartnerType, currentgl.ConnectInfo)
            ' Refreshes only when the refresh action is enabled, so the list shows the
            ' reconfigured data.
            If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
                Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
            End If
        End If
        currentuow.Dispose()
    End Sub

    Private Sub aChangeCurrencyRatePCIDetail_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aChangeCurrencyRatePCIDetail.CustomizePopupWindowParams
        ' The popup object lives in a fresh object space. Its rate starts from the row's
        ' CurrencyRate2 when a GL row is linked; otherwise it keeps its default.
        Dim os As XPObjectSpace = CType(Me.Application.CreateObjectSpace, XPObjectSpace)
        Dim osview As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        Dim currentview As PCIDetail = TryCast(Me.View.SelectedObjects(0), PCIDetail)
        Dim currentobj As CurrencyRatePopup = os.CreateObject(Of CurrencyRatePopup)()
        If currentview IsNot Nothing Then
            If currentview.GLRows IsNot Nothing Then
                currentobj.CurrencyRate = currentview.GLRows.CurrencyRate2
            End If
        End If
        ' The popup detail view is created with isRoot False over the prefilled popup object.
        e.View = Application.CreateDetailView(os, "CurrencyRatePopup_DetailView", False, currentobj)
    End Sub

    Private Sub aChangeCurrencyRatePCIDetail_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aChangeCurrencyRatePCIDetail.Execute
        Dim osview As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim currentuow As New UnitOfWork(osview.Session.DataLayer)
        ' The rate entered in the popup is read from its first selected object.
        Dim currentobj As CurrencyRatePopup = CType(e.PopupWindow.View.SelectedObjects(0), CurrencyRatePopup)
        Dim currentview As PCIDetail = TryCast(Me.View.SelectedObjects(0), PCIDetail)
        Dim currentrow As GLRows
        Dim currencyrate As Double = currentobj.CurrencyRate
        If currentview IsNot Nothing Then
            If currentview.GLRows IsNot Nothing Then
                currentrow = currentview.GLRows
                ' Both amounts are converted and rounded to two decimals, with halves away from
                ' zero; for example, 0.25 at rate 0.5 gives 0.125, which becomes 0.13.
                currentrow.InAmountDEV2 = Math.Round(currentrow.InAmountDEV * currencyrate, 2, MidpointRounding.AwayFromZero)
                currentrow.OutAmountDEV2 = Math.Round(currentrow.OutAmountDEV * currencyrate, 2, MidpointRounding.AwayFromZero)
                currentrow.CurrencyRate2 = currencyrate
                ' The view's changes are committed before reconfiguring, because the separate
                ' UnitOfWork reads from the data layer and would otherwise not see the new amounts
                ' and rate.
                osview.CommitChanges()
                If currentrow.GLHeader IsNot Nothing Then
                    ' Unlike the check action, the customers come from the GL header and the other
                    ' values from the GL row, not from the PCIDetail.
                    GLFunctions.ReconfigurePCI(currentuow, currentrow.GLHeader.CustomersFrom, currentrow.Customer, currentrow.PartnerType, currentrow.ConnectInfo)
                End If
            End If
        End If
        currentuow.Dispose()


    End Sub

End Class
