' View controller for installation documentations. On one support list it restricts the rows to
' the logged-in user's customer, and elsewhere it offers a popup action that bulk-edits the two
' row-group fields. OnActivated and OnDeactivated act only on the view with the given Id.
' Activation switches off current-object processing and the group-change action there, and
' deactivation switches both back on under the same empty key. The popup action has two steps:
' CustomizePopupWindowParams builds a prefilled dialog object in a separate object space, then
' Execute copies the chosen values onto every selected row and commits the view's object space.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Security

Public Class InstallationVC

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        If View.Id = "Installation_InstallationDocumentations_ListView_Support" Then
            ' Switching this controller off stops the list from processing the clicked row as the
            ' current object. The empty key must match the key used in OnDeactivated so that the
            ' item can be reset.
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Dim xpos As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' The Contacts record linked to the current user supplies the customer. The user is
            ' first brought into this object space so that the criterion compares objects from the
            ' same space.
            Dim Owner As Contacts = xpos.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", xpos.GetObject(SecuritySystem.CurrentUser)))

            If Not Owner Is Nothing Then
                If Not Owner.Customers Is Nothing Then
                    ' Keeps only documentations whose installation appears in a takeover protocol
                    ' of that customer with a header that is no longer editable. Because the
                    ' filter is stored under the ByPartner key, each activation replaces it
                    ' instead of adding another.
                    TryCast(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("Installation.TakeoverProtocolRows.TakeoverProtocolHeader.Customers.Oid = ? and Installation.TakeoverProtocolRows.TakeoverProtocolHeader.IsEditable=False ", Owner.Customers.Oid)
                Else
                    ' 1=2 never holds, so a user with a contact but no customer gets an empty list
                    ' instead of every row.
                    TryCast(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
                End If
            Else
                TryCast(View, ListView).CollectionSource.Criteria("ByPartner") = CriteriaOperator.Parse("1=2")
            End If
            Me.Frame.GetController(Of InstallationVC).aInstallation_ChangeGroups.Active.SetItemValue("", False)
        End If

    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "Installation_InstallationDocumentations_ListView_Support" Then
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of InstallationVC).aInstallation_ChangeGroups.Active.SetItemValue("", True)
        End If
    End Sub

    Private Sub aInstallation_ChangeGroups_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aInstallation_ChangeGroups.CustomizePopupWindowParams
        Try
            If View.SelectedObjects.Count = 0 Then Throw New Exception("*Nincs kiválasztva egyetlen sor sem!")

            ' The dialog object is created in its own object space, so it stays apart from the
            ' list's object space that Execute later commits.
            Dim ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim DetObj As Installation_ChangeGroups_PopUp = ObjectSpace.CreateObject(Of Installation_ChangeGroups_PopUp)()

            ' Only the first selected row prefills the dialog. If several selected rows hold
            ' different groups, the values of the other rows are not shown.
            DetObj.RowGroup1 = TryCast(View.SelectedObjects(0), InstallationDocumentations).RowGroup1
            DetObj.RowGroup2 = TryCast(View.SelectedObjects(0), InstallationDocumentations).RowGroup2

            e.View = Application.CreateDetailView(ObjectSpace, "Installation_ChangeGroups_PopUp_DetailView", True, DetObj)

        Catch ex As Exception
            ' Any error, including an empty selection, is reported in a message box and no dialog
            ' view is assigned to e.View.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub aInstallation_ChangeGroups_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aInstallation_ChangeGroups.Execute
        Try
            Dim ObjectSpace As XPObjectSpace = DirectCast(View.ObjectSpace, XPObjectSpace)
            Dim DetObj As Installation_ChangeGroups_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), Installation_ChangeGroups_PopUp)

            If DetObj Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            For Each obj As InstallationDocumentations In View.SelectedObjects
                ' A group is written only when its Change flag is set. For example, with
                ' Change_RowGroup1 True and Change_RowGroup2 False, every selected row takes the
                ' dialog's RowGroup1 and keeps its own RowGroup2.
                If DetObj.Change_RowGroup1 Then obj.RowGroup1 = DetObj.RowGroup1
                If DetObj.Change_RowGroup2 Then obj.RowGroup2 = DetObj.RowGroup2
            Next

            ' A single commit saves all edited rows together, and any failure is shown in a
            ' message box.
            ObjectSpace.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
