' View controller that adjusts standard actions according to the view it is activated in, and runs
' the balance report action. In the BallanceHeader list and detail views it limits deletion to
' records the current user created, or to any record when the user is SysAdmin; in the detail view
' it applies the same limit to the report action. In the list view it also switches cloning off
' until deactivation. In the two nested TrialBalanceHeader views it disables editing actions and
' shows the current or earlier trial balance of the BallanceHeader selected in the parent view.
Imports System
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.CloneObject

Public Class BallanceVC
    Inherits DevExpress.ExpressApp.ViewController
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        Dim _XpObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _currentUser As User
        ' The user is loaded into this view's object space so that its Oid can feed the criteria
        ' below.
        If _XpObjectSpace IsNot Nothing Then _currentUser = _XpObjectSpace.GetObjectByKey(Of User)(_XpObjectSpace.GetKeyValue(SecuritySystem.CurrentUser))
        If View.Id = "BallanceHeader_ListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            ' The criteria enable the action for an object whose UserCreated.Oid equals the
            ' current user's Oid, and for every object when the current user name is SysAdmin. For
            ' example, user X sees Delete only on headers that X created.
            Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = CriteriaOperator.Parse("UserCreated.Oid=? or 'SysAdmin'=?", _currentUser.Oid, SecuritySystem.CurrentUserName).ToString()
        ElseIf View.Id = "BallanceHeader_DetailView" Then
            Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = CriteriaOperator.Parse("UserCreated.Oid=? or 'SysAdmin'=?", _currentUser.Oid, SecuritySystem.CurrentUserName).ToString()
            Frame.GetController(Of BallanceVC).aGenerateBallanceReport.TargetObjectsCriteria = CriteriaOperator.Parse("UserCreated.Oid=? or 'SysAdmin'=?", _currentUser.Oid, SecuritySystem.CurrentUserName).ToString()
        ElseIf View.Id = "TrialBalanceHeader_DetailView_BallanceHeader_Current" Then
            ' Switching off modification, deletion, cloning and creation leaves the nested view
            ' for display only.
            Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            ' The nested frame's ViewItem.View is the parent BallanceHeader view, and its first
            ' selected object decides which trial balance is shown.
            Dim ball As BallanceHeader = TryCast((TryCast(Frame, NestedFrame)).ViewItem.View.SelectedObjects(0), BallanceHeader)
            If ball IsNot Nothing Then
                ' GetObject brings the header's TrialBalanceHeader into this view's object space,
                ' so the current object belongs to the same space as the view.
                View.CurrentObject = _XpObjectSpace.GetObject(Of TrialBalanceHeader)(ball.TrialBalanceHeader)
            End If
        ElseIf View.Id = "TrialBalanceHeader_DetailView_BallanceHeader_Previous" Then
            Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Dim ball As BallanceHeader = TryCast((TryCast(Frame, NestedFrame)).ViewItem.View.SelectedObjects(0), BallanceHeader)
            If ball IsNot Nothing Then
                View.CurrentObject = _XpObjectSpace.GetObject(Of TrialBalanceHeader)(ball.TrialBalanceHeaderBefore)
            End If
        End If
    End Sub

    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
        ' Reactivates cloning under the same empty key used in OnActivated, so the list view's
        ' switch-off does not outlast the view.
        If View.Id = "BallanceHeader_ListView" Then Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
    End Sub

    Private Sub aGenerateBallanceReport_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateBallanceReport.Execute
        Dim _XpObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _currentBallanceHeader As BallanceHeader = TryCast(View.SelectedObjects(0), BallanceHeader)
        If _currentBallanceHeader IsNot Nothing Then
            ' The current trial balance is loaded before the earlier one, and each is skipped when
            ' its reference is empty.
            If _currentBallanceHeader.TrialBalanceHeader IsNot Nothing Then Frame.GetController(Of TrialBalanceVC).LoadTrialBalanceNew(_XpObjectSpace, _currentBallanceHeader.TrialBalanceHeader)
            If _currentBallanceHeader.TrialBalanceHeaderBefore IsNot Nothing Then Frame.GetController(Of TrialBalanceVC).LoadTrialBalanceNew(_XpObjectSpace, _currentBallanceHeader.TrialBalanceHeaderBefore)
        End If
    End Sub

    Public Event InitWork(ByVal _Minimum As Int64, _Step As Int64, ByVal _Maximum As Int64)
    Public Event DoWork()
    Public Event FinalWork()

End Class
