' A partial view controller for trial balance headers. On activation it shows or hides framework
' and custom actions depending on the view id. In the main detail view, editing is locked when the
' current user did not create the record, and deactivation undoes exactly those changes. Each
' nested detail view inside an open/close header swaps its current object for the matching linked
' header. The action handlers run the two load routines, print reports, and open a filtered list
' of general-ledger rows for the selected account line.
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.Model


Partial Public Class TrialBalanceVC
    Inherits ViewController

#Region "Fields, Properties"


#End Region

    Protected Overrides Sub OnActivated()
        ' The current user is loaded into this view's own object space, so the Equals comparisons
        ' below compare objects from the same space.
        Dim xpObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim objUserXPO As User
        If Not xpObjectSpace Is Nothing Then
            objUserXPO = xpObjectSpace.GetObjectByKey(Of User)(xpObjectSpace.GetKeyValue(SecuritySystem.CurrentUser))
        End If
        MyBase.OnActivated()
        ' Every SetItemValue call here uses the same empty key, so each later call for that key
        ' overwrites the earlier one. The card action therefore stays hidden except in the two
        ' list views that switch it back on below.
        Frame.GetController(Of TrialBalanceVC).aTrialBalanceViewCard.Active.SetItemValue("", False)

        If View.Id = "TrialBalanceHeader_TrialBalanceOpenClose_ListView" Or View.Id = "TrialBalanceHeader_TrialBalance_ListView" Then
            Frame.GetController(Of TrialBalanceVC).aTrialBalanceViewCard.Active.SetItemValue("", True)
            ' The list view's process-current-object controller is switched off in these two
            ' views, so the usual open-on-double-click behaviour does not happen.
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If


        If View.Id = "TrialBalanceHeader_DetailView" Then
            Dim objHeader As TrialBalanceHeader = TryCast(View.SelectedObjects(0), TrialBalanceHeader)
            ' A header with no creator stays fully editable. For others' headers, save, delete,
            ' clone and both query actions are hidden, which makes the record read-only for that
            ' user.
            If Not objHeader.UserCreated Is Nothing Then
                If objHeader.UserCreated.Equals(objUserXPO) = False Then
                    Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", False)
                    Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", False)
                    Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", False)
                    Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
                    Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
                    Frame.GetController(Of TrialBalanceVC).aTrialBalanceQuery.Active.SetItemValue("", False)
                    Frame.GetController(Of TrialBalanceVC).aTrialBalanceOpenCloseQuery.Active.SetItemValue("", False)

                End If
            End If
        End If


        If View.Id = "TrialBalanceHeader_ListView" Then
            ' Root felhasználó minden TrialBalanceHeader-t töröl, egyébként csak a sajátot 
            Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = String.Format("UserCreated.Oid='{0}' or 'SysAdmin'='{1}'", objUserXPO.Oid, SecuritySystem.CurrentUserName)
            ' With TrueForAll, delete is enabled only when every selected header meets the
            ' criteria. If one selected row belongs to another user and the current user name is
            ' not the literal in the criteria, the whole delete is disabled.
            Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteriaMode = DevExpress.ExpressApp.Actions.TargetObjectsCriteriaMode.TrueForAll
        End If

        If View.Id = "TrialBalanceHeader_DetailView_BeforeClose" Then
            ' The nested detail views below all turn off saving, deleting, cloning and creating,
            ' so they only display a header. Each one then replaces its current object with one of
            ' the headers linked from the parent open/close header.
            Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            ' The parent comes from the nested frame's view item, so this branch expects the view
            ' to be embedded in a GLOpenCloseHeader detail view. GetObject brings the linked
            ' header into this view's object space before it becomes the current object.
            Dim objHead As GLOpenCloseHeader = TryCast(TryCast(Frame, NestedFrame).ViewItem.View.SelectedObjects(0), GLOpenCloseHeader)
            If Not objHead Is Nothing Then
                Me.View.CurrentObject = xpObjectSpace.GetObject(Of TrialBalanceHeader)(objHead.TrialBalanceHeaderBeforeClose)
            End If
        End If


        If View.Id = "TrialBalanceHeader_DetailView_AfterClose_SheetProfit" Then
            Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Dim objHead As GLOpenCloseHeader = TryCast(TryCast(Frame, NestedFrame).ViewItem.View.SelectedObjects(0), GLOpenCloseHeader)
            ' Same pattern as the before-close view, showing the after-close profit-sheet header
            ' of the parent.
            Me.View.CurrentObject = xpObjectSpace.GetObject(Of TrialBalanceHeader)(objHead.TrialBalanceHeaderAfterClose_SheetProfit)
        End If

        If View.Id = "TrialBalanceHeader_DetailView_AfterClose_Ballance" Then
            Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Dim objHead As GLOpenCloseHeader = TryCast(TryCast(Frame, NestedFrame).ViewItem.View.SelectedObjects(0), GLOpenCloseHeader)
            ' Same pattern, showing the after-close balance header of the parent.
            Me.View.CurrentObject = xpObjectSpace.GetObject(Of TrialBalanceHeader)(objHead.TrialBalanceHeaderAfterClose_Ballance)
        End If


        If View.Id = "TrialBalanceHeader_DetailView_AfterOpen" Then
            Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Dim objHead As GLOpenCloseHeader = TryCast(TryCast(Frame, NestedFrame).ViewItem.View.SelectedObjects(0), GLOpenCloseHeader)
            ' Same pattern, showing the after-open header of the parent.
            Me.View.CurrentObject = xpObjectSpace.GetObject(Of TrialBalanceHeader)(objHead.TrialBalanceHeaderAfterOpen)
        End If

        If View.Id = "TrialBalanceHeader_DetailView_AfterDividend" Then
            Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Dim objHead As GLOpenCloseHeader = TryCast(TryCast(Frame, NestedFrame).ViewItem.View.SelectedObjects(0), GLOpenCloseHeader)
            ' Same pattern, showing the after-dividend header of the parent.
            Me.View.CurrentObject = xpObjectSpace.GetObject(Of TrialBalanceHeader)(objHead.TrialBalanceHeaderAfterDividend)
        End If

    End Sub

    Protected Overrides Sub OnDeactivated()
        ' This reverses OnActivated: the card action is hidden again, and the detail-view lock is
        ' lifted under the same creator test. Because the same empty key is reused, setting it
        ' back to True restores the actions.
        MyBase.OnDeactivated()
        Frame.GetController(Of TrialBalanceVC).aTrialBalanceViewCard.Active.SetItemValue("", False)

        If View.Id = "TrialBalanceHeader_DetailView" Then
            Dim xpObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim objHeader As TrialBalanceHeader = TryCast(View.SelectedObjects(0), TrialBalanceHeader)
            Dim objUserXPO As User
            If Not xpObjectSpace Is Nothing Then
                ' The user is looked up again here, so the test matches the one made at activation
                ' as long as the header's creator has not changed in between.
                objUserXPO = xpObjectSpace.GetObjectByKey(Of User)(xpObjectSpace.GetKeyValue(SecuritySystem.CurrentUser))
            End If
            If Not objHeader.UserCreated Is Nothing Then
                If objHeader.UserCreated.Equals(objUserXPO) = False Then
                    Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", True)
                    Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", True)
                    Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", True)
                    Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
                    Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
                    Frame.GetController(Of TrialBalanceVC).aTrialBalanceQuery.Active.SetItemValue("", True)
                    Frame.GetController(Of TrialBalanceVC).aTrialBalanceOpenCloseQuery.Active.SetItemValue("", True)
                End If
            End If
        End If
    End Sub

#Region "aTrialBalanceQuery_Execute"
    Private Sub aTrialBalanceQuery_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aTrialBalanceQuery.Execute
        Dim xpObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim objTrialBalanceHeader As TrialBalanceHeader = TryCast((View.SelectedObjects(0)), TrialBalanceHeader)
        ' The view's object space and the first selected header go to the load routine. A refresh
        ' then follows, but only while the refresh action is enabled.
        LoadTrialBalanceNew(xpObjectSpace, objTrialBalanceHeader)

        If Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then
            ' DoExecute runs the framework refresh, so the view shows the data again after the
            ' load.
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If

    End Sub
#End Region

    Private Sub aTrialBalanceOpenCloseQuery_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aTrialBalanceOpenCloseQuery.Execute
        Dim xpObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim objTrialBalanceHeader As TrialBalanceHeader = TryCast((View.SelectedObjects(0)), TrialBalanceHeader)
        ' The same flow as the plain query, using the open/close load routine instead.
        LoadTrialBalanceOpenClose(xpObjectSpace, objTrialBalanceHeader)

        If Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If

    End Sub

#Region "TrialBalancePrint"
    Private Sub aTrialBalancePrint_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aTrialBalancePrint.Execute
        Dim xpObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim report As ReportData
        Dim objTrialBalanceHeader As TrialBalanceHeader = TryCast((View.SelectedObjects(0)), TrialBalanceHeader)
        ' With no header selected, nothing happens.
        If objTrialBalanceHeader IsNot Nothing Then
            ' The report definition is found by its exact stored name in the view's object space.
            report = xpObjectSpace.FindObject(Of ReportData)(CriteriaOperator.Parse("Name=?", "Főkönyvi kivonat"))
            If report IsNot Nothing Then
                ' The preview gets a criterion that limits the report's data source to rows linked
                ' to the selected header. When the report definition is missing, a user-friendly
                ' exception shows the configuration message instead.
                Frame.GetController(Of ReportServiceController).ShowPreview(report, CriteriaOperator.Parse("TrialBalanceHeader=?", objTrialBalanceHeader), True)
            Else
                Throw New UserFriendlyException("Nincs beállítva a <Főkönyvi kivonat> nyomtatvány !")
            End If
        End If
    End Sub
#End Region 'TrialBalancePrint

#Region "aWievTrialBalanceDetail"
    Private Sub aViewTrialBalanceDetail_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewTrialBalanceDetail.Execute
        ' A new object space is created for the drill-down list, so the rows it shows are kept
        ' apart from the current detail view's object space.
        Dim xpObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim objectListPropertyEditor As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("TrialBalanceOpenClose"), ListPropertyEditor)
        Dim objTrialBalanceHeader As TrialBalanceHeader = TryCast((View.SelectedObjects(0)), TrialBalanceHeader)
        Dim objTrialBalanceOpenClose As TrialBalanceOpenClose = Nothing
        ' Only the first selected line of the embedded open/close list is used. With no selection,
        ' no view is opened and the action does nothing.
        If objectListPropertyEditor.ListView.SelectedObjects.Count > 0 Then
            objTrialBalanceOpenClose = CType(objectListPropertyEditor.ListView.SelectedObjects(0), TrialBalanceOpenClose)
        End If
        If (objTrialBalanceOpenClose IsNot Nothing) Then
            Dim newcollectionSource As CollectionSource = New CollectionSource(xpObjectSpace, GetType(GLRows))
            ' Begin/EndUpdateCriteria group the Clear and both named entries, so the source
            ' applies the finished filter once instead of after each change. The two named
            ' criteria are joined with AND.
            newcollectionSource.BeginUpdateCriteria()
            newcollectionSource.Criteria.Clear()
            ' The first criterion keeps rows whose posting header is non-editable, belongs to the
            ' same customer as the trial balance, and falls in its date range. GetDate drops the
            ' posting's time of day, so a posting late on the DateTo day is compared as that day's
            ' midnight and still matches.
            newcollectionSource.Criteria("First") = CriteriaOperator.Parse("GLHeader.DateExecution>=? and GetDate(GLHeader.DateExecution) <=? and GLHeader.CustomersFrom.Oid=? and GLHeader.IsEditable=False", objTrialBalanceHeader.DateFrom.Date, objTrialBalanceHeader.DateTo, objTrialBalanceHeader.CustomersFrom.Oid)
            ' The second criterion is a prefix match on either side of the posting. For account
            ' number 46 the pattern becomes "46%", which matches rows whose debit or credit
            ' account is 46, 461 or 4699.
            newcollectionSource.Criteria("Second") = CriteriaOperator.Parse("DebitChartOfAccounts.AccountNumber like ? or CreditChartOfAccounts.AccountNumber like ?", objTrialBalanceOpenClose.AccountNumber & "%", objTrialBalanceOpenClose.AccountNumber & "%")
            newcollectionSource.EndUpdateCriteria()
            ' Putting the list view into ShowViewParameters lets the framework open it after the
            ' handler returns.
            e.ShowViewParameters.CreatedView = Application.CreateListView("GLRows_ListView_TrialBalance", newcollectionSource, False)
        End If

    End Sub
#End Region 'aWievTrialBalanceDetail

    Private Sub aTrialBalanceViewCard_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aTrialBalanceViewCard.Execute

    End Sub

    Private Sub aTrialBalancePrint1_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aTrialBalancePrint1.Execute
        ' The same as the first print action, but it looks up a second report definition whose
        ' name differs only by its trailing number.
        Dim xpObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim report As ReportData
        Dim objTrialBalanceHeader As TrialBalanceHeader = TryCast((View.SelectedObjects(0)), TrialBalanceHeader)
        If objTrialBalanceHeader IsNot Nothing Then
            report = xpObjectSpace.FindObject(Of ReportData)(CriteriaOperator.Parse("Name=?", "Főkönyvi kivonat 1"))
            If report IsNot Nothing Then
                Frame.GetController(Of ReportServiceController).ShowPreview(report, CriteriaOperator.Parse("TrialBalanceHeader=?", objTrialBalanceHeader), True)
            Else
                Throw New UserFriendlyException("Nincs beállítva a <Főkönyvi kivonat 1> nyomtatvány !")
            End If
        End If
    End Sub
End Class
