Partial Class RTFDocumentsHandlerVC
    Inherits DevExpress.ExpressApp.ViewController

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()


        Container.Add(Me)

    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aRTFDocumentsHandlerOpenPreviousDocument = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aRTFDocumentsHandlerOpenPreviousDocument
        '
        Me.aRTFDocumentsHandlerOpenPreviousDocument.AcceptButtonCaption = Nothing
        Me.aRTFDocumentsHandlerOpenPreviousDocument.CancelButtonCaption = Nothing
        Me.aRTFDocumentsHandlerOpenPreviousDocument.Caption = "aRTFDocumentsHandlerOpenPreviousDocument"
        Me.aRTFDocumentsHandlerOpenPreviousDocument.ConfirmationMessage = Nothing
        Me.aRTFDocumentsHandlerOpenPreviousDocument.Id = "aRTFDocumentsHandlerOpenPreviousDocument"
        Me.aRTFDocumentsHandlerOpenPreviousDocument.ImageName = Nothing
        Me.aRTFDocumentsHandlerOpenPreviousDocument.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aRTFDocumentsHandlerOpenPreviousDocument.Shortcut = Nothing
        Me.aRTFDocumentsHandlerOpenPreviousDocument.Tag = Nothing
        Me.aRTFDocumentsHandlerOpenPreviousDocument.TargetObjectsCriteria = Nothing
        Me.aRTFDocumentsHandlerOpenPreviousDocument.TargetObjectType = GetType(RTFDocumentsHandler)
        Me.aRTFDocumentsHandlerOpenPreviousDocument.TargetViewId = "RTFDocumentsHandler_ListView"
        Me.aRTFDocumentsHandlerOpenPreviousDocument.ToolTip = Nothing
        Me.aRTFDocumentsHandlerOpenPreviousDocument.TypeOfView = GetType(DevExpress.ExpressApp.View)

    End Sub
    Friend WithEvents aRTFDocumentsHandlerOpenPreviousDocument As DevExpress.ExpressApp.Actions.PopupWindowShowAction
End Class
