' Designer half of a DevExpress XAF view controller: it holds the components container, the action
' fields and three work events, and ties the controller's lifetime to a designer container. The
' container constructor runs the parameterless constructor first and only then registers the
' controller, while Dispose releases the components before the base class cleans up. The actions
' are declared WithEvents so methods of this class can bind to their events with Handles clauses.
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Actions

Partial Public Class AssetsPCIVC
    Inherits DevExpress.ExpressApp.ViewController

    ''NOTE: The following method is required by the Component Designer
    ''It can be modified using the Component Designer.  Do not modify it
    ''using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As IContainer)
        ' MyClass.New calls this class's own parameterless constructor without virtual dispatch,
        ' so that setup finishes before the controller is added to the container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components stays Nothing when no designer components were created, so the check skips
        ' disposing it; when disposing is False only the base Dispose runs.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Being WithEvents, assigning a different action instance to any of these fields moves the
    ''' Handles bindings to the new instance.
    ''' </summary>
    Friend WithEvents aGenerateAssetsReport As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreateAssetsHandling As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewAttachments_AssetsHandling As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aPrintAssetsHandling As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aPrintAssetsHandling2 As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewLateCharges As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCreateLateCharges As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCountLateCharges As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aNoAssetsHandling As SimpleAction
    Friend WithEvents aViewCPBAssetsPCIRows_ListView As SimpleAction
    Friend WithEvents aViewCPBAssetsHandling_ListView As SimpleAction
    Friend WithEvents aViewPCIDW_AssetsPCIRows As SimpleAction
    Friend WithEvents aPCIGenerate_AssetsHandling As SimpleAction
    Friend WithEvents aAssetsHandling_CreateSendEmailQueue As SimpleAction
    Friend WithEvents aAssetsHandling_RemoveSendEmailQueue As SimpleAction
    Friend WithEvents aAssetsHandling_GroupChange As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aViewLateCharges_AssetsHandling As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aSelectCustomersFromAssetsHandlingPCI As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aPrintAssetsHandling3 As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCreateLateChargesDocument As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aRemoveLateChargesDocument As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aPrintLateChargesDocument As DevExpress.ExpressApp.Actions.SimpleAction

    Public Event InitWork As InitWorkEventHandler
    Public Event DoWork As DoWorkEventHandler
    Public Event FinalWork As FinalWorkEventHandler

    Public selection As ArrayList
    Private _ActiveForm As Boolean

End Class
