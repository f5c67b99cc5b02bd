' Drives a dashboard where picking a customer order filters the other panels. When the dashboard
' activates, it looks up five list panels by id and hooks the selection events of the order and
' customer panels once their controls exist. Selecting an order collects the products named in
' that order's priority rows and shows them in the products panel. The customers panel then shows
' every customer with an incoming order row or an outgoing offer row for those products. Selecting
' a customer narrows the order-in and offer-out row panels to that customer's rows for the same
' products. The chosen order is kept in a field, so the customer step only filters after an order
' has been selected.
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl

Partial Public Class DBV_Dashboard_VC
        Inherits ViewController(Of DashboardView)

        ''' <summary>
        ''' Panels of the dashboard, looked up by id when the controller activates; each stays
        ''' Nothing if the dashboard has no item with that id.
        ''' </summary>
        Private _DBV_CustomersOrder_ListView As DashboardViewItem
        Private _DBV_Customers_ListView As DashboardViewItem
    Private _DBV_OfferOutRows_ListView As DashboardViewItem
    Private _DBV_OrderInRows_ListView As DashboardViewItem
    Private _DBV_Products_ListView As DashboardViewItem
    ''' <summary>
    ''' Order chosen in the customers-order panel. The order selection handler sets it, and the
    ''' customer selection handler reads it and does nothing while it is Nothing.
    ''' </summary>
    Private _CustomersOrder As CustomersOrder
    ''' <summary>
    ''' First customer selected in the customers panel, or Nothing when that panel has no selection.
    ''' </summary>
    Private _Customers As Customers


    Public Sub New()
            ' The ViewController constructor implicitly calls Initialize().
            ' Do not call Initialize() within the constructor.
            ' The Initialize() method of the base ViewController is called before
            ' the ViewController.View and Application members are assigned. 
            ' Instead of overriding Initialize(), subscribe to the ViewControlsCreated 
            ' event to execute initialization code on ViewController.View availability. 
            ' If you do override Initialize(), see the Initialize() help topic 
            ' for more information on potential issues regarding its implementation.
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Acts only for the view with id "DVB_Dashboard"; for any other dashboard the fields stay
        ''' unset. Only the order and customer panels are wired, because their selections drive the
        ''' filters of the other three panels.
        ''' </summary>
        Protected Overrides Sub OnActivated()
            MyBase.OnActivated()
            ' Perform various tasks depending on the target View.
            If Me.View.Id = "DVB_Dashboard" Then
            ' FindItem returns Nothing for an unknown id, and CType of Nothing gives Nothing, so a
            ' missing panel leaves its field Nothing instead of throwing.
            _DBV_CustomersOrder_ListView = CType(View.FindItem("DBV_CustomersOrder_ListView"), DashboardViewItem)
            _DBV_Customers_ListView = CType(View.FindItem("DBV_Customers_ListView"), DashboardViewItem)
            _DBV_OfferOutRows_ListView = CType(View.FindItem("DBV_OfferOutRows_ListView"), DashboardViewItem)
            _DBV_OrderInRows_ListView = CType(View.FindItem("DBV_OrderInRows_ListView"), DashboardViewItem)
            _DBV_Products_ListView = CType(View.FindItem("DBV_Products_ListView"), DashboardViewItem)


            ' A panel's inner list view is only available once its control is created, so
            ' selection wiring waits for the ControlCreated event.
            If _DBV_CustomersOrder_ListView IsNot Nothing Then AddHandler _DBV_CustomersOrder_ListView.ControlCreated, AddressOf DBV_CustomersOrder_ListView_ControlCreated
            If _DBV_Customers_ListView IsNot Nothing Then AddHandler _DBV_Customers_ListView.ControlCreated, AddressOf DBV_Customers_ListView_ControlCreated

            End If
        End Sub
        Protected Overrides Sub OnViewControlsCreated()
            MyBase.OnViewControlsCreated()
            ' Access and customize the target View control.
        End Sub
        Protected Overrides Sub OnDeactivated()
            MyBase.OnDeactivated()
        End Sub

    ''' <summary>
    ''' Runs when the order panel's control is built. If the inner view is not a list view, TryCast
    ''' gives Nothing and nothing is wired.
    ''' </summary>
    Private Sub DBV_CustomersOrder_ListView_ControlCreated(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim viewItem As DashboardViewItem = CType(sender, DashboardViewItem)
        Dim listView1 As ListView = TryCast(viewItem.InnerView, ListView)
        If Not (listView1 Is Nothing) Then
            ' Removing before adding keeps a single subscription if the control is created more
            ' than once; removing a handler that is not attached does nothing.
            RemoveHandler listView1.SelectionChanged, _
                New EventHandler(AddressOf DBV_CustomersOrder_ListView_SelectionChanged)
            AddHandler listView1.SelectionChanged, _
                New EventHandler(AddressOf DBV_CustomersOrder_ListView_SelectionChanged)
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the criteria of the customers and products panels from the selected order. Each
    ''' filter is a criteria string grown one Oid at a time into "Oid in ('a','b')". When nothing is
    ''' found it becomes "1=2", which matches no object, so the panel empties instead of showing
    ''' everything.
    ''' </summary>
    Private Sub DBV_CustomersOrder_ListView_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The order panel's object space supplies the session for the lookup queries below.
        Dim xpObjectSpace1 As XPObjectSpace = TryCast(CType(_DBV_CustomersOrder_ListView.InnerView, ListView).ObjectSpace, XPObjectSpace)
        Dim zCustomerFilter As String = ""
        Dim zOfferFilter As String = ""
        Dim zProductFilter As String = ""

        If CType(_DBV_CustomersOrder_ListView.InnerView, ListView).SelectedObjects.Count > 0 Then
            ' When several rows are selected, only the first is used.
            _CustomersOrder = CType(CType(_DBV_CustomersOrder_ListView.InnerView, ListView).SelectedObjects(0), CustomersOrder)
            Dim zFound As Boolean = False
            ' Priority rows of this order, each naming one product. The collection is iterated
            ' three times below, once per filter.
            Dim xpCustomersOrderPriority As New XPCollection(Of CustomersOrderPriority)(xpObjectSpace1.Session, CriteriaOperator.Parse("CustomersOrder.Oid=?", _CustomersOrder.Oid))
            For Each customersOrderPriority1 As CustomersOrderPriority In xpCustomersOrderPriority
                If zProductFilter = "" Then
                    ' The first product opens the list and later ones append. For example,
                    ' priority rows for products A and B give "Oid in ('A'" and then "Oid in
                    ' ('A','B'", which the ")" added after the loop closes.
                    zProductFilter = String.Format("Oid in ('{0}'", customersOrderPriority1.Products.Oid)
                Else
                    zProductFilter = zProductFilter & String.Format(",'{0}'", customersOrderPriority1.Products.Oid)
                End If
                zFound = True
            Next
            If zFound = True Then
                zProductFilter = zProductFilter & ")"
            Else
                zProductFilter = String.Format("1=2")
            End If
            ' Reset so the customer filter's found test depends only on its own loop.
            zFound = False

            For Each customersOrderPriority1 As CustomersOrderPriority In xpCustomersOrderPriority
                ' Every incoming order row for this product, whatever its header. The customer of
                ' each row's header is added once per row, so a customer with several matching
                ' rows appears repeatedly in the In list.
                Dim xpOrderInHeader As New XPCollection(Of OrderInRows)(xpObjectSpace1.Session, CriteriaOperator.Parse("Products=?", customersOrderPriority1.Products))
                For Each orderInRow As OrderInRows In xpOrderInHeader
                    If zCustomerFilter = "" Then
                        zCustomerFilter = String.Format("Oid in ('{0}'", orderInRow.OrderInHeader.Customers.Oid)
                    Else
                        zCustomerFilter = zCustomerFilter & String.Format(",'{0}'", orderInRow.OrderInHeader.Customers.Oid)
                    End If
                    zFound = True
                Next
            Next
            If zFound = True Then
                zCustomerFilter = zCustomerFilter & ")"
            Else
                zCustomerFilter = String.Format("1=2")
            End If
            zFound = False

            For Each customersOrderPriority1 As CustomersOrderPriority In xpCustomersOrderPriority
                ' Offer rows refer to their product through a member named Product, unlike the
                ' order rows' Products.
                Dim xpOfferInHeader As New XPCollection(Of OfferOutRows)(xpObjectSpace1.Session, CriteriaOperator.Parse("Product=?", customersOrderPriority1.Products))
                For Each offerOutRow As OfferOutRows In xpOfferInHeader
                    If zOfferFilter = "" Then
                        zOfferFilter = String.Format("Oid in ('{0}'", offerOutRow.OfferOutHeader.Customers.Oid)
                    Else
                        zOfferFilter = zOfferFilter & String.Format(",'{0}'", offerOutRow.OfferOutHeader.Customers.Oid)
                    End If
                    zFound = True

                Next
            Next
            If zFound = True Then
                zOfferFilter = zOfferFilter & ")"
            Else
                zOfferFilter = String.Format("1=2")
            End If

            ' Customers with either kind of row are shown. For example, order rows for customer C
            ' and no offers give "(Oid in ('C')) OR (1=2)", which matches only C.
            zCustomerFilter = String.Format("({0}) OR ({1})", zCustomerFilter, zOfferFilter)
        Else
            ' With nothing selected, the order is forgotten, which stops the customer handler from
            ' filtering, and the customers panel is emptied. The product filter keeps its initial
            ' empty string, so the products panel gets no product restriction.
            _CustomersOrder = Nothing
            zCustomerFilter = String.Format("1=2")
        End If

        ' Clearing first drops criteria stored under any other key, so only the one set here
        ' applies. BeginUpdateCriteria and EndUpdateCriteria let the panel apply the new criterion
        ' as one change.
        CType(_DBV_Customers_ListView.InnerView, ListView).CollectionSource.Criteria.Clear()
        CType(_DBV_Customers_ListView.InnerView, ListView).CollectionSource.BeginUpdateCriteria()
        CType(_DBV_Customers_ListView.InnerView, ListView).CollectionSource.Criteria("Criteria") = CriteriaOperator.Parse(zCustomerFilter)
        CType(_DBV_Customers_ListView.InnerView, ListView).CollectionSource.EndUpdateCriteria()

        ' Same replacement for the products panel, using the product filter built from the
        ' priority rows.
        CType(_DBV_Products_ListView.InnerView, ListView).CollectionSource.Criteria.Clear()
        CType(_DBV_Products_ListView.InnerView, ListView).CollectionSource.BeginUpdateCriteria()
        CType(_DBV_Products_ListView.InnerView, ListView).CollectionSource.Criteria("Criteria") = CriteriaOperator.Parse(zProductFilter)
        CType(_DBV_Products_ListView.InnerView, ListView).CollectionSource.EndUpdateCriteria()
    End Sub

    ''' <summary>
    ''' Same wiring as for the order panel, this time for the customers panel's selection.
    ''' </summary>
    Private Sub DBV_Customers_ListView_ControlCreated(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim viewItem As DashboardViewItem = CType(sender, DashboardViewItem)
        Dim listView1 As ListView = TryCast(viewItem.InnerView, ListView)
        If Not (listView1 Is Nothing) Then
            RemoveHandler listView1.SelectionChanged, _
                New EventHandler(AddressOf DBV_Customers_ListView_SelectionChanged)
            AddHandler listView1.SelectionChanged, _
                New EventHandler(AddressOf DBV_Customers_ListView_SelectionChanged)
        End If
    End Sub
    ''' <summary>
    ''' Narrows the order-in and offer-out row panels to the selected customer's rows for the
    ''' current order's products. It depends on _CustomersOrder from the order handler, so nothing
    ''' happens until an order has been selected.
    ''' </summary>
    Private Sub DBV_Customers_ListView_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If _CustomersOrder Is Nothing Then
            Return
        End If
        Dim xpObjectSpace1 As XPObjectSpace = TryCast(CType(_DBV_Customers_ListView.InnerView, ListView).ObjectSpace, XPObjectSpace)
        Dim zOrderInFilter As String = ""
        Dim zOfferInFilter As String = ""
        Dim zFound As Boolean = False

        If CType(_DBV_Customers_ListView.InnerView, ListView).SelectedObjects.Count > 0 Then
            _Customers = CType(CType(_DBV_Customers_ListView.InnerView, ListView).SelectedObjects(0), Customers)
        Else
            _Customers = Nothing
        End If
        If Not _Customers Is Nothing Then
            ' The same priority-row query as in the order handler, rerun here for each filter
            ' instead of being kept between events.
            Dim xpCustomersOrderPriority As New XPCollection(Of CustomersOrderPriority)(xpObjectSpace1.Session, CriteriaOperator.Parse("CustomersOrder.Oid=?", _CustomersOrder.Oid))
            For Each customersOrderPriority1 As CustomersOrderPriority In xpCustomersOrderPriority
                Dim xpOrderInHeader As New XPCollection(Of OrderInRows)(xpObjectSpace1.Session, CriteriaOperator.Parse("Products=?", customersOrderPriority1.Products))
                For Each orderInRow As OrderInRows In xpOrderInHeader
                    If zOrderInFilter = "" Then
                        ' Unlike the order handler, this collects the rows' own Oids, because the
                        ' target panel lists the rows themselves.
                        zOrderInFilter = String.Format("Oid in ('{0}'", orderInRow.Oid)
                    Else
                        zOrderInFilter = zOrderInFilter & String.Format(",'{0}'", orderInRow.Oid)
                    End If
                    zFound = True
                Next
            Next
            If zFound = True Then
                zOrderInFilter = zOrderInFilter & ")"
            Else
                ' No rows for the order's products empties the panel.
                zOrderInFilter = String.Format("1=2")
            End If
        Else
            ' No selected customer also empties it.
            zOrderInFilter = String.Format("1=2")
        End If

        CType(_DBV_OrderInRows_ListView.InnerView, ListView).CollectionSource.Criteria.Clear()
        CType(_DBV_OrderInRows_ListView.InnerView, ListView).CollectionSource.BeginUpdateCriteria()
        ' Criteria are stored under named keys and combined with AND, so both the row list set
        ' here and the customer restriction below must hold.
        CType(_DBV_OrderInRows_ListView.InnerView, ListView).CollectionSource.Criteria("Products") = CriteriaOperator.Parse(zOrderInFilter)
        If Not _Customers Is Nothing Then
            ' The customer restriction is added only when a customer is selected; without one, the
            ' "1=2" entry already empties the panel.
            CType(_DBV_OrderInRows_ListView.InnerView, ListView).CollectionSource.Criteria("Customers") = CriteriaOperator.Parse("OrderInHeader.Customers.Oid=?", _Customers.Oid)
        End If
        CType(_DBV_OrderInRows_ListView.InnerView, ListView).CollectionSource.EndUpdateCriteria()

        ' Reset so the offer filter's found test ignores the order rows found above.
        zFound = False

        If Not _Customers Is Nothing Then
            Dim xpCustomersOrderPriority As New XPCollection(Of CustomersOrderPriority)(xpObjectSpace1.Session, CriteriaOperator.Parse("CustomersOrder.Oid=?", _CustomersOrder.Oid))
            For Each customersOrderPriority1 As CustomersOrderPriority In xpCustomersOrderPriority
                Dim xpOfferInHeader As New XPCollection(Of OfferOutRows)(xpObjectSpace1.Session, CriteriaOperator.Parse("Product=?", customersOrderPriority1.Products))
                For Each offerOutRow As OfferOutRows In xpOfferInHeader
                    If zOfferInFilter = "" Then
                        ' Offer row Oids are collected the same way; for example, rows X and Y for
                        ' the order's products give "Oid in ('X','Y')".
                        zOfferInFilter = String.Format("Oid in ('{0}'", offerOutRow.Oid)
                    Else
                        zOfferInFilter = zOfferInFilter & String.Format(",'{0}'", offerOutRow.Oid)
                    End If
                    zFound = True
                Next
            Next
            If zFound = True Then
                zOfferInFilter = zOfferInFilter & ")"
            Else
                zOfferInFilter = String.Format("1=2")
            End If

        Else
            zOfferInFilter = String.Format("1=2")
        End If
        ' Same keyed replacement as for the order-in panel, with offer rows restricted through
        ' their header's customer.
        CType(_DBV_OfferOutRows_ListView.InnerView, ListView).CollectionSource.Criteria.Clear()
        CType(_DBV_OfferOutRows_ListView.InnerView, ListView).CollectionSource.BeginUpdateCriteria()
        CType(_DBV_OfferOutRows_ListView.InnerView, ListView).CollectionSource.Criteria("Products") = CriteriaOperator.Parse(zOfferInFilter)
        If Not _Customers Is Nothing Then
            CType(_DBV_OfferOutRows_ListView.InnerView, ListView).CollectionSource.Criteria("Customers") = CriteriaOperator.Parse("OfferOutHeader.Customers.Oid=?", _Customers.Oid)
        End If
        CType(_DBV_OfferOutRows_ListView.InnerView, ListView).CollectionSource.EndUpdateCriteria()
    End Sub
End Class
