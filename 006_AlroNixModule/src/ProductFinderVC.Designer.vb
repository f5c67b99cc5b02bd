Partial Class ProductFinderVC
    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aToTableProductFinder = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTableD_ProductFinder = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aToTableProductFinder
        '
        Me.aToTableProductFinder.Caption = "aTo Table Product Finder"
        Me.aToTableProductFinder.Category = "aToTableProductFinder"
        Me.aToTableProductFinder.ConfirmationMessage = Nothing
        Me.aToTableProductFinder.Id = "aToTableProductFinder"
        Me.aToTableProductFinder.ImageName = Nothing
        Me.aToTableProductFinder.Shortcut = "Add"
        Me.aToTableProductFinder.Tag = Nothing
        Me.aToTableProductFinder.TargetObjectsCriteria = Nothing
        Me.aToTableProductFinder.TargetObjectType = GetType(AlroNix.Module.ProductFinder)
        Me.aToTableProductFinder.TargetViewId = Nothing
        Me.aToTableProductFinder.ToolTip = Nothing
        Me.aToTableProductFinder.TypeOfView = Nothing
        '
        'aToTableD_ProductFinder
        '
        Me.aToTableD_ProductFinder.Caption = "aToTableD_ProductFinder"
        Me.aToTableD_ProductFinder.Category = "aToTableD_ProductFinder"
        Me.aToTableD_ProductFinder.ConfirmationMessage = "Do you want to execute command ?"
        Me.aToTableD_ProductFinder.Id = "aToTableD_ProductFinder"
        Me.aToTableD_ProductFinder.ImageName = Nothing
        Me.aToTableD_ProductFinder.Shortcut = "Subtract"
        Me.aToTableD_ProductFinder.Tag = Nothing
        Me.aToTableD_ProductFinder.TargetObjectsCriteria = Nothing
        Me.aToTableD_ProductFinder.TargetObjectType = GetType(AlroNix.Module.ProductFinder)
        Me.aToTableD_ProductFinder.TargetViewId = Nothing
        Me.aToTableD_ProductFinder.ToolTip = Nothing
        Me.aToTableD_ProductFinder.TypeOfView = Nothing

    End Sub
    Friend WithEvents aToTableProductFinder As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTableD_ProductFinder As DevExpress.ExpressApp.Actions.SimpleAction

End Class
