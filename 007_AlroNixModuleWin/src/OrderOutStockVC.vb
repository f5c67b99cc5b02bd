' Extends the shared OrderOutStockVC for Windows by passing its DoWork, InitWork and FinalWork
' events to a WaitFormClass kept by this controller. The handlers are hooked in OnActivated and
' unhooked in OnDeactivated.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.XtraPivotGrid
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Validation
Imports DevExpress.XtraRichEdit

Public Class OrderOutStockVC
    Inherits AlroNix.Module.OrderOutStockVC
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' A single instance per controller, so the handlers removed on deactivation are the same
    ''' delegates added on activation.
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
    ''' RegisterActions receives the components container created by InitializeComponent just before
    ''' it.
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

        ' Unhooked after the base deactivation, so reactivating the controller attaches each
        ' handler only once.
        RemoveHandler Me.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler Me.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler Me.FinalWork, AddressOf _WaitFormClass.FinalWork

    End Sub

End Class
