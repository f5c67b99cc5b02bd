Public Class RegistryTaskVC
    Inherits AlroNix.Module.RegistryTaskVC

    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' One wait-form helper per controller; all three work events below go to this same instance.
    ''' </summary>
    Dim _WaitFormClass As New WaitFormClass

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' MyClass.New runs this class's parameterless constructor, so the components container
        ' exists and actions are registered before the controller joins the designer container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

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
    End Sub

    Public Sub New()
        InitializeComponent()
        Me.RegisterActions(Me.components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The wait form's handlers run on the base controller's InitWork, DoWork and FinalWork
        ' events.
        AddHandler InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
    Protected Overrides Sub OnDeactivated()
        RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork
        MyBase.OnDeactivated()
    End Sub

End Class
