' Computes cash-desk balances from finalized general-ledger rows. It also recalculates the HUF
' amounts of foreign-currency ledger rows by one of three methods: an average rate, a FIFO rate,
' or a running pool seeded from a yearly opening value, with IsMNB rates as fallback. On
' activation it hides standard XAF commands in specific views, and for the balance detail view it
' stamps the execution time and runs the balance action at once. Every long-running action raises
' InitWork once, DoWork per processed row and FinalWork at the end, so a listener can drive a
' progress indicator. The recalculation actions write through their own UnitOfWork on the view's
' data layer rather than through the view's object space.
Imports System.Data.SqlTypes
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB

Partial Public Class LiquidAssetsBallanceVC
    Inherits ViewController

    ''' <summary>
    ''' Raised before a loop with minimum 1, step 1 and maximum equal to the number of rows or
    ''' groups the loop will visit.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Int64, ByVal _Step As Int64, ByVal _Maximum As Int64)
    Public Event DoWork()
    Public Event FinalWork()
    Public Sub New()
        InitializeComponent()
        ' Registers the actions held in components, so aGetBallanceCassa and the other actions
        ' whose Execute events are handled below take part in the frame.
        RegisterActions(components)
        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        Frame.GetController(Of LiquidAssetsBallanceVC).aGenerateCurrencyRateAverage.Active.SetItemValue("", False)
        Frame.GetController(Of LiquidAssetsBallanceVC).aGenerateCurrencyRateFIFO.Active.SetItemValue("", False)


        ' The cash balance rows are produced only by aGetBallanceCassa, so creating, deleting,
        ' linking, cloning and opening rows from this nested list are all disabled.
        If View.Id = "LiquidAssetsBallanceHeader_LiquidAssetsBallanceRows_ListView_Cassa" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If


        If View.Id = "LiquidAssetsBallanceHeader_DetailView_Cassa" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            ' Only Save and Close is hidden here; the plain Save action of ModificationsController
            ' stays available.
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' Expects the detail view's current object at index 0 of SelectedObjects; a non-header
            ' object gives Nothing and skips the refresh below.
            Dim _currObj As LiquidAssetsBallanceHeader = TryCast(View.SelectedObjects(0), LiquidAssetsBallanceHeader)
            If _currObj IsNot Nothing Then
                ' The execution time comes from the database server through the view's session, so
                ' the balance cut-off does not depend on the client clock.
                _currObj.DateExecution = GeneralFunction.GetSQLTime(_XPObjectSpace.Session)
                ' Committing first persists the new DateExecution before the balance action reads
                ' it, so every opening of this view rebuilds the rows as of the current day.
                _XPObjectSpace.CommitChanges()
                Frame.GetController(Of LiquidAssetsBallanceVC).aGetBallanceCassa.DoExecute()
            End If
        End If

        If View.Id = "LiquidAssetsReturnHeader_LiquidAssetsReturnRows_ListView_Cassa" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If


        ' In the regenerate list of ledger rows only cloning is blocked; the currency-rate actions
        ' remain off from the lines above.
        If View.Id = "GLRows_ListView_Regenerate" Then
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If

    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
        ' Each controller is reactivated under the same "" key, regardless of which view disabled
        ' it, so the next view in this frame starts with the standard commands visible.
        Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
        Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
        Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)

        Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)

        Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Active.SetItemValue("", True)
    End Sub
    Private Sub aGetBallance_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGetBallanceCassa.Execute

        Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currObj As LiquidAssetsBallanceHeader = TryCast(View.SelectedObjects(0), LiquidAssetsBallanceHeader)
        If currObj IsNot Nothing Then

            ' Existing balance rows of the header are marked for deletion first, so running the
            ' action again replaces the rows rather than adding duplicates; deletion and the new
            ' rows are committed together below.
            _XPObjectSpace.Delete(currObj.LiquidAssetsBallanceRows)
            Dim xpQuery = New XPQuery(Of GLRows)(_XPObjectSpace.Session)
            ' The cut-off is the start of the day after the execution day, so the whole execution
            ' day counts. Only finalized, numbered headers count, grouped per company and liquid asset.
            Dim result = From _GLRows In xpQuery
               Where _GLRows.GLHeader.DateExecution < DateAdd(DateInterval.Minute, 1440, currObj.DateExecution.Date) And _GLRows.LiquidAssets IsNot Nothing _
                    And _GLRows.GLHeader.DocumentNumber <> "" And _GLRows.GLHeader.IsEditable = False And _GLRows.GLHeader IsNot Nothing
               Group By _GLRows.GLHeader.CustomersFrom, _GLRows.LiquidAssets Into g = Group
                Select CustomersFrom, LiquidAssets, InAmountHUF = g.Sum(Function(inv) inv.InAmountHUF), _
                OutAmountHUF = g.Sum(Function(inv) inv.OutAmountHUF), _
                InAmountDEV = g.Sum(Function(inv) inv.InAmountDEV), _
                OutAmountDEV = g.Sum(Function(inv) inv.OutAmountDEV)
            ' One new balance row per qualifying group; groups whose liquid asset is of another
            ' type produce nothing.
            Dim stLa As LiquidAssetsBallanceRows
            'Kazki szoveg: Penztarkeszlet
            RaiseEvent InitWork(1, 1, result.Count)
            For Each row In result
                RaiseEvent DoWork()
                ' Only normal, currency and deposit checkout assets are treated as cash-desk
                ' balances; every group still raises DoWork so progress reaches its maximum.
                If row.LiquidAssets.LiquidAssetsType = eLiquidAssetsType.NormalCheckout Or row.LiquidAssets.LiquidAssetsType = eLiquidAssetsType.CurrencyCheckout Or _
                    row.LiquidAssets.LiquidAssetsType = eLiquidAssetsType.DepositCheckout Then
                    stLa = _XPObjectSpace.CreateObject(Of LiquidAssetsBallanceRows)
                    stLa.LiquidAssetsBallanceHeader = currObj
                    stLa.CustomersFrom = row.CustomersFrom
                    stLa.LiquidAssets = row.LiquidAssets
                    ' The balance is the grouped inflow minus outflow, for example 500000 in and
                    ' 120000 out give 380000; the DEV balance on the next line is computed the
                    ' same way in the foreign currency.
                    stLa.BallanceHUF = row.InAmountHUF - row.OutAmountHUF
                    stLa.BallanceDEV = row.InAmountDEV - row.OutAmountDEV
                End If
            Next
            ' A single commit stores the deletions and all new rows together after the loop.
            _XPObjectSpace.CommitChanges()
            RaiseEvent FinalWork()
            ' The refresh reloads the view so the newly committed balance rows appear in the
            ' nested list.
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
        End If

    End Sub

    ''' <summary>
    ''' Recomputes the HUF amounts of every outgoing row of the selected row's liquid asset from
    ''' finalized headers, using the rate GetCurrencyRateAverage returns for each row's execution
    ''' date.
    ''' </summary>
    Private Sub aGenerateCurrencyRateAverage_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateCurrencyRateAverage.Execute

        Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Using nestedUOW As New UnitOfWork(_XPObjectSpace.Session.DataLayer)
        Dim _curr As Double
        Dim aktGL As GLRows
        aktGL = TryCast(View.SelectedObjects(0), GLRows)

        ' InTransaction makes the criteria also consider objects changed but not yet committed in
        ' nestedUOW.
        Dim xCollection As XPCollection(Of GLRows) = _
          New XPCollection(Of GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, nestedUOW, _
          DevExpress.Data.Filtering.CriteriaOperator.Parse("LiquidAssets.Oid=? And OutAmountDEV>0 And GLHeader.IsEditable=False", aktGL.LiquidAssets.Oid))

        Dim locstr As LiquidAssetsBallanceVC.GLRowsToModify_Amount
        Dim locListofstr As New ArrayList
        ' Rows are visited in ascending execution order, so each rate lookup sees earlier rows
        ' already processed in this loop.
        xCollection.Sorting.Add(New SortProperty("GLHeader.DateExecution", SortingDirection.Ascending))

        RaiseEvent InitWork(1, 1, xCollection.Count)
        For Each _currGLRow As GLRows In xCollection
            RaiseEvent DoWork()
            _curr = _currGLRow.LiquidAssets.GetCurrencyRateAverage(nestedUOW, _currGLRow.LiquidAssets, _currGLRow.GLHeader.DateExecution)
            ' locstr is a structure, so Add stores a boxed copy of its current field values and
            ' reusing the same variable for the next row does not alter earlier entries.
            locstr.Oid = _currGLRow.Oid
            ' Amounts are rounded to two decimals with midpoints away from zero; for example 250
            ' DEV at 390.123 gives exactly 97530.75.
            locstr.OutAmountHUF = Math.Round(_currGLRow.OutAmountDEV * _curr, 2, MidpointRounding.AwayFromZero)
            locstr.AmountHUF = Math.Round(_currGLRow.AmountDEV * _curr, 2, MidpointRounding.AwayFromZero)
            locstr.DebitAmountHUF = Math.Round(_currGLRow.DebitAmountDEV * _curr, 2, MidpointRounding.AwayFromZero)
            locListofstr.Add(locstr)
        Next

        'Modositasok vegrehajtasa
        For Each currarray In locListofstr
            ' Unboxes the stored structure; computing every value before writing keeps the rate
            ' lookups from seeing HUF amounts already changed in this run.
            locstr = currarray
            ' Each row is fetched again by its Oid from the same unit of work, so the changes land
            ' on the instance nestedUOW tracks.
            aktGL = nestedUOW.GetObjectByKey(Of GLRows)(locstr.Oid)
            aktGL.OutAmountHUF = locstr.OutAmountHUF
            aktGL.AmountHUF = locstr.AmountHUF
            aktGL.DebitAmountHUF = locstr.DebitAmountHUF
            aktGL.Save()
        Next

        ' FinalWork is raised before the commit, so a listener is notified while the changes are
        ' still pending.
        RaiseEvent FinalWork()
        nestedUOW.CommitChanges()
        End Using
    End Sub
    ''' <summary>
    ''' FIFO variant of the recalculation: it first clears AmountDEVFIFO on every finalized row of
    ''' the asset, then requests a rate for each outgoing row in execution order, passing its
    ''' amount, date and Oid.
    ''' </summary>
    Private Sub aGenerateCurrencyRateFIFO_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateCurrencyRateFIFO.Execute

        Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim nestedUOW As New UnitOfWork(_XPObjectSpace.Session.DataLayer)
        Dim _curr As Double
        Dim aktGL As GLRows
        aktGL = TryCast(View.SelectedObjects(0), GLRows)

        Dim xCollection As XPCollection(Of GLRows) = _
           New XPCollection(Of GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, nestedUOW, _
           DevExpress.Data.Filtering.CriteriaOperator.Parse("LiquidAssets.Oid=? And OutAmountDEV>0 And GLHeader.IsEditable=False", aktGL.LiquidAssets.Oid))

        ' Unlike the outgoing-row collection, this one has no amount condition, so incoming rows
        ' are included in the reset too.
        Dim xCollectionDelete As XPCollection(Of GLRows) = _
          New XPCollection(Of GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, nestedUOW, _
         DevExpress.Data.Filtering.CriteriaOperator.Parse("LiquidAssets.Oid=? And GLHeader.IsEditable=False", aktGL.LiquidAssets.Oid))

        Dim locstr As LiquidAssetsBallanceVC.GLRowsToModify_Amount
        Dim locListofstr As New ArrayList

        'Erteket felszabaditjuk
        For Each currGLR In xCollectionDelete
            ' Zeroing happens in nestedUOW before any rate is requested, and GetCurrencyRateFIFO
            ' receives that same unit of work, so it works on the cleared values.
            currGLR.AmountDEVFIFO = 0
            currGLR.Save()
        Next


        ' Ascending execution order fixes the sequence in which outgoing rows are passed to
        ' GetCurrencyRateFIFO.
        xCollection.Sorting.Add(New SortProperty("GLHeader.DateExecution", SortingDirection.Ascending))
        RaiseEvent InitWork(1, 1, xCollection.Count)
        For Each _currGLRow As GLRows In xCollection
            RaiseEvent DoWork()
            ' Called on the selected row's asset object; the criteria above restrict the
            ' collection to that asset, so it is the same asset the row passes as an argument.
            _curr = aktGL.LiquidAssets.GetCurrencyRateFIFO(nestedUOW, _currGLRow.LiquidAssets, _currGLRow.OutAmountDEV, _currGLRow.GLHeader.DateExecution, _currGLRow.Oid)
            locstr.Oid = _currGLRow.Oid
            locstr.OutAmountHUF = Math.Round(_currGLRow.OutAmountDEV * _curr, 2, MidpointRounding.AwayFromZero)
            locstr.AmountHUF = Math.Round(_currGLRow.AmountDEV * _curr, 2, MidpointRounding.AwayFromZero)
            locstr.DebitAmountHUF = Math.Round(_currGLRow.DebitAmountDEV * _curr, 2, MidpointRounding.AwayFromZero)
            locListofstr.Add(locstr)
        Next

        'Modositasok vegrehajtasa
        For Each currarray In locListofstr
            locstr = currarray
            aktGL = nestedUOW.GetObjectByKey(Of GLRows)(locstr.Oid)
            aktGL.OutAmountHUF = locstr.OutAmountHUF
            aktGL.AmountHUF = locstr.AmountHUF
            aktGL.DebitAmountHUF = locstr.DebitAmountHUF
            aktGL.Save()
        Next
        RaiseEvent FinalWork()
        nestedUOW.CommitChanges()

    End Sub

    ''' <summary>
    ''' Prepares the popup parameter object in a fresh object space, with DateFrom set to the first
    ''' day of the current year.
    ''' </summary>
    Private Sub aGenerateCurrencyRateAverageStart_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aGenerateCurrencyRateAverageStart.CustomizePopupWindowParams
        Dim objectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _LiquidAssetsRegenerateCurrency As LiquidAssetsRegenerateCurrency
        Dim objectTo = TryCast(Me.View.SelectedObjects(0), GLRows)
        _LiquidAssetsRegenerateCurrency = objectSpace.CreateObject(Of LiquidAssetsRegenerateCurrency)()
        _LiquidAssetsRegenerateCurrency.DateFrom = New Date(Year(Now), 1, 1)
        ' The selected row's liquid asset is re-fetched through GetObject, because the parameter
        ' object lives in a different object space from the view.
        _LiquidAssetsRegenerateCurrency.LiquidAssets = objectSpace.GetObject(objectTo.LiquidAssets)
        ' The final True makes the parameter object the root of the popup detail view, so its
        ' DateFrom and LiquidAssets can be edited before execution.
        e.View = Application.CreateDetailView(objectSpace, "LiquidAssetsRegenerateCurrency_DetailView", True, _LiquidAssetsRegenerateCurrency)
    End Sub

    ''' <summary>
    ''' Runs two passes over the asset's finalized rows from DateFrom on. The first prices incoming
    ''' rows at the latest IsMNB rate; the second values outgoing rows from a running HUF/DEV pool
    ''' seeded by the yearly LiquidAssetsRate record.
    ''' </summary>
    Private Sub aGenerateCurrencyRateAverageStart_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGenerateCurrencyRateAverageStart.Execute


        Dim _XPObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim nestedUOW As New UnitOfWork(_XPObjectSpace.Session.DataLayer)
        Dim parameter As LiquidAssetsRegenerateCurrency = TryCast(e.PopupWindow.View.SelectedObjects(0), LiquidAssetsRegenerateCurrency)

        'Nyito egyenleg kiszamitsa
        Dim nyitX As New XPCollection(Of GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, nestedUOW, _
         DevExpress.Data.Filtering.CriteriaOperator.Parse("LiquidAssets.Oid=? and GLHeader.IsEditable=False and GetDate(GLHeader.DateExecution)>=?", parameter.LiquidAssets.Oid, parameter.DateFrom.Date))
        Dim EllenertekDev As Double = 0
        Dim EllenertekHUF As Double = 0
        ' The pool starts from the LiquidAssetsRate of the asset for the year of DateFrom; with no
        ' record it starts at zero, so outgoing rows fall back to the IsMNB rate until incoming
        ' amounts fill it.
        Dim stLIR As LiquidAssetsRate = nestedUOW.FindObject(Of LiquidAssetsRate)(CriteriaOperator.Parse("LiquidAssets.oid=? and GetYear(DateExecution)=?", parameter.LiquidAssets.Oid, parameter.DateFrom.Date.Year))
        If Not stLIR Is Nothing Then
            EllenertekDev = stLIR.AmountDEV
            EllenertekHUF = stLIR.AmountHUF
        End If

        nyitX.Sorting.Add(New SortProperty("GetDate(GLHeader.DateExecution)", SortingDirection.Ascending))
        ' Within a day, larger incoming amounts come first, so a day's inflows are ordered ahead
        ' of its outflows.
        nyitX.Sorting.Add(New SortProperty("InAmountDEV", SortingDirection.Descending))
        RaiseEvent InitWork(1, 1, nyitX.Count)
        For Each aGL As GLRows In nyitX
            RaiseEvent DoWork()
            'nyitoegyenleg
            If aGL.InAmountDEV > 0 Then
                ' Rates are read through the view's session rather than nestedUOW; sorting by
                ' DateValid descending makes the first match the latest rate valid on the
                ' execution day.
                Dim xcollMNB As New XPCollection(Of CurrencyRate)(_XPObjectSpace.Session, CriteriaOperator.Parse("CurrencyName.ShortName=? and IsMNB=True and GetDate(DateValid)<=?", parameter.LiquidAssets.CurrencyName.ShortName, aGL.GLHeader.DateExecution.Date))
                xcollMNB.Sorting.Add(New SortProperty("DateValid", SortingDirection.Descending))
                If xcollMNB.Count > 0 Then
                    For Each _currencyRate As CurrencyRate In xcollMNB
                        If _currencyRate.DateValid.Date <= aGL.GLHeader.DateExecution.Date Then
                            aGL.InAmountHUF = Math.Round(_currencyRate.RateAverage * aGL.InAmountDEV, 2, MidpointRounding.AwayFromZero)
                            ' For an incoming row the total HUF amount equals the HUF inflow.
                            aGL.AmountHUF = aGL.InAmountHUF
                            Exit For
                        End If
                    Next
                End If
            End If
        Next
        RaiseEvent FinalWork()
        ' The first pass is committed before the second collection is built, so the pool below
        ' adds the updated incoming HUF amounts.
        nestedUOW.CommitChanges()



        Dim xCollection As XPCollection(Of GLRows) = _
            New XPCollection(Of GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, nestedUOW, _
            DevExpress.Data.Filtering.CriteriaOperator.Parse("LiquidAssets.Oid=? and GLHeader.IsEditable=False and GetDate(GLHeader.DateExecution)>=?", parameter.LiquidAssets.Oid, parameter.DateFrom.Date))

        xCollection.Sorting.Add(New SortProperty("GetDate(GLHeader.DateExecution)", SortingDirection.Ascending))
        xCollection.Sorting.Add(New SortProperty("InAmountDEV", SortingDirection.Descending))
        ' Same-day order is inflows first (largest first), then outflows from smallest to largest.
        xCollection.Sorting.Add(New SortProperty("OutAmountDEV", SortingDirection.Ascending))

        RaiseEvent InitWork(1, 1, xCollection.Count)
        For Each aGL In xCollection
            RaiseEvent DoWork()

            If aGL.OutAmountDEV > 0 Then


                If EllenertekDev <> 0 Then
                    ' Outgoing value uses the pool's average: with 1000 DEV worth 390000 HUF, 200
                    ' DEV out gives 200 × 390 = 78000 HUF, and the pool drops to 800 DEV and
                    ' 312000 HUF.
                    aGL.OutAmountHUF = Math.Round(aGL.OutAmountDEV * (EllenertekHUF / EllenertekDev), 2, MidpointRounding.AwayFromZero)
                    aGL.AmountHUF = aGL.OutAmountHUF
                    aGL.Save()
                    ' Each row is committed on its own, and ReconfigurePCI runs only for rows with
                    ' a partner type set, after the new HUF amount is stored.
                    nestedUOW.CommitChanges()
                    If aGL.PartnerType <> ePartnerType.eNotSet Then
                        GLFunctions.ReconfigurePCI(nestedUOW, aGL.GLHeader.CustomersFrom, aGL.Customer, aGL.PartnerType, aGL.ConnectInfo)
                        nestedUOW.CommitChanges()
                    End If
                Else
                    'ha nem volt ellenertek akkor az pici van
                    Dim _currencyRate As CurrencyRate
                    ' The fallback applies when the DEV pool is zero, pricing the outflow at the
                    ' latest IsMNB average rate valid on the row's date.
                    Dim xcollMNB2 As New XPCollection(Of CurrencyRate)(_XPObjectSpace.Session, CriteriaOperator.Parse("CurrencyName.ShortName=? and IsMNB=True and GetDate(DateValid)<=?", parameter.LiquidAssets.CurrencyName.ShortName, aGL.GLHeader.DateExecution.Date))
                    xcollMNB2.Sorting.Add(New SortProperty("DateValid", SortingDirection.Descending))
                    If xcollMNB2.Count > 0 Then
                        For Each _currencyRate In xcollMNB2
                            If _currencyRate.DateValid.Date <= aGL.GLHeader.DateExecution.Date Then
                                aGL.OutAmountHUF = Math.Round(_currencyRate.RateAverage * aGL.OutAmountDEV, 2, MidpointRounding.AwayFromZero)
                                aGL.AmountHUF = aGL.OutAmountHUF
                                aGL.Save()
                                nestedUOW.CommitChanges()
                                If aGL.PartnerType <> ePartnerType.eNotSet Then
                                    GLFunctions.ReconfigurePCI(nestedUOW, aGL.GLHeader.CustomersFrom, aGL.Customer, aGL.PartnerType, aGL.ConnectInfo)
                                    nestedUOW.CommitChanges()
                                End If
                                Exit For
                            End If

                        Next
                    End If
                End If
                ' The pool is reduced by the rounded outflow and clamped at zero, so an outflow
                ' larger than the pool empties it instead of making it negative.
                EllenertekDev -= Math.Round(aGL.OutAmountDEV, 2, MidpointRounding.AwayFromZero)
                EllenertekHUF -= Math.Round(aGL.OutAmountHUF, 2, MidpointRounding.AwayFromZero)
                If EllenertekDev < 0 Then EllenertekDev = 0
                If EllenertekHUF < 0 Then EllenertekHUF = 0
            Else
                ' Rows with no positive outflow add their rounded inflow, including the HUF amount
                ' set in the first pass, to the pool.
                EllenertekDev += Math.Round(aGL.InAmountDEV, 2, MidpointRounding.AwayFromZero)
                EllenertekHUF += Math.Round(aGL.InAmountHUF, 2, MidpointRounding.AwayFromZero)
            End If
        Next
        nestedUOW.CommitChanges()
        RaiseEvent FinalWork()


    End Sub

    ''' <summary>
    ''' Carries the computed HUF amounts of one ledger row, keyed by Oid, from the calculation loop
    ''' to the update loop.
    ''' </summary>
    Public Structure GLRowsToModify_Amount
        Public Oid As Guid
        Public OutAmountHUF As Double
        Public AmountHUF As Double
        Public DebitAmountHUF As Double
    End Structure
End Class
