Partial Class WebParameters_VC
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aSMTPTest = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aSMTPTest
        '
        Me.aSMTPTest.Caption = "aSMTPTest"
        Me.aSMTPTest.Category = ""
        Me.aSMTPTest.ConfirmationMessage = Nothing
        Me.aSMTPTest.Id = "aSMTPTest"
        Me.aSMTPTest.ImageName = Nothing
        Me.aSMTPTest.Shortcut = Nothing
        Me.aSMTPTest.Tag = Nothing
        Me.aSMTPTest.TargetObjectsCriteria = Nothing
        Me.aSMTPTest.TargetObjectType = GetType(WebParameters)
        Me.aSMTPTest.TargetViewId = Nothing
        Me.aSMTPTest.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aSMTPTest.ToolTip = Nothing
        Me.aSMTPTest.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)

    End Sub

    Friend WithEvents aSMTPTest As DevExpress.ExpressApp.Actions.SimpleAction
End Class
