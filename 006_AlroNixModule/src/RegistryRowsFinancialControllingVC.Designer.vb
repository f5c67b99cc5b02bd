Partial Class RegistryRowsFinancialControllingVC

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)

    End Sub

#Region "Component Designer generated code"

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aOpenContractRows = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewRegistryNoTask = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aOpenContractRows
        '
        Me.aOpenContractRows.Caption = "OpenContractRows"
        Me.aOpenContractRows.ConfirmationMessage = Nothing
        Me.aOpenContractRows.Id = "aOpenContractRows"
        Me.aOpenContractRows.ImageName = Nothing
        Me.aOpenContractRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aOpenContractRows.Shortcut = Nothing
        Me.aOpenContractRows.Tag = Nothing
        Me.aOpenContractRows.TargetObjectsCriteria = Nothing
        Me.aOpenContractRows.TargetViewId = "RegistryRowsFinancialControlling_DetailView"
        Me.aOpenContractRows.ToolTip = Nothing
        Me.aOpenContractRows.TypeOfView = Nothing
        '
        'aViewRegistryNoTask
        '
        Me.aViewRegistryNoTask.Caption = "aView Registry No Task"
        Me.aViewRegistryNoTask.ConfirmationMessage = Nothing
        Me.aViewRegistryNoTask.Id = "aViewRegistryNoTask"
        Me.aViewRegistryNoTask.ImageName = Nothing
        Me.aViewRegistryNoTask.Shortcut = Nothing
        Me.aViewRegistryNoTask.Tag = Nothing
        Me.aViewRegistryNoTask.TargetObjectsCriteria = Nothing
        Me.aViewRegistryNoTask.TargetObjectType = GetType(AlroNix.Module.RegistryHeader)
        Me.aViewRegistryNoTask.TargetViewId = Nothing
        Me.aViewRegistryNoTask.ToolTip = Nothing
        Me.aViewRegistryNoTask.TypeOfView = Nothing
        '
        'RegistryRowsFinancialControllingVC
        '

    End Sub

#End Region

    Friend WithEvents aOpenContractRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewRegistryNoTask As DevExpress.ExpressApp.Actions.SimpleAction
End Class
