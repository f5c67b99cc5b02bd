' Adds two detail-view actions that fill a ProductsGant record with Gantt rows and bars, and on
' the gantt list view switches off the standard delete, link/unlink, new and clone commands. Both
' actions first find the distinct customer/product pairs among invoice rows that are finalized,
' not storno, numbered, and issued from the gantt's CustomersFrom. For each pair they collect
' invoiced, order-arrive, reported and ordered bars from four separate queries. The generate
' action wipes the gantt's existing rows and bars through its own unit of work and rebuilds them,
' while the update action looks up each row and bar and adds only the missing ones. Both work in
' the view's XPObjectSpace, commit once at the end, roll back on any exception, and report
' progress through the InitWork, DoWork and FinalWork events in that order.
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Data.Filtering

Public Class ProductsGant_VC
    Inherits ViewController

    ''' <summary>
    ''' Designer constructor: it runs the parameterless constructor so the actions get built and
    ''' registered, then adds the controller to the given container so it is disposed with it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.aProductsGant_GerenrateProductsGantRows = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        Me.aProductsGant_UpdateProductsGantRows = New DevExpress.ExpressApp.Actions.SimpleAction(components)
        '
        'aProductsGant_GerenrateProductsGantRows
        '
        Me.aProductsGant_GerenrateProductsGantRows.Caption = "aProductsGant_GerenrateProductsGantRows"
        Me.aProductsGant_GerenrateProductsGantRows.Category = "ObjectsCreation"
        Me.aProductsGant_GerenrateProductsGantRows.ConfirmationMessage = "Biztos benne, hogy eldobja a Gant diagram jelenlegi tartalmát és újra felépíti?"
        Me.aProductsGant_GerenrateProductsGantRows.Id = "aProductsGant_GerenrateProductsGantRows"
        Me.aProductsGant_GerenrateProductsGantRows.ImageName = Nothing
        Me.aProductsGant_GerenrateProductsGantRows.Shortcut = Nothing
        Me.aProductsGant_GerenrateProductsGantRows.Tag = Nothing
        Me.aProductsGant_GerenrateProductsGantRows.TargetObjectsCriteria = Nothing
        Me.aProductsGant_GerenrateProductsGantRows.TargetObjectType = GetType(AlroNix.[Module].ProductsGant)
        Me.aProductsGant_GerenrateProductsGantRows.TargetViewId = Nothing
        Me.aProductsGant_GerenrateProductsGantRows.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aProductsGant_GerenrateProductsGantRows.ToolTip = Nothing
        Me.aProductsGant_GerenrateProductsGantRows.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aProductsGant_UpdateProductsGantRows
        '
        Me.aProductsGant_UpdateProductsGantRows.Caption = "aProductsGant_UpdateProductsGantRows"
        Me.aProductsGant_UpdateProductsGantRows.Category = "ObjectsCreation"
        Me.aProductsGant_UpdateProductsGantRows.ConfirmationMessage = Nothing
        Me.aProductsGant_UpdateProductsGantRows.Id = "aProductsGant_UpdateProductsGantRows"
        Me.aProductsGant_UpdateProductsGantRows.ImageName = Nothing
        Me.aProductsGant_UpdateProductsGantRows.Shortcut = Nothing
        Me.aProductsGant_UpdateProductsGantRows.Tag = Nothing
        Me.aProductsGant_UpdateProductsGantRows.TargetObjectsCriteria = Nothing
        Me.aProductsGant_UpdateProductsGantRows.TargetObjectType = GetType(AlroNix.[Module].ProductsGant)
        Me.aProductsGant_UpdateProductsGantRows.TargetViewId = Nothing
        Me.aProductsGant_UpdateProductsGantRows.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aProductsGant_UpdateProductsGantRows.ToolTip = Nothing
        Me.aProductsGant_UpdateProductsGantRows.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub
    ''' <summary>
    ''' Rebuilds the selected gantt from scratch; its confirmation message is shown before Execute
    ''' runs.
    ''' </summary>
    Friend WithEvents aProductsGant_GerenrateProductsGantRows As DevExpress.ExpressApp.Actions.SimpleAction
    ''' <summary>
    ''' Adds missing rows and bars to the selected gantt without deleting anything, and asks for no
    ''' confirmation.
    ''' </summary>
    Friend WithEvents aProductsGant_UpdateProductsGantRows As DevExpress.ExpressApp.Actions.SimpleAction

    ''' <summary>
    ''' InitializeComponent must run before RegisterActions, because the actions are created there
    ''' and added to components, which RegisterActions then hands to the framework.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Progress events for a listener: InitWork is raised once with a range from 1 to the number of
    ''' customer/product pairs in steps of 1, DoWork once per pair, and FinalWork from the Finally
    ''' block after commit or rollback.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Int64, ByVal _Step As Int64, ByVal _Maximum As Int64)
    Public Event DoWork()
    Public Event FinalWork()

    ''' <summary>
    ''' Only the view with Id ProductsGant_ListView is affected here; the actions themselves target
    ''' detail views.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        If Me.View.Id = "ProductsGant_ListView" Then
            ' Each controller's Active list gets an entry under the empty-string key set to False;
            ' OnDeactivated sets the same key back to True, so the keys must stay identical or the
            ' controllers stay disabled after leaving the view.
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)().Active.SetItemValue("", False)
        End If
    End Sub
    ''' <summary>
    ''' Mirrors OnActivated with the same view Id check, so commands switched off for the list view
    ''' are switched on again when the controller leaves it.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If Me.View.Id = "ProductsGant_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)().Active.SetItemValue("", True)
        End If
    End Sub

    ''' <summary>
    ''' Rebuild path: deletes this gantt's rows and bars, then creates one ProductsGantRows per
    ''' customer/product pair plus its bars. The action targets ProductsGant detail views, so
    ''' SelectedObjects(0) is the gantt shown, and the view's object space is assumed to be an
    ''' XPObjectSpace.
    ''' </summary>
    Private Sub aProductsGant_GerenrateProductsGantRows_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aProductsGant_GerenrateProductsGantRows.Execute
        Dim _XPObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' Deletion runs in a separate UnitOfWork on the same data layer and is committed right
        ' away, so the old rows and bars are gone from the database even if the rebuild below
        ' fails and the object space is rolled back.
        Dim _UOW As UnitOfWork = New UnitOfWork(_XPObjectSpace.Session.DataLayer)
        Dim _ProductsGant As ProductsGant = TryCast(Me.View.SelectedObjects(0), ProductsGant)
        Dim _XPCProductsGantRows As XPCollection(Of ProductsGantRows) = New XPCollection(Of ProductsGantRows)(_UOW, CriteriaOperator.Parse("ProductsGant.Oid=?", _ProductsGant.Oid))
        If _XPCProductsGantRows.Count > 0 Then
            ' Bars are reached through their row's gantt and are only loaded and deleted when at
            ' least one row exists; rows and bars go out in the same commit.
            Dim _XPCProductsGantRowsBar As XPCollection(Of ProductsGantRowsBar) = New XPCollection(Of ProductsGantRowsBar)(_UOW, CriteriaOperator.Parse("ProductsGantRows.ProductsGant.Oid=?", _ProductsGant.Oid))
            _UOW.Delete(_XPCProductsGantRows)
            _UOW.Delete(_XPCProductsGantRowsBar)
            _UOW.CommitChanges()
        End If
        ' The unit of work is disposed before building starts; every new object below is created
        ' in the view's session instead.
        _UOW.Dispose()
        Dim _XPQInvoiceRows As New XPQuery(Of InvoiceRows)(_XPObjectSpace.Session)

        ' Collects distinct customer/product pairs from invoice rows that have an order row with a
        ' product and whose header is not storno, has a non-empty document number, is no longer
        ' editable and was issued from the gantt's CustomersFrom. The grouping only supplies the
        ' keys; the group itself is not used.
        Dim _JoinedSPROC = From _InvoiceRowsXPQ In _XPQInvoiceRows
                           Where _
                               (_InvoiceRowsXPQ.OrderInRows IsNot Nothing) And _
                               (_InvoiceRowsXPQ.OrderInRows.Products IsNot Nothing) And _
                                _InvoiceRowsXPQ.InvoiceHeader.IsStorno = False And _
                                String.IsNullOrEmpty(_InvoiceRowsXPQ.InvoiceHeader.DocumentNumber) = False And _
                               (_InvoiceRowsXPQ.InvoiceHeader IsNot Nothing) And _
                                _InvoiceRowsXPQ.InvoiceHeader.IsEditable = False And _
                                _InvoiceRowsXPQ.InvoiceHeader.CustomersFrom.Oid = _ProductsGant.CustomersFrom.Oid _
                           Group By Customers = _InvoiceRowsXPQ.InvoiceHeader.Customers, Products = _InvoiceRowsXPQ.OrderInRows.Products Into g = Group _
                           Select Customers, Products


        ' Count runs the query once to size the progress range, and the For Each below runs it
        ' again.
        RaiseEvent InitWork(1, 1, _JoinedSPROC.Count)
        Try
            For Each _JoinedSPROC_ElementName In _JoinedSPROC
                RaiseEvent DoWork()
                ' One row per pair, with both rotation values reset to 0.
                Dim _ProductsGantRows As ProductsGantRows = New ProductsGantRows(_XPObjectSpace.Session)
                With _ProductsGantRows
                    .ProductsGant = _ProductsGant
                    .Customers = _JoinedSPROC_ElementName.Customers
                    .Products = _JoinedSPROC_ElementName.Products
                    .CalculatedRotation = 0
                    .ManualRotation = 0
                End With
                'Számlák betöltése
                Dim _XPCInvoiceRows As XPCollection(Of InvoiceRows) = New XPCollection(Of InvoiceRows)(_XPObjectSpace.Session, CriteriaOperator.Parse("InvoiceHeader.Customers=? AND OrderInRows.Products=? AND InvoiceHeader.IsEditable=False AND InvoiceHeader.IsStorno=False AND (IsNull(InvoiceHeader.DocumentNumber)=False AND InvoiceHeader.DocumentNumber<>'')", _JoinedSPROC_ElementName.Customers, _JoinedSPROC_ElementName.Products))
                ' Invoiced bars: one per invoice row of this customer and product that passes the
                ' same header filters as the pair query, each spanning the whole calendar day of
                ' its header's DateExecution.
                If _XPCInvoiceRows.Count > 0 Then
                    ' Sorting is added after Count has loaded the collection, so the loop below
                    ' walks the rows in ascending DateExecution order.
                    _XPCInvoiceRows.Sorting.Add(New SortProperty("DateExecution", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    For Each _InvoiceRows As InvoiceRows In _XPCInvoiceRows
                        Dim _ProductsGantRowsBar As ProductsGantRowsBar = New ProductsGantRowsBar(_XPObjectSpace.Session)
                        With _ProductsGantRowsBar
                            .ProductsGantRows = _ProductsGantRows
                            ' The time of day is dropped: a DateExecution at 14:30 gives a
                            ' FromDate of 00:00:00 and a ToDate of 23:59:59 on that same day.
                            .FromDate = New Date(_InvoiceRows.InvoiceHeader.DateExecution.Year, _
                                                 _InvoiceRows.InvoiceHeader.DateExecution.Month, _
                                                 _InvoiceRows.InvoiceHeader.DateExecution.Day, _
                                                 0, 0, 0)
                            .ToDate = New Date(_InvoiceRows.InvoiceHeader.DateExecution.Year, _
                                               _InvoiceRows.InvoiceHeader.DateExecution.Month, _
                                               _InvoiceRows.InvoiceHeader.DateExecution.Day, _
                                               23, 59, 59)
                            .BarType = eBarType.eAccounted
                            ' QTT goes straight into Caption and relies on implicit conversion to
                            ' text.
                            .Caption = _InvoiceRows.QTT
                        End With
                    Next
                End If
                'Vevő névjegyzék
                Dim _XPCCustomersOrderPriority As XPCollection(Of CustomersOrderPriority) = New XPCollection(Of CustomersOrderPriority)(_XPObjectSpace.Session, CriteriaOperator.Parse("Products=?", _JoinedSPROC_ElementName.Products))
                ' Order-arrive bar: at most one per row, drawn from the product's
                ' CustomersOrderPriority entries regardless of customer; the entry with the lowest
                ' RowIndex sets the deadline.
                If _XPCCustomersOrderPriority.Count > 0 Then
                    _XPCCustomersOrderPriority.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    Dim _ProductsGantRowsBar As ProductsGantRowsBar = New ProductsGantRowsBar(_XPObjectSpace.Session)
                    With _ProductsGantRowsBar
                        .ProductsGantRows = _ProductsGantRows
                        ' Starts at the time returned by GetSQLTime for the session, including its
                        ' time-of-day part.
                        .FromDate = GeneralFunction.GetSQLTime(_XPObjectSpace.Session)
                        ' A DeadlineWeek of 0 is treated as one week; otherwise the bar spans
                        ' DeadlineWeek weeks, so 3 gives FromDate plus 21 days.
                        If _XPCCustomersOrderPriority(0).DeadlineWeek = 0 Then
                            .ToDate = .FromDate.AddDays(7)
                        Else
                            .ToDate = .FromDate.AddDays(_XPCCustomersOrderPriority(0).DeadlineWeek * 7)
                        End If
                        .BarType = eBarType.eOrderArrive
                    End With
                End If
                ' Reported bars: one per ProductsGantCustomersReport for this customer and
                ' product, starting at the report's DateExecution and captioned with its QTT.
                Dim _XPCProductsGantCustomersReport As XPCollection(Of ProductsGantCustomersReport) = New XPCollection(Of ProductsGantCustomersReport)(_XPObjectSpace.Session, CriteriaOperator.Parse("Customers=? AND Products=?", _JoinedSPROC_ElementName.Customers, _JoinedSPROC_ElementName.Products))
                If _XPCProductsGantCustomersReport.Count > 0 Then
                    For Each ProductsGantCustomersReport_Element As ProductsGantCustomersReport In _XPCProductsGantCustomersReport
                        Dim _ProductsGantRowsBar As ProductsGantRowsBar = New ProductsGantRowsBar(_XPObjectSpace.Session)
                        With _ProductsGantRowsBar
                            .ProductsGantRows = _ProductsGantRows
                            .FromDate = ProductsGantCustomersReport_Element.DateExecution
                            ' The product's own CustomersOrderPriority association is sorted by
                            ' RowIndex again for every report, and its first entry's DeadlineWeek
                            ' sets the length. Unlike the order-arrive bar, 0 is not raised to one
                            ' week here, so a DeadlineWeek of 0 gives a ToDate equal to FromDate.
                            If _ProductsGantRowsBar.ProductsGantRows.Products.CustomersOrderPriority.Count > 0 Then
                                _ProductsGantRowsBar.ProductsGantRows.Products.CustomersOrderPriority.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                                .ToDate = .FromDate.AddDays(_ProductsGantRowsBar.ProductsGantRows.Products.CustomersOrderPriority(0).DeadlineWeek * 7)
                            Else
                                ' Without priority entries QTT is used as a day count, so a QTT of
                                ' 10 gives a bar ten days long.
                                .ToDate = .FromDate.AddDays(ProductsGantCustomersReport_Element.QTT)
                            End If
                            .Caption = ProductsGantCustomersReport_Element.QTT.ToString
                            .BarType = eBarType.eReported
                        End With
                    Next
                End If
                ' Ordered bars: one per incoming order row of this product whose order header
                ' belongs to this customer, spanning the calendar day of the header's
                ' DateExecution.
                Dim _OrderIn As XPCollection(Of OrderInRows) = New XPCollection(Of OrderInRows)(_XPObjectSpace.Session, CriteriaOperator.Parse("Products=? AND OrderInHeader.Customers=?", _ProductsGantRows.Products, _ProductsGantRows.Customers))
                If _OrderIn.Count > 0 Then
                    For Each OrderInRows_Element As OrderInRows In _OrderIn
                        Dim _ProductsGantRowsBar As ProductsGantRowsBar = New ProductsGantRowsBar(_XPObjectSpace.Session)
                        With _ProductsGantRowsBar
                            .ProductsGantRows = _ProductsGantRows
                            .FromDate = New Date(OrderInRows_Element.OrderInHeader.DateExecution.Year, _
                                                 OrderInRows_Element.OrderInHeader.DateExecution.Month, _
                                                 OrderInRows_Element.OrderInHeader.DateExecution.Day, _
                                                 0, 0, 0)
                            .ToDate = New Date(OrderInRows_Element.OrderInHeader.DateExecution.Year, _
                                               OrderInRows_Element.OrderInHeader.DateExecution.Month, _
                                               OrderInRows_Element.OrderInHeader.DateExecution.Day, _
                                               23, 59, 59)
                            .BarType = eBarType.eOrdered
                            .Caption = String.Format("{0}", OrderInRows_Element.QTT)
                        End With
                    Next
                End If
            Next
            ' A single commit at the end saves every row and bar created in the loop together.
            _XPObjectSpace.CommitChanges()
        Catch ex As Exception
            ' On failure the object space's unsaved changes are rolled back and the message is
            ' shown.
            _XPObjectSpace.Rollback()
            ' The message box title is looked up as localized text in the
            ' Exceptions\AlroNixExceptions group.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' FinalWork fires whether the commit succeeded or the rollback ran, so a listener can
            ' always close its progress display.
            RaiseEvent FinalWork()
        End Try
    End Sub

    ''' <summary>
    ''' Incremental path: it runs the same pair query as the rebuild but keeps existing data. Every
    ''' row and bar is looked up before it is created, so repeated runs add only what is missing and
    ''' never delete or change existing bars.
    ''' </summary>
    Private Sub aProductsGant_UpdateProductsGantRows_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aProductsGant_UpdateProductsGantRows.Execute
        Dim _XPObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _ProductsGant As ProductsGant = TryCast(Me.View.SelectedObjects(0), ProductsGant)
        Dim _XPQInvoiceRows = New XPQuery(Of InvoiceRows)(_XPObjectSpace.Session)

        Dim _JoinedSPROC = From _InvoiceRowsXPQ In _XPQInvoiceRows
                           Where _
                               (_InvoiceRowsXPQ.OrderInRows IsNot Nothing) And _
                               (_InvoiceRowsXPQ.OrderInRows.Products IsNot Nothing) And _
                                _InvoiceRowsXPQ.InvoiceHeader.IsStorno = False And _
                                String.IsNullOrEmpty(_InvoiceRowsXPQ.InvoiceHeader.DocumentNumber) = False And _
                               (_InvoiceRowsXPQ.InvoiceHeader IsNot Nothing) And _
                                _InvoiceRowsXPQ.InvoiceHeader.IsEditable = False And _
                                _InvoiceRowsXPQ.InvoiceHeader.CustomersFrom.Oid = _ProductsGant.CustomersFrom.Oid _
                           Group By Customers = _InvoiceRowsXPQ.InvoiceHeader.Customers, Products = _InvoiceRowsXPQ.OrderInRows.Products Into g = Group _
                           Select Customers, Products

        RaiseEvent InitWork(1, 1, _JoinedSPROC.Count)
        Try
            For Each _JoinedSPROC_ElementName In _JoinedSPROC
                RaiseEvent DoWork()
                ' A row is matched on gantt, customer and product together, and a new one with
                ' zero rotations is created only when none is found; an existing row keeps its
                ' rotation values.
                Dim _ProductsGantRows As ProductsGantRows = _XPObjectSpace.FindObject(Of ProductsGantRows)(CriteriaOperator.Parse("ProductsGant=? AND Customers=? AND Products=?", _ProductsGant, _JoinedSPROC_ElementName.Customers, _JoinedSPROC_ElementName.Products))
                If _ProductsGantRows Is Nothing Then
                    _ProductsGantRows = New ProductsGantRows(_XPObjectSpace.Session)
                    With _ProductsGantRows
                        .ProductsGant = _ProductsGant
                        .Customers = _JoinedSPROC_ElementName.Customers
                        .Products = _JoinedSPROC_ElementName.Products
                        .CalculatedRotation = 0
                        .ManualRotation = 0
                    End With
                End If
                'Számlák betöltése
                Dim _XPCInvoiceRows As XPCollection(Of InvoiceRows) = New XPCollection(Of InvoiceRows)(_XPObjectSpace.Session, CriteriaOperator.Parse("InvoiceHeader.Customers=? AND OrderInRows.Products=? AND InvoiceHeader.IsEditable=False AND InvoiceHeader.IsStorno=False AND (IsNull(InvoiceHeader.DocumentNumber)=False AND InvoiceHeader.DocumentNumber<>'')", _JoinedSPROC_ElementName.Customers, _JoinedSPROC_ElementName.Products))
                If _XPCInvoiceRows.Count > 0 Then
                    _XPCInvoiceRows.Sorting.Add(New SortProperty("DateExecution", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    For Each _InvoiceRows As InvoiceRows In _XPCInvoiceRows
                        ' The day bounds are built before the lookup so the match uses exactly the
                        ' values a new bar would get.
                        Dim _FromDate As Date = New Date(_InvoiceRows.InvoiceHeader.DateExecution.Year, _
                                             _InvoiceRows.InvoiceHeader.DateExecution.Month, _
                                             _InvoiceRows.InvoiceHeader.DateExecution.Day, _
                    0, 0, 0)
                        Dim _ToDate As Date = New Date(_InvoiceRows.InvoiceHeader.DateExecution.Year, _
                               _InvoiceRows.InvoiceHeader.DateExecution.Month, _
                               _InvoiceRows.InvoiceHeader.DateExecution.Day, _
                               23, 59, 59)
                        ' BarType=0 in the criterion must equal the stored value of eAccounted,
                        ' the type created below, or existing invoiced bars will not be matched
                        ' and duplicates will be added.
                        Dim _ProductsGantRowsBar As ProductsGantRowsBar = _XPObjectSpace.FindObject(Of ProductsGantRowsBar)(CriteriaOperator.Parse("ProductsGantRows=? AND FromDate=? AND ToDate=? AND BarType=0", _ProductsGantRows, _FromDate, _ToDate))
                        If _ProductsGantRowsBar Is Nothing Then
                            _ProductsGantRowsBar = New ProductsGantRowsBar(_XPObjectSpace.Session)
                            With _ProductsGantRowsBar
                                .ProductsGantRows = _ProductsGantRows
                                .FromDate = _FromDate
                                .ToDate = _ToDate
                                .BarType = eBarType.eAccounted
                                .Caption = _InvoiceRows.QTT
                            End With
                        End If
                    Next
                End If
                'Vevő névjegyzék
                Dim _XPCCustomersOrderPriority As XPCollection(Of CustomersOrderPriority) = New XPCollection(Of CustomersOrderPriority)(_XPObjectSpace.Session, CriteriaOperator.Parse("Products=?", _JoinedSPROC_ElementName.Products))
                If _XPCCustomersOrderPriority.Count > 0 Then
                    _XPCCustomersOrderPriority.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                    ' Matched by row and BarType=3 alone, which pairs with eOrderArrive below;
                    ' once a row has an order-arrive bar it is never moved, so its dates stay
                    ' those of the run that created it.
                    Dim _ProductsGantRowsBar As ProductsGantRowsBar = _XPObjectSpace.FindObject(Of ProductsGantRowsBar)(CriteriaOperator.Parse("ProductsGantRows=? AND BarType=3", _ProductsGantRows))
                    If _ProductsGantRowsBar Is Nothing Then
                        _ProductsGantRowsBar = New ProductsGantRowsBar(_XPObjectSpace.Session)
                        With _ProductsGantRowsBar
                            .ProductsGantRows = _ProductsGantRows
                            ' .Date cuts the server time to midnight, so here the bar starts at
                            ' the beginning of the current day.
                            .FromDate = GeneralFunction.GetSQLTime(_XPObjectSpace.Session).Date
                            If _XPCCustomersOrderPriority(0).DeadlineWeek = 0 Then
                                .ToDate = .FromDate.AddDays(7)
                            Else
                                .ToDate = .FromDate.AddDays(_XPCCustomersOrderPriority(0).DeadlineWeek * 7)
                            End If
                            .BarType = eBarType.eOrderArrive
                        End With
                    End If
                End If
                Dim _XPCProductsGantCustomersReport As XPCollection(Of ProductsGantCustomersReport) = New XPCollection(Of ProductsGantCustomersReport)(_XPObjectSpace.Session, CriteriaOperator.Parse("Customers=? AND Products=?", _JoinedSPROC_ElementName.Customers, _JoinedSPROC_ElementName.Products))
                If _XPCProductsGantCustomersReport.Count > 0 Then
                    For Each ProductsGantCustomersReport_Element As ProductsGantCustomersReport In _XPCProductsGantCustomersReport
                        Dim _FromDate As Date = ProductsGantCustomersReport_Element.DateExecution
                        Dim _ToDate As Date
                        ' Unlike the rebuild, this sorts the product's CustomersOrderPriority
                        ' before checking its Count, and does so once per report.
                        _ProductsGantRows.Products.CustomersOrderPriority.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
                        ' Without priorities the bar lasts QTT days; with
                        ' them it lasts DeadlineWeek weeks from the report's DateExecution.
                        If _ProductsGantRows.Products.CustomersOrderPriority.Count > 0 Then
                            _ToDate = _FromDate.AddDays(_ProductsGantRows.Products.CustomersOrderPriority(0).DeadlineWeek * 7)
                        Else
                            _ToDate = _FromDate.AddDays(ProductsGantCustomersReport_Element.QTT)
                        End If
                        ' The match also uses the derived ToDate, with BarType=2 pairing with
                        ' eReported; if DeadlineWeek or QTT changes between runs, the new span
                        ' finds no match and a second bar is added beside the old one.
                        Dim _ProductsGantRowsBar As ProductsGantRowsBar = _XPObjectSpace.FindObject(Of ProductsGantRowsBar)(CriteriaOperator.Parse("ProductsGantRows=? AND FromDate=? AND ToDate=? AND BarType=2", _ProductsGantRows, _FromDate, _ToDate))
                        If _ProductsGantRowsBar Is Nothing Then
                            _ProductsGantRowsBar = New ProductsGantRowsBar(_XPObjectSpace.Session)
                            With _ProductsGantRowsBar
                                .ProductsGantRows = _ProductsGantRows
                                .FromDate = _FromDate
                                .ToDate = _ToDate
                                .Caption = ProductsGantCustomersReport_Element.QTT.ToString
                                .BarType = eBarType.eReported
                            End With
                        End If
                    Next
                End If
                ' Uses the same ordered-bar source as the rebuild, read through the row's Products
                ' and Customers, which equal the pair's values whether the row was found or
                ' created.
                Dim _OrderIn As XPCollection(Of OrderInRows) = New XPCollection(Of OrderInRows)(_XPObjectSpace.Session, CriteriaOperator.Parse("Products=? AND OrderInHeader.Customers=?", _ProductsGantRows.Products, _ProductsGantRows.Customers))
                If _OrderIn.Count > 0 Then
                    For Each OrderInRows_Element As OrderInRows In _OrderIn
                        Dim _FromDate As Date = New Date(OrderInRows_Element.OrderInHeader.DateExecution.Year, _
                                                         OrderInRows_Element.OrderInHeader.DateExecution.Month, _
                                                         OrderInRows_Element.OrderInHeader.DateExecution.Day, _
                                                         0, 0, 0)
                        Dim _ToDate As Date = New Date(OrderInRows_Element.OrderInHeader.DateExecution.Year, _
                                                       OrderInRows_Element.OrderInHeader.DateExecution.Month, _
                                                       OrderInRows_Element.OrderInHeader.DateExecution.Day, _
                                                       23, 59, 59)

                        ' BarType=1 pairs with eOrdered, and bars are matched by day, so an
                        ' existing ordered bar for this row on the same calendar day counts as a
                        ' match whatever its caption.
                        Dim _ProductsGantRowsBar As ProductsGantRowsBar = _XPObjectSpace.FindObject(Of ProductsGantRowsBar)(CriteriaOperator.Parse("ProductsGantRows=? AND FromDate=? AND ToDate=? AND BarType=1", _ProductsGantRows, _FromDate, _ToDate))
                        If _ProductsGantRowsBar Is Nothing Then
                            _ProductsGantRowsBar = New ProductsGantRowsBar(_XPObjectSpace.Session)
                            With _ProductsGantRowsBar
                                .ProductsGantRows = _ProductsGantRows
                                .FromDate = New Date(OrderInRows_Element.OrderInHeader.DateExecution.Year, _
                                                 OrderInRows_Element.OrderInHeader.DateExecution.Month, _
                                                 OrderInRows_Element.OrderInHeader.DateExecution.Day, _
                                                 0, 0, 0)
                                .ToDate = New Date(OrderInRows_Element.OrderInHeader.DateExecution.Year, _
                                                   OrderInRows_Element.OrderInHeader.DateExecution.Month, _
                                                   OrderInRows_Element.OrderInHeader.DateExecution.Day, _
                                                   23, 59, 59)
                                .BarType = eBarType.eOrdered
                                .Caption = String.Format("{0}", OrderInRows_Element.QTT)
                            End With
                        End If
                    Next
                End If
            Next
            ' As in the rebuild, one commit saves all additions; because nothing was committed
            ' earlier in this method, a rollback leaves nothing from this run behind.
            _XPObjectSpace.CommitChanges()
        Catch ex As Exception
            _XPObjectSpace.Rollback()
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            RaiseEvent FinalWork()
        End Try
    End Sub
End Class
