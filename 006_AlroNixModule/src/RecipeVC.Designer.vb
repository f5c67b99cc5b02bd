Partial Class RecipeVC
    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub


    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aRecipe_ChangeRowGroups = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aInsertServicesToRecipe = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aRecipe_ChangeRowGroups
        '
        Me.aRecipe_ChangeRowGroups.AcceptButtonCaption = Nothing
        Me.aRecipe_ChangeRowGroups.CancelButtonCaption = Nothing
        Me.aRecipe_ChangeRowGroups.Caption = "Recipe Change RowGroups"
        Me.aRecipe_ChangeRowGroups.ConfirmationMessage = Nothing
        Me.aRecipe_ChangeRowGroups.Id = "aRecipe_ChangeRowGroups"
        Me.aRecipe_ChangeRowGroups.ImageName = Nothing
        Me.aRecipe_ChangeRowGroups.Shortcut = Nothing
        Me.aRecipe_ChangeRowGroups.Tag = Nothing
        Me.aRecipe_ChangeRowGroups.TargetObjectsCriteria = Nothing
        Me.aRecipe_ChangeRowGroups.TargetViewId = Nothing
        Me.aRecipe_ChangeRowGroups.ToolTip = Nothing
        Me.aRecipe_ChangeRowGroups.TypeOfView = Nothing
        '
        'aInsertServicesToRecipe
        '
        Me.aInsertServicesToRecipe.AcceptButtonCaption = Nothing
        Me.aInsertServicesToRecipe.CancelButtonCaption = Nothing
        Me.aInsertServicesToRecipe.Caption = "Insert Services To Recipe"
        Me.aInsertServicesToRecipe.ConfirmationMessage = Nothing
        Me.aInsertServicesToRecipe.Id = "aInsertServicesToRecipe"
        Me.aInsertServicesToRecipe.ImageName = Nothing
        Me.aInsertServicesToRecipe.Shortcut = Nothing
        Me.aInsertServicesToRecipe.Tag = Nothing
        Me.aInsertServicesToRecipe.TargetObjectsCriteria = Nothing
        Me.aInsertServicesToRecipe.TargetViewId = Nothing
        Me.aInsertServicesToRecipe.ToolTip = Nothing
        Me.aInsertServicesToRecipe.TypeOfView = Nothing

    End Sub
    Friend WithEvents aRecipe_ChangeRowGroups As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aInsertServicesToRecipe As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class
