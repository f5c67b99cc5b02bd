' Edits String members through a FolderUserControl: the framework calls CreateControlCore to build
' the control and binds the member's value to the control's FolderName property, which the
' constructor names.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

<PropertyEditor(GetType(String), False)>
Public Class FolderPropertyEditor
    Inherits WinPropertyEditor
    Public Sub New(ByVal objectType As Type, ByVal info As DevExpress.ExpressApp.Model.IModelMemberViewItem)
        MyBase.New(objectType, info)
        ControlBindingProperty = "FolderName"
    End Sub
    Private FolderUserControlCore As FolderUserControl = Nothing
    Public ReadOnly Property FolderUserControl As FolderUserControl
        Get
            Return FolderUserControlCore
        End Get
    End Property
    Protected Overrides Function CreateControlCore() As Object
        ' Keeps the created control so the FolderUserControl property can return it; before this
        ' call that property is Nothing.
        FolderUserControlCore = New FolderUserControl()
        Return FolderUserControlCore
    End Function
End Class
