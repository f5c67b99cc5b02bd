Imports System.IO
Imports System.ServiceModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo

Partial Public Class BookEntryVC
    Inherits ViewController

    ''' <summary>
    ''' Snapshot of the objects selected in the current view, rebuilt by view_SelectionChanged. The
    ''' remove, check and next-step actions iterate this list instead of View.SelectedObjects, so
    ''' they act on the selection as it was when `noselect` was last False. Its item type depends on
    ''' the view (GLRows, GLAccounts or GLAccountRowsforBookEntry), and each consumer's typed For
    ''' Each casts every item, so running an action against a list filled by a different view throws
    ''' an InvalidCastException.
    ''' </summary>
    Protected selection As ArrayList = New ArrayList
    ''' <summary>
    ''' When True, view_SelectionChanged returns at once and `selection` stays frozen.
    ''' aBookEntryRemove_Execute holds it True for its whole batch, the next-step dialog sets it
    ''' when it builds its view, and the Cancel handlers plus the end of the remove and next-step
    ''' executes set it back to False.
    ''' </summary>
    Protected noselect As Boolean = False

    ''' <summary>
    ''' Progress events for batch actions. Each batch raises InitWork once with (1, 1, item count),
    ''' DoWork once per processed item and FinalWork at the end; aBookEntryRemove_Execute runs two
    ''' such cycles. Raising an event that has no handler does nothing, so the batches also run
    ''' without a progress listener.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()
   
    ''' <summary>
    ''' InitializeComponent builds the designer-created actions and their components container;
    ''' RegisterActions must run after it so those actions are attached to this controller and can
    ''' be looked up and toggled in OnActivated.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        InitializeComponent()
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Every action's Active list is written under the same empty key, so each SetItemValue("")
    ''' replaces the previous value for that key and the last call made during activation wins. The
    ''' method first switches off all ten of its own actions, then switches some back on view by
    ''' view. The view tests are not exclusive: the main book-entry list matches both its own exact
    ''' Id test and the Like "GLAccountRowsforBookEntry*" test further down, so both blocks apply to
    ''' it.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        'Акция Check Rows
        Me.Frame.GetController(Of BookEntryVC).aGLRowsCheck.Active.SetItemValue("", False)
        'Акция Divide Rows
        Me.Frame.GetController(Of BookEntryVC).aGLRowsDivide.Active.SetItemValue("", False)
        'Акция Remove книжного объекта
        Me.Frame.GetController(Of BookEntryVC).aGLAccountsforBookEntryRemove.Active.SetItemValue("", False)
        'Акция переход на следующий шаг
        Me.Frame.GetController(Of BookEntryVC).aBookEntryCheckGotoNextStep.Active.SetItemValue("", False)
        'Акция проверки книжного объекта
        Me.Frame.GetController(Of BookEntryVC).aGLAccountsforBookEntryCheck.Active.SetItemValue("", False)
        'Акция просмотра реестра
        Me.Frame.GetController(Of BookEntryVC).aViewRegistry_BEC.Active.SetItemValue("", False)
        'Акция просмотра прикреплений
        Me.Frame.GetController(Of BookEntryVC).aViewAttachments.Active.SetItemValue("", False)
        'Акция Ready for Book Entry
        Me.Frame.GetController(Of BookEntryVC).aGLAccountsReadyforBookEntry.Active.SetItemValue("", False)
        'Акция Divide VAT Rows
        Me.Frame.GetController(Of BookEntryVC).aVATDivide.Active.SetItemValue("", False)
        'Акция Merge VAT Rows
        Me.Frame.GetController(Of BookEntryVC).aVATMerge.Active.SetItemValue("", False)


        ' Manager-check list: restricts rows to workflow steps whose StepFinancialType is 4. Every
        ' user except the SysAdmin account also only sees rows whose step's responsible HR person
        ' is linked to that user. The named criterion is removed before it is added because
        ' CollectionSource.Criteria is keyed and adding an existing key throws, which would happen
        ' on a second activation of the same view.
        If Me.View.Id = "GLAccountRowsforBookEntry_ListView_ManagerCheck" Then
            Dim _listView As ListView = TryCast(Me.View, ListView)
            Dim xpos As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            ' Loads the logged-on security user into this view's session by its key so that
            ' UserName and Oid can be read and the Oid used as the criteria parameter; the cast
            ' assumes the view uses an XPObjectSpace.
            Dim curruser As DevExpress.Persistent.BaseImpl.User = xpos.Session.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(xpos.Session.GetKeyValue(DevExpress.ExpressApp.SecuritySystem.CurrentUser))
            If curruser.UserName <> "SysAdmin" Then
                _listView.CollectionSource.Criteria.Remove("Criteria1")
                _listView.CollectionSource.Criteria.Add("Criteria1", CriteriaOperator.Parse("WorkflowSystemSteps.StepFinancialType=4 and WorkflowSystemSteps.HRResponsible.User.Oid=?", curruser.Oid))
            Else
                _listView.CollectionSource.Criteria.Remove("Criteria1")
                _listView.CollectionSource.Criteria.Add("Criteria1", CriteriaOperator.Parse("WorkflowSystemSteps.StepFinancialType=4"))
            End If

            'Акция переход на следующий шаг
            Me.Frame.GetController(Of BookEntryVC).aBookEntryCheckGotoNextStep.Active.SetItemValue("", True)
            'Акция проверки книжного объекта
            Me.Frame.GetController(Of BookEntryVC).aGLAccountsforBookEntryCheck.Active.SetItemValue("", True)
            'Акция просмотра реестра
            Me.Frame.GetController(Of BookEntryVC).aViewRegistry_BEC.Active.SetItemValue("", True)
            'Акция просмотра прикреплений
            Me.Frame.GetController(Of BookEntryVC).aViewAttachments.Active.SetItemValue("", True)

            ' Turns off the controller that opens the current list object on double-click or
            ' Enter, so rows in this view are not opened into a detail view; OnDeactivated turns
            ' it back on.
            Dim processListViewController As ListViewProcessCurrentObjectController = Me.Frame.GetController(Of ListViewProcessCurrentObjectController)()
            processListViewController.Active.SetItemValue("", False)
        End If

        ' Main book-entry list: enables the step, ready, check, VAT split/merge, registry view and
        ' attachment actions, which OnActivated had switched off at its start.
        If Me.View.Id = "GLAccountRowsforBookEntry_ListView" Then
            'Акция переход на следующий шаг
            Me.Frame.GetController(Of BookEntryVC).aBookEntryCheckGotoNextStep.Active.SetItemValue("", True)
            'Акция Ready for Book Entry
            Me.Frame.GetController(Of BookEntryVC).aGLAccountsReadyforBookEntry.Active.SetItemValue("", True)

            'Акция проверки книжного объекта
            Me.Frame.GetController(Of BookEntryVC).aGLAccountsforBookEntryCheck.Active.SetItemValue("", True)
            'Акция Divide VAT Rows
            Me.Frame.GetController(Of BookEntryVC).aVATDivide.Active.SetItemValue("", True)
            'Акция Merge VAT Rows
            Me.Frame.GetController(Of BookEntryVC).aVATMerge.Active.SetItemValue("", True)
            'Акция просмотра реестра
            Me.Frame.GetController(Of BookEntryVC).aViewRegistry_BEC.Active.SetItemValue("", True)
            'Акция просмотра прикреплений
            Me.Frame.GetController(Of BookEntryVC).aViewAttachments.Active.SetItemValue("", True)

            Dim processListViewController As ListViewProcessCurrentObjectController = Me.Frame.GetController(Of ListViewProcessCurrentObjectController)()
            processListViewController.Active.SetItemValue("", False)

            ' A separate UnitOfWork on the same data layer lets GenerateInvoiceWorkflowStep commit
            ' its step assignments to the database independently of the view's object space. It
            ' runs on every activation of this view and before the list criterion is applied, so
            ' the rows it prepares can show up in the filtered list.
            Dim xpos As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            Dim xpouow As UnitOfWork = New UnitOfWork(xpos.Session.DataLayer)

            GenerateInvoiceWorkflowStep(xpouow)

            Dim _listView As ListView = TryCast(Me.View, ListView)
            _listView.CollectionSource.Criteria.Remove("Criteria1")
            ' Shows only rows whose current workflow step is marked IsReadyForImport; rows with no
            ' step are excluded, which is why GenerateInvoiceWorkflowStep runs first.
            _listView.CollectionSource.Criteria.Add("Criteria1", CriteriaOperator.Parse("WorkflowSystemSteps.IsReadyForImport=True"))

            ' For this view the handler is subscribed here and again at the end of OnActivated, so
            ' it runs twice per selection change; since it rebuilds `selection` from scratch, the
            ' second run gives the same result. OnDeactivated removes both subscriptions.
            AddHandler Me.View.SelectionChanged, AddressOf view_SelectionChanged
        End If

        ' Invoice headers shown with their GL accounts: hides the standard link/unlink, new,
        ' delete and clone commands and offers only aGLAccountsforBookEntryRemove, which clears
        ' the ready-for-book-entry flags.
        If Me.View.Id = "InvoiceHeader_ListView_GLAccounts" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            'Акция Remove книжного объекта
            Me.Frame.GetController(Of BookEntryVC).aGLAccountsforBookEntryRemove.Active.SetItemValue("", True)
        End If

        ' Registry-header counterpart of the invoice-header view above, with the same controllers
        ' hidden and the remove action enabled.
        If Me.View.Id = "RegistryHeader_ListView_GLAccounts" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            'Акция Remove книжного объекта
            Me.Frame.GetController(Of BookEntryVC).aGLAccountsforBookEntryRemove.Active.SetItemValue("", True)
        End If

        ' Ledger row lists that allow the bulk check dialog; standard create, delete, link and
        ' clone commands are hidden so rows change only through this controller's actions.
        If Me.View.Id = "GLRows_ListView_Account" Or _
            Me.View.Id = "GLRows_ListView_All" Or _
                Me.View.Id = "GLRows_ListView_Bank" Or _
                    Me.View.Id = "GLRows_ListView_Cassa" Or _
                        Me.View.Id = "GLRows_ListView_Compensation" Then
            'Акция Check Rows
            Me.Frame.GetController(Of BookEntryVC).aGLRowsCheck.Active.SetItemValue("", True)
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ' VB Like treats * as any run of characters, so every view Id beginning with
        ' GLRows_ListView_Error gets the check action; the standard controllers are left as they
        ' are for those views.
        If Me.View.Id Like "GLRows_ListView_Error*" Then
            'Акция Check Rows
            Me.Frame.GetController(Of BookEntryVC).aGLRowsCheck.Active.SetItemValue("", True)
        End If

        ' Row splitting is offered only for bank, cash and compensation rows among the ledger
        ' lists.
        If Me.View.Id = "GLRows_ListView_Bank" Or _
                Me.View.Id = "GLRows_ListView_Cassa" Or _
                    Me.View.Id = "GLRows_ListView_Compensation" Then
            'Акция Divide Rows
            Me.Frame.GetController(Of BookEntryVC).aGLRowsDivide.Active.SetItemValue("", True)
        End If

        ' Rate-difference and mixed lists get the check action but keep the standard create,
        ' delete, link and clone commands.
        If Me.View.Id = "GLRows_ListView_Ratediff" Or _
                Me.View.Id = "GLRows_ListView_Mixed" Then
            'Акция Check Rows
            Me.Frame.GetController(Of BookEntryVC).aGLRowsCheck.Active.SetItemValue("", True)
        End If

        ' Covers both book-entry lists (plain and manager check) plus any other view whose Id
        ' starts with this prefix.
        If Me.View.Id Like "GLAccountRowsforBookEntry*" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If

        ' The row-split action is also offered on the PCIDetail list; aGLRowsDivide_Execute then
        ' splits the GLRows row linked to the selected PCIDetail.
        If Me.View.Id = "OrderInHeader_PCIDetail_ListView" Then
            'Акция Divide Rows
            Me.Frame.GetController(Of BookEntryVC).aGLRowsDivide.Active.SetItemValue("", True)
        End If

        ' Subscribed for every view this controller activates on, so `selection` follows the
        ' selection in any of them.
        AddHandler Me.View.SelectionChanged, AddressOf view_SelectionChanged
    End Sub

    ''' <summary>
    ''' Deactivation first sets the controller's own actions (and cloning) to active under the
    ''' shared empty key, the opposite of OnActivated's starting state, and then switches some of
    ''' them off again for specific views. The next OnActivated begins by switching them all off, so
    ''' the state left here only matters to other consumers of these actions in the same frame.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        'Акция Clone Book Entry
        Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        'Акция Check Rows
        Me.Frame.GetController(Of BookEntryVC).aGLRowsCheck.Active.SetItemValue("", True)
        'Акция Divide Rows
        Me.Frame.GetController(Of BookEntryVC).aGLRowsDivide.Active.SetItemValue("", True)
        'Акция Remove книжного объекта
        Me.Frame.GetController(Of BookEntryVC).aGLAccountsforBookEntryRemove.Active.SetItemValue("", True)
        'Акция переход на следующий шаг
        Me.Frame.GetController(Of BookEntryVC).aBookEntryCheckGotoNextStep.Active.SetItemValue("", True)
        'Акция проверки книжного объекта
        Me.Frame.GetController(Of BookEntryVC).aGLAccountsforBookEntryCheck.Active.SetItemValue("", True)
        'Акция просмотра реестра
        Me.Frame.GetController(Of BookEntryVC).aViewRegistry_BEC.Active.SetItemValue("", True)
        'Акция просмотра прикреплений
        Me.Frame.GetController(Of BookEntryVC).aViewAttachments.Active.SetItemValue("", True)


        ' Undoes the manager-check setup: hides its four actions and gives back the
        ' open-on-double-click behaviour.
        If Me.View.Id = "GLAccountRowsforBookEntry_ListView_ManagerCheck" Then
            'Акция переход на следующий шаг
            Me.Frame.GetController(Of BookEntryVC).aBookEntryCheckGotoNextStep.Active.SetItemValue("", False)
            'Акция проверки книжного объекта
            Me.Frame.GetController(Of BookEntryVC).aGLAccountsforBookEntryCheck.Active.SetItemValue("", False)
            'Акция просмотра реестра
            Me.Frame.GetController(Of BookEntryVC).aViewRegistry_BEC.Active.SetItemValue("", False)
            'Акция просмотра прикреплений
            Me.Frame.GetController(Of BookEntryVC).aViewAttachments.Active.SetItemValue("", False)

            Dim processListViewController As ListViewProcessCurrentObjectController = Me.Frame.GetController(Of ListViewProcessCurrentObjectController)()
            processListViewController.Active.SetItemValue("", True)
        End If

        ' Undoes the main book-entry list setup, including the extra SelectionChanged subscription
        ' made only for this view.
        If Me.View.Id = "GLAccountRowsforBookEntry_ListView" Then
            'Акция переход на следующий шаг
            Me.Frame.GetController(Of BookEntryVC).aBookEntryCheckGotoNextStep.Active.SetItemValue("", False)
            'Акция проверки книжного объекта
            Me.Frame.GetController(Of BookEntryVC).aGLAccountsforBookEntryCheck.Active.SetItemValue("", False)
            'Акция просмотра реестра
            Me.Frame.GetController(Of BookEntryVC).aViewRegistry_BEC.Active.SetItemValue("", False)
            'Акция просмотра прикреплений
            Me.Frame.GetController(Of BookEntryVC).aViewAttachments.Active.SetItemValue("", False)

            Dim processListViewController As ListViewProcessCurrentObjectController = Me.Frame.GetController(Of ListViewProcessCurrentObjectController)()
            processListViewController.Active.SetItemValue("", True)

            RemoveHandler Me.View.SelectionChanged, AddressOf view_SelectionChanged
        End If

        ' Gives the standard editing controllers back to the invoice-header view and hides the
        ' remove action again.
        If Me.View.Id = "InvoiceHeader_ListView_GLAccounts" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            'Акция Remove книжного объекта
            Me.Frame.GetController(Of BookEntryVC).aGLAccountsforBookEntryRemove.Active.SetItemValue("", False)
        End If

        ' Same restoration for the registry-header view.
        If Me.View.Id = "RegistryHeader_ListView_GLAccounts" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            'Акция Remove книжного объекта
            Me.Frame.GetController(Of BookEntryVC).aGLAccountsforBookEntryRemove.Active.SetItemValue("", False)
        End If

        ' Restores the standard editing controllers on the ledger row lists and hides the check
        ' action.
        If Me.View.Id = "GLRows_ListView_Account" Or _
            Me.View.Id = "GLRows_ListView_All" Or _
            Me.View.Id = "GLRows_ListView_Bank" Or _
                    Me.View.Id = "GLRows_ListView_Cassa" Or _
                        Me.View.Id = "GLRows_ListView_Compensation" Then
            'Акция Check Rows
            Me.Frame.GetController(Of BookEntryVC).aGLRowsCheck.Active.SetItemValue("", False)
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        ' Hides row splitting again for the three ledger lists that offered it; the PCIDetail list
        ' keeps the value set in OnActivated.
        If Me.View.Id = "GLRows_ListView_Bank" Or Me.View.Id = "GLRows_ListView_Cassa" Or Me.View.Id = "GLRows_ListView_Compensation" Then
            'Акция Divide Rows
            Me.Frame.GetController(Of BookEntryVC).aGLRowsDivide.Active.SetItemValue("", False)

        End If


        ' Restores the standard editing controllers for every view whose Id starts with the
        ' book-entry prefix.
        If Me.View.Id Like "GLAccountRowsforBookEntry*" Then
            Me.Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If

        ' Removing a handler that is not attached does nothing, so this line is harmless for views
        ' that were subscribed once only.
        RemoveHandler Me.View.SelectionChanged, AddressOf view_SelectionChanged
    End Sub

    ''' <summary>
    ''' Rebuilds `selection` from View.SelectedObjects according to the current view. The early
    ''' return on `noselect` is what keeps the selection unchanged while a popup or batch runs:
    ''' refreshes and dialog focus changes can raise SelectionChanged, and without the guard the
    ''' later Execute would see a different list.
    ''' </summary>
    Private Sub view_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim reg As GLRows
        Dim accs As GLAccounts
        Dim rfin As RegistryRowsFinancial
        If View Is Nothing Then
            Return
        End If
        If noselect Then Return
        ' Any ledger row list: items are read through a GLRows loop variable, so each selected
        ' object is cast to GLRows.
        If View.Id Like "GLRows_ListView*" And Not noselect Then
            selection.Clear()
            For Each reg In View.SelectedObjects
                selection.Add(reg)
            Next
        End If
        ' The only view that fills `selection` with GLAccounts objects, which is the item type
        ' aBookEntryRemove_Execute iterates.
        If View.Id = "GLAccounts_ListView" Then
            selection.Clear()
            For Each accs In View.SelectedObjects
                selection.Add(accs)
            Next
        End If

        ' Main book-entry list. With exactly one row selected, `bkobj` still holds that row after
        ' the loop, and its Oid is looked up as a RegistryRowsFinancial: book-entry rows share
        ' their key with the source row they show. Example: a selected row whose key belongs to an
        ' invoice row finds nothing, so Divide VAT is disabled; a registry financial row enables
        ' it. With zero or several rows selected, Enabled keeps its last value.
        If View.Id = "GLAccountRowsforBookEntry_ListView" And Not noselect Then
            selection.Clear()
            Dim bkobj As GLAccountRowsforBookEntry
            For Each bkobj In View.SelectedObjects
                selection.Add(bkobj)
            Next

            If selection.Count = 1 Then
                Dim xpos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
                rfin = xpos.GetObjectByKey(Of RegistryRowsFinancial)(bkobj.Oid)
                If rfin IsNot Nothing Then
                    'Акция Divide VAT Rows
                    Me.Frame.GetController(Of BookEntryVC).aVATDivide.Enabled.SetItemValue("", True)
                Else
                    'Акция Divide VAT Rows
                    Me.Frame.GetController(Of BookEntryVC).aVATDivide.Enabled.SetItemValue("", False)
                End If

            End If
        End If

        ' Manager-check list: captures the selection without touching the VAT split action, which
        ' this view does not offer.
        If View.Id = "GLAccountRowsforBookEntry_ListView_ManagerCheck" And Not noselect Then
            selection.Clear()
            Dim bkobj As GLAccountRowsforBookEntry
            For Each bkobj In View.SelectedObjects
                selection.Add(bkobj)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Books every selected registry header through RegistryHeader.BookEntry into a separate
    ''' UnitOfWork. Example: 250 selected headers give commits after the 100th and 200th item and a
    ''' final commit for the remaining 50; work already committed stays in the database if a later
    ''' header throws. The view's object space is not committed, so the closing refresh is what
    ''' reloads the results.
    ''' </summary>
    Private Sub aBookEntryPayables_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBookEntryPayables.Execute
        Dim xpos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim xpouow As UnitOfWork = New UnitOfWork(xpos.Session.DataLayer)
        Dim cob As RegistryHeader
        Dim cycle As Long

        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        For Each cob In View.SelectedObjects
            cycle = cycle + 1
            cob.BookEntry(0, cob, xpouow, False)
            If cycle Mod 100 = 0 Then
                xpouow.CommitChanges()
            End If
            RaiseEvent DoWork()
        Next
        RaiseEvent FinalWork()
        xpouow.CommitChanges()

        If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If
    End Sub

    ''' <summary>
    ''' Receivables counterpart of the payables booking: same batching and commit rhythm, with
    ''' InvoiceHeader.BookEntry called for each selected invoice header.
    ''' </summary>
    Private Sub aBookEntryReceiveables_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBookEntryReceiveables.Execute
        Dim xpos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim xpouow As UnitOfWork = New UnitOfWork(xpos.Session.DataLayer)
        Dim cob As InvoiceHeader
        Dim cycle As Long = 0

        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        For Each cob In View.SelectedObjects
            cycle = cycle + 1
            cob.BookEntry(0, cob, xpouow, False)
            RaiseEvent DoWork()
            If cycle Mod 100 = 0 Then
                xpouow.CommitChanges()
            End If
        Next
        RaiseEvent FinalWork()
        xpouow.CommitChanges()

        If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If

    End Sub

    ''' <summary>
    ''' Closing the check dialog without executing releases the selection freeze.
    ''' </summary>
    Private Sub aGLRowsCheck_Cancel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles aGLRowsCheck.Cancel
        noselect = False
    End Sub

    ''' <summary>
    ''' Prepares the check dialog object in its own object space. The chart-of-accounts year is
    ''' preset to the execution year of the first selected row's ledger header. When the first
    ''' selected object is not a GLRows row, the year of GeneralFunction.GetSQLTime for this session
    ''' is used instead. Example: first selected row whose header executed in year Y presets the
    ''' chart for year Y.
    ''' </summary>
    Private Sub aGLRowsCheck_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aGLRowsCheck.CustomizePopupWindowParams
        Dim xpos As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim rowscheck As GLRowsCheck = xpos.CreateObject(Of GLRowsCheck)()
        Dim bookrows As GLRows = TryCast(View.SelectedObjects(0), GLRows)
        If bookrows IsNot Nothing Then
            rowscheck.ChartOfAccountsYear = xpos.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", bookrows.GLHeader.DateExecution.Year))
        Else
            rowscheck.ChartOfAccountsYear = xpos.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", GeneralFunction.GetSQLTime(xpos.Session).Year))
        End If
        e.View = Application.CreateDetailView(xpos, "GLRowsCheck_DetailView", False, rowscheck)
    End Sub

    ''' <summary>
    ''' Applies the dialog's dimensions, accounts, execution date and row type to every selected
    ''' ledger row, plus the linked invoice row and registry controlling row of each.
    ''' </summary>
    Private Sub aGLRowsCheck_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGLRowsCheck.Execute
        ' Persistence validation is off for this frame during the batch and back on when the
        ' batch ends, whether or not it completes.
        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", False)
        ' A fresh object space keeps this batch apart from the view's pending changes; each row is
        ' reloaded into it with GetObject, and only its own commits reach the database. It is
        ' disposed in the Finally block.
        Dim xpos As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Try
        Dim rowscheck As GLRowsCheck = TryCast(e.PopupWindow.View.SelectedObjects(0), GLRowsCheck)
        Dim rowsbook As GLRows
        Dim tr As Long = 0
        Dim cont As Controlling = Nothing
        Dim joid As JobNumberObjects = Nothing
        Dim cost As CostHolder = Nothing
        Dim place As CostPlace = Nothing
        Dim sobj As UniqueObjects = Nothing
        Dim debitchart As ChartOfAccounts = Nothing
        Dim creditchart As ChartOfAccounts = Nothing


        ' Each chosen reference is reloaded into the batch object space by Oid, with the second
        ' argument set to True so the lookup also sees objects not yet committed in that space. An
        ' empty field stays Nothing and leaves that property unchanged on every row.
        If Not rowscheck.Controlling Is Nothing Then
            cont = xpos.FindObject(Of Controlling)(CriteriaOperator.Parse("Oid=?", rowscheck.Controlling.Oid), True)
            ' Only leaf controlling objects may be assigned; one that has children stops the whole
            ' batch before any row is changed.
            If cont.Children.Count > 0 Then
                Throw New Exception(String.Format("Nem gyermekobjektum. <<{0}>> Csak gyermekobjektum választható ki !", cont.Name))
            End If
        Else
            cont = Nothing
        End If

        If Not rowscheck.JobNumberObjects Is Nothing Then
            joid = xpos.FindObject(Of JobNumberObjects)(CriteriaOperator.Parse("Oid=?", rowscheck.JobNumberObjects.Oid), True)
        Else
            joid = Nothing
        End If

        If Not rowscheck.CostHolder Is Nothing Then
            cost = xpos.FindObject(Of CostHolder)(CriteriaOperator.Parse("Oid=?", rowscheck.CostHolder.Oid), True)
        Else
            cost = Nothing
        End If

        If Not rowscheck.CostPlace Is Nothing Then
            place = xpos.FindObject(Of CostPlace)(CriteriaOperator.Parse("Oid=?", rowscheck.CostPlace.Oid), True)
        Else
            place = Nothing
        End If

        If Not rowscheck.UniqueObjects Is Nothing Then
            sobj = xpos.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Oid=?", rowscheck.UniqueObjects.Oid), True)
        Else
            sobj = Nothing
        End If

        If Not rowscheck.DebitChartOfAccounts Is Nothing Then
            debitchart = xpos.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("Oid=?", rowscheck.DebitChartOfAccounts.Oid), True)
            ' The debit account must be a leaf in the chart of accounts; a parent account aborts
            ' before any row is touched.
            If debitchart.Children.Count > 0 Then
                Throw New Exception("*A tartozik számlaszám NEM lehet szülő !")
            End If
        Else
            debitchart = Nothing
        End If

        If Not rowscheck.CreditChartOfAccounts Is Nothing Then
            creditchart = xpos.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("Oid=?", rowscheck.CreditChartOfAccounts.Oid), True)
            ' The same leaf rule applies to the credit account.
            If creditchart.Children.Count > 0 Then
                Throw New Exception("*A követel számlaszám NEM lehet szülő !")
            End If
        Else
            creditchart = Nothing
        End If

        ' When both accounts are given they must differ; comparing Oids catches the same account
        ' picked twice.
        If Not debitchart Is Nothing And Not creditchart Is Nothing Then
            If debitchart.Oid = creditchart.Oid Then
                Throw New Exception("*A tartozik és a követel számlaszám NEM lehet azonos !")
            End If
        End If

        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
        For Each rowsbook In View.SelectedObjects
            ' Reassigning the loop variable to the batch space's copy is allowed in VB and does
            ' not disturb the enumeration of View.SelectedObjects; every change below is made on
            ' the copy.
            rowsbook = xpos.GetObject(rowsbook)
            tr = tr + 1
            RaiseEvent DoWork()
            ' Each dimension that was filled in is written to the ledger row and copied to its
            ' invoice row and registry controlling row when those exist, so all three keep the
            ' same value. The cost holder, cost place, job number and unique object blocks below
            ' follow the same pattern.
            If cont IsNot Nothing Then
                rowsbook.Controlling = cont
                If rowsbook.InvoiceRows IsNot Nothing Then
                    rowsbook.InvoiceRows.Controlling = cont
                End If
                If Not rowsbook.RegistryRowsFinancialControlling Is Nothing Then
                    rowsbook.RegistryRowsFinancialControlling.Controlling = cont
                End If
            End If
            If joid IsNot Nothing Then
                rowsbook.JobNumberObjects = joid
                If rowsbook.InvoiceRows IsNot Nothing Then
                    rowsbook.InvoiceRows.JobNumberObjects = joid
                End If
                If Not rowsbook.RegistryRowsFinancialControlling Is Nothing Then
                    rowsbook.RegistryRowsFinancialControlling.JobNumberObjects = joid
                End If
            End If

            If cost IsNot Nothing Then
                rowsbook.CostHolder = cost
                If rowsbook.InvoiceRows IsNot Nothing Then
                    rowsbook.InvoiceRows.CostHolder = cost
                End If
                If Not rowsbook.RegistryRowsFinancialControlling Is Nothing Then
                    rowsbook.RegistryRowsFinancialControlling.CostHolder = cost
                End If
            End If

            If place IsNot Nothing Then
                rowsbook.CostPlace = place
                If rowsbook.InvoiceRows IsNot Nothing Then
                    rowsbook.InvoiceRows.CostPlace = place
                End If
                If Not rowsbook.RegistryRowsFinancialControlling Is Nothing Then
                    rowsbook.RegistryRowsFinancialControlling.CostPlace = place
                End If
            End If

            If sobj IsNot Nothing Then
                rowsbook.UniqueObjects = sobj
                If rowsbook.InvoiceRows IsNot Nothing Then
                    rowsbook.InvoiceRows.UniqueObjects = sobj
                End If
                If Not rowsbook.RegistryRowsFinancialControlling Is Nothing Then
                    rowsbook.RegistryRowsFinancialControlling.UniqueObjects = sobj
                End If
            End If

            ' Accounts are replaced only on rows whose header execution year equals the chosen
            ' chart year, because account objects belong to one year's chart. Example: chart for
            ' year Y, a row executed in year Y-1 keeps its old debit and credit accounts.
            If Not debitchart Is Nothing Then
                If rowsbook.GLHeader.DateExecution.Year = rowscheck.ChartOfAccountsYear.AccountYear Then
                    rowsbook.DebitChartOfAccounts = debitchart
                End If
            End If
            If Not creditchart Is Nothing Then
                If rowsbook.GLHeader.DateExecution.Year = rowscheck.ChartOfAccountsYear.AccountYear Then
                    rowsbook.CreditChartOfAccounts = creditchart
                End If
            End If

            ' The execution date is written only when the dialog's IsDateExecution flag is set,
            ' and then it is also copied to the linked registry controlling and invoice rows.
            If rowscheck.IsDateExecution Then
                rowsbook.DateExecution = rowscheck.DateExecution
                If Not rowsbook.RegistryRowsFinancialControlling Is Nothing Then
                    rowsbook.RegistryRowsFinancialControlling.DateExecution = rowscheck.DateExecution
                End If
                If rowsbook.InvoiceRows IsNot Nothing Then
                    rowsbook.InvoiceRows.DateExecution = rowscheck.DateExecution
                End If
            End If


            ' The row type is always taken from the dialog; the comparison only skips the write
            ' when it is already equal.
            If rowsbook.GLRowsType <> rowscheck.GLRowsType Then
                rowsbook.GLRowsType = rowscheck.GLRowsType
            End If

            ' Intermediate commit every 100 rows keeps the pending change set small; rows already
            ' committed stay changed if a later row throws.
            If tr Mod 100 = 0 Then
                xpos.CommitChanges()
            End If
        Next
        xpos.CommitChanges()
        RaiseEvent FinalWork()
        Finally
            Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)
            xpos.Dispose()
        End Try
        ' The refresh sits after the Try block, so it only runs when the batch finished without an
        ' exception.
        If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If
    End Sub

    ''' <summary>
    ''' Creates an empty GLRowsDivide object in a new object space for the split dialog; the user
    ''' fills in either a percentage or an amount.
    ''' </summary>
    Private Sub aGLRowsDivide_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aGLRowsDivide.CustomizePopupWindowParams
        Dim xpos As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim rowsdivide As GLRowsDivide = xpos.CreateObject(Of GLRowsDivide)()
        e.View = Application.CreateDetailView(xpos, "GLRowsDivide_DetailView", False, rowsdivide)

    End Sub

    ''' <summary>
    ''' Splits one ledger row into two rows. The first rule that applies wins: a positive
    ''' percentage, else a positive HUF amount on a HUF-currency header, else a positive DEV amount.
    ''' The new row copies every non-amount field of the original, so both stay on the same header,
    ''' accounts and partner. Afterwards both rows' PCI data is rebuilt.
    ''' </summary>
    Private Sub aGLRowsDivide_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGLRowsDivide.Execute
        Dim xpos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim rowsdivide As GLRowsDivide = TryCast(e.PopupWindow.View.SelectedObjects(0), GLRowsDivide)
        Dim rowsbook As GLRows = TryCast(View.SelectedObjects(0), GLRows)
        Dim rowsbook2 As GLRows = Nothing
        Dim rate As Double
        Dim difrate As Double
        Dim F_amountdev As Double


        ' On the PCIDetail list the selected object is not a GLRows row, so its linked GLRows row
        ' is split instead; any other object type ends the action without changes.
        If rowsbook Is Nothing Then
            Dim res As PCIDetail = TryCast(View.SelectedObjects(0), PCIDetail)
            If res Is Nothing Then
                Exit Sub
            Else
                rowsbook = res.GLRows
            End If
        End If

        ' HUF per unit of foreign currency, used by the DEV branch. Example: 1,000 DEV booked as
        ' 400,000 HUF gives a rate of 400. With AmountDEV zero the rate stays 0.
        If rowsbook.AmountDEV <> 0 Then
            rate = rowsbook.AmountHUF / rowsbook.AmountDEV
        End If

        ' Example with 100: the new row takes every amount in full and the original is left at
        ' zero in each amount field.
        If rowsdivide.AmountPercent > 0 Then
            rowsbook2 = xpos.CreateObject(Of GLRows)()
            ' Every amount pair is split by the same percentage. The new row gets p%, rounded to
            ' 2 decimals half away from zero, and the original keeps the rest. Example: 100.00 at
            ' 30% gives 30.00 and 70.00, and 0.05 at 50% gives 0.03 and 0.02.
            rowsbook2.AmountDEV = Math.Round(rowsbook.AmountDEV * (rowsdivide.AmountPercent / 100), 2, MidpointRounding.AwayFromZero)
            rowsbook2.AmountHUF = Math.Round(rowsbook.AmountHUF * (rowsdivide.AmountPercent / 100), 2, MidpointRounding.AwayFromZero)
            ' Non-amount fields, including GLRowsGUID and ImportID, are copied unchanged so the
            ' new row is treated as part of the same source entry.
            rowsbook2.CashType = rowsbook.CashType
            rowsbook2.ConnectInfo = rowsbook.ConnectInfo
            rowsbook2.Controlling = rowsbook.Controlling
            rowsbook2.CostHolder = rowsbook.CostHolder
            rowsbook2.CostPlace = rowsbook.CostPlace
            rowsbook2.CreditAmountDEV = Math.Round(rowsbook.CreditAmountDEV * (rowsdivide.AmountPercent / 100), 2, MidpointRounding.AwayFromZero)
            rowsbook2.CreditAmountHUF = Math.Round(rowsbook.CreditAmountHUF * (rowsdivide.AmountPercent / 100), 2, MidpointRounding.AwayFromZero)
            rowsbook2.CreditChartOfAccounts = rowsbook.CreditChartOfAccounts
            rowsbook2.Customer = rowsbook.Customer
            rowsbook2.DateVAT = rowsbook.DateVAT
            rowsbook2.DebitAmountDEV = Math.Round(rowsbook.DebitAmountDEV * (rowsdivide.AmountPercent / 100), 2, MidpointRounding.AwayFromZero)
            rowsbook2.DebitAmountHUF = Math.Round(rowsbook.DebitAmountHUF * (rowsdivide.AmountPercent / 100), 2, MidpointRounding.AwayFromZero)
            rowsbook2.DebitChartOfAccounts = rowsbook.DebitChartOfAccounts
            rowsbook2.GLHeader = rowsbook.GLHeader
            rowsbook2.GLRowsGUID = rowsbook.GLRowsGUID
            rowsbook2.GLRowsTypeVAT = rowsbook.GLRowsTypeVAT
            rowsbook2.ImportID = rowsbook.ImportID
            rowsbook2.InAmountDEV = Math.Round(rowsbook.InAmountDEV * (rowsdivide.AmountPercent / 100), 2, MidpointRounding.AwayFromZero)
            rowsbook2.InAmountHUF = Math.Round(rowsbook.InAmountHUF * (rowsdivide.AmountPercent / 100), 2, MidpointRounding.AwayFromZero)
            rowsbook2.JobNumberObjects = rowsbook.JobNumberObjects
            rowsbook2.LiquidAssets = rowsbook.LiquidAssets
            rowsbook2.NoteRows = rowsbook.NoteRows
            rowsbook2.OutAmountDEV = Math.Round(rowsbook.OutAmountDEV * (rowsdivide.AmountPercent / 100), 2, MidpointRounding.AwayFromZero)
            rowsbook2.OutAmountHUF = Math.Round(rowsbook.OutAmountHUF * (rowsdivide.AmountPercent / 100), 2, MidpointRounding.AwayFromZero)
            rowsbook2.PartnerType = rowsbook.PartnerType
            rowsbook2.TransactionType = rowsbook.TransactionType
            rowsbook2.UniqueObjects = rowsbook.UniqueObjects
            rowsbook2.VAT = rowsbook.VAT

            ' Save only marks the objects for the view's object space; nothing reaches the
            ' database until the CommitChanges after the branches.
            rowsbook2.Save()

            ' The original keeps the difference of each rounded pair, so original plus new always
            ' equal the old amounts exactly, with no rounding loss.
            rowsbook.AmountDEV = rowsbook.AmountDEV - rowsbook2.AmountDEV
            rowsbook.AmountHUF = rowsbook.AmountHUF - rowsbook2.AmountHUF
            rowsbook.CreditAmountDEV = rowsbook.CreditAmountDEV - rowsbook2.CreditAmountDEV
            rowsbook.CreditAmountHUF = rowsbook.CreditAmountHUF - rowsbook2.CreditAmountHUF
            rowsbook.DebitAmountDEV = rowsbook.DebitAmountDEV - rowsbook2.DebitAmountDEV
            rowsbook.DebitAmountHUF = rowsbook.DebitAmountHUF - rowsbook2.DebitAmountHUF
            rowsbook.InAmountDEV = rowsbook.InAmountDEV - rowsbook2.InAmountDEV
            rowsbook.InAmountHUF = rowsbook.InAmountHUF - rowsbook2.InAmountHUF
            rowsbook.OutAmountDEV = rowsbook.OutAmountDEV - rowsbook2.OutAmountDEV
            rowsbook.OutAmountHUF = rowsbook.OutAmountHUF - rowsbook2.OutAmountHUF

            rowsbook.Save()
        ElseIf rowsdivide.AmountHUF > 0 And rowsbook.GLHeader.CurrencyName.ShortName = "HUF" Then

            ' Only a split smaller than the whole row in absolute value is applied; otherwise
            ' nothing changes. Only the debit/credit/in/out amounts that are non-zero on the
            ' original are set on the new row. Example: AmountHUF 10,000 with debit 10,000 and
            ' credit 0, split 3,000: the new row gets 3,000 amount and debit, and the original
            ' keeps 7,000 in both.
            If Math.Abs(rowsdivide.AmountHUF) < Math.Abs(rowsbook.AmountHUF) Then
                rowsbook2 = xpos.CreateObject(Of GLRows)()
                rowsbook2.AmountHUF = rowsdivide.AmountHUF
                rowsbook2.CashType = rowsbook.CashType
                rowsbook2.ConnectInfo = rowsbook.ConnectInfo
                rowsbook2.Controlling = rowsbook.Controlling
                rowsbook2.CostHolder = rowsbook.CostHolder
                rowsbook2.CostPlace = rowsbook.CostPlace
                If rowsbook.CreditAmountHUF <> 0 Then
                    rowsbook2.CreditAmountHUF = rowsdivide.AmountHUF
                End If
                rowsbook2.CreditChartOfAccounts = rowsbook.CreditChartOfAccounts
                rowsbook2.Customer = rowsbook.Customer
                rowsbook2.DateVAT = rowsbook.DateVAT
                If rowsbook.DebitAmountHUF <> 0 Then
                    rowsbook2.DebitAmountHUF = rowsdivide.AmountHUF
                End If
                rowsbook2.DebitChartOfAccounts = rowsbook.DebitChartOfAccounts
                rowsbook2.GLHeader = rowsbook.GLHeader
                rowsbook2.GLRowsGUID = rowsbook.GLRowsGUID
                rowsbook2.GLRowsTypeVAT = rowsbook.GLRowsTypeVAT
                rowsbook2.ImportID = rowsbook.ImportID
                If rowsbook.InAmountHUF <> 0 Then
                    rowsbook2.InAmountHUF = rowsdivide.AmountHUF
                End If
                rowsbook2.JobNumberObjects = rowsbook.JobNumberObjects
                rowsbook2.LiquidAssets = rowsbook.LiquidAssets
                rowsbook2.NoteRows = rowsbook.NoteRows
                If rowsbook.OutAmountHUF <> 0 Then
                    rowsbook2.OutAmountHUF = rowsdivide.AmountHUF
                End If
                rowsbook2.PartnerType = rowsbook.PartnerType
                rowsbook2.TransactionType = rowsbook.TransactionType
                rowsbook2.UniqueObjects = rowsbook.UniqueObjects
                rowsbook2.VAT = rowsbook.VAT

                rowsbook2.Save()

                ' Every non-zero sub-amount of the original becomes AmountHUF minus the split, not
                ' its own value minus the split.
                F_amountdev = rowsbook.AmountHUF - rowsdivide.AmountHUF

                rowsbook.AmountHUF = F_amountdev
                If rowsbook.CreditAmountHUF <> 0 Then
                    rowsbook.CreditAmountHUF = F_amountdev
                End If
                If rowsbook.DebitAmountHUF <> 0 Then
                    rowsbook.DebitAmountHUF = F_amountdev
                End If
                If rowsbook.InAmountHUF <> 0 Then
                    rowsbook.InAmountHUF = F_amountdev
                End If
                If rowsbook.OutAmountHUF <> 0 Then
                    rowsbook.OutAmountHUF = F_amountdev
                End If

                rowsbook.Save()
            End If
        ElseIf rowsdivide.AmountDEV > 0 Then
            ' Foreign-currency split: the DEV part is taken as entered and HUF is derived through
            ' `rate`. Example at rate 400: 1,000 DEV split by 250 gives a new row of 250 DEV /
            ' 100,000 HUF and leaves 750 DEV / 300,000 HUF. Both HUF values are rounded
            ' separately, so with a fractional rate their sum can differ from the old HUF total by
            ' 0.01. A split that is not smaller than AmountDEV changes nothing.
            If Math.Abs(rowsdivide.AmountDEV) < Math.Abs(rowsbook.AmountDEV) Then

                rowsbook2 = xpos.CreateObject(Of GLRows)()
                rowsbook2.AmountDEV = rowsdivide.AmountDEV
                rowsbook2.AmountHUF = Math.Round(rowsdivide.AmountDEV * rate, 2, MidpointRounding.AwayFromZero)
                rowsbook2.CashType = rowsbook.CashType
                rowsbook2.ConnectInfo = rowsbook.ConnectInfo
                rowsbook2.Controlling = rowsbook.Controlling
                rowsbook2.CostHolder = rowsbook.CostHolder
                rowsbook2.CostPlace = rowsbook.CostPlace
                If rowsbook.CreditAmountDEV <> 0 Then
                    rowsbook2.CreditAmountDEV = rowsdivide.AmountDEV
                    rowsbook2.CreditAmountHUF = rowsbook2.AmountHUF
                End If
                rowsbook2.CreditChartOfAccounts = rowsbook.CreditChartOfAccounts
                rowsbook2.Customer = rowsbook.Customer
                rowsbook2.DateVAT = rowsbook.DateVAT
                If rowsbook.DebitAmountDEV <> 0 Then
                    rowsbook2.DebitAmountDEV = rowsdivide.AmountDEV
                    rowsbook2.DebitAmountHUF = rowsbook2.AmountHUF
                End If
                rowsbook2.DebitChartOfAccounts = rowsbook.DebitChartOfAccounts
                rowsbook2.GLHeader = rowsbook.GLHeader
                rowsbook2.GLRowsGUID = rowsbook.GLRowsGUID
                rowsbook2.GLRowsTypeVAT = rowsbook.GLRowsTypeVAT
                rowsbook2.ImportID = rowsbook.ImportID
                If rowsbook.InAmountDEV <> 0 Then
                    rowsbook2.InAmountDEV = rowsdivide.AmountDEV
                    rowsbook2.InAmountHUF = rowsbook2.AmountHUF
                End If
                rowsbook2.JobNumberObjects = rowsbook.JobNumberObjects
                rowsbook2.LiquidAssets = rowsbook.LiquidAssets
                rowsbook2.NoteRows = rowsbook.NoteRows
                If rowsbook.OutAmountDEV <> 0 Then
                    rowsbook2.OutAmountDEV = rowsdivide.AmountDEV
                    rowsbook2.OutAmountHUF = rowsbook2.AmountHUF
                End If
                rowsbook2.PartnerType = rowsbook.PartnerType
                rowsbook2.TransactionType = rowsbook.TransactionType
                rowsbook2.UniqueObjects = rowsbook.UniqueObjects
                rowsbook2.VAT = rowsbook.VAT

                rowsbook2.Save()

                ' Remainder in foreign currency and its HUF value at the same rate, written into
                ' the total and into each non-zero sub-amount pair of the original.
                F_amountdev = rowsbook.AmountDEV - rowsdivide.AmountDEV
                difrate = Math.Round(F_amountdev * rate, 2, MidpointRounding.AwayFromZero)

                rowsbook.AmountDEV = F_amountdev
                rowsbook.AmountHUF = difrate
                If rowsbook.CreditAmountDEV <> 0 Then
                    rowsbook.CreditAmountDEV = F_amountdev
                    rowsbook.CreditAmountHUF = difrate
                End If
                If rowsbook.DebitAmountDEV <> 0 Then
                    rowsbook.DebitAmountDEV = F_amountdev
                    rowsbook.DebitAmountHUF = difrate
                End If
                If rowsbook.InAmountDEV <> 0 Then
                    rowsbook.InAmountDEV = F_amountdev
                    rowsbook.InAmountHUF = difrate
                End If
                If rowsbook.OutAmountDEV <> 0 Then
                    rowsbook.OutAmountDEV = F_amountdev
                    rowsbook.OutAmountHUF = difrate
                End If

                rowsbook.Save()


            End If

        End If


        ' Commits the split in the view's object space. The PCI reconfiguration then runs in a
        ' fresh UnitOfWork on the same data layer, once for the original row and once for the new
        ' one if a split happened. When no branch applied, the commit saves nothing but the
        ' original's PCI data is still rebuilt.
        xpos.CommitChanges()
        Dim unw As New UnitOfWork(xpos.Session.DataLayer)


        GLFunctions.ReconfigurePCI(unw, rowsbook.GLHeader.CustomersFrom, rowsbook.Customer, rowsbook.PartnerType, rowsbook.ConnectInfo)
        If rowsbook2 IsNot Nothing Then
            GLFunctions.ReconfigurePCI(unw, rowsbook2.GLHeader.CustomersFrom, rowsbook2.Customer, rowsbook2.PartnerType, rowsbook2.ConnectInfo)
        End If

        ' When the list sits inside a detail view, the parent's object space is refreshed so the
        ' enclosing view shows the new row; a root list uses the Refresh action instead.
        If TypeOf Frame Is NestedFrame Then
            CType(Frame, NestedFrame).ViewItem.View.ObjectSpace.Refresh()
        Else
            If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
                Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Undoes booking for the GL accounts captured in `selection`. The first pass collects each
    ''' account's imported invoice and, for accounts not marked IsRegistry, its imported registry
    ''' header; a header reached through several accounts is listed once per account. The second
    ''' pass calls BookEntryRemove on each collected header in a separate UnitOfWork. `noselect` is
    ''' True during the batch so refreshes cannot replace `selection` while it is being enumerated.
    ''' </summary>
    Private Sub aBookEntryRemove_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBookEntryRemove.Execute
        noselect = True
        Dim xpos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim xpouow As UnitOfWork = New UnitOfWork(xpos.Session.DataLayer)
        Dim cob As GLAccounts
        Dim iheader As InvoiceHeader
        Dim rheader As RegistryHeader
        Dim tr As Long
        Dim ihselect As New ArrayList
        Dim rhselect As New ArrayList

        ' First progress cycle: only gathering, no database work.
        RaiseEvent InitWork(1, 1, selection.Count)
        For Each cob In selection
            If cob.ImportedInvoice IsNot Nothing Then
                ihselect.Add(cob.ImportedInvoice)
            End If
            If cob.ImportedRegistryHeader IsNot Nothing Then
                If Not cob.IsRegistry Then
                    rhselect.Add(cob.ImportedRegistryHeader)
                End If
            End If
            RaiseEvent DoWork()
        Next
        RaiseEvent FinalWork()

        ' Second progress cycle covers both lists. The shared counter `tr` keeps running across
        ' the invoice and registry loops, so the every-100 commit counts their items together.
        RaiseEvent InitWork(1, 1, ihselect.Count + rhselect.Count)
        For Each iheader In ihselect
            tr = tr + 1
            iheader.BookEntryRemove(iheader, xpouow, False)
            RaiseEvent DoWork()
            If tr Mod 100 = 0 Then
                xpouow.CommitChanges()
            End If
        Next

        For Each rheader In rhselect
            tr = tr + 1
            rheader.BookEntryRemove(rheader, xpouow, False, False)
            RaiseEvent DoWork()
            If tr Mod 100 = 0 Then
                xpouow.CommitChanges()
            End If
        Next
        RaiseEvent FinalWork()
        xpouow.CommitChanges()


        If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If
        noselect = False
    End Sub

    ''' <summary>
    ''' Closing the book-entry check dialog without executing releases the selection freeze.
    ''' </summary>
    Private Sub aGLAccountsforBookEntryCheck_Cancel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles aGLAccountsforBookEntryCheck.Cancel
        noselect = False
    End Sub

    ''' <summary>
    ''' Prepares the dialog object in its own object space with the chart year taken from
    ''' GeneralFunction.GetSQLTime; IsManagerCheck is set to True only when the dialog is opened
    ''' from the manager-check list.
    ''' </summary>
    Private Sub aGLAccountsforBookEntryCheck_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aGLAccountsforBookEntryCheck.CustomizePopupWindowParams
        Dim xbookentrycheck As BookEntryCheck
        Dim xpos As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        xbookentrycheck = xpos.CreateObject(Of BookEntryCheck)()
        xbookentrycheck.IsManagerCheck = False
        xbookentrycheck.ChartOfAccountsYear = xpos.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", GeneralFunction.GetSQLTime(xpos.Session).Year))

        If View.Id = "GLAccountRowsforBookEntry_ListView_ManagerCheck" Then
            xbookentrycheck.IsManagerCheck = True
        End If

        e.View = Application.CreateDetailView(xpos, "BookEntryCheck_DetailView", False, xbookentrycheck)
    End Sub

    ''' <summary>
    ''' Writes the dialog's accounts, dimensions and execution date onto the source rows behind
    ''' every book-entry row in `selection`, using a separate UnitOfWork.
    ''' </summary>
    Private Sub aGLAccountsforBookEntryCheck_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aGLAccountsforBookEntryCheck.Execute
        Dim xpos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim xpouow As UnitOfWork = New UnitOfWork(xpos.Session.DataLayer)
        Dim xbookentrycheck As BookEntryCheck = TryCast(e.PopupWindow.View.SelectedObjects(0), BookEntryCheck)
        Dim xchartaccounts As ChartOfAccounts
        Dim xjobnumber As JobNumberObjects
        Dim xuniqueobject As UniqueObjects
        Dim xcostholder As CostHolder
        Dim xcostplace As CostPlace
        Dim xcontrolling As Controlling
        Dim bcobook As GLAccountRowsforBookEntry
        Dim invrow As InvoiceRows
        Dim regrow As RegistryRowsFinancialControlling
        Dim tr As Long = 0

        ' SelectedObjects is an untyped list, so these property reads are late-bound. Each chosen
        ' reference is reloaded by Oid into the UnitOfWork so the assignments below stay inside
        ' one session; empty fields stay Nothing and leave existing values untouched.
        If e.PopupWindow.View.SelectedObjects(0).ChartOfAccounts Is Nothing Then
            xchartaccounts = Nothing
        Else
            xchartaccounts = xpouow.GetObjectByKey(Of ChartOfAccounts)(e.PopupWindow.View.SelectedObjects(0).ChartOfAccounts.Oid)
        End If

        If e.PopupWindow.View.SelectedObjects(0).JobNumberObjects Is Nothing Then
            xjobnumber = Nothing
        Else
            xjobnumber = xpouow.GetObjectByKey(Of JobNumberObjects)(e.PopupWindow.View.SelectedObjects(0).JobNumberObjects.Oid)
        End If

        If e.PopupWindow.View.SelectedObjects(0).UniqueObjects Is Nothing Then
            xuniqueobject = Nothing
        Else
            xuniqueobject = xpouow.GetObjectByKey(Of UniqueObjects)(e.PopupWindow.View.SelectedObjects(0).UniqueObjects.Oid)
        End If

        If e.PopupWindow.View.SelectedObjects(0).CostHolder Is Nothing Then
            xcostholder = Nothing
        Else
            xcostholder = xpouow.GetObjectByKey(Of CostHolder)(e.PopupWindow.View.SelectedObjects(0).CostHolder.Oid)
        End If

        If e.PopupWindow.View.SelectedObjects(0).CostPlace Is Nothing Then
            xcostplace = Nothing
        Else
            xcostplace = xpouow.GetObjectByKey(Of CostPlace)(e.PopupWindow.View.SelectedObjects(0).CostPlace.Oid)
        End If

        If e.PopupWindow.View.SelectedObjects(0).Controlling Is Nothing Then
            xcontrolling = Nothing
        Else
            xcontrolling = xpouow.GetObjectByKey(Of Controlling)(e.PopupWindow.View.SelectedObjects(0).Controlling.Oid)
            ' Same leaf rule as the ledger check: a controlling object with children is rejected
            ' before any row changes.
            If xcontrolling.Children.Count > 0 Then
                Throw New Exception(String.Format("Nem gyermekobjektum. <<{0}>> Csak gyermekobjektum választható ki !", xcontrolling.Name))
            End If
        End If

        ' The dialog is closed before the batch runs, so the progress events are raised after the
        ' popup has gone.
        e.PopupWindow.Close(False)
        RaiseEvent InitWork(1, 1, selection.Count)
        ' The partner type picks the source row type: receivables rows are loaded as InvoiceRows
        ' with the same key, payables rows as RegistryRowsFinancialControlling. A row whose key
        ' matches no row of that type is skipped without an error.
        For Each bcobook In selection
            tr = tr + 1
            RaiseEvent DoWork()
            If bcobook.PartnerType = ePartnerType.eReceivables Then
                invrow = xpouow.GetObjectByKey(Of InvoiceRows)(bcobook.Oid)
                If Not invrow Is Nothing Then
                    If Not xchartaccounts Is Nothing Then
                        invrow.ChartOfAccounts = xchartaccounts
                    End If
                    If Not xcostholder Is Nothing Then
                        invrow.CostHolder = xcostholder
                        ' For invoice rows, each assigned dimension is also copied to the linked
                        ' contract row when there is one; the payables branch below has no
                        ' contract row to update.
                        If Not invrow.ContractRows Is Nothing Then
                            invrow.ContractRows.CostHolder = xcostholder
                        End If
                    End If
                    If Not xcostplace Is Nothing Then
                        invrow.CostPlace = xcostplace
                        If Not invrow.ContractRows Is Nothing Then
                            invrow.ContractRows.CostPlace = xcostplace
                        End If
                    End If

                    If Not xuniqueobject Is Nothing Then
                        invrow.UniqueObjects = xuniqueobject
                        If Not invrow.ContractRows Is Nothing Then
                            invrow.ContractRows.UniqueObjects = xuniqueobject
                        End If
                    End If

                    If Not xjobnumber Is Nothing Then
                        invrow.JobNumberObjects = xjobnumber
                        If Not invrow.ContractRows Is Nothing Then
                            invrow.ContractRows.JobNumberObjects = xjobnumber
                        End If
                    End If

                    If Not xcontrolling Is Nothing Then
                        invrow.Controlling = xcontrolling
                        If Not invrow.ContractRows Is Nothing Then
                            invrow.ContractRows.Controlling = xcontrolling
                        End If
                    End If

                    If xbookentrycheck.IsDateExecution Then
                        invrow.DateExecution = xbookentrycheck.DateExecution
                        If Not invrow.ContractRows Is Nothing Then
                            invrow.ContractRows.DateExecution = xbookentrycheck.DateExecution
                        End If
                    End If
                End If
            End If
            ' Payables branch: the same fields are applied to the registry controlling row,
            ' without any contract-row propagation.
            If bcobook.PartnerType = ePartnerType.ePayabels Then
                regrow = xpouow.GetObjectByKey(Of RegistryRowsFinancialControlling)(bcobook.Oid)
                If Not regrow Is Nothing Then
                    If Not xchartaccounts Is Nothing Then
                        regrow.ChartOfAccounts = xchartaccounts
                    End If

                    If Not xcostholder Is Nothing Then
                        regrow.CostHolder = xcostholder
                    End If

                    If Not xcostplace Is Nothing Then
                        regrow.CostPlace = xcostplace
                    End If

                    If Not xuniqueobject Is Nothing Then
                        regrow.UniqueObjects = xuniqueobject
                    End If

                    If Not xjobnumber Is Nothing Then
                        regrow.JobNumberObjects = xjobnumber
                    End If

                    If Not xcontrolling Is Nothing Then
                        regrow.Controlling = xcontrolling
                    End If

                    If xbookentrycheck.IsDateExecution Then
                        regrow.DateExecution = xbookentrycheck.DateExecution
                    End If
                End If
            End If

            ' Commit every 100 book-entry rows plus a final commit below; rows committed before a
            ' failure stay changed.
            If tr Mod 100 = 0 Then
                xpouow.CommitChanges()
            End If
        Next
        xpouow.CommitChanges()
        RaiseEvent FinalWork()
        If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If
    End Sub

    ''' <summary>
    ''' Resets the ready-for-book-entry flags on the selected invoice or registry headers and all
    ''' their invoice, VAT, controlling and financial rows. Only headers that have no GL accounts
    ''' yet are reset; booked headers are counted for progress but left unchanged. Changes go
    ''' through the view's own object space with a commit every 100 headers.
    ''' </summary>
    Private Sub aGLAccountsforBookEntryRemove_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGLAccountsforBookEntryRemove.Execute
        Dim xpos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim tr As Long = 0
        Dim invheader As InvoiceHeader
        Dim invrow As InvoiceRows
        Dim invvatrow As InvoiceVATRows
        Dim regheader As RegistryHeader
        Dim regrow As RegistryRowsFinancialControlling
        Dim regfinrow As RegistryRowsFinancial

        If View.Id = "InvoiceHeader_ListView_GLAccounts" Then

            RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
            For Each invheader In View.SelectedObjects
                tr = tr + 1
                If invheader.GLAccounts Is Nothing Then
                    invheader.ReadyforBookEntry = False
                    For Each invrow In invheader.InvoiceRows
                        invrow.ReadyforBookEntryRows = False
                    Next
                    For Each invvatrow In invheader.InvoiceVATRows
                        invvatrow.ReadyforBookEntryRows = False
                    Next
                End If
                If tr Mod 100 = 0 Then
                    xpos.CommitChanges()
                End If
                RaiseEvent DoWork()
            Next
            xpos.CommitChanges()
            RaiseEvent FinalWork()
            If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
                Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
            End If

        ElseIf View.Id = "RegistryHeader_ListView_GLAccounts" Then
            RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
            For Each regheader In View.SelectedObjects
                tr = tr + 1
                If regheader.F_GLAccounts Is Nothing Then
                    regheader.F_ReadyforBookEntry = False
                    For Each regrow In regheader.RegistryRowsFinancialControlling
                        regrow.F_ReadyforBookEntryRows = False
                    Next
                    For Each regfinrow In regheader.RegistryRowsFinancial
                        regfinrow.F_ReadyforBookEntryRows = False
                    Next
                End If
                If tr Mod 100 = 0 Then
                    xpos.CommitChanges()
                End If
                RaiseEvent DoWork()
            Next
            xpos.CommitChanges()
            RaiseEvent FinalWork()
            If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
                Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Closing the next-step dialog without executing undoes the `noselect` set while it was built.
    ''' </summary>
    Private Sub aBookEntryCheckGotoNextStep_Cancel(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles aBookEntryCheckGotoNextStep.Cancel
        noselect = False
    End Sub

    ''' <summary>
    ''' Builds the next-step dialog from the first selected book-entry row. For an invoice row it
    ''' presets a step of the invoice type's workflow, whichever FindObject returns first for that
    ''' workflow, and that step's responsible person. For a registry row it presets the step whose
    ''' StepIndex is one above the header's current step (current 2 gives 3), or Nothing when none
    ''' exists. With no selection the handler returns without building a view.
    ''' </summary>
    Private Sub aBookEntryCheckGotoNextStep_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aBookEntryCheckGotoNextStep.CustomizePopupWindowParams
        Dim xpos As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim rchoicenextstep As RegistryChoiceNextStep
        Dim ichoicenextstep As InvoiceChoiceNextStep
        Dim bcoba As GLAccountRowsforBookEntry
        Dim wfss As WorkflowSystemSteps
        Dim wf As WorkflowSystem
        Dim stepind As Long
        Dim invoice As InvoiceHeader

        Dim existselection As Boolean = False

        Dim cnt As Long = View.SelectedObjects.Count

        If cnt = 0 Then Exit Sub

        If View.Id = "GLAccountRowsforBookEntry_ListView" Or View.Id = "GLAccountRowsforBookEntry_ListView_ManagerCheck" Then
            bcoba = TryCast(View.SelectedObjects(0), GLAccountRowsforBookEntry)
            If Not bcoba.InvoiceHeader Is Nothing Then
                ichoicenextstep = xpos.CreateObject(Of InvoiceChoiceNextStep)()
                wf = xpos.GetObjectByKey(Of WorkflowSystem)(bcoba.InvoiceHeader.InvoiceType.WorkflowSystem.Oid)
                wfss = xpos.FindObject(Of WorkflowSystemSteps)(CriteriaOperator.Parse("WorkflowSystem.Oid=?", wf.Oid), True)

                ichoicenextstep.InvoiceHeader = xpos.GetObject(Of InvoiceHeader)(bcoba.InvoiceHeader)
                ichoicenextstep.HRPerson = wfss.HRResponsible

                ichoicenextstep.WorkflowSystemSteps = wfss

                ' Freezes `selection` while the dialog is open so the Execute handler works on the
                ' rows that were selected when the dialog appeared.
                noselect = True
                e.View = Application.CreateDetailView(xpos, "InvoiceChoiceNextStep_DetailView", False, ichoicenextstep)

            Else
                rchoicenextstep = xpos.CreateObject(Of RegistryChoiceNextStep)()
                rchoicenextstep.RegistryHeader = xpos.GetObject(Of RegistryHeader)(bcoba.RegistryHeader)

                wf = rchoicenextstep.RegistryHeader.CurrentWorkflowSystemSteps.WorkflowSystem
                stepind = rchoicenextstep.RegistryHeader.CurrentWorkflowSystemSteps.StepIndex + 1

                wfss = xpos.FindObject(Of WorkflowSystemSteps)(CriteriaOperator.Parse("WorkflowSystem.Oid=? and StepIndex=?", wf.Oid, stepind), True)

                rchoicenextstep.HRPerson = rchoicenextstep.RegistryHeader.HRResponsible
                rchoicenextstep.WorkflowSystemSteps = wfss

                noselect = True
                e.View = Application.CreateDetailView(xpos, "RegistryChoiceNextStep_DetailView", False, rchoicenextstep)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the rows in `selection` to the step chosen in the dialog. It first checks that all
    ''' rows are of one kind (registry or invoice) and stand on the same step short name as the
    ''' first row, collecting each distinct header once. Registry headers are then validated by
    ''' CheckNextStep, moved, have their open task completed and get a new task. Invoice headers
    ''' have every row's step replaced. All changes go into one UnitOfWork that is committed once at
    ''' the end, so an exception leaves nothing written.
    ''' </summary>
    Private Sub aBookEntryCheckGotoNextStep_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aBookEntryCheckGotoNextStep.Execute
        Dim xpos As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
        Dim xpouow As UnitOfWork = New UnitOfWork(xpos.Session.DataLayer)
        Dim rheader As RegistryHeader
        Dim oldstepshortname As String
        Dim regtask As RegistryTasks
        Dim regtasknew As RegistryTasks
        Dim NotTheSameStep As Boolean = False
        Dim NextStep As Boolean = False
        Dim xRegistryVC As New RegistryVC
        Dim regheaderscoll As New ArrayList
        Dim invheaderscoll As New ArrayList

        Dim invheader As InvoiceHeader = Nothing
        Dim invrow As InvoiceRows = Nothing

        Dim bcoba As GLAccountRowsforBookEntry = Nothing
        Dim rchoicenextstep As RegistryChoiceNextStep = Nothing
        Dim ichoicenextstep As InvoiceChoiceNextStep = Nothing

        ' The kind of the first row (1 for invoice, -1 for registry) is the reference every later
        ' row must match.
        Dim entrytype As Long '1 -INVOICE, -1 -REgistry
        Dim cobook As GLAccountRowsforBookEntry = Nothing
        Dim tr As Long = 0

        invheaderscoll.Clear()
        regheaderscoll.Clear()
        Dim xnum As Long = 0

        ' Only the first row sets the reference kind and step short name; `xnum` stays 1
        ' afterwards so this block runs once.
        For Each cobook In selection
            If xnum = 0 Then
                bcoba = cobook
                If Not cobook.RegistryHeader Is Nothing Then
                    entrytype = -1
                    rheader = xpouow.GetObjectByKey(Of RegistryHeader)(cobook.RegistryHeader.Oid)
                    oldstepshortname = rheader.CurrentWorkflowSystemSteps.ShortName
                Else
                    entrytype = 1
                    invrow = xpouow.GetObjectByKey(Of InvoiceRows)(cobook.Oid)
                    oldstepshortname = invrow.WorkflowSystemSteps.ShortName
                End If
                xnum = xnum + 1
            End If

            ' Mixing registry and invoice rows in one selection stops the whole action before any
            ' change.
            If (Not cobook.RegistryHeader Is Nothing) And (entrytype = 1) Then
                Throw New Exception("*Van kijelölt szállítói sor is !")
            End If

            If (Not cobook.InvoiceHeader Is Nothing) And (entrytype = -1) Then
                Throw New Exception("*Van kijelölt vevői számla sor is !")
            End If

            If Not cobook.RegistryHeader Is Nothing Then
                If cobook.RegistryHeader.CurrentWorkflowSystemSteps.ShortName <> oldstepshortname Then
                    Throw New Exception("*Minden kijelölt sornak azonos lépésen kell állnia !")
                End If

                rchoicenextstep = TryCast(e.PopupWindow.View.SelectedObjects(0), RegistryChoiceNextStep)
                ' GetObjectByKey returns the same cached instance for a key within one UnitOfWork,
                ' so Contains can drop duplicates: a header reached through several selected rows
                ' is processed once.
                If Not regheaderscoll.Contains(xpouow.GetObjectByKey(Of RegistryHeader)(cobook.RegistryHeader.Oid)) Then
                    regheaderscoll.Add(xpouow.GetObjectByKey(Of RegistryHeader)(cobook.RegistryHeader.Oid))
                End If
            End If

            If Not cobook.InvoiceHeader Is Nothing Then
                ' For invoices every row of the header must stand on the reference step, not only
                ' the selected ones, because the invoice branch moves all rows of the header.
                For Each invrow In cobook.InvoiceHeader.InvoiceRows
                    If invrow.WorkflowSystemSteps.ShortName <> oldstepshortname Then
                        Throw New Exception("*Minden kijelölt sornak azonos lépésen kell állnia !")
                    End If
                Next
                ichoicenextstep = TryCast(e.PopupWindow.View.SelectedObjects(0), InvoiceChoiceNextStep)

                If Not invheaderscoll.Contains(xpouow.GetObjectByKey(Of InvoiceHeader)(cobook.InvoiceHeader.Oid)) Then
                    invheaderscoll.Add(xpouow.GetObjectByKey(Of InvoiceHeader)(cobook.InvoiceHeader.Oid))
                End If
            End If

        Next

        If Not rchoicenextstep Is Nothing Then
            If regheaderscoll.Count > 0 Then
                RaiseEvent InitWork(1, 1, regheaderscoll.Count)
                For Each rheader In regheaderscoll
                    RaiseEvent DoWork()
                    'Ellenőrzés, hgoy léptethető-e tovább 
                    If CBool(CheckNextStep(xpouow, rheader, rchoicenextstep.WorkflowSystemSteps)) Then
                        NextStep = True
                    Else
                        NextStep = False
                    End If
                    rheader.CurrentWorkflowSystemSteps = xpouow.GetObjectByKey(Of WorkflowSystemSteps)(rchoicenextstep.WorkflowSystemSteps.Oid)
                    ' Moving a header back to the step with index 1 makes it editable again.
                    If rheader.CurrentWorkflowSystemSteps.StepIndex = 1 Then
                        rheader.IsEditable = True
                    End If
                    ' The header's task with Status 0, if any, is marked completed before a new
                    ' task is opened for the new step.
                    regtask = xpouow.FindObject(Of RegistryTasks)(CriteriaOperator.Parse("RegistryHeader.Oid=? AND Status=?", rheader.Oid, 0))

                    If Not regtask Is Nothing Then
                        regtask.Status = DevExpress.Persistent.Base.General.TaskStatus.Completed
                    End If

                    ' On any step but the last a new task is created for the chosen person. Its
                    ' start time comes from GeneralFunction.GetSQLTime and its due date from the
                    ' local clock. Example: ExpirationDayofFailure 5 gives a due date five days
                    ' after now. On the last step no task is created; the dialog's description is
                    ' written into every controlling row's WorkflowMessage instead.
                    If Not rchoicenextstep.WorkflowSystemSteps.IsLastStep Then
                        If NextStep = True Then
                            regtasknew = New RegistryTasks(xpouow)
                            regtasknew.RegistryHeader = rheader
                            regtasknew.CurrentWorkflowSystemSteps = xpouow.GetObjectByKey(Of WorkflowSystemSteps)(rheader.CurrentWorkflowSystemSteps.Oid)
                            regtasknew.StartDate = GeneralFunction.GetSQLTime(xpos.Session)
                            regtasknew.Status = DevExpress.Persistent.Base.General.TaskStatus.NotStarted
                            regtasknew.HRPerson = xpouow.GetObjectByKey(Of HRPerson)(rchoicenextstep.HRPerson.Oid)
                            regtasknew.Description = rchoicenextstep.Description
                            regtasknew.Subject = rheader.ShortName
                            regtasknew.DueDate = DateAdd(DateInterval.Day, rchoicenextstep.WorkflowSystemSteps.ExpirationDayofFailure, Now)
                        End If
                    Else
                        For Each regfin In rheader.RegistryRowsFinancialControlling
                            regfin.WorkflowMessage = rchoicenextstep.Description
                        Next
                    End If
                Next
                RaiseEvent FinalWork()
            End If
        End If

        If Not ichoicenextstep Is Nothing Then
            If invheaderscoll.Count > 0 Then
                ' Persistence validation is switched off while invoice rows are moved and switched
                ' on again after the loop; every row of each collected invoice header gets the
                ' chosen step.
                Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", False)
                RaiseEvent InitWork(1, 1, invheaderscoll.Count)
                For Each invheader In invheaderscoll
                    For Each invrow In invheader.InvoiceRows
                        RaiseEvent DoWork()
                        invrow.WorkflowSystemSteps = xpouow.GetObjectByKey(Of WorkflowSystemSteps)(ichoicenextstep.WorkflowSystemSteps.Oid)
                    Next
                Next
                RaiseEvent FinalWork()
                Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)
            End If
        End If

        xpouow.CommitChanges()

        ' Releases the selection freeze set when the dialog was built.
        noselect = False

        If NotTheSameStep Then
            e.PopupWindow.Close()
            noselect = False
            Throw New Exception("*A kijelölt elemek között volt nem megfelelő lépésen álló feladat, ami nem került léptetésre!")
        Else
            If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
                Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens the source document of the first selected book-entry row. For a registry row the
    ''' attached file is written to the temp folder under its own file name, replacing any file of
    ''' that name, and handed to the shell's default program. For an invoice row a report preview is
    ''' shown filtered to that invoice: the invoice type's base report when the currency is HUF,
    ''' otherwise its foreign-currency report if one is set.
    ''' </summary>
    Private Sub aViewAttachments_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewAttachments.Execute
        Dim bc As GLAccountRowsforBookEntry = TryCast(View.SelectedObjects(0), GLAccountRowsforBookEntry)

        If Not bc.RegistryHeader Is Nothing Then
            Dim reportfname As String
            Dim fstream As Stream

            reportfname = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetFileName(bc.RegistryHeader.DocumentFile.FileName))
            fstream = New FileStream(reportfname, FileMode.Create)

            bc.RegistryHeader.DocumentFile.SaveToStream(fstream)
            fstream.Close()
            Process.Start(reportfname)
        ElseIf Not bc.InvoiceHeader Is Nothing Then
            Dim invheader As InvoiceHeader
            invheader = TryCast(View.SelectedObjects(0), GLAccountRowsforBookEntry).InvoiceHeader
            Dim currname As CurrencyName
            currname = invheader.CurrencyName

            If Not invheader Is Nothing Then
                Dim rptdata As ReportData
                Dim reportdatadev As ReportData
                Dim reportdataEU As ReportData

                rptdata = invheader.InvoiceType.ReportData
                reportdatadev = invheader.InvoiceType.ReportData_DEV
                reportdataEU = invheader.InvoiceType.ReportData_DEV_EU

                ' The preview runs only when the invoice type has a base report; a non-HUF invoice
                ' whose type lacks the foreign-currency report shows nothing.
                If Not rptdata Is Nothing Or invheader Is Nothing Then
                    If currname.ShortName = "HUF" Then
                        Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController)().ShowPreview(rptdata, CriteriaOperator.Parse("InvoiceHeader=?", invheader), True)
                    ElseIf Not reportdatadev Is Nothing Then
                        Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController)().ShowPreview(reportdatadev, CriteriaOperator.Parse("InvoiceHeader=?", invheader), True)
                    End If
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Shows the attachments of the selected registry header by its customer source, customer and
    ''' document number.
    ''' </summary>
    Private Sub aViewAttachments_BEP_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewAttachments_BEP.Execute
        Dim regh As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
        Dim cf As CustomersFrom = regh.CustomersFrom
        Dim cust As Customers = regh.Customers
        Dim docno As String = regh.DocumentNumber

        ViewAttachments.ViewAttachments(View.ObjectSpace, Frame, cf, cust, docno, "", Nothing)
    End Sub

    ''' <summary>
    ''' Opens the registry view for the selected registry header, identified by customer source,
    ''' customer and document number.
    ''' </summary>
    Private Sub aViewRegistry_BEP_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewRegistry_BEP.Execute
        Dim regh As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)
        Dim cf As CustomersFrom = regh.CustomersFrom
        Dim cust As Customers = regh.Customers
        Dim docno As String = regh.DocumentNumber

        ViewRegistry.ViewRegistry(View.ObjectSpace, Application, e, cf, cust, docno)
    End Sub

    ''' <summary>
    ''' Checks the conditions of the workflow steps a registry header passes through on its way to
    ''' p_StepToJump, throwing on the first failed check and otherwise returning True. The steps are
    ''' read in StepIndex order, and the two bounds turn step numbers into zero-based positions.
    ''' Example: current StepIndex 2 and target 4 give positions 1 to 2, which are the steps with
    ''' index 2 and 3 when indexes run 1, 2, 3 without gaps: the current step and every step before
    ''' the target. A target at or below the current step makes the loop run zero times and returns
    ''' True.
    ''' </summary>
    Public Function CheckNextStep(p_uow As DevExpress.Xpo.UnitOfWork, p_RegistryHeader As RegistryHeader, p_StepToJump As WorkflowSystemSteps)
        Dim xwf As WorkflowSystem
        Dim xrh As RegistryHeader
        Dim stepidx As Long
        Dim stepto As Long

        ' The workflow is found by the short name of the registry type's workflow; InTransaction
        ' makes the lookup also see objects changed but not yet committed in the unit of work.
        xwf = p_uow.FindObject(Of WorkflowSystem)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("ShortName=?", p_RegistryHeader.RegistryType.WorkflowSystem.ShortName))
        xrh = p_RegistryHeader

        stepidx = xrh.CurrentWorkflowSystemSteps.StepIndex - 1
        stepto = p_StepToJump.StepIndex - 2

        Dim prop As DevExpress.Xpo.SortingCollection = New DevExpress.Xpo.SortingCollection

        prop.Add(New DevExpress.Xpo.SortProperty("StepIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))

        ' Sorting the step collection by StepIndex is what lets Item(i) be read as a position in
        ' step order.
        xwf.WorkflowSystemSteps.Sorting = prop

        For i As Long = stepidx To stepto

            ' VAT check step: the header's remaining gross amount must be fully split to zero.
            If xwf.WorkflowSystemSteps.Item(i).StepFinancialType = eStepFinancialType.eCheckVAT Then
                If xrh.BruttoAmountRemaining <> 0 Then
                    Throw New Exception("*Nincs Áfára teljesen lebontva, nem lehet tovább léptetni")
                End If
            End If

            ' Controlling check step: the remaining net amount and the remaining bank amount must
            ' both be zero, and no controlling row may use a parent controlling object. All parent
            ' names are collected into one message, for example "A, B, ".
            If xwf.WorkflowSystemSteps.Item(i).StepFinancialType = eStepFinancialType.eCheckControlling Then
                Dim CentralizedFunds As String = ""
                If xrh.NettoAmountRemaining <> 0 Then
                    Throw New Exception("*Nincs a számla teljesen leigazolva, nem lehet tovább léptetni")
                End If
                If xrh.BruttoAmountRemainingBank <> 0 Then
                    Throw New Exception("*Nincs a teljes összeg lebontva a banki csomagokra")
                End If
                For Each finrow In xrh.RegistryRowsFinancialControlling
                    If finrow.Controlling.IsParent Then
                        CentralizedFunds &= finrow.Controlling.Name & ", "
                    End If
                Next
                If CentralizedFunds <> "" Then
                    Throw New Exception(String.Concat("*Figyelem a felhasznált CM számok focsoportok: ", CentralizedFunds, "! Kérem válasszon egy nem főcsoport CM számot"))
                End If
            End If

            ' Scanned-certificate check step. The header's controlling rows are sorted by
            ' controlling name and walked in runs of equal names, with a running sum reset for
            ' each run. A row fails when its controlling requires the certificate, the running sum
            ' has passed COCAboveAmount and the row has no file. Example: limit 1,000, rows 600
            ' and 500 under one name: the first row stays under the limit, the second brings the
            ' sum to 1,100 and must have a file.
            If xwf.WorkflowSystemSteps.Item(i).StepFinancialType = eStepFinancialType.eCheckCOCScanned Then
                Dim regb As XPCollection(Of RegistryRowsFinancialControlling) = New XPCollection(Of RegistryRowsFinancialControlling)(PersistentCriteriaEvaluationBehavior.InTransaction, p_uow, CriteriaOperator.Parse("RegistryHeader=?", xrh))
                Dim srtgcoll As SortingCollection = New SortingCollection
                Dim idx As Long = 0
                Dim ctrb As Boolean = True
                srtgcoll.Add(New SortProperty("Controlling.Name", DevExpress.Xpo.DB.SortingDirection.Ascending))
                regb.Sorting = srtgcoll


                While ctrb
                    Dim sum As Double = 0
                    Do
                        sum += regb(idx).Amount
                        If regb(idx).Controlling.IsCOCRequired And sum > regb(idx).Controlling.COCAboveAmount And regb(idx).File Is Nothing Then
                            Throw New Exception("*Nincs feltöltve a beszkennelt aláírt teljesítési igazolás!")
                        End If
                        ' Reaching the last row ends both loops; otherwise the Do loop continues
                        ' only while the next row has the same controlling name as the previous
                        ' one, and a new name starts a fresh run with its sum back at zero.
                        If idx = regb.Count - 1 Then
                            ctrb = False
                            Exit Do
                        End If
                        idx += 1
                    Loop While regb(idx - 1).Controlling.Name = regb(idx).Controlling.Name
                End While

            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Opens the registry view for a selected book-entry row that belongs to a registry header;
    ''' invoice rows do nothing.
    ''' </summary>
    Private Sub aViewRegistry_BEC_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewRegistry_BEC.Execute
        Dim bc As GLAccountRowsforBookEntry = TryCast(View.SelectedObjects(0), GLAccountRowsforBookEntry)
        Dim reg As RegistryHeader = TryCast(View.SelectedObjects(0), RegistryHeader)

        If Not bc Is Nothing Then
            If Not bc.RegistryHeader Is Nothing Then
                Dim cf As CustomersFrom = bc.RegistryHeader.CustomersFrom
                Dim cust As Customers = bc.RegistryHeader.Customers
                Dim docno As String = bc.RegistryHeader.DocumentNumber

                ViewRegistry.ViewRegistry(View.ObjectSpace, Application, e, cf, cust, docno)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives invoice rows that have no workflow step a starting step, for every invoice type that
    ''' has a workflow. While walking the workflow's steps in collection order, a step with the
    ''' manager-check financial type is assigned to such rows; a last step met before any
    ''' manager-check step is assigned as well. Afterwards every invoice VAT row not yet ready for
    ''' book entry is marked ready, and everything is committed once in the given unit of work.
    ''' </summary>
    Public Sub GenerateInvoiceWorkflowStep(_uow As DevExpress.Xpo.UnitOfWork)
        Dim invtype As XPCollection(Of InvoiceType) = New XPCollection(Of InvoiceType)(_uow, CriteriaOperator.Parse("isnull(WorkflowSystem)=False"))
        Dim invrows As XPCollection(Of InvoiceRows)
        Dim invrow As InvoiceRows
        Dim invvatrows As XPCollection(Of InvoiceVATRows)
        Dim invvatrow As InvoiceVATRows

        For Each invt As InvoiceType In invtype
            Dim isset As Boolean = False
            For Each invwfls As WorkflowSystemSteps In invt.WorkflowSystem.WorkflowSystemSteps
                If invwfls.StepFinancialType = eStepFinancialType.eCheckManager Then
                    isset = True
                    invrows = New XPCollection(Of InvoiceRows)(_uow, CriteriaOperator.Parse("InvoiceHeader.InvoiceType.Oid=? and isnull(WorkflowSystemSteps)=True", invt.Oid))
                    For Each invrow In invrows
                        invrow.WorkflowSystemSteps = invwfls
                    Next
                End If
                If isset = False And invwfls.IsLastStep Then
                    invrows = New XPCollection(Of InvoiceRows)(_uow, CriteriaOperator.Parse("InvoiceHeader.InvoiceType.Oid=? and isnull(WorkflowSystemSteps)=True", invt.Oid))
                    For Each invrow In invrows
                        invrow.WorkflowSystemSteps = invwfls
                    Next
                End If
            Next
        Next

        invvatrows = New XPCollection(Of InvoiceVATRows)(_uow, CriteriaOperator.Parse("ReadyforBookEntryRows=False"))
        For Each invvatrow In invvatrows
            invvatrow.ReadyforBookEntryRows = True
        Next
        _uow.CommitChanges()
    End Sub

    ''' <summary>
    ''' Does nothing on cancel; the VAT split dialog never sets `noselect`, so there is nothing to
    ''' release.
    ''' </summary>
    Private Sub aVATDivide_Cancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles aVATDivide.Cancel

    End Sub

    ''' <summary>
    ''' Builds the VAT split dialog only when the selected book-entry row is a RegistryRowsFinancial
    ''' row with the same key; otherwise no view is assigned. The dialog object lives in its own
    ''' object space with the row, its VAT date and its VAT rate preset.
    ''' </summary>
    Private Sub aVATDivide_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aVATDivide.CustomizePopupWindowParams
        Dim xpos As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim xpos2 As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim regfin As GLAccountRowsforBookEntry = TryCast(View.SelectedObjects(0), GLAccountRowsforBookEntry)
        Dim regfinobj As RegistryRowsFinancial = xpos2.GetObjectByKey(Of RegistryRowsFinancial)(regfin.Oid)
        If Not regfinobj Is Nothing Then
            Dim divvat As DivideVAT = xpos.CreateObject(Of DivideVAT)()
            divvat.RegistryRowsFinancial = xpos.GetObjectByKey(Of RegistryRowsFinancial)(regfinobj.Oid)
            divvat.DateVAT = regfinobj.DateVAT
            divvat.VAT = xpos.GetObjectByKey(Of VAT)(regfinobj.VAT.Oid)
            e.View = Application.CreateDetailView(xpos, "DivideVAT_DetailView", True, divvat)
        End If
    End Sub

    ''' <summary>
    ''' With a zero gross amount in the dialog the row only gets the new VAT date and rate.
    ''' Otherwise it is split: the new row gets the original gross minus the entered amount and the
    ''' original keeps the entered amount. Example: original 1,000, entered 300: new row 700,
    ''' original 300. Both rows take the dialog's date, note and VAT rate. After each change the
    ''' header's VAT is recalculated and committed; any exception rolls back the object space and is
    ''' replaced by a generic error message.
    ''' </summary>
    Private Sub aVATDivide_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aVATDivide.Execute
        Dim xpos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim divvat As DivideVAT = TryCast(e.PopupWindow.View.SelectedObjects(0), DivideVAT)
        Dim regfinrow As RegistryRowsFinancial = xpos.GetObjectByKey(Of RegistryRowsFinancial)(divvat.RegistryRowsFinancial.Oid)

        Try


            If divvat.BruttoAmount = 0 Then
                regfinrow.DateVAT = divvat.DateVAT

                If regfinrow.VAT.Oid <> divvat.VAT.Oid Then
                    regfinrow.VAT = xpos.GetObjectByKey(Of VAT)(divvat.VAT.Oid)
                End If

                xpos.CommitChanges()
                regfinrow.RegistryHeader.RecalculateVAT(xpos, regfinrow.RegistryHeader)
                xpos.CommitChanges()
                If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
                    Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
                End If
            Else

                Dim regfinrow2 As RegistryRowsFinancial = xpos.CreateObject(Of RegistryRowsFinancial)()
                regfinrow2.BruttoAmount = regfinrow.BruttoAmount - divvat.BruttoAmount
                regfinrow2.DateVAT = divvat.DateVAT
                regfinrow2.Note = divvat.Note
                regfinrow2.RegistryHeader = xpos.GetObjectByKey(Of RegistryHeader)(regfinrow.RegistryHeader.Oid)
                regfinrow2.VAT = xpos.GetObjectByKey(Of VAT)(divvat.VAT.Oid)

                regfinrow.BruttoAmount -= regfinrow2.BruttoAmount
                regfinrow.DateVAT = divvat.DateVAT
                regfinrow.Note = divvat.Note
                regfinrow.VAT = xpos.GetObjectByKey(Of VAT)(divvat.VAT.Oid)
                xpos.CommitChanges()
                regfinrow.RegistryHeader.RecalculateVAT(xpos, regfinrow.RegistryHeader)
                xpos.CommitChanges()
                If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
                    Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
                End If
            End If
        Catch
            xpos.Rollback()
            Throw New Exception("*Hiba történt az ÁFA bontás során, a művelet nem hajtódott végre. A kellemetlenségért elnézést kérünk!")
        End Try
    End Sub

    ''' <summary>
    ''' Marks every selected book-entry row as ready for book entry. Because a book-entry row shares
    ''' its key with its source row, the key is tried against all four source types (invoice row,
    ''' invoice VAT row, registry financial row, registry controlling row), and each one found gets
    ''' its row flag and its header's flag set. Changes go through a separate UnitOfWork that is
    ''' committed at the end.
    ''' </summary>
    Private Sub aGLAccountsReadyforBookEntry_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGLAccountsReadyforBookEntry.Execute
        Dim acg As GLAccountRowsforBookEntry
        Dim xpos As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim xuow As UnitOfWork = New UnitOfWork(xpos.Session.DataLayer)
        Dim invrowreadyforentry As InvoiceRows
        Dim invvatrowreadyforentry As InvoiceVATRows
        Dim regfinrowreadyforentry As RegistryRowsFinancial
        Dim regfincontrollingrowreadyforentry As RegistryRowsFinancialControlling
        Dim tr As Long = 0

        RaiseEvent InitWork(1, 1, e.SelectedObjects.Count)
        For Each acg In e.SelectedObjects
            RaiseEvent DoWork()
            invrowreadyforentry = xuow.GetObjectByKey(Of InvoiceRows)(acg.Oid)
            If invrowreadyforentry IsNot Nothing Then
                invrowreadyforentry.ReadyforBookEntryRows = True
                invrowreadyforentry.InvoiceHeader.ReadyforBookEntry = True
            End If

            invvatrowreadyforentry = xuow.GetObjectByKey(Of InvoiceVATRows)(acg.Oid)
            If invvatrowreadyforentry IsNot Nothing Then
                invvatrowreadyforentry.ReadyforBookEntryRows = True
                invvatrowreadyforentry.InvoiceHeader.ReadyforBookEntry = True
            End If

            regfinrowreadyforentry = xuow.GetObjectByKey(Of RegistryRowsFinancial)(acg.Oid)
            If regfinrowreadyforentry IsNot Nothing Then
                regfinrowreadyforentry.F_ReadyforBookEntryRows = True
                regfinrowreadyforentry.RegistryHeader.F_ReadyforBookEntry = True
            End If

            regfincontrollingrowreadyforentry = xuow.GetObjectByKey(Of RegistryRowsFinancialControlling)(acg.Oid)
            If regfincontrollingrowreadyforentry IsNot Nothing Then
                regfincontrollingrowreadyforentry.F_ReadyforBookEntryRows = True
                regfincontrollingrowreadyforentry.RegistryHeader.F_ReadyforBookEntry = True
            End If

            If tr Mod 100 = 0 Then
                xuow.CommitChanges()
            End If
        Next
        xuow.CommitChanges()
        RaiseEvent FinalWork()


        If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If
    End Sub

    ''' <summary>
    ''' Merges VAT rows of one registry header. The first selected row that is a
    ''' RegistryRowsFinancial is kept. Every later selected row with the same header and the same
    ''' VAT rate adds its gross amount to the kept row and is deleted; other rows are left alone.
    ''' Example: rows of 100 (first), 50 at the same rate and 30 at another rate give 150 on the
    ''' first row, the 50 row deleted and the 30 row unchanged. The refresh runs without checking
    ''' whether the action is enabled.
    ''' </summary>
    Private Sub aVATMerge_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aVATMerge.Execute
        Dim xpos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim bc As GLAccountRowsforBookEntry
        Dim uow As UnitOfWork = New UnitOfWork(xpos.Session.DataLayer)
        Dim regfinrow As RegistryRowsFinancial = Nothing
        Dim regfinrowfirst As RegistryRowsFinancial = Nothing
        Dim cyc As Long = 0
        Dim lst As New ArrayList

        For Each bc In View.SelectedObjects
            regfinrow = uow.GetObjectByKey(Of RegistryRowsFinancial)(bc.Oid)
            If regfinrow IsNot Nothing Then
                If cyc = 0 Then
                    regfinrowfirst = regfinrow
                    cyc = cyc + 1
                Else
                    If regfinrow.RegistryHeader.Oid = regfinrowfirst.RegistryHeader.Oid And regfinrow.VAT.Oid = regfinrowfirst.VAT.Oid Then
                        lst.Add(regfinrow)
                    End If
                End If
            End If
        Next

        For Each regfinrow In lst
            regfinrowfirst.BruttoAmount += regfinrow.BruttoAmount
        Next

        For Each regfinrow In lst
            uow.Delete(regfinrow)
        Next

        uow.CommitChanges()
        Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
    End Sub
End Class
