Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl

''' <summary>
''' The audit trail of the current object: aGetAuditTrail lists its stored changes
''' (AuditDataItemPersistent rows naming its type and key). It is active in every view; other
''' controllers switch the action off where it does not belong.
''' </summary>
Public Class AuditTrailVC
    Inherits ViewController

    Friend WithEvents aGetAuditTrail As SimpleAction

    Public Sub New()
        MyBase.New()
        aGetAuditTrail = New SimpleAction(Me, "aGetAuditTrail", "View")
        aGetAuditTrail.Caption = "Audit Trail"
        aGetAuditTrail.SelectionDependencyType = SelectionDependencyType.RequireSingleObject
    End Sub

    Private Sub aGetAuditTrail_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aGetAuditTrail.Execute
        Dim obj As Object = View.CurrentObject
        If obj Is Nothing Then Return
        Dim key As String = Convert.ToString(View.ObjectSpace.GetKeyValue(obj))
        Dim os As IObjectSpace = Application.CreateObjectSpace()
        Dim cs As New CollectionSource(os, GetType(AuditDataItemPersistent))
        cs.Criteria("AuditedObject") = CriteriaOperator.Parse("AuditedObjectType = ? And AuditedObjectKey = ?", obj.GetType().FullName, key)
        e.ShowViewParameters.CreatedView = Application.CreateListView(XafApplication.GetListViewId(GetType(AuditDataItemPersistent)), cs, False)
    End Sub
End Class
