' Handles the general-ledger report screens: in the report detail view it copies the nested rows
' list view's id onto the report before any save, and in the report-rows list views it listens for
' pivot cell clicks. A click on a pivot value cell turns the row and column field values under
' that cell into a filter string kept in _Criteria. The pivot-detail actions later combine that
' string with the owning report's Oid and open a separate list view filtered by both. Other
' actions work on the first selected row: they open registry, attachment and partner views through
' shared helpers, split a source GL row, or bulk-assign controlling, cost and account fields to
' the selected rows and the source records behind them. The popup actions run in two steps:
' CustomizePopupWindowParams builds a parameter object in a new object space, and Execute reads
' that object back from the popup view.
Imports DevExpress.Utils, DevExpress.XtraEditors, DevExpress.XtraTreeList
Imports DevExpress.ExpressApp, DevExpress.ExpressApp.Actions, DevExpress.ExpressApp.Editors, DevExpress.ExpressApp.DC
Imports DevExpress.Xpo,
    DevExpress.Data.Filtering,
    DevExpress.Persistent.Base,
    DevExpress.Persistent.BaseImpl,
    DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.PivotGrid.Win
Imports DevExpress.ExpressApp.PivotGrid
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraPivotGrid.Data
Imports DevExpress.ExpressApp.Win.Editors
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Win
Imports DevExpress.XtraGrid
Imports System.Linq
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule

Partial Public Class GLReportRowsVC
#Region "Declarations"
    ''' <summary>
    ''' Holds the pivot editor of the current rows list view. It is set only when that view's editor
    ''' is a PivotGridListEditor.
    ''' </summary>
    Private _PivotGridListEditor As PivotGridListEditor
    ''' <summary>
    ''' Holds the pivot control whose CellClick is hooked in ListView_ControlsCreated and unhooked
    ''' in OnDeactivated. The click handler also reads field values from it for the clicked row and
    ''' column.
    ''' </summary>
    Private _PivotGrdidControl As PivotGridControl
    Private _GridListEditor As GridListEditor
    Private _GridControl As GridControl
    ''' <summary>
    ''' Holds the filter text built by the last qualifying pivot cell click and read by the three
    ''' pivot-detail actions. While it is empty, those actions open no view.
    ''' </summary>
    Private _Criteria As String = ""
    ''' <summary>
    ''' Shows progress during the bulk parameter change: one Initwork before the loop, one DoWork
    ''' per selected row, and FinalWork after the last commit.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass
    ''' <summary>
    ''' Holds the Oid of the owning GLReport. It is taken from the selected object in the detail
    ''' view, or from the master object of a nested rows list.
    ''' </summary>
    Private _MasterKey As Guid
    Private _VariantSelectedItemID As String = ""
#End Region
#Region "GLReportRowsVC construnctor and finalization"

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        RegisterActions(components)
    End Sub

#End Region
#Region "Overrides"
    ''' <summary>
    ''' Which handlers are attached depends on the view id. The report detail view gets the three
    ''' save hooks. Any view whose id starts with GLReport_GLReportRows gets the pivot hookup once
    ''' its controls exist.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Like with no wildcard characters matches only this exact id pattern.
        If View.Id Like "GLReport_DetailView" Then
            Dim mGLReport As GLReport = TryCast(View.SelectedObjects(0), GLReport)
            If mGLReport IsNot Nothing Then
                _MasterKey = mGLReport.Oid
            End If
            ' All three save variants route to the same handler, so the nested list id is written
            ' whichever save button is used. OnDeactivated removes these same three handlers.
            AddHandler Frame.GetController(Of ModificationsController).SaveAction.Executing, AddressOf Save_Executing
            AddHandler Frame.GetController(Of ModificationsController).SaveAndCloseAction.Executing, AddressOf Save_Executing
            AddHandler Frame.GetController(Of ModificationsController).SaveAndNewAction.Executing, AddressOf Save_Executing
            AddHandler View.ControlsCreated, AddressOf GLReport_DetailView_ControlCreated
        End If
        ' A prefix match. For example, GLReport_GLReportRows_ListView and
        ' GLReport_GLReportRows_ListView_Pivot both qualify.
        If View.Id Like "GLReport_GLReportRows*" Then
            AddHandler View.ControlsCreated, AddressOf ListView_ControlsCreated
        End If

    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub

    Private Sub GLReport_DetailView_ControlCreated(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Unhooks the pivot click only if a pivot control was captured. The save hooks are removed
    ''' under the same view-id test that added them.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If _PivotGrdidControl IsNot Nothing Then
            RemoveHandler _PivotGrdidControl.CellClick, AddressOf PivotGrdidControl_CellClick
        End If
        If View.Id Like "GLReport_DetailView" Then
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAction.Executing, AddressOf Save_Executing
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAndCloseAction.Executing, AddressOf Save_Executing
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAndNewAction.Executing, AddressOf Save_Executing
        End If
    End Sub
    ''' <summary>
    ''' Runs during the Executing event, before the save itself. The id written here is therefore
    ''' part of the object state that the save then processes.
    ''' </summary>
    Private Sub Save_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If View.Id Like "GLReport_DetailView" Then
            Dim mView As DetailView = TryCast(View, DetailView)
            Dim mGLReport As GLReport = TryCast(View.SelectedObjects(0), GLReport)
            If mGLReport IsNot Nothing Then
                ' Looks up the nested property editor for the GLReportRows collection and stores
                ' the id of the list view it currently shows in the report's
                ' VariantSelectedItemID.
                Dim mListPropertyEditor As ListPropertyEditor = CType(mView.FindItem("GLReportRows"), ListPropertyEditor)
                If mListPropertyEditor IsNot Nothing Then
                    mGLReport.VariantSelectedItemID = mListPropertyEditor.ListView.Id
                End If
            End If
        End If
    End Sub

#End Region
#Region "ListView_ControlsCreated"

    ''' <summary>
    ''' Runs after the list view's controls exist, because the pivot control is only available from
    ''' the editor at that point.
    ''' </summary>
    Private Sub ListView_ControlsCreated(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A PropertyCollectionSource means this list is nested under a master object. That
        ' master's Oid becomes _MasterKey.
        Dim mCollectionSource As PropertyCollectionSource = TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource)
        If mCollectionSource IsNot Nothing Then
            _MasterKey = mCollectionSource.MasterObject.oid
        End If
        ' Grid-based editors fail this cast, so for them no click handler is attached and
        ' _PivotGrdidControl keeps its earlier value.
        _PivotGridListEditor = TryCast(TryCast(View, ListView).Editor, PivotGridListEditor)
        If _PivotGridListEditor IsNot Nothing Then
            _PivotGrdidControl = _PivotGridListEditor.PivotGridControl
            AddHandler _PivotGrdidControl.CellClick, AddressOf PivotGrdidControl_CellClick
        End If
    End Sub

#End Region

#Region "aViewPivotDetail"
    ''' <summary>
    ''' Opens the GLReportRows rows that match both the owning report and the last clicked pivot
    ''' cell, in a new root list view built on a new object space.
    ''' </summary>
    Private Sub aViewPivotDetail_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewPivotDetail.Execute
        Dim mCurrentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim mNonPersistentObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace(), DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim mCollectionSource As New CollectionSource(mNonPersistentObjectSpace, GetType(GLReportRows))
        Dim mGLReport As GLReport = Nothing
        ' The report is taken from the master object when the list is nested. Otherwise it comes
        ' from the first loaded row's GLReport, so an unnested empty list gives no report.
        If TypeOf ((TryCast(View, ListView)).CollectionSource) Is PropertyCollectionSource Then
            mGLReport = TryCast(TryCast((TryCast(View, ListView)).CollectionSource, PropertyCollectionSource).MasterObject, GLReport)
        Else
            If (TryCast(View, ListView)).CollectionSource.List.Count > 0 Then
                mGLReport = TryCast(TryCast(View, ListView).CollectionSource.List(0), GLReportRows).GLReport
            End If
        End If
        ' With no report there is nothing to filter by, so the new object space is disposed and no
        ' view is shown.
        If mGLReport Is Nothing Then
            mNonPersistentObjectSpace.Dispose()
            Exit Sub
        End If

        ' Converts the Boolean comparison to text and back, which in effect proceeds only when
        ' _Criteria is not empty, that is, after a value cell has been clicked.
        If LTrim(RTrim(_Criteria <> "")) Then
            mCollectionSource.BeginUpdateCriteria()
            ' The two named criteria entries are combined by the collection source.
            ' BeginUpdateCriteria and EndUpdateCriteria make both changes apply as one update
            ' instead of reloading twice.
            mCollectionSource.Criteria("MasterFilter") = CriteriaOperator.Parse("GLReport.Oid=?", mGLReport.Oid)
            mCollectionSource.Criteria("DetailFilter") = CriteriaOperator.Parse(_Criteria)
            mCollectionSource.EndUpdateCriteria()
            ' Passing True creates a root list view over the prepared collection source, and
            ' ShowViewParameters then displays it.
            e.ShowViewParameters.CreatedView = Application.CreateListView("GLReportRows_ListView_PivotDetail", mCollectionSource, True)
        Else
            mNonPersistentObjectSpace.Dispose()
        End If
    End Sub
#End Region

#Region "aViewPivotDetail_2"

    ''' <summary>
    ''' Follows the same steps as aViewPivotDetail over GLReportRows, including the report lookup,
    ''' the dispose on failure and the criteria pair. Only the target list view id differs.
    ''' </summary>
    Private Sub aViewPivotDetail_2_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewPivotDetail_2.Execute
        Dim mCurrentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim mNonPersistentObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace(), DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim mCollectionSource As New CollectionSource(mNonPersistentObjectSpace, GetType(GLReportRows))
        Dim mGLReport As GLReport = Nothing
        If TypeOf ((TryCast(View, ListView)).CollectionSource) Is PropertyCollectionSource Then
            mGLReport = TryCast(TryCast((TryCast(View, ListView)).CollectionSource, PropertyCollectionSource).MasterObject, GLReport)
        Else
            If (TryCast(View, ListView)).CollectionSource.List.Count > 0 Then
                mGLReport = TryCast(TryCast(View, ListView).CollectionSource.List(0), GLReportRows).GLReport
            End If

        End If
        If mGLReport Is Nothing Then
            mNonPersistentObjectSpace.Dispose()
            Exit Sub
        End If
        If LTrim(RTrim(_Criteria <> "")) Then
            mCollectionSource.BeginUpdateCriteria()
            mCollectionSource.Criteria("MasterFilter") = CriteriaOperator.Parse("GLReport.Oid=?", mGLReport.Oid)
            mCollectionSource.Criteria("DetailFilter") = CriteriaOperator.Parse(_Criteria)
            mCollectionSource.EndUpdateCriteria()
            ' This is the only difference from the first pivot-detail action: the list view id.
            e.ShowViewParameters.CreatedView = Application.CreateListView("GLReportRows_ListView_PivotDetail_2", mCollectionSource, True)
        Else
            mNonPersistentObjectSpace.Dispose()
        End If
    End Sub
#End Region

#Region "PivotGrdidControl_CellClick"
    ''' <summary>
    ''' Rebuilds _Criteria from the clicked cell. Clicks whose row is not a plain value, and
    ''' value-row clicks whose column is neither a value nor the grand total, leave the previous
    ''' _Criteria unchanged.
    ''' </summary>
    Private Sub PivotGrdidControl_CellClick(sender As Object, e As DevExpress.XtraPivotGrid.PivotCellEventArgs)
        ' Only cells on a data row qualify. Row totals and the row grand total are ignored here.
        If e.RowValueType = DevExpress.XtraPivotGrid.PivotGridValueType.Value Then
            Dim mPivotGridField, mPivotGridFieldColumn As PivotGridField
            Dim mValue As String
            If e.ColumnValueType = DevExpress.XtraPivotGrid.PivotGridValueType.Value Then
                ' Starts from empty so that only the fields of the current cell appear in the
                ' filter.
                _Criteria = ""
                For Each mPivotGridField In e.GetRowFields
                    ' Reads each row field's value at the clicked row index and converts it to
                    ' text for an equality test.
                    mValue = _PivotGrdidControl.GetFieldValue(mPivotGridField, e.RowIndex)
                    ' Blank or missing values are skipped, so a field with no value under this
                    ' cell adds no condition.
                    If LTrim(RTrim((mValue))) <> "" Then
                        If _Criteria = "" Then
                            _Criteria = mPivotGridField.ExpressionFieldName.ToString() & "='"
                            ' Single quotes are doubled to escape them in the criteria language,
                            ' and the trailing CR/LF is whitespace to the parser. For example,
                            ' Account = O'Neil then CostPlace = A1 gives "Account='O''Neil'" +
                            ' CRLF + " and CostPlace='A1'" + CRLF.
                            _Criteria = _Criteria & Replace(mValue, "'", "''") & "'" & vbCrLf
                        Else
                            _Criteria = _Criteria & " and " & mPivotGridField.ExpressionFieldName.ToString() & "='"
                            _Criteria = _Criteria & Replace(mValue, "'", "''") & "'" & vbCrLf

                        End If
                    End If
                Next
                ' Column fields are appended after the row fields in the same format, using the
                ' clicked column index.
                For Each mPivotGridFieldColumn In e.GetColumnFields
                    mValue = _PivotGrdidControl.GetFieldValue(mPivotGridFieldColumn, e.ColumnIndex)
                    If LTrim(RTrim((mValue))) <> "" Then
                        If _Criteria = "" Then
                            _Criteria = mPivotGridFieldColumn.ExpressionFieldName.ToString() & "='"
                            _Criteria = _Criteria & Replace(mValue, "'", "''") & "'" & vbCrLf
                        Else
                            _Criteria = _Criteria & " and " & mPivotGridFieldColumn.ExpressionFieldName.ToString() & "='"
                            _Criteria = _Criteria & Replace(mValue, "'", "''") & "'" & vbCrLf

                        End If
                    End If
                Next
            ElseIf e.ColumnValueType = DevExpress.XtraPivotGrid.PivotGridValueType.GrandTotal Then
                ' A click in the grand-total column builds the filter with exactly the same
                ' row-then-column steps as a value column.
                _Criteria = ""
                For Each mPivotGridField In e.GetRowFields
                    mValue = _PivotGrdidControl.GetFieldValue(mPivotGridField, e.RowIndex)
                    If LTrim(RTrim((mValue))) <> "" Then
                        If _Criteria = "" Then
                            _Criteria = mPivotGridField.ExpressionFieldName.ToString() & "='"
                            _Criteria = _Criteria & Replace(mValue, "'", "''") & "'" & vbCrLf
                        Else
                            _Criteria = _Criteria & " and " & mPivotGridField.ExpressionFieldName.ToString() & "='"
                            _Criteria = _Criteria & Replace(mValue, "'", "''") & "'" & vbCrLf

                        End If
                    End If
                Next
                For Each mPivotGridFieldColumn In e.GetColumnFields
                    mValue = _PivotGrdidControl.GetFieldValue(mPivotGridFieldColumn, e.ColumnIndex)
                    If LTrim(RTrim((mValue))) <> "" Then
                        If _Criteria = "" Then
                            _Criteria = mPivotGridFieldColumn.ExpressionFieldName.ToString() & "='"
                            _Criteria = _Criteria & Replace(mValue, "'", "''") & "'" & vbCrLf
                        Else
                            _Criteria = _Criteria & " and " & mPivotGridFieldColumn.ExpressionFieldName.ToString() & "='"
                            _Criteria = _Criteria & Replace(mValue, "'", "''") & "'" & vbCrLf

                        End If
                    End If
                Next
            End If
        End If
    End Sub
#End Region
#Region "aViewRegistry_GLReportRows"
    ''' <summary>
    ''' Expects the first selected object to be a GLReportRows with a GLReport. It passes the
    ''' report's CustomersFrom and the row's customer and ConnectInfo to the shared registry helper,
    ''' along with the action's event arguments.
    ''' </summary>
    Private Sub aViewRegistry_GLReportRows_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewRegistry_GLReportRows.Execute
        Dim mObject As GLReportRows = TryCast(View.SelectedObjects(0), GLReportRows)
        Dim mCustomersFrom As CustomersFrom = mObject.GLReport.CustomersFrom
        Dim mCustomers As Customers = mObject.Customers
        Dim mConnectInfo As String = mObject.ConnectInfo

        ViewRegistry.ViewRegistry(CType(View.ObjectSpace, XPObjectSpace), Application, e, mCustomersFrom, mCustomers, mConnectInfo)

    End Sub
#End Region

#Region "aViewAttacments_GLReportRows"
    ''' <summary>
    ''' Gathers the same customer data as the registry action and passes the frame, an empty string
    ''' and an optional GLMixed header to the shared attachments helper.
    ''' </summary>
    Private Sub aViewAttacments_GLReportRows_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewAttacments_GLReportRows.Execute
        Dim mObject As GLReportRows = TryCast(View.SelectedObjects(0), GLReportRows)
        Dim mCustomersFrom As CustomersFrom = mObject.GLReport.CustomersFrom
        Dim mCustomers As Customers = mObject.Customers
        Dim mConnectInfo As String = mObject.ConnectInfo
        Dim mGLMixed As GLMixed = Nothing
        ' A header is passed only when the row comes from a GL row whose header is a GLMixed.
        ' Otherwise the helper receives Nothing.
        If mObject.GLRows IsNot Nothing Then
            mGLMixed = TryCast(mObject.GLRows.GLHeader, GLMixed)
        End If

        ViewAttachments.ViewAttachments(CType(View.ObjectSpace, XPObjectSpace), Frame, mCustomersFrom, mCustomers, mConnectInfo, "", mGLMixed)
    End Sub
#End Region

#Region "GLReportRows_ChangeParam"

    ''' <summary>
    ''' Builds the popup's GLRowsCheck in its own new object space and presets its chart-of-accounts
    ''' year.
    ''' </summary>
    Private Sub aGLReportRows_ChangeParam_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aGLReportRows_ChangeParam.CustomizePopupWindowParams
        Dim mObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim mGLRowsCheck As GLRowsCheck = mObjectSpace.CreateObject(Of GLRowsCheck)()
        Dim mGLReportRows As GLReportRows = TryCast(View.SelectedObjects(0), GLReportRows)
        If mGLReportRows IsNot Nothing Then
            ' The year comes from the source GL header's DateExecution when the selected row has a
            ' GL row. Otherwise, including when nothing is selected, it is the year of
            ' GeneralFunction.GetSQLTime for this session.
            If mGLReportRows.GLRows IsNot Nothing Then
                mGLRowsCheck.ChartOfAccountsYear = mObjectSpace.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", mGLReportRows.GLRows.GLHeader.DateExecution.Year))
            Else
                mGLRowsCheck.ChartOfAccountsYear = mObjectSpace.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", GeneralFunction.GetSQLTime(mObjectSpace.Session).Year))
            End If
        Else
            mGLRowsCheck.ChartOfAccountsYear = mObjectSpace.FindObject(Of ChartOfAccountsYear)(CriteriaOperator.Parse("AccountYear=?", GeneralFunction.GetSQLTime(mObjectSpace.Session).Year))

        End If

        ' The detail view is created as a non-root view over the popup's object space and the new
        ' parameter object.
        e.View = Application.CreateDetailView(mObjectSpace, "GLRowsCheck_DetailView", False, mGLRowsCheck)
    End Sub

    ''' <summary>
    ''' Applies the popup's choices to every selected report row and to each source row behind
    ''' it. Persistence validation is switched off for the batch and switched back on after the
    ''' final commit, or when the chosen values are rejected.
    ''' </summary>
    Private Sub aGLReportRows_ChangeParam_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGLReportRows_ChangeParam.Execute
        ' Switches off persistence validation under the key "". Each exit below switches it back
        ' on with the same key, before either exception is thrown and again after the final
        ' commit.
        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", False)
        Dim mObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim mGLRowsCheck As GLRowsCheck = TryCast(e.PopupWindow.View.SelectedObjects(0), GLRowsCheck)
        Dim mGLRows As GLRows
        Dim mInvoiceRows As InvoiceRows
        Dim mRegistryRowsFinancialControlling As RegistryRowsFinancialControlling
        Dim mGLReportRows As GLReportRows
        Dim li As Long = 0
        Dim mControlling As Controlling
        ' Each chosen reference is fetched again by Oid into the view's object space, because the
        ' popup object belongs to a separate object space and XPO objects from different sessions
        ' cannot be mixed. Passing True also searches objects not yet committed.
        If mGLRowsCheck.Controlling IsNot Nothing Then
            mControlling = mObjectSpace.FindObject(Of Controlling)(CriteriaOperator.Parse("Oid=?", mGLRowsCheck.Controlling.Oid), True)
            ' Only a controlling item without children is accepted. A parent item stops the whole
            ' action before any row changes.
            If mControlling.Children.Count > 0 Then
                Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)
                Throw New Exception(String.Format("Nem gyermekobjektum. <<{0}>> Csak gyermekobjektum választható ki !", mControlling.Name))
            End If
        Else
            mControlling = Nothing
        End If

        Dim mJobNumberObjects As JobNumberObjects
        If mGLRowsCheck.JobNumberObjects IsNot Nothing Then
            mJobNumberObjects = mObjectSpace.FindObject(Of JobNumberObjects)(CriteriaOperator.Parse("Oid=?", mGLRowsCheck.JobNumberObjects.Oid), True)
        Else
            mJobNumberObjects = Nothing
        End If

        Dim mCostHolder As CostHolder
        If mGLRowsCheck.CostHolder IsNot Nothing Then
            mCostHolder = mObjectSpace.FindObject(Of CostHolder)(CriteriaOperator.Parse("Oid=?", mGLRowsCheck.CostHolder.Oid), True)
        Else
            mCostHolder = Nothing
        End If

        Dim mCostPlace As CostPlace
        If mGLRowsCheck.CostPlace IsNot Nothing Then
            mCostPlace = mObjectSpace.FindObject(Of CostPlace)(CriteriaOperator.Parse("Oid=?", mGLRowsCheck.CostPlace.Oid), True)
        Else
            mCostPlace = Nothing
        End If

        Dim mUniqueObjects As UniqueObjects
        If mGLRowsCheck.UniqueObjects IsNot Nothing Then
            mUniqueObjects = mObjectSpace.FindObject(Of UniqueObjects)(CriteriaOperator.Parse("Oid=?", mGLRowsCheck.UniqueObjects.Oid), True)
        Else
            mUniqueObjects = Nothing
        End If

        Dim mDebitChartOfAccounts As ChartOfAccounts
        If mGLRowsCheck.DebitChartOfAccounts IsNot Nothing Then
            mDebitChartOfAccounts = mObjectSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("Oid=?", mGLRowsCheck.DebitChartOfAccounts.Oid), True)
        Else
            mDebitChartOfAccounts = Nothing
        End If

        Dim mCreditChartOfAccounts As ChartOfAccounts
        If mGLRowsCheck.CreditChartOfAccounts IsNot Nothing Then
            mCreditChartOfAccounts = mObjectSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("Oid=?", mGLRowsCheck.CreditChartOfAccounts.Oid), True)
        Else
            mCreditChartOfAccounts = Nothing
        End If

        ' When both accounts are chosen they must differ. Choosing the same account on both sides
        ' raises an exception before any change.
        If mDebitChartOfAccounts IsNot Nothing And mCreditChartOfAccounts IsNot Nothing Then
            If mDebitChartOfAccounts.Oid = mCreditChartOfAccounts.Oid Then
                Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)
                Throw New Exception("*A tartozik és a követel számlaszám NEM lehet azonos !")
            End If
        End If

        ' The step count equals the number of selected rows, matching the single DoWork per loop
        ' pass.
        _WaitFormClass.Initwork(1, 1, View.SelectedObjects.Count)

        ' Each selected object must be a GLReportRows. A row may have a GL row, an invoice row and
        ' a registry row behind it, and each one present is updated in turn.
        For Each mGLReportRows In View.SelectedObjects
            li = li + 1
            _WaitFormClass.DoWork()
            mGLRows = mGLReportRows.GLRows
            If mGLRows IsNot Nothing Then
                ' A field left empty in the popup means keep the current value. Only the chosen
                ' fields are overwritten.
                If mControlling IsNot Nothing Then
                    mGLRows.Controlling = mControlling
                End If
                If mJobNumberObjects IsNot Nothing Then
                    mGLRows.JobNumberObjects = mJobNumberObjects
                End If
                If mCostHolder IsNot Nothing Then
                    mGLRows.CostHolder = mCostHolder
                End If
                If mCostPlace IsNot Nothing Then
                    mGLRows.CostPlace = mCostPlace
                End If
                If mUniqueObjects IsNot Nothing Then
                    mGLRows.UniqueObjects = mUniqueObjects
                End If
                ' Debit and credit accounts are set only on GL rows. Invoice and registry rows
                ' receive the five controlling and cost fields and the date only.
                If mDebitChartOfAccounts IsNot Nothing Then
                    mGLRows.DebitChartOfAccounts = mDebitChartOfAccounts
                End If
                If mCreditChartOfAccounts IsNot Nothing Then
                    mGLRows.CreditChartOfAccounts = mCreditChartOfAccounts
                End If
                If mGLRowsCheck.IsDateExecution Then
                    mGLRows.DateExecution = mGLRowsCheck.DateExecution
                End If
                ' After saving the source row, its resulting values are copied onto the report row
                ' so the report matches the source, including values the popup left unchanged.
                mGLRows.Save()
                mGLReportRows.Controlling = mGLRows.Controlling
                mGLReportRows.JobNumberObjects = mGLRows.JobNumberObjects
                mGLReportRows.CostHolder = mGLRows.CostHolder
                mGLReportRows.CostPlace = mGLRows.CostPlace
                mGLReportRows.UniqueObjects = mGLRows.UniqueObjects
                mGLReportRows.Save()
            End If

            ' Invoice rows get the same treatment. If a report row has more than one source, the
            ' later source's values overwrite the earlier copy on the report row.
            mInvoiceRows = mGLReportRows.InvoiceRows
            If mInvoiceRows IsNot Nothing Then
                If mControlling IsNot Nothing Then
                    mInvoiceRows.Controlling = mControlling
                End If
                If mJobNumberObjects IsNot Nothing Then
                    mInvoiceRows.JobNumberObjects = mJobNumberObjects
                End If
                If mCostHolder IsNot Nothing Then
                    mInvoiceRows.CostHolder = mCostHolder
                End If
                If mCostPlace IsNot Nothing Then
                    mInvoiceRows.CostPlace = mCostPlace
                End If
                If mUniqueObjects IsNot Nothing Then
                    mInvoiceRows.UniqueObjects = mUniqueObjects
                End If
                If mGLRowsCheck.IsDateExecution Then
                    mInvoiceRows.DateExecution = mGLRowsCheck.DateExecution
                End If
                mInvoiceRows.Save()
                mGLReportRows.Controlling = mInvoiceRows.Controlling
                mGLReportRows.JobNumberObjects = mInvoiceRows.JobNumberObjects
                mGLReportRows.CostHolder = mInvoiceRows.CostHolder
                mGLReportRows.CostPlace = mInvoiceRows.CostPlace
                mGLReportRows.UniqueObjects = mInvoiceRows.UniqueObjects
                mGLReportRows.Save()
            End If

            ' The registry source is handled last, so when it is present its values are the ones
            ' left on the report row.
            mRegistryRowsFinancialControlling = mGLReportRows.RegistryRowsFinancialControlling
            If mRegistryRowsFinancialControlling IsNot Nothing Then
                If mControlling IsNot Nothing Then
                    mRegistryRowsFinancialControlling.Controlling = mControlling
                End If
                If mJobNumberObjects IsNot Nothing Then
                    mRegistryRowsFinancialControlling.JobNumberObjects = mJobNumberObjects
                End If
                If mCostHolder IsNot Nothing Then
                    mRegistryRowsFinancialControlling.CostHolder = mCostHolder
                End If
                If mCostPlace IsNot Nothing Then
                    mRegistryRowsFinancialControlling.CostPlace = mCostPlace
                End If
                If mUniqueObjects IsNot Nothing Then
                    mRegistryRowsFinancialControlling.UniqueObjects = mUniqueObjects
                End If
                If mGLRowsCheck.IsDateExecution Then
                    mRegistryRowsFinancialControlling.DateExecution = mGLRowsCheck.DateExecution
                End If
                mRegistryRowsFinancialControlling.Save()
                mGLReportRows.Controlling = mRegistryRowsFinancialControlling.Controlling
                mGLReportRows.JobNumberObjects = mRegistryRowsFinancialControlling.JobNumberObjects
                mGLReportRows.CostHolder = mRegistryRowsFinancialControlling.CostHolder
                mGLReportRows.CostPlace = mRegistryRowsFinancialControlling.CostPlace
                mGLReportRows.UniqueObjects = mRegistryRowsFinancialControlling.UniqueObjects
                mGLReportRows.Save()
            End If
            ' Commits in batches of 100 rows. For example, 250 selected rows commit after rows 100
            ' and 200, and the final commit below writes the last 50.
            If li Mod 100 = 0 Then
                mObjectSpace.CommitChanges()
            End If
        Next
        ' Commits any rows after the last full batch, or all of them when fewer than 100 were
        ' selected.
        mObjectSpace.CommitChanges()
        _WaitFormClass.FinalWork()
        ' Validation is switched back on only after all changes are written, and the view is
        ' refreshed so the rows show their new values.
        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController)().Active.SetItemValue("", True)
        View.Refresh()
    End Sub

#End Region
#Region "GLReportRows_DivideRows"
    ''' <summary>
    ''' Prepares a GLRowsDivideH for the first selected row's GL row. Rows with no GL row get no
    ''' popup view.
    ''' </summary>
    Private Sub aGLReportRows_DivideRows_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aGLReportRows_DivideRows.CustomizePopupWindowParams
        Dim mObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim mGLReportRowsDivide As GLRowsDivideH = mObjectSpace.CreateObject(Of GLRowsDivideH)()
        Dim mGLReportRows As GLReportRows = TryCast(View.SelectedObjects(0), GLReportRows)
        ' With no selected report row the handler returns without assigning a view.
        If mGLReportRows Is Nothing Then
            Exit Sub
        End If
        Dim mGLRows As GLRows = mGLReportRows.GLRows

        If mGLRows IsNot Nothing Then
            ' Connection and ePayabels rows also get their customer and partner type preset and
            ' use the connection-divide view. All other partner types are marked eNotSet and use
            ' the plain divide view.
            If mGLRows.PartnerType = ePartnerType.Connection Or mGLRows.PartnerType = ePartnerType.ePayabels Then
                mGLReportRowsDivide.GLRows_Oid = mGLRows.Oid
                ' The customer is brought into the popup's object space with GetObject, because
                ' the GL row belongs to the view's object space.
                mGLReportRowsDivide.row_Customers = mObjectSpace.GetObject(Of Customers)(mGLRows.Customer)
                mGLReportRowsDivide.row_PartnerType = mGLRows.PartnerType
                e.View = Application.CreateDetailView(mObjectSpace, "GLRowsDivideH_DetailView_ConnectionDivide", False, mGLReportRowsDivide)
            Else
                mGLReportRowsDivide.GLRows_Oid = mGLRows.Oid
                mGLReportRowsDivide.row_PartnerType = ePartnerType.eNotSet
                e.View = Application.CreateDetailView(mObjectSpace, "GLRowsDivideH_DetailView", False, mGLReportRowsDivide)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the divide parameters back from the popup and hands the work to the GL row. Nothing
    ''' happens when the selected report row has no GL row.
    ''' </summary>
    Private Sub aGLReportRows_DivideRows_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aGLReportRows_DivideRows.Execute
        Dim mObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim mGLReportRows As GLReportRows = TryCast(View.SelectedObjects(0), GLReportRows)
        Dim mGLRows As GLRows
        Dim mGLRowsDivideH As GLRowsDivideH

        If mGLReportRows Is Nothing Then
            Exit Sub
        End If
        mGLRows = mGLReportRows.GLRows
        mGLRowsDivideH = TryCast(e.PopupWindow.View.SelectedObjects(0), GLRowsDivideH)
        If mGLRows IsNot Nothing Then
            ' The row object is passed both as the instance and as an argument, together with the
            ' view's object space, so the split is made in the same object space the list uses.
            mGLRows.DivideRows(mObjectSpace, mGLRows, mGLRowsDivideH, True)
        End If
    End Sub

#End Region

#Region "aViewPCID_GLReportRows"
    ''' <summary>
    ''' Opens partner details for each source present on the selected row, in the order GL, invoice,
    ''' registry, all with the same event arguments and one new object space.
    ''' </summary>
    Private Sub aViewPCID_GLReportRows_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewPCID_GLReportRows.Execute
        Dim mNonPersistentObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim mObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim mGLReportRows As GLReportRows = TryCast(View.SelectedObjects(0), GLReportRows)
        If mGLReportRows IsNot Nothing Then
            If mGLReportRows.GLRows IsNot Nothing Then
                ' For a GL source, the partner type comes from the GL row itself. The invoice and
                ' registry calls below use fixed ePayabels and Connection types instead.
                ViewPDCI.ViewPDCIDetail(mNonPersistentObjectSpace, Application, e, mGLReportRows.GLRows.GLHeader.CustomersFrom, mGLReportRows.Customers, mGLReportRows.GLRows.PartnerType, mGLReportRows.ConnectInfo)
            End If
            If mGLReportRows.InvoiceHeader IsNot Nothing Then
                ViewPDCI.ViewPDCIDetail(mNonPersistentObjectSpace, Application, e, mGLReportRows.InvoiceHeader.CustomersFrom, mGLReportRows.Customers, ePartnerType.ePayabels, mGLReportRows.ConnectInfo)
            End If
            If mGLReportRows.RegistryHeader IsNot Nothing Then
                ViewPDCI.ViewPDCIDetail(mNonPersistentObjectSpace, Application, e, mGLReportRows.RegistryHeader.CustomersFrom, mGLReportRows.Customers, ePartnerType.Connection, mGLReportRows.ConnectInfo)
            End If
        End If
    End Sub
#End Region

#Region "aViewPivotDetail_3"
    ''' <summary>
    ''' Follows the same steps as aViewPivotDetail, but over GLReportRowsCostHolder rows and their
    ''' own pivot-detail list view.
    ''' </summary>
    Private Sub aViewPivotDetail_3_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewPivotDetail_3.Execute
        Dim mCurrentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim mNonPersistentObjectSpace As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace(), DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim mCollectionSource As New CollectionSource(mNonPersistentObjectSpace, GetType(GLReportRowsCostHolder))
        Dim mGLReport As GLReport = Nothing
        If TypeOf ((TryCast(View, ListView)).CollectionSource) Is PropertyCollectionSource Then
            mGLReport = TryCast(TryCast((TryCast(View, ListView)).CollectionSource, PropertyCollectionSource).MasterObject, GLReport)
        Else
            If (TryCast(View, ListView)).CollectionSource.List.Count > 0 Then
                ' When the list is not nested, the report is taken from the first cost-holder row,
                ' which must be a GLReportRowsCostHolder.
                mGLReport = TryCast(TryCast(View, ListView).CollectionSource.List(0), GLReportRowsCostHolder).GLReport
            End If

        End If
        If mGLReport Is Nothing Then
            mNonPersistentObjectSpace.Dispose()
            Exit Sub
        End If

        If LTrim(RTrim(_Criteria <> "")) Then
            mCollectionSource.BeginUpdateCriteria()
            mCollectionSource.Criteria("MasterFilter") = CriteriaOperator.Parse("GLReport.Oid=?", mGLReport.Oid)
            mCollectionSource.Criteria("DetailFilter") = CriteriaOperator.Parse(_Criteria)
            mCollectionSource.EndUpdateCriteria()
            e.ShowViewParameters.CreatedView = Application.CreateListView("GLReportRowsCostHolder_ListView_PivotDetail", mCollectionSource, True)
        Else
            mNonPersistentObjectSpace.Dispose()
        End If
    End Sub

#End Region

#Region "GLReportRowsCostHolder"
#Region "aViewRegistry_GLReportRowsCostHolderCostHolder"

    ''' <summary>
    ''' Cost-holder rows carry no customer data of their own, so the customer and ConnectInfo come
    ''' from the linked GLReportRows, while CustomersFrom comes from the cost holder's GLReport.
    ''' </summary>
    Private Sub aViewRegistry_GLReportRowsCostHolderCostHolder_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewRegistry_GLReportRowsCostHolder.Execute
        Dim mObject As GLReportRowsCostHolder = TryCast(View.SelectedObjects(0), GLReportRowsCostHolder)
        Dim mCustomersFrom As CustomersFrom = mObject.GLReport.CustomersFrom
        Dim mCustomers As Customers = mObject.GLReportRows.Customers
        Dim mConnectInfo As String = mObject.GLReportRows.ConnectInfo

        ViewRegistry.ViewRegistry(CType(View.ObjectSpace, XPObjectSpace), Application, e, mCustomersFrom, mCustomers, mConnectInfo)
    End Sub

#End Region
#Region "aViewAttacments_GLReportRowsCostHolder"
    ''' <summary>
    ''' Follows the row-level attachments action but reads the customer, ConnectInfo and optional
    ''' GLMixed header through the linked GLReportRows.
    ''' </summary>
    Private Sub aViewAttacments_GLReportRowsCostHolderCostHolder_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewAttacments_GLReportRowsCostHolder.Execute
        Dim mObject As GLReportRowsCostHolder = TryCast(View.SelectedObjects(0), GLReportRowsCostHolder)
        Dim mCustomersFrom As CustomersFrom = mObject.GLReport.CustomersFrom
        Dim mCustomers As Customers = mObject.GLReportRows.Customers
        Dim mConnectInfo As String = mObject.GLReportRows.ConnectInfo
        Dim mGLMixed As GLMixed = Nothing
        If mObject.GLReportRows.GLRows IsNot Nothing Then
            mGLMixed = TryCast(mObject.GLReportRows.GLRows.GLHeader, GLMixed)
        End If
        ViewAttachments.ViewAttachments(CType(View.ObjectSpace, XPObjectSpace), Frame, mCustomersFrom, mCustomers, mConnectInfo, "", mGLMixed)
    End Sub

#End Region

#Region "aViewPCID_GLReportRowsCostHolder"
    ''' <summary>
    ''' Resolves the linked GLReportRows and opens partner details for each source present. Unlike
    ''' the row-level action, every call takes CustomersFrom from the report rather than from the
    ''' respective header.
    ''' </summary>
    Private Sub aViewPCID_GLReportRowsCostHolder_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewPCID_GLReportRowsCostHolder.Execute
        Dim mNonPersistentObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim mObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The first selected object must be a GLReportRowsCostHolder, because its GLReportRows is
        ' read directly from the cast result.
        Dim mGLReportRows As GLReportRows = TryCast(View.SelectedObjects(0), GLReportRowsCostHolder).GLReportRows
        If mGLReportRows IsNot Nothing Then
            If mGLReportRows.GLRows IsNot Nothing Then
                ViewPDCI.ViewPDCIDetail(mNonPersistentObjectSpace, Application, e, mGLReportRows.GLReport.CustomersFrom, mGLReportRows.Customers, mGLReportRows.GLRows.PartnerType, mGLReportRows.ConnectInfo)
            End If
            If mGLReportRows.InvoiceHeader IsNot Nothing Then
                ViewPDCI.ViewPDCIDetail(mNonPersistentObjectSpace, Application, e, mGLReportRows.GLReport.CustomersFrom, mGLReportRows.Customers, ePartnerType.ePayabels, mGLReportRows.ConnectInfo)
            End If
            If mGLReportRows.RegistryHeader IsNot Nothing Then
                ViewPDCI.ViewPDCIDetail(mNonPersistentObjectSpace, Application, e, mGLReportRows.GLReport.CustomersFrom, mGLReportRows.Customers, ePartnerType.Connection, mGLReportRows.ConnectInfo)
            End If
        End If
    End Sub

#End Region

#Region "GLReportRowsCostHolder_Divide"

    ''' <summary>
    ''' Builds a GLRowsDivide in a new object space for the selected cost-holder row and shows it in
    ''' the divide detail view.
    ''' </summary>
    Private Sub aDivide_GLReportRowsCostHolder_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aDivide_GLReportRowsCostHolder.CustomizePopupWindowParams
        Dim mObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim mGLRowsDivide As GLRowsDivide = mObjectSpace.CreateObject(Of GLRowsDivide)()
        Dim mGLReportRowsCostHolder As GLReportRowsCostHolder = TryCast(View.SelectedObjects(0), GLReportRowsCostHolder)

        ' Only a registry-backed row presets AmountHUF, using the registry row's Amount. For a
        ' GL-backed row the amount is left at its default.
        If mGLReportRowsCostHolder.GLReportRows.RegistryRowsFinancialControlling IsNot Nothing Then
            mGLRowsDivide.AmountHUF = mGLReportRowsCostHolder.GLReportRows.RegistryRowsFinancialControlling.Amount
        ElseIf mGLReportRowsCostHolder.GLReportRows.GLRows IsNot Nothing Then
            Select Case mGLReportRowsCostHolder.GLReportRows.GLRows.GLHeader.GLDocumentType
                Case eGLDocumentType.Payment

                Case eGLDocumentType.Collection

                Case eGLDocumentType.MoveFrom

                Case eGLDocumentType.MoveTo

                Case eGLDocumentType.eGLMixed

            End Select
        End If

        e.View = Application.CreateDetailView(mObjectSpace, "GLRowsDivide_DetailView", False, mGLRowsDivide)

    End Sub
    Private Sub aDivide_GLReportRowsCostHolder_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aDivide_GLReportRowsCostHolder.Execute

    End Sub
#End Region
#End Region

End Class
