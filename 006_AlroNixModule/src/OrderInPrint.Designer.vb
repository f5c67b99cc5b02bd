Partial Class OrderInPrint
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

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    '''<summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aOrderInPrint = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aOrderInPrint
        '
        Me.aOrderInPrint.Caption = "aOrder Print"
        Me.aOrderInPrint.Category = "RecordsNavigation"
        Me.aOrderInPrint.ConfirmationMessage = Nothing
        Me.aOrderInPrint.Id = "aOrderPrint"
        Me.aOrderInPrint.ImageName = Nothing
        Me.aOrderInPrint.Shortcut = Nothing
        Me.aOrderInPrint.Tag = Nothing
        Me.aOrderInPrint.TargetObjectsCriteria = Nothing
        Me.aOrderInPrint.TargetObjectType = GetType(AlroNix.[Module].OrderInAcknowledgementHeader)
        Me.aOrderInPrint.TargetViewId = "OrderInHeader_OrderInAcknowledgementHeader_ListView"
        Me.aOrderInPrint.ToolTip = Nothing
        Me.aOrderInPrint.TypeOfView = Nothing

    End Sub
    Friend WithEvents aOrderInPrint As DevExpress.ExpressApp.Actions.SimpleAction
End Class
