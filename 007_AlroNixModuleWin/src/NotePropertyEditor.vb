' Edits string properties with a DevExpress ComboBoxEdit that keeps its items sorted and opens its
' list as soon as the user types. The class also carries F6 key handlers that display the current
' text and commit it as the edit value.
Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.XtraEditors


<PropertyEditorAttribute(GetType(String), False)> _
Public Class NotePropertyEditor
    Inherits DXPropertyEditor

    Public Sub New(ByVal type As Type, ByVal model As DevExpress.ExpressApp.Model.IModelMemberViewItem)
        MyBase.New(type, model)
    End Sub

    Protected Overrides Function CreateControlCore() As Object

        Dim C As DevExpress.XtraEditors.ComboBoxEdit = New DevExpress.XtraEditors.ComboBoxEdit
        C.Properties.Sorted = True
        C.Properties.ImmediatePopup = True
        Return C
    End Function

    ''' <summary>
    ''' On F6 the typed text is copied into EditValue, so text that matches no list item still
    ''' becomes the value.
    ''' </summary>
    Private Sub control_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)

        Dim Editor As ComboBoxEdit = TryCast(sender, ComboBoxEdit)
        If e.KeyCode = Windows.Forms.Keys.F6 Then
            MsgBox(Editor.Text)
            Editor.EditValue = Editor.Text
        End If
    End Sub

    Private Sub control_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Dim Editor As ComboBoxEdit = TryCast(sender, ComboBoxEdit)
        ' F6 is handled here only while the list is open; the popup is closed before the text is
        ' shown.
        If Editor.IsPopupOpen Then
            If e.KeyCode = Windows.Forms.Keys.F6 Then
                Editor.ClosePopup()
                MsgBox(Editor.Text)
            End If
        End If
    End Sub

    Private Sub control_CloseUp(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.CloseUpEventArgs)

    End Sub

End Class
