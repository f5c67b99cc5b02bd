Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Win.Editors
Imports System.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.XtraFilterEditor
Imports DevExpress.Data.Filtering
Imports AlroNix.[Module]

''' <summary>
''' Windows override of the shared ViewFilterContainerVC. MyBase runs first, then the filter editor
''' and the saved-filter list are adjusted.
''' </summary>
Public Class ViewFilterContainerVC
    Inherits AlroNix.[Module].ViewFilterContainerVC

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        If View.Id = "ViewFilterContainer_DetailView" Then
            ' FindItem may return Nothing, and CType then yields Nothing, which the check below
            ' skips.
            Dim _CriteriaPropertyEditor As CriteriaPropertyEditor = CType(TryCast(View, DetailView).FindItem("Criteria"), CriteriaPropertyEditor)
            If _CriteriaPropertyEditor IsNot Nothing Then
                Dim _FilterEditorControl As DevExpress.XtraFilterEditor.FilterEditorControl = _CriteriaPropertyEditor.Control
                ' A larger bold font and text mode, so the criteria are shown and edited as text.
                _FilterEditorControl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
                _FilterEditorControl.ViewMode = DevExpress.XtraEditors.FilterEditorViewMode.Text
            End If
        End If

        If View.Id = "ViewFilterContainer_ViewFilterContainerSaved_ListView" Then
            ' The saved-filter list shows only public filters and those created by the current
            ' user. The "ByUser" key keeps this apart from other criteria.
            CType(View, ListView).CollectionSource.Criteria("ByUser") = CriteriaOperator.Parse("IsPublic=? or UserCreated.UserName=?", True, SecuritySystem.CurrentUserName)
        End If

    End Sub

End Class
