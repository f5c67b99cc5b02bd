' For the list view with Id GLRowsDivideH_GLRowsDivideR_ListView_ConnectionDivide, listens to grid
' cell edits and commits and refreshes the object space of the enclosing master view when
' AmountHUF or AmountDEV changes. The handler is attached in OnViewControlsCreated, because the
' grid view exists only once the view's controls are created. It is detached in OnDeactivated
' through the editor kept in a field. Edits in other columns, and edits in a list not shown inside
' a nested frame, trigger nothing.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Validation
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports System.Collections.Generic
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraEditors.Controls

Public Class GLRowsDivideVC
    Inherits ViewController(Of DevExpress.ExpressApp.ListView)

#Region "ItemValueChanged"
    ''' <summary>
    ''' Kept from OnViewControlsCreated so OnDeactivated can unsubscribe from the same grid view;
    ''' stays Nothing when the editor is not a GridListEditor.
    ''' </summary>
    Private _GridListEditor As GridListEditor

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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()

        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        RegisterActions(Components)


        'Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        ' Access and customize the target View control.
        MyBase.OnViewControlsCreated()
        If View.Id = "GLRowsDivideH_GLRowsDivideR_ListView_ConnectionDivide" Then
            ' TryCast gives Nothing for any other list editor, and then no handler is attached.
            _GridListEditor = TryCast(MyBase.View.Editor, GridListEditor)
            If _GridListEditor IsNot Nothing Then
                AddHandler CType(_GridListEditor.GridView, ColumnView).CellValueChanged, New CellValueChangedEventHandler(AddressOf _CellValueChanged)
            End If
        End If

    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        If View.Id = "GLRowsDivideH_GLRowsDivideR_ListView_ConnectionDivide" Then
            If _GridListEditor IsNot Nothing Then
                ' A new delegate for the same method on this instance compares equal to the one
                ' added, so this removes the earlier subscription.
                RemoveHandler CType(_GridListEditor.GridView, ColumnView).CellValueChanged, New CellValueChangedEventHandler(AddressOf _CellValueChanged)
            End If
        End If
    End Sub
    Private Sub _CellValueChanged(sender As Object, e As CellValueChangedEventArgs)
        If e.Column.FieldName = "AmountHUF" Or e.Column.FieldName = "AmountDEV" Then
            ' Frame is a NestedFrame only when this list is embedded in another view, and its View
            ' is that master view.
            Dim na As NestedFrame = TryCast(Frame, NestedFrame)
            If na IsNot Nothing Then
                Dim MasterNestedFrameView As View = na.View
                Dim os As XPObjectSpace = TryCast(MasterNestedFrameView.ObjectSpace, XPObjectSpace)
                ' Each amount edit is saved at once, and the refresh that follows reloads the
                ' master view's objects after the commit.
                os.CommitChanges()
                MasterNestedFrameView.ObjectSpace.Refresh()
            End If
        End If
    End Sub
#End Region
End Class
