' Stops users from creating, deleting, linking, cloning, opening and saving records in four SQL
' import list views by switching off the frame's standard controllers while this controller is
' active, and switches them back on when it deactivates. Both handlers test the same view ids and
' toggle the same key, so the two lists must stay identical.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Win.SystemModule
Imports SIS
Imports AlroNix.Module.BusinessObjects
Imports AlroNix.Module.BusinessObjects.AccountingPosting
Imports AlroNix.Module.BusinessObjects.Contacts
Imports AlroNix.Module.BusinessObjects.GeneralLedger
Imports AlroNix.Module.BusinessObjects.Pricing
Imports AlroNix.Module.BusinessObjects.SalesMarketting
Imports AlroNix.Module.BusinessObjects.Stakeholder
Imports AlroNix.Module.BusinessObjects.Storages

Partial Public Class SQLImportsVC
    Inherits ViewController

    Private ReadOnly _WaitFormClass As New WaitFormClass

    Sub New()
        InitializeComponent()
        ' InitializeComponent must run first so the components container holds the designer's
        ' actions before they are registered.
        RegisterActions(components)
    End Sub

#Region "When Cassa ,Compensation, Spec Tran --Line Activated, Deactivated"
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Object.Equals compares the ids exactly, including case, and any other view leaves the
        ' standard controllers untouched.
        If Equals(View.Id, "SQLImports_LiquidAssets_Cassa_ListView") _
            Or Equals(View.Id, "SQLImports_LiquidAssets_Compensation_ListView") _
            Or Equals(View.Id, "SQLImports_LiquidAssets_SpecTran_ListView") _
            Or Equals(View.Id, "SQLImports_BankInformation_ListView") Then

            ' Active is a keyed set of flags that must all be True, so adding a False entry under
            ' this key disables the controller without disturbing other keys.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).Active.SetItemValue("", False)
        End If

    End Sub

    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If Equals(View.Id, "SQLImports_LiquidAssets_Cassa_ListView") _
         Or Equals(View.Id, "SQLImports_LiquidAssets_Compensation_ListView") _
         Or Equals(View.Id, "SQLImports_LiquidAssets_SpecTran_ListView") _
         Or Equals(View.Id, "SQLImports_BankInformation_ListView") Then

            ' Setting the same key back to True removes only this controller's veto; a controller
            ' disabled under another key stays off.
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of ModificationsController).Active.SetItemValue("", True)
        End If

    End Sub
#End Region

End Class
