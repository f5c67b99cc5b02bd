' Builds a partner balance report for a query header and drives its list views and popup actions.
' The generate action works in a separate UnitOfWork. It copies filtered PCIDetail records into
' query rows and collapses them into per-partner summaries and per-connection summaries. It then
' deletes the raw rows and fills invoice VAT totals for receivables. The two select popups attach
' customers and own companies to the header; the report reads those as filters. The rounding popup
' posts one GL document from the rows held in `selection`. The InitWork/DoWork/FinalWork events
' bracket each long loop for progress reporting.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.CloneObject


Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports AlroNix.Module.FunctionExtensions
Imports AlroNix.Module.GLFunctions

Partial Public Class PartnerAccountConnectionInfoQueryVC
    Inherits DevExpress.ExpressApp.ViewController
    ''' <summary>
    ''' Query rows that the rounding action posts; that action returns when the list is empty,
    ''' requires every entry to share CustomersFrom and CurrencyName, and casts each entry to
    ''' PartnerAccountConnectionInfoQueryRows.
    ''' </summary>
    Protected selection As ArrayList
    ''' <summary>
    ''' Set to True when the rounding popup opens and reset to False at the end of the rounding
    ''' post.
    ''' </summary>
    Protected noselect As Boolean = False
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    
    ''' <summary>
    ''' Raised before each long loop with the bounds 1, 1 and the item count, so one DoWork per item
    ''' brings a listener from the minimum to the maximum.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Int64, ByVal _Step As Int64, ByVal _Maximum As Int64)
    ''' <summary>
    ''' Raised once per processed item inside the loops that follow an InitWork.
    ''' </summary>
    Public Event DoWork()

    ''' <summary>
    ''' Raised after a loop's last item, once per InitWork.
    ''' </summary>
    Public Event FinalWork()
    

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Fetches this controller from the frame and switches both popup actions off under one
        ' key; the same key is switched back on below only in the nested list view that owns each
        ' action.
        Dim actID As PartnerAccountConnectionInfoQueryVC = Me.Frame.GetController(Of PartnerAccountConnectionInfoQueryVC)()
        actID.aSelectCustomers.Active.SetItemValue("", False)
        actID.aSelectCustomersFrom.Active.SetItemValue("", False)

        ' In the nested list of selected customers, adding is done through the popup only, so New,
        ' Clone and Link/Unlink are hidden and Delete stays available to remove a selection.
        If View.Id = "PartnerAccountConnectionInfoQueryHeader_PartnerAccountConnectionInfoQuerySelectedCustomers_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of PartnerAccountConnectionInfoQueryVC).aSelectCustomers.Active.SetItemValue("", True)
        End If

        ' Same rule for the nested list of selected own companies, which enables
        ' aSelectCustomersFrom instead.
        If View.Id = "PartnerAccountConnectionInfoQueryHeader_PartnerAccountConnectionInfoQuerySelectedCustomersFrom_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of PartnerAccountConnectionInfoQueryVC).aSelectCustomersFrom.Active.SetItemValue("", True)
        End If

        ' The popup pickers built by the CustomizePopupWindowParams handlers use these view ids;
        ' creating or cloning records is suppressed there so the popup only picks existing ones.
        If View.Id = "Customers_ListView_Select" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
        If View.Id = "CustomersFrom_ListView_Select" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

    End Sub

    Private Sub aGenerateReport_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateReport.Execute

        ' All writes go through a fresh UnitOfWork on the view's data layer, so the view's object
        ' space sees the results only after the refresh at the end.
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Using uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
        Dim Indx As Int64 = 0
        Dim ScInsert As Boolean = False
        Dim strAnd As String = ""
        Dim strCustomersFrom As String = ""
        Dim cntCustomers As Int64 = 0

        ' The header is reloaded in the UnitOfWork by Oid from the first selected object, so every
        ' row created below belongs to the same session as the header.
        Dim queryHeader As PartnerAccountConnectionInfoQueryHeader = uow.GetObjectByKey(Of PartnerAccountConnectionInfoQueryHeader)((TryCast(View.SelectedObjects(0), PartnerAccountConnectionInfoQueryHeader)).Oid)
        If queryHeader Is Nothing Then
            Return
        End If
        ' At least one own company is required, because the CustomersFrom clause below is always
        ' part of the criteria and would otherwise be an empty "in ()" list.
        If queryHeader.PartnerAccountConnectionInfoQuerySelectedCustomersFrom.Count <= 0 Then
            Throw (New Exception("*Legalább egy saját céget ki kell választani !"))
        End If


        ' The header is saved before the rows referencing it are rebuilt.
        queryHeader.Save()
        ' delete + reload
        Dim xpV As XPCollection(Of PartnerAccountConnectionInfoQueryRows) = New XPCollection(Of PartnerAccountConnectionInfoQueryRows)(uow, CriteriaOperator.Parse("PartnerAccountConnectionInfoQueryHeader=?", queryHeader), New SortProperty() {})
        ' Earlier results for this header, both query rows and partner rows, are deleted so each
        ' run starts from empty.
        uow.Delete(xpV)
        Dim xpPartner As XPCollection(Of PartnerAccountConnectionInfoQueryPartner) = New XPCollection(Of PartnerAccountConnectionInfoQueryPartner)(uow, CriteriaOperator.Parse("PartnerAccountConnectionInfoQueryHeader=?", queryHeader), New SortProperty() {})
        uow.Delete(xpPartner)

        ' kiírt ügyfélnevek
        If queryHeader.PartnerAccountConnectionInfoQuerySelectedCustomers.Count > 0 Then
            ' Builds a textual criteria clause from the selected customers. For example, two
            ' customers with Oids A and B give " (Customers.Oid in ('A','B')) ". cntCustomers only
            ' decides whether a comma is prefixed. With no selected customers, strAnd stays empty
            ' and the customer clause is dropped.
            strAnd = strAnd + " (Customers.Oid in ("
            For Each row As PartnerAccountConnectionInfoQuerySelectedCustomers In queryHeader.PartnerAccountConnectionInfoQuerySelectedCustomers
                If cntCustomers = 0 Then
                    strAnd = strAnd + "'" + row.Customers.Oid.ToString + "'"
                    cntCustomers += 1
                Else
                    strAnd = strAnd + ",'" + row.Customers.Oid.ToString + "'"
                End If
            Next
            strAnd = strAnd + ")) "
        End If
        ' The counter is reset so the own-company list below also starts without a leading comma.
        cntCustomers = 0

        ' SélfCustomers
        strCustomersFrom = strCustomersFrom + " (CustomersFrom.Oid in ("
        ' Builds the own-company clause the same way; it is never empty here because of the count
        ' check above.
        For Each row As PartnerAccountConnectionInfoQuerySelectedCustomersFrom In queryHeader.PartnerAccountConnectionInfoQuerySelectedCustomersFrom
            If cntCustomers = 0 Then
                strCustomersFrom = strCustomersFrom + "'" + row.CustomersFrom.Oid.ToString + "'"
                cntCustomers += 1
            Else
                strCustomersFrom = strCustomersFrom + ",'" + row.CustomersFrom.Oid.ToString + "'"
            End If
        Next
        strCustomersFrom = strCustomersFrom + ")) "
        Dim xpAcc As XPCollection(Of PCIDetail)

        ' Details are limited to the selected own companies, to an execution date on or before
        ' DateClose (compared as dates only), and to the header's PartnerType; the customer clause
        ' is appended only when customers were chosen.
        If strAnd <> "" Then
            xpAcc = New XPCollection(Of PCIDetail)(uow, CriteriaOperator.Parse(strCustomersFrom + " and GetDate(DateExecution) <=? and PartnerType=? and " + strAnd, queryHeader.DateClose.Date, queryHeader.PartnerType), New SortProperty() {})
        Else
            xpAcc = New XPCollection(Of PCIDetail)(uow, CriteriaOperator.Parse(strCustomersFrom + " and GetDate(DateExecution) <=? and PartnerType=?", queryHeader.DateClose.Date, queryHeader.PartnerType), New SortProperty() {})
        End If


        ' Progress covers the PCIDetail copy loop; xpAcc.Count loads the collection here.
        RaiseEvent InitWork(1, 1, xpAcc.Count)
        For Each itemAcc As PCIDetail In xpAcc
            RaiseEvent DoWork()

            ' Indx counts processed details.
            Indx = Indx + 1
            Dim prj As New PartnerAccountConnectionInfoQueryRows(uow)
            prj.PartnerAccountConnectionInfoQueryHeader = queryHeader

            ' Details executed before DateOpen become opening rows marked ForDelete, because they
            ' are later replaced by summed opening rows. Their currency comes from the account
            ' currency when present, otherwise from the detail's own currency.
            If itemAcc.DateExecution.Date < queryHeader.DateOpen.Date Then
                prj.RowType = ePACIQRows.eOpen
                prj.ForDelete = True
                If itemAcc.CurrencyName_Account Is Nothing Then
                    prj.CurrencyName = itemAcc.CurrencyName
                Else
                    prj.CurrencyName = itemAcc.CurrencyName_Account
                End If
            Else
                ' Details on or after DateOpen are classified by MainType. "01-Account" details
                ' take the account-side currency, dates and amounts as eAccounts rows, and they
                ' are marked ForDelete because they are regrouped later.
                Select Case itemAcc.MainType
                    Case "01-Account"
                        prj.RowType = ePACIQRows.eAccounts
                        prj.ForDelete = True
                        prj.CurrencyName = itemAcc.CurrencyName_Account
                        prj.DateExecution = itemAcc.DateExecution_Account
                        prj.DatePayment = itemAcc.DatePayment_Account
                        prj.AmountDEV = itemAcc.AmountDEV_Account
                        prj.AmountHUF = itemAcc.AmountHUF_Account
                        prj.DocumentNumber = itemAcc.DocumentNumber
                    Case Else
                        ' A non-account detail with no account currency is kept as
                        ' eFinancialNoConnect with its own currency, date and document number. It
                        ' is not marked ForDelete, so it survives the later deletes.
                        If itemAcc.CurrencyName_Account Is Nothing Then
                            prj.RowType = ePACIQRows.eFinancialNoConnect
                            prj.CurrencyName = itemAcc.CurrencyName
                            prj.DateExecution = itemAcc.DateExecution
                            prj.DocumentNumber = itemAcc.DocumentNumber

                        Else
                            ' A detail whose linked account is dated before DateOpen is kept as
                            ' eFinancialBefore. Otherwise it is treated like an account row and
                            ' goes into the eAccounts regrouping with ForDelete set.
                            If itemAcc.DateExecution_Account.Date < queryHeader.DateOpen.Date Then
                                prj.RowType = ePACIQRows.eFinancialBefore
                                prj.CurrencyName = itemAcc.CurrencyName_Account
                                prj.DateExecution = itemAcc.DateExecution_Account
                                prj.DatePayment = itemAcc.DatePayment_Account
                                prj.DocumentNumber = itemAcc.DocumentNumber

                            Else
                                prj.RowType = ePACIQRows.eAccounts
                                prj.ForDelete = True
                                prj.CurrencyName = itemAcc.CurrencyName_Account
                                prj.DateExecution = itemAcc.DateExecution_Account
                                prj.DatePayment = itemAcc.DatePayment_Account
                                prj.DocumentNumber = itemAcc.DocumentNumber
                            End If
                        End If
                End Select
            End If

            ' Every row, whatever its type, receives the partner keys, the header's PartnerType,
            ' the connection info and both balances. The later grouping and summing read these
            ' fields.
            prj.CustomersFrom = itemAcc.CustomersFrom
            prj.Customers = itemAcc.Customers
            prj.PartnerType = queryHeader.PartnerType
            prj.ConnectInfo = itemAcc.ConnectInfo
            prj.BallanceHUF = itemAcc.BallanceHUF
            prj.BallanceDEV = itemAcc.BallanceDEV
            prj.DocumentNumber = itemAcc.DocumentNumber
            ' szétcsapunk
            If Indx Mod 1000 <> 0 Then
                uow.CommitChanges()
            End If

        Next
        ' A final commit makes all copied rows visible to the header's row collection before the
        ' grouping queries read it.
        uow.CommitChanges()
        RaiseEvent FinalWork()
        'end nyitó egyenleg

        ' xpV-ben ötön a nyitoegyenleg és a PCI !!!
        Dim linqAcc = From _Open In queryHeader.PartnerAccountConnectionInfoQueryRows Where _Open.RowType = ePACIQRows.eOpen And _Open.PartnerAccountConnectionInfoQueryHeader Is queryHeader Group By _Open.CustomersFrom, _Open.Customers, _Open.PartnerType, _Open.CurrencyName Into g = Group Select CustomersFrom, PartnerType, Customers, CurrencyName, BallanceHUF = g.Sum(Function(inv) inv.BallanceHUF), BallanceDEV = g.Sum(Function(inv) inv.BallanceDEV)


        ' For each group of opening rows with the same own company, customer, partner type and
        ' currency, one opening row is inserted with ForDelete False. It carries the summed HUF
        ' and foreign balances. For example, opening rows of -100 and 40 for one partner and
        ' currency yield one row of -60.
        For Each rowAcc In linqAcc

            Dim prj As New PartnerAccountConnectionInfoQueryRows(uow)
            prj.ForDelete = False
            prj.PartnerAccountConnectionInfoQueryHeader = queryHeader
            prj.CustomersFrom = rowAcc.CustomersFrom
            prj.Customers = rowAcc.Customers
            prj.PartnerType = rowAcc.PartnerType
            prj.CurrencyName = rowAcc.CurrencyName
            prj.RowType = ePACIQRows.eOpen
            prj.BallanceHUF = rowAcc.BallanceHUF
            prj.BallanceDEV = rowAcc.BallanceDEV

        Next
        uow.CommitChanges()
        ' delete nyitóegyenleg zárt számlák
        xpV = New XPCollection(Of PartnerAccountConnectionInfoQueryRows)(uow, CriteriaOperator.Parse("PartnerAccountConnectionInfoQueryHeader=? and RowType=0 and ForDelete=True", queryHeader), New SortProperty() {})

        ' Removes rows matching RowType 0 with ForDelete True. The summary rows just inserted
        ' carry ForDelete False, so this delete cannot remove them.
        uow.Delete(xpV)
        uow.CommitChanges()
        ' feltöltés számla sorok
        Dim linqAcc2 = From _Open In queryHeader.PartnerAccountConnectionInfoQueryRows Where _Open.RowType = ePACIQRows.eAccounts And _Open.PartnerAccountConnectionInfoQueryHeader Is queryHeader Group By _Open.CustomersFrom, _Open.Customers, _Open.PartnerType, _Open.CurrencyName, _Open.ConnectInfo Into g = Group Select CustomersFrom, PartnerType, Customers, CurrencyName, ConnectInfo, DocumentNumber = g.Max(Function(inv) inv.DocumentNumber), DateExecution = g.Max(Function(inv) inv.DateExecution), DatePayment = g.Max(Function(inv) inv.DatePayment), BallanceHUF = g.Sum(Function(inv) inv.BallanceHUF), BallanceDEV = g.Sum(Function(inv) inv.BallanceDEV), AmountHUF = g.Sum(Function(inv) inv.AmountHUF), AmountDEV = g.Sum(Function(inv) inv.AmountDEV)

        ' a kapcsolat ! hibákor !!

        For Each rowAcc2 In linqAcc2

            ' Account rows are grouped per partner, currency and ConnectInfo. DocumentNumber,
            ' DateExecution and DatePayment take the group maximum, and balances and amounts are
            ' summed. A summary row is inserted only if it passes the InfoType filter below.
            Dim ScInserAcc As Boolean = False


            ' eAll inserts every group.
            Select Case queryHeader.InfoType
                Case eInfoType.eAll
                    ScInserAcc = True
            End Select

            ' eOpen inserts a group only when its balance is non-zero after rounding: HUF to whole
            ' units, other currencies to two decimals. A HUF balance of 0.4 rounds to 0 and is
            ' dropped; a foreign balance of 0.006 rounds to 0.01 and is kept.
            Select Case queryHeader.InfoType
                Case eInfoType.eOpen
                    If rowAcc2.CurrencyName.ShortName = "HUF" Then
                        If Math.Round(rowAcc2.BallanceHUF, 0, MidpointRounding.AwayFromZero) <> 0 Then
                            ScInserAcc = True
                        End If
                    Else
                        If Math.Round(rowAcc2.BallanceDEV, 2, MidpointRounding.AwayFromZero) <> 0 Then
                            ScInserAcc = True
                        End If
                    End If
            End Select

            ' eClose is the inverse and keeps only groups whose rounded balance is zero. Which
            ' balance is tested depends on whether the currency's ShortName is "HUF".
            Select Case queryHeader.InfoType
                Case eInfoType.eClose
                    If rowAcc2.CurrencyName.ShortName = "HUF" Then
                        If Math.Round(rowAcc2.BallanceHUF, 0, MidpointRounding.AwayFromZero) = 0 Then
                            ScInserAcc = True
                        End If
                    Else
                        If Math.Round(rowAcc2.BallanceDEV, 2, MidpointRounding.AwayFromZero) = 0 Then
                            ScInserAcc = True
                        End If
                    End If
            End Select

            ' The new summary row carries ForDelete False, so the following delete of ForDelete
            ' rows cannot touch it.
            If ScInserAcc = True Then
                Dim prj As New PartnerAccountConnectionInfoQueryRows(uow)
                prj.ForDelete = False
                prj.PartnerAccountConnectionInfoQueryHeader = queryHeader
                prj.CustomersFrom = rowAcc2.CustomersFrom
                prj.Customers = rowAcc2.Customers
                prj.PartnerType = rowAcc2.PartnerType
                prj.CurrencyName = rowAcc2.CurrencyName
                prj.ConnectInfo = rowAcc2.ConnectInfo
                prj.DocumentNumber = rowAcc2.DocumentNumber
                prj.RowType = ePACIQRows.eAccounts
                prj.DatePayment = rowAcc2.DatePayment
                prj.DateExecution = rowAcc2.DateExecution
                prj.BallanceHUF = rowAcc2.BallanceHUF
                prj.BallanceDEV = rowAcc2.BallanceDEV
                prj.AmountHUF = rowAcc2.AmountHUF
                prj.AmountDEV = rowAcc2.AmountDEV
            End If
        Next
        uow.CommitChanges()
        ' delete zárt számla sorok
        xpV = New XPCollection(Of PartnerAccountConnectionInfoQueryRows)(uow, CriteriaOperator.Parse("PartnerAccountConnectionInfoQueryHeader=? and RowType=1 and ForDelete=True", queryHeader))

        ' Removes rows matching RowType 1 with ForDelete True. Groups rejected by the InfoType
        ' filter therefore disappear from the report entirely.
        uow.Delete(xpV)
        uow.CommitChanges()
        ' partner
        Dim linqPartner = From _Open In queryHeader.PartnerAccountConnectionInfoQueryRows Where _Open.PartnerAccountConnectionInfoQueryHeader Is queryHeader Group By _Open.CustomersFrom, _Open.Customers, _Open.PartnerType, _Open.CurrencyName Into g = Group Select CustomersFrom, PartnerType, Customers, CurrencyName, BallanceHUF = g.Sum(Function(inv) inv.BallanceHUF), BallanceDEV = g.Sum(Function(inv) inv.BallanceDEV)

        ' Partner totals group every remaining row of the header, opening, account and financial
        ' rows alike, by own company, customer, partner type and currency, without ConnectInfo.
        ' The same InfoType filter then decides which totals become partner rows.
        RaiseEvent InitWork(1, 1, linqPartner.Count)

        For Each rowPartner In linqPartner
            RaiseEvent DoWork()

            Dim ScInserAcc As Boolean = False


            Select Case queryHeader.InfoType
                Case eInfoType.eAll
                    ScInserAcc = True
            End Select

            Select Case queryHeader.InfoType
                Case eInfoType.eOpen
                    If rowPartner.CurrencyName.ShortName = "HUF" Then
                        If Math.Round(rowPartner.BallanceHUF, 0, MidpointRounding.AwayFromZero) <> 0 Then
                            ScInserAcc = True
                        End If
                    Else
                        If Math.Round(rowPartner.BallanceDEV, 2, MidpointRounding.AwayFromZero) <> 0 Then
                            ScInserAcc = True
                        End If
                    End If
            End Select

            Select Case queryHeader.InfoType
                Case eInfoType.eClose
                    If rowPartner.CurrencyName.ShortName = "HUF" Then
                        If Math.Round(rowPartner.BallanceHUF, 0, MidpointRounding.AwayFromZero) = 0 Then
                            ScInserAcc = True
                        End If
                    Else
                        If Math.Round(rowPartner.BallanceDEV, 2, MidpointRounding.AwayFromZero) = 0 Then
                            ScInserAcc = True
                        End If
                    End If
            End Select

            ' Partner rows store the group's currency in CurrencyName_Account, together with both
            ' summed balances.
            If ScInserAcc = True Then
                Dim partnerRow As New PartnerAccountConnectionInfoQueryPartner(uow)
                partnerRow.PartnerAccountConnectionInfoQueryHeader = queryHeader
                partnerRow.CustomersFrom = rowPartner.CustomersFrom
                partnerRow.Customers = rowPartner.Customers
                partnerRow.PartnerType = rowPartner.PartnerType
                partnerRow.CurrencyName_Account = rowPartner.CurrencyName
                partnerRow.BallanceDEV = rowPartner.BallanceDEV
                partnerRow.BallanceHUF = rowPartner.BallanceHUF
            End If
        Next
        uow.CommitChanges()
        ' confirmation számla
        ' BallanceHUF itt nem számla Ballance ??

        RaiseEvent FinalWork()
        ' For receivable rows, the invoice is matched by own company, customer and document
        ' number. When found, AmountNettoHUF and AmountVATHUF are reset and rebuilt from the
        ' invoice's VAT rows, so repeated runs do not accumulate.
        RaiseEvent InitWork(1, 1, queryHeader.PartnerAccountConnectionInfoQueryRows.Count)
        For Each rowAcc As PartnerAccountConnectionInfoQueryRows In queryHeader.PartnerAccountConnectionInfoQueryRows
            RaiseEvent DoWork()


            ' Only receivable rows are matched against invoices; rows of other partner types keep
            ' their amounts unchanged.
            If rowAcc.PartnerType = ePartnerType.eReceivables Then
                Dim acchead = uow.FindObject(Of InvoiceHeader)(CriteriaOperator.Parse("CustomersFrom.Oid=? and Customers.Oid=? and DocumentNumber=?", rowAcc.CustomersFrom.Oid, rowAcc.Customers.Oid, rowAcc.DocumentNumber))

                If acchead IsNot Nothing Then
                    rowAcc.AmountNettoHUF = 0
                    rowAcc.AmountVATHUF = 0
                    For Each rowVat In acchead.InvoiceVATRows
                        rowAcc.AmountNettoHUF += rowVat.AmountNettoHUF
                        rowAcc.AmountVATHUF += rowVat.AmountVATHUF
                    Next
                End If
            End If
        Next
        uow.CommitChanges()
        RaiseEvent FinalWork()

        ' Refreshing through the frame's RefreshController reloads the view so it shows rows
        ' written through the separate UnitOfWork; it is skipped when the refresh action is
        ' disabled.
        Dim rrc As RefreshController = Frame.GetController(Of RefreshController)()
        If rrc.RefreshAction.Enabled Then
            rrc.RefreshAction.DoExecute()
        End If
        End Using

    End Sub

    Public Function Query1() As IQueryable

    End Function

    ''' <summary>
    ''' Opens a multi-selection list of Customers in its own object space, using the view id that
    ''' OnActivated treats as a picker.
    ''' </summary>
    Private Sub aSelectCustomers_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aSelectCustomers.CustomizePopupWindowParams
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim osPopup As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim cs As New CollectionSource(osPopup, GetType(Customers))
        e.View = Application.CreateListView("Customers_ListView_Select", cs, True)
    End Sub


    ''' <summary>
    ''' Adds one link row per customer picked in the popup to the header that owns this nested list.
    ''' </summary>
    Private Sub aSelectCustomers_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aSelectCustomers.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Using uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        ' The header is the master object of the nested list's property collection source.
        Dim queryHeader As PartnerAccountConnectionInfoQueryHeader = TryCast((TryCast(View, ListView).CollectionSource), PropertyCollectionSource).MasterObject
        If queryHeader Is Nothing Then
            Return
        End If
        If e.PopupWindow.View.SelectedObjects.Count > 0 Then
            ' There is no check against existing links, so picking a customer already linked adds
            ' another link row.
            For Each row As Customers In e.PopupWindow.View.SelectedObjects

                Dim itemPr As PartnerAccountConnectionInfoQuerySelectedCustomers
                itemPr = New PartnerAccountConnectionInfoQuerySelectedCustomers(uow)
                ' Header and customer are reloaded in the UnitOfWork by Oid, because the picked
                ' objects belong to the popup's object space and cannot be assigned across
                ' sessions.
                itemPr.PartnerAccountConnectionInfoQueryHeader = uow.GetObjectByKey(Of PartnerAccountConnectionInfoQueryHeader)(queryHeader.Oid)
                itemPr.Customers = uow.GetObjectByKey(Of Customers)(row.Oid)
            Next
            uow.CommitChanges()
        End If

        ' The links were committed through a separate UnitOfWork, so the nested frame's object
        ' space is refreshed to show them.
        Dim nestedFrame As NestedFrame = TryCast(Me.Frame, NestedFrame)
        If nestedFrame IsNot Nothing Then
            Dim detailView As DevExpress.ExpressApp.View = nestedFrame.View
            detailView.ObjectSpace.Refresh()
        End If
        End Using

    End Sub


    ''' <summary>
    ''' Same picker as for customers, but over CustomersFrom records with the
    ''' "CustomersFrom_ListView_Select" view id.
    ''' </summary>
    Private Sub aSelectCustomersFrom_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aSelectCustomersFrom.CustomizePopupWindowParams
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim osPopup As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim cs As New CollectionSource(osPopup, GetType(CustomersFrom))
        e.View = Application.CreateListView("CustomersFrom_ListView_Select", cs, True)
    End Sub


    ''' <summary>
    ''' Mirrors aSelectCustomers_Execute for own companies. It creates one link row per pick,
    ''' reloads the objects by Oid into the UnitOfWork, and then refreshes the nested frame.
    ''' </summary>
    Private Sub aSelectCustomersFrom_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aSelectCustomersFrom.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Using uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        Dim queryHeader As PartnerAccountConnectionInfoQueryHeader = TryCast((TryCast(View, ListView).CollectionSource), PropertyCollectionSource).MasterObject
        If queryHeader Is Nothing Then
            Return
        End If
        If e.PopupWindow.View.SelectedObjects.Count > 0 Then
            For Each row As CustomersFrom In e.PopupWindow.View.SelectedObjects

                Dim itemPr As PartnerAccountConnectionInfoQuerySelectedCustomersFrom
                itemPr = New PartnerAccountConnectionInfoQuerySelectedCustomersFrom(uow)
                itemPr.PartnerAccountConnectionInfoQueryHeader = uow.GetObjectByKey(Of PartnerAccountConnectionInfoQueryHeader)(queryHeader.Oid)
                itemPr.CustomersFrom = uow.GetObjectByKey(Of CustomersFrom)(row.Oid)
            Next
            uow.CommitChanges()
        End If

        Dim nestedFrame As NestedFrame = TryCast(Me.Frame, NestedFrame)
        If nestedFrame IsNot Nothing Then
            Dim detailView As DevExpress.ExpressApp.View = nestedFrame.View
            detailView.ObjectSpace.Refresh()
        End If
        End Using

    End Sub


    ''' <summary>
    ''' Uses the first selected query row's own company, customer, partner type and connection info,
    ''' and hands them with a fresh object space to ViewPDCI.ViewPDCIDetail.
    ''' </summary>
    Private Sub aViewPCID_PACIQ_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewPCID_PACIQ.Execute
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim osp As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim pr As PartnerAccountConnectionInfoQueryRows = TryCast(View.SelectedObjects(0), PartnerAccountConnectionInfoQueryRows)

        ViewPDCI.ViewPDCIDetail(os, Application, e, pr.CustomersFrom, pr.Customers, pr.PartnerType, pr.ConnectInfo)

    End Sub
    ''' <summary>
    ''' Calls GLFunctions.ReconfigurePCI once per selected query row, with that row's partner keys
    ''' and connection info, raising one progress step per row.
    ''' </summary>
    Private Sub aPCICheck_PACIQ_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPCICheck_PACIQ.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        For Each grp As PartnerAccountConnectionInfoQueryRows In View.SelectedObjects
            RaiseEvent DoWork()


            GLFunctions.ReconfigurePCI(uow, grp.CustomersFrom, grp.Customers, grp.PartnerType, grp.ConnectInfo)
        Next

        RaiseEvent FinalWork()
    End Sub

    ''' <summary>
    ''' Prepares a RateDiffPopUp in a fresh object space with today's date as the default posting
    ''' date, and shows it as the rounding dialog.
    ''' </summary>
    Private Sub aCreateRounding_PACIQ_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateRounding_PACIQ.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim apr As RateDiffPopUp = os.CreateObject(Of RateDiffPopUp)()

        noselect = True
        apr.DateExecution = Now()

        e.View = Application.CreateDetailView(os, "RateDiffPopUp_DetailView", False, apr)
    End Sub

    ''' <summary>
    ''' Posts one GL document that closes the balances of the rows in `selection` against the
    ''' rounding win or loss accounts. The accounts come from the rate-difference parameter for the
    ''' year of the chosen date.
    ''' </summary>
    Private Sub aCreateRounding_PACIQ_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateRounding_PACIQ.Execute

        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Using uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        Dim pr As RateDiffPopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), RateDiffPopUp)
        Dim PCIRow As PartnerAccountConnectionInfoQueryRows
        Dim glw As GLMixed = Nothing
        Dim glrW As GLRows
        Dim ChartAc As ChartOfAccounts = Nothing
        Dim ChartAccRef As ChartOfAccounts = Nothing
        Dim ControllingRef As Controlling = Nothing
        Dim mixedNG As GLMixedNG
        Dim CurrencyRate As Double = 1


        ' The first GLHeader_RateDiffParameter found ("1=1" matches any record) supplies the
        ' rounding accounts and controlling codes. Without it, or without either account for the
        ' year, the action stops with an exception.
        Dim rateDiffParameter As GLHeader_RateDiffParameter = os.FindObject(Of GLHeader_RateDiffParameter)(CriteriaOperator.Parse("1=1"))
        If rateDiffParameter Is Nothing Then
            Throw (New Exception("*Nincs beállítva az elengedési paraméter !"))
        End If
        Dim accRoundingWin As ChartOfAccounts = rateDiffParameter.GetChartOfAccounts(pr.DateExecution.Year, eWinLoss.eRoundingWin)
        Dim accRoundingLoss As ChartOfAccounts = rateDiffParameter.GetChartOfAccounts(pr.DateExecution.Year, eWinLoss.eRoundingLoss)

        Dim ContRoundWin As Controlling = rateDiffParameter.Controlling_Rounding_Win
        Dim ContRoundLoss As Controlling = rateDiffParameter.Controlling_Rounding_Loss

        If accRoundingLoss Is Nothing Or accRoundingWin Is Nothing Then
            Throw (New Exception("*Nincs beállítva az elengedési paraméter !"))
        End If
        Dim CurrencyName As CurrencyName = Nothing
        Dim CustomersFrom As CustomersFrom = Nothing
        Dim cntFirst As Int64 = 0
        Dim sumHUFDr As Double = 0
        Dim sumHUFCr As Double = 0
        Dim sumForeDr As Double = 0
        Dim sumForeCr As Double = 0

        ' Returns without posting anything when the selection is empty.
        If selection.Count <= 0 Then
            Return
        End If
        ' The first row fixes the own company, the currency and the rate. Every other row must
        ' match the first row's CustomersFrom and CurrencyName, or the action fails before
        ' anything is created.
        For Each row As PartnerAccountConnectionInfoQueryRows In selection
            If cntFirst = 0 Then
                CustomersFrom = row.CustomersFrom
                CurrencyName = row.CurrencyName
                If row.AmountDEV = 0 Then
                Else
                    ' The rate is the first row's HUF amount divided by its foreign amount. For
                    ' example, AmountHUF 39000 and AmountDEV 100 give 390. The rate stays 1 when
                    ' AmountDEV is zero.
                    CurrencyRate = row.AmountHUF / row.AmountDEV
                End If
                cntFirst = 1
            End If

            If row.CustomersFrom.Oid <> CustomersFrom.Oid Then
                Throw (New Exception("*Csak azonos saját cégű sorok jelölhető ki egyszerre !"))
            End If
            If row.CurrencyName.Oid <> CurrencyName.Oid Then
                Throw (New Exception("*Csak azonos devizával rendelkező sorok jelölhető ki egyszerre !"))
            End If

        Next


        ' fejléc
        glw = os.CreateObject(Of GLMixed)()

        ' A single GLMixed header serves all rows. Its document number comes from the own
        ' company's GLMixedNG rounding number generator when one exists.
        glw.CustomersFrom = CustomersFrom
        mixedNG = os.FindObject(Of GLMixedNG)(CriteriaOperator.Parse("CustomersFrom=?", glw.CustomersFrom), True)
        If Not mixedNG Is Nothing Then
            If glw.DocumentNumber = "" Then
                glw.DocumentNumber = mixedNG.NumberGenerator.GetNewNumber(mixedNG.NumberGenerator_Rounding, "", "")
            End If
        End If
        glw.DateExecution = pr.DateExecution
        glw.DateCreated = pr.DateExecution
        glw.NoteHeader = pr.Description
        glw.GLDocumentType = eGLDocumentType.eGLRateDiff
        glw.IsEditable = False
        glw.IsStorno = False


        ' Each row resets its four sums and then picks the debit-side account (ChartAc), the
        ' counter account (ChartAccRef) and the controlling code from its partner type and balance
        ' sign. A zero balance takes the Else branch with an amount of 0.
        For Each row As PartnerAccountConnectionInfoQueryRows In selection
            glw.CurrencyName = row.CurrencyName
            sumHUFCr = 0
            sumHUFDr = 0
            sumForeDr = 0
            sumForeCr = 0
            If row.CurrencyName.ShortName = "HUF" Then
                Select Case row.PartnerType

                    Case ePartnerType.ePayabels
                        ' For a payable with a positive balance, the partner's in-mode account is
                        ' paired with the rounding-win account and the amount goes to the debit
                        ' sum. Otherwise the rounding-loss account is paired with the partner
                        ' account on the credit side. Receivables mirror this with the out-mode
                        ' account and swapped win/loss.
                        If row.BallanceHUF > 0 Then
                            ChartAc = row.Customers.CustomersGLParameters.GetChartOfAccounts(glw.DateExecution.Year, eVATMode.eIn)
                            ChartAccRef = accRoundingWin
                            ControllingRef = ContRoundWin
                            sumHUFDr = Math.Abs(row.BallanceHUF)
                        Else
                            ChartAc = accRoundingLoss
                            ChartAccRef = row.Customers.CustomersGLParameters.GetChartOfAccounts(glw.DateExecution.Year, eVATMode.eIn)
                            ControllingRef = ContRoundLoss
                            sumHUFCr = Math.Abs(row.BallanceHUF)
                        End If
                    Case ePartnerType.eReceivables
                        If row.BallanceHUF > 0 Then
                            ChartAc = accRoundingLoss
                            ChartAccRef = row.Customers.CustomersGLParameters.GetChartOfAccounts(glw.DateExecution.Year, eVATMode.eOut)
                            ControllingRef = ContRoundLoss
                            sumHUFCr = Math.Abs(row.BallanceHUF)
                        Else
                            ChartAc = row.Customers.CustomersGLParameters.GetChartOfAccounts(glw.DateExecution.Year, eVATMode.eOut)
                            ChartAccRef = accRoundingWin
                            ControllingRef = ContRoundWin
                            sumHUFDr = Math.Abs(row.BallanceHUF)
                        End If
                End Select
            Else
                Select Case row.PartnerType
                    Case ePartnerType.ePayabels
                        If row.BallanceDEV > 0 Then
                            ChartAc = row.Customers.CustomersGLParameters.GetChartOfAccounts(glw.DateExecution.Year, eVATMode.eIn)
                            ChartAccRef = accRoundingWin
                            ControllingRef = ContRoundWin
                            sumForeDr = Math.Abs(row.BallanceDEV)
                        Else
                            ChartAc = accRoundingLoss
                            ChartAccRef = row.Customers.CustomersGLParameters.GetChartOfAccounts(glw.DateExecution.Year, eVATMode.eIn)
                            ControllingRef = ContRoundLoss
                            sumForeCr = Math.Abs(row.BallanceDEV)
                        End If
                    Case ePartnerType.eReceivables
                        If row.BallanceDEV > 0 Then
                            ChartAc = accRoundingLoss
                            ChartAccRef = row.Customers.CustomersGLParameters.GetChartOfAccounts(glw.DateExecution.Year, eVATMode.eOut)
                            ControllingRef = ContRoundLoss
                            sumForeCr = Math.Abs(row.BallanceDEV)
                        Else
                            ChartAc = row.Customers.CustomersGLParameters.GetChartOfAccounts(glw.DateExecution.Year, eVATMode.eOut)
                            ChartAccRef = accRoundingWin
                            ControllingRef = ContRoundWin
                            sumForeDr = Math.Abs(row.BallanceDEV)
                        End If
                End Select

            End If
            ' Each selected row gets its own GL row under the shared header; the sums above fill
            ' the In (credit) and Out (debit) fields.
            glrW = os.CreateObject(Of GLRows)()
            glrW.GLHeader = glw
            If row.CurrencyName.ShortName = "HUF" Then


                glrW.InAmountHUF = sumHUFCr
                glrW.OutAmountHUF = sumHUFDr
                glrW.InAmountDEV = 0
                glrW.OutAmountDEV = 0
                glrW.AddGLRows(glw, ChartAc, ChartAccRef, 0, Math.Abs(row.BallanceHUF), Nothing, row.Customers, Date.MinValue, Nothing, "", Nothing, ControllingRef, Nothing, Nothing, Nothing, row.ConnectInfo, eGLRowsTypeVAT.eNettoRow, Guid.NewGuid(), eTransactionType.eNotSet, eCashType.ePartner, row.PartnerType)

            Else
                ' Foreign rows use the first row's rate for HUF values, rounded to whole units
                ' away from zero. For example, a credit of 2.5 at rate 390 gives InAmountHUF 975
                ' with InAmountDEV 2.5.
                glw.CurrencyRate = CurrencyRate

                glrW.InAmountHUF = Math.Round(sumForeCr * CurrencyRate, 0, MidpointRounding.AwayFromZero)
                glrW.OutAmountHUF = Math.Round(sumForeDr * CurrencyRate, 0, MidpointRounding.AwayFromZero)
                glrW.InAmountDEV = sumForeCr
                glrW.OutAmountDEV = sumForeDr
                glrW.AddGLRows(glw, ChartAc, ChartAccRef, Math.Abs(row.BallanceDEV), Math.Round(Math.Abs(row.BallanceDEV) * CurrencyRate, 0, MidpointRounding.AwayFromZero), Nothing, row.Customers, Date.MinValue, Nothing, "", Nothing, ControllingRef, Nothing, Nothing, Nothing, row.ConnectInfo, eGLRowsTypeVAT.eNettoRow, Guid.NewGuid(), eTransactionType.eNotSet, eCashType.ePartner, row.PartnerType)


            End If
            ' Each row's posting is committed to the view's object space before ReconfigurePCI
            ' runs for that row's partner keys and connection info, which is called with the
            ' separate UnitOfWork.
            os.CommitChanges()


            GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, row.ConnectInfo)

        Next
        ' After all rows, a last commit and a refresh reload the list, and noselect is reset to
        ' False.
        os.CommitChanges()
        Dim RefreshController As RefreshController = Frame.GetController(Of RefreshController)()
        RefreshController.RefreshAction.DoExecute()
        noselect = False
        End Using
    End Sub


End Class
