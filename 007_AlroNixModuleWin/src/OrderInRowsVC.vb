' Extends the shared OrderInRowsVC for Windows by forwarding its DoWork, InitWork and FinalWork
' events to a WaitFormClass held by this controller. They are subscribed when the controller
' activates and unsubscribed when it deactivates.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.XtraPivotGrid
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Validation
Imports DevExpress.XtraRichEdit

Public Class OrderInRowsVC
    Inherits AlroNix.Module.OrderInRowsVC
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Created once per controller, so the bound methods passed to RemoveHandler are equal to those
    ''' passed to AddHandler.
    ''' </summary>
    Dim _WaitFormClass As New WaitFormClass

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' The components container must exist before it is handed to RegisterActions.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        Me.RegisterActions(components)

    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        AddHandler Me.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler Me.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler Me.FinalWork, AddressOf _WaitFormClass.FinalWork


    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()

        ' Detaching all three after the base deactivation prevents duplicate subscriptions if the
        ' controller is activated again.
        RemoveHandler Me.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler Me.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler Me.FinalWork, AddressOf _WaitFormClass.FinalWork

    End Sub

End Class
