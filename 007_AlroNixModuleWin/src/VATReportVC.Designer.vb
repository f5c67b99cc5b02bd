Partial Class VATReportVC
    Inherits AlroNix.[Module].VATReportVC

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()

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

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aVATReport_Create65XML = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aVATReport_Check65XML = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aVATReport_Create65XML
        '
        Me.aVATReport_Create65XML.Caption = "aVATReport_Create65XML"
        Me.aVATReport_Create65XML.ConfirmationMessage = Nothing
        Me.aVATReport_Create65XML.Id = "aVATReport_Create65XML"
        Me.aVATReport_Create65XML.TargetObjectType = GetType(VATReport)
        Me.aVATReport_Create65XML.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aVATReport_Create65XML.ToolTip = Nothing
        Me.aVATReport_Create65XML.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aVATReport_Check65XML
        '
        Me.aVATReport_Check65XML.Caption = "aVATReport_Check65XML"
        Me.aVATReport_Check65XML.ConfirmationMessage = Nothing
        Me.aVATReport_Check65XML.Id = "aVATReport_Check65XML"
        Me.aVATReport_Check65XML.TargetObjectType = GetType(VATReport)
        Me.aVATReport_Check65XML.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aVATReport_Check65XML.ToolTip = Nothing
        Me.aVATReport_Check65XML.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub
    Friend WithEvents aVATReport_Create65XML As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aVATReport_Check65XML As DevExpress.ExpressApp.Actions.SimpleAction
End Class
