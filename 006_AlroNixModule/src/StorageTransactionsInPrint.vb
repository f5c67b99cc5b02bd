' View controller whose two actions open a print preview of the storage-in report for a selected
' StorageInHeader. In both cases the report definition comes from the header's Storage.ReportIn,
' and the frame's ReportServiceController shows it filtered to the header's document number. The
' first action passes the report object as it is and filters on DocumentNumber. The second fetches
' the same report again by Oid from the view's object space and filters on
' StorageInHeader.DocumentNumber. The actions themselves come from the designer part of the class,
' so the constructor must run InitializeComponent before RegisterActions.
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

Partial Public Class StorageTransactionsInPrint
    Inherits ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor so the designer setup and action registration
        ' also run when a container is supplied.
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

    Private Sub aStorageTransactionsInPrint_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aStorageTransactionsInPrint.Execute
        ' With an empty selection the action does nothing.
        If e.SelectedObjects.Count > 0 Then
            Dim TransactionsIn As StorageInHeader = TryCast(e.SelectedObjects(0), StorageInHeader)
            Dim ReportDataIn As ReportData
            ' TryCast yields Nothing for any other selected type, and the sub exits before Storage
            ' is read.
            If TransactionsIn Is Nothing Then Exit Sub

            ReportDataIn = TransactionsIn.Storage.ReportIn

            ' The empty branch means no preview is shown when the storage has no ReportIn
            ' assigned.
            If ReportDataIn Is Nothing Or TransactionsIn Is Nothing Then
            Else
                Dim repservcont As ReportServiceController = Me.Frame.GetController(Of ReportServiceController)()
                repservcont.ShowPreview(ReportDataIn, CriteriaOperator.Parse("DocumentNumber =?", TransactionsIn.DocumentNumber), True)
            End If
        End If
    End Sub

    Private Sub aStorageInPrint_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aStorageInPrint.Execute
        Dim objspace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim TransactionsIn As StorageInHeader = TryCast(Me.View.SelectedObjects.Item(0), StorageInHeader)
        Dim ReportDataToPreview As ReportData = Nothing
        If TransactionsIn IsNot Nothing AndAlso TransactionsIn.Storage.ReportIn IsNot Nothing Then
            ' With the second argument True, FindObject also searches objects not yet committed in
            ' this object space, so the report used belongs to the view's own object space.
            ReportDataToPreview = objspace.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", TransactionsIn.Storage.ReportIn.Oid), True)
        End If
        If ReportDataToPreview Is Nothing Or TransactionsIn Is Nothing Then
        Else
            Dim repservcont As ReportServiceController = Me.Frame.GetController(Of ReportServiceController)()
            ' The criteria navigates StorageInHeader.DocumentNumber, so the report's records must
            ' carry a StorageInHeader reference.
            repservcont.ShowPreview(ReportDataToPreview, CriteriaOperator.Parse("StorageInHeader.DocumentNumber =?", TransactionsIn.DocumentNumber), True)
        End If
    End Sub
End Class
