' View controller for HR person tasks with two jobs. On activation of the list view with ID
' HRPersonTasks_ListView_CurrentUser, it filters the list to tasks linked to the logged-on user
' through HRPersonAlias or HRPerson. Its popup action first builds, in a separate object space, a
' list of every application-model view whose ID starts with @@. When the user confirms, it copies
' the chosen view ID into the ViewID of the first selected task.
Imports System
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp

Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils

Partial Public Class HRPersonTasks_VC
    Inherits ViewController


    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Registers the designer-created actions, including aHRPersonTask_SetViewID, so their
        ' Handles clauses below take effect.
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' The user filter applies only to this one list view ID; other views shown with this
        ' controller stay unfiltered.
        If View.Id = "HRPersonTasks_ListView_CurrentUser" Then
            Dim XOS As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

            Dim currList As ListView = TryCast(View, ListView)
            If currList IsNot Nothing Then
                ' TryCast yields Nothing when the security user is not of type User.
                Dim currentUser As User = TryCast(SecuritySystem.CurrentUser, User)

                ' Bracketing the change with BeginUpdateCriteria and EndUpdateCriteria makes the
                ' collection reload once, after the criterion is added.
                currList.CollectionSource.BeginUpdateCriteria()
                ' GetObject re-fetches the user inside this view's object space, so the criteria
                ' parameter belongs to the same session as the listed tasks.
                currList.CollectionSource.Criteria.Add("CurrentUser", CriteriaOperator.Parse("HRPersonAlias.User=? OR HRPerson.User=?", XOS.GetObject(currentUser), XOS.GetObject(currentUser)))
                currList.CollectionSource.EndUpdateCriteria()
            End If
        End If

    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub

    Private Sub aHRPersonTask_SetViewID_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aHRPersonTask_SetViewID.CustomizePopupWindowParams
        Dim XOS As XPObjectSpace = Nothing
        Try
            ' A separate object space keeps the temporary popup items out of the main view's
            ' object space and its pending changes.
            XOS = CType(Application.CreateObjectSpace(), XPObjectSpace)

            Dim currCollection As CollectionSource = New CollectionSource(XOS, GetType(HRPErsonTask_ViewList_PopUp))

            For Each currView In View.Model.Application.Views
                ' In VB's Like operator, @ is a literal character and * matches any rest, so only
                ' IDs beginning with "@@" are listed.
                If currView.Id Like "@@*" Then
                    Dim pItem As HRPErsonTask_ViewList_PopUp = XOS.CreateObject(Of HRPErsonTask_ViewList_PopUp)
                    pItem.IDName = currView.Id
                    pItem.IDCaption = currView.Caption

                    currCollection.Add(pItem)
                End If
            Next
            ' Third argument True creates the list as a root view, which disposes its object space.
            e.View = Application.CreateListView("HRPErsonTask_ViewList_PopUp_ListView", currCollection, True)
        Catch ex As Exception
            ' When creation fails, no view owns the new object space, so it is disposed here.
            If XOS IsNot Nothing Then
                XOS.Dispose()
            End If
            MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub aHRPersonTask_SetViewID_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aHRPersonTask_SetViewID.Execute
        Try
            Dim XOS As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)

            ' If nothing is selected, SelectedObjects(0) throws. The Catch below turns that error
            ' into the same message box.
            Dim pItem As HRPErsonTask_ViewList_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), HRPErsonTask_ViewList_PopUp)
            If pItem Is Nothing Then
                Throw New Exception("*Nem lett kiválasztva egyetlen sor sem!")
            End If


            Dim currItem As HRPersonTasks = TryCast(View.SelectedObjects(0), HRPersonTasks)
            If currItem Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            ' Only the property is changed here. Nothing is committed, so the new ViewID is saved
            ' along with the view's other changes.
            currItem.ViewID = pItem.IDName


        Catch ex As Exception
                MsgBox(ex.Message, vbCritical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
End Class
