' View controller for MobileListDashboards list views. It declares a single-object action for that
' list, and when the per-user list view is activated it restricts the list to records whose role
' is one of the current user's roles.
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering

Public Class MobileListDashboardsVC
    Inherits ViewController

    Private components As System.ComponentModel.IContainer = Nothing

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' The parameterless constructor runs first, so the action exists and is registered before
        ' the container takes ownership.
        MyClass.New()
        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aViewDashboardBase = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aViewDashboardBase
        '
        Me.aViewDashboardBase.Caption = "aView Dashboard Base"
        Me.aViewDashboardBase.ConfirmationMessage = Nothing
        Me.aViewDashboardBase.Id = "aViewDashboardBase"
        Me.aViewDashboardBase.ImageName = Nothing
        Me.aViewDashboardBase.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewDashboardBase.Shortcut = Nothing
        Me.aViewDashboardBase.Tag = Nothing
        Me.aViewDashboardBase.TargetObjectsCriteria = Nothing
        Me.aViewDashboardBase.TargetObjectType = GetType(MobileListDashboards)
        Me.aViewDashboardBase.TargetViewId = Nothing
        Me.aViewDashboardBase.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aViewDashboardBase.ToolTip = Nothing
        Me.aViewDashboardBase.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
    End Sub
    Protected WithEvents aViewDashboardBase As DevExpress.ExpressApp.Actions.SimpleAction

    Public Sub New()
        MyClass.InitializeComponent()
        MyClass.RegisterActions(components)
    End Sub

 
#Region "aActiveUserOnly"
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Only this view id is filtered; other list views of the type show every record.
        If View.Id = "MobileListDashboards_ListView_User" Then
            Dim cs As DevExpress.ExpressApp.CollectionSource = CType(TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource, DevExpress.ExpressApp.CollectionSource)
            Dim CurrentUser As DevExpress.Persistent.BaseImpl.User = TryCast(SecuritySystem.CurrentUser, DevExpress.Persistent.BaseImpl.User)
            Dim filterCriteria As String = ""
            Dim roleCount As Long = 0
            ' Begin and End batch the criteria change so the source reloads once, and the ByRole
            ' key replaces any earlier entry on each activation.
            cs.BeginUpdateCriteria()
            For Each objRole In CurrentUser.Roles
                If (roleCount = 0) Then
                    ' Builds an in-list of role Oids: two roles A and B give Role.Oid in
                    ' ('A','B').
                    filterCriteria = "Role.Oid in ('" & objRole.Oid.ToString & "'"
                Else
                    filterCriteria = filterCriteria & ",'" & objRole.Oid.ToString & "'"
                End If
                roleCount = roleCount + 1
            Next
            If (filterCriteria = "") Then
                ' A user with no roles gets an always-false criterion, so the list is empty rather
                ' than unfiltered.
                cs.Criteria("ByRole") = CriteriaOperator.Parse("1=2")
            Else
                filterCriteria = filterCriteria & ")"
                cs.Criteria("ByRole") = CriteriaOperator.Parse(filterCriteria)
            End If
            cs.EndUpdateCriteria()
        End If
    End Sub

#End Region
End Class
