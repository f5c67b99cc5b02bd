Imports System.Collections.Generic
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports System.Reflection
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Persistent.Validation
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base

''' <summary>
''' Hides the helper grid columns whose field names start with "row_" or "!row_".
''' </summary>
Public Class DisableGridColumnsVC
    Inherits ViewController(Of ListView)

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

    ''' <summary>
    ''' Runs here because the GridView and its columns exist only after the controls are created.
    ''' </summary>
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()

        Dim _GridListEditor As GridListEditor = TryCast(View.Editor, GridListEditor)
        If _GridListEditor IsNot Nothing Then
            For Each _Column As GridColumn In CType(_GridListEditor.GridView, ColumnView).Columns()
                ' In Like, "!" outside brackets is literal, so the second pattern matches names
                ' such as "!row_id".
                If _Column.FieldName Like "row_*" Or _Column.FieldName Like "!row_*" Then
                    _Column.Visible = False
                    ' Keeps the columns out of the column chooser, so users cannot show them
                    ' again.
                    _Column.OptionsColumn.AllowShowHide = False
                End If
            Next
        End If
    End Sub

End Class
