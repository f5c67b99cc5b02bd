Partial Class HRPersonTasks_VC

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aHRPersonTask_SetViewID = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aHRPersonTask_SetViewID
        '
        Me.aHRPersonTask_SetViewID.AcceptButtonCaption = Nothing
        Me.aHRPersonTask_SetViewID.CancelButtonCaption = Nothing
        Me.aHRPersonTask_SetViewID.Caption = "aHRPersonTask_SetViewID"
        Me.aHRPersonTask_SetViewID.Category = "aHRPersonTask_SetViewID"
        Me.aHRPersonTask_SetViewID.ConfirmationMessage = Nothing
        Me.aHRPersonTask_SetViewID.Id = "aHRPersonTask_SetViewID"
        Me.aHRPersonTask_SetViewID.ImageName = Nothing
        Me.aHRPersonTask_SetViewID.Shortcut = Nothing
        Me.aHRPersonTask_SetViewID.Tag = Nothing
        Me.aHRPersonTask_SetViewID.TargetObjectsCriteria = Nothing
        Me.aHRPersonTask_SetViewID.TargetObjectType = GetType(HRPersonTasks)
        Me.aHRPersonTask_SetViewID.TargetViewId = Nothing
        Me.aHRPersonTask_SetViewID.ToolTip = Nothing
        Me.aHRPersonTask_SetViewID.TypeOfView = Nothing

    End Sub

    Friend WithEvents aHRPersonTask_SetViewID As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class
