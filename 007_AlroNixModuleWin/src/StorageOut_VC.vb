' Matches the decimal places of the quantity editor on StorageOutHeader_DetailView to the product
' chosen in the row_StorageComputed lookup. Activation subscribes to ControlsCreated for that view
' only. Once the controls exist, the lookup editor's ControlValueChanged event is hooked. On each
' change, the handler reads the product's DecimalOut and rewrites the SpinEdit mask of the row_QTT
' editor.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraEditors.Repository

Partial Public Class StorageOut_VC
    Inherits ViewController

    Sub New()
        MyBase.New()
        InitializeComponent()
        ' Register the actions in this controller in the Outlook Inspired and Pers-Action UI Elements 
        ' You can override this behavior by moving controllers into arbitrary XtraTabPages in the DesignTimeTabs.xml file. 
        ' For more information, follow the URL:
        ' http://documentation.devexpress.com/#Xaf/CustomDocument3078
        Me.RegisterActions(components)
        ' Perform various tasks depending on the target View.
    End Sub
 
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Other views get no handlers, so the controller does nothing there.
        If View.Id = "StorageOutHeader_DetailView" Then
            AddHandler View.ControlsCreated, AddressOf StorageOutHeader_DetailView_ControlCreated
        End If
    End Sub

    ''' <summary>
    ''' The editors are only reachable with live controls, so hooking is deferred until
    ''' ControlsCreated.
    ''' </summary>
    Private Sub StorageOutHeader_DetailView_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)
        If (View.Id = "StorageOutHeader_DetailView") Then
            Dim pe As LookupPropertyEditor = CType(TryCast(View, DevExpress.ExpressApp.DetailView).FindItem("row_StorageComputed"), LookupPropertyEditor)
            AddHandler pe.ControlValueChanged, AddressOf _row_StorageComputed_Editor_ControlValueChanged 
        End If
    End Sub

    Private Sub _row_StorageComputed_Editor_ControlValueChanged(sender As System.Object, e As System.EventArgs)
        Dim obj As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)
        ' The quantity editor is found by its item id. Each lookup below that yields Nothing ends
        ' the handler quietly and leaves the mask unchanged.
        Dim ie As DoublePropertyEditor = CType(TryCast(View, DevExpress.ExpressApp.DetailView).FindItem("row_QTT"), DoublePropertyEditor)
        If ie IsNot Nothing Then
            Dim pe As LookupPropertyEditor = CType(TryCast(View, DevExpress.ExpressApp.DetailView).FindItem("row_StorageComputed"), LookupPropertyEditor)
            If pe IsNot Nothing Then
                ' ControlValue holds the value currently selected in the lookup, so the mask
                ' changes as soon as the user picks an entry, before the value is written to the
                ' object.
                Dim objStorageComputed As StorageComputed = TryCast(pe.ControlValue, StorageComputed)
                If objStorageComputed IsNot Nothing Then
                    If objStorageComputed.Products IsNot Nothing Then
                        Dim edit As DevExpress.XtraEditors.SpinEdit  = ie.Control
                        If edit IsNot Nothing Then
                           ' DecimalOut values 0 to 4 give that many decimals with thousands
                           ' grouping. For example, 2 gives "#,##0.00", which shows 1234.5 as
                           ' 1,234.50.
                           Select Case objStorageComputed.Products.DecimalOut
                               Case 0
                                   ' SpinEdit properties derive from RepositoryItemTextEdit, so
                                   ' the Mask settings are reachable through this cast.
                                   with CType(edit.Properties,RepositoryItemTextEdit)
                                       .Mask.EditMask = "#,##0"
                                       ' The value also appears in the mask format when the editor
                                       ' is not being edited.
                                       .Mask.UseMaskAsDisplayFormat = true
                                   End With
                               Case 1
                                   with CType(edit.Properties,RepositoryItemTextEdit)
                                       .Mask.EditMask = "#,##0.0"
                                       .Mask.UseMaskAsDisplayFormat = true
                                   End With
                               Case 2
                                   with CType(edit.Properties,RepositoryItemTextEdit)
                                       .Mask.EditMask = "#,##0.00"
                                       .Mask.UseMaskAsDisplayFormat = true
                                   End With
                               Case 3
                                   with CType(edit.Properties,RepositoryItemTextEdit)
                                       .Mask.EditMask = "#,##0.000"
                                       .Mask.UseMaskAsDisplayFormat = true
                                   End With
                               Case 4
                                   with CType(edit.Properties,RepositoryItemTextEdit)
                                       .Mask.EditMask = "#,##0.0000"
                                       .Mask.UseMaskAsDisplayFormat = true
                                   End With
                               ' Any other DecimalOut clears the mask and restores the default
                               ' display format.
                               case Else
                                   with CType(edit.Properties,RepositoryItemTextEdit)
                                       .Mask.EditMask = ""
                                       .Mask.UseMaskAsDisplayFormat = false
                                   End With
                               End Select
                        End If
                    End If
                End If
            End If
        End If
    End Sub
End Class
