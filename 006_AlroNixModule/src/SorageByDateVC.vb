' View controller built on the designer pattern, with a component container that is created in
' InitializeComponent and disposed together with the controller.
Imports DevExpress.ExpressApp

Public Class SorageByDateVC
    Inherits ViewController

    Private components As System.ComponentModel.IContainer

    <DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        InitializeComponent()
        ' InitializeComponent must run first so that components exists when it is passed to
        ' RegisterActions.
        RegisterActions(components)
    End Sub
End Class
