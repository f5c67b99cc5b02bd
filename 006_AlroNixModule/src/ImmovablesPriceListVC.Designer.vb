Partial Class ImmovablesPriceListVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        Container.Add(Me)
    End Sub

    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If (disposing AndAlso components IsNot Nothing) Then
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
        Me.aGenerateIPriceList = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aGenerateIPriceList
        '
        Me.aGenerateIPriceList.Caption = "Run query"
        Me.aGenerateIPriceList.Category = "View"
        Me.aGenerateIPriceList.ConfirmationMessage = Nothing
        Me.aGenerateIPriceList.Id = "aGenerateIPriceList"
        Me.aGenerateIPriceList.ImageName = "stopwatch_run"
        Me.aGenerateIPriceList.Shortcut = Nothing
        Me.aGenerateIPriceList.Tag = Nothing
        Me.aGenerateIPriceList.TargetObjectsCriteria = Nothing
        Me.aGenerateIPriceList.TargetViewId = "ImmovablesPriceListHeader_DetailView"
        Me.aGenerateIPriceList.ToolTip = Nothing
        Me.aGenerateIPriceList.TypeOfView = Nothing
    End Sub

    Friend WithEvents aGenerateIPriceList As DevExpress.ExpressApp.Actions.SimpleAction
End Class
