' For the nested OrderInHeader_OrderInRows_ListView, commits and refreshes the object space each
' time a QTT_Process cell changes. OnViewControlsCreated attaches the CellValueChanged handler
' only if the master OrderInHeader is editable at that moment, and keeps the editor in
' _GridListEditor. OnDeactivated detaches the handler through that stored editor.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports AlroNix.Module
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.Data
Imports DevExpress.ExpressApp.Xpo


Public Class OrderInRowsOtherVC
    Inherits ViewController(Of ListView)


    ''' <summary>
    ''' The stored editor lets OnDeactivated detach from the same grid view. It stays Nothing when
    ''' the header is not editable or the editor is not a grid.
    ''' </summary>
    Dim _GridListEditor As GridListEditor


    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As IContainer)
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

#Region "Component Designer generated code"

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If View.Id = "OrderInHeader_OrderInRows_ListView" Then
            If _GridListEditor IsNot Nothing Then
                If _GridListEditor.GridView IsNot Nothing Then
                    RemoveHandler _GridListEditor.GridView.CellValueChanged, AddressOf OrderInHeader_OrderInRows_ListView_CellValueChanged

                End If
            End If
        End If
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()

        If View.Id = "OrderInHeader_OrderInRows_ListView" Then
            Dim _currentView As ListView
            _currentView = Me.View
            Dim _PropertyCollectionSource As PropertyCollectionSource
            ' The CType calls require a PropertyCollectionSource whose master object is an
            ' OrderInHeader, which is the case for this nested view.
            _PropertyCollectionSource = CType(_currentView.CollectionSource, PropertyCollectionSource)
            Dim _OrderInHeader As OrderInHeader = CType(_PropertyCollectionSource.MasterObject, OrderInHeader)
            ' Editability is checked only once here. A later change to IsEditable does not add or
            ' remove the handler until the controls are created again.
            If _OrderInHeader.IsEditable Then

                _GridListEditor = TryCast(View.Editor, GridListEditor)
                If _GridListEditor IsNot Nothing Then
                    AddHandler _GridListEditor.GridView.CellValueChanged, AddressOf OrderInHeader_OrderInRows_ListView_CellValueChanged

                End If
            End If

        End If
    End Sub
    Private Sub OrderInHeader_OrderInRows_ListView_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)

        ' Only edits to QTT_Process trigger a save. Edits to other columns stay pending in the
        ' object space.
        If e.Column.FieldName = "QTT_Process" Then
            ' Outside a NestedFrame the handler does nothing.
            Dim ViewNF As NestedFrame = TryCast(Frame, NestedFrame)
            If ViewNF IsNot Nothing Then
                Dim _CurrentView As View = ViewNF.View
                Dim objectSpace As XPObjectSpace = TryCast(_CurrentView.ObjectSpace, XPObjectSpace)

                ' Commits every pending change in this object space, not only the edited cell.
                objectSpace.CommitChanges() 'This line persists the changes to the database.

                ' Reloads the objects so that values derived from QTT_Process show what was
                ' persisted.
                _CurrentView.ObjectSpace.Refresh()

            End If

        End If


    End Sub


End Class
