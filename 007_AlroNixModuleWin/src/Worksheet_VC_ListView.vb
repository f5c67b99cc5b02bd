' Keeps worksheet child grids saved as they are edited. When the list view's controls exist and
' its Id names the worksheet rows list or the cost rows list, the grid editor is stored and a
' view-specific CellValueChanged handler is attached. Deactivation detaches that handler through
' the same stored editor. Each handler commits and refreshes the object space of the nested
' frame's view. The cost-row handler first recalculates the row's sums and margin fields.
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp
Imports SisCore
Imports AlroNix.[Module]
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.Validation
Imports DevExpress.Persistent.Base.General
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Security
Imports System.Linq
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.XtraGrid.Views.Base
Imports AlroNix.[Module].Win


Public Class Worksheet_VC_ListView
    Inherits ViewController(Of ListView)

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Sub New(ByVal Container As IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub
    Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Register controller actions
        RegisterActions(components)

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Holds the editor the handler was attached to, so OnDeactivated removes it from the same
    ''' GridView. It stays Nothing when the editor is not a GridListEditor, and then nothing is
    ''' subscribed or removed.
    ''' </summary>
    Private _GridListEditor As DevExpress.ExpressApp.Win.Editors.GridListEditor


    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
        If Me.View.Id = "WorkSheet_Header_WorkSheet_Rows_ListView" Then
            If _GridListEditor IsNot Nothing Then
                RemoveHandler _GridListEditor.GridView.CellValueChanged, AddressOf WorkSheet_Header_WorkSheet_Rows_ListView_CellValueChanged
            End If
        End If

        If Me.View.Id = "WorkSheet_Header_Worksheet_CostRows_ListView" Then
            If _GridListEditor IsNot Nothing Then
                RemoveHandler _GridListEditor.GridView.CellValueChanged, AddressOf WorkSheet_Header_Worksheet_CostRows_ListView_CellValueChanged
            End If
        End If

    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()

        ' Only these two view Ids get a handler, and any other list view under this controller is
        ' left as is.
        If Me.View.Id = "WorkSheet_Header_WorkSheet_Rows_ListView" Then
            _GridListEditor = TryCast(Me.View.Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor)

            If _GridListEditor IsNot Nothing Then
                AddHandler _GridListEditor.GridView.CellValueChanged, AddressOf WorkSheet_Header_WorkSheet_Rows_ListView_CellValueChanged
            End If
        End If
        If Me.View.Id = "WorkSheet_Header_Worksheet_CostRows_ListView" Then
            _GridListEditor = TryCast(Me.View.Editor, DevExpress.ExpressApp.Win.Editors.GridListEditor)

            If _GridListEditor IsNot Nothing Then
                AddHandler _GridListEditor.GridView.CellValueChanged, AddressOf WorkSheet_Header_Worksheet_CostRows_ListView_CellValueChanged
            End If
        End If

    End Sub

    Private Sub WorkSheet_Header_WorkSheet_Rows_ListView_CellValueChanged(ByVal sender As Object, ByVal e As CellValueChangedEventArgs)
        ' The handler acts only when the list is shown in a nested frame inside another view. A
        ' standalone list view skips the commit.
        Dim _NestedFrame As DevExpress.ExpressApp.NestedFrame = TryCast(Me.Frame, DevExpress.ExpressApp.NestedFrame)
        If _NestedFrame IsNot Nothing Then
            With _NestedFrame.View
                ' CommitChanges saves the edited cell at once, and Refresh reloads the objects so
                ' the grid shows the values as stored.
                .ObjectSpace.CommitChanges()
                .ObjectSpace.Refresh()
            End With

        End If
    End Sub

    Private Sub WorkSheet_Header_Worksheet_CostRows_ListView_CellValueChanged(ByVal sender As Object, ByVal e As CellValueChangedEventArgs)
        Try
            Dim _NestedFrame As DevExpress.ExpressApp.NestedFrame = TryCast(Me.Frame, DevExpress.ExpressApp.NestedFrame)

            If _NestedFrame IsNot Nothing Then
                Dim View As View = _NestedFrame.View
                ' The row whose cell changed is taken from the grid by its row handle.
                Dim currentObject As Worksheet_CostRows = TryCast(CType(sender, ColumnView).GetRow(e.RowHandle), Worksheet_CostRows)
                ' A row sum is recomputed when its own price column or the quantity was edited,
                ' for example 120 × 3 = 360.
                If e.Column.FieldName = "FinalPriceHUF_Out" OrElse e.Column.FieldName = "QTT" Then
                    currentObject.SumPriceHUF_Out = currentObject.FinalPriceHUF_Out * currentObject.QTT
                End If
                ' Editing QTT meets both conditions, so the HUF sum and the DEV sum are both
                ' recomputed. Editing one price column updates only its own sum.
                If e.Column.FieldName = "FinalPriceDEV_Out" OrElse e.Column.FieldName = "QTT" Then
                    currentObject.SumPriceDEV_Out = currentObject.FinalPriceDEV_Out * currentObject.QTT
                End If
                ' The header's currency chooses the price pair. Any currency other than HUF uses
                ' the DEV prices and sets DifferentDEV, while HUF uses the HUF prices and sets
                ' DifferentHUF.
                If currentObject.WorkSheet_Header.CurrencyName.ShortName <> "HUF" Then
                    ' The margin is taken as a percentage of the selling price, rounded to two
                    ' places. For example, with In 90, Out 120 and QTT 3, the percent is (1 -
                    ' 0.75) × 100 = 25.00 and the difference is (120 - 90) × 3 = 90.
                    currentObject.DifferentPercent = Math.Round((1 - currentObject.FinalPriceDEV_In / currentObject.FinalPriceDEV_Out) * 100, 2, MidpointRounding.AwayFromZero)

                    currentObject.DifferentDEV = (currentObject.FinalPriceDEV_Out - currentObject.FinalPriceDEV_In) * currentObject.QTT
                Else
                    currentObject.DifferentPercent = Math.Round((1 - currentObject.FinalPriceHUF_In / currentObject.FinalPriceHUF_Out) * 100, 2, MidpointRounding.AwayFromZero)

                    currentObject.DifferentHUF = (currentObject.FinalPriceHUF_Out - currentObject.FinalPriceHUF_In) * currentObject.QTT
                End If

                With View
                    .ObjectSpace.CommitChanges()
                    .ObjectSpace.Refresh()
                End With

            End If
        Catch ex As Exception
            ' Any exception from the recalculation or the commit is shown in a message box instead
            ' of leaving the grid event.
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
