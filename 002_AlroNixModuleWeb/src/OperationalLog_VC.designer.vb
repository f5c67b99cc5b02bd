Partial Class OperationalLog_VC
    Inherits AlroNix.[Module].OperationalLog_VC

    'Le composant requiert le Concepteur Windows Form.
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur de composants
    'Elle peut être modifiée à l'aide du Concepteur de composants.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Requise pour la prise en charge du Concepteur Composant Windows Forms
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'REMARQUE : la procédure suivante est requise par le Concepteur de composants
    'Elle peut être modifiée à l'aide du Concepteur de composants.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aOperationLog_PrintLogs = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aOperationLog_PrintLog_Execute = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aOperationaLog_CreateNewSupportLog = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aOperationLog_PrintLogs
        '
        Me.aOperationLog_PrintLogs.Caption = "aOperationLog_PrintLogs"
        Me.aOperationLog_PrintLogs.ConfirmationMessage = Nothing
        Me.aOperationLog_PrintLogs.Id = "aOperationLog_PrintLogs"
        Me.aOperationLog_PrintLogs.ImageName = Nothing
        Me.aOperationLog_PrintLogs.Shortcut = Nothing
        Me.aOperationLog_PrintLogs.Tag = Nothing
        Me.aOperationLog_PrintLogs.TargetObjectsCriteria = Nothing
        Me.aOperationLog_PrintLogs.TargetObjectType = GetType(AlroNix.[Module].OperationalLog)
        Me.aOperationLog_PrintLogs.TargetViewId = Nothing
        Me.aOperationLog_PrintLogs.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aOperationLog_PrintLogs.ToolTip = Nothing
        Me.aOperationLog_PrintLogs.TypeOfView = GetType(DevExpress.ExpressApp.ListView)
        '
        'aOperationLog_PrintLog_Execute
        '
        Me.aOperationLog_PrintLog_Execute.Caption = "aOperationLog_PrintLog_Execute"
        Me.aOperationLog_PrintLog_Execute.ConfirmationMessage = Nothing
        Me.aOperationLog_PrintLog_Execute.Id = "aOperationLog_PrintLog_Execute"
        Me.aOperationLog_PrintLog_Execute.ImageName = Nothing
        Me.aOperationLog_PrintLog_Execute.Shortcut = Nothing
        Me.aOperationLog_PrintLog_Execute.Tag = Nothing
        Me.aOperationLog_PrintLog_Execute.TargetObjectsCriteria = Nothing
        Me.aOperationLog_PrintLog_Execute.TargetObjectType = GetType(AlroNix.[Module].OperationLog_ViewLogs_PopUp)
        Me.aOperationLog_PrintLog_Execute.TargetViewId = Nothing
        Me.aOperationLog_PrintLog_Execute.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aOperationLog_PrintLog_Execute.ToolTip = Nothing
        Me.aOperationLog_PrintLog_Execute.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aOperationaLog_CreateNewSupportLog
        '
        Me.aOperationaLog_CreateNewSupportLog.Caption = "aOperationaLog_CreateNewSupportLog"
        Me.aOperationaLog_CreateNewSupportLog.Category = "ObjectsCreation"
        Me.aOperationaLog_CreateNewSupportLog.ConfirmationMessage = Nothing
        Me.aOperationaLog_CreateNewSupportLog.Id = "aOperationaLog_CreateNewSupportLog"
        Me.aOperationaLog_CreateNewSupportLog.ImageName = Nothing
        Me.aOperationaLog_CreateNewSupportLog.Shortcut = Nothing
        Me.aOperationaLog_CreateNewSupportLog.Tag = Nothing
        Me.aOperationaLog_CreateNewSupportLog.TargetObjectsCriteria = Nothing
        Me.aOperationaLog_CreateNewSupportLog.TargetViewId = "OperationalLog_ListView_Support"
        Me.aOperationaLog_CreateNewSupportLog.ToolTip = Nothing
        Me.aOperationaLog_CreateNewSupportLog.TypeOfView = Nothing

    End Sub
    Friend WithEvents aOperationLog_PrintLogs As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOperationLog_PrintLog_Execute As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aOperationaLog_CreateNewSupportLog As DevExpress.ExpressApp.Actions.SimpleAction
End Class
