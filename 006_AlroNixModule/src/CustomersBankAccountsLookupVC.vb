' Prefills the customer on a new CustomerBankAccounts record created from its lookup list view,
' taking it from the object that owns the lookup. Activation subscribes to the frame's
' NewObjectViewController.ObjectCreated event and deactivation removes that handler. The owning
' property editor comes either from a nested frame's view item or from the Lookup stored on
' LinkToLookupViewController. SetupNewObjectFromParent then copies the customer of a
' RegistryHeader or GLAccounts parent into the new object's object space.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraEditors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.XtraLayout
Imports DevExpress.ExpressApp.Editors

Public Class CustomersBankAccountsLookupVC
    Inherits ViewController

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    <System.Diagnostics.DebuggerNonUserCode()> _
    Sub New(Container As IContainer)
        Me.New
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' The three targets limit activation to list views of CustomerBankAccounts whose view id is
    ''' exactly CustomerBankAccounts_LookupListView, so other list views of the type get no
    ''' prefilling.
    ''' </summary>
    Sub New()
        MyBase.New()
        Me.TargetObjectType = GetType(CustomerBankAccounts)
        Me.TargetViewType = ViewType.ListView
        Me.TargetViewId = "CustomerBankAccounts_LookupListView"
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        Dim controller As NewObjectViewController = Frame.GetController(Of NewObjectViewController)()
        AddHandler controller.ObjectCreated, AddressOf c_ObjectCreated
    End Sub

    Protected Overrides Sub OnDeactivated()
        Dim controller As NewObjectViewController = Frame.GetController(Of NewObjectViewController)()
        RemoveHandler controller.ObjectCreated, AddressOf c_ObjectCreated
        MyBase.OnDeactivated()
    End Sub

    Private Sub c_ObjectCreated(sender As Object, e As ObjectCreatedEventArgs)
        ' A lookup shown in a nested frame exposes the owning editor as ViewItem; TryCast yields
        ' Nothing for other item kinds, and SetupNewObjectFromParent ignores that.
        If TypeOf Frame Is NestedFrame Then
            Dim editor As PropertyEditor = TryCast((CType(Frame, NestedFrame)).ViewItem, PropertyEditor)
            SetupNewObjectFromParent(e, editor)
        End If
        Dim linkToLookupController As LinkToLookupViewController = Frame.GetController(Of LinkToLookupViewController)()
        ' Both sources are tried in turn, so when both supply an editor the second call runs last
        ' and any customer it assigns replaces the first.
        If linkToLookupController IsNot Nothing AndAlso linkToLookupController.Lookup IsNot Nothing Then
            SetupNewObjectFromParent(e, linkToLookupController.Lookup)
        End If
    End Sub

    Private Sub SetupNewObjectFromParent(e As ObjectCreatedEventArgs, editor As Editors.PropertyEditor)
        If GetType(CustomerBankAccounts).IsInstanceOfType(e.CreatedObject) AndAlso editor IsNot Nothing Then

            If GetType(RegistryHeader).IsAssignableFrom(editor.ObjectType) Then
                Dim rh As RegistryHeader = editor.CurrentObject
                ' An unsaved customer exists only in the parent view's object space, so it is
                ' skipped; otherwise GetObject fetches the same customer into e.ObjectSpace,
                ' because the new record's reference must belong to its own object space.
                If Not editor.View.ObjectSpace.IsNewObject(rh.Customers) Then
                    Dim Cust As Customers = e.ObjectSpace.GetObject(Of Customers)(rh.Customers)
                    CType(e.CreatedObject, CustomerBankAccounts).Customers = Cust
                End If
            End If

            If GetType(GLAccounts).IsAssignableFrom(editor.ObjectType) Then
                Dim gla As GLAccounts = editor.CurrentObject
                If Not editor.View.ObjectSpace.IsNewObject(gla.Customers) Then
                    Dim Cust As Customers = e.ObjectSpace.GetObject(Of Customers)(gla.Customers)
                    CType(e.CreatedObject, CustomerBankAccounts).Customers = Cust
                End If
            End If

        End If
    End Sub
End Class
