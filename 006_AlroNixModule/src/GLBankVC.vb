' Drives the bank-statement screens of the application. When a view activates, it switches
' standard and custom actions on or off by view id, and it restores most of them on deactivation.
' Its action handlers post the row-entry fields of a GLBank header as GLRows lines, take lines
' back into those fields for editing, import lines from saved bank transfers or open PCIGroup
' balances, and finalize headers. After a change to partner lines, the object space commits first
' and then ReconfigurePCI runs in a UnitOfWork on the same data layer, so it reads saved rows. The
' InitWork, DoWork and FinalWork events report progress for the long loops.
Imports System.Collections
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Data.Filtering
Imports DevExpress.Data.Filtering.Helpers
Imports System.Linq
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraLayout.Utils
Imports DevExpress.Xpo
Imports DevExpress.Xpo.Metadata
Imports System.Reflection
Imports DevExpress.Xpo.DB
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports System.Drawing.Printing
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports AlroNix.[Module]
Imports DevExpress.XtraEditors
Imports System.ServiceModel.Description
Imports System.ServiceModel
Imports System.ServiceModel.Dispatcher
Imports DevExpress.Xpo.DB.Exceptions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Partial Public Class GLBankVC
    Inherits ViewController

    ''' <summary>
    ''' Scratch list used by aToTableD_GLBank and aBackToRowEdit_GLBank. Each handler clears it,
    ''' fills it with every GLRows that shares one GLRowsGUID, and then deletes those rows one at a
    ''' time.
    ''' </summary>
    Protected selection As New ArrayList
    ''' <summary>
    ''' InitializeComponent fills the designer container components with this controller's actions,
    ''' so it has to run before RegisterActions hands that container to the framework.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.RegisterActions(components)
    End Sub
#Region "ProgressBar"

    ''' <summary>
    ''' Progress protocol: InitWork gives the minimum, step and maximum, DoWork is raised once per
    ''' item, and FinalWork ends the run. Every loop in this class that raises InitWork passes 1, 1
    ''' and the number of items it is about to walk.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()
#End Region

    ''' <summary>
    ''' Each block tests one exact View.Id, so for a given view at most one block runs, besides the
    ''' two action switches at the top. Like is used with patterns that have no wildcard characters,
    ''' so it behaves as an equality test.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        MyBase.OnActivated()

        'aMakeEditable_GLBank
        Frame.GetController(Of GLBankVC).aMakeEditable_GLBank.Active.SetItemValue("", False)
        ' The two list-only actions start hidden in every view. Only the GLBank_ListView block
        ' below turns them back on, using the same empty key. Because every toggle in this class
        ' uses that key, the last call made wins.
        Frame.GetController(Of GLBankVC).aRecalculateBallance.Active.SetItemValue("", False)

        'GLHeader_GLRows_ListView_Bank
        If Me.View.Id Like "GLHeader_GLRows_ListView_Bank" Then
            ' In the line list nested inside a bank header, linking, creating, deleting, cloning
            ' and opening lines are blocked, so lines change only through this controller's
            ' actions. OnDeactivated turns the same five controllers back on.
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", False)

            ' The nested list is backed by a PropertyCollectionSource whose master is the header.
            ' Listening to MasterObjectChanged lets cs_MasterObjectChanged react when a finalized
            ' header becomes the master. OnDeactivated removes the handler again, using the same
            ' source.
            Dim lvs As DevExpress.ExpressApp.ListView = CType(Me.View, DevExpress.ExpressApp.ListView)
            Dim cs = CType(lvs.CollectionSource, PropertyCollectionSource)

            AddHandler cs.MasterObjectChanged, AddressOf cs_MasterObjectChanged
        End If

        'GlBank_DetailView
        If Me.View.Id = "GLBank_DetailView" Then
            ' In the header detail view, delete and clone are hidden whatever the header's state.
            ' The blocks that follow hide more actions depending on IsEditable and IsStorno.
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)

            Dim xGLBank As GLBank = TryCast(Me.View.CurrentObject, GLBank)
            ' Without a GLBank as current object, the rest of OnActivated is skipped. The later
            ' blocks test other view ids, so they would not run in this view anyway.
            If xGLBank Is Nothing Then Exit Sub

            ' A finalized header (IsEditable False) is shown read-only. Modification is switched
            ' off, together with the finalize, row-transfer, row-delete, back-to-edit and both
            ' import actions, so no line can be added or removed.
            If xGLBank.IsEditable = False Then
                Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
                Frame.GetController(Of GLBankVC).aFinal_GLBank.Active.SetItemValue("", False)
                Frame.GetController(Of GLBankVC).aFinalAndNew_GLBank.Active.SetItemValue("", False)
                Frame.GetController(Of GLBankVC).aToTable_GLBank.Active.SetItemValue("", False)
                Frame.GetController(Of GLBankVC).aToTableD_GLBank.Active.SetItemValue("", False)
                Frame.GetController(Of GLBankVC).aBackToRowEdit_GLBank.Active.SetItemValue("", False)
                Frame.GetController(Of GLBankVC).aImportSavedBank.Active.SetItemValue("", False)
                Frame.GetController(Of GLBankVC).aImportPCIGroupBank.Active.SetItemValue("", False)
            Else
                ' For an editable header that is already saved, the opening balances are
                ' recomputed from the liquid asset up to DateExecution, and then the totals. Both
                ' balances are set before RecalculateTotal runs. A new, unsaved header skips this
                ' step and keeps its current values.
                If os.Session.IsNewObject(xGLBank) = False Then
                    xGLBank.BallanceHUF = xGLBank.GetBallanceHUF(xGLBank.LiquidAssets_Main, xGLBank.DateExecution)
                    xGLBank.BallanceDEV = xGLBank.GetBallanceDEV(xGLBank.LiquidAssets_Main, xGLBank.DateExecution)
                    xGLBank.RecalculateTotal()
                End If
            End If

            ' A reversal header (IsStorno) also loses modification and delete. This check runs on
            ' top of the IsEditable branch above, so a header that is both editable and a reversal
            ' still has its row actions but cannot be saved through the modification controller.
            If xGLBank.IsStorno = True Then
                Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
                Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            End If

        End If

        'GLBank_ListView
        If Me.View.Id = "GLBank_ListView" Then
            ' In the main header list, delete and clone are hidden, and the reopen and
            ' balance-recalculation actions hidden at the top are shown again. OnDeactivated
            ' restores delete and clone for this view id.
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of GLBankVC).aMakeEditable_GLBank.Active.SetItemValue("", True)
            Frame.GetController(Of GLBankVC).aRecalculateBallance.Active.SetItemValue("", True)

        End If

        'GLBank_ListView_Editable
        If Me.View.Id = "GLBank_ListView_Editable" Then
            ' In the editable header list, the standard delete stays available, and
            ' GLBank_DeleteAction_Executed runs after each delete to rebuild the PCI data of the
            ' deleted headers' partner lines. OnDeactivated detaches the handler with the same
            ' delegate.
            AddHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executed, _
                                                             AddressOf GLBank_DeleteAction_Executed
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)

        End If

        'PCIGroup_ListView_HUF
        If Me.View.Id = "PCIGroup_ListView_HUF" Then
            ' The PCI group list in HUF is read-only in terms of membership: it cannot link,
            ' create or delete. OnDeactivated undoes all three.
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
        End If

        'GLBankPrepareName_GLBankPrepareNameGroup_ListView
        If Me.View.Id = "GLBankPrepareName_GLBankPrepareNameGroup_ListView" Then
            ' The nested group list of a GLBankPrepareName blocks new, link and delete.
            ' view_SelectionChanged copies the picked group's name to the master object.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            AddHandler Me.View.SelectionChanged, AddressOf view_SelectionChanged

        End If

    End Sub
    ''' <summary>
    ''' Mirrors OnActivated for four view ids. It sets the same empty key back to True and detaches
    ''' the two event handlers that OnActivated added. The base call runs first here, whereas in
    ''' OnActivated the base call runs after the object space lookup.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()

        MyBase.OnDeactivated()
        If Me.View.Id = "GLBank_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        'GLBank_ListView_Editable
        If Me.View.Id = "GLBank_ListView_Editable" Then
            RemoveHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executed, _
                                                             AddressOf GLBank_DeleteAction_Executed
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        'GLHeader_GLRows_ListView_Bank
        If Me.View.Id Like "GLHeader_GLRows_ListView_Bank" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", True)

            ' The collection source is looked up again so that RemoveHandler gets the same source
            ' and an equal delegate to the one added in OnActivated. Otherwise the handler would
            ' stay attached.
            Dim lvs As DevExpress.ExpressApp.ListView = CType(Me.View, DevExpress.ExpressApp.ListView)
            Dim cs = CType(lvs.CollectionSource, PropertyCollectionSource)

            RemoveHandler cs.MasterObjectChanged, AddressOf cs_MasterObjectChanged
        End If

        'PCIGroup_ListView_HUF
        If Me.View.Id = "PCIGroup_ListView_HUF" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If

    End Sub

    ''' <summary>
    ''' Copies BankPrepareName from the first selected group row into the master GLBankPrepareName.
    ''' With several rows selected, only SelectedObjects(0) is used. With nothing selected, or with
    ''' a master of another type, nothing changes. The new value is not committed here.
    ''' </summary>
    Private Sub view_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)


        If Me.View Is Nothing Then Exit Sub

        Dim lvs As DevExpress.ExpressApp.ListView, cs As PropertyCollectionSource
        ' The handler is attached only in this view, but the id is checked again before the casts,
        ' so the casts to ListView and PropertyCollectionSource are made only for that view.
        If Me.View.Id = "GLBankPrepareName_GLBankPrepareNameGroup_ListView" Then
            lvs = CType(Me.View, DevExpress.ExpressApp.ListView)
            cs = CType(lvs.CollectionSource, PropertyCollectionSource)

            Dim xGLBankPrepareName As GLBankPrepareName = TryCast(cs.MasterObject, GLBankPrepareName)
            If xGLBankPrepareName Is Nothing Then Exit Sub

            If Me.View.SelectedObjects.Count > 0 Then
                Dim xGLBankPrepareNameGroup As GLBankPrepareNameGroup = TryCast(Me.View.SelectedObjects(0), GLBankPrepareNameGroup)
                If xGLBankPrepareNameGroup Is Nothing = False Then
                    xGLBankPrepareName.BankPrepareName = xGLBankPrepareNameGroup.BankPrepareName
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Runs when the nested line list receives a new master header. For a finalized header it hides
    ''' the row-transfer action, so no line can be posted into it from that list. Nothing in this
    ''' handler shows the action again.
    ''' </summary>
    Private Sub cs_MasterObjectChanged(sender As Object, e As EventArgs)

        Dim xGLBank As GLBank = TryCast(CType(sender, PropertyCollectionSource).MasterObject, GLBank)
        If xGLBank Is Nothing Then Exit Sub
        If xGLBank.IsEditable = False Then
            Frame.GetController(Of GLBankVC).aToTable_GLBank.Active.SetItemValue("", False)
        End If

    End Sub
    ''' <summary>
    ''' Reopens the first selected finalized header. It sets IsEditable in the list's object space
    ''' and commits, then opens GLBank_DetailView on a new object space that loads its own copy
    ''' through GetObject. Because the commit comes first, the new space reads the editable state,
    ''' and OnActivated for that view leaves the edit actions visible.
    ''' </summary>
    Private Sub aMakeEditable_GLBank_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aMakeEditable_GLBank.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        Dim xGLBank As GLBank = TryCast(Me.View.SelectedObjects(0), GLBank)
        Dim xos As XPObjectSpace = Application.CreateObjectSpace
        If xGLBank Is Nothing = False Then
            xGLBank.IsEditable = True
            os.CommitChanges()
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(xos, "GLBank_DetailView", True, xos.GetObject(xGLBank))
        End If

    End Sub

    ''' <summary>
    ''' Finalizes the selected headers, then starts a new header in a fresh object space. The new
    ''' header copies CustomersFrom, LiquidAssets_Main and DateExecution from the first selected
    ''' one. It reuses the current detail view's model id and replaces the current view in the same
    ''' window. If GLBank_Final throws, no new header is created.
    ''' </summary>
    Private Sub aFinalAndNew_GLBank_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinalAndNew_GLBank.Execute

        GLBank_Final(e)

        Dim xos As XPObjectSpace = Application.CreateObjectSpace
        ' GetObject brings the finalized header into the new space, so the references copied onto
        ' the new header belong to the same session as the new header.
        Dim xGLBank As GLBank = xos.GetObject(TryCast(e.SelectedObjects(0), GLBank))
        Dim yGLBank As GLBank = xos.CreateObject(Of GLBank)()
        yGLBank.CustomersFrom = xGLBank.CustomersFrom
        yGLBank.LiquidAssets_Main = xGLBank.LiquidAssets_Main
        yGLBank.DateExecution = xGLBank.DateExecution

        e.ShowViewParameters.CreatedView = Application.CreateDetailView(xos, TryCast(Me.View.Model, IModelDetailView).Id, True, yGLBank)
        e.ShowViewParameters.TargetWindow = TargetWindow.Current

    End Sub
    ''' <summary>
    ''' Posts the header's row-entry fields (the row_ properties) as one new GLRows line, commits,
    ''' rebuilds PCI data for partner lines, and clears the fields for the next entry. The liquid
    ''' asset's account for DateExecution.Year is debited on credit types (money in) and credited on
    ''' debit types (money out). The other side is the partner's account or row_ChartOfAccounts.
    ''' </summary>
    Private Sub aToTable_GLBank_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable_GLBank.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        Dim xGLBank As GLBank = TryCast(Me.View.SelectedObjects(0), GLBank)
        ' xGLHeader is the same object as xGLBank seen through the GLHeader type. The row_ fields
        ' written and read through it are the header's own.
        Dim xGLHeader As GLHeader = xGLBank
        Dim xGLRows As GLRows
        ' One new GUID per posting is passed to AddGLRows. Later, aToTableD_GLBank and
        ' aBackToRowEdit_GLBank find every line created by this call through the GLRowsGUID it
        ' stores.
        Dim _GLRowsGUID As Guid = Guid.NewGuid
        If xGLBank Is Nothing Then Exit Sub
        xGLRows = os.CreateObject(Of GLRows)()

        Dim xCashType As eCashType
        ' For partner transactions, the partner's account comes from CustomersGLParameters, with
        ' eVATMode.eOut for receivables and eIn for every other partner type. For example, a
        ' receivables credit debits the bank account and credits the customer's eOut account of
        ' that year.
        If xGLBank.row_TransactionType = eTransactionType.ePartnerCredit Or xGLBank.row_TransactionType = eTransactionType.ePartnerDebit Then
            xCashType = eCashType.ePartner
            If xGLBank.row_PartnerType = ePartnerType.eReceivables Then
                If xGLBank.row_TransactionType = eTransactionType.ePartnerCredit Then
                    xGLHeader.row_DebitChartOfAccounts = xGLBank.LiquidAssets_Main.GetChartOfAccounts(xGLBank.DateExecution.Year, 0)
                    xGLHeader.row_CreditChartOfAccounts = _
                                                                     xGLBank.row_Customer.CustomersGLParameters.GetChartOfAccounts(xGLBank.DateExecution.Year, eVATMode.eOut)
                ElseIf xGLBank.row_TransactionType = eTransactionType.ePartnerDebit Then
                    xGLHeader.row_DebitChartOfAccounts = xGLBank.row_Customer.CustomersGLParameters.GetChartOfAccounts(xGLBank.DateExecution.Year, eVATMode.eOut)
                    xGLHeader.row_CreditChartOfAccounts = xGLBank.LiquidAssets_Main.GetChartOfAccounts(xGLBank.DateExecution.Year, 0)
                End If
            Else
                If xGLBank.row_TransactionType = eTransactionType.ePartnerCredit Then
                    xGLHeader.row_DebitChartOfAccounts = xGLBank.LiquidAssets_Main.GetChartOfAccounts(xGLBank.DateExecution.Year, 0)
                    xGLHeader.row_CreditChartOfAccounts = _
                                                                     xGLBank.row_Customer.CustomersGLParameters.GetChartOfAccounts(xGLBank.DateExecution.Year, eVATMode.eIn)
                ElseIf xGLBank.row_TransactionType = eTransactionType.ePartnerDebit Then
                    xGLHeader.row_DebitChartOfAccounts = xGLBank.row_Customer.CustomersGLParameters.GetChartOfAccounts(xGLBank.DateExecution.Year, eVATMode.eIn)
                    xGLHeader.row_CreditChartOfAccounts = xGLBank.LiquidAssets_Main.GetChartOfAccounts(xGLBank.DateExecution.Year, 0)
                End If
            End If
        Else
            ' Non-partner types: eNormalCredit and eCorrectionCreditHUF debit the bank and credit
            ' row_ChartOfAccounts. Every other type goes to the Else branch and does the reverse,
            ' debiting row_ChartOfAccounts and crediting the bank.
            xCashType = eCashType.eNormal
            If xGLBank.row_TransactionType = eTransactionType.eNormalCredit Or xGLBank.row_TransactionType = eTransactionType.eCorrectionCreditHUF Then
                xGLHeader.row_DebitChartOfAccounts = xGLBank.LiquidAssets_Main.GetChartOfAccounts(xGLBank.DateExecution.Year, 0)
                xGLHeader.row_CreditChartOfAccounts = xGLBank.row_ChartOfAccounts

            Else
                xGLHeader.row_DebitChartOfAccounts = xGLBank.row_ChartOfAccounts
                xGLHeader.row_CreditChartOfAccounts = xGLBank.LiquidAssets_Main.GetChartOfAccounts(xGLBank.DateExecution.Year, 0)


            End If
        End If

        ' Fills either the in side or the out side of the line from the header's row amounts,
        ' together with the second-currency amount and rate. A type outside both Case lists sets
        ' none of these fields here.
        Select Case xGLBank.row_TransactionType
            Case eTransactionType.ePartnerCredit, eTransactionType.eNormalCredit, eTransactionType.eCorrectionCreditHUF
                xGLRows.CreditAmountHUF = xGLHeader.row_AmountHUF
                xGLRows.CreditAmountDEV = xGLHeader.row_AmountDEV
                xGLRows.DebitAmountHUF = 0
                xGLRows.DebitAmountDEV = 0
                xGLRows.InAmountHUF = xGLHeader.row_AmountHUF
                xGLRows.InAmountDEV = xGLHeader.row_AmountDEV
                xGLRows.InAmountDEV2 = xGLBank.row_AmountDEV2

                xGLRows.CurrencyRate2 = xGLBank.row_CurrencyRate2
            Case eTransactionType.ePartnerDebit, eTransactionType.eNormalDebit, eTransactionType.eCorrectionDebitHUF
                xGLRows.DebitAmountHUF = xGLHeader.row_AmountHUF
                xGLRows.DebitAmountDEV = xGLHeader.row_AmountDEV
                xGLRows.CreditAmountDEV = 0
                xGLRows.CreditAmountDEV = 0
                xGLRows.OutAmountHUF = xGLHeader.row_AmountHUF
                xGLRows.OutAmountDEV = xGLHeader.row_AmountDEV
                xGLRows.OutAmountDEV2 = xGLBank.row_AmountDEV2
                xGLRows.CurrencyRate2 = xGLBank.row_CurrencyRate2
        End Select

        xGLRows.PartnerType = xGLBank.row_PartnerType
        ' AddGLRows receives the chosen accounts, the header's amounts and analytic fields, the
        ' GUID and the cash type. The cash type is ePartner for the two partner transaction types
        ' and eNormal for all others.
        xGLRows.AddGLRows(xGLHeader, _
                                 xGLHeader.row_DebitChartOfAccounts, _
                                 xGLHeader.row_CreditChartOfAccounts, _
                                 xGLHeader.row_AmountDEV, _
                                 xGLHeader.row_AmountHUF, _
                                 xGLBank.LiquidAssets_Main, _
                                 xGLHeader.row_Customer, _
                                 xGLHeader.row_DateVAT, _
                                 xGLHeader.row_VAT, _
                                 xGLHeader.row_NoteRows, _
                                 xGLHeader.row_UniqueObjects, _
                                 xGLHeader.row_Controlling, _
                                 xGLHeader.row_JobNumberObjects, _
                                 xGLHeader.row_CostPlace, _
                                 xGLHeader.row_CostHolder, _
                                 xGLHeader.row_ConnectInfo, _
                                 eGLRowsTypeVAT.eNettoRow, _
                                 _GLRowsGUID, _
                                 xGLBank.row_TransactionType, xCashType, xGLBank.row_PartnerType)

        xGLBank.RecalculateTotal()
        xGLBank.GetBallanceDEV(xGLBank.row_LiquidAssets, xGLBank.DateExecution)
        xGLBank.GetBallanceHUF(xGLBank.row_LiquidAssets, xGLBank.DateExecution)
        ' The commit has to come before ReconfigurePCI. That routine works in a separate
        ' UnitOfWork on the same data layer, so it can only see the new line once it is saved.
        os.CommitChanges()

        ' Only partner lines belong to a PCI group. The group is identified by customer source,
        ' customer, partner type and ConnectInfo, which are read from the line just created.
        Select Case xGLBank.row_TransactionType
            Case eTransactionType.ePartnerDebit, eTransactionType.ePartnerCredit
                Dim pUOW As New UnitOfWork(os.Session.DataLayer)
                ReconfigurePCI(pUOW, xGLBank.CustomersFrom, _
                               xGLRows.Customer, xGLRows.PartnerType, xGLRows.ConnectInfo)
        End Select

        ' Clearing the row fields prepares the form for the next line. The cleared values stay
        ' uncommitted changes of the header until the next commit.
        xGLBank.row_NoteRows = ""
        xGLBank.row_AmountDEV = 0
        xGLBank.row_AmountHUF = 0
        xGLBank.row_PCIGroup = Nothing
        xGLBank.row_Customer = Nothing
        xGLBank.row_ConnectInfo = ""
        xGLBank.row_ChartOfAccounts = Nothing
        xGLBank.row_AmountDEV2 = 0
        xGLBank.row_CurrencyRate2 = 0

        ' Looks up this action in the application model. If its IModelActionExtender names a
        ' FocusItem, that item's control in the detail view gets keyboard focus. The loop stops at
        ' the first matching action id, whether or not a focus item was found.
        For Each xAction As IModelAction In Application.Model.ActionDesign.Actions
            If xAction.Id = e.Action.Id Then
                Dim xAction_ As IModelActionExtender = TryCast(xAction, IModelActionExtender)
                If xAction_ IsNot Nothing Then
                    If Not String.IsNullOrEmpty(xAction_.FocusItem) Then
                        Dim item As ViewItem = TryCast(Me.View, DetailView).FindItem(xAction_.FocusItem)
                        If item IsNot Nothing Then
                            item.Control.Focus()
                        End If
                    End If
                End If
                Exit For
            End If
        Next

        ' Refresh redraws the nested line list and the header fields, so the new line and the
        ' cleared entry fields both appear.
        Me.View.Refresh()

    End Sub
    ''' <summary>
    ''' Finalizes the selection and then closes the detail view. An exception from GLBank_Final,
    ''' such as for a header without lines, leaves the view open.
    ''' </summary>
    Private Sub aFinal_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinal_GLBank.Execute
        GLBank_Final(e)
        Me.View.Close(False)

    End Sub

    ''' <summary>
    ''' For each selected header, GLBank_Final throws if the header has no lines. Otherwise it
    ''' stamps every line with LiquidAssets_Main, recomputes balances, marks the header finalized
    ''' and commits. It then rebuilds PCI data for each line and, for a non-HUF header, revalues the
    ''' year's rows. Headers processed before a throwing one are already committed. With no
    ''' selection it does nothing.
    ''' </summary>
    Public Sub GLBank_Final(ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs)
        Dim os As XPObjectSpace, xGLBank As GLBank, xGLRows As GLRows

        If Me.View.SelectedObjects.Count <= 0 Then Exit Sub

        os = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        xGLBank = TryCast(e.SelectedObjects(0), GLBank)

        ' The loop variable replaces the value set above.
        For Each xGLBank In e.SelectedObjects
            If xGLBank.GLRows.Count() <= 0 Then
                Throw New Exception("*Nincs rögzített sor !")
            End If

            For Each xGLRows In xGLBank.GLRows
                xGLRows.LiquidAssets = xGLBank.LiquidAssets_Main
            Next
            xGLBank.GetBallanceHUF(xGLBank.LiquidAssets_Main, xGLBank.DateExecution)
            xGLBank.GetBallanceDEV(xGLBank.LiquidAssets_Main, xGLBank.DateExecution)
            xGLBank.IsEditable = False
            os.CommitChanges()
            ' ReconfigurePCI is called for every line here, whatever its PartnerType. Each call
            ' gets its own UnitOfWork, disposed by Using.
            For Each xGLRows In xGLBank.GLRows
                Using pUOW As New UnitOfWork(os.Session.DataLayer)
                    ReconfigurePCI(pUOW, xGLRows.GLHeader.CustomersFrom, _
                                   xGLRows.Customer, xGLRows.PartnerType, xGLRows.ConnectInfo)
                End Using
            Next

            ' Only foreign-currency headers start the revaluation. The year passed is taken from
            ' this header's DateExecution, and the revaluation covers all finalized rows of the
            ' liquid asset from 1 January of that year.
            If xGLBank.CurrencyName.ShortName <> "HUF" Then
                Dim uow As New UnitOfWork(os.Session.DataLayer)
                GenerateCurrencyRateAverageStart(uow, xGLBank.DateExecution.Year, xGLBank)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Revalues in HUF the finalized rows of one liquid asset from 1 January of _Year, using a
    ''' running average cost. The pool starts from the LiquidAssetsRate stored for that asset and
    ''' year; if none exists, the method returns at once. Pass one values inflows at the MNB rate.
    ''' Pass two walks rows in date order, adds inflows to the pool, values each outflow at the
    ''' pool's HUF per DEV ratio, and shrinks the pool.
    ''' </summary>
    Private Sub GenerateCurrencyRateAverageStart(ByVal _uow As UnitOfWork, _
                                                 ByVal _Year As Long, _
                                                 ByVal _GLBank As GLBank)
        Dim _GLRows As GLRows
        ' InTransaction makes the criteria also match objects changed in _uow but not yet
        ' committed. GetDate compares DateExecution by day only.
        Dim _GLRowsCollection As New DevExpress.Xpo.XPCollection(Of GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _uow, _
                    CriteriaOperator.Parse("LiquidAssets.Oid=? and GLHeader.IsEditable=False and GetDate(GLHeader.DateExecution)>=?", _GLBank.LiquidAssets_Main.Oid, New DateTime(_Year, 1, 1)))
        Dim _InAmountDEV As Double = 0
        Dim _InAmountHUF As Double = 0
        ' The opening pool is the stored DEV and HUF amount of the asset for the year. For
        ' example, 1,000 DEV at 400,000 HUF means 400 HUF per DEV until rows change it.
        Dim _LiquidAssetsRate As LiquidAssetsRate = _uow.FindObject(Of LiquidAssetsRate)(CriteriaOperator.Parse("LiquidAssets.oid=? and GetYear(DateExecution)=?", _GLBank.LiquidAssets_Main.Oid, _Year))

        If Not _LiquidAssetsRate Is Nothing Then
            _InAmountDEV = _LiquidAssetsRate.AmountDEV
            _InAmountHUF = _LiquidAssetsRate.AmountHUF
        Else
            Exit Sub
        End If

        _GLRowsCollection.Sorting.Add(New SortProperty("GetDate(GLHeader.DateExecution)", SortingDirection.Ascending))
        _GLRowsCollection.Sorting.Add(New SortProperty("InAmountDEV", SortingDirection.Descending))
        ' The progress range is the number of matching rows. DoWork fires for every row, including
        ' rows that pass one leaves unchanged.
        RaiseEvent InitWork(1, 1, _GLRowsCollection.Count)
        For Each _GLRows In _GLRowsCollection
            RaiseEvent DoWork()
            ' Pass one changes only inflow rows. Their HUF becomes RateAverage times DEV, using
            ' the newest MNB rate valid on or before the execution day.
            If _GLRows.InAmountDEV > 0 Then

                ' GetDate drops the time part, so a rate valid on the execution day qualifies.
                ' Sorting DateValid in descending order puts the newest qualifying rate first.
                Dim _CurrencyRateCollection As New XPCollection(Of CurrencyRate)(_uow, _
                                                      CriteriaOperator.Parse("CurrencyName.ShortName=? and IsMNB=True and GetDate(DateValid)<=?", _GLBank.LiquidAssets_Main.CurrencyName.ShortName, _GLRows.GLHeader.DateExecution.Date))
                _CurrencyRateCollection.Sorting.Add(New SortProperty("DateValid", SortingDirection.Descending))
                ' When no MNB rate exists on or before the execution day, the row keeps its
                ' current HUF amounts.
                If _CurrencyRateCollection.Count > 0 Then
                    For Each _CurrencyRate As CurrencyRate In _CurrencyRateCollection
                        ' The list holds every MNB rate up to the execution day, newest first, and
                        ' the first is used.
                        If _CurrencyRate.DateValid.Date <= _GLRows.GLHeader.DateExecution.Date Then
                            ' Example: 250 DEV at a RateAverage of 392.456 gives 98,114.00 HUF,
                            ' rounded to two places with halves away from zero. AmountHUF is set
                            ' to the same value.
                            _GLRows.InAmountHUF = Math.Round(_CurrencyRate.RateAverage * _GLRows.InAmountDEV, 2, MidpointRounding.AwayFromZero)
                            _GLRows.AmountHUF = _GLRows.InAmountHUF
                            Exit For
                        End If
                    Next
                End If
            End If
        Next

        RaiseEvent FinalWork()
        ' Pass one's revaluations are committed before pass two loads its rows, so the pool adds
        ' up the new inflow HUF values.
        _uow.CommitChanges()

        _GLRowsCollection = New XPCollection(Of GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _uow, _
                    CriteriaOperator.Parse("LiquidAssets.Oid=? and GLHeader.IsEditable=False and GetDate(GLHeader.DateExecution)>=?", _GLBank.LiquidAssets_Main.Oid, New DateTime(_Year, 1, 1)))

        ' Within one day, rows with a larger InAmountDEV come first and rows with a smaller
        ' OutAmountDEV come next. This way the day's inflows reach the pool before that day's
        ' outflows are valued against it.
        _GLRowsCollection.Sorting.Add(New SortProperty("GetDate(GLHeader.DateExecution)", SortingDirection.Ascending))
        _GLRowsCollection.Sorting.Add(New SortProperty("InAmountDEV", SortingDirection.Descending))
        _GLRowsCollection.Sorting.Add(New SortProperty("OutAmountDEV", SortingDirection.Ascending))

        RaiseEvent InitWork(1, 1, _GLRowsCollection.Count)

        For Each _GLRows In _GLRowsCollection
            RaiseEvent DoWork()
            If _GLRows.OutAmountDEV > 0 Then
                ' An empty pool has no average, so the outflow falls back to the MNB rate valid
                ' that day, the same way pass one values inflows.
                If _InAmountDEV = 0 Then

                    Dim _CurrencyRateCollection As New XPCollection(Of CurrencyRate)(_uow, _
                                                          CriteriaOperator.Parse("CurrencyName.ShortName=? and IsMNB=True and GetDate(DateValid)<=?", _GLBank.LiquidAssets_Main.CurrencyName.ShortName, _GLRows.GLHeader.DateExecution.Date))
                    _CurrencyRateCollection.Sorting.Add(New SortProperty("DateValid", SortingDirection.Descending))
                    If _CurrencyRateCollection.Count > 0 Then
                        For Each _CurrencyRate As CurrencyRate In _CurrencyRateCollection
                            If _CurrencyRate.DateValid.Date <= _GLRows.GLHeader.DateExecution.Date Then
                                _GLRows.OutAmountHUF = Math.Round(_CurrencyRate.RateAverage * _GLRows.OutAmountDEV, 2, MidpointRounding.AwayFromZero)
                                _GLRows.AmountHUF = _GLRows.OutAmountHUF
                                ' Each revalued outflow is saved and committed at once. For a
                                ' partner row, ReconfigurePCI then runs in the same _uow and is
                                ' committed again, so the PCI data uses the new HUF value.
                                _GLRows.Save()
                                _uow.CommitChanges()
                                If _GLRows.PartnerType <> ePartnerType.eNotSet Then
                                    ReconfigurePCI(_uow, _GLRows.GLHeader.CustomersFrom, _
                                                                       _GLRows.Customer, _
                                                                       _GLRows.PartnerType, _
                                                                       _GLRows.ConnectInfo)
                                    _uow.CommitChanges()
                                End If

                                Exit For
                            End If
                        Next
                    End If
                Else
                    ' Example: with a pool of 1,000 DEV and 400,000 HUF, an outflow of 250 DEV is
                    ' valued at 250 × 400 = 100,000 HUF. After the subtraction below, the pool is
                    ' 750 DEV and 300,000 HUF, so the average stays at 400.
                    _GLRows.OutAmountHUF = Math.Round(_GLRows.OutAmountDEV * (_InAmountHUF / _InAmountDEV), 2, MidpointRounding.AwayFromZero)
                    _GLRows.AmountHUF = _GLRows.OutAmountHUF
                    _GLRows.Save()
                    _uow.CommitChanges()
                    If _GLRows.PartnerType <> ePartnerType.eNotSet Then
                        ReconfigurePCI(_uow, _GLRows.GLHeader.CustomersFrom, _
                                                           _GLRows.Customer, _
                                                           _GLRows.PartnerType, _
                                                           _GLRows.ConnectInfo)
                        _uow.CommitChanges()
                    End If
                End If
                ' The pool shrinks by the rounded outflow and is floored at zero. For example, a
                ' pool of 100 DEV with an outflow of 150 DEV leaves 0 DEV, so the next outflow is
                ' valued at the MNB rate.
                _InAmountDEV = _InAmountDEV - Math.Round(_GLRows.OutAmountDEV, 2, MidpointRounding.AwayFromZero)
                _InAmountHUF = _InAmountHUF - Math.Round(_GLRows.OutAmountHUF, 2, MidpointRounding.AwayFromZero)
                If _InAmountDEV < 0 Then
                    _InAmountDEV = 0
                End If
                If _InAmountHUF < 0 Then
                    _InAmountHUF = 0
                End If
            Else
                ' Every row with OutAmountDEV of 0 or less takes this branch and adds its rounded
                ' inflow. A row that has neither amount adds nothing.
                _InAmountDEV = _InAmountDEV + Math.Round(_GLRows.InAmountDEV, 2, MidpointRounding.AwayFromZero)
                _InAmountHUF = _InAmountHUF + Math.Round(_GLRows.InAmountHUF, 2, MidpointRounding.AwayFromZero)
            End If
        Next

        ' FinalWork is raised once per pass, so a single call reports two progress runs, each
        ' started by its own InitWork.
        _uow.CommitChanges()
        RaiseEvent FinalWork()

    End Sub
    ''' <summary>
    ''' Deletes the line focused in the nested list together with every line of this header that
    ''' shares its GLRowsGUID, that is, all lines created by one posting. It throws instead when the
    ''' focused line has a GLRowsRateDiff attached. Totals are recomputed at the end, and nothing
    ''' happens when no line is focused.
    ''' </summary>
    Private Sub aToTableD_GLBank_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTableD_GLBank.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim lngRow As Long
        Dim xGLBank As GLBank = TryCast(Me.View.SelectedObjects(0), GLBank)
        Dim xlpeGLRows As ListPropertyEditor = TryCast(Me.View, DetailView).FindItem("GLRows")
        Dim xGLRows As GLRows = TryCast(xlpeGLRows.ListView.CurrentObject, GLRows)
        Dim xGLRowsGUID As Guid
        Dim xCustomersFrom As CustomersFrom
        Dim xCustomers As Customers
        Dim xPartnerType As ePartnerType
        Dim xConnectInfo As String

        If xGLRows IsNot Nothing AndAlso Not xGLRows.GLRowsRateDiff Is Nothing Then
            Throw New Exception("*Nem lehet a sort törölni mert van árfolyam elszámolás !")
        End If

        If xGLRows Is Nothing = False Then
            xGLRowsGUID = xGLRows.GLRowsGUID
            ' The matching lines are collected before any delete, so the delete loop below does
            ' not walk the header's GLRows collection while that collection changes.
            selection.Clear()
            For Each xGLRows In xGLBank.GLRows
                If xGLRows.GLRowsGUID = xGLRowsGUID Then
                    selection.Add(xGLRows)
                End If
            Next

            ' Partner data is read from each line before Delete. The delete is committed before
            ' ReconfigurePCI opens a new UnitOfWork, so the PCI group is rebuilt from saved data
            ' without that line.
            For lngRow = 0 To selection.Count - 1
                xGLRows = TryCast(selection(lngRow), GLRows)
                If (xGLRows.PartnerType = ePartnerType.ePayabels) Or (xGLRows.PartnerType = ePartnerType.eReceivables) Then
                    xCustomersFrom = xGLBank.CustomersFrom
                    xCustomers = xGLRows.Customer
                    xConnectInfo = xGLRows.ConnectInfo
                    xPartnerType = xGLRows.PartnerType
                End If

                xGLRows.Delete()
                os.CommitChanges()

                Dim pciUow As New UnitOfWork(os.Session.DataLayer)
                ReconfigurePCI(pciUow, xCustomersFrom, _
                                       xCustomers, xPartnerType, xConnectInfo)
            Next

            ' Totals are recomputed and committed once, after all lines of the posting are gone.
            xGLBank.RecalculateTotal()
            os.CommitChanges()

            Me.View.Refresh()
        End If

    End Sub
    ''' <summary>
    ''' Reverse of aToTable_GLBank. It loads the focused line back into the header's row_ fields,
    ''' sums the amounts of every line with the same GLRowsGUID into row_AmountDEV and
    ''' row_AmountHUF, then deletes those lines and rebuilds PCI data in the same way as
    ''' aToTableD_GLBank. It uses the same GLRowsRateDiff guard.
    ''' </summary>
    Private Sub aBackToRowEdit_GLBank_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBackToRowEdit_GLBank.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim lngRow As Integer
        Dim xGLBank As GLBank = TryCast(Me.View.SelectedObjects(0), GLBank)
        Dim xlpeGLRows As ListPropertyEditor = TryCast(Me.View, DetailView).FindItem("GLRows")
        Dim xGLRows As GLRows = TryCast(xlpeGLRows.ListView.CurrentObject, GLRows)
        Dim xPCIGroup As PCIGroup
        Dim xCustomersFrom As CustomersFrom
        Dim xCustomers As Customers
        Dim xPartnerType As ePartnerType
        Dim xConnectInfo As String

        If xGLRows Is Nothing = False Then

            If Not xGLRows.GLRowsRateDiff Is Nothing Then
                Throw New Exception("*Nem lehet a sort törölni mert van árfolyam elszámolás !")
            End If

            ' row_CurrencyName2 first defaults to the header currency. If a matching PCIGroup
            ' exists, its account currency wins, or the group's own currency when no account
            ' currency is set. The header currency is used again if that name finds no
            ' CurrencyName.
            xGLBank.row_CurrencyName2 = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", xGLBank.CurrencyName.ShortName))

            ' The group is looked up by the same four keys that ReconfigurePCI receives. The True
            ' argument lets FindObject also return objects not yet committed in the object space.
            xPCIGroup = os.FindObject(Of PCIGroup)(CriteriaOperator.Parse("CustomersFrom=? and Customers=? and PartnerType=? and ConnectInfo=? ", _
                                                                                     xGLRows.GLHeader.CustomersFrom, _
                                                                                     xGLRows.Customer, xGLRows.PartnerType, _
                                                                                     xGLRows.ConnectInfo), True)
            If Not xPCIGroup Is Nothing Then
                xGLBank.row_PCIGroup = xPCIGroup
                If xPCIGroup.CurrencyName_Account Is Nothing Then
                    xGLBank.row_CurrencyName2 = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", xPCIGroup.CurrencyName.ShortName))
                Else
                    xGLBank.row_CurrencyName2 = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", xPCIGroup.CurrencyName_Account.ShortName))
                End If
                If xGLBank.row_CurrencyName2 Is Nothing Then
                    xGLBank.row_CurrencyName2 = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", xGLBank.CurrencyName.ShortName))
                End If
            End If
            xGLBank.row_TransactionType = xGLRows.TransactionType
            xGLBank.row_PartnerType = xGLRows.PartnerType
            xGLBank.row_Customer = xGLRows.Customer
            xGLBank.row_ConnectInfo = xGLRows.ConnectInfo
            xGLBank.row_NoteRows = xGLRows.NoteRows
            xGLBank.row_CurrencyRate = xGLRows.CurrencyRate
            xGLBank.row_CurrencyRate2 = xGLRows.CurrencyRate2

            ' A line with a positive InAmountHUF was an inflow, so its free-choice account sat on
            ' the credit side. Otherwise the account is read from the debit side. This matches how
            ' aToTable_GLBank placed row_ChartOfAccounts for normal types.
            If xGLRows.InAmountHUF > 0 Then
                xGLBank.row_ChartOfAccounts = xGLRows.CreditChartOfAccounts
                xGLBank.row_AmountDEV2 = xGLRows.InAmountDEV2
            Else
                xGLBank.row_ChartOfAccounts = xGLRows.DebitChartOfAccounts
                xGLBank.row_AmountDEV2 = xGLRows.OutAmountDEV2
            End If

            selection.Clear()
            ' The lines are collected from the whole session by GUID, including uncommitted
            ' changes. For example, two lines of 60 and 40 HUF from one posting restore
            ' row_AmountHUF as 100.
            Dim xGLRowsCollection As New DevExpress.Xpo.XPCollection(Of GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, os.Session, _
                         CriteriaOperator.Parse("GLRowsGUID=?", xGLRows.GLRowsGUID))
            Dim xAmountDEV2 As Double = 0
            Dim xAmountHUF2 As Double = 0
            For Each xGLRows In xGLRowsCollection
                xAmountDEV2 = xAmountDEV2 + xGLRows.AmountDEV
                xAmountHUF2 = xAmountHUF2 + xGLRows.AmountHUF
                selection.Add(xGLRows)
            Next
            xGLBank.row_AmountDEV = xAmountDEV2
            xGLBank.row_AmountHUF = xAmountHUF2

            For lngRow = 0 To selection.Count - 1
                xGLRows = TryCast(selection(lngRow), GLRows)
                If (xGLRows.PartnerType = ePartnerType.ePayabels) Or (xGLRows.PartnerType = ePartnerType.eReceivables) Then
                    xCustomersFrom = xGLBank.CustomersFrom
                    xCustomers = xGLRows.Customer
                    xConnectInfo = xGLRows.ConnectInfo
                    xPartnerType = xGLRows.PartnerType
                End If

                xGLRows.Delete()
                os.CommitChanges()

                Dim pciUow As New UnitOfWork(os.Session.DataLayer)
                ReconfigurePCI(pciUow, xCustomersFrom, _
                                       xCustomers, xPartnerType, xConnectInfo)

            Next


        End If

        ' Refresh shows the restored entry fields and the shortened line list.
        Me.View.Refresh()

    End Sub
    ''' <summary>
    ''' Builds the picker of saved bank transfers. It lists rows with a non-empty saved file name,
    ''' the same CustomersFrom as the header, and a non-zero HUF or DEV balance. The Oids of the
    ''' matches are collected first, and the popup's collection source filters on an In list of
    ''' them. The query and the popup share a new object space.
    ''' </summary>
    Private Sub aImportSavedBank_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aImportSavedBank.CustomizePopupWindowParams

        Dim GLBank As GLBank = Me.View.SelectedObjects(0)
        Dim os As XPObjectSpace = Me.View.ObjectSpace
        Dim xos As XPObjectSpace = Application.CreateObjectSpace()
        Dim PopupCollectionSource1 As New CollectionSource(xos, GetType(RegistryBankTransferView))

        Dim xpCollection As XPCollection = xos.CreateCollection(GetType(RegistryBankTransferView), _
                     CriteriaOperator.Parse("BankSavedFileName !='' and RegistryHeader.CustomersFrom=? and (BallanceHUF <> 0 Or BallanceDEV <> 0)", _
                                            xos.GetObject(GLBank.CustomersFrom)))
        Dim _Col As New Collection
        Dim _RegistryBankTransferView As RegistryBankTransferView
        For Each _RegistryBankTransferView In xpCollection
            _Col.Add(_RegistryBankTransferView.Oid)
        Next
        Dim _Op As New DevExpress.Data.Filtering.InOperator("Oid", _Col)

        PopupCollectionSource1.BeginUpdateCriteria()
        PopupCollectionSource1.Criteria.Clear()
        PopupCollectionSource1.Criteria("First") = _Op
        PopupCollectionSource1.EndUpdateCriteria()

        e.View = Application.CreateListView( _
            "RegistryBankTransfer_ListView_Import", _
            PopupCollectionSource1, False)
        e.View.Refresh()

    End Sub
    ''' <summary>
    ''' Each picked transfer is posted as a payables partner debit line. The line debits the
    ''' customer's eIn account, credits the liquid asset's account for the registry execution year,
    ''' carries the transfer's HUF and DEV amounts, and uses the registry document number as
    ''' ConnectInfo. Each line gets its own GUID and is committed before ReconfigurePCI, which
    ''' reuses one UnitOfWork for all picks.
    ''' </summary>
    Private Sub aImportSavedBank_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aImportSavedBank.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
        Dim objItem As Object
        Dim GLHeader As GLHeader = TryCast(Me.View.SelectedObjects(0), GLHeader)
        Dim GLRows As GLRows
        Dim GLBank As GLBank = TryCast(Me.View.SelectedObjects(0), GLBank)
        Dim RegistryBankTransferView As RegistryBankTransferView, RegistryBankTransferView2 As RegistryBankTransferView
        Dim RegistryBankTransfer As RegistryBankTransfer
        Dim ChartOfAccounts As ChartOfAccounts
        Dim ChartOfAccounts2 As ChartOfAccounts

        For Each objItem In e.PopupWindow.View.SelectedObjects
            RegistryBankTransferView = objItem
            ' The popup's objects belong to another object space. Each one is brought into this
            ' view's space with GetObject, and then the RegistryBankTransfer with the same Oid is
            ' looked up.
            RegistryBankTransferView2 = os.GetObject(RegistryBankTransferView)
            RegistryBankTransfer = os.FindObject(Of RegistryBankTransfer)(CriteriaOperator.Parse("Oid=?", RegistryBankTransferView2.Oid))

            GLRows = os.CreateObject(Of GLRows)()
            Dim _GLRowsGUID As Guid = Guid.NewGuid

            ChartOfAccounts = RegistryBankTransfer.RegistryHeader.Customers.CustomersGLParameters.GetChartOfAccounts(RegistryBankTransfer.RegistryHeader.F_DateExecution.Year, eVATMode.eIn)
            ChartOfAccounts2 = GLBank.LiquidAssets_Main.GetChartOfAccounts(RegistryBankTransfer.RegistryHeader.F_DateExecution.Year, 0)

            GLRows.DebitAmountHUF = RegistryBankTransfer.AmountHUF
            GLRows.DebitAmountDEV = RegistryBankTransfer.AmountDEV
            GLRows.OutAmountHUF = RegistryBankTransfer.AmountHUF
            GLRows.OutAmountDEV = RegistryBankTransfer.AmountDEV
            GLRows.AddGLRows(GLHeader, ChartOfAccounts, ChartOfAccounts2, RegistryBankTransfer.AmountDEV, _
                             RegistryBankTransfer.AmountHUF, GLHeader.row_LiquidAssets, _
                             RegistryBankTransfer.RegistryHeader.Customers, GLHeader.row_DateVAT, _
                             GLHeader.row_VAT, GLHeader.row_NoteRows, GLHeader.row_UniqueObjects, _
                             GLHeader.row_Controlling, GLHeader.row_JobNumberObjects, GLHeader.row_CostPlace, _
                             GLHeader.row_CostHolder, RegistryBankTransfer.RegistryHeader.DocumentNumber, _
                             eGLRowsTypeVAT.eNettoRow, _GLRowsGUID, _
                             eTransactionType.ePartnerDebit, eCashType.ePartner, ePartnerType.ePayabels)
            os.CommitChanges()

            ReconfigurePCI(uow, GLBank.CustomersFrom, RegistryBankTransfer.RegistryHeader.Customers, ePartnerType.ePayabels, RegistryBankTransfer.RegistryHeader.DocumentNumber)
        Next
        ' RecalculateTotal runs once after all imports. The totals it changes are not committed
        ' here.
        GLBank.RecalculateTotal()

        Me.View.Refresh()

    End Sub

    ''' <summary>
    ''' Rebuilds the opening balances of every finalized header of the first selected header's
    ''' liquid asset, in DateExecution and then DocumentNumber order. Each header's balance is the
    ''' sum of in minus out amounts of all lines of the headers before it. Auditing is switched off
    ''' for the run and back on in Finally, and errors are shown in a message box.
    ''' </summary>
    Private Sub aRecalculateBallance_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aRecalculateBallance.Execute
        'aRecalculateBallance

        Dim xLiquidAssets As LiquidAssets = TryCast(e.SelectedObjects(0), GLBank).LiquidAssets_Main
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _GLBankCollection As New DevExpress.Xpo.XPCollection(Of GLBank)(os.Session, _
                                                  CriteriaOperator.Parse("LiquidAssets_Main=? and IsEditable=False ", xLiquidAssets))
        Dim _GLBank As GLBank
        Dim _GLRows As GLRows

        Dim _BallanceInHUF As Double = 0
        Dim _BallanceOutHUF As Double = 0

        Dim _BallanceInDEV As Double = 0
        Dim _BallanceOutDEV As Double = 0
        Dim _lng As Long = 0

        Dim _InAmountHUF2 As Double = 0
        Dim _OutAmountHUF2 As Double = 0

        Dim _InAmountDEV2 As Double = 0
        Dim _OutAmountDEV2 As Double = 0


        Dim _BallanceHUFLast As Double = 0
        Dim _BallanceDEVLast As Double = 0

        Dim _CashTo As Double = 0
        Dim _CashFrom As Double = 0
        Dim _CashToDEV As Double = 0
        Dim _CashFromDEV As Double = 0

        Try
            GeneralFunction.GLOBAL_HAS_Audit = False
            If xLiquidAssets Is Nothing = False Then
                _GLBankCollection.Sorting.Add(New SortProperty("DateExecution", SortingDirection.Ascending))
                _GLBankCollection.Sorting.Add(New SortProperty("DocumentNumber", SortingDirection.Ascending))

                _InAmountHUF2 = 0
                _InAmountDEV2 = 0
                _OutAmountHUF2 = 0
                _OutAmountDEV2 = 0
                RaiseEvent InitWork(1, 1, _GLBankCollection.Count)
                For Each _GLBank In _GLBankCollection

                    _GLBank.BallanceHUF = 0
                    _GLBank.BallanceDEV = 0

                    RaiseEvent DoWork()
                    _lng = _lng + 1
                    ' The first header keeps its zeroed balance because nothing precedes it.
                    ' Example: if header one has 500 HUF in and 200 HUF out, header two opens at
                    ' 300, and header three opens at 300 plus header two's net amount.
                    If _lng > 1 Then
                        _GLBank.BallanceHUF = _InAmountHUF2 - _OutAmountHUF2
                        _GLBank.BallanceDEV = _InAmountDEV2 - _OutAmountDEV2
                        os.CommitChanges()
                    End If


                    ' The running sums grow only after the header's balance is set, so a header's
                    ' own lines never count in its own opening balance.
                    For Each _GLRows In _GLBank.GLRows
                        _InAmountDEV2 = _InAmountDEV2 + _GLRows.InAmountDEV
                        _InAmountHUF2 = _InAmountHUF2 + _GLRows.InAmountHUF
                        _OutAmountDEV2 = _OutAmountDEV2 + _GLRows.OutAmountDEV
                        _OutAmountHUF2 = _OutAmountHUF2 + _GLRows.OutAmountHUF
                    Next
                    ' Totals are recomputed per header after its balance changes. The commit at
                    ' the end saves them along with the last header's balance.
                    _GLBank.RecalculateTotal()

                Next

            End If
            os.CommitChanges()
            Me.View.Refresh()
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            GeneralFunction.GLOBAL_HAS_Audit = True
            RaiseEvent FinalWork()
        End Try

    End Sub

    ''' <summary>
    ''' Prepares a GLRowsDivideH in a new object space for splitting the selected line. Payables and
    ''' receivables lines get the connection-divide layout with customer and partner type
    ''' pre-filled, and all other lines get the plain layout. Only the line's Oid is stored, while
    ''' the customer is brought over with GetObject. With no line selected, no popup view is set.
    ''' </summary>
    Private Sub aGLBankDivideRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aGLBankDivideRows.CustomizePopupWindowParams

        Dim os As XPObjectSpace = Application.CreateObjectSpace()
        Dim GLRowsDivideH As GLRowsDivideH = os.CreateObject(Of GLRowsDivideH)()
        Dim GLRows As GLRows = TryCast(Me.View.SelectedObjects(0), GLRows)
        If GLRows Is Nothing = False Then
            If (GLRows.PartnerType = ePartnerType.ePayabels) Or (GLRows.PartnerType = ePartnerType.eReceivables) Then
                GLRowsDivideH.GLRows_Oid = GLRows.Oid
                GLRowsDivideH.row_Customers = os.GetObject(GLRows.Customer)
                GLRowsDivideH.row_PartnerType = GLRows.PartnerType
                e.View = Application.CreateDetailView(os, "GLRowsDivideH_DetailView_ConnectionDivide", False, GLRowsDivideH)
            Else
                GLRowsDivideH.GLRows_Oid = GLRows.Oid
                e.View = Application.CreateDetailView(os, "GLRowsDivideH_DetailView", False, GLRowsDivideH)
            End If


        End If

    End Sub
    ''' <summary>
    ''' Passes the selected line, the filled dividing object from the popup and this view's object
    ''' space to GLRows.DivideRows. The last argument is True. Nothing happens when the selection is
    ''' not a GLRows.
    ''' </summary>
    Private Sub aGLBankDivideRows_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aGLBankDivideRows.Execute

        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        Dim GLRowsDivideH As GLRowsDivideH = TryCast(e.PopupWindow.View.SelectedObjects(0), GLRowsDivideH)
        Dim GLRows As GLRows = TryCast(Me.View.SelectedObjects(0), GLRows)
        If GLRows Is Nothing = False Then
            GLRows.DivideRows(os, GLRows, GLRowsDivideH, True)

        End If

    End Sub
    ''' <summary>
    ''' Runs Reconfigure_RateDiff in this view's object space for each selected header whose
    ''' currency is not HUF, then commits once for all of them. HUF headers are skipped.
    ''' </summary>
    Private Sub aGenerateGLBankRateDiff_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateGLBankRateDiff.Execute

        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim xGLBank As GLBank = TryCast(e.SelectedObjects(0), GLBank)

        For Each xGLBank In e.SelectedObjects
            If xGLBank.CurrencyName.ShortName <> "HUF" Then
                xGLBank.Reconfigure_RateDiff(os, xGLBank)
            End If

        Next

        os.CommitChanges()
        Me.View.Refresh()

    End Sub

    ''' <summary>
    ''' Lists open PCI groups that this header can settle. A group must have the liquid asset's
    ''' currency as its account currency, the header's row_PartnerType, and the same CustomersFrom.
    ''' It must also have a positive balance, in HUF for a HUF account and in DEV otherwise. The
    ''' four criteria are keyed "1" to "4" and applied together in one update.
    ''' </summary>
    Private Sub aImportPCIGroupBank_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aImportPCIGroupBank.CustomizePopupWindowParams

        Dim os As XPObjectSpace = Application.CreateObjectSpace()
        Dim xos As XPObjectSpace = Me.View.ObjectSpace()
        Dim PCIGroupBankGroup As GLBank = TryCast(Me.View.SelectedObjects(0), GLBank)
        Dim PopupCollectionSource1 As New CollectionSource(os, GetType(PCIGroup))

        If PCIGroupBankGroup Is Nothing = False Then
            PopupCollectionSource1.Criteria.Clear()

            PopupCollectionSource1.BeginUpdateCriteria()
            PopupCollectionSource1.Criteria("1") = CriteriaOperator.Parse("CurrencyName_Account.ShortName=?", PCIGroupBankGroup.LiquidAssets_Main.CurrencyName.ShortName)
            PopupCollectionSource1.Criteria("2") = CriteriaOperator.Parse("PartnerType=?", PCIGroupBankGroup.row_PartnerType)
            PopupCollectionSource1.Criteria("3") = CriteriaOperator.Parse("CustomersFrom.Oid=?", PCIGroupBankGroup.CustomersFrom.Oid)
            If PCIGroupBankGroup.LiquidAssets_Main.CurrencyName.ShortName = "HUF" Then
                PopupCollectionSource1.Criteria("4") = CriteriaOperator.Parse("BallanceHUF>0")
            Else
                PopupCollectionSource1.Criteria("4") = CriteriaOperator.Parse("BallanceDEV>0")
            End If
            PopupCollectionSource1.EndUpdateCriteria()

            e.View = Application.CreateListView( _
            "PCIGroup_ListView_Find", _
            PopupCollectionSource1, True)

        End If

    End Sub
    ''' <summary>
    ''' Posts each picked PCI group's whole open balance as a partner line. A receivables group
    ''' becomes a credit that debits the bank and credits the customer's eOut account. Any other
    ''' partner type becomes a debit that debits the customer's eIn account, for the year of
    ''' DateExecution_Account, and credits the bank. Each line gets its own GUID and ConnectInfo,
    ''' and is committed before ReconfigurePCI.
    ''' </summary>
    Private Sub aImportPCIGroupBank_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aImportPCIGroupBank.Execute

        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim xPCIGroup As PCIGroup
        Dim _PCIGroup As PCIGroup
        Dim xGLHeader As GLHeader

        Dim GLBank As GLBank = TryCast(Me.View.SelectedObjects(0), GLBank)
        xGLHeader = GLBank
        If GLBank Is Nothing Then Exit Sub

        Dim GLRows As GLRows
        Dim _GLRowsGUID As Guid
        Dim xCashType As eCashType
        Dim xDebitChartOfAccounts As ChartOfAccounts
        Dim xCreditChartOfAccounts As ChartOfAccounts
        Dim xTransactionType As eTransactionType

        For Each _PCIGroup In e.PopupWindow.View.SelectedObjects
            xPCIGroup = os.GetObject(_PCIGroup)
            GLRows = os.CreateObject(Of GLRows)()
            _GLRowsGUID = Guid.NewGuid

            xCashType = eCashType.ePartner

            If xPCIGroup.PartnerType = ePartnerType.eReceivables Then
                xDebitChartOfAccounts = GLBank.LiquidAssets_Main.GetChartOfAccounts(GLBank.DateExecution.Year, 0)
                xCreditChartOfAccounts = xPCIGroup.Customers.CustomersGLParameters.GetChartOfAccounts(GLBank.DateExecution.Year, eVATMode.eOut)
                xTransactionType = eTransactionType.ePartnerCredit
            Else
                xDebitChartOfAccounts = xPCIGroup.Customers.CustomersGLParameters.GetChartOfAccounts(xPCIGroup.DateExecution_Account.Year, eVATMode.eIn)
                xCreditChartOfAccounts = GLBank.LiquidAssets_Main.GetChartOfAccounts(GLBank.DateExecution.Year, 0)
                xTransactionType = eTransactionType.ePartnerDebit
            End If

            Select Case xPCIGroup.PartnerType
                Case ePartnerType.eReceivables
                    GLRows.CreditAmountHUF = xPCIGroup.BallanceHUF
                    GLRows.CreditAmountDEV = xPCIGroup.BallanceDEV
                    GLRows.DebitAmountHUF = 0
                    GLRows.DebitAmountDEV = 0
                    GLRows.InAmountHUF = xPCIGroup.BallanceHUF
                    GLRows.InAmountDEV = xPCIGroup.BallanceDEV
                Case ePartnerType.ePayabels
                    GLRows.DebitAmountHUF = xPCIGroup.BallanceHUF
                    GLRows.DebitAmountDEV = xPCIGroup.BallanceDEV
                    GLRows.CreditAmountDEV = 0
                    GLRows.CreditAmountDEV = 0
                    GLRows.OutAmountHUF = xPCIGroup.BallanceHUF
                    GLRows.OutAmountDEV = xPCIGroup.BallanceDEV
            End Select

            GLRows.PartnerType = xPCIGroup.PartnerType
            GLRows.AddGLRows(xGLHeader, _
                             xDebitChartOfAccounts, _
                             xCreditChartOfAccounts, _
                             xPCIGroup.BallanceDEV, _
                             xPCIGroup.BallanceHUF, _
                             GLBank.LiquidAssets_Main, _
                             xPCIGroup.Customers, _
                             xGLHeader.row_DateVAT, _
                             xGLHeader.row_VAT, _
                             xGLHeader.row_NoteRows, _
                             xGLHeader.row_UniqueObjects, _
                             xGLHeader.row_Controlling, _
                             xGLHeader.row_JobNumberObjects, _
                             xGLHeader.row_CostPlace, _
                             xGLHeader.row_CostHolder, _
                             xPCIGroup.ConnectInfo, _
                             eGLRowsTypeVAT.eNettoRow, _
                             _GLRowsGUID, _
                             xTransactionType, xCashType, xPCIGroup.PartnerType)

            ' Totals and commit run inside the loop, so every imported group is saved before the
            ' next one is posted.
            GLBank.RecalculateTotal()
            GLBank.GetBallanceDEV(GLBank.row_LiquidAssets, GLBank.DateExecution)
            GLBank.GetBallanceHUF(GLBank.row_LiquidAssets, GLBank.DateExecution)
            os.CommitChanges()

            Dim pUOW As New UnitOfWork(os.Session.DataLayer)
            ReconfigurePCI(pUOW, GLBank.CustomersFrom, _
                           GLRows.Customer, GLRows.PartnerType, GLRows.ConnectInfo)
        Next

    End Sub

    ''' <summary>
    ''' Runs after the standard delete in the editable header list. For each deleted header, it
    ''' reads the lines whose PartnerType is not eNotSet and calls ReconfigurePCI for each one,
    ''' using one shared UnitOfWork. The final True argument of the collection lets the query return
    ''' lines already marked as deleted.
    ''' </summary>
    Private Sub GLBank_DeleteAction_Executed(ByVal sender As Object, ByVal e As ActionBaseEventArgs)

        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
        Dim objItem As Object
        Dim xGLHeader As GLBank
        Dim xGLRows As GLRows
        Dim xGLRowsCollection As XPCollection(Of GLRows)

        For Each objItem In TryCast(e, SimpleActionExecuteEventArgs).SelectedObjects
            xGLHeader = objItem
            xGLRowsCollection = New XPCollection(Of GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, os.Session, _
                                  CriteriaOperator.Parse("PartnerType<>'eNotSet' and GLHeader.Oid=?", xGLHeader.Oid), True)
            For Each xGLRows In xGLRowsCollection
                ReconfigurePCI(uow, xGLHeader.CustomersFrom, xGLRows.Customer, xGLRows.PartnerType, xGLRows.ConnectInfo)
            Next
        Next

    End Sub
    ''' <summary>
    ''' Rebuilds payables PCI data for each selected registry bank-transfer row. It uses the
    ''' registry header's customer source, customer and F_ConnectInfo, and shares one UnitOfWork. It
    ''' then runs the standard refresh action, so the list rereads the rebuilt data.
    ''' </summary>
    Private Sub aPCICheckBankTransfer_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPCICheckBankTransfer.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
        Dim objItem As Object
        Dim xRegistryBankTransferView As RegistryBankTransferView

        RaiseEvent InitWork(1, 1, Me.View.SelectedObjects.Count)
        For Each objItem In Me.View.SelectedObjects
            xRegistryBankTransferView = objItem
            RaiseEvent DoWork()
            If xRegistryBankTransferView Is Nothing = False Then
                ReconfigurePCI(uow, xRegistryBankTransferView.RegistryHeader.CustomersFrom, _
                               xRegistryBankTransferView.RegistryHeader.Customers, _
                               ePartnerType.ePayabels, xRegistryBankTransferView.RegistryHeader.F_ConnectInfo)
            End If
        Next
        RaiseEvent FinalWork()

        Me.Frame.GetController(Of RefreshController).RefreshAction.DoExecute()

    End Sub

    ''' <summary>
    ''' Fills row_CurrencyRate for the first selected header. The rate comes from its liquid asset
    ''' for DateExecution and row_TransactionType. Nothing is committed, so the value stays an
    ''' unsaved edit in the form.
    ''' </summary>
    Private Sub aGetCurrencyRateBank_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGetCurrencyRateBank.Execute
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim xGLBank As GLBank = TryCast(Me.View.SelectedObjects(0), GLBank)
        If xGLBank Is Nothing = False Then
            xGLBank.row_CurrencyRate = xGLBank.LiquidAssets_Main.GetCurrencyRateDate(os, _
                                                                                       xGLBank.row_TransactionType, _
                                                                                       xGLBank.LiquidAssets_Main, _
                                                                                       xGLBank.DateExecution)
        End If

    End Sub


End Class
