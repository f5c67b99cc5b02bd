' For PCIGroup views, turns the list edit action off and shows aViewBill only on the support and
' subcontractor list views. Running aViewBill on a selected group finds the matching document, an
' InvoiceHeader for receivables or a RegistryHeader for payables, by issuing customer, receiving
' customer and document number. It then redirects the browser to GetAttachments.ashx with the
' stored file's Oid.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Web.SystemModule
Imports DevExpress.ExpressApp.Web
Imports AlroNix.Module.SIS
Imports AlroNix.Module

Public Class PCIGroupVC
  Inherits DevExpress.ExpressApp.ViewController

  Public Sub New()
    ' This call is required by the Component Designer.
    InitializeComponent()
    ' Register controller actions.
    RegisterActions(components)
    ' Activation is limited to views whose object type is PCIGroup.
    Me.TargetObjectType = GetType(PCIGroup)
  End Sub
  Protected Overrides Sub OnActivated()
    MyBase.OnActivated()

    Dim EditAction As DevExpress.ExpressApp.Actions.ActionBase = Me.Frame.GetController(Of ListViewController)().EditAction
    EditAction.Active.SetItemValue("", False)

    ' The controller's own aViewBill is reached through the frame; it is first switched off under
    ' the "" key and then back on for two view ids, so every other PCIGroup view hides it.
    Dim aViewBill As Actions.SimpleAction = Me.Frame.GetController(Of PCIGroupVC)().aViewBill
    aViewBill.Active.SetItemValue("", False)

    If View.Id = "PCIGroup_ListView_Support" Then
      aViewBill.Active.SetItemValue("", True)
    End If
    If View.Id = "PCIGroup_ListView_Subcontractor" Then
      aViewBill.Active.SetItemValue("", True)
    End If
  End Sub
  ''' <summary>
  ''' The frame's ListViewController outlives this view, so EditAction is switched back on for the
  ''' next view.
  ''' </summary>
  Protected Overrides Sub OnDeactivated()
    MyBase.OnDeactivated()

    Dim EditAction As DevExpress.ExpressApp.Actions.ActionBase = Me.Frame.GetController(Of ListViewController)().EditAction
    EditAction.Active.SetItemValue("", True)
  End Sub
  Private Sub aViewBill_Execute_1(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewBill.Execute
    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    ' Only the first selected object is used; if it is not a PCIGroup, the action does nothing.
    Dim xpo As PCIGroup = TryCast(View.SelectedObjects(0), PCIGroup)

    If xpo IsNot Nothing Then
      ' Partner types other than these two leave the page unchanged.
      If xpo.PartnerType = ePartnerType.eReceivables Then
        Dim FH As InvoiceHeader = os.FindObject(Of InvoiceHeader)(CriteriaOperator.Parse("CustomersFrom.Oid=? and Customers.Oid=? and DocumentNumber=?", xpo.CustomersFrom.Oid, xpo.Customers.Oid, xpo.DocumentNumber))
        If FH IsNot Nothing Then
          If FH.PDF_Copy IsNot Nothing Then
            Dim str As New System.IO.MemoryStream()
            FH.PDF_Copy.SaveToStream(str)
            Dim documentId As Object = FH.PDF_Copy.Oid
            ' Redirect passes only the stored file's Oid; when no document or no file is found,
            ' execution falls through silently.
            WebApplication.Redirect("GetAttachments.ashx?id=" & documentId.ToString())
            Return
          End If
        End If
      ElseIf xpo.PartnerType = ePartnerType.ePayabels Then
        Dim FH As RegistryHeader = os.FindObject(Of RegistryHeader)(CriteriaOperator.Parse("CustomersFrom.Oid=? and Customers.Oid=? and DocumentNumber=?", xpo.CustomersFrom.Oid, xpo.Customers.Oid, xpo.DocumentNumber))
        If FH IsNot Nothing Then
          If FH.DocumentFile IsNot Nothing Then
            Dim str As New System.IO.MemoryStream()
            FH.DocumentFile.SaveToStream(str)
            Dim documentId As Object = FH.DocumentFile.Oid
            WebApplication.Redirect("GetAttachments.ashx?id=" & documentId.ToString())
            Return
          End If
        End If
      End If
    End If
  End Sub

End Class
