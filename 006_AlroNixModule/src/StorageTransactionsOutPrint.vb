' View controller with two actions that preview the storage-out report, Storage.ReportOut, for one
' StorageOutHeader. The first takes the header directly from the selection. The second reaches it
' from a selected StorageOutRowsInRows through its StorageOutRows. Both filter the report on
' StorageOutRows.StorageOutHeader.DocumentNumber. The first action returns silently when there is
' no selection, no header or no report. The second throws an exception for each of these cases,
' catches it locally and shows the message in a dialog. As in the in-print controller, the
' constructor registers the designer-created actions after InitializeComponent.
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Reports

Partial Public Class StorageTransactionsOutPrint
    Inherits ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor so the designer setup and action registration
        ' also run for the container overload.
        MyClass.New()
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'Jelenet Tervező (Form Designer) által szükséges
        InitializeComponent()

        'A Register művelet (Action) a Tervező (Designer) által létrehozott Components 
        'tárolója részét kell képezze. Kérjük, hogy ne távolítsa el, illetve ne módosítsa
        'a InitializeComponent() eljárás forráskódját. 
        'Regisztrálja a művelet a megadott tároló segítségével.
        RegisterActions(components)

    End Sub

    Private Sub aStorageTransactionsOutPrint_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aStorageTransactionsOutPrint.Execute
        If e.SelectedObjects.Count > 0 Then
            Dim TransactionsOut As StorageOutHeader = TryCast(e.SelectedObjects(0), StorageOutHeader)
            Dim ReportDataOut As ReportData
            ' A selection of another type casts to Nothing and ends the action here.
            If TransactionsOut Is Nothing Then Exit Sub
            ReportDataOut = TransactionsOut.Storage.ReportOut

            ' The empty branch skips the preview when the storage has no ReportOut.
            If ReportDataOut Is Nothing Or TransactionsOut Is Nothing Then
            Else
                Dim repservcont As ReportServiceController = Me.Frame.GetController(Of ReportServiceController)()
                ' The criteria path means the report's records reference StorageOutRows. For
                ' example, the preview lists every record whose StorageOutRows belongs to a header
                ' with the selected document number.
                repservcont.ShowPreview(ReportDataOut, CriteriaOperator.Parse("StorageOutRows.StorageOutHeader.DocumentNumber =?", TransactionsOut.DocumentNumber), True)
            End If
        End If
    End Sub

    Private Sub aStorageOutRowsInRowsPrint_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aStorageOutRowsInRowsPrint.Execute
        ' Each failure below is raised as an exception carrying a user-facing message, and the
        ' single Catch at the end turns it into a dialog.
        Try
            If View.SelectedObjects.Count = 0 Then
                Throw New Exception("*Nincs kiválasztva egyetlen sor sem!")
            Else
                ' Walks from the first selected row up through its StorageOutRows to the owning
                ' header.
                Dim TransactionsOut As StorageOutHeader = TryCast(View.SelectedObjects(0), StorageOutRowsInRows).StorageOutRows.StorageOutHeader
                If TransactionsOut Is Nothing Then
                    Throw New Exception("*Váratlan hiba történt a folyamat megszakadt!")
                Else
                    Dim ReportDataOut As ReportData = TransactionsOut.Storage.ReportOut
                    ' A storage without a configured output report stops the action with a message
                    ' instead of an empty preview.
                    If ReportDataOut Is Nothing Then
                        Throw New Exception("*Nincs beállítva nyomtatvány!")
                    Else
                        Dim repservcont As ReportServiceController = Me.Frame.GetController(Of ReportServiceController)()
                        repservcont.ShowPreview(ReportDataOut, CriteriaOperator.Parse("StorageOutRows.StorageOutHeader.DocumentNumber =?", TransactionsOut.DocumentNumber), True)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Every exception in the Try block, including any raised by the preview call, is shown
            ' as a critical message box. The caption is read from localized text under the group
            ' "Exceptions\AlroNixExceptions" with the key "MsgBoxCheckItAgain".
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
End Class
