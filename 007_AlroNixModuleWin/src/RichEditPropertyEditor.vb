' Supplies a RichEditUserControl as the Windows editor for string members that name it in the
' model. It binds the member to the control's RtfText, so the stored string is RTF markup. The
' control is built in CreateControlCore and kept in a field, so callers can reach it through the
' RichEditUserControl property.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Model

''' <summary>
''' Edits a rich text property in a RichEditUserControl.
''' </summary>
<PropertyEditor(GetType(String), False)>
Public Class RichEditPropertyEditor
    Inherits WinPropertyEditor

    Public Sub New(objectType As Type, info As IModelMemberViewItem)
        MyBase.New(objectType, info)
        ControlBindingProperty = "RtfText"
    End Sub

    ''' <summary>
    ''' Stays Nothing until the framework calls CreateControlCore, so callers must check for that
    ''' before using the control.
    ''' </summary>
    Private RichEditUserControlCore As RichEditUserControl = Nothing
    Public ReadOnly Property RichEditUserControl() As RichEditUserControl
        Get
            Return RichEditUserControlCore
        End Get
    End Property

    Protected Overrides Function CreateControlCore() As Object
        RichEditUserControlCore = New RichEditUserControl()
        Return RichEditUserControlCore
    End Function
End Class
