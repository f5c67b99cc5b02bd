' Adds popup actions for contract rows: picking earlier descriptions or short names, bulk-editing
' selected rows, and linking a row to an invoice row. OnActivated decides which actions a view
' shows, based on its view Id. Each action works in two steps. CustomizePopupWindowParams builds
' the popup view in a fresh object space. Execute then writes the user's choice back into the
' current view's object space, where the edited rows live. The bulk edit locks every selected row
' through LockingModule before it changes anything, and releases the locks afterwards.
Imports System
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Validation
Imports System.Windows.Forms
Imports AlroNix.Module.Utils
Imports System.Data.SqlClient
Imports System.Linq.Expressions
Imports System.ServiceModel
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Xpo.DB
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Updating
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraBars
Imports RKLib.ExportData
Imports DevExpress.Office.Utils
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils.Frames
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Model.NodeGenerators
Imports DevExpress.Web.Internal

Partial Public Class ContractRowsVC
    Inherits ViewController

    Public Event InitWork(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()

    ''' <summary>
    ''' RegisterActions(components) registers the actions created by InitializeComponent with this
    ''' controller, which lets the Handles clauses below receive their events.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Every action shares the same Active key "", so each SetItemValue call overrides the one
    ''' before it. Example: in ContractRows_DetailView the description and short-name changers end
    ''' up on, and the modify and connect actions stay off.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' All four actions are switched off first, so a view matching neither Id below shows none
        ' of them.
        Frame.GetController(Of ContractRowsVC).aDescriptionChanger_ContractRows.Active.SetItemValue("", False)
        Frame.GetController(Of ContractRowsVC).aShortNameChanger_ContractRows.Active.SetItemValue("", False)
        Frame.GetController(Of ContractRowsVC).aModifyContractRowsData.Active.SetItemValue("", False)
        Frame.GetController(Of ContractRowsVC).aConnectContractRowToInvoiceRow.Active.SetItemValue("", False)
        If View.Id = "ContractRows_DetailView" Then
            Frame.GetController(Of ContractRowsVC).aDescriptionChanger_ContractRows.Active.SetItemValue("", True)
            Frame.GetController(Of ContractRowsVC).aShortNameChanger_ContractRows.Active.SetItemValue("", True)
        End If
        ' These four invoice-related list views get the bulk-modify and connect-to-invoice-row
        ' actions.
        If View.Id = "ContractRows_ListView_Invoice_Not_MileStone" Or View.Id = "ContractRows_ListView_Invoice_MileStone" Or View.Id = "ContractRows_ListView_Invoice_CustomRate" Or View.Id = "ContractRows_ListView_Invoice_Advance" Then
            Frame.GetController(Of ContractRowsVC).aModifyContractRowsData.Active.SetItemValue("", True)
            Frame.GetController(Of ContractRowsVC).aConnectContractRowToInvoiceRow.Active.SetItemValue("", True)
        End If
    End Sub
    ''' <summary>
    ''' Clears the same Active key for the description, short-name and modify actions when the view
    ''' closes.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        Frame.GetController(Of ContractRowsVC).aDescriptionChanger_ContractRows.Active.SetItemValue("", False)
        Frame.GetController(Of ContractRowsVC).aShortNameChanger_ContractRows.Active.SetItemValue("", False)
        Frame.GetController(Of ContractRowsVC).aModifyContractRowsData.Active.SetItemValue("", False)
    End Sub
    ''' <summary>
    ''' Builds a popup list with one entry for each distinct non-null Description among contract
    ''' rows. The popup objects are created in a new object space, so the view's own object space is
    ''' left untouched.
    ''' </summary>
    Private Sub aDescriptionChanger_ContractRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aDescriptionChanger_ContractRows.CustomizePopupWindowParams
        Dim ObjectSpace As XPObjectSpace
        Dim View As XPObjectSpace
        Dim _Contracts As ContractRows
        Dim _ObjectSpace As XPObjectSpace
        Dim _InvoiceHeader_Description As InvoiceHeader_DescriptionChanger_PopUp
        Dim _CollectionSource As CollectionSource
        Dim _Contractss As XPQuery(Of ContractRows)
        ObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        View = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        _CollectionSource = New CollectionSource(ObjectSpace, GetType(InvoiceHeader_DescriptionChanger_PopUp))
        ' The query runs against the current view's session, so it reads the same data the view
        ' works with.
        _Contractss = New XPQuery(Of ContractRows)(View.Session)
        ' Grouping by Description removes duplicates. Example: three rows described "A" and one
        ' described "B" give two popup entries.
        Dim Vege = (From _ContractRows In _Contractss Where _ContractRows.Description IsNot Nothing Group By Description = _ContractRows.Description Into g = Group Select New With {Description})
        For Each Veges In Vege
            _InvoiceHeader_Description = ObjectSpace.CreateObject(Of InvoiceHeader_DescriptionChanger_PopUp)()
            _InvoiceHeader_Description.Description = Veges.Description
            _CollectionSource.Add(_InvoiceHeader_Description)
        Next
        ' The last argument, False, means the list view is not created as a root view. It opens in
        ' the popup window and is not a standalone view.
        e.View = Application.CreateListView("InvoiceHeader_DescriptionChanger_PopUp_ListView", _CollectionSource, False)
    End Sub
    ''' <summary>
    ''' Appends each selected popup description to the first selected contract row, separated by a
    ''' line break. Example: an empty Description with "X" and "Y" picked becomes "X", then "X" +
    ''' CrLf + "Y". Nothing is committed here; the change stays in the view's object space until it
    ''' is saved. At least one row must be selected in the view.
    ''' </summary>
    Private Sub aDescriptionChanger_ContractRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aDescriptionChanger_ContractRows.Execute
        Dim ObjectSpace As XPObjectSpace
        Dim _ContractRows As ContractRows
        ObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        _ContractRows = TryCast(View.SelectedObjects(0), ContractRows)
        For Each obj As Object In e.PopupWindow.View.SelectedObjects
            If _ContractRows.Description Is Nothing Then
                _ContractRows.Description = TryCast(obj, InvoiceHeader_DescriptionChanger_PopUp).Description
            Else
                _ContractRows.Description &= vbCrLf & TryCast(obj, InvoiceHeader_DescriptionChanger_PopUp).Description
            End If
        Next
    End Sub
    ''' <summary>
    ''' Works like the description popup, but gathers distinct non-null ShortName values. It reuses
    ''' the description popup class and stores each short name in its Description property.
    ''' </summary>
    Private Sub aShortNameChanger_ContractRows_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aShortNameChanger_ContractRows.CustomizePopupWindowParams
        Dim ObjectSpace As XPObjectSpace
        Dim View As XPObjectSpace
        Dim _Contracts As ContractRows
        Dim _ObjectSpace As XPObjectSpace
        Dim _InvoiceHeader_Description As InvoiceHeader_DescriptionChanger_PopUp
        Dim _CollectionSource As CollectionSource
        Dim _Contractss As XPQuery(Of ContractRows)
        ObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        View = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        _CollectionSource = New CollectionSource(ObjectSpace, GetType(InvoiceHeader_DescriptionChanger_PopUp))
        _Contractss = New XPQuery(Of ContractRows)(View.Session)
        For Each _Contractss_ShortName In (From _ContractRowsShortName In _Contractss Where _ContractRowsShortName.ShortName IsNot Nothing Group By ShortName = _ContractRowsShortName.ShortName Into g = Group Select New With {ShortName})
            _InvoiceHeader_Description = ObjectSpace.CreateObject(Of InvoiceHeader_DescriptionChanger_PopUp)()
            _InvoiceHeader_Description.Description = _Contractss_ShortName.ShortName
            _CollectionSource.Add(_InvoiceHeader_Description)
        Next
        e.View = Application.CreateListView("InvoiceHeader_DescriptionChanger_PopUp_ListView", _CollectionSource, False)
    End Sub

    ''' <summary>
    ''' Short names picked in the popup are joined with a single space. Example: an empty ShortName
    ''' with "A" and "B" picked becomes "A B". The result is not committed here.
    ''' </summary>
    Private Sub aShortNameChanger_ContractRows_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aShortNameChanger_ContractRows.Execute
        Dim ObjectSpace As XPObjectSpace
        Dim _ContractRows As ContractRows
        ObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        _ContractRows = TryCast(View.SelectedObjects(0), ContractRows)
        For Each obj As Object In e.PopupWindow.View.SelectedObjects
            If _ContractRows.ShortName Is Nothing Then
                _ContractRows.ShortName = TryCast(obj, InvoiceHeader_DescriptionChanger_PopUp).Description
            Else
                _ContractRows.ShortName &= " " & TryCast(obj, InvoiceHeader_DescriptionChanger_PopUp).Description
            End If
        Next
    End Sub
    ''' <summary>
    ''' Shows a detail view for a new ContractRowsModifyData object in its own object space. The
    ''' user enters values there and ticks an Is* flag for each field to change.
    ''' </summary>
    Private Sub aModifyContractRowsData_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aModifyContractRowsData.CustomizePopupWindowParams
        Dim ObjectSpace As XPObjectSpace
        Dim _ModifyContractRowsData As ContractRowsModifyData
        ObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        _ModifyContractRowsData = ObjectSpace.CreateObject(Of ContractRowsModifyData)()
        e.View = Application.CreateDetailView(ObjectSpace, "ContractRowsModifyData_DetailView", False, _ModifyContractRowsData)
    End Sub
    ''' <summary>
    ''' Bulk edit with all-or-nothing behaviour. It first tries to lock every selected row. If any
    ''' lock fails, no row is changed and the locked rows are reported. If every lock succeeds, only
    ''' the flagged fields are copied to each row and one commit saves them. The Finally block
    ''' releases the lock for each selected row.
    ''' </summary>
    Private Sub aModifyContractRowsData_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aModifyContractRowsData.Execute
        Dim ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _ModifyContractRowsData As ContractRowsModifyData = CType(e.PopupWindow.View.SelectedObjects(0), ContractRowsModifyData)

        'Ebben a ArrayList-ben adjuk át a zárolt objektumokat.
        Dim LockingObjectsMsg As New ArrayList
        ' Lock records go through this separate unit of work on the same data layer, not through
        ' the view's object space.
        Dim UnitOfWork_ As New UnitOfWork(ObjectSpace.Session.DataLayer)
        ' The current user is loaded into the view's object space, and is passed to each lock and
        ' unlock call.
        Dim CurrentUser As User = ObjectSpace.GetObject(TryCast(SecuritySystem.CurrentUser, User))
        Try 'Try 1

            Try 'Try 2
                For Each _SelectedContractRows As ContractRows In e.SelectedObjects
                    ' A False result means the row could not be locked. The row is collected for
                    ' the report instead of stopping the loop, so every selected row is checked.
                    If LockingModule.LockObject(UnitOfWork_, GetType(ContractRows), _SelectedContractRows.Oid.ToString, CurrentUser) = False Then
                        ' Lockingobject-et kell keresnem, amit a concurrencyleket okozó? Xpobject-et zároltam.
                        Dim _LockingObject = ObjectSpace.FindObject(Of LockingObject)(CriteriaOperator.Parse("TableName=?", GetType(ContractRows).Name & "-" & _SelectedContractRows.Oid.ToString))
                        LockingObjectsMsg.Add(_SelectedContractRows)
                    End If
                Next
                ' Changes are applied only when all selected rows were locked successfully.
                If LockingObjectsMsg.Count = 0 Then
                    For Each obj As ContractRows In e.SelectedObjects
                        If _ModifyContractRowsData.IsDateExecution Then
                            obj.DateExecution = _ModifyContractRowsData.DateExecution
                        End If
                        If _ModifyContractRowsData.IsPaymentOption Then
                            ' The popup object belongs to another object space. Reference values
                            ' are therefore reloaded by Oid into the view's object space before
                            ' they are assigned, and the same is done for VAT, JobNumberObjects,
                            ' UniqueObjects, Controlling and CostHolder below.
                            obj.PaymentOption = ObjectSpace.GetObjectByKey(Of PaymentOption)(_ModifyContractRowsData.PaymentOption.Oid)
                        End If
                        If _ModifyContractRowsData.IsNettoPriceHUF Then
                            obj.NettoPriceHUF = _ModifyContractRowsData.NettoPriceHUF
                        End If
                        If _ModifyContractRowsData.IsNettoPriceDEV Then
                            obj.NettoPriceDEV = _ModifyContractRowsData.NettoPriceDEV
                        End If
                        If _ModifyContractRowsData.IsDescription Then
                            obj.Description = _ModifyContractRowsData.Description
                        End If
                        If _ModifyContractRowsData.IsShortName Then
                            obj.ShortName = _ModifyContractRowsData.ShortName
                        End If
                        If _ModifyContractRowsData.IsInvoicePeriod Then
                            obj.InvoicePeriod = _ModifyContractRowsData.InvoicePeriod
                        End If
                        If _ModifyContractRowsData.IsVAT Then
                            obj.VAT = ObjectSpace.GetObjectByKey(Of VAT)(_ModifyContractRowsData.VAT.Oid)
                        End If
                        If _ModifyContractRowsData.IsJobNumberObjects Then
                            obj.JobNumberObjects = ObjectSpace.GetObjectByKey(Of JobNumberObjects)(_ModifyContractRowsData.JobNumberObjects.Oid)
                        End If
                        If _ModifyContractRowsData.IsUniqueObjects Then
                            obj.UniqueObjects = ObjectSpace.GetObjectByKey(Of UniqueObjects)(_ModifyContractRowsData.UniqueObjects.Oid)
                        End If
                        If _ModifyContractRowsData.IsControlling Then
                            obj.Controlling = ObjectSpace.GetObjectByKey(Of Controlling)(_ModifyContractRowsData.Controlling.Oid)
                        End If
                        If _ModifyContractRowsData.IsCostHolder Then
                            obj.CostHolder = ObjectSpace.GetObjectByKey(Of CostHolder)(_ModifyContractRowsData.CostHolder.Oid)
                        End If
                    Next
                    ' One commit saves the changes to all rows together.
                    ObjectSpace.CommitChanges()
                End If
                ' The list is refreshed only when the refresh action is enabled, so the view shows
                ' the committed values.
                If Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then
                    Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
                End If

            Catch ex As Exception
                ' Rolling back discards any partial field changes in the view's object space
                ' before the error message appears.
                ObjectSpace.Rollback()
                MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
            End Try 'Try 2

        Finally
            ' Runs even after an exception. It lists each locked row by its contract's document
            ' number and its short name, then says the bulk change was not carried out.
            If LockingObjectsMsg.Count > 0 Then
                Dim LockingObjects As String = "Objektum(ok) zárolva van(nak) :" & vbNewLine & vbNewLine
                For Each _ContractRowLockingObject As ContractRows In LockingObjectsMsg
                    LockingObjects &= _ContractRowLockingObject.Contracts.DocumentNumber.ToString & " " & _ContractRowLockingObject.ShortName & vbNewLine
                Next
                LockingObjects &= vbNewLine & "Ezért a csoportos módosítás nem lett végrehajtva!"
                MsgBox(String.Format(LockingObjects), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain"))
            End If
            ' Release requests go through the same unit of work and user that were used for
            ' locking.
            For Each _SelectedContractRows1 As Object In e.SelectedObjects
                LockingModule.UnLockObject(UnitOfWork_, GetType(ContractRows), _SelectedContractRows1.Oid.ToString, CurrentUser)
            Next
        End Try 'Try 1

    End Sub
    ''' <summary>
    ''' Offers only invoice rows that are not yet linked to a contract row. Their invoice header
    ''' must have the same CustomersFrom and Customers as the selected row's contract, and must not
    ''' be editable, storno or proforma. Wrapping the criteria in Begin/EndUpdateCriteria applies
    ''' the filter once.
    ''' </summary>
    Private Sub aConnectContractRowToInvoiceRow_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aConnectContractRowToInvoiceRow.CustomizePopupWindowParams
        Dim ObjectSpace As XPObjectSpace
        Dim _Contracts As ContractRows
        Dim _CollectionSource As CollectionSource
        ObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        _Contracts = TryCast(View.SelectedObjects(0), ContractRows)
        _CollectionSource = New CollectionSource(ObjectSpace, GetType(InvoiceRows))
        _CollectionSource.BeginUpdateCriteria()
        ' The first selected row's contract supplies both customer Oids. The selection and its
        ' Contracts, CustomersFrom and Customers references must all be non-null.
        _CollectionSource.Criteria.Add("Criteria", CriteriaOperator.Parse("isnull(ContractRows)=True and InvoiceHeader.CustomersFrom.Oid=? and InvoiceHeader.Customers.Oid=? and InvoiceHeader.IsEditable=False and InvoiceHeader.IsStorno=False and InvoiceHeader.IsProforma=False", _Contracts.Contracts.CustomersFrom.Oid, _Contracts.Contracts.Customers.Oid))
        _CollectionSource.EndUpdateCriteria()
        e.View = Application.CreateListView("InvoiceRows_ListView_ContractRows", _CollectionSource, False)
    End Sub
    ''' <summary>
    ''' Links the first selected contract row and the first picked invoice row in both directions,
    ''' then commits. If nothing was picked, nothing changes.
    ''' </summary>
    Private Sub aConnectContractRowToInvoiceRow_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aConnectContractRowToInvoiceRow.Execute
        Dim ObjectSpace As XPObjectSpace
        Dim _InvoiceRows As InvoiceRows
        Dim _ContractRows As ContractRows
        ObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        _ContractRows = TryCast(View.SelectedObjects(0), ContractRows)
        ' The picked invoice row is loaded into the view's object space, so both objects are
        ' committed together.
        _InvoiceRows = ObjectSpace.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), InvoiceRows))
        If _InvoiceRows IsNot Nothing Then
            ' Persistence validation is switched off only for this commit, so validation rules
            ' cannot block saving the link.
            Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
            Try
                _InvoiceRows.ContractRows = _ContractRows
                _ContractRows.InvoiceRows = _InvoiceRows
                ObjectSpace.CommitChanges()
            Finally
                ' Validation is switched back on in Finally, so it is restored even if the commit
                ' throws.
                Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
            End Try
        End If
    End Sub
    Private Sub aSyncImmovables_Execute(sender As Object, e As SimpleActionExecuteEventArgs)

    End Sub
End Class
