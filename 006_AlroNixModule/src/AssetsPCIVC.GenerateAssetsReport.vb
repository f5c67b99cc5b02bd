' Rebuilds the report rows of the selected header from PCI detail records. In its own unit of work
' it reloads the header, deletes and commits the header's old rows, and groups qualifying detail
' records up to the header's close date. It then writes one row per group with a positive rounded
' balance. Progress is reported by raising InitWork once, DoWork for each group and FinalWork at
' the end or on an error. Afterwards the view is refreshed if its refresh action is enabled.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo

Partial Public Class AssetsPCIVC
    Inherits ViewController

    ''' <summary>
    ''' Only the first selected object is used, and DirectCast requires it to be an AssetsPCIHeader.
    ''' </summary>
    Private Sub aGenerateAssetsReport_Execute(sender As Object, e As Actions.SimpleActionExecuteEventArgs) Handles aGenerateAssetsReport.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The unit of work shares the view's data layer but not its session, so its commits bypass
        ' the view's object space, and the view only shows them after the refresh at the end.
        Using _unit As New UnitOfWork(os.Session.DataLayer)
        ' The header is reloaded by Oid inside the unit, so the new rows reference an object of
        ' the same session as themselves.
        Dim hdr As AssetsPCIHeader = _unit.GetObjectByKey(Of AssetsPCIHeader)(DirectCast(View.SelectedObjects(0), AssetsPCIHeader).Oid)
        If Not hdr Is Nothing Then
            hdr.Save()
            Dim row As AssetsPCIRows

            ' Existing rows of the header are deleted and committed before generation, so a rerun
            ' replaces the rows instead of appending. This deletion stays committed even if
            ' generation later fails.
            Dim rows As New XPCollection(Of AssetsPCIRows)(_unit, CriteriaOperator.Parse("AssetsPCIHeader=?", hdr))
            _unit.Delete(rows)
            _unit.CommitChanges()
            Try

                'DoWork
                Dim _AssetsPCICustomersFrom = New XPQuery(Of AssetsPCICustomersFrom)(_unit).Where(Function(x) x.AssetsPCIHeader.Oid = hdr.Oid).Select(Function(x) x.CustomersFrom.Oid)

                Dim _PCI As New XPQuery(Of PCIDetail)(_unit, True)
                ' A detail record qualifies when all of these hold: it is executed and
                ' payment-dated on or before the close date, it has a customer flagged
                ' IsAssetsHandling, its ConnectInfo is non-empty, its PartnerType is 0, its
                ' DateExecution_Account converts to a non-empty string, and its source is in the
                ' header's list. Groups sum balances and amounts and take the latest dates and the
                ' largest DelayedDay. For example, two records sharing a key with BallanceHUF 1000
                ' and -400 form one group with 600.
                Dim _ItemList = _PCI.Where(Function(x) x.DateExecution.Date <= hdr.DateClose.Date And x.Customers IsNot Nothing And String.IsNullOrEmpty(x.ConnectInfo) = False And
                                               x.PartnerType = 0 And x.Customers.IsAssetsHandling = True And _AssetsPCICustomersFrom.Contains(x.CustomersFrom.Oid) And
                                                x.DatePayment_Account.Date <= hdr.DateClose.Date And String.IsNullOrEmpty(CStr(x.DateExecution_Account)) = False).GroupBy(Function(x) New With {Key .CustomersFrom = x.CustomersFrom, Key .Customers = x.Customers, Key .PartnerType = x.PartnerType, Key .CurrencyName_Account = x.CurrencyName_Account, Key .ConnectInfo = x.ConnectInfo}, Function(inv) inv, Function(k, g) New With {.CustomersFrom = k.CustomersFrom, .Customers = k.Customers, .PartnerType = k.PartnerType, .ConnectInfo = k.ConnectInfo, .CurrencyName_Account = k.CurrencyName_Account, .BallanceHUF = g.Sum(Function(inv) inv.BallanceHUF), .BallanceDEV = g.Sum(Function(inv) inv.BallanceDEV), .AmountHUF_Account = g.Sum(Function(inv) inv.AmountHUF_Account), .AmountDEV_Account = g.Sum(Function(inv) inv.AmountDEV_Account), .DatePayment = g.Max(Function(inv) inv.DatePayment_Account), .DelayedDay = g.Max(Function(inv) inv.DelayedDay), .DateExecution = g.Max(Function(inv) inv.DateExecution), .DateCreated = g.Max(Function(inv) inv.DateCreated)})

                ' Count runs the grouped query once, to size the progress before the loop
                ' enumerates it again.
                RaiseEvent InitWork(1, 1, _ItemList.Count)

                'Customer
                For Each cs In _ItemList
                    ' Groups without a currency are skipped. A HUF balance is rounded to whole
                    ' units and a foreign balance to two decimals before the positive test, so 0.4
                    ' HUF or 0.004 foreign gives no row, while 0.5 HUF rounds to 1 and gives one.
                    If Not cs.CurrencyName_Account Is Nothing Then
                        'HUF
                        If Math.Round(cs.BallanceHUF, 0, MidpointRounding.AwayFromZero) > 0 And cs.CurrencyName_Account.ShortName = "HUF" Then
                            ' With QueryCustomersFrom set, every positive HUF group gets a row.
                            ' Otherwise groups whose Customers object is a CustomersFrom are left
                            ' out.
                            If hdr.QueryCustomersFrom = True Then
                                ' The row is created in the unit and linked to the header, so the
                                ' commit after the loop saves it.
                                row = New AssetsPCIRows(_unit)
                                row.AssetsPCIHeader = hdr
                                row.CustomersFrom = cs.CustomersFrom
                                row.Customers = cs.Customers
                                row.DateExecution = cs.DateExecution
                                row.DateCreated = cs.DateCreated
                                row.DatePayment = cs.DatePayment
                                row.BallanceDEV = cs.BallanceDEV
                                row.BallanceHUF = cs.BallanceHUF
                                row.ConnectInfo = cs.ConnectInfo
                                row.CurrencyName = cs.CurrencyName_Account
                                row.DatePayment = cs.DatePayment
                                row.DelayedDay = cs.DelayedDay
                                row.PartnerType = cs.PartnerType
                                row.AmountDEV_Account = cs.AmountDEV_Account
                                row.AmountHUF_Account = cs.AmountHUF_Account
                            Else
                                Dim _cs As CustomersFrom = TryCast(cs.Customers, CustomersFrom)
                                If _cs Is Nothing = True Then
                                    row = New AssetsPCIRows(_unit)
                                    row.AssetsPCIHeader = hdr
                                    row.CustomersFrom = cs.CustomersFrom
                                    row.Customers = cs.Customers
                                    row.DateExecution = cs.DateExecution
                                    row.DateCreated = cs.DateCreated
                                    row.DatePayment = cs.DatePayment
                                    row.BallanceDEV = cs.BallanceDEV
                                    row.BallanceHUF = cs.BallanceHUF
                                    row.ConnectInfo = cs.ConnectInfo
                                    row.CurrencyName = cs.CurrencyName_Account
                                    row.DatePayment = cs.DatePayment
                                    row.DelayedDay = cs.DelayedDay
                                    row.PartnerType = cs.PartnerType
                                    row.AmountDEV_Account = cs.AmountDEV_Account
                                    row.AmountHUF_Account = cs.AmountHUF_Account
                                End If
                            End If
                        End If
                        'DEV
                        If Math.Round(cs.BallanceDEV, 2, MidpointRounding.AwayFromZero) > 0 And cs.CurrencyName_Account.ShortName <> "HUF" Then
                            ' In the foreign branch both paths build the same row, because the
                            ' else path's type test is true whenever the TryCast succeeded. Every
                            ' positive non-HUF group therefore gets a row, whatever
                            ' QueryCustomersFrom is.
                            Dim _cs As CustomersFrom = TryCast(cs.Customers, CustomersFrom)
                            If _cs Is Nothing = True Then
                                row = New AssetsPCIRows(_unit)
                                row.AssetsPCIHeader = hdr
                                row.CustomersFrom = cs.CustomersFrom
                                row.Customers = cs.Customers
                                row.DateExecution = cs.DateExecution
                                row.DateCreated = cs.DateCreated
                                row.DatePayment = cs.DatePayment
                                row.BallanceDEV = cs.BallanceDEV
                                row.BallanceHUF = cs.BallanceHUF
                                row.ConnectInfo = cs.ConnectInfo
                                row.CurrencyName = cs.CurrencyName_Account
                                row.DatePayment = cs.DatePayment
                                row.DelayedDay = cs.DelayedDay
                                row.PartnerType = cs.PartnerType
                                row.AmountDEV_Account = cs.AmountDEV_Account
                                row.AmountHUF_Account = cs.AmountHUF_Account
                            Else
                                If TypeOf cs.Customers Is CustomersFrom Then
                                    row = New AssetsPCIRows(_unit)
                                    row.AssetsPCIHeader = hdr
                                    row.CustomersFrom = cs.CustomersFrom
                                    row.Customers = cs.Customers
                                    row.DateExecution = cs.DateExecution
                                    row.DateCreated = cs.DateCreated
                                    row.DatePayment = cs.DatePayment
                                    row.BallanceDEV = cs.BallanceDEV
                                    row.BallanceHUF = cs.BallanceHUF
                                    row.ConnectInfo = cs.ConnectInfo
                                    row.CurrencyName = cs.CurrencyName_Account
                                    row.DatePayment = cs.DatePayment
                                    row.DelayedDay = cs.DelayedDay
                                    row.PartnerType = cs.PartnerType
                                    row.AmountDEV_Account = cs.AmountDEV_Account
                                    row.AmountHUF_Account = cs.AmountHUF_Account
                                End If
                            End If
                        End If
                    End If
                    ' DoWork is raised for each group, including groups that produced no row, so
                    ' progress matches the InitWork count.
                    RaiseEvent DoWork()
                Next
                ' All new rows are committed together, so an exception inside the loop saves none
                ' of them.
                _unit.CommitChanges()

                RaiseEvent FinalWork()
            Catch ex As Exception
                ' On failure FinalWork still ends the progress before the message box shows the
                ' error text.
                RaiseEvent FinalWork()
                MsgBox(ex.Message)
            End Try

            ' The refresh reloads the view so it shows the rows written through the separate unit
            ' of work.
            If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
                Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
            End If
        End If
        End Using

    End Sub

End Class
