' Hooks the grid list editor of a list view so cell control creation can be intercepted. The
' view's ControlsCreated handler is added on activation and removed on deactivation. Each time
' that handler fires for a grid list editor, it subscribes to CustomCreateCellControl, whose
' handler calls Beep.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Web
Imports DevExpress.ExpressApp.Web.Editors.ASPx
Imports DevExpress.ExpressApp.Web.Editors
Imports DevExpress.ExpressApp.Web

Partial Public Class OpenObjectController
    Inherits ViewController(Of ListView)
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    ' Override the ViewController.OnActivated method, where you can place 
    ' your initialization code for actions and event handlers. 
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        AddHandler View.ControlsCreated, AddressOf View_Controlcreated
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()

    End Sub
    ' Override the Controller.OnDeactivated method to free resources and deattach 
    ' event handlers if required.
    Protected Overrides Sub OnDeactivated()
        ' Removes the same delegate that OnActivated added, so the view stops calling into a
        ' deactivated controller.
        RemoveHandler View.ControlsCreated, AddressOf View_Controlcreated
        MyBase.OnDeactivated()
    End Sub
    Private Sub View_Controlcreated(ByVal sender As Object, ByVal e As EventArgs)
        ' Other list editor types get no cell handler.
        Dim _lve As ASPxGridListEditor = TryCast(View.Editor, ASPxGridListEditor)
        If (_lve IsNot Nothing) Then
            AddHandler _lve.CustomCreateCellControl, AddressOf Editor_CustomCreateCellControl

            Dim _Grid As ASPxGridView = _lve.Grid
            If _Grid IsNot Nothing Then
            End If
        End If
    End Sub
    Private Sub GridView_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        Beep()
    End Sub
    Private Sub Editor_CustomCreateCellControl(ByVal sender As Object, ByVal e As CustomCreateCellControlEventArgs)
        ' Beep sounds on the machine running the server code, not in the browser.
        Beep()
    End Sub
End Class
