' Marks every selected invoice header and all of its rows as ready for booking, books each header
' through InvoiceHeader.BookEntry into a separate unit of work, then commits that unit of work and
' afterwards the view's object space. Progress is reported by raising InitWork once, DoWork once
' per header and FinalWork after both commits.
Imports System
Imports System.Linq
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.XtraReports.UI
Imports DevExpress.ExpressApp.SystemModule
Imports System.Reflection

Partial Public Class InvoiceVC
   Inherits ViewController

#Region " Event bejegyzés - InvoiceHeader "

   ' WorkEvent init
   Public Delegate Sub InitWorkEventHandler(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
   ' WorkEvent do
   Public Delegate Sub DoWorkEventHandler()
   ' WorkEvent final
   Public Delegate Sub FinalWorkEventHandler()

#End Region

#Region "InvoiceHeader - Btn_BookEntryInvoiceMultiHeader_Execute"

   Private Sub aBookEntryInvoiceHeader_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBookEntryInvoiceHeader.Execute
      Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
      Dim obj As InvoiceHeader
      Dim row As InvoiceRows
      ' The extra unit of work shares the object space's data layer and is what BookEntry
      ' receives; the Finally block disposes it even when booking or committing throws.
      Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
      Try

      ' The progress range runs from 1 to the number of selected objects in steps of 1; for
      ' example, 3 selected headers give InitWork(1, 1, 3), then three DoWork calls.
      RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)
      For Each obj In View.SelectedObjects
         RaiseEvent DoWork()
         ' All row flags are set before the header flag and before BookEntry runs for that header.
         For Each row In obj.InvoiceRows
            row.ReadyforBookEntryRows = True
         Next
         obj.ReadyforBookEntry = True
         obj.BookEntry(0, obj, uow, False)
      Next
      ' The unit of work is committed before the object space, so the booking results are written
      ' first and the flag changes made in the object space follow.
      uow.CommitChanges()
      os.CommitChanges()
      RaiseEvent FinalWork()
      Finally
         uow.Dispose()
      End Try
   End Sub

#End Region

#Region "InvoiceHeader - Btn_GeneratePDFandSendDefaultMailClient_Execute"

   Private Sub aGeneratePDFandSendDefaultMailClient_Invoice_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGeneratePDFandSendDefaultMailClient_Invoice.Execute
   End Sub

#End Region

End Class
