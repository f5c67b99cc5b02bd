' Property-grid type editor that edits a string value as HTML in a modal dialog hosting the HTML
' editor control.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports DevExpress.ExpressApp.HtmlPropertyEditor.Win
Imports System.Security.Permissions

<PermissionSet(SecurityAction.Demand, Name:="FullTrust")> _
Public Class SISHtmlEditor
	Inherits UITypeEditor
	#Region "End User Code"
	Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
		' Modal style makes the grid show an ellipsis button that calls EditValue.
		Return UITypeEditorEditStyle.Modal
	End Function
	Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
		Dim editorService As IWindowsFormsEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
		' Without the editor service, such as outside a property grid, the value comes back
		' unchanged.
		If editorService IsNot Nothing Then
			Dim editor As New HtmlEditor()
			' A non-string value becomes Nothing through TryCast, so the editor opens empty.
			editor.Html = TryCast(value, String)
			editor.Dock = DockStyle.Fill
			Using form As New Form()
				form.Controls.Add(editor)
				' The dialog result is not checked, so the editor's HTML is returned however the
				' form is closed; disposing the form also disposes the editor it hosts.
				editorService.ShowDialog(form)
				Return editor.Html
			End Using
		End If
		Return value
	End Function
	#End Region
End Class
