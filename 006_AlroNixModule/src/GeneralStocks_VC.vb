' Blocks creation in the customs tariff lookup list. While the current view is
' CustomsTariffs_LookupListView, the frame's New and Clone controllers are deactivated, and they
' are reactivated when this controller deactivates.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject


Partial Public Class GeneralStocks_VC
    Inherits ViewController

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If Me.View.Id = "CustomsTariffs_LookupListView" Then
            ' Active is true only while every entry in it is true. Writing False under a key here
            ' and True under the same key in OnDeactivated switches the action off and back on
            ' without touching other entries.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If Me.View.Id = "CustomsTariffs_LookupListView" Then
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
    End Sub

End Class
