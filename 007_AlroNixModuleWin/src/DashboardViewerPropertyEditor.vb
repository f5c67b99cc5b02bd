Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Model

''' <summary>
''' The Windows editor of the dashboard's viewer item: it shows 002's DashboardViewerUserControl, which
''' Dashboard_VC loads when the control is created. Only members that name it in the model use it.
''' </summary>
<PropertyEditor(GetType(String), False)>
Public Class DashboardViewerPropertyEditor
    Inherits WinPropertyEditor

    Public Sub New(objectType As Type, info As IModelMemberViewItem)
        MyBase.New(objectType, info)
        ControlBindingProperty = "DashboardViewerInfo"
    End Sub

    Protected Overrides Function CreateControlCore() As Object
        Return New DashboardViewerUserControl()
    End Function
End Class
