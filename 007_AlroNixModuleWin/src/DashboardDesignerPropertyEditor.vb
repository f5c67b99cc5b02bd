' Provides an XAF Windows property editor for string properties that hosts a
' DashboardDesignerUserControl. The editor is registered for String but not as the default, so it
' applies only where the model selects it. CreateControlCore builds the control and keeps it in a
' field, and the read-only property hands that control out afterwards; the property returns
' Nothing until the framework has created the control.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Model

<PropertyEditor(GetType(String), False)>
Public Class DashboardDesignerPropertyEditor
    Inherits WinPropertyEditor

    Public Sub New(objectType As Type, info As IModelMemberViewItem)
        MyBase.New(objectType, info)
        ' Tells the base editor which member of the created control reads and writes the string
        ' value.
        ControlBindingProperty = "DashboardDesignerInfo"
    End Sub

    Protected Overrides Function CreateControlCore() As Object
        DashboardDesignerUserControlCore = New DashboardDesignerUserControl()
        Return DashboardDesignerUserControlCore

    End Function

    Private DashboardDesignerUserControlCore As DashboardDesignerUserControl = Nothing
    Public ReadOnly Property DashboardDesignerUserControl() As DashboardDesignerUserControl
        Get
            Return DashboardDesignerUserControlCore
        End Get
    End Property


    Protected Overrides Sub OnAllowEditChanged()
        MyBase.OnAllowEditChanged()
    End Sub
End Class
