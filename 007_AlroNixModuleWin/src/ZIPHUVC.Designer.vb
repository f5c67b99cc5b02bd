Partial Class ZIPHUVC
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
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Component Designer generated code"
    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aAddress_LoadZIPHUFromXLS = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aAddress_LoadZIPHUFromXLS
        '
        Me.aAddress_LoadZIPHUFromXLS.Caption = "aAddress_LoadZIPHUFromXLS"
        Me.aAddress_LoadZIPHUFromXLS.ConfirmationMessage = Nothing
        Me.aAddress_LoadZIPHUFromXLS.Id = "aAddress_LoadZIPHUFromXLS"
        Me.aAddress_LoadZIPHUFromXLS.ImageName = Nothing
        Me.aAddress_LoadZIPHUFromXLS.Shortcut = Nothing
        Me.aAddress_LoadZIPHUFromXLS.Tag = Nothing
        Me.aAddress_LoadZIPHUFromXLS.TargetObjectsCriteria = Nothing
        Me.aAddress_LoadZIPHUFromXLS.TargetViewId = "ZIPHU_ListView"
        Me.aAddress_LoadZIPHUFromXLS.ToolTip = Nothing
        Me.aAddress_LoadZIPHUFromXLS.TypeOfView = Nothing

    End Sub
#End Region

    Friend WithEvents aAddress_LoadZIPHUFromXLS As DevExpress.ExpressApp.Actions.SimpleAction
End Class
