' Edits a string property in a SpreadSimpleUserControl and keeps the bound object in step with the
' sheet. It is registered for String properties but is not the default editor. The value is bound
' through the control's SpreadInfo property, and each change of a cell value calls
' OnControlValueChanged, which makes XAF read SpreadInfo back into the property.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.XtraSpreadsheet

<PropertyEditor(GetType(String), False)>
Public Class SpreadSimplePropertyEditor

#Region "Fields"
    Inherits WinPropertyEditor
    Private SpreadSimpleUserControlCore As SpreadSimpleUserControl = Nothing
#End Region

#Region "Constructor"
    Public Sub New(objectType As Type, info As IModelMemberViewItem)
        MyBase.New(objectType, info)
        ControlBindingProperty = "SpreadInfo"
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property SpreadSimpleUserControl() As SpreadSimpleUserControl
        Get
            Return SpreadSimpleUserControlCore
        End Get
    End Property
#End Region

#Region "Methods"
    Protected Overrides Function CreateControlCore() As Object
        ' Storing the control lets SpreadSimpleUserControl return it after creation; before
        ' CreateControlCore runs that property is Nothing.
        SpreadSimpleUserControlCore = New SpreadSimpleUserControl()
        AddHandler SpreadSimpleUserControlCore.SpreadsheetControl1.CellValueChanged, AddressOf SpreadSheetControl_CellValueChanged
        Return SpreadSimpleUserControlCore
    End Function

    Protected Overrides Sub OnAllowEditChanged()
        MyBase.OnAllowEditChanged()
    End Sub

    Private Sub SpreadSheetControl_CellValueChanged(sender As Object, e As DevExpress.XtraSpreadsheet.SpreadsheetCellEventArgs)
        OnControlValueChanged()
    End Sub
#End Region
End Class
