' Runs the screens for entering and finalising GLCompensation documents. Depending on the view Id,
' it switches framework actions and its own actions on or off, then lets the user build a document
' row by row. The header's row_ fields act as an entry buffer: aToTable posts them as GLRows
' through AddGLRows and clears them, aBackToRowEdit moves a row group back into the buffer,
' aToTableD deletes a group, and the final actions lock and number the document. Rows posted in
' one step get one GUID, which later steps use to gather them. Each commit that adds or removes
' partner rows is followed by GLFunctions.ReconfigurePCI in a new UnitOfWork for the affected
' customer and connection info.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering


Partial Public Class GLCompensationVC
    Inherits DevExpress.ExpressApp.ViewController
    ''' <summary>
    ''' Scratch list shared by aToTableD and aBackToRowEdit. It is cleared and filled with every
    ''' GLRows of one GUID group, then walked by index while each row is deleted. The whole group is
    ''' therefore collected before any deletion changes the collection being read.
    ''' </summary>
    Protected selection As New ArrayList
    ''' <summary>
    ''' InitializeComponent must run before RegisterActions, because the actions registered are the
    ''' ones held in components.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        Me.RegisterActions(Me.components)
    End Sub
    ''' <summary>
    ''' Sets up the frame by view Id. Every switch uses Active with the empty key, so each
    ''' assignment overwrites the last one made with that key; OnDeactivated sets the same keys back
    ''' to True.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' aMakeEditable starts hidden for every view; in this method only the plain list view
        ' turns it back on.
        Me.Frame.GetController(Of GLCompensationVC).aMakeEditable_GLCompensation.Active("") = False

        ' The detail view never offers deletion; the further limits depend on the current
        ' document's flags.
        If Me.View.Id = "GLCompensation_DetailView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active("") = False
            Dim _CurrObj As GLCompensation = TryCast(Me.View.CurrentObject, GLCompensation)
            ' Without a GLCompensation as current object, the flag checks below are skipped.
            If _CurrObj Is Nothing Then Exit Sub
            ' A finalised document (IsEditable False) loses saving and every row-editing action,
            ' which leaves it read-only in this view.
            If Not _CurrObj.IsEditable Then
                Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active("") = False
                Me.Frame.GetController(Of GLCompensationVC).aFinal_GLCompensation.Active("") = False
                Me.Frame.GetController(Of GLCompensationVC).aFinalAndNew_GLCompensation.Active("") = False
                Me.Frame.GetController(Of GLCompensationVC).aFinalAndNew_GLCompensation.Active("") = False
                Me.Frame.GetController(Of GLCompensationVC).aToTable_GLCompensation.Active("") = False
                Me.Frame.GetController(Of GLCompensationVC).aToTableD_GLCompensation.Active("") = False
                Me.Frame.GetController(Of GLCompensationVC).aBackToRowEdit_GLCompensation.Active("") = False
            End If
            ' A storno document loses save, delete and re-editing whatever its IsEditable value
            ' is.
            If _CurrObj.IsStorno Then
                Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active("") = False
                Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active("") = False

                Me.Frame.GetController(Of GLCompensationVC).aMakeEditable_GLCompensation.Active("") = False
            End If
        End If

        ' The plain list allows no creation, deletion or cloning; a document is changed by
        ' reopening it with aMakeEditable.
        If Me.View.Id = "GLCompensation_ListView" Then
            Me.Frame.GetController(Of GLCompensationVC).aMakeEditable_GLCompensation.Active("") = True
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active("") = False
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active("") = False
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False

        End If

        ' The editable list keeps the framework's delete and adds a handler that rebuilds partner
        ' balances after it runs.
        If Me.View.Id = "GLCompensation_ListView_Editable" Then
            AddHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).DeleteAction.Executed, AddressOf GLCompensation_DeleteAction_Executed
        End If


        ' Like with no wildcard characters in the pattern matches only this one Id. In the
        ' embedded rows list of a compensation, link, new, delete and opening a row are off, so
        ' rows change only through this controller's actions.
        If Me.View.Id Like "GLHeader_GLRows_ListView_Compensation" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active("") = False
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active("") = False
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active("") = False
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active("") = False
            Dim __ListView As ListView = CType(Me.View, ListView)
            ' A nested list's collection source is a PropertyCollectionSource. Its
            ' MasterObjectChanged event reports the parent compensation to cs_MasterObjectChanged.
            Dim __cs As DevExpress.ExpressApp.PropertyCollectionSource = CType(__ListView.CollectionSource, DevExpress.ExpressApp.PropertyCollectionSource)
            AddHandler __cs.MasterObjectChanged, AddressOf cs_MasterObjectChanged

        End If
    End Sub
    ''' <summary>
    ''' Turns the switches from OnActivated back on, so the next view shown in this frame starts
    ''' from the default state.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If Me.View.Id = "GLCompensation_DetailView" Then
            Me.Frame.GetController(Of GLCompensationVC).aFinal_GLCompensation.Active("") = True
            Me.Frame.GetController(Of GLCompensationVC).aFinalAndNew_GLCompensation.Active("") = True
            Me.Frame.GetController(Of GLCompensationVC).aBackToRowEdit_GLCompensation.Active("") = True
            Me.Frame.GetController(Of GLCompensationVC).aToTable_GLCompensation.Active("") = True
            Me.Frame.GetController(Of GLCompensationVC).aToTableD_GLCompensation.Active("") = True
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active("") = True
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active("") = True


        End If
        ' aMakeEditable needs no reset here, because OnActivated sets it first on every
        ' activation.
        If Me.View.Id = "GLCompensation_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active("") = True
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active("") = True
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = True
        End If
        ' This must mirror the AddHandler in OnActivated. Otherwise each reactivation would add
        ' another handler, and ReconfigurePCI would run several times per delete.
        If Me.View.Id = "GLCompensation_ListView_Editable" Then
            RemoveHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).DeleteAction.Executed, AddressOf GLCompensation_DeleteAction_Executed
        End If
    End Sub
    ''' <summary>
    ''' Posts the entry buffer of the selected compensation as ledger rows. The transaction type
    ''' picks the accounts: credit types debit the liquid asset's account and credit the partner's
    ''' or chosen account, and debit types reverse this. The amounts go to the Credit/In or
    ''' Debit/Out fields, AddGLRows writes the row, and the total is recalculated and committed.
    ''' Partner balances are then rebuilt, the buffer is cleared and focus moves to the configured
    ''' item.
    ''' </summary>
    Private Sub aToTable_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTable_GLCompensation.Execute
        Dim __currObj As GLCompensation = TryCast(Me.View.SelectedObjects(0), GLCompensation)
        ' The compensation is also used through its GLHeader base type; both variables refer to
        ' the same object.
        Dim __GLHeader As GLHeader = __currObj
        Dim __GLRows As GLRows
        ' One new GUID per posting is passed to AddGLRows; aToTableD and aBackToRowEdit later
        ' gather rows by this value.
        Dim __GLRowGUID As Guid = Guid.NewGuid
        Dim __CashType As eCashType
        Dim __ObjSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        __GLRows = __ObjSpace.CreateObject(Of GLRows)()

        ' Partner transactions use eCashType.ePartner and take the partner's account from the
        ' customer's GL parameters for the execution year.
        If __currObj.row_TransactionType = eTransactionType.ePartnerCredit Or _
            __currObj.row_TransactionType = eTransactionType.ePartnerDebit Then
            __CashType = eCashType.ePartner
            ' For example, a receivable with ePartnerCredit debits the liquid asset account and
            ' credits the customer account fetched with eVATMode.eOut; ePartnerDebit swaps the
            ' two.
            If __currObj.row_PartnerType = ePartnerType.eReceivables Then
                If __currObj.row_TransactionType = eTransactionType.ePartnerCredit Then
                    __GLHeader.row_DebitChartOfAccounts = __currObj.LiquidAssets_Main.GetChartOfAccounts(__currObj.DateExecution.Year, 0)
                    __GLHeader.row_CreditChartOfAccounts = __currObj.row_Customer.CustomersGLParameters.GetChartOfAccounts(__currObj.DateExecution.Year, eVATMode.eOut)
                ElseIf __currObj.row_TransactionType = eTransactionType.ePartnerDebit Then
                    __GLHeader.row_DebitChartOfAccounts = __currObj.row_Customer.CustomersGLParameters.GetChartOfAccounts(__currObj.DateExecution.Year, eVATMode.eOut)
                    __GLHeader.row_CreditChartOfAccounts = __currObj.LiquidAssets_Main.GetChartOfAccounts(__currObj.DateExecution.Year, 0)
                End If
            Else
                ' Every partner type other than eReceivables fetches the customer account with
                ' eVATMode.eIn.
                If __currObj.row_TransactionType = eTransactionType.ePartnerCredit Then
                    __GLHeader.row_DebitChartOfAccounts = __currObj.LiquidAssets_Main.GetChartOfAccounts(__currObj.DateExecution.Year, 0)
                    __GLHeader.row_CreditChartOfAccounts = __currObj.row_Customer.CustomersGLParameters.GetChartOfAccounts(__currObj.DateExecution.Year, eVATMode.eIn)
                ElseIf __currObj.row_TransactionType = eTransactionType.ePartnerDebit Then
                    __GLHeader.row_DebitChartOfAccounts = __currObj.row_Customer.CustomersGLParameters.GetChartOfAccounts(__currObj.DateExecution.Year, eVATMode.eIn)
                    __GLHeader.row_CreditChartOfAccounts = __currObj.LiquidAssets_Main.GetChartOfAccounts(__currObj.DateExecution.Year, 0)
                End If
            End If


        Else
            ' Non-partner entries use the account chosen directly in row_ChartOfAccounts; every
            ' type other than eNormalCredit is booked as a debit here.
            __CashType = eCashType.eNormal
            If __currObj.row_TransactionType = eTransactionType.eNormalCredit Then
                __GLHeader.row_DebitChartOfAccounts = __currObj.LiquidAssets_Main.GetChartOfAccounts(__currObj.DateExecution.Year, 0)
                __GLHeader.row_CreditChartOfAccounts = __currObj.row_ChartOfAccounts

            Else
                __GLHeader.row_DebitChartOfAccounts = __currObj.row_ChartOfAccounts
                __GLHeader.row_CreditChartOfAccounts = __currObj.LiquidAssets_Main.GetChartOfAccounts(__currObj.DateExecution.Year, 0)
            End If
        End If

        ' Credit types fill the Credit and In amounts, and debit types the Debit and Out amounts,
        ' each in HUF and DEV. A type not listed leaves all four at their defaults.
        Select Case __currObj.row_TransactionType
            Case eTransactionType.ePartnerCredit, eTransactionType.eNormalCredit
                __GLRows.CreditAmountHUF = __GLHeader.row_AmountHUF
                __GLRows.CreditAmountDEV = __GLHeader.row_AmountDEV
                __GLRows.InAmountHUF = __GLHeader.row_AmountHUF
                __GLRows.InAmountDEV = __GLHeader.row_AmountDEV
            Case eTransactionType.ePartnerDebit, eTransactionType.eNormalDebit
                __GLRows.DebitAmountHUF = __GLHeader.row_AmountHUF
                __GLRows.DebitAmountDEV = __GLHeader.row_AmountDEV
                __GLRows.OutAmountHUF = __GLHeader.row_AmountHUF
                __GLRows.OutAmountDEV = __GLHeader.row_AmountDEV
        End Select
        __GLRows.PartnerType = __currObj.row_PartnerType

        ' Passes the header, both accounts, the DEV and HUF amounts and the rest of the buffer,
        ' marked as a net row (eNettoRow), with the group GUID, transaction type, cash type and
        ' partner type.
        __GLRows.AddGLRows(__GLHeader, _
                                     __GLHeader.row_DebitChartOfAccounts, _
                                     __GLHeader.row_CreditChartOfAccounts, _
                                     __GLHeader.row_AmountDEV, _
                                     __GLHeader.row_AmountHUF, _
                                     __currObj.LiquidAssets_Main, _
                                     __GLHeader.row_Customer, _
                                     __GLHeader.row_DateVAT, _
                                     __GLHeader.row_VAT, _
                                     __GLHeader.row_NoteRows, _
                                     __GLHeader.row_UniqueObjects, _
                                     __GLHeader.row_Controlling, _
                                     __GLHeader.row_JobNumberObjects, _
                                     __GLHeader.row_CostPlace, _
                                     __GLHeader.row_CostHolder, _
                                     __GLHeader.row_ConnectInfo, eGLRowsTypeVAT.eNettoRow, __GLRowGUID, __currObj.row_TransactionType, __CashType, __currObj.row_PartnerType)
        ' The total is recalculated before the commit, so the stored header matches its new rows.
        __currObj.RecalculateTotal()
        __ObjSpace.CommitChanges()
        Select Case __currObj.row_TransactionType
            Case eTransactionType.ePartnerDebit, eTransactionType.ePartnerCredit


                ' Runs only after CommitChanges, because a UnitOfWork on the same data layer sees
                ' stored data rather than this object space's pending changes.
                Dim uow As New UnitOfWork(__ObjSpace.Session.DataLayer)
                GLFunctions.ReconfigurePCI(uow, __currObj.CustomersFrom, __GLRows.Customer, __GLRows.PartnerType, __GLRows.ConnectInfo)

        End Select
        ' The buffer is cleared after the commit, so these resets stay as pending changes that are
        ' ready for the next entry.
        __currObj.row_NoteRows = ""
        __currObj.row_AmountDEV = 0.0
        __currObj.row_AmountHUF = 0.0
        __currObj.row_PCIGroup = Nothing
        __currObj.row_Customer = Nothing
        __currObj.row_ConnectInfo = ""
        __currObj.row_ChartOfAccounts = Nothing
        Dim action As DevExpress.ExpressApp.Model.IModelAction
        ' Finds this action in the application model. If its extension names a FocusItem, that
        ' editor's control receives focus through a late-bound call, so entry continues there.
        For Each action In Application.Model.ActionDesign.Actions
            If action.Id = e.Action.Id Then
                Dim actionExtender As IModelActionExtender = TryCast(action, IModelActionExtender)
                If actionExtender IsNot Nothing AndAlso Not String.IsNullOrEmpty(actionExtender.FocusItem) Then
                    Dim dview As DevExpress.ExpressApp.DetailView = TryCast(Me.View, DevExpress.ExpressApp.DetailView)
                    Dim item As DevExpress.ExpressApp.Editors.ViewItem = dview.FindItem(actionExtender.FocusItem)
                    If item IsNot Nothing Then
                        Dim propertyEditor As Object = item.Control
                        propertyEditor.[Focus]()
                    End If
                End If
                Exit For
            End If
        Next action

        ' Refresh shows the new rows and the emptied buffer.
        Me.View.Refresh()
    End Sub

    ''' <summary>
    ''' Finalises the selected documents, which GLCompensation_Final commits itself, and then closes
    ''' the view.
    ''' </summary>
    Private Sub aFinal_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinal_GLCompensation.Execute
        GLCompensation_Final(e)
        Me.View.Close(False)

    End Sub
    ''' <summary>
    ''' Once the nested rows list has its parent, a locked compensation hides aToTable so that no
    ''' row can be posted into it.
    ''' </summary>
    Private Sub cs_MasterObjectChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim __currObj As GLCompensation
        Dim __cs As PropertyCollectionSource = CType(sender, PropertyCollectionSource)
        __currObj = TryCast(__cs.MasterObject, GLCompensation)
        If Not __currObj.IsEditable Then
            Me.Frame.GetController(Of GLCompensationVC).aToTable_GLCompensation.Active("") = False
        End If

    End Sub
    ''' <summary>
    ''' Reopens a finalised document. IsEditable is set and committed in the list's object space,
    ''' then the document is shown in a detail view on a new object space, where GetObject loads the
    ''' stored copy. OnActivated then keeps the editing actions on, unless the document is storno.
    ''' </summary>
    Private Sub aMakeEditable_GLCompensation_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aMakeEditable_GLCompensation.Execute
        Dim __ObjSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim __currObj As GLCompensation = TryCast(Me.View.SelectedObjects(0), GLCompensation)
        Dim __app As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

        If __currObj IsNot Nothing Then
            __currObj.IsEditable = True

            __ObjSpace.CommitChanges()
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(__app, "GLCompensation_DetailView", True, __app.GetObject(__currObj))
        End If

    End Sub
    ''' <summary>
    ''' Finalises as aFinal does, then shows a new GLCompensation from a new object space in the
    ''' same window, using the current detail view's model Id.
    ''' </summary>
    Private Sub aFinalAndNew_GLCompensation_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinalAndNew_GLCompensation.Execute
        GLCompensation_Final(e)
        Dim __app As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim __newobj As GLCompensation = __app.CreateObject(Of GLCompensation)()
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(__app, TryCast(Me.View.Model, IModelDetailView).Id, True, __newobj)
        e.ShowViewParameters.TargetWindow = TargetWindow.Current
    End Sub
    ''' <summary>
    ''' Handles each selected compensation in turn. It rejects one without rows, copies the main
    ''' liquid asset onto every row, sets IsEditable False and numbers the document once from the
    ''' liquid asset's NumberGeneratorIn. It then saves and commits, and rebuilds partner balances
    ''' row by row. Commits happen per document, so when a later document fails, the earlier ones
    ''' stay final.
    ''' </summary>
    Private Sub GLCompensation_Final(ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs)
        Dim __ObjSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim __currObjGLRows As GLRows
        Dim __currObjGLHeader As GLCompensation

        If Me.View.SelectedObjects.Count > 0 Then
            __currObjGLHeader = TryCast(e.SelectedObjects(0), GLCompensation)
            For Each __currObjGLHeader In e.SelectedObjects


                ' Rollback drops all pending changes of the object space before the exception
                ' stops the action; documents committed in earlier passes stay stored.
                If __currObjGLHeader.GLRows.Count <= 0 Then
                    __ObjSpace.Rollback()
                    Throw New Exception("*Nincs rögzített sor !")
                End If

                For Each __currObjGLRows In __currObjGLHeader.GLRows
                    __currObjGLRows.LiquidAssets = __currObjGLHeader.LiquidAssets_Main
                Next
                Dim aGLCompensationCurrencyName As NumberGenerator
                __currObjGLHeader.IsEditable = False
                ' A number is drawn only when the document has none, so a reopened document keeps
                ' its number when finalised again.
                If __currObjGLHeader.DocumentNumber Is Nothing Or __currObjGLHeader.DocumentNumber = "" Then
                    aGLCompensationCurrencyName = __currObjGLHeader.LiquidAssets_Main.NumberGeneratorIn
                    __currObjGLHeader.DocumentNumber = aGLCompensationCurrencyName.GetNewNumber(aGLCompensationCurrencyName, "", "").ToString
                End If
                __currObjGLHeader.Save()
                __ObjSpace.CommitChanges()
                ' Each row gets its own UnitOfWork and ReconfigurePCI call after the commit, with
                ' the customer source read from the row's own header.
                For Each __currObjGLRows In __currObjGLHeader.GLRows


                    Dim uow As New UnitOfWork(__ObjSpace.Session.DataLayer)
                    GLFunctions.ReconfigurePCI(uow, __currObjGLRows.GLHeader.CustomersFrom, __currObjGLRows.Customer, __currObjGLRows.PartnerType, __currObjGLRows.ConnectInfo)

                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Deletes the row group behind the row focused in the embedded GLRows list. Every row of the
    ''' compensation with the same GUID is collected into selection. Each one is deleted and
    ''' committed, followed by ReconfigurePCI with that row's partner data, and the header total is
    ''' recalculated at the end. A row with a rate-difference record attached stops the action with
    ''' an exception.
    ''' </summary>
    Private Sub aToTableD_GLCompensation_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTableD_GLCompensation.Execute

        Dim __ObjSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim __currGUID As Guid
        Dim __currObj As GLCompensation = TryCast(Me.View.SelectedObjects(0), GLCompensation)
        Dim __CurrListPropEditor As DevExpress.ExpressApp.Editors.ListPropertyEditor = CType(TryCast(Me.View, DetailView).FindItem("GLRows"), DevExpress.ExpressApp.Editors.ListPropertyEditor)
        Dim __currGLRows As GLRows = TryCast(__CurrListPropEditor.ListView.CurrentObject, GLRows)
        Dim __index As Long
        Dim __CustomersFrom As CustomersFrom
        Dim __Customers As Customers
        Dim __PartnerType As ePartnerType
        Dim __ConnectInfo As String
        If __currGLRows IsNot Nothing Then
            If __currGLRows.GLRowsRateDiff IsNot Nothing Then Throw New Exception("*Nem lehet a sort törölni mert van árfolyam elszámolás !")
            __currGUID = __currGLRows.GLRowsGUID
            selection.Clear()

            ' The loop reuses __currGLRows, so from here on it no longer means the focused row.
            For Each __currGLRows In __currObj.GLRows
                If __currGLRows.GLRowsGUID = __currGUID Then
                    selection.Add(__currGLRows)
                End If
            Next
            For __index = 0 To selection.Count - 1
                __currGLRows = TryCast(selection(__index), GLRows)
                ' Partner data is read before Delete, and only for payable or receivable rows.
                If __currGLRows.PartnerType = ePartnerType.ePayabels Or __currGLRows.PartnerType = ePartnerType.eReceivables Then
                    __CustomersFrom = __currObj.CustomersFrom
                    __Customers = __currGLRows.Customer
                    __ConnectInfo = __currGLRows.ConnectInfo
                    __PartnerType = __currGLRows.PartnerType
                End If
                __currGLRows.Delete()
                __ObjSpace.CommitChanges()
                Dim uow As New UnitOfWork(__ObjSpace.Session.DataLayer)
                GLFunctions.ReconfigurePCI(uow, __CustomersFrom, __Customers, __PartnerType, __ConnectInfo)
            Next

            ' The recalculated total is not committed here; it stays a pending change in the
            ' object space.
            __currObj.RecalculateTotal()
            Me.View.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Moves the focused row group back into the header's entry buffer for correction. The row_
    ''' fields are filled from the focused row, the amounts of every row with the same GUID are
    ''' summed into row_AmountDEV and row_AmountHUF, and those rows are then deleted one at a time.
    ''' As in aToTableD, each deletion is committed and followed by ReconfigurePCI.
    ''' </summary>
    Private Sub aBackToRowEdit_GLCompensation_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBackToRowEdit_GLCompensation.Execute
        Dim __ObjSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim __CurrobjGLCompensation As GLCompensation = TryCast(Me.View.SelectedObjects(0), GLCompensation)
        Dim __CurrListPropEditor As ListPropertyEditor = CType(TryCast(Me.View, DetailView).FindItem("GLRows"), ListPropertyEditor)

        Dim __currGLRows As GLRows = TryCast(__CurrListPropEditor.ListView.CurrentObject, GLRows)
        If __currGLRows IsNot Nothing Then
            If __currGLRows.GLRowsRateDiff IsNot Nothing Then Throw New Exception("*Nem lehet a sort törölni mert van árfolyam elszámolás !")
            ' The second currency starts as the header currency, found by short name in this
            ' object space.
            __CurrobjGLCompensation.row_CurrencyName2 = __ObjSpace.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", __CurrobjGLCompensation.CurrencyName.ShortName))
            ' Looks for the PCI group matching the row's customer source, customer, partner type
            ' and connection info. The True argument makes FindObject also search pending objects
            ' in the object space.
            Dim __PCIGroup As PCIGroup = __ObjSpace.FindObject(Of PCIGroup)(CriteriaOperator.Parse("CustomersFrom=? and Customers=? and PartnerType=? and ConnectInfo=? ", _
                                                                          __currGLRows.GLHeader.CustomersFrom, _
                                                                          __currGLRows.Customer, _
                                                                          __currGLRows.PartnerType, _
                                                                          __currGLRows.ConnectInfo) _
                                                                          , True)
            ' When a group exists, its account currency replaces the default; if no CurrencyName
            ' has that short name, the header currency is used again. For example, a group kept in
            ' EUR sets row_CurrencyName2 to EUR even when the header is in HUF.
            If __PCIGroup Is Nothing = False Then
                __CurrobjGLCompensation.row_PCIGroup = __PCIGroup
                __CurrobjGLCompensation.row_CurrencyName2 = __ObjSpace.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", __PCIGroup.CurrencyName_Account.ShortName))
                If __CurrobjGLCompensation.row_CurrencyName2 Is Nothing Then
                    __CurrobjGLCompensation.row_CurrencyName2 = __ObjSpace.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", __CurrobjGLCompensation.CurrencyName.ShortName))
                End If
            End If
            __CurrobjGLCompensation.row_Customer = __currGLRows.Customer
            __CurrobjGLCompensation.row_ConnectInfo = __currGLRows.ConnectInfo
            __CurrobjGLCompensation.CurrencyName = __currGLRows.GLHeader.CurrencyName
            __CurrobjGLCompensation.CurrencyRate = __currGLRows.GLHeader.CurrencyRate
            __CurrobjGLCompensation.row_NoteRows = __currGLRows.NoteRows
            __CurrobjGLCompensation.CurrencyRate = __currGLRows.GLHeader.CurrencyRate
            __CurrobjGLCompensation.row_PartnerType = __currGLRows.PartnerType
            __CurrobjGLCompensation.row_TransactionType = __currGLRows.TransactionType
            __CurrobjGLCompensation.row_CurrencyRate2 = __currGLRows.CurrencyRate2
            ' A positive InAmountHUF marks an incoming row, which supplies its credit account and
            ' InAmountDEV2; other rows supply the debit account and OutAmountDEV2. This mirrors
            ' aToTable, where credit types fill In and credit the chosen account.
            If __currGLRows.InAmountHUF > 0 Then
                __CurrobjGLCompensation.row_ChartOfAccounts = __currGLRows.CreditChartOfAccounts
                __CurrobjGLCompensation.row_AmountDEV2 = __currGLRows.InAmountDEV2
            Else
                __CurrobjGLCompensation.row_ChartOfAccounts = __currGLRows.DebitChartOfAccounts
                __CurrobjGLCompensation.row_AmountDEV2 = __currGLRows.OutAmountDEV2
            End If
            ' InTransaction evaluation includes pending changes, so the group is read as the
            ' object space sees it now. For example, two rows of 100 and 27 HUF in one group load
            ' 127 into row_AmountHUF.
            Dim __GLCOllection As New XPCollection(Of GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, __ObjSpace.Session, CriteriaOperator.Parse("GLRowsGUID=?", __currGLRows.GLRowsGUID))
            Dim __DEv, __HUF As Double
            __DEv = 0
            __HUF = 0
            ' The group is copied into selection so that it is deleted only after the collection
            ' has been fully read.
            selection.Clear()
            For Each __currGLRows In __GLCOllection
                __DEv += __currGLRows.AmountDEV
                __HUF += __currGLRows.AmountHUF
                selection.Add(__currGLRows)
            Next
            __CurrobjGLCompensation.row_AmountDEV = __DEv
            __CurrobjGLCompensation.row_AmountHUF = __HUF

            Dim __index As Integer
            For __index = 0 To selection.Count - 1
                __currGLRows = TryCast(selection(__index), GLRows)
                Dim __CustomersFrom As CustomersFrom
                Dim __Customers As Customers
                Dim __PartnerType As ePartnerType
                Dim __ConnectInfo As String
                If __currGLRows.PartnerType = ePartnerType.ePayabels Or __currGLRows.PartnerType = ePartnerType.eReceivables Then
                    __CustomersFrom = __CurrobjGLCompensation.CustomersFrom
                    __Customers = __currGLRows.Customer
                    __ConnectInfo = __currGLRows.ConnectInfo
                    __PartnerType = __currGLRows.PartnerType
                End If
                __currGLRows.Delete()
                __ObjSpace.CommitChanges()

                Dim uow As New UnitOfWork(__ObjSpace.Session.DataLayer)
                GLFunctions.ReconfigurePCI(uow, __CustomersFrom, __Customers, __PartnerType, __ConnectInfo)
            Next

        End If
        ' Refresh runs even when no row was focused.
        Me.View.Refresh()
    End Sub

    ''' <summary>
    ''' Prints the first selected compensation; exceptions raised while printing are caught here and
    ''' not passed on.
    ''' </summary>
    Private Sub aPrintCompensation_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPrintCompensation.Execute
        Try
            If e.SelectedObjects.Count > 0 Then
                Dim _currObj As GLCompensation = TryCast(e.SelectedObjects(0), GLCompensation)
                PrintCompensationDocument(_currObj, TryCast(Me.View.ObjectSpace, XPObjectSpace))
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Opens a preview of the report stored on the document's main liquid asset, filtered to the
    ''' rows whose GLHeader is this document. Nothing is shown when that liquid asset has no
    ''' ReportData.
    ''' </summary>
    Public Sub PrintCompensationDocument(ByVal _GLCompensation As GLCompensation, ByVal _ocur As XPObjectSpace)

        If _GLCompensation IsNot Nothing Then
            Dim __GLHeader As GLHeader = _GLCompensation
            Dim __currRepData As ReportData
            __currRepData = _GLCompensation.LiquidAssets_Main.ReportData
            If (__currRepData IsNot Nothing) Or (_GLCompensation Is Nothing) Then
                Me.Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController).ShowPreview(__currRepData, CriteriaOperator.Parse("GLHeader=?", __GLHeader), True)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Builds the popup for splitting the selected row. A GLRowsDivideH in a new object space
    ''' records the row's Oid. For payable or receivable rows, it also gets the customer (loaded
    ''' into the popup's space with GetObject) and the partner type, and the connection-dividing
    ''' detail view is used. When the selection is not a GLRows, e.View stays unset.
    ''' </summary>
    Private Sub aGLCompensationDivideRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aGLCompensationDivideRows.CustomizePopupWindowParams
        Dim objSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim __object As GLRowsDivideH = objSpace.CreateObject(Of GLRowsDivideH)()
        Dim __GLRows As GLRows = TryCast(Me.View.SelectedObjects(0), GLRows)
        If __GLRows IsNot Nothing Then
            If __GLRows.PartnerType = ePartnerType.ePayabels Or __GLRows.PartnerType = ePartnerType.eReceivables Then
                __object.GLRows_Oid = __GLRows.Oid
                __object.row_Customers = objSpace.GetObject(__GLRows.Customer)
                __object.row_PartnerType = __GLRows.PartnerType

                e.View = Application.CreateDetailView(objSpace, "GLRowsDivideH_DetailView_ConnectionDivide", False, __object)
            Else
                __object.GLRows_Oid = __GLRows.Oid
                e.View = Application.CreateDetailView(objSpace, "GLRowsDivideH_DetailView", False, __object)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Passes the row selected in this view and the GLRowsDivideH filled in the popup to
    ''' DivideRows, using this view's object space.
    ''' </summary>
    Private Sub aGLCompensationDivideRows_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aGLCompensationDivideRows.Execute
        Dim ObjSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim aDeliveryPlanDetailDivide As GLRowsDivideH = TryCast(e.PopupWindow.View.SelectedObjects(0), GLRowsDivideH)
        Dim __GLRowsSource As GLRows = TryCast(Me.View.SelectedObjects(0), GLRows)
        If __GLRowsSource IsNot Nothing Then
            __GLRowsSource.DivideRows(ObjSpace, __GLRowsSource, aDeliveryPlanDetailDivide, True)
        End If
    End Sub

    ''' <summary>
    ''' Calls Reconfigure_RateDiff for every selected compensation whose currency short name is not
    ''' HUF. A single commit at the end stores the result for all of them.
    ''' </summary>
    Private Sub aGenerateGLCompensationRateDiff_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateGLCompensationRateDiff.Execute
        Dim __ObjSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim __GLCompensation As GLCompensation = TryCast(e.SelectedObjects(0), GLCompensation)
        For Each __GLCompensation In e.SelectedObjects
            If __GLCompensation.CurrencyName.ShortName <> "HUF" Then
                __GLCompensation.Reconfigure_RateDiff(__ObjSpace, __GLCompensation)
            End If
        Next
        __ObjSpace.CommitChanges()
        Me.View.Refresh()
    End Sub

    ''' <summary>
    ''' Runs after the framework's delete in the editable list. For each deleted compensation it
    ''' reads the rows whose partner type is not eNotSet and rebuilds partner balances for them,
    ''' with every call sharing one UnitOfWork.
    ''' </summary>
    Private Sub GLCompensation_DeleteAction_Executed(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.ActionBaseEventArgs)
        Dim __ObjSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim uow As New UnitOfWork(__ObjSpace.Session.DataLayer)
        Dim __currGLHeader As GLCompensation
        Dim __currGLRows As GLRows
        Dim __colGLRows As XPCollection(Of GLRows)

        For Each __currGLHeader In TryCast(e, SimpleActionExecuteEventArgs).SelectedObjects
            ' The final True argument also selects objects marked as deleted, so the rows of a
            ' header removed by the delete just executed are still found.
            __colGLRows = New XPCollection(Of GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, __ObjSpace.Session, CriteriaOperator.Parse("PartnerType<>'eNotSet' and GLHeader.Oid=?", __currGLHeader.Oid), True)
            For Each __currGLRows In __colGLRows
                GLFunctions.ReconfigurePCI(uow, __currGLHeader.CustomersFrom, __currGLRows.Customer, __currGLRows.PartnerType, __currGLRows.ConnectInfo)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Offers, in a new object space, the PCI groups this document can settle. They must share the
    ''' main liquid asset's account currency, the buffer's partner type and the header's customer
    ''' source. They must also have a nonzero balance, in HUF when the liquid asset is in HUF and in
    ''' DEV otherwise. The keyed criteria are set between BeginUpdateCriteria and EndUpdateCriteria,
    ''' so they are applied together.
    ''' </summary>
    Private Sub aImportPCIGroupCompensation_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aImportPCIGroupCompensation.CustomizePopupWindowParams
        Dim __ObjSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim __masterOS As XPObjectSpace = CType(Me.View.ObjectSpace, XPObjectSpace)
        Dim __currObj As GLCompensation = TryCast(Me.View.SelectedObjects(0), GLCompensation)
        Dim __CollectionSource As New CollectionSource(__ObjSpace, GetType(PCIGroup))
        If __currObj IsNot Nothing Then

            __CollectionSource.Criteria.Clear()
            __CollectionSource.BeginUpdateCriteria()
            __CollectionSource.Criteria("1") = DevExpress.Data.Filtering.CriteriaOperator.Parse("CurrencyName_Account.ShortName=?", __currObj.LiquidAssets_Main.CurrencyName.ShortName)
            __CollectionSource.Criteria("2") = DevExpress.Data.Filtering.CriteriaOperator.Parse("PartnerType=?", __currObj.row_PartnerType)
            __CollectionSource.Criteria("3") = DevExpress.Data.Filtering.CriteriaOperator.Parse("CustomersFrom.Oid=?", __currObj.CustomersFrom.Oid)
            If __currObj.LiquidAssets_Main.CurrencyName.ShortName = "HUF" Then
                __CollectionSource.Criteria("4") = DevExpress.Data.Filtering.CriteriaOperator.Parse("BallanceHUF<>0")
            Else
                __CollectionSource.Criteria("4") = DevExpress.Data.Filtering.CriteriaOperator.Parse("BallanceDEV<>0")
            End If

            __CollectionSource.EndUpdateCriteria()
            e.View = Application.CreateListView("PCIGroup_ListView_Find", __CollectionSource, True)
        End If
    End Sub

    ''' <summary>
    ''' Turns each PCI group chosen in the popup into a partner row of the compensation. GetObject
    ''' loads the group into this view's object space, the sign of the balance decides the side, and
    ''' AddGLRows writes the row under a new GUID. Each group is then committed on its own and
    ''' followed by ReconfigurePCI.
    ''' </summary>
    Private Sub aImportPCIGroupCompensation_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aImportPCIGroupCompensation.Execute
        Dim __ObjMasterSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim __SelectedPCIGroup As PCIGroup
        Dim __spcinew As PCIGroup
        Dim __currObjGLCompensation As GLCompensation = TryCast(Me.View.SelectedObjects(0), GLCompensation)
        Dim __currObjGLHeader As GLHeader = __currObjGLCompensation

        If __currObjGLCompensation Is Nothing Then Exit Sub
        Dim __currObjGLRow As GLRows
        Dim __GLRowGUID As Guid

        Dim __CashType As eCashType
        Dim __chartofaccount_debit As ChartOfAccounts
        Dim __chartofaccount_credit As ChartOfAccounts
        Dim __TransactionType As eTransactionType
        For Each __SelectedPCIGroup In e.PopupWindow.View.SelectedObjects
            __spcinew = __ObjMasterSpace.GetObject(__SelectedPCIGroup)
            __currObjGLRow = __ObjMasterSpace.CreateObject(Of GLRows)()
            __GLRowGUID = Guid.NewGuid
            __CashType = eCashType.ePartner
            ' For receivables, a positive HUF or DEV balance becomes ePartnerCredit, which debits
            ' the liquid asset and credits the customer's eOut account. Any other balance becomes
            ' ePartnerDebit with the accounts swapped and positive Out amounts. For example,
            ' BallanceHUF -500 gives DebitAmountHUF -500 and OutAmountHUF 500.
            If __spcinew.PartnerType = ePartnerType.eReceivables Then

                If __spcinew.BallanceHUF > 0 Or __spcinew.BallanceDEV > 0 Then
                    __chartofaccount_debit = __currObjGLCompensation.LiquidAssets_Main.GetChartOfAccounts(__currObjGLCompensation.DateExecution.Year, 0)
                    __chartofaccount_credit = __spcinew.Customers.CustomersGLParameters.GetChartOfAccounts(__currObjGLCompensation.DateExecution.Year, eVATMode.eOut)
                    __TransactionType = eTransactionType.ePartnerCredit
                    __currObjGLRow.CreditAmountHUF = __spcinew.BallanceHUF
                    __currObjGLRow.CreditAmountDEV = __spcinew.BallanceDEV
                    __currObjGLRow.DebitAmountHUF = 0
                    __currObjGLRow.DebitAmountDEV = 0
                    __currObjGLRow.InAmountHUF = __spcinew.BallanceHUF
                    __currObjGLRow.InAmountDEV = __spcinew.BallanceDEV

                Else
                    __chartofaccount_credit = __currObjGLCompensation.LiquidAssets_Main.GetChartOfAccounts(__currObjGLCompensation.DateExecution.Year, 0)
                    __chartofaccount_debit = __spcinew.Customers.CustomersGLParameters.GetChartOfAccounts(__currObjGLCompensation.DateExecution.Year, eVATMode.eOut)
                    __TransactionType = eTransactionType.ePartnerDebit
                    __currObjGLRow.DebitAmountHUF = __spcinew.BallanceHUF
                    __currObjGLRow.DebitAmountDEV = __spcinew.BallanceDEV
                    __currObjGLRow.CreditAmountHUF = 0
                    __currObjGLRow.CreditAmountDEV = 0
                    __currObjGLRow.OutAmountHUF = Math.Abs(__spcinew.BallanceHUF)
                    __currObjGLRow.OutAmountDEV = Math.Abs(__spcinew.BallanceDEV)
                End If
            Else
                ' Other partner types mirror this with eVATMode.eIn and the year of the group's
                ' DateExecution_Account. A positive balance becomes ePartnerDebit; any other
                ' balance becomes ePartnerCredit with positive In amounts.
                If __spcinew.BallanceHUF > 0 Or __spcinew.BallanceDEV > 0 Then
                    __chartofaccount_debit = __spcinew.Customers.CustomersGLParameters.GetChartOfAccounts(__spcinew.DateExecution_Account.Year, eVATMode.eIn)
                    __chartofaccount_credit = __currObjGLCompensation.LiquidAssets_Main.GetChartOfAccounts(__currObjGLCompensation.DateExecution.Year, 0)
                    __TransactionType = eTransactionType.ePartnerDebit
                    __currObjGLRow.DebitAmountHUF = __spcinew.BallanceHUF
                    __currObjGLRow.DebitAmountDEV = __spcinew.BallanceDEV
                    __currObjGLRow.CreditAmountDEV = 0
                    __currObjGLRow.CreditAmountDEV = 0
                    __currObjGLRow.OutAmountHUF = __spcinew.BallanceHUF
                    __currObjGLRow.OutAmountDEV = __spcinew.BallanceDEV
                Else
                    __chartofaccount_credit = __spcinew.Customers.CustomersGLParameters.GetChartOfAccounts(__spcinew.DateExecution_Account.Year, eVATMode.eIn)
                    __chartofaccount_debit = __currObjGLCompensation.LiquidAssets_Main.GetChartOfAccounts(__currObjGLCompensation.DateExecution.Year, 0)

                    __TransactionType = eTransactionType.ePartnerCredit
                    __currObjGLRow.CreditAmountHUF = __spcinew.BallanceHUF
                    __currObjGLRow.CreditAmountDEV = __spcinew.BallanceDEV
                    __currObjGLRow.DebitAmountHUF = 0
                    __currObjGLRow.DebitAmountDEV = 0
                    __currObjGLRow.InAmountHUF = Math.Abs(__spcinew.BallanceHUF)
                    __currObjGLRow.InAmountDEV = Math.Abs(__spcinew.BallanceDEV)
                End If
            End If

            __currObjGLRow.PartnerType = __spcinew.PartnerType

            ' AddGLRows receives absolute amounts, and the customer and connection info come from
            ' the PCI group rather than from the buffer.
            __currObjGLRow.AddGLRows(__currObjGLHeader, __chartofaccount_debit, __chartofaccount_credit, Math.Abs(__spcinew.BallanceDEV), Math.Abs(__spcinew.BallanceHUF), __currObjGLCompensation.LiquidAssets_Main, __spcinew.Customers, __currObjGLHeader.row_DateVAT, __currObjGLHeader.row_VAT, __currObjGLHeader.row_NoteRows, __currObjGLHeader.row_UniqueObjects, __currObjGLHeader.row_Controlling, __currObjGLHeader.row_JobNumberObjects, __currObjGLHeader.row_CostPlace, __currObjGLHeader.row_CostHolder, __spcinew.ConnectInfo, eGLRowsTypeVAT.eNettoRow, __GLRowGUID, __TransactionType, __CashType, __spcinew.PartnerType)
            ' The total and both balance methods run before every commit, so each imported group
            ' is stored in a separate commit.
            __currObjGLCompensation.RecalculateTotal()
            __currObjGLCompensation.GetBallanceDEV(__currObjGLCompensation.row_LiquidAssets, __currObjGLCompensation.DateExecution)
            __currObjGLCompensation.GetBallanceHUF(__currObjGLCompensation.row_LiquidAssets, __currObjGLCompensation.DateExecution)
            __ObjMasterSpace.CommitChanges()


            Dim uow As New UnitOfWork(__ObjMasterSpace.Session.DataLayer)
            GLFunctions.ReconfigurePCI(uow, __currObjGLCompensation.CustomersFrom, __currObjGLRow.Customer, __currObjGLRow.PartnerType, __currObjGLRow.ConnectInfo)
        Next
    End Sub
End Class
