' View controller that adjusts CustomersMeeting views by view Id as they activate. It turns off
' the link/unlink and clone controllers on certain views, filters the Support and Subcontractor
' list views to the current user's customer, and locks detail-view records created on an earlier
' day. OnDeactivated turns the same controllers back on for the same view Ids, so the two methods
' must list matching Ids. The print action previews the report attached to the meeting's type.
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Security
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Reports

Partial Public Class CustomersMeeting_VC
    Inherits ViewController

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        If View.Id = "CustomersMeeting_CustomersMeetingDocuments_ListView" Then
            ' SetItemValue with key "" and False deactivates the controller for this frame;
            ' OnDeactivated sets the same key back to True, and under a different key the
            ' controller would stay off.
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If

        If View.Id = "CustomersMeeting_ListView_Support" Then
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

            Dim CurrentUser As User = TryCast(SecuritySystem.CurrentUser, User)
            ' Under criterion key BySupportCM the list shows only meetings whose Customers is the
            ' customer of the Contacts record linked to the current user; with no contact or no
            ' customer, 1=2 shows nothing.
            Dim oContacts As Contacts = os.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", os.GetObject(CurrentUser)))
            If Not oContacts Is Nothing Then
                If Not oContacts.Customers Is Nothing Then
                    TryCast(View, ListView).CollectionSource.Criteria("BySupportCM") = CriteriaOperator.Parse("Customers.Oid = ?", oContacts.Customers.Oid)
                Else
                    TryCast(View, ListView).CollectionSource.Criteria("BySupportCM") = CriteriaOperator.Parse("1=2")
                End If
            Else
                TryCast(View, ListView).CollectionSource.Criteria("BySupportCM") = CriteriaOperator.Parse("1=2")
            End If
        End If

        If View.Id = "CustomersMeeting_ListView_Subcontractor" Then
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

            Dim CurrentUser As User = TryCast(SecuritySystem.CurrentUser, User)
            Dim oContacts As Contacts = os.FindObject(Of Contacts)(CriteriaOperator.Parse("User = ?", os.GetObject(CurrentUser)))
            If Not oContacts Is Nothing Then
                If Not oContacts.Customers Is Nothing Then
                    ' Builds an in-list of the user Oids of each contact of that customer, so two
                    ' contacts give UserCreated.Oid in('oid1','oid2'), and Remove drops the
                    ' trailing comma before the parenthesis is closed.
                    Dim s As String = "UserCreated.Oid in("
                    For Each Item As Contacts In oContacts.Customers.Contacts
                        s += "'" & Item.User.Oid.ToString & "',"
                    Next
                    s = s.Remove(s.Length - 1, 1)
                    s += ")"
                    TryCast(View, ListView).CollectionSource.Criteria("BySupportCM") = CriteriaOperator.Parse(s)
                Else
                    TryCast(View, ListView).CollectionSource.Criteria("BySupportCM") = CriteriaOperator.Parse("1=2")
                End If
            Else
                TryCast(View, ListView).CollectionSource.Criteria("BySupportCM") = CriteriaOperator.Parse("1=2")
            End If
        End If

        If View.Id = "CustomersMeeting_DetailView_Subcontractor" Then
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
        End If

        If View.Id = "CustomersMeeting_DetailView" Then
            ' In a detail view the first selected object is the displayed meeting, and new unsaved
            ' meetings are skipped.
            Dim CustomersMeeting As CustomersMeeting = TryCast(View.SelectedObjects(0), CustomersMeeting)
            If Not CustomersMeeting Is Nothing Then
                If Not TryCast(View.ObjectSpace, XPObjectSpace).Session.IsNewObject(CustomersMeeting) Then
                    If CustomersMeeting.IsEditable = True Then
                        Dim Save As Boolean = False
                        ' The creation stamp is compared with GeneralFunction.GetSQLTime for the
                        ' session by year, then month, then day: a meeting created on day 2 and
                        ' opened on day 5 of the same month and year locks, while one opened on
                        ' its creation day stays editable.
                        If CustomersMeeting.ObjectCreated.Year < GeneralFunction.GetSQLTime(TryCast(View.ObjectSpace, XPObjectSpace).Session).Year Then
                            CustomersMeeting.IsEditable = False
                            Save = True
                        ElseIf CustomersMeeting.ObjectCreated.Month < GeneralFunction.GetSQLTime(TryCast(View.ObjectSpace, XPObjectSpace).Session).Month Then
                            CustomersMeeting.IsEditable = False
                            Save = True
                        ElseIf CustomersMeeting.ObjectCreated.Day < GeneralFunction.GetSQLTime(TryCast(View.ObjectSpace, XPObjectSpace).Session).Day Then
                            CustomersMeeting.IsEditable = False
                            Save = True
                        End If

                        If Save = True Then
                            ' CommitChanges stores the lock at once, so the IsEditable appearance
                            ' rule disables the fields here and on every later opening.
                            TryCast(View.ObjectSpace, XPObjectSpace).CommitChanges()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "CustomersMeeting_CustomersMeetingDocuments_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If View.Id = "CustomersMeeting_ListView_Support" Then
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If View.Id = "CustomersMeeting_ListView_Subcontractor" Then
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If

        If View.Id = "CustomersMeeting_DetailView_Subcontractor" Then
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
        End If
    End Sub

    ''' <summary>
    ''' Prints the first selected meeting, which needs a type that in turn has a ReportData;
    ''' otherwise a message box reports which one is missing.
    ''' </summary>
    Private Sub aCustomersMeeting_Print_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCustomersMeeting_Print.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim CustomersMeeting As CustomersMeeting = TryCast(View.SelectedObjects(0), CustomersMeeting)
        If Not CustomersMeeting Is Nothing Then
            If Not CustomersMeeting.CustomersMeetingState Is Nothing Then
                Dim reportData As ReportData = CustomersMeeting.CustomersMeetingState.ReportData
                If Not reportData Is Nothing Then
                    Dim controller As ReportServiceController = Frame.GetController(Of ReportServiceController)()
                    ' The criterion Oid=? limits the previewed report to this one meeting.
                    controller.ShowPreview(reportData, CriteriaOperator.Parse("Oid=?", CustomersMeeting.Oid), True)
                Else
                    MsgBox("Nincs beállítva nyomtatvány!")
                End If
            Else
                MsgBox("Nincs beállítva az egyeztetés típusa, így nem lehet nyomtatni!")
            End If
        End If
    End Sub


End Class
