' Manages the partner-connection groups (PCIGroup) and their detail rows (PCIDetail) for list
' views. It rebuilds them from invoices, registry headers, GL accounts and GL rows through
' GLFunctions.ReconfigurePCI, re-links documents by rewriting their ConnectInfo, and posts
' rate-difference and rounding ledger entries. OnActivated enables a different set of actions for
' each view ID. view_SelectionChanged copies the selected rows into the shared selection list
' unless noselect is set; the popup actions set noselect in CustomizePopupWindowParams, then read
' selection again in Execute and clear the flag. Long loops report progress through InitWork, then
' one DoWork per item, then FinalWork.
Imports DevExpress.Data.Filtering

Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports System.ComponentModel
Imports System
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule


Partial Public Class PCIVC
    Inherits ViewController

    ''' <summary>
    ''' InitializeComponent has to run first, because it fills components with the action objects
    ''' that RegisterActions then hands to the framework; swapping the two calls would register an
    ''' empty container.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Register your Actions in this method.
        ' You can also register Actions in any Window's Action container in the Application Model. 
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Snapshot of the rows the user selected, holding PCIDetail rows in detail views and PCIGroup
    ''' rows in group views. Each popup action validates it when the popup opens and processes the
    ''' same list again when the popup is confirmed. It is untyped, so every For Each over it casts
    ''' each element to the loop variable's type.
    ''' </summary>
    Protected selection As New ArrayList
    ''' <summary>
    ''' While True, view_SelectionChanged leaves selection untouched, so the rows validated in
    ''' CustomizePopupWindowParams are the ones Execute later processes even if the grid selection
    ''' fires again in between. Cancel and Execute handlers and most validation failures set it back
    ''' to False.
    ''' </summary>
    Protected noselect As Boolean = False

    ''' <summary>
    ''' Progress contract: one InitWork(minimum, step, maximum) per pass, one DoWork per processed
    ''' item, then FinalWork. Every call in this class passes 1 as minimum and step and the item
    ''' count as maximum, so a pass over 250 documents raises InitWork(1, 1, 250), 250 DoWork events
    ''' and one FinalWork.
    ''' </summary>
    Public Event InitWork(_Minimum As Long, _Step As Long, _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()

    Protected Overrides Sub OnActivated()
        ' Selection tracking is attached here and detached in OnDeactivated, so selection only
        ' follows the grid while this controller is active for the current view.
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        AddHandler Me.View.SelectionChanged, AddressOf view_SelectionChanged

        ' Every action in this block is first switched off under one entry key. Because the
        ' view-specific blocks below reuse that same key with True, they override this reset, and
        ' each view ends up with exactly its own subset. Actions not listed here, such as
        ' aPCICheckCustomers, aRemoveRatediffPCIDetail, aViewCPB or aPCIGroup_ChangeInfo, are not
        ' touched by this reset.
        Me.Frame.GetController(Of PCIVC).aPCIGenerate.Active.SetItemValue("", False)
        Me.Frame.GetController(Of PCIVC).aPCICheck.Active.SetItemValue("", False)
        Me.Frame.GetController(Of PCIVC).aCreateConnectionDirectDifferentCurrency.Active.SetItemValue("", False)
        Me.Frame.GetController(Of PCIVC).aCreateConnectionDirect.Active.SetItemValue("", False)
        Me.Frame.GetController(Of PCIVC).aCreateConnectionDrop.Active.SetItemValue("", False)
        Me.Frame.GetController(Of PCIVC).aCreateRateDiffPCIGroup.Active.SetItemValue("", False)
        Me.Frame.GetController(Of PCIVC).aCreateConnectionLiquidAssets.Active.SetItemValue("", False)
        Me.Frame.GetController(Of PCIVC).aCreateConnectionDivide.Active.SetItemValue("", False)
        Me.Frame.GetController(Of PCIVC).aCreateConnectionAccount.Active.SetItemValue("", False)
        Me.Frame.GetController(Of PCIVC).aCreateRoundingPCIGroup.Active.SetItemValue("", False)
        Me.Frame.GetController(Of PCIVC).aViewAttachmentsPCIGroup.Active.SetItemValue("", False)
        Me.Frame.GetController(Of PCIVC).aViewPCIDGroup.Active.SetItemValue("", False)
        Me.Frame.GetController(Of PCIVC).aViewRegistryPCIGroup.Active.SetItemValue("", False)


        ' Delayed-payment group list: only viewing actions and the group check are offered, and
        ' aRepairPCIGroup is switched off, which happens only for this view.
        If Me.View.Id = "PCIGroup_ListView_DelayedPay" Then
            Me.Frame.GetController(Of PCIVC).aViewAttachmentsPCIGroup.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aViewPCIDGroup.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aPCICheck.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aRepairPCIGroup.Active.SetItemValue("", False)
        End If

        ' The main group list is made read-only by switching off the framework's new,
        ' open-on-process, delete, modification and clone controllers. In their place come the
        ' full rebuild (aPCIGenerate), the group check, the viewers and the rounding posting.
        If Me.View.Id = "PCIGroup_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of ModificationsController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of PCIVC).aPCIGenerate.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aPCICheck.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aViewAttachmentsPCIGroup.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aViewPCIDGroup.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aViewRegistryPCIGroup.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aCreateRoundingPCIGroup.Active.SetItemValue("", True)
        End If

        ' The detail list gets the same read-only treatment. It is the only view that enables the
        ' connection-editing actions (direct, different currency, drop, liquid assets, divide,
        ' account), which all work on PCIDetail rows.
        If Me.View.Id = "PCIDetail_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of ModificationsController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of PCIVC).aCreateConnectionDirectDifferentCurrency.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aCreateConnectionDirect.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aCreateConnectionDrop.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aCreateConnectionLiquidAssets.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aCreateConnectionDivide.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aCreateConnectionAccount.Active.SetItemValue("", True)
        End If

        ' Rate-difference group list: adds the rate-difference posting to the check and viewer
        ' actions, but offers no full rebuild and no rounding.
        If Me.View.Id = "PCIGroup_ListView_Rate" Then
            Me.Frame.GetController(Of PCIVC).aCreateRateDiffPCIGroup.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aPCICheck.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aViewAttachmentsPCIGroup.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aViewPCIDGroup.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aViewRegistryPCIGroup.Active.SetItemValue("", True)
        End If

        ' Rounding group list: the same viewer and check set as the rate view, with the rounding
        ' posting instead of the rate-difference posting.
        If Me.View.Id = "PCIGroup_ListView_Rounding" Then
            Me.Frame.GetController(Of PCIVC).aCreateRoundingPCIGroup.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aViewAttachmentsPCIGroup.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aViewPCIDGroup.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aViewRegistryPCIGroup.Active.SetItemValue("", True)
            Me.Frame.GetController(Of PCIVC).aPCICheck.Active.SetItemValue("", True)
        End If

    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' aPCIGroup_ChangeInfo_Execute switches persistence validation off while it saves. Turning
        ' it back on here keeps it on for the next view even if that handler stopped with an
        ' exception before its own re-enable line ran.
        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)
        ' Unsubscribe from previously subscribed events and release other references and resources.
        RemoveHandler Me.View.SelectionChanged, AddressOf view_SelectionChanged
    End Sub

    Private Sub view_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The event can arrive while the view is being torn down, so there is nothing to read
        ' without a view.
        If Me.View Is Nothing Then Return

        Dim id As String = Me.View.Id
        Dim rowx As PCIDetail
        Dim row As PCIGroup

        ' Like with a trailing * matches any view ID that starts with PCIDetail, for example
        ' PCIDetail_ListView. The loop variable is typed PCIDetail, so every selected object is
        ' cast to it. Each matching branch rebuilds selection from scratch, so it always mirrors
        ' the current grid selection instead of accumulating it.
        If id Like "PCIDetail*" And noselect = False Then
            selection.Clear()
            For Each rowx In Me.View.SelectedObjects
                selection.Add(rowx)
            Next
        End If

        ' The three group views fill selection with PCIGroup rows for the rate-difference and
        ' rounding postings. PCIGroup_ListView_DelayedPay matches no branch, so there selection
        ' keeps whatever it last held.
        If Me.View.Id = "PCIGroup_ListView_Rate" And noselect = False Then
            selection.Clear()
            For Each row In Me.View.SelectedObjects
                selection.Add(row)
            Next
        End If

        If Me.View.Id = "PCIGroup_ListView_Rounding" And noselect = False Then
            selection.Clear()
            For Each row In Me.View.SelectedObjects
                selection.Add(row)
            Next
        End If

        If Me.View.Id = "PCIGroup_ListView" And noselect = False Then
            selection.Clear()
            For Each row In Me.View.SelectedObjects
                selection.Add(row)
            Next
        End If

    End Sub

    Private Sub aPCIGenerate_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aPCIGenerate.Execute
        ' The rebuild runs in its own UnitOfWork on the view's data layer rather than in the
        ' view's object space, so the grid only shows the result after the refresh at the end.
        Dim objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(objectSpace.Session.DataLayer)

        ' Everything derived is wiped before the rebuild. InvoiceHeader and PCIGroupAging
        ' references to PCIGroup are set to Null before PCIGroup is deleted, so no row is left
        ' pointing at a deleted group; doing the delete first would break that order. The
        ' PostgreSQL branch double-quotes identifiers because PostgreSQL folds unquoted names to
        ' lower case.
        Select Case GeneralFunction.GLOBAL_SQLType
            Case eSQLType.PostgreSQL
                uow.ExecuteNonQuery("delete from ""PCIDetail""")
                uow.ExecuteNonQuery("update ""InvoiceHeader"" set ""PCIGroup""=Null")
                uow.ExecuteNonQuery("update ""PCIGroupAging"" set ""PCIGroup""=Null")
                uow.ExecuteNonQuery("delete from ""PCIGroup""")
                uow.CommitChanges()

            Case Else
                uow.ExecuteNonQuery("delete from PCIDetail")
                uow.ExecuteNonQuery("update InvoiceHeader set PCIGroup=Null")
                uow.ExecuteNonQuery("update PCIGroupAging set PCIGroup=Null")
                uow.ExecuteNonQuery("delete from PCIGroup")
                uow.CommitChanges()
        End Select


        ' First pass: non-deleted, non-editable GL accounts whose PartnerType is 0 or 1. With
        ' InTransaction evaluation the criteria are also checked against objects held in the unit
        ' of work, not only against the database.
        Dim actions = New XPCollection(Of GLAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, uow, CriteriaOperator.Parse("IsDeleted=False and PartnerType in (0,1) and IsEditable=False"))
        RaiseEvent InitWork(1, 1, actions.Count)

        For Each action As GLAccounts In actions
            RaiseEvent DoWork()
            ' Each document re-runs ReconfigurePCI for its own (own company, partner, partner
            ' type, connect info) key. Several documents that share a key trigger that group's
            ' rebuild more than once.
            GLFunctions.ReconfigurePCI(uow, action.CustomersFrom, action.Customers, action.PartnerType, action.ConnectInfo)
        Next
        RaiseEvent FinalWork()


        ' Second pass: GL rows that have a customer and PartnerType 0 or 1. The own company comes
        ' from the row's GL header, because it is read from there rather than from the row.
        Dim actions2 = New XPCollection(Of GLRows)(uow, CriteriaOperator.Parse("isnull(Customer)=False and PartnerType in (0,1)"))
        RaiseEvent InitWork(1, 1, actions2.Count)

        For Each action2 As GLRows In actions2
            RaiseEvent DoWork()
            GLFunctions.ReconfigurePCI(uow, action2.GLHeader.CustomersFrom, action2.Customer, action2.PartnerType, action2.ConnectInfo)
        Next
        RaiseEvent FinalWork()


        ' Third pass: non-editable invoices with a customer and no GLAccounts link, always rebuilt
        ' as receivables.
        Dim actions3 = New XPCollection(Of InvoiceHeader)(uow, CriteriaOperator.Parse("isnull(Customers)=False and IsEditable=False and isnull(GLAccounts)=True"))
        RaiseEvent InitWork(1, 1, actions3.Count)

        For Each action3 As InvoiceHeader In actions3
            RaiseEvent DoWork()
            GLFunctions.ReconfigurePCI(uow, action3.CustomersFrom, action3.Customers, ePartnerType.eReceivables, action3.ConnectInfo)
        Next
        RaiseEvent FinalWork()


        ' Fourth pass: registry headers with accept state 0, main registry type 0, non-editable
        ' and without F_GLAccounts. They are always rebuilt as payables and keyed by F_ConnectInfo
        ' instead of ConnectInfo.
        Dim actions4 = New XPCollection(Of RegistryHeader)(uow, CriteriaOperator.Parse("RegistryAcceptState=0 and RegistryType.RegistryMainType=0 and IsEditable=False and isnull(F_GLAccounts)=True"))
        RaiseEvent InitWork(1, 1, actions4.Count)

        For Each action4 As RegistryHeader In actions4
            RaiseEvent DoWork()
            GLFunctions.ReconfigurePCI(uow, action4.CustomersFrom, action4.Customers, ePartnerType.ePayabels, action4.F_ConnectInfo)
        Next
        RaiseEvent FinalWork()

        ' The refresh runs only when both the refresh controller and its action are active, so an
        ' action that is switched off is never executed.
        If Me.Frame.GetController(Of RefreshController).Active.ResultValue = True Then
            If Me.Frame.GetController(Of RefreshController).RefreshAction.Active.ResultValue = True Then
                Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
            End If
        End If

    End Sub

    Private Sub aViewPCIDGroup_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewPCIDGroup.Execute
        ' The detail list opens in a fresh object space rather than in the list's space.
        ' Precondition: at least one PCIGroup is selected; the first selected group supplies the
        ' company, partner, type and connect-info filter.
        Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim objectSpaceLV As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim row As PCIGroup = TryCast(Me.View.SelectedObjects(0), PCIGroup)
        Call ViewPDCI.ViewPDCIDetail(objectSpace, Me.Application, e, row.CustomersFrom, row.Customers, row.PartnerType, row.ConnectInfo)
    End Sub

    Private Sub aCreateConnectionDirect_Cancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles aCreateConnectionDirect.Cancel
        ' Closing the popup without confirming lets selection follow the grid again.
        noselect = False
    End Sub

    Private Sub aCreateConnectionDirect_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateConnectionDirect.CustomizePopupWindowParams
        ' A separate object space keeps the popup's helper objects apart from the view, so each
        ' Rollback below discards everything this handler created.
        Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim OBJ As PartnerConnectionInfoCleanUp_PopupWindow
        Dim ACCOUNT As CustomersFrom
        Dim CUSTOMER As Customers
        Dim PARTNER As ePartnerType
        Dim CURRENCYNAME As String
        Dim NUMVALUE As Long = 0
        Dim ans As Boolean = False
        Dim row As PCIDetail

        ' Freeze selection for the lifetime of the popup; every early exit below resets it before
        ' throwing, except the currency mismatch branch.
        noselect = True

        ' The criteria 1=1 matches any stored popup object, so one is reused across calls and only
        ' created when none exists. Items left over from an earlier call are deleted first, so the
        ' popup lists only this selection.
        OBJ = objectSpace.FindObject(Of PartnerConnectionInfoCleanUp_PopupWindow)(CriteriaOperator.Parse("1=1"))
        If OBJ Is Nothing Then
            OBJ = objectSpace.CreateObject(Of PartnerConnectionInfoCleanUp_PopupWindow)()
        End If
        If OBJ.PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem.Count > 0 Then
            objectSpace.Delete(OBJ.PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem)
        End If

        ' Pass one looks for invoice rows (MainType 01-Account). The invoice's ConnectInfo becomes
        ' the proposed target, and its company, partner, partner type and invoice currency become
        ' the reference every financial row must match. Exactly one such row is allowed.
        For Each row In selection
            If row.MainType = "01-Account" Then
                OBJ.ConnectInfo = row.ConnectInfo
                PARTNER = row.PartnerType
                CUSTOMER = row.Customers
                ACCOUNT = row.CustomersFrom
                CURRENCYNAME = row.CurrencyName_Account.ShortName
                ans = True
                NUMVALUE += 1
            End If
        Next

        If ans = False Then
            objectSpace.Rollback()
            noselect = False
            Throw New Exception("*Legalább egy számlát ki kell választani !")
        End If

        If NUMVALUE > 1 Then
            objectSpace.Rollback()
            noselect = False
            Throw New Exception("*Csak egy számlát lehet kiválasztani !")
        End If

        '########################################################################################

        ans = False

        ' Pass two checks each cash, bank or compensation row against the reference and adds it as
        ' a selected item. Rows of any other MainType are ignored here.
        For Each row In selection
            Select Case row.MainType
                Case "03-Cassa", "02-Bank", "04-Compensation"
                    If row.CustomersFrom.Oid <> ACCOUNT.Oid Or row.Customers.Oid <> CUSTOMER.Oid Or row.PartnerType <> PARTNER Then
                        objectSpace.Rollback()
                        noselect = False
                        Throw New Exception("*Csak azonos saját cég, partner és partner tipusú bizonylatokat lehet kijelölni !")
                    End If

                    ' Currencies must agree unless the invoice is in HUF. An EUR invoice with a
                    ' USD bank row throws; a HUF invoice accepts a bank row in any currency.
                    If row.CurrencyName.ShortName = CURRENCYNAME Or CURRENCYNAME = "HUF" Then
                        Dim CPB As PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem = objectSpace.CreateObject(Of PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem)()
                        CPB.PartnerConnectionInfoCleanUp_PopupWindow = OBJ
                        ' The row belongs to the view's session, so it is fetched again by key
                        ' into the popup's object space; XPO does not allow objects from different
                        ' sessions to reference each other.
                        CPB.PCIDetail = objectSpace.GetObjectByKey(Of PCIDetail)(row.Oid)
                    Else
                        objectSpace.Rollback()
                        Throw New Exception("*Eltérõ devizanemû tételek !")

                    End If
            End Select
        Next

        ' An invoice on its own is rejected; at least one financial row must have been collected.
        If OBJ.PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem.Count <= 0 Then
            objectSpace.Rollback()
            noselect = False
            Throw New Exception("*Legalább egy pénzügyi sort ki kell választani !")
        End If
        ' The Direct detail view shows the proposed ConnectInfo, and the value left in it when the
        ' popup is confirmed is the one Execute applies.
        e.View = Application.CreateDetailView(objectSpace, "PartnerConnectionInfoCleanUp_PopupWindow_DetailView_Direct", False, OBJ)
    End Sub

    Private Sub aCreateConnectionDirect_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateConnectionDirect.Execute
        ' Documents are changed in the view's object space, while ReconfigurePCI works in a
        ' separate UnitOfWork on the same data layer.
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        Dim row As PCIDetail

        Dim OBJ As PartnerConnectionInfoCleanUp_PopupWindow = TryCast(e.PopupWindow.View.SelectedObjects(0), PartnerConnectionInfoCleanUp_PopupWindow)
        Dim DOCPOSTCODE As String = ""
        Dim DOCPOSTCODE_NEW As String = ""

        ' Every selected row's document is moved to the popup's ConnectInfo. Example: invoice
        ' connect info A, bank row B, popup left at A: the bank GL row becomes A, then
        ' ReconfigurePCI rebuilds B, which loses the row, and then A, which gains it.
        For Each row In selection

            Select Case row.MainType
                Case "03-Cassa", "02-Bank", "04-Compensation"
                    If Not row.GLRows Is Nothing Then
                        ' The second FindObject argument makes it search in-transaction, so it
                        ' also sees uncommitted objects of this object space. CommitChanges runs
                        ' before ReconfigurePCI, so the separate UnitOfWork reads the new value
                        ' from the database.
                        Dim GL As GLRows = os.FindObject(Of GLRows)(CriteriaOperator.Parse("Oid=?", row.GLRows.Oid), True)
                        If Not GL Is Nothing Then
                            DOCPOSTCODE = GL.ConnectInfo
                            GL.ConnectInfo = OBJ.ConnectInfo
                            DOCPOSTCODE_NEW = GL.ConnectInfo
                            os.CommitChanges()
                            GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE)
                            GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE_NEW)
                        End If
                    End If
                ' An invoice row may be backed by an InvoiceHeader, a RegistryHeader and/or a
                ' GLAccounts record. Each present source is updated and committed on its own, with
                ' an old-key and a new-key rebuild.
                Case "01-Account"
                    If Not row.InvoiceHeader Is Nothing Then
                        DOCPOSTCODE = row.InvoiceHeader.ConnectInfo
                        row.InvoiceHeader.ConnectInfo = OBJ.ConnectInfo
                        DOCPOSTCODE_NEW = OBJ.ConnectInfo
                        row.InvoiceHeader.Save()
                        os.CommitChanges()
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE)
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE_NEW)
                    End If
                    If Not row.RegistryHeader Is Nothing Then
                        DOCPOSTCODE = row.RegistryHeader.F_ConnectInfo
                        row.RegistryHeader.F_ConnectInfo = OBJ.ConnectInfo
                        DOCPOSTCODE_NEW = OBJ.ConnectInfo
                        row.RegistryHeader.Save()
                        os.CommitChanges()
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE)
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE_NEW)
                    End If
                    ' For GLAccounts the previous key is read from ConnectInfo while the new value
                    ' is written through row_ConnectInfo; the rebuild for the new key uses the
                    ' popup's value directly.
                    If Not row.GLAccounts Is Nothing Then
                        Dim invx As GLAccounts = row.GLAccounts
                        DOCPOSTCODE = invx.ConnectInfo
                        invx.row_ConnectInfo = OBJ.ConnectInfo
                        DOCPOSTCODE_NEW = OBJ.ConnectInfo
                        invx.Save()
                        os.CommitChanges()
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE)
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE_NEW)
                    End If
            End Select
        Next
        ' Refresh the grid so it shows the rebuilt groups before selection tracking resumes.
        Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        noselect = False
    End Sub

    Private Sub aCreateConnectionLiquidAssets_Cancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles aCreateConnectionLiquidAssets.Cancel
        noselect = False
    End Sub

    Private Sub aCreateConnectionLiquidAssets_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateConnectionLiquidAssets.CustomizePopupWindowParams
        Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim OBJ As PartnerConnectionInfoCleanUp_PopupWindow
        Dim ACCOUNT As CustomersFrom
        Dim CUSTOMER As Customers
        Dim PARTNER As ePartnerType
        Dim ans As Boolean = False
        Dim row As PCIDetail

        noselect = True

        ' Same reuse-or-create of the single popup object and clearing of its old items as in the
        ' direct connection.
        OBJ = objectSpace.FindObject(Of PartnerConnectionInfoCleanUp_PopupWindow)(CriteriaOperator.Parse("1=1"))
        If OBJ Is Nothing Then
            OBJ = objectSpace.CreateObject(Of PartnerConnectionInfoCleanUp_PopupWindow)()
        End If
        If OBJ.PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem.Count > 0 Then
            objectSpace.Delete(OBJ.PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem)
        End If

        'Check
        For Each row In selection
            If row.MainType = "01-Account" Then
                ans = True
                Exit For
            Else
                PARTNER = row.PartnerType
                CUSTOMER = row.Customers
                ACCOUNT = row.CustomersFrom
            End If
        Next

        If ans = True Then
            objectSpace.Rollback()
            noselect = False
            Throw New Exception("*Csak pénzügyi teljesítéseket lehet kiválasztani !")
        End If

        ' ConnectInfo is not set on OBJ in this handler, so the LiquidAssets popup opens with
        ' whatever the reused object already holds. No currency check is made here.
        ans = False
        For Each row In selection

            Select Case row.MainType
                Case "03-Cassa", "02-Bank", "04-Compensation"
                    If row.CustomersFrom.Oid <> ACCOUNT.Oid Or row.Customers.Oid <> CUSTOMER.Oid Or row.PartnerType <> PARTNER Then
                        objectSpace.Rollback()
                        Throw New Exception("*Csak azonos saját cég, partner és partner tipusú bizonylatokat lehet kijelölni !")
                    End If

                    Dim CPB As PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem = objectSpace.CreateObject(Of PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem)()
                    CPB.PartnerConnectionInfoCleanUp_PopupWindow = OBJ
                    CPB.PCIDetail = objectSpace.GetObjectByKey(Of PCIDetail)(row.Oid)
            End Select
        Next

        ' An empty selection passes both loops without error and is rejected only here, because no
        ' item was created.
        If OBJ.PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem.Count <= 0 Then
            objectSpace.Rollback()
            noselect = False
            Throw New Exception("*Legalább egy pénzügyi sort ki kell választani !")
        End If

        e.View = Application.CreateDetailView(objectSpace, "PartnerConnectionInfoCleanUp_PopupWindow_DetailView_LiquidAssets", False, OBJ)
    End Sub

    Private Sub aCreateConnectionLiquidAssets_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateConnectionLiquidAssets.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        Dim row As PCIDetail

        Dim OBJ As PartnerConnectionInfoCleanUp_PopupWindow = TryCast(e.PopupWindow.View.SelectedObjects(0), PartnerConnectionInfoCleanUp_PopupWindow)
        Dim DOCPOSTCODE As String = ""
        Dim DOCPOSTCODE_NEW As String = ""

        ' Only financial rows are moved to the popup's ConnectInfo, each followed by a rebuild of
        ' its old and new group. The 01-Account case is empty, so invoice rows are skipped.
        For Each row In selection
            Select Case row.MainType
                Case "03-Cassa", "02-Bank", "04-Compensation"
                    If Not row.GLRows Is Nothing Then
                        Dim GL As GLRows = os.FindObject(Of GLRows)(CriteriaOperator.Parse("Oid=?", row.GLRows.Oid), True)
                        If Not GL Is Nothing Then
                            DOCPOSTCODE = GL.ConnectInfo
                            GL.ConnectInfo = OBJ.ConnectInfo
                            DOCPOSTCODE_NEW = GL.ConnectInfo
                            os.CommitChanges()
                            GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE)
                            GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE_NEW)
                        End If
                    End If
                Case "01-Account"
            End Select
        Next
        Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        noselect = False
    End Sub

    Private Sub aCreateConnectionDivide_Cancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles aCreateConnectionDivide.Cancel
        noselect = False
    End Sub

    Private Sub aCreateConnectionDivide_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateConnectionDivide.CustomizePopupWindowParams
        Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        ' Unlike the other popups, this one works on the grid's first selected row rather than on
        ' selection, and it does not set noselect. When that row is not a PCIDetail, no view is
        ' assigned to e.View.
        Dim OBJ As GLRowsDivideH = objectSpace.CreateObject(Of GLRowsDivideH)()

        Dim PCID As PCIDetail = TryCast(Me.View.SelectedObjects(0), PCIDetail)
        If Not PCID Is Nothing Then
            ' The split form gets the source GL row's key, the partner (fetched into the popup's
            ' object space) and the partner type.
            OBJ.GLRows_Oid = PCID.GLRows.Oid
            OBJ.row_Customers = objectSpace.GetObject(Of Customers)(PCID.Customers)
            OBJ.row_PartnerType = PCID.PartnerType
            e.View = Application.CreateDetailView(objectSpace, "GLRowsDivideH_DetailView_ConnectionDivide", False, OBJ)
        End If
    End Sub

    Private Sub aCreateConnectionDivide_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateConnectionDivide.Execute
        Dim objectSpace2 As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim OBJ As GLRowsDivideH = TryCast(e.PopupWindow.View.SelectedObjects(0), GLRowsDivideH)
        Dim PCID As PCIDetail = TryCast(Me.View.SelectedObjects(0), PCIDetail)
        ' Only bank and cash rows may be split; compensation rows are rejected here, unlike in the
        ' other connection actions.
        Select Case PCID.MainType
            Case "02-Bank", "03-Cassa"
            Case Else
                objectSpace2.Rollback()
                Throw New Exception("*Csak banki és pénztári tételt lehet szétbontani pontozási számokra !")
        End Select

        ' The split itself is done by GLRows.DivideRows in the view's object space, using the
        ' amounts entered on the popup object.
        Dim GL As GLRows = objectSpace2.GetObjectByKey(Of GLRows)(PCID.GLRows.Oid)
        If GL IsNot Nothing Then
            GL.DivideRows(objectSpace2, GL, OBJ, True)
        End If

    End Sub

    Private Sub aCreateConnectionDirectDifferentCurrency_Cancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles aCreateConnectionDirectDifferentCurrency.Cancel
        noselect = False
    End Sub

    Private Sub aCreateConnectionDirectDifferentCurrency_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateConnectionDirectDifferentCurrency.CustomizePopupWindowParams
        Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim PCIHUF As PCIDetail
        Dim PCILOCAL As PCIDetail
        Dim PCI As PCIDetail
        Dim RDH As RateDiffCurrencyPopUp = objectSpace.CreateObject(Of RateDiffCurrencyPopUp)()
        Dim ans As Boolean = False
        Dim NUMVALUE As Long = 0
        ' Freeze selection while the rate popup is open.
        noselect = True
        Dim ACCOUNTCURRENCY As CurrencyName

        ' Pairs exactly one invoice whose currency is not HUF with one financial row. PCIHUF holds
        ' that invoice row; HUF invoices are not counted, so an invoice-plus-HUF-invoice selection
        ' fails later for lack of a financial row.
        For Each PCI In selection
            If PCI.MainType = "01-Account" Then
                If PCI.CurrencyName_Account.ShortName <> "HUF" Then
                    PCIHUF = PCI
                    ACCOUNTCURRENCY = PCI.CurrencyName_Account
                    ans = True
                    NUMVALUE += 1
                End If
            End If

        Next

        If ans = False Then
            objectSpace.Rollback()
            noselect = False
            Throw New Exception("*Legalább egy számlát ki kell választani ami NEM HUF !")
        End If

        If NUMVALUE > 1 Then
            objectSpace.Rollback()
            noselect = False
            Throw New Exception("*Csak egy számlát lehet kiválasztani !")
        End If

        ' Together with the checks around it, this leaves exactly two rows: the one non-HUF
        ' invoice and one financial row. One row alone passes this test but fails the
        ' financial-row check that follows.
        If selection.Count > 2 Or selection.Count = 0 Then
            objectSpace.Rollback()
            noselect = False
            Throw New Exception("*Csak egy számlát és egy pénzügyi teljesítést kell kiválazstani !")
        End If

        ' The first financial row found is the one paired, and IsHUF records whether it is in HUF
        ' so the popup can adjust to it.
        For Each PCI In selection
            Select Case PCI.MainType
                Case "03-Cassa", "02-Bank", "04-Compensation"
                    PCILOCAL = PCI
                    If PCI.CurrencyName.ShortName = "HUF" Then
                        RDH.IsHUF = True
                    Else
                        RDH.IsHUF = False
                    End If
                    Exit For
            End Select
        Next

        If PCILOCAL Is Nothing Then
            objectSpace.Rollback()
            noselect = False
            Throw New Exception("*Csak egy számlát és egy pénzügyi teljesítést kell kiválazstani !")
        End If

        ' Invoice and payment must share own company, partner and partner type, checked one by one
        ' so the error names the field that differs.
        If PCIHUF.CustomersFrom.Oid <> PCILOCAL.CustomersFrom.Oid Then
            objectSpace.Rollback()
            noselect = False
            Throw New Exception("*Csak azonos saját cégû bizonylatokat lehet kiválasztani !")
        End If

        If PCIHUF.Customers.Oid <> PCILOCAL.Customers.Oid Then
            objectSpace.Rollback()
            noselect = False
            Throw New Exception("*Csak azonos partnerû bizonylatokat lehet kiválasztani !")
        End If

        If PCIHUF.PartnerType <> PCILOCAL.PartnerType Then
            objectSpace.Rollback()
            noselect = False
            Throw New Exception("*Csak azonos partner tipusú bizonylatokat lehet kiválasztani !")
        End If

        e.View = Application.CreateDetailView(objectSpace, "RateDiffCurrencyPopUp_DetailView", False, RDH)
    End Sub

    Private Sub aCreateConnectionDirectDifferentCurrency_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateConnectionDirectDifferentCurrency.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        Dim row As PCIDetail

        Dim OBJ As RateDiffCurrencyPopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), RateDiffCurrencyPopUp)

        Dim GL As GLRows
        Dim DOCPOSTCODE As String = ""
        Dim DOCPOSTCODE_OLD As String = ""
        Dim DOCPOSTCODE_NEW As String = ""


        ' Target key: the invoice row's ConnectInfo. Only the first invoice row in selection is
        ' used.
        For Each row In selection
            Select Case row.MainType
                Case "01-Account"
                    DOCPOSTCODE = row.ConnectInfo
                    Exit For
            End Select
        Next

        For Each row In selection
            Select Case row.MainType
                Case "03-Cassa", "02-Bank", "04-Compensation"
                    If Not row.GLRows Is Nothing Then
                        ' The payment's GL row is fetched by key into the view's object space,
                        ' moved into the invoice's group and committed. Its old and new groups are
                        ' then rebuilt in the separate UnitOfWork.
                        GL = os.GetObjectByKey(Of GLRows)(row.GLRows.Oid)
                        DOCPOSTCODE_OLD = GL.ConnectInfo
                        GL.ConnectInfo = DOCPOSTCODE
                        DOCPOSTCODE_NEW = GL.ConnectInfo

                        os.CommitChanges()

                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE_OLD)
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE_NEW)

                        ' The secondary-currency amount is the payment amount divided by the popup
                        ' rate rounded to two decimals, half away from zero. Example: InAmountHUF
                        ' 40000 and rate 392.456 give a rate of 392.46 and InAmountDEV2 = 40000 /
                        ' 392.46 = 101.92. When the In amount is not positive, the Out amount is
                        ' converted instead.
                        If row.CurrencyName.ShortName = "HUF" Then
                            If GL.InAmountHUF > 0 Then
                                GL.InAmountDEV2 = Math.Round(GL.InAmountHUF / Math.Round(OBJ.CurrencyRate, 2, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero)
                                GL.CurrencyRate2 = Math.Round(OBJ.CurrencyRate, 2, MidpointRounding.AwayFromZero)
                            Else
                                GL.OutAmountDEV2 = Math.Round(GL.OutAmountHUF / Math.Round(OBJ.CurrencyRate, 2, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero)
                                GL.CurrencyRate2 = Math.Round(OBJ.CurrencyRate, 2, MidpointRounding.AwayFromZero)
                            End If
                        Else
                            If GL.InAmountDEV > 0 Then
                                GL.InAmountDEV2 = Math.Round(GL.InAmountDEV / Math.Round(OBJ.CurrencyRate, 2, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero)
                                GL.CurrencyRate2 = Math.Round(OBJ.CurrencyRate, 2, MidpointRounding.AwayFromZero)
                            Else
                                GL.OutAmountDEV2 = Math.Round(GL.OutAmountDEV / Math.Round(OBJ.CurrencyRate, 2, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero)
                                GL.CurrencyRate2 = Math.Round(OBJ.CurrencyRate, 2, MidpointRounding.AwayFromZero)
                            End If
                        End If


                        ' Only the first financial row is converted; further rows are left alone.
                        Exit For
                    End If
            End Select
        Next


        ' The DEV2 amounts and CurrencyRate2 are set after the first commit and after
        ' ReconfigurePCI, so this second commit is what persists them.
        os.CommitChanges()

        noselect = False
        Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
    End Sub

    Private Sub aViewRegistryPCIGroup_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewRegistryPCIGroup.Execute
        ' Registry lookup uses the list's own object space and does nothing when the first
        ' selected object is not a PCIGroup.
        Dim objectSpaceLV As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim row As PCIGroup = TryCast(Me.View.SelectedObjects(0), PCIGroup)
        If Not row Is Nothing Then
            ViewRegistry.ViewRegistry(objectSpaceLV, Me.Application, e, row.CustomersFrom, row.Customers, row.ConnectInfo)
        End If
    End Sub

    Private Sub aViewAttachmentsPCIGroup_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewAttachmentsPCIGroup.Execute
        Dim objectSpaceLV As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim row As PCIGroup = TryCast(Me.View.SelectedObjects(0), PCIGroup)
        If Not row Is Nothing Then
            ViewAttachments.ViewAttachments(objectSpaceLV, Me.Frame, row.CustomersFrom, row.Customers, row.ConnectInfo, "", Nothing)
        End If
    End Sub

    Private Sub aCreateConnectionDrop_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aCreateConnectionDrop.Execute
        ' Drop works on the grid selection directly, with no popup, so selection and noselect are
        ' not involved.
        Dim objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(objectSpace.Session.DataLayer)

        Dim row As PCIDetail
        Dim GL As GLRows
        Dim DOCPOSTCODE As String = ""
        Dim DOCPOSTCODE_NEW As String = ""

        RaiseEvent InitWork(1, 1, Me.View.SelectedObjects.Count)
        For Each row In Me.View.SelectedObjects
            RaiseEvent DoWork()
            ' Financial rows are detached by clearing the GL row's ConnectInfo to an empty string.
            ' The old group is rebuilt without the row, and so is the group for the empty key.
            Select Case row.MainType
                Case "02-Bank", "03-Cassa", "04-Compensation"
                    If Not row.GLRows Is Nothing Then
                        GL = objectSpace.FindObject(Of GLRows)(CriteriaOperator.Parse("Oid=?", row.GLRows.Oid), True)
                        If Not GL Is Nothing Then
                            DOCPOSTCODE = GL.ConnectInfo
                            GL.ConnectInfo = ""
                            DOCPOSTCODE_NEW = GL.ConnectInfo
                            objectSpace.CommitChanges()
                            GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE)
                            GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE_NEW)
                        End If
                    End If

                ' Invoice-type documents get their own DocumentNumber as connect info, so each
                ' forms a group of its own. Example: invoice number X in group G becomes X, then G
                ' and X are rebuilt.
                Case "01-Account"
                    If Not row.InvoiceHeader Is Nothing Then
                        DOCPOSTCODE = row.InvoiceHeader.ConnectInfo
                        row.InvoiceHeader.ConnectInfo = row.InvoiceHeader.DocumentNumber
                        DOCPOSTCODE_NEW = row.InvoiceHeader.DocumentNumber
                        row.InvoiceHeader.Save()
                        objectSpace.CommitChanges()
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE)
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE_NEW)
                    End If
                    If Not row.RegistryHeader Is Nothing Then
                        DOCPOSTCODE = row.RegistryHeader.F_ConnectInfo
                        row.RegistryHeader.F_ConnectInfo = row.RegistryHeader.DocumentNumber
                        DOCPOSTCODE_NEW = row.RegistryHeader.DocumentNumber
                        row.RegistryHeader.Save()
                        objectSpace.CommitChanges()
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE)
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE_NEW)
                    End If
                    ' As in the direct connection, the GLAccounts old key comes from ConnectInfo
                    ' and the new value goes through row_ConnectInfo, here set to the record's
                    ' DocumentNumber.
                    If Not row.GLAccounts Is Nothing Then
                        Dim invx As GLAccounts = row.GLAccounts
                        DOCPOSTCODE = invx.ConnectInfo
                        invx.row_ConnectInfo = invx.DocumentNumber
                        DOCPOSTCODE_NEW = invx.DocumentNumber
                        invx.Save()
                        objectSpace.CommitChanges()
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE)
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE_NEW)
                    End If
            End Select
        Next
        ' No grid refresh follows here, unlike the popup-based connection actions.
        objectSpace.CommitChanges()
        RaiseEvent FinalWork()
    End Sub

    Private Sub aCreateRateDiffPCIGroup_Cancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles aCreateRateDiffPCIGroup.Cancel
        noselect = False
    End Sub

    Private Sub aCreateRateDiffPCIGroup_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateRateDiffPCIGroup.CustomizePopupWindowParams
        Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        ' Rate-difference and rounding postings share this popup type; it only asks for an
        ' execution date, defaulting to now, and a description.
        Dim RDO As RateDiffPopUp = objectSpace.CreateObject(Of RateDiffPopUp)()
        noselect = True
        RDO.DateExecution = Now
        e.View = Application.CreateDetailView(objectSpace, "RateDiffPopUp_DetailView", False, RDO)
    End Sub

    Private Sub aCreateRateDiffPCIGroup_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateRateDiffPCIGroup.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
        Dim RDH As RateDiffPopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), RateDiffPopUp)
        Dim row As PCIGroup
        Dim iH As GLMixed = Nothing
        Dim iL As GLRows
        Dim ChartOfAccounts1 As ChartOfAccounts = Nothing
        Dim ChartOfAccounts2 As ChartOfAccounts
        Dim Controlling1 As Controlling
        Dim GLH As GLMixedNG

        ' The single rate-difference parameter record, matched with 1=1, provides the win/loss
        ' ledger accounts per year and the controlling entries. Without it the action quietly
        ' ends.
        Dim PARAM As GLHeader_RateDiffParameter = os.FindObject(Of GLHeader_RateDiffParameter)(CriteriaOperator.Parse("1=1"))

        If PARAM Is Nothing Then
            noselect = False
            Exit Sub
        End If

        Dim GCRateDiffWin As ChartOfAccounts = PARAM.GetChartOfAccounts(RDH.DateExecution.Year, eWinLoss.eRateDiffWin)
        Dim GCRateDiffLoss As ChartOfAccounts = PARAM.GetChartOfAccounts(RDH.DateExecution.Year, eWinLoss.eRateDiffLoss)
        Dim CRateDiffWin As Controlling = PARAM.Controlling_RateDiff_Win
        Dim CRateDiffLoss As Controlling = PARAM.Controlling_RateDiff_Loss
        Dim NAMEFROM As CustomersFrom
        Dim ICOUNT As Long = 0
        Dim DEVIZADEBET As Double = 0
        Dim DEVIZAKREDIT As Double = 0

        If selection.Count <= 0 Then
            noselect = False
            Exit Sub
        End If

        ' All selected groups must belong to one own company, because they are posted on a single
        ' ledger header.
        For Each row In selection
            If ICOUNT = 0 Then
                NAMEFROM = row.CustomersFrom
                ICOUNT = 1
            Else
                If row.CustomersFrom.Oid <> NAMEFROM.Oid Then
                    Throw New Exception("*Csak azonos saját cégû sorok jelölhetõ ki egyszerre !")
                End If
            End If
        Next


        ' One GLMixed header is created for all rows. It takes its number from the company's
        ' rate-difference number generator when a GLMixedNG record exists for that company, and is
        ' always booked in HUF at rate 1.
        iH = os.CreateObject(Of GLMixed)()
        iH.CustomersFrom = NAMEFROM
        GLH = os.FindObject(Of GLMixedNG)(CriteriaOperator.Parse("CustomersFrom=?", iH.CustomersFrom), True)
        If Not GLH Is Nothing Then
            If iH.DocumentNumber = "" Then
                iH.DocumentNumber = GLH.NumberGenerator.GetNewNumber(GLH.NumberGenerator_RateDiff, "", "")
            End If
        End If

        iH.DateExecution = RDH.DateExecution
        iH.DateCreated = RDH.DateExecution
        iH.NoteHeader = RDH.Description
        iH.CurrencyRate = 1
        iH.GLDocumentType = eGLDocumentType.eGLRateDiff
        iH.IsEditable = False
        iH.IsStorno = False
        iH.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))

        For Each row In selection
            DEVIZADEBET = 0
            DEVIZAKREDIT = 0

            ' The sign of the HUF balance picks the side. Payables: positive means partner account
            ' (eIn) against the win account; otherwise loss against partner. Receivables: positive
            ' means loss against partner account (eOut); otherwise partner against win. Example:
            ' payable balance -1200 posts loss/partner with InAmountHUF 1200 and OutAmountHUF 0. A
            ' zero balance takes the else branch and posts a zero row.
            Select Case row.PartnerType
                Case ePartnerType.ePayabels
                    If row.BallanceHUF > 0 Then
                        ChartOfAccounts1 = row.Customers.CustomersGLParameters.GetChartOfAccounts(iH.DateExecution.Year, eVATMode.eIn)
                        ChartOfAccounts2 = GCRateDiffWin
                        Controlling1 = CRateDiffWin
                        DEVIZADEBET = Math.Abs(row.BallanceHUF)
                    Else
                        ChartOfAccounts1 = GCRateDiffLoss
                        ChartOfAccounts2 = row.Customers.CustomersGLParameters.GetChartOfAccounts(iH.DateExecution.Year, eVATMode.eIn)
                        Controlling1 = CRateDiffLoss
                        DEVIZAKREDIT = Math.Abs(row.BallanceHUF)
                    End If
                Case ePartnerType.eReceivables
                    If row.BallanceHUF > 0 Then
                        ChartOfAccounts1 = GCRateDiffLoss
                        ChartOfAccounts2 = row.Customers.CustomersGLParameters.GetChartOfAccounts(iH.DateExecution.Year, eVATMode.eOut)
                        Controlling1 = CRateDiffLoss
                        DEVIZAKREDIT = Math.Abs(row.BallanceHUF)
                    Else
                        ChartOfAccounts1 = row.Customers.CustomersGLParameters.GetChartOfAccounts(iH.DateExecution.Year, eVATMode.eOut)
                        ChartOfAccounts2 = GCRateDiffWin
                        Controlling1 = CRateDiffWin
                        DEVIZADEBET = Math.Abs(row.BallanceHUF)
                    End If
            End Select

            iL = os.CreateObject(Of GLRows)()
            iL.GLHeader = iH
            iL.InAmountHUF = DEVIZAKREDIT
            iL.OutAmountHUF = DEVIZADEBET
            ' The entry carries the group's ConnectInfo and partner type, and is committed before
            ' ReconfigurePCI so the rebuilt group sees it and its balance settles.
            iL.AddGLRows(iH, ChartOfAccounts1, ChartOfAccounts2, 0, Math.Abs(row.BallanceHUF), Nothing, row.Customers, Nothing, Nothing, "", Nothing, Controlling1, Nothing, Nothing, Nothing, row.ConnectInfo, eGLRowsTypeVAT.eNettoRow, Guid.NewGuid, eTransactionType.eNotSet, eCashType.ePartner, row.PartnerType)
            os.CommitChanges()
            GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, row.ConnectInfo)
        Next


        os.CommitChanges()

        Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        noselect = False
    End Sub

    Private Sub aPCICheck_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aPCICheck.Execute
        ' The group check rebuilds each selected group from its own key, skipping null entries,
        ' and always refreshes afterwards.
        Dim objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(objectSpace.Session.DataLayer)

        Dim row As PCIGroup
        RaiseEvent InitWork(1, 1, Me.View.SelectedObjects.Count)
        For Each row In Me.View.SelectedObjects
            RaiseEvent DoWork()
            If Not row Is Nothing Then
                GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, row.ConnectInfo)
            End If
        Next
        RaiseEvent FinalWork()
        Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
    End Sub

    Private Sub aCreateConnectionAccount_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateConnectionAccount.CustomizePopupWindowParams
        ' Pairs one invoice with a positive amount (foreign or HUF above zero) with invoices that
        ' have a negative amount. The positive invoice supplies the target ConnectInfo and the
        ' reference company, partner, type and currency.
        Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim OBJ As PartnerConnectionInfoCleanUp_PopupWindow
        Dim ACCOUNT As CustomersFrom
        Dim CUSTOMER As Customers
        Dim PARTNER As ePartnerType
        Dim CURRENCYNAME As String
        Dim NUMVALUE As Long = 0
        Dim ans As Boolean = False
        Dim row As PCIDetail

        noselect = True

        OBJ = objectSpace.FindObject(Of PartnerConnectionInfoCleanUp_PopupWindow)(CriteriaOperator.Parse("1=1"))
        If OBJ Is Nothing Then
            OBJ = objectSpace.CreateObject(Of PartnerConnectionInfoCleanUp_PopupWindow)()
        End If
        If OBJ.PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem.Count > 0 Then
            objectSpace.Delete(OBJ.PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem)
        End If

        For Each row In selection
            If row.MainType = "01-Account" And (row.AmountDEV_Account > 0 Or row.AmountHUF_Account > 0) Then
                OBJ.ConnectInfo = row.ConnectInfo
                PARTNER = row.PartnerType
                CUSTOMER = row.Customers
                ACCOUNT = row.CustomersFrom
                CURRENCYNAME = row.CurrencyName_Account.ShortName
                ans = True
                NUMVALUE += 1
            End If
        Next

        If ans = False Then
            objectSpace.Rollback()
            noselect = False
            Throw New Exception("*Legalább egy pozitív számlát ki kell választani !")
        End If

        If NUMVALUE > 1 Then
            objectSpace.Rollback()
            noselect = False
            Throw New Exception("*Csak egy pozitív számlát lehet kiválasztani !")
        End If

        '########################################################################################

        ans = False

        ' Negative invoices must match the reference. Their CurrencyName must equal the positive
        ' invoice's currency unless that one is HUF. A row that has both a positive and a negative
        ' amount field meets both conditions and is counted in both passes.
        For Each row In selection
            If row.MainType = "01-Account" And (row.AmountDEV_Account < 0 Or row.AmountHUF_Account < 0) Then
                If row.CustomersFrom.Oid <> ACCOUNT.Oid Or row.Customers.Oid <> CUSTOMER.Oid Or row.PartnerType <> PARTNER Then
                    objectSpace.Rollback()
                    Throw New Exception("*Csak azonos saját cég, partner és partner tipusú bizonylatokat lehet kijelölni !")
                End If

                If row.CurrencyName.ShortName = CURRENCYNAME Or CURRENCYNAME = "HUF" Then
                    Dim CPB As PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem = objectSpace.CreateObject(Of PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem)()
                    CPB.PartnerConnectionInfoCleanUp_PopupWindow = OBJ
                    CPB.PCIDetail = objectSpace.GetObjectByKey(Of PCIDetail)(row.Oid)
                Else
                    objectSpace.Rollback()
                    Throw New Exception("*Eltérõ devizanemû tételek !")
                End If
            End If
        Next

        ' At least one negative invoice must have been collected, otherwise there is nothing to
        ' attach.
        If OBJ.PartnerConnectionInfoCleanUp_PopupWindow_SelectedItem.Count <= 0 Then
            objectSpace.Rollback()
            noselect = False
            Throw New Exception("*Legalább egy negatív számlát ki kell választani !")
        End If
        e.View = Application.CreateDetailView(objectSpace, "PartnerConnectionInfoCleanUp_PopupWindow_DetailView_Direct", False, OBJ)
    End Sub

    Private Sub aCreateConnectionAccount_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateConnectionAccount.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)

        Dim row As PCIDetail
        Dim OBJ As PartnerConnectionInfoCleanUp_PopupWindow = TryCast(e.PopupWindow.View.SelectedObjects(0), PartnerConnectionInfoCleanUp_PopupWindow)
        Dim DOCPOSTCODE As String = ""
        Dim DOCPOSTCODE_NEW As String = ""
        ' Every invoice row, including the positive one, is moved to the popup's ConnectInfo. Each
        ' of its InvoiceHeader, RegistryHeader or GLAccounts sources is committed and then rebuilt
        ' for the old and new key.
        For Each row In selection
            Select Case row.MainType
                Case "01-Account"
                    If Not row.InvoiceHeader Is Nothing Then
                        DOCPOSTCODE = row.InvoiceHeader.ConnectInfo
                        row.InvoiceHeader.ConnectInfo = OBJ.ConnectInfo
                        DOCPOSTCODE_NEW = OBJ.ConnectInfo
                        row.InvoiceHeader.Save()
                        os.CommitChanges()
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE)
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE_NEW)
                    End If

                    If Not row.RegistryHeader Is Nothing Then
                        DOCPOSTCODE = row.RegistryHeader.F_ConnectInfo
                        row.RegistryHeader.F_ConnectInfo = OBJ.ConnectInfo
                        DOCPOSTCODE_NEW = OBJ.ConnectInfo
                        row.RegistryHeader.Save()
                        os.CommitChanges()
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE)
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE_NEW)
                    End If

                    If Not row.GLAccounts Is Nothing Then
                        Dim invx As GLAccounts = row.GLAccounts
                        DOCPOSTCODE = invx.ConnectInfo
                        invx.row_ConnectInfo = OBJ.ConnectInfo
                        DOCPOSTCODE_NEW = OBJ.ConnectInfo
                        invx.Save()
                        os.CommitChanges()
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE)
                        GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, DOCPOSTCODE_NEW)
                    End If

            End Select
        Next
        Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        noselect = False
    End Sub

    Private Sub aCreateRoundingPCIGroup_Cancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles aCreateRoundingPCIGroup.Cancel
        noselect = False
    End Sub

    Private Sub aCreateRoundingPCIGroup_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateRoundingPCIGroup.CustomizePopupWindowParams
        Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim RDO As RateDiffPopUp = objectSpace.CreateObject(Of RateDiffPopUp)()
        noselect = True
        RDO.DateExecution = Now
        e.View = Application.CreateDetailView(objectSpace, "RateDiffPopUp_DetailView", False, RDO)
    End Sub

    Private Sub aCreateRoundingPCIGroup_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateRoundingPCIGroup.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
        Dim RDH As RateDiffPopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), RateDiffPopUp)
        Dim row As PCIGroup
        Dim iH As GLMixed = Nothing
        Dim iL As GLRows
        Dim ChartOfAccounts1 As ChartOfAccounts = Nothing
        Dim ChartOfAccounts2 As ChartOfAccounts = Nothing
        Dim Controlling1 As Controlling = Nothing
        Dim GLH As GLMixedNG
        Dim OLDRATE As Double = 1
        Dim PARAM As GLHeader_RateDiffParameter = os.FindObject(Of GLHeader_RateDiffParameter)(CriteriaOperator.Parse("1=1"))

        ' Unlike the rate-difference posting, a missing parameter record or a missing rounding
        ' account for the year aborts with an error instead of returning silently.
        If PARAM Is Nothing Then Throw New Exception("*Nincs beállítva az elengedési paraméter !")
        Dim GCRoundingWin As ChartOfAccounts = PARAM.GetChartOfAccounts(RDH.DateExecution.Year, eWinLoss.eRoundingWin)
        Dim GCRoundingLoss As ChartOfAccounts = PARAM.GetChartOfAccounts(RDH.DateExecution.Year, eWinLoss.eRoundingLoss)
        Dim CRoundingWin As Controlling = PARAM.Controlling_Rounding_Win
        Dim CRoundingLoss As Controlling = PARAM.Controlling_Rounding_Loss

        If GCRoundingLoss Is Nothing Or GCRoundingWin Is Nothing Then Throw New Exception("*Nincs beállítva az elengedési paraméter !")

        Dim CURRENCYNAME As CurrencyName = Nothing
        Dim NAMEFROM As CustomersFrom = Nothing
        Dim ICOUNT As Long = 0
        Dim DEVIZADEBET As Double = 0
        Dim DEVIZAKREDIT As Double = 0
        Dim BALLANCEDEBET As Double = 0
        Dim BALLANCEKREDIT As Double = 0

        ' With an empty selection there is nothing to post; noselect is left as it was.
        If selection.Count <= 0 Then Exit Sub

        ' The first row fixes own company, invoice currency and the conversion rate; every later
        ' row must share company and currency. OLDRATE = AmountHUF_Account / AmountDEV_Account, so
        ' 392000 HUF over 1000 units gives 392. When the first row's foreign amount is 0, it stays
        ' 1.
        For Each row In selection
            If ICOUNT = 0 Then
                NAMEFROM = row.CustomersFrom
                CURRENCYNAME = row.CurrencyName_Account
                If row.AmountDEV_Account <> 0 Then
                    OLDRATE = row.AmountHUF_Account / row.AmountDEV_Account
                End If
                ICOUNT = 1
            Else
                If row.CustomersFrom.Oid <> NAMEFROM.Oid Then
                    Throw New Exception("*Csak azonos saját cégû sorok jelölhetõ ki egyszerre !")
                End If
                If row.CurrencyName_Account.Oid <> CURRENCYNAME.Oid Then
                    Throw New Exception("*Csak azonos devizával rendelkezõ sorok jelölhetõ ki egyszerre !")
                End If

            End If
        Next

        ' One GLMixed header collects all rounding rows and is numbered from the company's
        ' rounding number generator when a GLMixedNG record exists.
        iH = os.CreateObject(Of GLMixed)()
        iH.CustomersFrom = NAMEFROM
        GLH = os.FindObject(Of GLMixedNG)(CriteriaOperator.Parse("CustomersFrom=?", iH.CustomersFrom), True)
        If Not GLH Is Nothing Then
            If iH.DocumentNumber = "" Then
                iH.DocumentNumber = GLH.NumberGenerator.GetNewNumber(GLH.NumberGenerator_Rounding, "", "")
            End If
        End If

        iH.DateExecution = RDH.DateExecution
        iH.DateCreated = RDH.DateExecution
        iH.NoteHeader = RDH.Description
        iH.GLDocumentType = eGLDocumentType.eGLRateDiff
        iH.IsEditable = False
        iH.IsStorno = False

        For Each row In selection
            iH.CurrencyName = row.CurrencyName_Account
            BALLANCEDEBET = 0
            BALLANCEKREDIT = 0
            DEVIZADEBET = 0
            DEVIZAKREDIT = 0

            ' HUF groups are settled on their HUF balance and foreign-currency groups on their
            ' foreign balance, with the same side rules as the rate-difference posting: payables
            ' positive means partner/win, otherwise loss/partner; receivables positive means
            ' loss/partner, otherwise partner/win.
            If row.CurrencyName_Account.ShortName = "HUF" Then
                Select Case row.PartnerType
                    Case ePartnerType.ePayabels
                        If row.BallanceHUF > 0 Then
                            ChartOfAccounts1 = row.Customers.CustomersGLParameters.GetChartOfAccounts(iH.DateExecution.Year, eVATMode.eIn)
                            ChartOfAccounts2 = GCRoundingWin
                            Controlling1 = CRoundingWin
                            BALLANCEDEBET = Math.Abs(row.BallanceHUF)
                        Else
                            ChartOfAccounts1 = GCRoundingLoss
                            ChartOfAccounts2 = row.Customers.CustomersGLParameters.GetChartOfAccounts(iH.DateExecution.Year, eVATMode.eIn)
                            Controlling1 = CRoundingLoss
                            BALLANCEKREDIT = Math.Abs(row.BallanceHUF)
                        End If
                    Case ePartnerType.eReceivables
                        If row.BallanceHUF > 0 Then
                            ChartOfAccounts1 = GCRoundingLoss
                            ChartOfAccounts2 = row.Customers.CustomersGLParameters.GetChartOfAccounts(iH.DateExecution.Year, eVATMode.eOut)
                            Controlling1 = CRoundingLoss
                            BALLANCEKREDIT = Math.Abs(row.BallanceHUF)
                        Else
                            ChartOfAccounts1 = row.Customers.CustomersGLParameters.GetChartOfAccounts(iH.DateExecution.Year, eVATMode.eOut)
                            ChartOfAccounts2 = GCRoundingWin
                            Controlling1 = CRoundingWin
                            BALLANCEDEBET = Math.Abs(row.BallanceHUF)
                        End If
                End Select
            Else
                Select Case row.PartnerType
                    Case ePartnerType.ePayabels
                        If row.BallanceDEV > 0 Then
                            ChartOfAccounts1 = row.Customers.CustomersGLParameters.GetChartOfAccounts(iH.DateExecution.Year, eVATMode.eIn)
                            ChartOfAccounts2 = GCRoundingWin
                            Controlling1 = CRoundingWin
                            DEVIZADEBET = Math.Abs(row.BallanceDEV)
                        Else
                            ChartOfAccounts1 = GCRoundingLoss
                            ChartOfAccounts2 = row.Customers.CustomersGLParameters.GetChartOfAccounts(iH.DateExecution.Year, eVATMode.eIn)
                            Controlling1 = CRoundingLoss
                            DEVIZAKREDIT = Math.Abs(row.BallanceDEV)
                        End If
                    Case ePartnerType.eReceivables
                        If row.BallanceDEV > 0 Then
                            ChartOfAccounts1 = GCRoundingLoss
                            ChartOfAccounts2 = row.Customers.CustomersGLParameters.GetChartOfAccounts(iH.DateExecution.Year, eVATMode.eOut)
                            Controlling1 = CRoundingLoss
                            DEVIZAKREDIT = Math.Abs(row.BallanceDEV)
                        Else
                            ChartOfAccounts1 = row.Customers.CustomersGLParameters.GetChartOfAccounts(iH.DateExecution.Year, eVATMode.eOut)
                            ChartOfAccounts2 = GCRoundingWin
                            Controlling1 = CRoundingWin
                            DEVIZADEBET = Math.Abs(row.BallanceDEV)
                        End If
                End Select
            End If

            iL = os.CreateObject(Of GLRows)()
            iL.GLHeader = iH


            If row.CurrencyName_Account.ShortName = "HUF" Then
                iL.InAmountHUF = BALLANCEKREDIT
                iL.OutAmountHUF = BALLANCEDEBET
                iL.InAmountDEV = 0
                iL.OutAmountDEV = 0
                iL.AddGLRows(iH, ChartOfAccounts1, ChartOfAccounts2, 0, Math.Abs(row.BallanceHUF), Nothing, row.Customers, Nothing, Nothing, "", Nothing, Controlling1, Nothing, Nothing, Nothing, row.ConnectInfo, eGLRowsTypeVAT.eNettoRow, Guid.NewGuid, eTransactionType.eNotSet, eCashType.ePartner, row.PartnerType)
            Else
                ' Foreign rows are converted with the first row's rate and rounded to whole HUF.
                ' Example: receivable BallanceDEV 0.4 at rate 392 posts loss/partner with
                ' InAmountDEV 0.4 and InAmountHUF = round(156.8) = 157. The header rate is only
                ' set in this branch.
                iH.CurrencyRate = OLDRATE
                iL.InAmountHUF = Math.Round(DEVIZAKREDIT * OLDRATE, 0, MidpointRounding.AwayFromZero)
                iL.OutAmountHUF = Math.Round(DEVIZADEBET * OLDRATE, 0, MidpointRounding.AwayFromZero)
                iL.InAmountDEV = DEVIZAKREDIT
                iL.OutAmountDEV = DEVIZADEBET
                iL.AddGLRows(iH, ChartOfAccounts1, ChartOfAccounts2, Math.Abs(row.BallanceDEV), Math.Round(Math.Abs(row.BallanceDEV) * OLDRATE, 0, MidpointRounding.AwayFromZero), Nothing, row.Customers, Nothing, Nothing, "", Nothing, Controlling1, Nothing, Nothing, Nothing, row.ConnectInfo, eGLRowsTypeVAT.eNettoRow, Guid.NewGuid, eTransactionType.eNotSet, eCashType.ePartner, row.PartnerType)
            End If

            ' Committing each row before its rebuild makes the new entry visible to the separate
            ' UnitOfWork.
            os.CommitChanges()
            GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, row.ConnectInfo)
        Next


        os.CommitChanges()

        ' Refresh the grid so it shows the settled balances before selection tracking resumes.
        Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        noselect = False
    End Sub

    Private Sub aPCICheckCustomers_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aPCICheckCustomers.Execute
        Dim objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim row As PCIDetail = TryCast(Me.View.SelectedObjects(0), PCIDetail)
        Dim uow As New UnitOfWork(objectSpace.Session.DataLayer)
        Dim KID As String = ""

        If Not row Is Nothing Then

            ' The customer's key, as a string, limits the raw SQL clean-up and serves as the
            ' parameter of the rebuild queries below.
            KID = row.Customers.Oid.ToString


            ' Four progress steps, one per clean-up statement. As in the full rebuild, references
            ' to PCIGroup are set to Null before the groups themselves are deleted.
            RaiseEvent InitWork(1, 1, 4)
            Select Case GeneralFunction.GLOBAL_SQLType
                Case eSQLType.PostgreSQL
                    uow.ExecuteNonQuery("delete from ""PCIDetail"" Where ""Customers""='" & KID & "'")
                    RaiseEvent DoWork()
                    uow.ExecuteNonQuery("update ""InvoiceHeader"" set ""PCIGroup""=Null Where ""Customers""='" & KID & "'")
                    RaiseEvent DoWork()
                    uow.ExecuteNonQuery("update ""PCIGroupAging"" set ""PCIGroup""=Null Where ""Customers""='" & KID & "'")
                    RaiseEvent DoWork()
                    uow.ExecuteNonQuery("delete from ""PCIGroup"" Where ""Customers""='" & KID & "'")
                    RaiseEvent DoWork()
                    uow.CommitChanges()

                Case Else
                    uow.ExecuteNonQuery("delete from PCIDetail Where Customers='" & KID & "'")
                    RaiseEvent DoWork()
                    uow.ExecuteNonQuery("update InvoiceHeader set PCIGroup=Null Where Customers='" & KID & "'")
                    RaiseEvent DoWork()
                    uow.ExecuteNonQuery("update PCIGroupAging set PCIGroup=Null Where Customers='" & KID & "'")
                    RaiseEvent DoWork()
                    uow.ExecuteNonQuery("delete from PCIGroup Where Customers='" & KID & "'")
                    RaiseEvent DoWork()
                    uow.CommitChanges()
            End Select

            RaiseEvent FinalWork()


            ' The documents of this customer are then re-run pass by pass: invoices, payable
            ' registry headers, GL accounts (a single DoWork covers this pass), then GL rows whose
            ' header document type is 0, 2, 3, 4 or 5.
            Dim actions3X = New XPCollection(Of InvoiceHeader)(uow, CriteriaOperator.Parse("IsDeleted=False and isnull(DocumentNumber)=False and Customers.Oid=? and IsEditable=False and isnull(GLAccounts)=True", KID))
            RaiseEvent InitWork(1, 1, actions3X.Count)
            For Each action3 As InvoiceHeader In actions3X
                RaiseEvent DoWork()
                GLFunctions.ReconfigurePCI(uow, action3.CustomersFrom, action3.Customers, ePartnerType.eReceivables, action3.ConnectInfo)
            Next
            RaiseEvent FinalWork()

            Dim actionL4X = New XPCollection(Of RegistryHeader)(uow, CriteriaOperator.Parse("IsStorno=False and IsDeleted=False and RegistryAcceptState=0 and RegistryType.RegistryMainType =0 and Customers.Oid=? and IsEditable=False and isnull(F_GLAccounts)=True", KID))
            RaiseEvent InitWork(1, 1, actionL4X.Count)
            For Each action4 As RegistryHeader In actionL4X
                RaiseEvent DoWork()
                GLFunctions.ReconfigurePCI(uow, action4.CustomersFrom, action4.Customers, ePartnerType.ePayabels, action4.F_ConnectInfo)
            Next
            RaiseEvent FinalWork()

            Dim actionsX = New XPCollection(Of GLAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, uow, CriteriaOperator.Parse("IsDeleted=False and Customers.Oid=? and IsEditable=False", KID))
            RaiseEvent DoWork()
            For Each action As GLAccounts In actionsX
                GLFunctions.ReconfigurePCI(uow, action.CustomersFrom, action.Customers, action.PartnerType, action.ConnectInfo)
            Next


            Dim actions2 = New XPCollection(Of GLRows)(uow, CriteriaOperator.Parse("GLHeader.IsDeleted=False and Customer.Oid=? and GLHeader.GLDocumentType in (0,2,3,4,5)", KID))

            RaiseEvent InitWork(1, 1, actions2.Count)
            For Each action2 As GLRows In actions2
                RaiseEvent DoWork()
                GLFunctions.ReconfigurePCI(uow, action2.GLHeader.CustomersFrom, action2.Customer, action2.PartnerType, action2.ConnectInfo)
            Next
            RaiseEvent FinalWork()

            ' Both sessions are committed at the end, the UnitOfWork for the rebuilt groups and
            ' the view's object space.
            uow.CommitChanges()
            objectSpace.CommitChanges()
        End If
    End Sub

    Private Sub aRepairPCIGroup_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aRepairPCIGroup.Execute
        Dim objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(objectSpace.Session.DataLayer)

        ' Repairs non-editable GL accounts that have no connect info (null or empty). Each gets
        ' its own DocumentNumber, and every one of its GL rows gets its header's DocumentNumber.
        Dim actions = New XPCollection(Of GLAccounts)(uow, CriteriaOperator.Parse("(IsNull(ConnectInfo)=True or ConnectInfo='') and IsEditable=False"))
        RaiseEvent InitWork(1, 1, actions.Count)

        For Each action0 As GLAccounts In actions
            RaiseEvent DoWork()
            action0.ConnectInfo = action0.DocumentNumber
            For Each action As GLRows In action0.GLRows
                action.ConnectInfo = action.GLHeader.DocumentNumber
            Next
            ' The first commit lets ReconfigurePCI see the new keys; the second commits what the
            ' rebuild changed in the same UnitOfWork.
            uow.CommitChanges()
            GLFunctions.ReconfigurePCI(uow, action0.CustomersFrom, action0.Customers, action0.PartnerType, action0.ConnectInfo)
            uow.CommitChanges()
        Next

        RaiseEvent FinalWork()
    End Sub

    Private Sub aRemoveRatediffPCIDetail_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aRemoveRatediffPCIDetail.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
        Dim row As PCIDetail

        RaiseEvent InitWork(1, 1, Me.View.SelectedObjects.Count)
        For Each row In Me.View.SelectedObjects
            RaiseEvent DoWork()
            ' Only rate-difference detail rows are handled. Deleting their GL row and committing
            ' removes the posting, and the rebuild then restores the group balance without it.
            If row.MainType = "05-Ratediff" Then
                os.Delete(row.GLRows)
                os.CommitChanges()
                GLFunctions.ReconfigurePCI(uow, row.CustomersFrom, row.Customers, row.PartnerType, row.ConnectInfo)
            End If
        Next
        RaiseEvent FinalWork()
    End Sub

    Private Sub aViewPCIDGroup_Customers_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewPCIDGroup_Customers.Execute
        Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim objectSpaceLV As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim row As PCIGroup = TryCast(Me.View.SelectedObjects(0), PCIGroup)
        ' Opens the detail list for the whole customer of the first selected group, without
        ' narrowing by partner type or connect info.
        Call ViewPDCI.ViewPDCIDetail_Customers(objectSpace, Me.Application, e, row.CustomersFrom, row.Customers)

    End Sub

    Private Sub aViewCPB_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewCPB.Execute
        Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim row As PCIGroup = TryCast(Me.View.SelectedObjects(0), PCIGroup)
        If Not row Is Nothing Then
            ' The object is created in a new object space, with the customer fetched into that
            ' space. Passing True as isRoot makes the detail view the owner of that object space.
            Dim obj As AssetsHandlingCPB = objectSpace.CreateObject(Of AssetsHandlingCPB)()
            obj.Customers = objectSpace.GetObject(Of Customers)(row.Customers)
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(objectSpace, "AssetsHandlingCPB_DetailView", True, obj)
        End If
    End Sub

    Private Sub aPCIGroup_ChangeInfo_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aPCIGroup_ChangeInfo.CustomizePopupWindowParams
        Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim obj As AssetsHandlingGroupChange = objectSpace.CreateObject(Of AssetsHandlingGroupChange)()
        ' The bulk-change form starts with QueueIndex 0; what actually changes is chosen by the
        ' flags the user ticks.
        obj.QueueIndex = 0
        e.View = Application.CreateDetailView(objectSpace, "AssetsHandlingGroupChange_DetailView", False, obj)
    End Sub

    Private Sub aPCIGroup_ChangeInfo_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aPCIGroup_ChangeInfo.Execute
        Dim objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim obj As AssetsHandlingGroupChange = TryCast(e.PopupWindow.View.SelectedObjects(0), AssetsHandlingGroupChange)

        Dim row As PCIGroup

        ' Each flag on the popup object decides whether its field is copied, so fields left
        ' unticked are not touched on any selected group's invoice or customer.
        RaiseEvent InitWork(1, 1, Me.View.SelectedObjects.Count)

        ' Persistence validation is off for the loop and the commit, so validation rules on the
        ' touched invoices and customers do not stop the bulk save. It is switched back on
        ' afterwards and again in OnDeactivated.
        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", False)

        For Each row In Me.View.SelectedObjects
            RaiseEvent DoWork()
            If Not row.InvoiceHeader Is Nothing Then
                If obj.IsAssetsHandling_InvoiceHeader_Modifies Then
                    row.InvoiceHeader.IsAssetsHandling = obj.IsAssetsHandling_InvoiceHeader
                End If
                If obj.IsAssetsHandling_Note_Invoice Then
                    row.InvoiceHeader.AssetsHandling_Note = obj.AssetsHandling_Note_Invoice
                End If
                If obj.IsQueueIndex Then
                    ' The chosen status comes from the popup's object space, so it is fetched into
                    ' the view's object space before it is assigned.
                    row.InvoiceHeader.AssetsHandlingStatus = objectSpace.GetObject(Of AssetsHandlingStatus)(obj.AssetsHandlingStatus)
                End If
            End If

            ' The customer note is set even when the group has no invoice; the invoice-level
            ' changes and the late-charge flag need one.
            If obj.IsAssetsHandling_Note_Customers Then
                row.Customers.AssetsHandling_Note = obj.AssetsHandling_Note_Customers
            End If

            If obj.IsLateChargeModifies AndAlso row.InvoiceHeader IsNot Nothing Then
                row.InvoiceHeader.IsLateCharge = obj.IsLateCharge
            End If
        Next
        RaiseEvent FinalWork()
        objectSpace.CommitChanges()

        Me.Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)
    End Sub


    Private Sub aViewPCIDGroup_GLDetails_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewPCIDGroup_GLDetails.Execute
        Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim objectSpaceLV As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim row As PCIGroup = TryCast(Me.View.SelectedObjects(0), PCIGroup)
        ' Opens the GL details for the first selected group's company, partner, type and connect
        ' info in a new object space; at least one PCIGroup must be selected.
        Call ViewPDCI.ViewGLDetails(objectSpace, Me.Application, e, row.CustomersFrom, row.Customers, row.PartnerType, row.ConnectInfo)
    End Sub
End Class
