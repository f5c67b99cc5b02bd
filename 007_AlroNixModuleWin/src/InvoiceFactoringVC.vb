' Acts only on the InvoiceFactoringHeader_DetailView, and only when that view holds a SpreadXML
' item. On activation it subscribes to that item's ControlCreated event and to the Executing event
' of both the Save and the SaveAndClose actions of the frame's ModificationsController. Both save
' actions share one handler. On deactivation it repeats the same lookups to remove those handlers.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.XtraPivotGrid
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Validation
Imports DevExpress.XtraRichEdit

Public Class InvoiceFactoringVC
    Inherits ViewController
    Private components As System.ComponentModel.IContainer
    Dim _SpreadsheetControl As DevExpress.XtraSpreadsheet.SpreadsheetControl

    ''' <summary>
    ''' Runs the parameterless constructor first so that components exists and actions are
    ''' registered, then joins the given container so that it is disposed along with it.
    ''' </summary>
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
    ''' InitializeComponent must run before RegisterActions, because it creates the components
    ''' container that RegisterActions receives.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        Me.RegisterActions(components)

    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Perform various tasks depending on the target View.
        If Me.View.Id = "InvoiceFactoringHeader_DetailView" Then

            Dim dv As DetailView = TryCast(Me.View, DetailView)

            ' FindItem gives Nothing when the view has no SpreadXML item, and then no handler is
            ' attached at all.
            Dim _SpreadXML As ViewItem = dv.FindItem("SpreadXML")
            If _SpreadXML IsNot Nothing Then
                AddHandler _SpreadXML.ControlCreated, AddressOf _SpreadXML_ViewItem_ControlCreated
                AddHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAction.Executing, AddressOf SaveAction_Executing
                AddHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Executing, AddressOf SaveAction_Executing
            End If
        End If
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.

    End Sub
    ''' <summary>
    ''' The view id check and item lookup mirror OnActivated, so the handlers added there are the
    ''' ones removed here; removing a handler that was never added does nothing.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        If Me.View.Id = "InvoiceFactoringHeader_DetailView" Then
            Dim dv As DetailView = TryCast(Me.View, DetailView)
            Dim _SpreadXML As ViewItem = dv.FindItem("SpreadXML")
            If _SpreadXML IsNot Nothing Then
                RemoveHandler _SpreadXML.ControlCreated, AddressOf _SpreadXML_ViewItem_ControlCreated
                RemoveHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAction.Executing, AddressOf SaveAction_Executing
                RemoveHandler Me.Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ModificationsController).SaveAndCloseAction.Executing, AddressOf SaveAction_Executing
            End If
        End If

        ' The base call comes last, so the handlers are detached while View and Frame are still
        ' set.
        MyBase.OnDeactivated()
    End Sub

    Private Sub _SpreadXML_ViewItem_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub SaveAction_Executing(ByVal sender As Object, ByVal e As CancelEventArgs)

    End Sub


End Class
