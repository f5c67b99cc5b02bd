' Adjusts storage-transaction views according to their Id. When controls are created, the
' product-finder info grid gets auto-height rows. On activation, storage header detail views
' switch to confirmation for unsaved modifications, and three row list views switch off
' OpenObjectController. OnDeactivated switches that controller back on for the same three Ids, so
' the Id checks in the two methods must stay in step.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Win.SystemModule
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Validation
Imports DevExpress.XtraReports.UI
Imports DevExpress.Data.Filtering

Public Class StorageTransactionsVC
    Inherits ViewController(Of ListView)

    Dim _GridListEditor As GridListEditor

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
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    End Sub
    Public Sub New()
        MyBase.New
        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        RegisterActions(Me.components)
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' RowAutoHeight lets each grid row grow to fit multi-line cell content. The nested checks
        ' skip the change when the editor is not a GridListEditor or has no grid yet.
        If View.Id = "StorageMoveInfo_ProductFinderInfo_ListView" Then
            Dim editor As GridListEditor = TryCast(View.Editor, GridListEditor)
            If editor IsNot Nothing Then
                If editor.GridView IsNot Nothing Then
                    editor.GridView.OptionsView.RowAutoHeight = True
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Like is VB pattern matching. For example, StorageInHeader_DetailView and
        ' StorageOutHeader_DetailView both match, while StorageInRows_ListView does not.
        If View.Id Like "Storage*Header_DetailView" Then
            ' Confirmation mode makes the WinModificationsController ask the user what to do with
            ' unsaved changes instead of handling them silently.
            Frame.GetController(Of WinModificationsController)().ModificationsHandlingMode = _
               ModificationsHandlingMode.Confirmation
        End If
        If View.Id = "StorageInHeader_StorageInRows_ListView" Then
            ' Switches off the open-object action for this nested list. OnDeactivated uses the
            ' same key string, so its call reverses exactly this one.
            Frame.GetController(Of OpenObjectController)().Active.SetItemValue("", False)
        End If

        If View.Id = "StorageOutHeader_StorageOutRows_ListView" Then
            Frame.GetController(Of OpenObjectController)().Active.SetItemValue("", False)
        End If
        ' Same switch-off for the order rows list; the matching re-enable is in OnDeactivated.
        If View.Id = "StorageOutRows_ListView_Order" Then ' or other view id
            Frame.GetController(Of OpenObjectController)().Active.SetItemValue("", False)
        End If
    End Sub
    ''' <summary>
    ''' Mirrors OnActivated by re-enabling OpenObjectController for the same three views, so the
    ''' controller is not left off in the frame after this view goes away.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If View.Id = "StorageInHeader_StorageInRows_ListView" Then
            Frame.GetController(Of OpenObjectController)().Active.SetItemValue("", True)
        End If
        If View.Id = "StorageOutHeader_StorageOutRows_ListView" Then
            Frame.GetController(Of OpenObjectController)().Active.SetItemValue("", True)
        End If
        If View.Id = "StorageOutRows_ListView_Order" Then ' or other view id
            Frame.GetController(Of OpenObjectController)().Active.SetItemValue("", True)
        End If
    End Sub

End Class
