' Opens a report preview for the first selected order acknowledgement. It recalculates that
' acknowledgement, commits the object space, and then shows the acknowledgement report filtered to
' that single header.
Imports System
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo.DB
Imports DevExpress.ExpressApp.Reports

Partial Public Class OrderInPrint
   Inherits ViewController

   Public Sub New()
      InitializeComponent()
      RegisterActions(components)
   End Sub

   Private Sub aOrderInPrint_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aOrderInPrint.Execute
      Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
      ' Only the first selected object is used; with an empty selection or an object of another
      ' type, the action does nothing.
      If View.SelectedObjects.Count = 0 Then Return
      Dim _OrderInAcknowledgementHeader As OrderInAcknowledgementHeader = _
     TryCast(View.SelectedObjects(0), OrderInAcknowledgementHeader)
      If Not _OrderInAcknowledgementHeader Is Nothing Then
         ' The report definition comes from the parameters of the related order-in header; when
         ' none is set, an exception is thrown instead of showing a preview.
         Dim _ReportData As ReportData = _OrderInAcknowledgementHeader.OrderInHeader.OrderInParameters.ReportDataAcknowledgement
         If Not _ReportData Is Nothing Then
            _OrderInAcknowledgementHeader.RecalculateOrderInAcknowledgement(_OrderInAcknowledgementHeader, os)
            ' The recalculated values are committed before ShowPreview is called.
            os.CommitChanges()
            ' The criteria keeps only data whose OrderInAcknowledgementHeader Oid equals the
            ' selected header's Oid, and the last argument is passed as True.
            Me.Frame.GetController(Of ReportServiceController).ShowPreview(_ReportData, _
                        CriteriaOperator.Parse("OrderInAcknowledgementHeader.Oid=?", _
                        _OrderInAcknowledgementHeader.Oid), True)
         Else
            Throw New Exception("*Nincs nyomtatvány beállítva!")
         End If
      End If
   End Sub
End Class
