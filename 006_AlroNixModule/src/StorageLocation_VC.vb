' Prints the selected storage locations as a report. The action looks up a stored report
' definition by a fixed name, turns the selected rows into an Oid filter and opens a preview
' through the report service controller; a missing report, an empty selection or any other error
' ends in a message box.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraReports.UI
Imports System
Imports System.Linq
Imports DevExpress.Data
Imports DevExpress.Data.Browsing
Imports DevExpress.Data.Helpers
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Utils
Imports DevExpress.Persistent.Validation
Imports System.Collections

Public Class StorageLocation_VC

    'Use CodeRush to create Controllers and Actions with a few keystrokes.
    'http://www.devexpress.com/coderush
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub

    Private Sub aStorageLocationsPrint_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aStorageLocationsPrint.Execute
        Try
            Dim XPOS As XPObjectSpace = View.ObjectSpace
            ' The report is matched only by its exact Name, so renaming the stored report stops
            ' printing.
            Dim rd As ReportData = XPOS.FindObject(Of ReportData)(CriteriaOperator.Parse("Name=?", "Raktári lokációk"))
            If rd Is Nothing Then
                Throw New Exception("*Nincs beállítva nyomtatvány!")
            End If
            If View.SelectedObjects.Count = 0 Then Throw New Exception("*Egy sort ki kell jelölni, hogy a raktár azonosítható legyen!")
            Dim Aoids As New ArrayList
            ' Each selected object is cast to StorageLocation; any other type throws here and is
            ' reported by the Catch below.
            For Each act As StorageLocation In View.SelectedObjects
                Aoids.Add(act.Oid)
            Next
            ' The filter limits the report to the selected rows, e.g. two selections give "Oid In
            ' (a, b)".
            Dim inOp As New InOperator("Oid", Aoids)
            Frame.GetController(Of ReportServiceController)().ShowPreview(rd, inOp, True)
        Catch ex As Exception
            ' Exceptions are shown to the user and not rethrown.
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
