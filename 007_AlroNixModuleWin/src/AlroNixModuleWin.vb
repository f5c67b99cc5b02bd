' Windows-specific subclasses of shared view controllers that show a wait form while the base
' controller does its work, and fill in a customer's full name from the typed name. Each
' controller attaches the DoWork, InitWork and FinalWork events raised by its base class to its
' own WaitFormClass instance when activated, and detaches them when deactivated. The same member
' pairs are repeated unchanged in every class. CustomersVC also finds the Name editor in the
' customer detail view and listens for its control being created, so it can hook that control's
' LostFocus event.
Imports System
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Utils
Imports System.Windows.Forms
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module

''' <summary>
''' Adds no behaviour of its own beyond routing the base controller's three work events to a wait
''' form.
''' </summary>
Public Class RRFCQueryVC
        Inherits AlroNix.Module.RRFCQueryVC

    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Each controller owns a separate wait form helper, so its handlers are bound to that instance
    ''' only.
    ''' </summary>
    Private _WaitFormClass As New WaitFormClass

    ''' <summary>
    ''' Chains to the parameterless constructor first, then registers with the container so the
    ''' container's disposal also disposes this controller.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' The component container is disposed only on an explicit Dispose, never from finalization,
    ''' and only if it was created.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    End Sub

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Handlers are added here and removed in OnDeactivated, so reactivating the same controller
    ''' does not stack duplicate subscriptions.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        AddHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' RemoveHandler matches on the same method of the same _WaitFormClass field, so it undoes
        ' exactly what OnActivated added.
        RemoveHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub


End Class
''' <summary>
''' Identical in structure to the other controllers, except that its component container is created
''' before actions are registered.
''' </summary>
Public Class ChartOfAccountsVC
    Inherits AlroNix.Module.ChartOfAccountsVC

    Private components As System.ComponentModel.IContainer
    Private _WaitFormClass As New WaitFormClass

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        AddHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        RemoveHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub
End Class

''' <summary>
''' Same activation and disposal pattern as ChartOfAccountsVC, over a different base controller.
''' </summary>
Public Class ControllingVC
    Inherits AlroNix.Module.ControllingVC

    Private components As System.ComponentModel.IContainer
    Private _WaitFormClass As New WaitFormClass

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        AddHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        RemoveHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
    End Sub

End Class

Public Class CustomersVC
    Inherits AlroNix.Module.CustomersVC

    Private components As System.ComponentModel.IContainer
    Private _WaitFormClass As New WaitFormClass
    ''' <summary>
    ''' Remembers the Name editor found on activation, so OnDeactivated can unsubscribe from it and
    ''' release it.
    ''' </summary>
    Private _NameEditor As Editors.PropertyEditor

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        AddHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        AddHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        AddHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork

        ' The Name hook applies only to the customer detail view; in any other view only the wait
        ' form events are wired.
        If Me.View.Id = "Customers_DetailView" Then
            ' Stops at the first property editor bound to Name, so at most one editor is hooked.
            For Each pi As Editors.PropertyEditor In CType(Me.View, DetailView).GetItems(Of Editors.PropertyEditor)()
                If pi.PropertyName = "Name" Then
                    AddHandler pi.ControlCreated, AddressOf editor_ControlCreated
                    _NameEditor = pi
                    Exit For
                End If
            Next
        End If


    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        RemoveHandler MyBase.DoWork, AddressOf _WaitFormClass.DoWork
        RemoveHandler MyBase.InitWork, AddressOf _WaitFormClass.Initwork
        RemoveHandler MyBase.FinalWork, AddressOf _WaitFormClass.FinalWork
        ' The null check covers activations where no Name editor was found or the view was not the
        ' detail view.
        If _NameEditor IsNot Nothing Then
            RemoveHandler _NameEditor.ControlCreated, AddressOf editor_ControlCreated
            _NameEditor = Nothing
        End If
    End Sub
    ''' <summary>
    ''' The control may not be a WinForms Control, or not a TextEdit, so only a TextEdit gets the
    ''' LostFocus handler.
    ''' </summary>
    Private Sub editor_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)
        ' Handle the ControlCreated event to access the underlying editor's control
        ' as soon as it is created.
        Dim ctrl As Control = TryCast(CType(sender, Editors.PropertyEditor).Control, Control)
        AddHandler ctrl.HandleCreated, AddressOf editorControl_HandleCreated
        If TypeOf ctrl Is DevExpress.XtraEditors.TextEdit Then
            Dim txtControl As DevExpress.XtraEditors.TextEdit = ctrl
            AddHandler txtControl.LostFocus, AddressOf Name_LostFocus

        End If

    End Sub
    ''' <summary>
    ''' Removes itself on first use, so it runs at most once per control and leaves no subscription
    ''' behind.
    ''' </summary>
    Private Sub editorControl_HandleCreated(ByVal sender As Object, ByVal e As EventArgs)
        Dim ctrl As Control = CType(sender, Control)
        RemoveHandler ctrl.HandleCreated, AddressOf editorControl_HandleCreated

    End Sub
    ''' <summary>
    ''' When the Name box loses focus and FullName is still empty, copies the typed name into
    ''' FullName, so an existing full name is never overwritten.
    ''' </summary>
    Private Sub Name_LostFocus(sender As Object, e As System.EventArgs)
        ' Any error, such as an empty selection making SelectedObjects(0) fail, skips that
        ' statement; CustomersENC then stays Nothing and nothing is changed.
        On Error Resume Next
        Dim lObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim CustomersENC As Customers = TryCast(Me.View.SelectedObjects(0), Customers)

        If CustomersENC IsNot Nothing Then
            If CustomersENC.FullName = "" Then
                ' Reads the text late-bound from the sender, which is the TextEdit that lost
                ' focus.
                CustomersENC.FullName = sender.text

            End If
        End If


    End Sub
End Class
