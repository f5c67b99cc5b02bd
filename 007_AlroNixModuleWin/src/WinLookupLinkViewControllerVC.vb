' Extends the lookup-link controller so that opening a lookup dropdown tells the frame's
' LinkToLookupViewController which property editor owns that dropdown. ProcessLookupEditor hooks
' the Popup event of each lookup control, and Control_Popup finds the owning editor by comparing
' controls.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Win

Public Class WinLookupLinkViewControllerVC
	Inherits LookupLinkViewController
	Public Sub New()
	End Sub
	Protected Overrides Sub ProcessLookupEditor(ByVal editor As PropertyEditor)
		Dim lookupEditor As LookupPropertyEditor = TryCast(editor, LookupPropertyEditor)
		Dim listPropertyEditor As ListPropertyEditor = TryCast(editor, ListPropertyEditor)
		If lookupEditor IsNot Nothing Then
			' The cast assumes the lookup's control derives from PopupBaseEdit; any other control
			' type raises InvalidCastException at this point.
			AddHandler CType(lookupEditor.Control, DevExpress.XtraEditors.PopupBaseEdit).Popup, AddressOf Control_Popup
		End If
	End Sub
	Private Sub Control_Popup(ByVal sender As Object, ByVal e As EventArgs)
		Dim lookupEdit As LookupEdit = CType(sender, LookupEdit)
		' The frame comes from the lookup control itself, not from this controller. When that
		' frame has no such controller, nothing happens.
		Dim controller As LinkToLookupViewController = CType(lookupEdit.Frame, Frame).GetController(Of LinkToLookupViewController)()
		If controller IsNot Nothing Then
			' Every lookup editor in the view is checked against the control that raised Popup. If
			' none matches, controller.Lookup keeps its earlier value.
			For Each lookupEditor As LookupPropertyEditor In CType(View, CompositeView).GetItems(Of LookupPropertyEditor)()
                   If Object.Equals(lookupEditor.Control, lookupEdit) Then
                       controller.Lookup = lookupEditor
                   End If
			Next lookupEditor
		End If
	End Sub
	Private Sub ListPropertyEditor_ControlCreated(ByVal sender As Object, ByVal e As EventArgs)
	End Sub
End Class
