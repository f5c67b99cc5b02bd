' Hosts a web dashboard viewer as a property editor in a detail view. View mode and edit mode each
' create a new ASPxDashboardViewer and keep it in a field. GetControlValueCore returns that
' viewer, and a controller reaches it through the read-only property once the control exists.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp.Web.Editors
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp
Imports DevExpress.DashboardWeb
Public Class DashboardViewerPropertyEditor
    Inherits WebPropertyEditor

    Private _ASPxDashboardViewer As ASPxDashboardViewer

    Public ReadOnly Property ASPxDashboardViewer As ASPxDashboardViewer
        Get
            Return _ASPxDashboardViewer
        End Get
    End Property

    ' Override this constructor as needed (the base constructor has a single IModelMemberViewItemArgument). 
    Public Sub New(ByVal objectType As Type, ByVal info As IModelMemberViewItem)
        MyBase.New(objectType, info)
    End Sub

    Protected Overrides Function CreateViewModeControlCore() As WebControls.WebControl
        _ASPxDashboardViewer = New ASPxDashboardViewer()
        Return _ASPxDashboardViewer
    End Function

    Protected Overrides Function CreateEditModeControlCore() As WebControls.WebControl
        _ASPxDashboardViewer = New ASPxDashboardViewer()
        Return _ASPxDashboardViewer
    End Function

    Protected Overrides Function GetControlValueCore() As Object
        Return _ASPxDashboardViewer
    End Function

    ''' <summary>
    ''' Left empty, so nothing is read back from the viewer into the bound property in edit mode.
    ''' </summary>
    Protected Overrides Sub ReadEditModeValueCore()
    End Sub

End Class
