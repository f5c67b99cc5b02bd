' Trims the standard commands on the ServiceFinder screens, chosen by view id. The detail view
' loses new, delete, open-on-click, link, clone and save or cancel. The two service lists lose
' open-on-click and link. The info list loses new, delete, open-on-click, link and clone.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.SystemModule

Public Class ServiceFinderVC
    Inherits ViewController
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If View.Id = "ServiceFinder_DetailView" Then
            ' Active is a set of keyed switches. Setting the item under the empty key to False
            ' turns the controller off for as long as any item is False.
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            ' Turning off ModificationsController removes save and cancel, so edits on the search
            ' form are not committed from here.
            Frame.GetController(Of ModificationsController)().Active.SetItemValue("", False)
        End If

        If View.Id = "ServiceFinder_ServiceSelect_ListView" Then
            ' In the service lists, new and delete stay available, while opening a row and linking
            ' are turned off.
            Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
        End If

        If View.Id = "ServiceFinder_ServiceSelected_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
        End If

        If View.Id = "ServiceFinder_ServiceFinderInfo_ListView" Then
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If
    End Sub

End Class
