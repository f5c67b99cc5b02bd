Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Model

''' <summary>
''' Shows a String property in an ExcelUserControl (a FarPoint spread). The controllers find it
''' with GetItems(Of ExcelPropertyEditor) and work on its ExcelUserControl; the bound value
''' travels through ExcelUserControl.ExcelInfo.
''' </summary>
<PropertyEditor(GetType(String), False)>
Public Class ExcelPropertyEditor
    Inherits WinPropertyEditor

    Private ExcelUserControlCore As ExcelUserControl = Nothing

    Public Sub New(objectType As Type, info As IModelMemberViewItem)
        MyBase.New(objectType, info)
        ControlBindingProperty = "ExcelInfo"
    End Sub

    Public ReadOnly Property ExcelUserControl() As ExcelUserControl
        Get
            Return ExcelUserControlCore
        End Get
    End Property

    Protected Overrides Function CreateControlCore() As Object
        ExcelUserControlCore = New ExcelUserControl()
        Return ExcelUserControlCore
    End Function
End Class
