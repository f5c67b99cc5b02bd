' Makes the order-in rows list views read-only except for the QTT_Process column.
' OnViewControlsCreated stores the view's GridListEditor and then calls InitGridView, which locks
' every other column, followed by InitQTT_ProcessColumn, which enables QTT_Process. Both init
' methods are public but need _GridListEditor to be set first.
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
Imports DevExpress.XtraGrid.Views.BandedGrid

Public Class OrderVC
    Inherits ViewController(Of ListView)

    Dim _GridListEditor As GridListEditor

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Component Designer generated code"

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

#End Region

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        Dim aGridView As BandedGridView = Nothing

        MyBase.OnViewControlsCreated()


        ' There are two view IDs: the order-in rows themselves and the rows built from offer-out
        ' rows. `Or` evaluates both comparisons, which is harmless here.
        If View.Id = "OrderInHeader_OrderInRows_ListView" Or View.Id = "OrderInHeaderFromOfferOutRowsHeader_OrderInHeaderFromOfferOutRowsRows_ListView" Then

            _GridListEditor = TryCast(View.Editor, GridListEditor)
            If _GridListEditor IsNot Nothing Then

                '// INIT Grid View
                InitGridView()
                '// INIT QTT_Process row
                InitQTT_ProcessColumn()

                Dim Grid As DevExpress.XtraGrid.GridControl

                Grid = _GridListEditor.GridView.GridControl
            End If
        End If

    End Sub


    ''' <summary>
    ''' Walks GridView.Columns by position up to the number of editor column wrappers, so the two
    ''' collections are expected to line up. `Like` with no wildcard is an exact match on
    ''' "QTT_Process".
    ''' </summary>
    Public Sub InitGridView()
        '// Make every column except QTT_Process read-only
        Dim i As Integer
        For i = 0 To _GridListEditor.Columns.Count - 1
            If _GridListEditor.GridView.Columns(i).FieldName Like "QTT_Process" Then
                Continue For
            End If
            ' ReadOnly plus AllowEdit False stops editing, and TabStop False makes the Tab key
            ' skip the column.
            _GridListEditor.GridView.Columns(i).OptionsColumn.ReadOnly = True
            _GridListEditor.GridView.Columns(i).OptionsColumn.AllowEdit = False
            _GridListEditor.GridView.Columns(i).OptionsColumn.TabStop = False


        Next
    End Sub

    ''' <summary>
    ''' Finds the column wrapper whose PropertyName is QTT_Process, then makes the grid column with
    ''' that field name editable and focusable. It stops at the first match, and changes nothing if
    ''' no such column exists.
    ''' </summary>
    Public Sub InitQTT_ProcessColumn()
        Dim i As Integer
        For i = 0 To _GridListEditor.Columns.Count - 1

            Dim aColumn As DevExpress.ExpressApp.Editors.ColumnWrapper = _GridListEditor.Columns(i)
            If aColumn.PropertyName = "QTT_Process" Then
                With _GridListEditor.GridView.Columns("QTT_Process")
                    .OptionsColumn.AllowEdit = True
                    .OptionsColumn.AllowFocus = True
                    .OptionsColumn.ReadOnly = False
                    ' The column stays bound to the row's QTT_Process value.
                    .UnboundType = UnboundColumnType.Bound
                End With
                Exit For
            End If
        Next


    End Sub


End Class
