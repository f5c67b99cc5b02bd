' Provides four string property editors that each show a FieldPicker control and differ only in
' which class the picker lists fields from. The first uses ObjectType, the type of the object
' being edited, while the others fix it to Contacts, Contracts or APCSheetByProducts. None is
' registered as the default string editor, so each applies only where the application model
' assigns it.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Win.Core.ModelEditor

<PropertyEditorAttribute(GetType(String), False)> _
Public Class FieldPickerPropertyEditor
    Inherits DXPropertyEditor

    Public Sub New(ByVal type As Type, ByVal model As DevExpress.ExpressApp.Model.IModelMemberViewItem)
        MyBase.New(type, model)
    End Sub

    Protected Overrides Function CreateControlCore() As Object

        Dim C As FieldPicker = New FieldPicker
        ' ObjectType comes from the base editor, so the picker follows whichever business class
        ' owns the edited property.
        C.Properties.ClassType = ObjectType
        Return C
    End Function

End Class

<PropertyEditorAttribute(GetType(String), False)> _
Public Class FieldPickerPropertyEditorContacts
    Inherits DXPropertyEditor

    Public Sub New(ByVal type As Type, ByVal model As DevExpress.ExpressApp.Model.IModelMemberViewItem)
        MyBase.New(type, model)
    End Sub

    Protected Overrides Function CreateControlCore() As Object

        Dim C As FieldPicker = New FieldPicker
        ' A fixed class here lets a property on any object pick fields of Contacts, whatever the
        ' object's own type.
        C.Properties.ClassType = GetType(Contacts)
        Return C
    End Function

End Class

<PropertyEditorAttribute(GetType(String), False)> _
Public Class FieldPickerPropertyEditorContract
    Inherits DXPropertyEditor

    Public Sub New(ByVal type As Type, ByVal model As DevExpress.ExpressApp.Model.IModelMemberViewItem)
        MyBase.New(type, model)
    End Sub

    Protected Overrides Function CreateControlCore() As Object

        Dim C As FieldPicker = New FieldPicker
        C.Properties.ClassType = GetType(Contracts)
        Return C
    End Function

End Class

<PropertyEditorAttribute(GetType(String), False)> _
Public Class FieldPickerPropertyEditorAPCShettByProducts
    Inherits DXPropertyEditor

    Public Sub New(ByVal type As Type, ByVal model As DevExpress.ExpressApp.Model.IModelMemberViewItem)
        MyBase.New(type, model)
    End Sub

    Protected Overrides Function CreateControlCore() As Object

        Dim C As FieldPicker = New FieldPicker
        C.Properties.ClassType = GetType(APCSheetByProducts)
        Return C
    End Function

End Class
