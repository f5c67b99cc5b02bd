' Edits a string property in a SpreadUserControl and reports each cell edit to XAF. The attribute
' registers it for String properties without making it the default editor. The property value is
' bound to the control's SpreadInfo property, and each CellValueChanged event calls
' OnControlValueChanged so the framework reads SpreadInfo back into the object.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.XtraSpreadsheet

<PropertyEditor(GetType(String), False)>
Public Class SpreadPropertyEditor

#Region "Fields"
    Inherits WinPropertyEditor
    Private SpreadUserControlCore As SpreadUserControl = Nothing
#End Region

#Region "Constructor"
    Public Sub New(objectType As Type, info As IModelMemberViewItem)
        MyBase.New(objectType, info)
        ControlBindingProperty = "SpreadInfo"
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property SpreadUserControl() As SpreadUserControl
        Get
            Return SpreadUserControlCore
        End Get
    End Property
#End Region

#Region "Methods"
    Protected Overrides Function CreateControlCore() As Object
        ' The control is kept in a field so the read-only property can expose it; one handler is
        ' attached per control created.
        SpreadUserControlCore = New SpreadUserControl()
        AddHandler SpreadUserControlCore.SpreadsheetControl1.CellValueChanged, AddressOf SpreadSheetControl_CellValueChanged
        Return SpreadUserControlCore
    End Function

    Protected Overrides Sub OnAllowEditChanged()
        MyBase.OnAllowEditChanged()
    End Sub

    Private Sub SpreadSheetControl_CellValueChanged(sender As Object, e As DevExpress.XtraSpreadsheet.SpreadsheetCellEventArgs)
        OnControlValueChanged()
    End Sub
#End Region
End Class
