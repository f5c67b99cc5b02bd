<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StorageTransactionsInPrint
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
        Me.aStorageTransactionsInPrint = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aStorageInPrint = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aStorageTransactionsInPrint
        '
        Me.aStorageTransactionsInPrint.Caption = "aStorageTransactionsInPrint"
        Me.aStorageTransactionsInPrint.Category = "View"
        Me.aStorageTransactionsInPrint.ConfirmationMessage = Nothing
        Me.aStorageTransactionsInPrint.Id = "aStorageTransactionsInPrint"
        Me.aStorageTransactionsInPrint.ImageName = Nothing
        Me.aStorageTransactionsInPrint.Shortcut = Nothing
        Me.aStorageTransactionsInPrint.Tag = Nothing
        Me.aStorageTransactionsInPrint.TargetObjectsCriteria = Nothing
        Me.aStorageTransactionsInPrint.TargetObjectType = GetType(AlroNix.[Module].StorageInHeader)
        Me.aStorageTransactionsInPrint.TargetViewId = Nothing
        Me.aStorageTransactionsInPrint.ToolTip = Nothing
        Me.aStorageTransactionsInPrint.TypeOfView = Nothing
        '
        'aStorageInPrint
        '
        Me.aStorageInPrint.Caption = "aStorage In Print"
        Me.aStorageInPrint.ConfirmationMessage = Nothing
        Me.aStorageInPrint.Id = "aStorageInPrint"
        Me.aStorageInPrint.ImageName = "Action_Printing_Print"
        Me.aStorageInPrint.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aStorageInPrint.Shortcut = Nothing
        Me.aStorageInPrint.Tag = Nothing
        Me.aStorageInPrint.TargetObjectsCriteria = Nothing
        Me.aStorageInPrint.TargetObjectType = GetType(AlroNix.[Module].StorageInHeader)
        Me.aStorageInPrint.TargetViewId = Nothing
        Me.aStorageInPrint.ToolTip = Nothing
        Me.aStorageInPrint.TypeOfView = Nothing

    End Sub

    Friend WithEvents aStorageTransactionsInPrint As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aStorageInPrint As DevExpress.ExpressApp.Actions.SimpleAction

End Class
