Partial Class UniqueObjects_VC
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (Not components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required method for Designer support - do not modify 
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aMergeUniqueObjects = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aMergeUniqueObjects
        '
        Me.aMergeUniqueObjects.Caption = "aMergeUniqueObjects"
        Me.aMergeUniqueObjects.Category = "ObjectsCreation"
        Me.aMergeUniqueObjects.ConfirmationMessage = "Do you want to execute?"
        Me.aMergeUniqueObjects.Id = "aMergeUniqueObjects"
        Me.aMergeUniqueObjects.ImageName = Nothing
        Me.aMergeUniqueObjects.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aMergeUniqueObjects.Shortcut = Nothing
        Me.aMergeUniqueObjects.Tag = Nothing
        Me.aMergeUniqueObjects.TargetObjectsCriteria = Nothing
        Me.aMergeUniqueObjects.TargetViewId = "UniqueObjects_ListView_Deleted"
        Me.aMergeUniqueObjects.TargetViewType = DevExpress.ExpressApp.ViewType.ListView
        Me.aMergeUniqueObjects.ToolTip = Nothing
        Me.aMergeUniqueObjects.TypeOfView = GetType(DevExpress.ExpressApp.ListView)

    End Sub
    Friend WithEvents aMergeUniqueObjects As DevExpress.ExpressApp.Actions.SimpleAction
End Class
