Partial Class DragAndDropCRMOutlookCustomers_VC
    Inherits DevExpress.ExpressApp.ViewController

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aDragDrop_CRM_Customer_Change = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aDragDrop_CRM_Customer_Change
        '
        Me.aDragDrop_CRM_Customer_Change.AcceptButtonCaption = Nothing
        Me.aDragDrop_CRM_Customer_Change.CancelButtonCaption = Nothing
        Me.aDragDrop_CRM_Customer_Change.Caption = "aDragDrop_CRM_Customer_Change"
        Me.aDragDrop_CRM_Customer_Change.Category = "aDragDrop_CRM_Customer_Change"
        Me.aDragDrop_CRM_Customer_Change.ConfirmationMessage = Nothing
        Me.aDragDrop_CRM_Customer_Change.Id = "aDragDrop_CRM_Customer_Change"
        Me.aDragDrop_CRM_Customer_Change.ImageName = Nothing
        Me.aDragDrop_CRM_Customer_Change.Shortcut = Nothing
        Me.aDragDrop_CRM_Customer_Change.Tag = Nothing
        Me.aDragDrop_CRM_Customer_Change.TargetObjectsCriteria = Nothing
        Me.aDragDrop_CRM_Customer_Change.TargetViewId = Nothing
        Me.aDragDrop_CRM_Customer_Change.ToolTip = Nothing
        Me.aDragDrop_CRM_Customer_Change.TypeOfView = Nothing

    End Sub

    Friend WithEvents aDragDrop_CRM_Customer_Change As DevExpress.ExpressApp.Actions.PopupWindowShowAction

End Class
