' Controls which standard list and detail actions are available on the cost-record Excel views,
' and supplies the actions that link cost-record events to contract rows and fill a cost record
' with immovables. OnActivated switches off built-in controllers for each listed view ID, and
' OnDeactivated switches the same ones back on, so both methods must list the same view IDs and
' controllers. Contract rows are created in one of two ways: by copying the earliest matching
' contract row under a Ready or Signed contract, or from a popup form plus a chosen contract. The
' import action builds a throwaway price list of every apartment, garage, office and container in
' a separate object space. It then copies the rows picked there into the view's own object space
' before committing.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.Utils
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.Xpo.Helpers
Imports DevExpress.Data.Filtering

Partial Public Class ImmovablesCostRecordExcelVC
    Inherits DevExpress.ExpressApp.ViewController
    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Registers the designer-created actions held in components with this controller, so the
        ' Execute and CustomizePopupWindowParams handlers below are wired to them.
        Me.RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        ' Perform various tasks depending on the target View.
        MyBase.OnActivated()
        ' Both contract-row actions are switched off on every activation and switched on again
        ' only for the events list view. This way they cannot stay visible on another view after
        ' an earlier view enabled them, which is also why OnDeactivated leaves them alone.
        Frame.GetController(Of ImmovablesCostRecordExcelVC).aCreateContractRows_Costs.Active("") = False
        Frame.GetController(Of ImmovablesCostRecordExcelVC).aRemoveContractRows_Costs.Active("") = False


        If View.Id = "ImmovablesCostRecordEvents_ListView" Then
            Frame.GetController(Of ImmovablesCostRecordExcelVC).aCreateContractRows_Costs.Active("") = True
            Frame.GetController(Of ImmovablesCostRecordExcelVC).aRemoveContractRows_Costs.Active("") = True
        End If

        '-------------------------------------------------------------------------
        If View.Id = "ImmovablesCostRecordExcel_ListView" Then
            ' Cloning and deleting are blocked on the Excel record list and detail views. The
            ' matching lines in OnDeactivated lift the same lock with the same key.
            Frame.GetController(Of CloneObjectViewController).Active("") = False
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
        End If

        If View.Id = "ImmovablesCostRecordExcel_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active("") = False
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
        End If

        '--------------------------ImmovablesCostRecordExcelMainGroup
        If View.Id = "ImmovablesCostRecordExcel_ImmovablesCostRecordExcelMainGroup_ListView" Then
            ' The main-group nested list becomes read-only: no editing, deleting, linking,
            ' creating or cloning, and no opening of the current row through
            ' ListViewProcessCurrentObjectController.
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active("") = False
            Frame.GetController(Of DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of CloneObjectViewController).Active("") = False
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = False
        End If

        If View.Id = "ImmovablesCostRecordExcel_ImmovablesCostRecordExcelImmovables_ListView" Then
            ' On the immovables nested list, rows cannot be created, linked, cloned or opened.
            ' DeleteObjectsViewController stays active, so rows can still be removed here, and the
            ' shown code adds rows to this collection only through aImportImmovables_Execute.
            Frame.GetController(Of NewObjectViewController).Active("") = False
            Frame.GetController(Of LinkUnlinkController).Active("") = False
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = False
            Frame.GetController(Of CloneObjectViewController).Active("") = False
        End If

    End Sub
    ''' <summary>
    ''' Restores every controller that OnActivated switched off for the same view ID. If a view ID
    ''' or controller is added there without being mirrored here, that controller stays switched off
    ''' in the frame after the view is left.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()

        If View.Id = "ImmovablesCostRecordExcel_ListView" Then
            Frame.GetController(Of CloneObjectViewController).Active("") = True
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
        End If

        If View.Id = "ImmovablesCostRecordExcel_DetailView" Then
            Frame.GetController(Of CloneObjectViewController).Active("") = True
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
        End If

        '--------------------------ImmovablesCostRecordExcelMainGroup
        If View.Id = "ImmovablesCostRecordExcel_ImmovablesCostRecordExcelMainGroup_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active("") = True
            Frame.GetController(Of DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of LinkUnlinkController).Active("") = True
            Frame.GetController(Of NewObjectViewController).Active("") = True
            Frame.GetController(Of CloneObjectViewController).Active("") = True
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = True
        End If

        If View.Id = "ImmovablesCostRecordExcel_ImmovablesCostRecordExcelImmovables_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active("") = True
            Frame.GetController(Of LinkUnlinkController).Active("") = True
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active("") = True
            Frame.GetController(Of CloneObjectViewController).Active("") = True
        End If

    End Sub

    ''' <summary>
    ''' For each selected event without a contract row, finds contract rows with the same
    ''' controlling and unique object under a Ready or Signed contract. It copies the earliest of
    ''' them as a template and links the copy to the event. Events already linked, or with no
    ''' matching row, are skipped without a message.
    ''' </summary>
    Private Sub aCreateContractRows_Costs_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreateContractRows_Costs.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim xpc As XPCollection(Of ContractRows)
        Dim newcontractrows As ContractRows
        For Each r As ImmovablesCostRecordEvents In View.SelectedObjects
            If r.ContractRows Is Nothing Then
                ' The criteria values are read through the event's ImmovablesCostRecord, its group
                ' and its Immovables, so each selected event needs all of these set.
                xpc = New XPCollection(Of ContractRows)(os.Session, CriteriaOperator.Parse("Controlling=? and UniqueObjects=? and Contracts.State in ('Ready','Signed')", r.ImmovablesCostRecord.ImmovablesCostRecordGroup.Controlling, r.ImmovablesCostRecord.Immovables.UniqueObjects))
                ' The sort is added before Count is read, which is when the collection loads, so
                ' xpc(0) is the match with the earliest DateExecution. For example, with three
                ' matches, the one executed first supplies the contract, cost fields, currency and
                ' VAT.
                xpc.Sorting.Add(New SortProperty("DateExecution", SortingDirection.Ascending))

                If xpc.Count > 0 Then
                    newcontractrows = os.CreateObject(Of ContractRows)

                    newcontractrows.Contracts = xpc(0).Contracts
                    newcontractrows.ContractRowsType = xpc(0).ContractRowsType
                    newcontractrows.Controlling = xpc(0).Controlling
                    newcontractrows.CostHolder = xpc(0).CostHolder
                    newcontractrows.CostPlace = xpc(0).CostPlace
                    newcontractrows.CurrencyName = xpc(0).CurrencyName
                    newcontractrows.CurrencyRate = xpc(0).CurrencyRate
                    ' Date, description, HUF net price and invoice period come from the event, and
                    ' the foreign-currency price is forced to 0. Every other field is taken from
                    ' the template row.
                    newcontractrows.DateExecution = r.ReadDate
                    newcontractrows.Description = r.Description_ContractRows
                    newcontractrows.MileStone = xpc(0).MileStone
                    newcontractrows.NettoPriceDEV = 0
                    newcontractrows.NettoPriceHUF = r.ReadedValueSumPrice
                    newcontractrows.PaymentOption = xpc(0).PaymentOption
                    newcontractrows.QTT = xpc(0).QTT
                    newcontractrows.QualityOption = xpc(0).QualityOption
                    newcontractrows.ShipmentOption = xpc(0).ShipmentOption
                    newcontractrows.ShortName = xpc(0).ShortName
                    newcontractrows.UniqueObjects = xpc(0).UniqueObjects
                    newcontractrows.Units = xpc(0).Units
                    newcontractrows.VAT = xpc(0).VAT
                    newcontractrows.JobNumberObjects = xpc(0).JobNumberObjects
                    newcontractrows.InvoicePeriod = r.InvoicePeriod

                    ' The link is set on both sides, the contract row's back-reference and the
                    ' event's ContractRows, so that aRemoveContractRows_Costs_Execute can later
                    ' clear both.
                    newcontractrows.ImmovablesCostRecordEvents = r

                    r.ContractRows = newcontractrows
                    r.Save()
                    ' Commits inside the loop, so each event is saved on its own. If a later
                    ' commit fails, events processed before it stay linked.
                    os.CommitChanges()

                End If
            End If
        Next
        ' Refreshes the list so the new ContractRows links show for the processed events.
        View.Refresh()
    End Sub

    ''' <summary>
    ''' Detaches the contract row from each selected event, but only when that row has no
    ''' InvoiceRows; invoiced rows stay linked. The ContractRows object itself is kept: only both
    ''' references are cleared, and each event is committed separately.
    ''' </summary>
    Private Sub aRemoveContractRows_Costs_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aRemoveContractRows_Costs.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        For Each r As ImmovablesCostRecordEvents In View.SelectedObjects

            If Not r.ContractRows Is Nothing Then
                If r.ContractRows.InvoiceRows Is Nothing Then

                    r.ContractRows.ImmovablesCostRecordEvents = Nothing
                    r.ContractRows.Save()
                    r.ContractRows = Nothing
                    r.Save()

                    os.CommitChanges()


                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the popup content in a fresh object space: an unsaved ImmovablesPriceListHeader with
    ''' one row for every Apartments, Garages, Offices and Container object found. The user can then
    ''' pick from all of them in the four row lists of the finder detail view.
    ''' </summary>
    Private Sub aImportImmovables_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aImportImmovables.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim Head As ImmovablesPriceListHeader = os.CreateObject(Of ImmovablesPriceListHeader)


        ' An XPCollection with no criteria loads all persistent objects of its type, so the popup
        ' grows with the total number of immovables of each kind.
        Dim xpc_APartment As New XPCollection(Of Apartments)(os.Session)
        Dim newIP_APartment As ImmovablesPriceListRowsA
        For Each rd As Apartments In xpc_APartment
            newIP_APartment = os.CreateObject(Of ImmovablesPriceListRowsA)
            newIP_APartment.ImmovablesPriceListHeader = Head
            newIP_APartment.Apartments = rd
            Head.ImmovablesPriceListRowsA.Add(newIP_APartment)
        Next

        Dim xpc_Garages As New XPCollection(Of Garages)(os.Session)
        Dim newIP_Garages As ImmovablesPriceListRowsG
        For Each rd As Garages In xpc_Garages
            newIP_Garages = os.CreateObject(Of ImmovablesPriceListRowsG)
            newIP_Garages.ImmovablesPriceListHeader = Head
            newIP_Garages.Garages = rd
            Head.ImmovablesPriceListRowsG.Add(newIP_Garages)
        Next
        Dim xpc_Offices As New XPCollection(Of Offices)(os.Session)
        Dim newIP_Offices As ImmovablesPriceListRowsO
        For Each rd As Offices In xpc_Offices
            newIP_Offices = os.CreateObject(Of ImmovablesPriceListRowsO)
            newIP_Offices.ImmovablesPriceListHeader = Head
            newIP_Offices.Offices = rd
            Head.ImmovablesPriceListRowsO.Add(newIP_Offices)
        Next
        Dim xpc_Containers As New XPCollection(Of Container)(os.Session)
        Dim newIP_Containers As ImmovablesPriceListRowsC
        For Each rd As Container In xpc_Containers
            newIP_Containers = os.CreateObject(Of ImmovablesPriceListRowsC)
            newIP_Containers.ImmovablesPriceListHeader = Head
            newIP_Containers.Container = rd
            Head.ImmovablesPriceListRowsC.Add(newIP_Containers)
        Next

        e.View = Application.CreateDetailView(os, "ImmovablesPriceListHeader_DetailView_Finder", False, Head)
        ' The object space was created here rather than taken from the view, so it is disposed
        ' when the popup closes. Nothing in it is committed, and aImportImmovables_Execute rolls
        ' it back.
        AddHandler e.View.Closed, Sub(s As Object, a As EventArgs) os.Dispose()

    End Sub
    ''' <summary>
    ''' Copies the immovables selected in the four popup row lists into the master
    ''' ImmovablesCostRecordExcel of the current nested list view, creating one
    ''' ImmovablesCostRecordExcelImmovables row per selection.
    ''' </summary>
    Private Sub aImportImmovables_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aImportImmovables.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The master object is taken from the nested list view's PropertyCollectionSource, so this
        ' action expects to run in a ListView nested under an ImmovablesCostRecordExcel. If the
        ' master is of another type, Head is Nothing and no rows are added, though the popup is
        ' still rolled back and the view's object space still committed.
        Dim Head As ImmovablesCostRecordExcel = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, ImmovablesCostRecordExcel)

        Dim newICREI As ImmovablesCostRecordExcelImmovables

        Dim popupDetailView As DetailView = TryCast(e.PopupWindow.View, DetailView)
        Dim rowsListView As ListView = Nothing
        If Not Head Is Nothing Then
            If Not popupDetailView Is Nothing Then
                ' Each row list is found by its property name in the popup detail view. A missing
                ' editor or list view just skips that kind of immovable.
                Dim plist As ListPropertyEditor = CType(popupDetailView.FindItem("ImmovablesPriceListRowsA"), ListPropertyEditor)
                If Not plist Is Nothing Then
                    rowsListView = plist.ListView
                    If Not rowsListView Is Nothing Then
                        For Each rd As ImmovablesPriceListRowsA In rowsListView.SelectedObjects
                            newICREI = os.CreateObject(Of ImmovablesCostRecordExcelImmovables)
                            newICREI.ImmovablesCostRecordExcel = Head
                            ' rd belongs to the popup's separate object space, so the immovable is
                            ' fetched by the same Oid into the view's object space before being
                            ' assigned. Selecting an immovable already in the record adds a second
                            ' row, because existing rows are not checked.
                            newICREI.Immovables = os.GetObjectByKey(Of Immovables)(rd.Apartments.Oid)
                            Head.ImmovablesCostRecordExcelImmovables.Add(newICREI)
                        Next
                    End If
                End If
                plist = CType(popupDetailView.FindItem("ImmovablesPriceListRowsG"), ListPropertyEditor)
                If Not plist Is Nothing Then
                    rowsListView = plist.ListView
                    If Not rowsListView Is Nothing Then
                        For Each rd As ImmovablesPriceListRowsG In rowsListView.SelectedObjects
                            newICREI = os.CreateObject(Of ImmovablesCostRecordExcelImmovables)
                            newICREI.ImmovablesCostRecordExcel = Head
                            newICREI.Immovables = os.GetObjectByKey(Of Immovables)(rd.Garages.Oid)
                            Head.ImmovablesCostRecordExcelImmovables.Add(newICREI)
                        Next
                    End If
                End If
                plist = CType(popupDetailView.FindItem("ImmovablesPriceListRowsO"), ListPropertyEditor)
                If Not plist Is Nothing Then
                    rowsListView = plist.ListView
                    If Not rowsListView Is Nothing Then
                        For Each rd As ImmovablesPriceListRowsO In rowsListView.SelectedObjects
                            newICREI = os.CreateObject(Of ImmovablesCostRecordExcelImmovables)
                            newICREI.ImmovablesCostRecordExcel = Head
                            newICREI.Immovables = os.GetObjectByKey(Of Immovables)(rd.Offices.Oid)
                            Head.ImmovablesCostRecordExcelImmovables.Add(newICREI)
                        Next
                    End If
                End If
                plist = CType(popupDetailView.FindItem("ImmovablesPriceListRowsC"), ListPropertyEditor)
                If Not plist Is Nothing Then
                    rowsListView = plist.ListView
                    If Not rowsListView Is Nothing Then
                        For Each rd As ImmovablesPriceListRowsC In rowsListView.SelectedObjects
                            newICREI = os.CreateObject(Of ImmovablesCostRecordExcelImmovables)
                            newICREI.ImmovablesCostRecordExcel = Head
                            newICREI.Immovables = os.GetObjectByKey(Of Immovables)(rd.Container.Oid)
                            Head.ImmovablesCostRecordExcelImmovables.Add(newICREI)
                        Next
                    End If
                End If

            End If
        End If
        ' Rolling back the popup object space discards the temporary header and price-list rows.
        ' Committing the view's object space then saves only the new
        ' ImmovablesCostRecordExcelImmovables rows.
        e.PopupWindow.View.ObjectSpace.Rollback()
        os.CommitChanges()

    End Sub


    ''' <summary>
    ''' Prepares a form object for creating one contract row for the first selected event, prefilled
    ''' from that event's cost-record group and immovable.
    ''' </summary>
    Private Sub aCreateContractRows_Costs_FromContract_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateContractRows_Costs_FromContract.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim ICRCR As ImmovablesCostRecordContactRow
        ' Only the first selected object is used. If it is not an event, or its record or group is
        ' missing, e.View is left unset.
        Dim ICRE As ImmovablesCostRecordEvents = TryCast(View.SelectedObjects(0), ImmovablesCostRecordEvents)
        If Not ICRE Is Nothing Then
            If Not ICRE.ImmovablesCostRecord Is Nothing Then
                If Not ICRE.ImmovablesCostRecord.ImmovablesCostRecordGroup Is Nothing Then
                    ICRCR = os.CreateObject(Of ImmovablesCostRecordContactRow)
                    If Not ICRE.ImmovablesCostRecord.ImmovablesCostRecordGroup.Controlling Is Nothing Then
                        ' Each reference is loaded by Oid into the new object space, because XPO
                        ' does not allow an object from the view's session to be assigned to an
                        ' object in another session.
                        ICRCR.Controlling = os.GetObjectByKey(Of Controlling)(ICRE.ImmovablesCostRecord.ImmovablesCostRecordGroup.Controlling.Oid)
                    End If
                    If Not ICRE.ImmovablesCostRecord.ImmovablesCostRecordGroup.CostHolder Is Nothing Then
                        ICRCR.CostHolder = os.GetObjectByKey(Of CostHolder)(ICRE.ImmovablesCostRecord.ImmovablesCostRecordGroup.CostHolder.Oid)
                    End If
                    If Not ICRE.ImmovablesCostRecord.ImmovablesCostRecordGroup.CostPlace Is Nothing Then
                        ICRCR.CostPlace = os.GetObjectByKey(Of CostPlace)(ICRE.ImmovablesCostRecord.ImmovablesCostRecordGroup.CostPlace.Oid)
                    End If
                    ' UniqueObjects is taken from the record's Immovables, which the code expects
                    ' to be set.
                    If Not ICRE.ImmovablesCostRecord.Immovables.UniqueObjects Is Nothing Then
                        ICRCR.UniqueObjects = os.GetObjectByKey(Of UniqueObjects)(ICRE.ImmovablesCostRecord.Immovables.UniqueObjects.Oid)
                    End If
                    e.View = Application.CreateDetailView(os, "ImmovablesCostRecordContactRow_DetailView", True, ICRCR)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Creates one fixed-type contract row for the first selected event from the contract picked in
    ''' the popup and the values entered in the form, then links it to the event and commits.
    ''' </summary>
    Private Sub aCreateContractRows_Costs_FromContract_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateContractRows_Costs_FromContract.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim ICRCR As ImmovablesCostRecordContactRow = TryCast(e.PopupWindow.View.CurrentObject, ImmovablesCostRecordContactRow)
        Dim IRE As ImmovablesCostRecordEvents = CType(View.SelectedObjects(0), ImmovablesCostRecordEvents)
        Dim newcr As ContractRows
        ' Currency, unit and VAT defaults are looked up in the view's object space. FindObject
        ' gives Nothing when no object matches, and that Nothing is then stored on the new row.
        Dim cn As CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
        Dim un As Units = os.FindObject(Of Units)(CriteriaOperator.Parse("DefaultForBusinnes=True"))
        Dim defaultVat As VAT = os.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes=True"))

        Dim pl As ListPropertyEditor = CType(TryCast(e.PopupWindow.View, DetailView).FindItem("Contracts"), ListPropertyEditor)
        ' Only the first selected contract is used; with no contract selected, nothing is created
        ' or committed.
        If pl.ListView.SelectedObjects.Count > 0 Then
            If pl.ListView.SelectedObjects.Item(0) IsNot Nothing Then
                Dim N_Contracts As Contracts = os.GetObjectByKey(Of Contracts)(TryCast(pl.ListView.SelectedObjects.Item(0), Contracts).Oid)
                newcr = os.CreateObject(Of ContractRows)
                newcr.Contracts = N_Contracts
                newcr.ContractRowsType = eContractRowsType.eFix

                ' Optional references from the form are copied only when set, each reloaded by Oid
                ' because the form object lives in the popup's object space.
                If Not ICRCR.Controlling Is Nothing Then newcr.Controlling = os.GetObjectByKey(Of Controlling)(ICRCR.Controlling.Oid)
                If Not ICRCR.CostHolder Is Nothing Then newcr.CostHolder = os.GetObjectByKey(Of CostHolder)(ICRCR.CostHolder.Oid)
                If Not ICRCR.CostPlace Is Nothing Then newcr.CostPlace = os.GetObjectByKey(Of CostPlace)(ICRCR.CostPlace.Oid)
                If Not ICRCR.JobNumberObjects Is Nothing Then newcr.JobNumberObjects = os.GetObjectByKey(Of JobNumberObjects)(ICRCR.JobNumberObjects.Oid)
                If Not ICRCR.PaymentOption Is Nothing Then newcr.PaymentOption = os.GetObjectByKey(Of PaymentOption)(ICRCR.PaymentOption.Oid)

                newcr.CurrencyName = cn
                ' Values are fixed for a HUF row: rate 1, quantity 1 and foreign-currency price 0,
                ' so the HUF net price equals the event's ReadedValueSumPrice.
                newcr.CurrencyRate = 1
                newcr.DateExecution = IRE.ReadDate
                newcr.NettoPriceDEV = 0.0
                newcr.NettoPriceHUF = IRE.ReadedValueSumPrice
                newcr.QTT = 1
                newcr.ShortName = ICRCR.ShortName
                ' UniqueObjects comes straight from the event, which already belongs to this
                ' object space, so no reload is needed.
                newcr.UniqueObjects = IRE.ImmovablesCostRecord.Immovables.UniqueObjects

                newcr.Units = un
                newcr.VAT = defaultVat

                newcr.InvoicePeriod = ICRCR.InvoicePeriod
                newcr.ImmovablesCostRecordEvents = IRE
                ' Any ContractRows value the event already had is replaced by the new row, after
                ' which the change is committed.
                IRE.ContractRows = newcr
                IRE.Save()
                os.CommitChanges()

            End If
        End If
    End Sub
End Class
