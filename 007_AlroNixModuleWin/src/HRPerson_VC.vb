Imports System.Windows.Forms
Imports DevExpress.ExpressApp
Imports System.ComponentModel
Imports System

''' <summary>
''' Windows version of the shared HRPerson controller. It connects the base class's InitWork, DoWork
''' and FinalWork events to a wait form.
''' </summary>
Public Class HRPerson_VC
    Inherits AlroNix.Module.HRPerson_VC
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

#Region " Constructors " '
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Target required Views (via the TargetXXX properties) and create their Actions.
        RegisterActions(components)
    End Sub
#End Region

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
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
        components = New System.ComponentModel.Container()
    End Sub

#Region " WaitForm details "
    ''' <summary>
    ''' A single instance per controller. RemoveHandler must name the same instance as AddHandler,
    ''' or it will not find the delegates.
    ''' </summary>
    Dim _WaitFormClass As New WaitFormClass

#End Region
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()


        ' Handlers are added on every activation and removed on deactivation. Without the removal,
        ' each reactivation would run the wait form handlers once more.
        AddHandler DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler FinalWork, AddressOf _WaitFormClass.FinalWork

    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        RemoveHandler DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler FinalWork, AddressOf _WaitFormClass.FinalWork

    End Sub

End Class
