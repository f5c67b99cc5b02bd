' Ties the quantity field's format to the chosen product in OrderInHeader_DetailView. Activation
' waits for the view's controls, and the ControlsCreated handler then attaches to the row_Products
' lookup editor. Each value change there reads DecimalOut from the selected ProductSelect's
' Products and sets the row_QTT editor's mask to that many decimals. Deactivation detaches only
' the ControlsCreated handler.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.XtraPivotGrid
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Validation
Imports DevExpress.XtraRichEdit

Public Class OrderInVC
    Inherits ViewController
    Private components As System.ComponentModel.IContainer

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

    Public Sub New()
        Me.InitializeComponent()
        Me.RegisterActions(components)

    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        If Me.View.Id = "OrderInHeader_DetailView" Then
            AddHandler Me.View.ControlsCreated, AddressOf OrderInHeader_DetailView_ControlCreated


        End If

    End Sub

    ''' <summary>
    ''' Runs for every view; removing a handler that was never added has no effect.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        RemoveHandler Me.View.ControlsCreated, AddressOf OrderInHeader_DetailView_ControlCreated
        MyBase.OnDeactivated()
    End Sub

    Private Sub OrderInHeader_DetailView_ControlCreated(ByVal sender As Object, ByVal e As System.EventArgs)


        If Me.View.Id = "OrderInHeader_DetailView" Then
            Dim row_Products As LookupPropertyEditor
 
            ' The item must be a LookupPropertyEditor, or CType raises InvalidCastException.
            row_Products = CType(CType(Me.View, DetailView).FindItem("row_Products"), LookupPropertyEditor)

            ' Removing before adding keeps exactly one subscription, even if ControlsCreated is
            ' raised more than once.
            RemoveHandler row_Products.ControlValueChanged, AddressOf _row_Products_Editor_ControlValueChanged
            AddHandler row_Products.ControlValueChanged, AddressOf _row_Products_Editor_ControlValueChanged

        End If
    End Sub
    ''' <summary>
    ''' Looks both editors up again on each change, so it works with whatever controls exist at that
    ''' moment.
    ''' </summary>
    Private Sub _row_Products_Editor_ControlValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim odh As OrderInHeader = TryCast(Me.View.SelectedObjects(0), OrderInHeader)

        Dim _row_QTT As DoublePropertyEditor
        _row_QTT = CType(CType(Me.View, DetailView).FindItem("row_QTT"), DoublePropertyEditor)
        If _row_QTT IsNot Nothing Then
            Dim row_Products As LookupPropertyEditor
            row_Products = CType(CType(Me.View, DetailView).FindItem("row_Products"), LookupPropertyEditor)
            If row_Products IsNot Nothing Then
                Dim _Products As ProductSelect
                ' TryCast gives Nothing when the lookup is empty or holds another type, and then
                ' the mask is left as it was.
                _Products = TryCast(row_Products.ControlValue, ProductSelect)

                If _Products IsNot Nothing Then
                    If _Products.Products IsNot Nothing Then

                        ' The editor's Control is Nothing until its control is created.
                        If _row_QTT.Control IsNot Nothing Then
                            ' A DecimalOut of 0 to 4 picks a mask with digit grouping and that
                            ' many decimals. For example, 2 gives #,##0.00, so 1234.5 shows as
                            ' 1,234.50 in a culture with comma grouping and point decimals.
                            Select Case _Products.Products.DecimalOut
                                Case 0
                                    _row_QTT.Control.Properties.Mask.EditMask = "#,##0"
                                    ' UseMaskAsDisplayFormat makes the value look the same when
                                    ' the editor is not focused.
                                    _row_QTT.Control.Properties.Mask.UseMaskAsDisplayFormat = True

                                Case 1
                                    _row_QTT.Control.Properties.Mask.EditMask = "#,##0.0"
                                    _row_QTT.Control.Properties.Mask.UseMaskAsDisplayFormat = True

                                Case 2
                                    _row_QTT.Control.Properties.Mask.EditMask = "#,##0.00"
                                    _row_QTT.Control.Properties.Mask.UseMaskAsDisplayFormat = True
                                Case 3
                                    _row_QTT.Control.Properties.Mask.EditMask = "#,##0.000"
                                    _row_QTT.Control.Properties.Mask.UseMaskAsDisplayFormat = True
                                Case 4
                                    _row_QTT.Control.Properties.Mask.EditMask = "#,##0.0000"
                                    _row_QTT.Control.Properties.Mask.UseMaskAsDisplayFormat = True
                                Case Else
                                    ' Any other count, such as 5 or a negative value, sets an
                                    ' empty mask and stops using it for display, so the mask no
                                    ' longer drives how the value is shown.
                                    _row_QTT.Control.Properties.Mask.EditMask = ""
                                    _row_QTT.Control.Properties.Mask.UseMaskAsDisplayFormat = False

                            End Select
                        End If

                    End If
                End If

            End If
        End If
    End Sub
End Class
