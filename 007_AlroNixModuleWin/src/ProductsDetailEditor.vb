' Windows property editor that creates an IEUserControl as its control and names Products as the
' control property to bind to. The created control is kept and exposed through FolderUserControl,
' which returns Nothing before CreateControlCore runs.
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors

Public Class ProductsDetailEditor
    Inherits DevExpress.ExpressApp.Win.Editors.WinPropertyEditor
    Private IEControlCore As IEUserControl = Nothing

    Public Sub New(ByVal objectType As Type, ByVal info As DevExpress.ExpressApp.Model.IModelMemberViewItem)
        MyBase.New(objectType, info)
        MyBase.ControlBindingProperty = "Products"
    End Sub

    Public ReadOnly Property FolderUserControl() As IEUserControl
        Get
            Return IEControlCore
        End Get
    End Property

    Protected Overrides Function CreateControlCore() As Object
        IEControlCore = New IEUserControl()
        Return IEControlCore
    End Function
End Class
