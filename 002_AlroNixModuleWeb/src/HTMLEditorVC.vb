' Stretches each HTML editor in an editable detail view to the full width of its container. After
' the view's controls exist, it collects the ASPxHtmlEditor inside each HTML property editor's
' layout table. In the view control's PreRender it sets each one to 100% width and empties the
' list for the next round.
Imports System
Imports System.Collections
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.HtmlPropertyEditor.Web
Imports DevExpress.ExpressApp.Web
Imports DevExpress.Web.ASPxHtmlEditor

Partial Public Class HTMLEditorVC
    Inherits ViewController(Of DetailView)
    Private htmlEditors As New ArrayList()
    Public Sub New()
        htmlEditors.Clear()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        If View.ViewEditMode = ViewEditMode.Edit Then
            For Each htmlPropertyEditor As ASPxHtmlPropertyEditor In _
                View.GetItems(Of ASPxHtmlPropertyEditor)()
                If TypeOf htmlPropertyEditor.Control Is Table Then
                    ' Expects the editor as the first control of the second cell in the table's
                    ' first row. Any other layout throws at the indexing or the cast.
                    Dim htmlEditor As ASPxHtmlEditor = CType(TryCast(htmlPropertyEditor.Control, Table).Rows(0).Cells(1).Controls(0), ASPxHtmlEditor)
                    If htmlEditor IsNot Nothing Then
                        htmlEditors.Add([htmlEditor])
                    End If
                End If
            Next
            AddHandler TryCast(View.Control, System.Web.UI.Control).PreRender, AddressOf ChangeHtmlEditorWidthController_PreRender
        End If
    End Sub
    Public Sub ChangeHtmlEditorWidthController_PreRender(ByVal sender As Object, ByVal e As EventArgs)
        For Each htmlEditor As ASPxHtmlEditor In htmlEditors
            htmlEditor.Width = Unit.Percentage(100)
        Next
        htmlEditors.Clear()
    End Sub
End Class
