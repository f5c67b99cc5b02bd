' Switches each detail view this controller is activated for into edit mode, so web detail views
' open with editable fields instead of read-only view mode.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors

Public Class ViewModeEditVC
    Inherits ViewController(Of DetailView)
    Private components As System.ComponentModel.IContainer
    <DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub
    <DebuggerNonUserCode()> _
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
    End Sub
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Guards activation without an assigned view.
        If (Not View Is Nothing) Then
            View.ViewEditMode = Editors.ViewEditMode.Edit
        End If

    End Sub

End Class
