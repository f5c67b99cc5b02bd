' Supplies a DevExpress CalcEdit, a text box with a drop-down calculator, as an editor for Double
' properties; it is not the default editor, so the application model must assign it.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraEditors

<PropertyEditorAttribute(GetType(Double), False)> _
Public Class CalculatorPropertyEditor
    Inherits DXPropertyEditor

    Public Sub New(ByVal type As Type, ByVal model As DevExpress.ExpressApp.Model.IModelMemberViewItem)
        MyBase.New(type, model)
    End Sub

    Protected Overrides Function CreateControlCore() As Object

        Return New CalcEdit
    End Function

End Class
