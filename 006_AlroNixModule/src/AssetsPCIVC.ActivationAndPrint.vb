' Controls which commands appear on several list views and prints payment-reminder reports for
' handling records. OnActivated first switches off all seven of its own actions, then turns back
' on only those that belong to the current view id. It also hides standard XAF controllers on some
' views. On the two AssetsHandling list views it subscribes to SelectionChanged, and that handler
' enables only the print action whose queue index matches the first selected record. Each print
' action finds the AssetsHandlingParameter for the record's CustomersFrom, takes the matching
' report and previews it for every record at that queue level. OnDeactivated undoes the controller
' changes and detaches the handler.
Option Strict Off
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors


Partial Public Class AssetsPCIVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Every Active and Enabled change in this controller is written under the same empty key. A
    ''' later SetItemValue("", True) therefore overrides the blanket False set here, and the last
    ''' write for an action decides whether it shows.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling.Active.SetItemValue("", False)
        Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling2.Active.SetItemValue("", False)
        Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling3.Active.SetItemValue("", False)
        Frame.GetController(Of AssetsPCIVC).aCreateLateCharges.Active.SetItemValue("", False)
        Frame.GetController(Of AssetsPCIVC).aCountLateCharges.Active.SetItemValue("", False)
        Frame.GetController(Of AssetsPCIVC).aNoAssetsHandling.Active.SetItemValue("", False)
        Frame.GetController(Of AssetsPCIVC).aViewLateCharges.Active.SetItemValue("", False)

        ' Like with a trailing * matches every view id that starts with this prefix, not just one
        ' view. Editing, deleting, linking, cloning, creating and
        ' ListViewProcessCurrentObjectController are switched off, so this nested rows list is
        ' read-only and does not open the current record. Only aViewLateCharges is offered.
        If View.Id Like "AssetsPCIHeader_AssetsPCIRows_ListView*" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of AssetsPCIVC).aViewLateCharges.Active.SetItemValue("", True)
        End If

        ' This is an exact id match. The view gets the create and view late-charge commands and
        ' keeps the standard controllers.
        If View.Id = "PCIGroup_ListView_DelayedPay" Then
            Frame.GetController(Of AssetsPCIVC).aCreateLateCharges.Active.SetItemValue("", True)
            Frame.GetController(Of AssetsPCIVC).aViewLateCharges.Active.SetItemValue("", True)
        End If

        If View.Id = "AssetsHandling_ListView_Active" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active.SetItemValue("", False)
            ' Only the user named SysAdmin keeps the delete command on this view. Everyone else
            ' has it hidden.
            If TryCast(SecuritySystem.CurrentUser, DevExpress.Persistent.BaseImpl.User).UserName <> "SysAdmin" Then Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            ' The three print actions are made visible here but their Enabled state is not set.
            ' Until the first selection change they keep whatever Enabled state they last had.
            Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling.Active.SetItemValue("", True)
            Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling2.Active.SetItemValue("", True)
            Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling3.Active.SetItemValue("", True)
            Frame.GetController(Of AssetsPCIVC).aCreateLateCharges.Active.SetItemValue("", True)
            ' On the Active view, late charges can be created. The All view further down shows the
            ' same action but disables it.
            Frame.GetController(Of AssetsPCIVC).aCreateLateCharges.Enabled.SetItemValue("", True)
            Frame.GetController(Of AssetsPCIVC).aCountLateCharges.Active.SetItemValue("", True)
            Frame.GetController(Of AssetsPCIVC).aNoAssetsHandling.Active.SetItemValue("", True)

            ' The handler is attached only for these two view ids. OnDeactivated removes it under
            ' the same id checks, so the id test and the handler registration must stay paired in
            ' both methods.
            AddHandler View.SelectionChanged, AddressOf view_SelectionChanged

        End If
        If View.Id = "AssetsHandling_ListView_All" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active.SetItemValue("", False)
            ' Same rule as on the Active view: the delete command is hidden unless the user name
            ' is SysAdmin.
            If TryCast(SecuritySystem.CurrentUser, DevExpress.Persistent.BaseImpl.User).UserName <> "SysAdmin" Then Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)

            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling.Active.SetItemValue("", True)
            Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling2.Active.SetItemValue("", True)
            Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling3.Active.SetItemValue("", True)
            Frame.GetController(Of AssetsPCIVC).aCreateLateCharges.Active.SetItemValue("", True)
            ' The action stays visible but cannot be run from the All view.
            Frame.GetController(Of AssetsPCIVC).aCreateLateCharges.Enabled.SetItemValue("", False)

            Frame.GetController(Of AssetsPCIVC).aCountLateCharges.Active.SetItemValue("", True)
            Frame.GetController(Of AssetsPCIVC).aNoAssetsHandling.Active.SetItemValue("", True)

            ' Attached for the All view as well. OnDeactivated's matching branch detaches it.
            AddHandler View.SelectionChanged, AddressOf view_SelectionChanged

        End If

    End Sub

    ''' <summary>
    ''' Only the first selected object decides which print action is enabled. For example, if that
    ''' object is active with QueueIndex 1, only aPrintAssetsHandling2 is enabled. If the object is
    ''' inactive, all three are disabled. An empty selection also disables all three.
    ''' </summary>
    Private Sub view_SelectionChanged(sender As Object, e As EventArgs)
        Dim currentObject As AssetsHandling = Nothing
        If View.SelectedObjects.Count > 0 Then
            ' If the first selected object is not an AssetsHandling, currentObject stays Nothing
            ' and none of the Enabled states change.
            currentObject = TryCast(View.SelectedObjects(0), AssetsHandling)
        Else
            Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling.Enabled.SetItemValue("", False)
            Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling2.Enabled.SetItemValue("", False)
            Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling3.Enabled.SetItemValue("", False)
        End If
        If currentObject IsNot Nothing Then
            If currentObject.IsActive Then
                ' The three checks are independent Ifs. A QueueIndex outside 0 to 2, for example
                ' 3, matches none of them, so the print actions keep their earlier Enabled states.
                If currentObject.QueueIndex = 0 Then
                    Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling.Enabled.SetItemValue("", True)
                    Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling2.Enabled.SetItemValue("", False)
                    Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling3.Enabled.SetItemValue("", False)
                End If
                If currentObject.QueueIndex = 1 Then
                    Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling.Enabled.SetItemValue("", False)
                    Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling2.Enabled.SetItemValue("", True)
                    Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling3.Enabled.SetItemValue("", False)
                End If
                If currentObject.QueueIndex = 2 Then
                    Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling.Enabled.SetItemValue("", False)
                    Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling2.Enabled.SetItemValue("", False)
                    Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling3.Enabled.SetItemValue("", True)
                End If
            Else
                Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling.Enabled.SetItemValue("", False)
                Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling2.Enabled.SetItemValue("", False)
                Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling3.Enabled.SetItemValue("", False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The final state of the actions depends on what is restored here.
    ''' PersistenceValidationController and CloneObjectViewController are reactivated for every
    ''' view. Only four of the seven own actions are switched off here. The other three are reset by
    ''' the next OnActivated.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        Frame.GetController(Of DevExpress.ExpressApp.Validation.PersistenceValidationController).Active.SetItemValue("", True)
        Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling.Active.SetItemValue("", False)
        Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling2.Active.SetItemValue("", False)
        Frame.GetController(Of AssetsPCIVC).aPrintAssetsHandling3.Active.SetItemValue("", False)
        Frame.GetController(Of AssetsPCIVC).aCreateLateCharges.Active.SetItemValue("", False)
        ' This reverses the read-only setup of the nested rows list, including reopening of the
        ' current record.
        If View.Id Like "AssetsPCIHeader_AssetsPCIRows_ListView*" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If
        If View.Id = "AssetsHandling_ListView_Active" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active.SetItemValue("", True)
            ' The delete controller is reactivated regardless of the user, which undoes the
            ' SysAdmin check made in OnActivated.
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            ' Without this, the handler would stay attached to the view after the controller
            ' deactivates.
            RemoveHandler View.SelectionChanged, AddressOf view_SelectionChanged
        End If
        If View.Id = "AssetsHandling_ListView_All" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            ' This mirrors the Active view branch and detaches the handler added for the All view.
            RemoveHandler View.SelectionChanged, AddressOf view_SelectionChanged
        End If
    End Sub

    ''' <summary>
    ''' This action is enabled only when the first selected record is active with QueueIndex 0. The
    ''' report is not limited to that record: it covers every record at the same level for the same
    ''' CustomersFrom.
    ''' </summary>
    Private Sub aPrintAssetsHandling_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPrintAssetsHandling.Execute
        ' XPObjectSpace is used for its FindObject call, which looks up a persistent object by
        ' criteria.
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currentObject As AssetsHandling = TryCast(View.SelectedObjects(0), AssetsHandling)
        If currentObject Is Nothing Then
            Return
        End If
        ' The record's CustomersFrom is passed as a query parameter. For example, a record with
        ' CustomersFrom X finds the AssetsHandlingParameter whose CustomersFrom is X. If none
        ' exists, the handler returns without any message.
        Dim parameter As AssetsHandlingParameter = os.FindObject(Of AssetsHandlingParameter)(CriteriaOperator.Parse("CustomersFrom=?", currentObject.CustomersFrom))
        If parameter IsNot Nothing Then
            Dim rdata = parameter.ReportData
            If rdata IsNot Nothing Then
                ' The filter limits the preview to active records at queue level 0 that are not
                ' marked NoAssetsHandling and that share the selected record's CustomersFrom.
                Me.Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController).ShowPreview(rdata, CriteriaOperator.Parse("QueueIndex=0 and IsActive=True and NoAssetsHandling=False and CustomersFrom=?", currentObject.CustomersFrom), True)
            Else
                ' A parameter that exists but has no first-level report raises a
                ' UserFriendlyException, so the user sees the message.
                Throw New UserFriendlyException("Nincs beállítva a fizetési felszólítási nyomtatvány.")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Works the same as the first print action, but uses ReportData2 and queue level 1. It is
    ''' enabled only when the first selected record is active with QueueIndex 1.
    ''' </summary>
    Private Sub aPrintAssetsHandling2_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPrintAssetsHandling2.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currentObject As AssetsHandling = TryCast(View.SelectedObjects(0), AssetsHandling)
        If currentObject Is Nothing Then
            Return
        End If
        ' The lookup by CustomersFrom is the same as in the first print action. If no parameter is
        ' found, the handler returns silently.
        Dim parameter As AssetsHandlingParameter = os.FindObject(Of AssetsHandlingParameter)(CriteriaOperator.Parse("CustomersFrom=?", currentObject.CustomersFrom))
        If parameter IsNot Nothing Then
            Dim rdata = parameter.ReportData2
            If rdata IsNot Nothing Then
                ' The preview covers every active, non-excluded record at queue level 1 with the
                ' selected record's CustomersFrom.
                Me.Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController).ShowPreview(rdata, CriteriaOperator.Parse("QueueIndex=1 and IsActive=True and NoAssetsHandling=False and CustomersFrom=?", currentObject.CustomersFrom), True)
            Else
                Throw New UserFriendlyException("Nincs beállítva a fizetési felszólítási nyomtatvány.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' This is the third level: it uses ReportData3 and queue level 2. It is enabled only when the
    ''' first selected record is active with QueueIndex 2.
    ''' </summary>
    Private Sub aPrintAssetsHandling3_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPrintAssetsHandling3.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currentObject As AssetsHandling = TryCast(View.SelectedObjects(0), AssetsHandling)
        If currentObject Is Nothing Then
            Return
        End If
        Dim parameter As AssetsHandlingParameter = os.FindObject(Of AssetsHandlingParameter)(CriteriaOperator.Parse("CustomersFrom=?", currentObject.CustomersFrom))
        If parameter IsNot Nothing Then
            Dim rdata = parameter.ReportData3
            If rdata IsNot Nothing Then
                ' The preview covers every active, non-excluded record at queue level 2 with the
                ' same CustomersFrom.
                Me.Frame.GetController(Of DevExpress.ExpressApp.Reports.ReportServiceController).ShowPreview(rdata, CriteriaOperator.Parse("QueueIndex=2 and IsActive=True and NoAssetsHandling=False and CustomersFrom=?", currentObject.CustomersFrom), True)
            Else
                ' A missing third-level report on an existing parameter raises the same
                ' user-facing exception as the other two levels.
                Throw New UserFriendlyException("Nincs beállítva a fizetési felszólítási nyomtatvány.")
            End If
        End If
    End Sub

End Class
