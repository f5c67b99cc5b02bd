Partial Class CRM_LeadsVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Controller Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aQualifiedLeads = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aDisQualifiedLeads = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aCreate_CRM_Leads_Activity = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCreate_CRM_Leads_Activity_Task = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCRMTaskCompleted = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aCRMCreateTaskwithActivity = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aEdit_CRM_Leads_Activity = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aOpenCRM_Opportunities = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCRM_LeadsDocumentation_ChangeGroup = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aCRM_LeadsDocumentation_Remove = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCRM_Leads_Activity_Task_OpenBusinessDirectory = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aQualifiedLeads
        '
        Me.aQualifiedLeads.AcceptButtonCaption = Nothing
        Me.aQualifiedLeads.CancelButtonCaption = Nothing
        Me.aQualifiedLeads.Caption = "Qualify lead"
        Me.aQualifiedLeads.Category = "RecordEdit"
        Me.aQualifiedLeads.ConfirmationMessage = Nothing
        Me.aQualifiedLeads.Id = "aQualifiedLeads"
        Me.aQualifiedLeads.ImageName = "bookmark"
        Me.aQualifiedLeads.Shortcut = Nothing
        Me.aQualifiedLeads.Tag = Nothing
        Me.aQualifiedLeads.TargetObjectsCriteria = Nothing
        Me.aQualifiedLeads.TargetViewId = "CRM_Leads_DetailView"
        Me.aQualifiedLeads.ToolTip = Nothing
        Me.aQualifiedLeads.TypeOfView = Nothing
        '
        'aDisQualifiedLeads
        '
        Me.aDisQualifiedLeads.AcceptButtonCaption = Nothing
        Me.aDisQualifiedLeads.CancelButtonCaption = Nothing
        Me.aDisQualifiedLeads.Caption = "aDisQualifiedLeads"
        Me.aDisQualifiedLeads.Category = "RecordEdit"
        Me.aDisQualifiedLeads.ConfirmationMessage = Nothing
        Me.aDisQualifiedLeads.Id = "aDisQualifiedLeads"
        Me.aDisQualifiedLeads.ImageName = "bookmark"
        Me.aDisQualifiedLeads.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aDisQualifiedLeads.Shortcut = Nothing
        Me.aDisQualifiedLeads.Tag = Nothing
        Me.aDisQualifiedLeads.TargetObjectsCriteria = Nothing
        Me.aDisQualifiedLeads.TargetViewId = "CRM_Leads_DetailView"
        Me.aDisQualifiedLeads.ToolTip = Nothing
        Me.aDisQualifiedLeads.TypeOfView = Nothing
        '
        'aCreate_CRM_Leads_Activity
        '
        Me.aCreate_CRM_Leads_Activity.Caption = "Create activity"
        Me.aCreate_CRM_Leads_Activity.Category = "ObjectsCreation"
        Me.aCreate_CRM_Leads_Activity.ConfirmationMessage = Nothing
        Me.aCreate_CRM_Leads_Activity.Id = "aCreate_CRM_Leads_Activity"
        Me.aCreate_CRM_Leads_Activity.ImageName = "Action_New"
        Me.aCreate_CRM_Leads_Activity.Shortcut = Nothing
        Me.aCreate_CRM_Leads_Activity.Tag = Nothing
        Me.aCreate_CRM_Leads_Activity.TargetObjectsCriteria = Nothing
        Me.aCreate_CRM_Leads_Activity.TargetViewId = "CRM_Leads_CRM_Leads_Activity_ListView"
        Me.aCreate_CRM_Leads_Activity.ToolTip = Nothing
        Me.aCreate_CRM_Leads_Activity.TypeOfView = Nothing
        '
        'aCreate_CRM_Leads_Activity_Task
        '
        Me.aCreate_CRM_Leads_Activity_Task.Caption = "Create Task"
        Me.aCreate_CRM_Leads_Activity_Task.Category = "ObjectsCreation"
        Me.aCreate_CRM_Leads_Activity_Task.ConfirmationMessage = "Do you want to execute command ?"
        Me.aCreate_CRM_Leads_Activity_Task.Id = "aCreate_CRM_Leads_Activity_Task"
        Me.aCreate_CRM_Leads_Activity_Task.ImageName = "Action_New"
        Me.aCreate_CRM_Leads_Activity_Task.Shortcut = Nothing
        Me.aCreate_CRM_Leads_Activity_Task.Tag = Nothing
        Me.aCreate_CRM_Leads_Activity_Task.TargetObjectsCriteria = Nothing
        Me.aCreate_CRM_Leads_Activity_Task.TargetViewId = "CRM_Leads_Activity_CRM_Leads_Activity_Task_ListView"
        Me.aCreate_CRM_Leads_Activity_Task.ToolTip = Nothing
        Me.aCreate_CRM_Leads_Activity_Task.TypeOfView = Nothing
        '
        'aCRMTaskCompleted
        '
        Me.aCRMTaskCompleted.AcceptButtonCaption = Nothing
        Me.aCRMTaskCompleted.CancelButtonCaption = Nothing
        Me.aCRMTaskCompleted.Caption = "CRM Task Completed"
        Me.aCRMTaskCompleted.Category = "RecordEdit"
        Me.aCRMTaskCompleted.ConfirmationMessage = Nothing
        Me.aCRMTaskCompleted.Id = "aCRMTaskCompleted"
        Me.aCRMTaskCompleted.ImageName = Nothing
        Me.aCRMTaskCompleted.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCRMTaskCompleted.Shortcut = Nothing
        Me.aCRMTaskCompleted.Tag = Nothing
        Me.aCRMTaskCompleted.TargetObjectsCriteria = "Status<>4"
        Me.aCRMTaskCompleted.TargetViewId = Nothing
        Me.aCRMTaskCompleted.ToolTip = Nothing
        Me.aCRMTaskCompleted.TypeOfView = Nothing
        '
        'aCRMCreateTaskwithActivity
        '
        Me.aCRMCreateTaskwithActivity.AcceptButtonCaption = Nothing
        Me.aCRMCreateTaskwithActivity.CancelButtonCaption = Nothing
        Me.aCRMCreateTaskwithActivity.Caption = "Create task with activity"
        Me.aCRMCreateTaskwithActivity.Category = "ObjectsCreation"
        Me.aCRMCreateTaskwithActivity.ConfirmationMessage = Nothing
        Me.aCRMCreateTaskwithActivity.Id = "aCRMCreateTaskwithActivity"
        Me.aCRMCreateTaskwithActivity.ImageName = Nothing
        Me.aCRMCreateTaskwithActivity.Shortcut = Nothing
        Me.aCRMCreateTaskwithActivity.Tag = Nothing
        Me.aCRMCreateTaskwithActivity.TargetObjectsCriteria = Nothing
        Me.aCRMCreateTaskwithActivity.TargetViewId = Nothing
        Me.aCRMCreateTaskwithActivity.ToolTip = Nothing
        Me.aCRMCreateTaskwithActivity.TypeOfView = Nothing
        '
        'aEdit_CRM_Leads_Activity
        '
        Me.aEdit_CRM_Leads_Activity.Caption = "Edit CRM Activity"
        Me.aEdit_CRM_Leads_Activity.Category = "RecordEdit"
        Me.aEdit_CRM_Leads_Activity.ConfirmationMessage = Nothing
        Me.aEdit_CRM_Leads_Activity.Id = "aEdit_CRM_Leads_Activity"
        Me.aEdit_CRM_Leads_Activity.ImageName = Nothing
        Me.aEdit_CRM_Leads_Activity.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aEdit_CRM_Leads_Activity.Shortcut = Nothing
        Me.aEdit_CRM_Leads_Activity.Tag = Nothing
        Me.aEdit_CRM_Leads_Activity.TargetObjectsCriteria = Nothing
        Me.aEdit_CRM_Leads_Activity.TargetViewId = ""
        Me.aEdit_CRM_Leads_Activity.ToolTip = Nothing
        Me.aEdit_CRM_Leads_Activity.TypeOfView = Nothing
        '
        'aOpenCRM_Opportunities
        '
        Me.aOpenCRM_Opportunities.Caption = "Open CRM Opportunities or Lead"
        Me.aOpenCRM_Opportunities.Category = "RecordEdit"
        Me.aOpenCRM_Opportunities.ConfirmationMessage = Nothing
        Me.aOpenCRM_Opportunities.Id = "aOpenCRM_Opportunities"
        Me.aOpenCRM_Opportunities.ImageName = Nothing
        Me.aOpenCRM_Opportunities.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aOpenCRM_Opportunities.Shortcut = Nothing
        Me.aOpenCRM_Opportunities.Tag = Nothing
        Me.aOpenCRM_Opportunities.TargetObjectsCriteria = Nothing
        Me.aOpenCRM_Opportunities.TargetViewId = Nothing
        Me.aOpenCRM_Opportunities.ToolTip = Nothing
        Me.aOpenCRM_Opportunities.TypeOfView = Nothing
        '
        'aCRM_LeadsDocumentation_ChangeGroup
        '
        Me.aCRM_LeadsDocumentation_ChangeGroup.AcceptButtonCaption = Nothing
        Me.aCRM_LeadsDocumentation_ChangeGroup.CancelButtonCaption = Nothing
        Me.aCRM_LeadsDocumentation_ChangeGroup.Caption = "aCRM_LeadsDocumentation_ChangeGroup"
        Me.aCRM_LeadsDocumentation_ChangeGroup.ConfirmationMessage = Nothing
        Me.aCRM_LeadsDocumentation_ChangeGroup.Id = "aCRM_LeadsDocumentation_ChangeGroup"
        Me.aCRM_LeadsDocumentation_ChangeGroup.ImageName = Nothing
        Me.aCRM_LeadsDocumentation_ChangeGroup.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aCRM_LeadsDocumentation_ChangeGroup.Shortcut = Nothing
        Me.aCRM_LeadsDocumentation_ChangeGroup.Tag = Nothing
        Me.aCRM_LeadsDocumentation_ChangeGroup.TargetObjectsCriteria = Nothing
        Me.aCRM_LeadsDocumentation_ChangeGroup.TargetObjectType = GetType(CRM_LeadsDocumentation)
        Me.aCRM_LeadsDocumentation_ChangeGroup.TargetViewId = Nothing
        Me.aCRM_LeadsDocumentation_ChangeGroup.ToolTip = Nothing
        Me.aCRM_LeadsDocumentation_ChangeGroup.TypeOfView = Nothing
        '
        'aCRM_LeadsDocumentation_Remove
        '
        Me.aCRM_LeadsDocumentation_Remove.Caption = "aCRM_LeadsDocumentation_Remove"
        Me.aCRM_LeadsDocumentation_Remove.Category = "Edit"
        Me.aCRM_LeadsDocumentation_Remove.ConfirmationMessage = "Biztosan törlöd a kijelölt fájlokat?"
        Me.aCRM_LeadsDocumentation_Remove.Id = "aCRM_LeadsDocumentation_Remove"
        Me.aCRM_LeadsDocumentation_Remove.ImageName = "Action_Delete"
        Me.aCRM_LeadsDocumentation_Remove.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aCRM_LeadsDocumentation_Remove.Shortcut = Nothing
        Me.aCRM_LeadsDocumentation_Remove.Tag = Nothing
        Me.aCRM_LeadsDocumentation_Remove.TargetObjectsCriteria = Nothing
        Me.aCRM_LeadsDocumentation_Remove.TargetObjectType = GetType(CRM_LeadsDocumentation)
        Me.aCRM_LeadsDocumentation_Remove.TargetViewId = Nothing
        Me.aCRM_LeadsDocumentation_Remove.ToolTip = Nothing
        Me.aCRM_LeadsDocumentation_Remove.TypeOfView = Nothing
        '
        'aCRM_Leads_Activity_Task_OpenBusinessDirectory
        '
        Me.aCRM_Leads_Activity_Task_OpenBusinessDirectory.Caption = "aCRM_Leads_Activity_Task_OpenBusinessDirectory"
        Me.aCRM_Leads_Activity_Task_OpenBusinessDirectory.ConfirmationMessage = Nothing
        Me.aCRM_Leads_Activity_Task_OpenBusinessDirectory.Id = "aCRM_Leads_Activity_Task_OpenBusinessDirectory"
        Me.aCRM_Leads_Activity_Task_OpenBusinessDirectory.ImageName = Nothing
        Me.aCRM_Leads_Activity_Task_OpenBusinessDirectory.Shortcut = Nothing
        Me.aCRM_Leads_Activity_Task_OpenBusinessDirectory.Tag = Nothing
        Me.aCRM_Leads_Activity_Task_OpenBusinessDirectory.TargetObjectsCriteria = Nothing
        Me.aCRM_Leads_Activity_Task_OpenBusinessDirectory.TargetObjectType = GetType(CRM_Leads_Activity_Task)
        Me.aCRM_Leads_Activity_Task_OpenBusinessDirectory.TargetViewId = "CRM_Leads_Activity_Task_ListView"
        Me.aCRM_Leads_Activity_Task_OpenBusinessDirectory.ToolTip = Nothing
        Me.aCRM_Leads_Activity_Task_OpenBusinessDirectory.TypeOfView = Nothing

    End Sub

    Friend WithEvents aQualifiedLeads As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aDisQualifiedLeads As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCreate_CRM_Leads_Activity As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreate_CRM_Leads_Activity_Task As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCRMTaskCompleted As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCRMCreateTaskwithActivity As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aEdit_CRM_Leads_Activity As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOpenCRM_Opportunities As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCRM_LeadsDocumentation_ChangeGroup As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCRM_LeadsDocumentation_Remove As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCRM_Leads_Activity_Task_OpenBusinessDirectory As DevExpress.ExpressApp.Actions.SimpleAction
End Class
