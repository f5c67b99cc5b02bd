' Narrows support list views to the records of the signed-in user's own customer, hides some
' standard and custom actions while those views are shown, and lets an operator assign roles to
' users through a popup. OnActivated sets a named criterion or switches controllers off by view
' id, and OnDeactivated switches the same controllers back on under the same empty key, so the two
' methods must stay paired. The popup action builds its role list in CustomizePopupWindowParams
' and writes one link object per selected user in Execute.
Imports AlroNix.Logic
Imports AlroNix.[Module]
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.Data.Filtering

Partial Public Class Support_VC
    Inherits ViewController

    ''' <summary>
    ''' The designer-created components must exist before RegisterActions makes their actions known
    ''' to the framework.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        Me.RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        'Perform various tasks depending on the target View.

        If View.Id = "CRM_Opportunities_ListView_Support" Then
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' os.GetObject brings the security user into this view's object space, so the
            ' criterion compares against an object from the same session.
            Dim currentContact As Contacts = os.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", os.GetObject(SecuritySystem.CurrentUser)))
            If Not currentContact Is Nothing Then
                If Not currentContact.Customers Is Nothing Then
                    TryCast(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("Customers.Oid = ?", currentContact.Customers.Oid)
                Else
                    TryCast(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
                End If
            Else
                TryCast(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
            End If
        End If

        If View.Id = "Contracts_ListView_Support" Then
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim currentContact As Contacts = os.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", os.GetObject(SecuritySystem.CurrentUser)))
            If Not currentContact Is Nothing Then
                If Not currentContact.Customers Is Nothing Then
                    TryCast(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("Customers.Oid = ?", currentContact.Customers.Oid)
                Else
                    TryCast(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
                End If
            Else
                TryCast(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
            End If
        End If

        If View.Id = "PCIGroup_ListView_Support" Then
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' Unlike the two views above, this match uses the user's key value instead of the user
            ' object.
            Dim currentContact As Contacts = os.FindObject(Of Contacts)(CriteriaOperator.Parse("User.Oid = ?", SecuritySystem.CurrentUserId))
            ' Switches off the repair action owned by PCIVC while this view is open, and
            ' OnDeactivated turns it back on.
            Frame.GetController(Of PCIVC).aRepairPCIGroup.Active.SetItemValue("", False)
            If Not currentContact Is Nothing Then
                If Not currentContact.Customers Is Nothing Then
                    TryCast(View, ListView).CollectionSource.Criteria("BySubcontractorPCI") = CriteriaOperator.Parse("Customers.Oid = ?", currentContact.Customers.Oid)
                Else
                    TryCast(View, ListView).CollectionSource.Criteria("BySubcontractorPCI") = CriteriaOperator.Parse("1=2")
                End If
            Else
                TryCast(View, ListView).CollectionSource.Criteria("BySubcontractorPCI") = CriteriaOperator.Parse("1=2")
            End If
        End If

        If View.Id = "OfferOutHeader_ListView_Support" Then
            ' Turning these built-in controllers off removes the standard open, delete,
            ' link/unlink, clone and new commands from this list.
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        ' Each SetItemValue here reverses the matching one in OnActivated under the same empty
        ' key. Leaving one out would keep that controller off in the frame after the view closes.
        If View.Id = "OfferOutHeader_ListView_Support" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "PCIGroup_ListView_Support" Then
            Frame.GetController(Of PCIVC).aRepairPCIGroup.Active.SetItemValue("", True)
        End If
    End Sub

    Private Sub aCreateSupportUserRoles_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateSupportUserRoles.CustomizePopupWindowParams
        Try

            ' A separate object space holds the popup list, so selecting roles there does not
            ' touch the current view's objects.
            Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim cs As New CollectionSource(os, GetType(SupportRoles))

            e.View = Application.CreateListView("SupportRoles_ListView", cs, True)

        Catch ex As Exception
            ' The error is logged through a new object space, so the log commit is kept apart from
            ' the failed work. StackFrame() without arguments gives the current frame, so SubName
            ' records this handler's name.
            Dim currentObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim stackTrace As New System.Diagnostics.StackFrame()
            Dim errorLog As ErrorLog = currentObjectSpace.CreateObject(Of ErrorLog)()
            errorLog.Description = ex.Message
            errorLog.SubName = stackTrace.GetMethod().Name
            currentObjectSpace.CommitChanges()
            currentObjectSpace.Dispose()
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub aCreateSupportUserRoles_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateSupportUserRoles.Execute
        Try
            Dim os As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            ' Only the first object selected in the popup is used. With nothing selected, index 0
            ' throws, and the catch block logs the error.
            Dim p As SupportRoles = TryCast(e.PopupWindow.View.SelectedObjects(0), SupportRoles)
            ' Each selected row is treated as a User and gets one SupportUserRoles record, and all
            ' of them are saved by the single CommitChanges below.
            For Each o As User In View.SelectedObjects
                Dim ropp As SupportUserRoles = os.CreateObject(Of SupportUserRoles)()
                ropp.User = o
                ' GetObject loads the role from the popup's object space into this view's object
                ' space, which the new link object needs before the commit.
                ropp.SupportRoles = os.GetObject(p)
            Next

            os.CommitChanges()
        Catch ex As Exception
            Dim currentObjectSpace As IObjectSpace = Application.CreateObjectSpace()
            Dim stackTrace As New System.Diagnostics.StackFrame()
            Dim errorLog As ErrorLog = CType(currentObjectSpace, XPObjectSpace).CreateObject(Of ErrorLog)()
            errorLog.Description = ex.Message
            errorLog.SubName = stackTrace.GetMethod().Name
            currentObjectSpace.CommitChanges()
            currentObjectSpace.Dispose()
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
