' Two popup actions on selected GL card PCI rows either generate or remove open/close PCI records
' for a closing year. Each action's customize handler builds the parameter popup, and its execute
' handler reads the popup's choices and, for each selected row, calls into the GLAccountsVC
' controller of the same frame. Progress is reported through InitWork, then one DoWork per row,
' then FinalWork.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Xpo
Partial Public Class GLCardVC
    Inherits ViewController

    Public Delegate Sub DoWorkEventHandler()
    Public Delegate Sub FinalWorkEventHandler()
    ''' <summary>
    ''' The execute handlers pass minimum 1, step 1 and the selected row count as maximum.
    ''' </summary>
    Public Delegate Sub InitWorkEventHandler(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)


    Private Sub aGenerateOpenClosePCIRecord_GLCards_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aGenerateOpenClosePCIRecord_GLCards.CustomizePopupWindowParams

        ' The popup gets its own new object space, so its parameter object is kept apart from the
        ' view's object space.
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim dv As GLAccountsOpenClosePCIPopup = os.CreateObject(Of GLAccountsOpenClosePCIPopup)()

        e.View = Application.CreateDetailView(os, "GLAccountsOpenClosePCIPopup_DetailView", True, dv)


    End Sub

    Private Sub aGenerateOpenClosePCIRecord_GLCards_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGenerateOpenClosePCIRecord_GLCards.Execute


        ' Only the popup's first selected object is read, and its YearClose applies to every
        ' selected row.
        Dim dvp As GLAccountsOpenClosePCIPopup = TryCast(e.PopupWindow.View.SelectedObjects(0), GLAccountsOpenClosePCIPopup)

        Dim xs As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' A single UnitOfWork on the view's data layer is passed to every per-row call and
        ' disposed at End Using.
        Using om As UnitOfWork = New UnitOfWork(xs.Session.DataLayer)

        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)

        ' With 5 selected rows, InitWork gets (1, 1, 5) and DoWork fires five times, each time
        ' before that row's call.
        For Each ri As GLCardsRowsPCI In View.SelectedObjects
            RaiseEvent DoWork()
            Frame.GetController(Of GLAccountsVC).MakeOpenClosePCI(om, ri.GLCardsHeader.CustomersFrom, ri.Customers, ri.PartnerType, ri.ConnectInfo, dvp.YearClose, dvp.GLRowsTypeSelect)
        Next
        End Using
        ' FinalWork is raised only after the unit of work has been disposed.
        RaiseEvent FinalWork()
    End Sub

    Private Sub aGenerateOpenClosePCIRecord_Storno_GLCards_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aGenerateOpenClosePCIRecord_Storno_GLCards.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim dv As GLAccountsOpenClosePCIPopup = os.CreateObject(Of GLAccountsOpenClosePCIPopup)()

        e.View = Application.CreateDetailView(os, "GLAccountsOpenClosePCIPopup_DetailView", True, dv)
    End Sub

    Private Sub aGenerateOpenClosePCIRecord_Storno_GLCards_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGenerateOpenClosePCIRecord_Storno_GLCards.Execute

        Dim dvp As GLAccountsOpenClosePCIPopup = TryCast(e.PopupWindow.View.SelectedObjects(0), GLAccountsOpenClosePCIPopup)

        Dim xs As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Using om As UnitOfWork = New UnitOfWork(xs.Session.DataLayer)

        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)

        For Each ri As GLCardsRowsPCI In View.SelectedObjects
            RaiseEvent DoWork()
            ' The storno path passes the same row values but no row type selection.
            Frame.GetController(Of GLAccountsVC).RemoveOpenClosePCI(om, ri.GLCardsHeader.CustomersFrom, ri.Customers, ri.PartnerType, ri.ConnectInfo, dvp.YearClose)
        Next
        End Using
        RaiseEvent FinalWork()

    End Sub
End Class
