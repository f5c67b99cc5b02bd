' Windows property editor for string properties, not used as the default for them, that hosts an
' IEUserControl and binds the edited property to the control's URL property. The control is
' created in CreateControlCore and also exposed as FolderUserControl, which is Nothing until the
' control has been created.
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Editors
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp

<PropertyEditor(GetType(String),False)> _
Public Class IEPropertyEditor
    Inherits DevExpress.ExpressApp.Win.Editors.WinPropertyEditor
    Private IEControlCore As IEUserControl = Nothing

    Public Sub New(ByVal objectType As Type, ByVal info As DevExpress.ExpressApp.Model.IModelMemberViewItem)
        MyBase.New(objectType, info)
        MyBase.ControlBindingProperty = "URL"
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
