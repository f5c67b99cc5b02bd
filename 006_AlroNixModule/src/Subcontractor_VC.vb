' View controller that tailors the standard actions for several subcontractor views and runs two
' popup actions on subcontractor sub-lists. OnActivated switches off built-in actions by view Id,
' and OnDeactivated switches the same ones back on for the same Ids. For the subcontractor PCI
' list, OnActivated also filters rows to the customer linked to the signed-in user. One popup lets
' the user pick customers to attach to the master subcontractor without duplicates. The other
' assigns a chosen subcontractor role to the selected users. Each popup lists its items from a
' fresh object space, and Execute brings the picked objects into the view's own object space
' before committing.
Imports System
Imports System.Linq
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.CloneObject

Partial Public Class Subcontractor_VC
    Inherits DevExpress.ExpressApp.ViewController
    Public Sub New()
        InitializeComponent()
        Me.RegisterActions(Me.components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The customer-selection action starts disabled on every view and is re-enabled below only
        ' for the subcontractor customers list.
        Me.Frame.GetController(Of Subcontractor_VC)().aSelectCustomersSubcontractor.Active.SetItemValue("", False)
        Dim ObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        ' Each block keys on the model view Id, so renamed views silently lose these adjustments;
        ' the matching block in OnDeactivated must switch on exactly the same controllers.
        If Me.View.Id = "Subcontractor_ListView" Then
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If
        If Me.View.Id = "Subcontractor_SubcontractorCustomers_ListView" Then
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of AuditTrailVC)().aGetAuditTrail.Active.SetItemValue("", False)

            ' This is the only view where picking existing customers is offered, instead of New,
            ' Link and Unlink.
            Me.Frame.GetController(Of Subcontractor_VC)().aSelectCustomersSubcontractor.Active.SetItemValue("", True)
        End If
        If Me.View.Id = "Subcontractor_SubcontractorWorksheetType_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of AuditTrailVC)().aGetAuditTrail.Active.SetItemValue("", False)

        End If
        If Me.View.Id = "PCIGroup_ListView_Subcontractor" Then
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            ' The signed-in user's contact record is looked up by matching Contacts.User to
            ' SecuritySystem.CurrentUserId.
            Dim _contact As Contacts = ObjectSpace.FindObject(Of Contacts)(CriteriaOperator.Parse("User.Oid = ?", SecuritySystem.CurrentUserId))
            If Not _contact Is Nothing Then
                If Not _contact.Customers Is Nothing Then
                    ' The named criterion narrows the list to rows whose customer is the contact's
                    ' customer.
                    TryCast(Me.View, ListView).CollectionSource.Criteria("BySubcontractorPCI") = CriteriaOperator.Parse("Customers.Oid = ?", _contact.Customers.Oid)
                Else
                    ' "1=2" is never true, so the list shows no rows when the contact has no
                    ' customer; the Else below does the same when no contact is found.
                    TryCast(Me.View, ListView).CollectionSource.Criteria("BySubcontractorPCI") = CriteriaOperator.Parse("1=2")
                End If
            Else
                TryCast(Me.View, ListView).CollectionSource.Criteria("BySubcontractorPCI") = CriteriaOperator.Parse("1=2")
            End If
        End If
        If Me.View.Id = "Subcontractor_DetailView" Then
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If
    End Sub
    ''' <summary>
    ''' Undoes the activation changes view by view, turning each disabled controller back on so
    ''' other views in the same frame get the standard actions again.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If Me.View.Id = "Subcontractor_ListView" Then
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
        End If
        If Me.View.Id = "Subcontractor_SubcontractorCustomers_ListView" Then
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of AuditTrailVC)().aGetAuditTrail.Active.SetItemValue("", True)
        End If
        If Me.View.Id = "Subcontractor_SubcontractorWorksheetType_ListView" Then
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of AuditTrailVC)().aGetAuditTrail.Active.SetItemValue("", True)
        End If
        If Me.View.Id = "PCIGroup_ListView_Subcontractor" Then
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
        End If
        If Me.View.Id = "Subcontractor_DetailView" Then
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
        End If
    End Sub
    Private Sub aSelectCustomersSubcontractor_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aSelectCustomersSubcontractor.CustomizePopupWindowParams
        Dim ObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' The candidate list uses a new object space separate from the view's, so the popup's
        ' objects must be converted before use in Execute.
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim cs As New CollectionSource(os, GetType(Customers))
        e.View = Application.CreateListView("Customers_ListView_Select", cs, True)
    End Sub

    Private Sub aSelectCustomersSubcontractor_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aSelectCustomersSubcontractor.Execute
        Dim ObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim _CustomersSL As Customers
        ' The view is a nested list whose PropertyCollectionSource master is the subcontractor
        ' that owns the collection; for any other collection source the result is Nothing and the
        ' handler exits.
        Dim _Subcontractor As Subcontractor = CType(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, Subcontractor)
        Dim _BSLCustomersPerContract As SubcontractorCustomers
        Dim _sw As Boolean = False
        If _Subcontractor Is Nothing Then
            Exit Sub
        End If
        If e.PopupWindow.View.SelectedObjects.Count > 0 Then
            For Each _CustomersSL In e.PopupWindow.View.SelectedObjects
                _sw = False
                ' Linear scan of the existing links. _sw becomes True if any link already points
                ' to the selected customer, and links with no customer are ignored.
                For Each _BSLCustomersPerContract In _Subcontractor.SubcontractorCustomers
                    If _BSLCustomersPerContract.Customers IsNot Nothing AndAlso _BSLCustomersPerContract.Customers.Oid = _CustomersSL.Oid Then
                        _sw = True
                    End If
                Next
                If _sw = False Then
                    ' A link is created only for customers not yet attached: selecting A and B
                    ' when A is already linked creates one new SubcontractorCustomers row, for B.
                    _BSLCustomersPerContract = ObjectSpace.CreateObject(Of SubcontractorCustomers)()
                    ' GetObject brings the customer from the popup's object space into this one,
                    ' since the new link must reference an object from its own space.
                    _BSLCustomersPerContract.Customers = ObjectSpace.GetObject(Of Customers)(_CustomersSL)
                    _BSLCustomersPerContract.Subcontractor = _Subcontractor
                End If
            Next
            ' One commit after the loop saves all new links together; with no selection nothing is
            ' committed.
            ObjectSpace.CommitChanges()
        End If
        Dim nestedFrame As NestedFrame = TryCast(Frame, NestedFrame)
        If Not (nestedFrame Is Nothing) Then
            Dim nestedView As View = nestedFrame.View
            ' Refreshing the nested view's object space reloads the list so newly added links
            ' appear.
            nestedView.ObjectSpace.Refresh()
        End If
    End Sub

    Private Sub aCreateSubcontractorUserRoles_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateSubcontractorUserRoles.CustomizePopupWindowParams
        Try
            ' As with customer selection, the roles list lives in its own object space, separate
            ' from the view's.
            Dim _objectspace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim cs As New CollectionSource(_objectspace, GetType(SubcontractorRoles))
            e.View = Application.CreateListView("SubcontractorRoles_ListView", cs, True)
        Catch ex As Exception
            ' Failures while building the popup are shown to the user in a message box rather than
            ' propagated.
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub aCreateSubcontractorUserRoles_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateSubcontractorUserRoles.Execute
        Try
            Dim os As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            ' Only the first selected role is used; with none selected, indexing raises an
            ' exception that the Catch below reports in a message box.
            Dim SR As SubcontractorRoles = TryCast(e.PopupWindow.View.SelectedObjects(0), SubcontractorRoles)
            Dim _subcontractor As Subcontractor = TryCast(TryCast(TryCast(Me.View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, Subcontractor)
            ' One SubcontractorUserRoles row is created per user selected in the current list
            ' view, each tying that user to the same role and master subcontractor.
            For Each su As User In View.SelectedObjects
                Dim _SRSU As SubcontractorUserRoles
                _SRSU = os.CreateObject(Of SubcontractorUserRoles)()
                _SRSU.User = su
                ' The role is reloaded by key into this view's object space because SR belongs to
                ' the popup's object space.
                _SRSU.SubcontractorRoles = os.GetObjectByKey(Of SubcontractorRoles)(SR.Oid)
                _SRSU.Subcontractor = os.GetObjectByKey(Of Subcontractor)(_subcontractor.Oid)

            Next
            ' All new assignments are saved in a single commit; an exception before this point
            ' leaves them uncommitted and the error is shown in a message box.
            os.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

End Class
