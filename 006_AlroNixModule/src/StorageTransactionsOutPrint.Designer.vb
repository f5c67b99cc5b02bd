<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StorageTransactionsOutPrint
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Jelenet Tervező (Windows Form) által szükséges
    Private components As System.ComponentModel.IContainer

    'MEGJEGYZÉS: Az alábbi eljárás az összetevő-tervezőhöz (Windows Form Tervező) szükséges
    'A módosításhoz használható a Windows Form tervezője.  
    'Az eszköztár módosítása tekintetében nem készítse el még a kódszerkesztőben.
    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aStorageTransactionsOutPrint = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aStorageOutRowsInRowsPrint = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aStorageTransactionsOutPrint
        '
        Me.aStorageTransactionsOutPrint.Caption = "aStorageTransactionsOutPrint"
        Me.aStorageTransactionsOutPrint.Category = "View"
        Me.aStorageTransactionsOutPrint.ConfirmationMessage = Nothing
        Me.aStorageTransactionsOutPrint.Id = "aStorageTransactionsOutPrint"
        Me.aStorageTransactionsOutPrint.ImageName = Nothing
        Me.aStorageTransactionsOutPrint.Shortcut = Nothing
        Me.aStorageTransactionsOutPrint.Tag = Nothing
        Me.aStorageTransactionsOutPrint.TargetObjectsCriteria = Nothing
        Me.aStorageTransactionsOutPrint.TargetObjectType = GetType(AlroNix.[Module].StorageOutHeader)
        Me.aStorageTransactionsOutPrint.TargetViewId = Nothing
        Me.aStorageTransactionsOutPrint.ToolTip = Nothing
        Me.aStorageTransactionsOutPrint.TypeOfView = Nothing
        '
        'aStorageOutRowsInRowsPrint
        '
        Me.aStorageOutRowsInRowsPrint.Caption = "aStorageOutRowsInRowsPrint"
        Me.aStorageOutRowsInRowsPrint.Category = "Print"
        Me.aStorageOutRowsInRowsPrint.ConfirmationMessage = Nothing
        Me.aStorageOutRowsInRowsPrint.Id = "aStorageOutRowsInRowsPrint"
        Me.aStorageOutRowsInRowsPrint.ImageName = Nothing
        Me.aStorageOutRowsInRowsPrint.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aStorageOutRowsInRowsPrint.Shortcut = Nothing
        Me.aStorageOutRowsInRowsPrint.Tag = Nothing
        Me.aStorageOutRowsInRowsPrint.TargetObjectsCriteria = Nothing
        Me.aStorageOutRowsInRowsPrint.TargetObjectType = GetType(AlroNix.[Module].StorageOutRowsInRows)
        Me.aStorageOutRowsInRowsPrint.TargetViewId = Nothing
        Me.aStorageOutRowsInRowsPrint.ToolTip = Nothing
        Me.aStorageOutRowsInRowsPrint.TypeOfView = Nothing

    End Sub

    Friend WithEvents aStorageTransactionsOutPrint As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aStorageOutRowsInRowsPrint As DevExpress.ExpressApp.Actions.SimpleAction

End Class
