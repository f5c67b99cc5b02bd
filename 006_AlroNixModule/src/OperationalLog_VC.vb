' Restricts which operational log records each OperationalLog list view shows, choosing by view Id
' and starting from the logged-in user's contact and customer. The filter is written into the
' list's collection source each time the controller activates. On the documents list view it
' switches off clone, open-object and link/unlink handling, and turns them back on when
' deactivated. It also provides an action that opens a new Question for the current user in its
' own object space.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Data.Filtering
Public Class OperationalLog_VC
    Inherits ViewController

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary>
    ''' The action is offered only in OperationalLog list views and is enabled only when exactly one
    ''' row is selected, although the handler does not read the selection.
    ''' </summary>
    Friend WithEvents aOperationLog_CreateQuestion As DevExpress.ExpressApp.Actions.SimpleAction

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor first so the action exists and is registered before
        ' the controller joins the container.
        MyClass.New()
        Container.Add(Me)
    End Sub

    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub


    <System.Diagnostics.DebuggerStepThrough()> _
     Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aOperationLog_CreateQuestion = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aOperationLog_CreateQuestion
        '
        Me.aOperationLog_CreateQuestion.Caption = "aOperationLog_CreateQuestion"
        Me.aOperationLog_CreateQuestion.ConfirmationMessage = Nothing
        Me.aOperationLog_CreateQuestion.Id = "aOperationLog_CreateQuestion"
        Me.aOperationLog_CreateQuestion.ImageName = Nothing
        Me.aOperationLog_CreateQuestion.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aOperationLog_CreateQuestion.Shortcut = Nothing
        Me.aOperationLog_CreateQuestion.Tag = Nothing
        Me.aOperationLog_CreateQuestion.TargetObjectsCriteria = Nothing
        Me.aOperationLog_CreateQuestion.TargetObjectType = GetType(OperationalLog)
        Me.aOperationLog_CreateQuestion.TargetViewId = Nothing
        Me.aOperationLog_CreateQuestion.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aOperationLog_CreateQuestion.ToolTip = Nothing
        Me.aOperationLog_CreateQuestion.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub

    Public Sub New()
        InitializeComponent()
        Me.RegisterActions(components)
    End Sub


    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Subcontractor views show only logs whose workplace is linked through one of the
        ' subcontractor's customer entries. Entries with no workplace are skipped.
        If View.Id = "OperationalLog_ListView_Subconractor" Or View.Id = "OperationalLog_ListView_Subconractor_HFR" Then
            Dim os As XPObjectSpace
            os = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            Dim GLoggedUser As User
            If os IsNot Nothing Then
                GLoggedUser = os.GetObjectByKey(Of User)(os.GetKeyValue(SecuritySystem.CurrentUser))
            End If

            Dim LoggedContact As Contacts = os.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", GLoggedUser))

            Dim loggedSubcontractor As Subcontractor = Nothing
            If LoggedContact IsNot Nothing Then
                loggedSubcontractor = os.FindObject(Of Subcontractor)(CriteriaOperator.Parse("Customers=?", LoggedContact.Customers))
            End If

            Dim listCollectionSource As CollectionSource = DirectCast(TryCast(View, ListView).CollectionSource, CollectionSource)
            Dim Str As String = "WorkPlace.Oid in('"
            If loggedSubcontractor IsNot Nothing AndAlso loggedSubcontractor.SubcontractorCustomers.Count > 0 Then
                For Each subcontractorCustomer As SubcontractorCustomers In loggedSubcontractor.SubcontractorCustomers
                    If Not subcontractorCustomer.Workplace Is Nothing Then
                        Str += subcontractorCustomer.Workplace.Oid.ToString & "','"
                    End If
                Next
            Else
                Str = "1=2"
            End If
            ' The prefix "WorkPlace.Oid in('" is 18 characters long, so a longer string means at
            ' least one Oid was appended. The trailing ",'" is removed and ")" is added. For
            ' example, "WorkPlace.Oid in('X','" becomes "WorkPlace.Oid in('X')". An unchanged
            ' prefix, or "1=2", ends up as "1=2" and shows no rows.
            If Str.Length > 18 Then
                Str = Str.Remove(Str.Length - 2, 2)
                Str = Str & ")"
            Else
                Str = "1=2"
            End If
            ' Every branch writes under the same "First" key, so each activation replaces the
            ' earlier filter instead of adding to it. Begin/EndUpdateCriteria make the list reload
            ' once after the change.
            listCollectionSource.BeginUpdateCriteria()
            listCollectionSource.Criteria("First") = CriteriaOperator.Parse(Str)
            listCollectionSource.EndUpdateCriteria()
        End If

        If View.Id = "OperationalLog_ListView_Support" Then
            Dim osv As XPObjectSpace
            osv = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            Dim GLoggedUserOSV As User
            If osv IsNot Nothing Then
                GLoggedUserOSV = osv.GetObjectByKey(Of User)(osv.GetKeyValue(SecuritySystem.CurrentUser))
            End If

            Dim LoggedContactOSV As Contacts = osv.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", GLoggedUserOSV))

            Dim WP As WorkPlace = Nothing
            If LoggedContactOSV IsNot Nothing Then
                ' The support view shows the logs of the customer's single workplace whose
                ' OperationalLogType is 'General'. If none is found, "1=2" empties the list.
                WP = osv.FindObject(Of WorkPlace)(CriteriaOperator.Parse("Customers=? and OperationalLogType='General'", LoggedContactOSV.Customers))
            End If

            Dim supportCollectionSource As CollectionSource = DirectCast(TryCast(View, ListView).CollectionSource, CollectionSource)
            Dim Str As String = ""
            If Not WP Is Nothing Then
                Str = "WorkPlace.Oid='" + WP.Oid.ToString + "'"
            Else
                Str = "1=2"
            End If
            supportCollectionSource.BeginUpdateCriteria()
            supportCollectionSource.Criteria("First") = CriteriaOperator.Parse(Str)
            supportCollectionSource.EndUpdateCriteria()
        End If

        If View.Id = "OperationalLog_ListView_Support_HFR" Then
                Dim osv1 As XPObjectSpace
                osv1 = TryCast(Me.View.ObjectSpace, XPObjectSpace)
                Dim GLoggedUserOSV1 As User
                If osv1 IsNot Nothing Then
                GLoggedUserOSV1 = osv1.GetObjectByKey(Of User)(osv1.GetKeyValue(SecuritySystem.CurrentUser))
                End If

                Dim LoggedContactOSV1 As Contacts = osv1.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", GLoggedUserOSV1))

                Dim WP1 As WorkPlace = Nothing
                If LoggedContactOSV1 IsNot Nothing Then
                    ' Same as the support view, but it selects the workplace of type 'HFR'.
                    WP1 = osv1.FindObject(Of WorkPlace)(CriteriaOperator.Parse("Customers=? and OperationalLogType='HFR'", LoggedContactOSV1.Customers))
                End If

                Dim collectionSource1 As CollectionSource = DirectCast(TryCast(View, ListView).CollectionSource, CollectionSource)
                Dim Str1 As String = ""
                If Not WP1 Is Nothing Then
                    Str1 = "WorkPlace.Oid='" + WP1.Oid.ToString + "'"
                Else
                    Str1 = "1=2"
                End If
                collectionSource1.BeginUpdateCriteria()
                collectionSource1.Criteria("First") = CriteriaOperator.Parse(Str1)
                collectionSource1.EndUpdateCriteria()
            End If

        If View.Id = "OperationalLog_OperationalLogDocuments_ListView" Then
            ' These controllers stay disabled only while this view is active. OnDeactivated sets
            ' the same empty-keyed item back to True, so the two blocks must keep the same key.
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If View.Id = "OperationalLog_ListView_Subconractor" Then


        End If

        If View.Id = "OperationalLog_OperationalLogDocuments_ListView" Then
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
        End If
    End Sub

    Private Sub aOperationLog_CreateQuestion_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aOperationLog_CreateQuestion.Execute
        ' A separate object space keeps the new Question apart from the list's unsaved state. The
        ' user is loaded from that same space so that AliasUser belongs to the session that will
        ' save the question.
        Dim os As XPObjectSpace = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
        Dim GLoggedUser As User = os.GetObjectByKey(Of User)(os.Session.GetKeyValue(SecuritySystem.CurrentUser))

        Dim newQuestion As New Question(os.Session)
        With newQuestion
            .AliasUser = GLoggedUser
        End With

        ' The detail view is created as a root view around the new object and handed to the
        ' framework through ShowViewParameters, which displays it once the action finishes.
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "Question_DetailView_User", True, newQuestion)

    End Sub
End Class
