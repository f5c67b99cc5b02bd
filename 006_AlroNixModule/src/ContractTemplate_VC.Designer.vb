Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions

Public Partial Class ContractTemplate_VC
    Inherits DevExpress.ExpressApp.ViewController
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary> 
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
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
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

End Class
