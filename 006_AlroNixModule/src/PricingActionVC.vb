' Adds pricing actions to header and row views. The first builds a header's rows from the products
' matching its criterion. The second applies a percentage discount and an additional-discount flag
' to the selected rows through a popup. The third opens a StorageMoveInfo detail view for a
' selected row's product. The two bulk actions report progress through InitWork, DoWork and
' FinalWork: InitWork is raised once to set the range, DoWork once per item and FinalWork at the
' end.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.DXErrorProvider

Partial Public Class PricingActionVC
    Inherits ViewController
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor, so the components and actions are set up before
        ' the controller is added to the container.
        MyClass.New()
        Container.Add(Me)
    End Sub
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
    End Sub


    Private Sub aGeneratePricingAction_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aGeneratePricingAction.Execute
        Dim ObjSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The view's edits are saved first, so that uW reads a new header and its current criterion.
        ObjSpace.CommitChanges()
        ' A separate UnitOfWork on the same data layer keeps the bulk inserts out of the view's
        ' object space.
        Using uW As UnitOfWork = New UnitOfWork(ObjSpace.Session.DataLayer)

        ' Only the first selected object is used, and it is reloaded by Oid into the UnitOfWork.
        Dim CurPricingActionHeader As PricingActionHeader = uW.GetObjectByKey(Of PricingActionHeader)(TryCast(View.SelectedObjects(0), PricingActionHeader).Oid)
        Dim newPricingActionRows As PricingActionRows
        Dim _Counter As Long = 0

        ' The header's existing rows are deleted first, so running the action again replaces the
        ' rows rather than duplicating them.
        uW.Delete(CurPricingActionHeader.PricingActionRows)

        Dim Prods As XPCollection(Of Products) = New XPCollection(Of Products)(uW)
        ' The header's Criterion string is parsed against this session to filter the products, and
        ' each matching product gets exactly one row.
        Prods.Criteria = XpoObjectInCriteriaProcessingHelper.ParseCriteria(uW, CurPricingActionHeader.Criterion)

        RaiseEvent InitWork(1, 1, Prods.Count)
        For Each Prod As Products In Prods
            RaiseEvent DoWork()
            newPricingActionRows = New PricingActionRows(uW)
            newPricingActionRows.PricingActionHeader = CurPricingActionHeader
            newPricingActionRows.Products = Prod
            ' New rows cover quantities 1 to 999999, start without additional discount and copy
            ' the product's current output list prices.
            newPricingActionRows.QTT_From = 1
            newPricingActionRows.QTT_To = 999999
            newPricingActionRows.IsAdditionalDiscount = False
            newPricingActionRows.ListPriceHUF = Prod.ListPriceOutHUF
            newPricingActionRows.ListPriceDEV = Prod.ListPriceOutDEV

            _Counter += 1
            ' Commits in batches of 1000. With 2500 products, commits happen after rows 1000 and
            ' 2000, and the commit after the loop writes the last 500.
            If (_Counter Mod 1000) = 0 Then uW.CommitChanges()
        Next
        uW.CommitChanges()
        RaiseEvent FinalWork()
        End Using

        ' The view's object space did not make these changes, so the view is refreshed to show the
        ' new rows.
        Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
    End Sub


    Private Sub aSetPricingActionGroups_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aSetPricingActionGroups.CustomizePopupWindowParams
        ' The popup gets its own object space, so its parameter object never enters the view's
        ' space.
        Dim ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim pObj As PricingActionRowsSet_PopUp = ObjectSpace.CreateObject(Of PricingActionRowsSet_PopUp)

        e.View = Application.CreateDetailView(ObjectSpace, "PricingActionRowsSet_PopUp_DetailView", False, pObj)
    End Sub
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()
    Private Sub aSetPricingActionGroups_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aSetPricingActionGroups.Execute
        Try
            Dim ObjectSpace As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _PricingActionRowsSet As PricingActionRowsSet_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), PricingActionRowsSet_PopUp)
            If _PricingActionRowsSet Is Nothing Then Throw New System.Exception("*Nem várt hiba történt, a folyamat megszakadt!")


            Dim _ListPriceHUFPercent As Double = _PricingActionRowsSet.ListPriceHUFPercent
            Dim _ListPriceHUFPercent_Change As Boolean = _PricingActionRowsSet.ListPriceHUFPercent_Change
            Dim _IsAdditionalDiscount As Boolean = _PricingActionRowsSet.IsAdditionalDiscount
            Dim _IsAdditionalDiscount_Change As Boolean = _PricingActionRowsSet.IsAdditionalDiscount_Change

            RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
            ' Each selected object is cast to PricingActionRows, so a selected object of another
            ' type throws and ends in the Catch.
            For Each CurObj As PricingActionRows In View.SelectedObjects
                ' When a percent change is requested, a percent of 0 restores the product's
                ' prices. Any other value lowers both the HUF and DEV prices by that same percent,
                ' for example 2000 at 15 gives 2000 - 300 = 1700.
                If _ListPriceHUFPercent_Change Then
                    If _ListPriceHUFPercent = 0 Then
                        CurObj.ListPriceHUF = CurObj.Products.ListPriceOutHUF
                        CurObj.ListPriceDEV = CurObj.Products.ListPriceOutDEV
                    Else
                        CurObj.ListPriceHUF = CurObj.Products.ListPriceOutHUF - CurObj.Products.ListPriceOutHUF * (_ListPriceHUFPercent / 100)
                        CurObj.ListPriceDEV = CurObj.Products.ListPriceOutDEV - CurObj.Products.ListPriceOutDEV * (_ListPriceHUFPercent / 100)
                    End If
                End If

                ' The flag is written only when its change box is set, so otherwise each row keeps
                ' its own flag.
                If _IsAdditionalDiscount_Change Then CurObj.IsAdditionalDiscount = _IsAdditionalDiscount

                RaiseEvent DoWork()
            Next
            RaiseEvent FinalWork()
            ' Edits go to the view's object space and are saved only after every selected row has
            ' been updated.
            ObjectSpace.CommitChanges()
        Catch ex As System.Exception
            ' Any error is shown, nothing is committed and the changes are rolled back.
            View.ObjectSpace.Rollback()
            MsgBox(ex.Message)
        End Try
    End Sub


    Private Sub aViewStorageMoveInfo_PricingActionRows_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewStorageMoveInfo_PricingActionRows.Execute
        Dim ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)

        Dim _PricingActionRows As PricingActionRows = TryCast(View.SelectedObjects(0), PricingActionRows)
        ' If the first selection is not a row, nothing opens.
        If _PricingActionRows Is Nothing Then Exit Sub

        Dim _StorageMoveInfo As StorageMoveInfo = ObjectSpace.CreateObject(Of StorageMoveInfo)()
        ' The product is fetched into the new object space, so the StorageMoveInfo refers to an
        ' object from its own space.
        _StorageMoveInfo.Products = ObjectSpace.GetObject(_PricingActionRows.Products)

        e.ShowViewParameters.CreatedView = Application.CreateDetailView(ObjectSpace, "StorageMoveInfo_DetailView", False, _StorageMoveInfo)
    End Sub
End Class
