' Switches actions and standard controllers in the frame on or off according to the id of the view
' being shown, as part of VATReportVC. OnActivated applies these rules. Report lists become
' read-only, the detail view blocks save, delete, clone and generation for anyone but the report's
' creator, and the main list lets users delete only their own reports. OnDeactivated switches many
' of the same items back on for the same view ids. Both methods load the current user into the
' view's object space so it can be compared with the report's creator.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Security
Imports System.Windows.Forms
Imports DevExpress.XtraReports.UI
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Validation
Imports Newtonsoft.Json
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.Parameters
Imports System.Reflection

Partial Public Class VATReportVC
    Inherits ViewController

    ''' <summary>
    ''' Every toggle writes the key "" into an Active list, and one key holds one value, so a later
    ''' True under that key cancels an earlier False; OnDeactivated relies on this to undo these
    ''' changes.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)


        ' currentUser stays Nothing when the view's object space is not an XPObjectSpace.
        Dim currentUser As User
        If os IsNot Nothing Then
            currentUser = os.GetObjectByKey(Of User)(os.GetKeyValue(SecuritySystem.CurrentUser))
        End If

        ' The PDF preview action is hidden for every view first, and only the closed-reports list
        ' turns it back on below.
        Me.Frame.GetController(Of VATReportVC).aVATClosePreviewPDF.Active.SetItemValue("", False)

        ' Like with a pattern that has no wildcard characters matches only the identical id, so
        ' all three tests act as equality; these lists lose create, delete, link/unlink, clone and
        ' opening a row.
        If View.Id Like "VATReport_VATReportDetail_ListView" Or View.Id = "VATReport_VATReportGroup_ListView" Or View.Id = "VATReport_VATReportNoPayDetail_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If

        If View.Id = "VATReport_DetailView" Then
            Dim currentReport As VATReport

            currentReport = TryCast(View.SelectedObjects(0), VATReport)

            ' Generation is allowed only while the report is open. The ownership check that
            ' follows runs afterwards and can switch it off again, so an open report created by
            ' another user still cannot be generated.
            If currentReport.Closed = True Then
                Me.Frame.GetController(Of VATReportVC).aGenerateVATReport.Active.SetItemValue("", False)

            Else
                Me.Frame.GetController(Of VATReportVC).aGenerateVATReport.Active.SetItemValue("", True)
            End If

            ' A report with no creator stays fully editable. Otherwise its creator is compared
            ' with the user loaded into the same object space.
            If currentReport.UserCreated IsNot Nothing Then
                If Not currentReport.UserCreated.Equals(currentUser) Then

                    Me.Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", False)
                    Me.Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", False)
                    Me.Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", False)
                    Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
                    Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
                    Me.Frame.GetController(Of VATReportVC).aGenerateVATReport.Active.SetItemValue("", False)
                End If
            End If

        End If

        If View.Id = "VATReport_ListView" Then
            ' With TrueForAll, Delete is enabled only when every selected report matches. For
            ' example, selecting two reports where one was created by another user leaves Delete
            ' disabled.
            Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = "UserCreated.Oid='" + currentUser.Oid.ToString + "'"
            Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteriaMode = TargetObjectsCriteriaMode.TrueForAll

        End If

        ' The closed-reports list allows no create, delete or clone, and it is the only view that
        ' makes the PDF preview available.
        If View.Id = "VATReport_ListView_Closed" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of VATReportVC).aVATClosePreviewPDF.Active.SetItemValue("", True)

        End If


        ' This list gets the same read-only treatment, and the preview stays hidden.
        If View.Id = "VATReport_VATReportGroupCustomers2M_ListView" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of VATReportVC).aVATClosePreviewPDF.Active.SetItemValue("", False)

        End If


    End Sub

    ''' <summary>
    ''' The detail-view restrictions are reversed only when the same non-owner condition holds,
    ''' recomputed from the current object and the current user.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "VATReport_DetailView" Then
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim currentReport As VATReport

            currentReport = TryCast(View.SelectedObjects(0), VATReport)

            Dim currentUser As User
            If os IsNot Nothing Then
                currentUser = os.GetObjectByKey(Of User)(os.GetKeyValue(SecuritySystem.CurrentUser))
            End If

            ' If the creator was changed while the view was open, this outcome can differ from the
            ' one on activation.
            If currentReport.UserCreated IsNot Nothing Then
                If Not currentReport.UserCreated.Equals(currentUser) Then

                    Me.Frame.GetController(Of ModificationsController).SaveAction.Active.SetItemValue("", True)
                    Me.Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", True)
                    Me.Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", True)
                    Me.Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
                    Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
                    Me.Frame.GetController(Of VATReportVC).aGenerateVATReport.Active.SetItemValue("", True)

                End If
            End If
        End If

        If View.Id = "VATReport_ListView" Then
            ' Clearing the criteria keeps the frame's delete controller from carrying the
            ' own-reports filter into the next view.
            Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = Nothing
        End If

        ' This restores what OnActivated hid for these lists. The preview action is not touched
        ' because OnActivated hides it again on the next view anyway.
        If View.Id = "VATReport_VATReportGroupCustomers2M_ListView" Or View.Id = "VATReport_ListView_Closed" Then
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)

        End If
    End Sub

End Class
