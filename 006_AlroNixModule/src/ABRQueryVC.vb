' Controls which ABR query commands appear in each ABR query header view. The designer part
' creates eight XAF actions inside a shared components container, and the parameterless
' constructor builds them and registers that container with the controller. On activation, five of
' the actions are switched off and then switched back on according to the current view's Id. The
' customers-from list view also has the standard New, Clone and Link/Unlink controllers disabled,
' and deactivation turns those three back on.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Imports Newtonsoft

Partial Public Class ABRQueryVC
    Inherits ViewController

    ''' <summary> 
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' InitializeComponent creates each action into components. The three actions aimed at
    ''' ABRQueryRowsDetail are not toggled by OnActivated and depend on their designer target type
    ''' and selection settings.
    ''' </summary>
    Friend WithEvents aGenerateABRQuery As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aSelectCustomersFromABR As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aViewAttachmentsABR As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewRegistryABR As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewPCIDABR As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aPrintABRReport As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aPCICheck_ABRReport As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewPCIDABR_GLDetails As DevExpress.ExpressApp.Actions.SimpleAction

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As IContainer)
        ' Chaining to the parameterless constructor builds and registers the actions before the
        ' controller joins the container.
        Me.New()
        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposing components also disposes every action created into it.
        If disposing AndAlso (components IsNot Nothing) Then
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
        Me.components = New System.ComponentModel.Container()
        Me.aGenerateABRQuery = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aSelectCustomersFromABR = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aViewAttachmentsABR = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewRegistryABR = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewPCIDABR = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aPrintABRReport = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aPCICheck_ABRReport = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewPCIDABR_GLDetails = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aGenerateABRQuery
        '
        Me.aGenerateABRQuery.Caption = "Generate ABRQuery"
        Me.aGenerateABRQuery.ConfirmationMessage = "Do You want to execute ?"
        Me.aGenerateABRQuery.Id = "aGenerateABRQuery"
        Me.aGenerateABRQuery.ToolTip = Nothing
        '
        'aSelectCustomersFromABR
        '
        Me.aSelectCustomersFromABR.AcceptButtonCaption = Nothing
        Me.aSelectCustomersFromABR.CancelButtonCaption = Nothing
        Me.aSelectCustomersFromABR.Caption = "Select CustomersFrom"
        Me.aSelectCustomersFromABR.ConfirmationMessage = Nothing
        Me.aSelectCustomersFromABR.Id = "aSelectCustomersFromABR"
        Me.aSelectCustomersFromABR.ToolTip = Nothing
        '
        'aViewAttachmentsABR
        '
        Me.aViewAttachmentsABR.Caption = "aViewAttachmentsABR"
        Me.aViewAttachmentsABR.ConfirmationMessage = Nothing
        Me.aViewAttachmentsABR.Id = "aViewAttachmentsABR"
        Me.aViewAttachmentsABR.ImageName = "printer_view"
        Me.aViewAttachmentsABR.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewAttachmentsABR.TargetViewId = ""
        Me.aViewAttachmentsABR.ToolTip = Nothing
        '
        'aViewRegistryABR
        '
        Me.aViewRegistryABR.Caption = "aViewRegistryABR"
        Me.aViewRegistryABR.ConfirmationMessage = Nothing
        Me.aViewRegistryABR.Id = "aViewRegistryABR"
        Me.aViewRegistryABR.ImageName = "document_pinned"
        Me.aViewRegistryABR.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewRegistryABR.TargetViewId = ""
        Me.aViewRegistryABR.ToolTip = Nothing
        '
        'aViewPCIDABR
        '
        Me.aViewPCIDABR.Caption = "aViewPCIDABR"
        Me.aViewPCIDABR.ConfirmationMessage = Nothing
        Me.aViewPCIDABR.Id = "aViewPCIDABR"
        Me.aViewPCIDABR.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewPCIDABR.TargetObjectType = GetType(ABRQueryRowsDetail)
        Me.aViewPCIDABR.TargetViewId = ""
        Me.aViewPCIDABR.ToolTip = Nothing
        '
        'aPrintABRReport
        '
        Me.aPrintABRReport.Caption = "aPrint ABRReport"
        Me.aPrintABRReport.ConfirmationMessage = Nothing
        Me.aPrintABRReport.Id = "aPrintABRReport"
        Me.aPrintABRReport.ToolTip = Nothing
        '
        'aPCICheck_ABRReport
        '
        Me.aPCICheck_ABRReport.Caption = "aPCICheck_ABRReport"
        Me.aPCICheck_ABRReport.ConfirmationMessage = Nothing
        Me.aPCICheck_ABRReport.Id = "aPCICheck_ABRReport"
        Me.aPCICheck_ABRReport.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aPCICheck_ABRReport.TargetObjectType = GetType(ABRQueryRowsDetail)
        Me.aPCICheck_ABRReport.ToolTip = Nothing
        '
        'aViewPCIDABR_GLDetails
        '
        Me.aViewPCIDABR_GLDetails.Caption = "aViewPCIDABR"
        Me.aViewPCIDABR_GLDetails.ConfirmationMessage = Nothing
        Me.aViewPCIDABR_GLDetails.Id = "aViewPCIDABR_GLDetails"
        Me.aViewPCIDABR_GLDetails.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewPCIDABR_GLDetails.TargetObjectType = GetType(ABRQueryRowsDetail)
        Me.aViewPCIDABR_GLDetails.TargetViewId = ""
        Me.aViewPCIDABR_GLDetails.ToolTip = Nothing

    End Sub

    Public Event InitWork As InitWorkEventHandler
    Public Event DoWork As DoWorkEventHandler
    Public Event FinalWork As FinalWorkEventHandler
    ''' <summary>
    ''' InitializeComponent must run first so that components already holds the actions when
    ''' RegisterActions receives it.
    ''' </summary>
    Sub New()
        ' This call is required by the Windows.Forms Form Designer.
        InitializeComponent()
        ' Register controller actions
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Every toggle uses the same item key, so a later True set for a matching view replaces
        ' this False instead of adding a separate condition.
        Frame.GetController(Of ABRQueryVC).aGenerateABRQuery.Active.SetItemValue("", False)
        Frame.GetController(Of ABRQueryVC).aSelectCustomersFromABR.Active.SetItemValue("", False)
        Frame.GetController(Of ABRQueryVC).aViewAttachmentsABR.Active.SetItemValue("", False)
        Frame.GetController(Of ABRQueryVC).aViewRegistryABR.Active.SetItemValue("", False)
        Frame.GetController(Of ABRQueryVC).aPrintABRReport.Active.SetItemValue("", False)

        ' View ids are compared exactly, so a view with any other id keeps all five of these
        ' actions hidden.
        If View.Id = "ABRQueryHeader_DetailView" Then

            Frame.GetController(Of ABRQueryVC).aGenerateABRQuery.Active.SetItemValue("", True)


            Frame.GetController(Of ABRQueryVC).aPrintABRReport.Active.SetItemValue("", True)
        End If
        If View.Id = "ABRQueryHeader_ListView" Then
            Frame.GetController(Of ABRQueryVC).aPrintABRReport.Active.SetItemValue("", True)
        End If
        If View.Id = "ABRQueryHeader_ABRQueryCustomersFrom_ListView" Then
            ' This leaves deletion and the select-customers popup as the enabled commands in this
            ' list.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ABRQueryVC).aSelectCustomersFromABR.Active.SetItemValue("", True)
        End If
        ' The HUF and DEV row-detail lists get the same two actions.
        If View.Id = "ABRQueryHeader_ABRQueryRowsDetail_ListView_HUF" Then
            Frame.GetController(Of ABRQueryVC).aViewAttachmentsABR.Active.SetItemValue("", True)
            Frame.GetController(Of ABRQueryVC).aViewRegistryABR.Active.SetItemValue("", True)
        End If
        If View.Id = "ABRQueryHeader_ABRQueryRowsDetail_ListView_DEV" Then
            Frame.GetController(Of ABRQueryVC).aViewAttachmentsABR.Active.SetItemValue("", True)
            Frame.GetController(Of ABRQueryVC).aViewRegistryABR.Active.SetItemValue("", True)
        End If

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        ' Restores the three controllers disabled on activation for this view. Delete was set True
        ' there, so it needs no reset. Any view-specific disable added to OnActivated needs a
        ' matching restore here, or the controller can stay off for later views in the frame.
        If View.Id = "ABRQueryHeader_ABRQueryCustomersFrom_ListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
        End If
    End Sub

End Class
