' Builds the designer half of a view controller that creates eighteen actions and sets each one's
' caption, id, image and target view or object type. All of the actions share one component
' container, so a single Dispose call releases them together.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Actions
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports System.Collections
Imports System.Data.SqlClient
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports System.Windows.Forms
Imports DevExpress.XtraReports.UI
Imports DevExpress.Xpo
Imports DevExpress.XtraReports.Parameters
Imports Newtonsoft.Json

Partial Public Class GLCardVC
    Inherits ViewController

    ''' <summary>
    ''' Every action built in InitializeComponent is created with this container, so disposing it
    ''' disposes all of them.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As IContainer)
        ' Visual Basic requires a Me.New call to be the first statement, so the controller is
        ' fully constructed before the supplied container holds it.
        Me.New()
        ' Registering with the given container means this controller is disposed when that
        ' container is.
        Container.Add(Me)
        ' Required for Windows.Forms Class Composition Designer support
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False the call comes from finalization, where managed members may
        ' already be finalized and must not be touched.
        If disposing AndAlso components IsNot Nothing Then
            ' This is skipped when components is Nothing, which is the case if InitializeComponent
            ' never ran.
            components.Dispose()
        End If
        ' This runs on both paths, so base cleanup also happens during finalization.
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aGLCardsQuery = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGLCardsPrint = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewRegistry_Cards = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewAttachments_Cards = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGLCardsChangeParam = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aGLCardsMakeConnection = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aGLCardsOpenDocument = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGLCardsDivideRows = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aViewPCIDetail_GLCard = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aPCICheckDetail_GLCard = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGLCardsQueryPCI = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewPCIDGroup_GLCrads = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewPCIDGroup_GLDetails_GLCards = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewAttachments_GLCards = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aPCICheckDetail_GLCardsRowsPCI = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGLCardsQueryABRQuery = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aGenerateOpenClosePCIRecord_GLCards = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aGenerateOpenClosePCIRecord_Storno_GLCards = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aGLCardsQuery
        '
        Me.aGLCardsQuery.Caption = "aGLCards Query"
        Me.aGLCardsQuery.ConfirmationMessage = Nothing
        Me.aGLCardsQuery.Id = "aGLCardsQuery"
        Me.aGLCardsQuery.ImageName = "stopwatch_run"
        Me.aGLCardsQuery.TargetViewId = "GLCardsHeader_DetailView"
        Me.aGLCardsQuery.ToolTip = Nothing
        '
        'aGLCardsPrint
        '
        Me.aGLCardsPrint.Caption = "Print document"
        Me.aGLCardsPrint.Category = "View"
        Me.aGLCardsPrint.ConfirmationMessage = Nothing
        Me.aGLCardsPrint.Id = "aGLCardsPrint"
        Me.aGLCardsPrint.ImageName = "Action_Printing_Print"
        Me.aGLCardsPrint.TargetViewId = "GLCardsHeader_DetailView"
        Me.aGLCardsPrint.ToolTip = Nothing
        '
        'aViewRegistry_Cards
        '
        Me.aViewRegistry_Cards.Caption = "View registry"
        Me.aViewRegistry_Cards.ConfirmationMessage = Nothing
        Me.aViewRegistry_Cards.Id = "aViewRegistry_Cards"
        Me.aViewRegistry_Cards.ImageName = "document_pinned"
        Me.aViewRegistry_Cards.TargetViewId = "GLCardsHeader_GLCardsRows_ListView"
        Me.aViewRegistry_Cards.ToolTip = Nothing
        '
        'aViewAttachments_Cards
        '
        Me.aViewAttachments_Cards.Caption = "View attachments"
        Me.aViewAttachments_Cards.ConfirmationMessage = Nothing
        Me.aViewAttachments_Cards.Id = "aViewAttachments_Cards"
        Me.aViewAttachments_Cards.ImageName = "printer_view"
        Me.aViewAttachments_Cards.TargetViewId = "GLCardsHeader_GLCardsRows_ListView"
        Me.aViewAttachments_Cards.ToolTip = Nothing
        '
        'aGLCardsChangeParam
        '
        Me.aGLCardsChangeParam.AcceptButtonCaption = Nothing
        Me.aGLCardsChangeParam.CancelButtonCaption = Nothing
        Me.aGLCardsChangeParam.Caption = "Change parameters"
        Me.aGLCardsChangeParam.ConfirmationMessage = Nothing
        Me.aGLCardsChangeParam.Id = "aGLCardsChangeParam"
        Me.aGLCardsChangeParam.ImageName = "index_preferences"
        Me.aGLCardsChangeParam.TargetViewId = "GLCardsHeader_GLCardsRows_ListView"
        Me.aGLCardsChangeParam.ToolTip = Nothing
        '
        'aGLCardsMakeConnection
        '
        Me.aGLCardsMakeConnection.AcceptButtonCaption = Nothing
        Me.aGLCardsMakeConnection.CancelButtonCaption = Nothing
        Me.aGLCardsMakeConnection.Caption = "Change parameters"
        Me.aGLCardsMakeConnection.ConfirmationMessage = Nothing
        Me.aGLCardsMakeConnection.Id = "aGLCardsMakeConnection"
        Me.aGLCardsMakeConnection.ImageName = "document_connection"
        Me.aGLCardsMakeConnection.TargetViewId = "GLCardsHeader_GLCardsRows_ListView"
        Me.aGLCardsMakeConnection.ToolTip = Nothing
        '
        'aGLCardsOpenDocument
        '
        Me.aGLCardsOpenDocument.Caption = "View document"
        Me.aGLCardsOpenDocument.ConfirmationMessage = Nothing
        Me.aGLCardsOpenDocument.Id = "aGLCardsOpenDocument"
        Me.aGLCardsOpenDocument.ImageName = "Action_Open"
        Me.aGLCardsOpenDocument.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aGLCardsOpenDocument.TargetViewId = "GLCardsHeader_GLCardsRows_ListView"
        Me.aGLCardsOpenDocument.ToolTip = Nothing
        '
        'aGLCardsDivideRows
        '
        Me.aGLCardsDivideRows.AcceptButtonCaption = Nothing
        Me.aGLCardsDivideRows.CancelButtonCaption = Nothing
        Me.aGLCardsDivideRows.Caption = "Divide rows"
        Me.aGLCardsDivideRows.ConfirmationMessage = Nothing
        Me.aGLCardsDivideRows.Id = "aGLCardsDivideRows"
        Me.aGLCardsDivideRows.ImageName = "index_preferences"
        Me.aGLCardsDivideRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aGLCardsDivideRows.TargetObjectType = GetType(AlroNix.Module.GLCardsRows)
        Me.aGLCardsDivideRows.TargetViewId = "GLCardsHeader_GLCardsRows_ListView"
        Me.aGLCardsDivideRows.ToolTip = Nothing
        '
        'aViewPCIDetail_GLCard
        '
        Me.aViewPCIDetail_GLCard.Caption = "aViewPCIDGroup"
        Me.aViewPCIDetail_GLCard.ConfirmationMessage = Nothing
        Me.aViewPCIDetail_GLCard.Id = "aViewPCIDetail_GLCard"
        Me.aViewPCIDetail_GLCard.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewPCIDetail_GLCard.TargetObjectType = GetType(AlroNix.Module.GLCardsRows)
        Me.aViewPCIDetail_GLCard.TargetViewId = Global.Microsoft.VisualBasic.ChrW(0)
        Me.aViewPCIDetail_GLCard.ToolTip = Nothing
        '
        'aPCICheckDetail_GLCard
        '
        Me.aPCICheckDetail_GLCard.Caption = "aPCICheckDetail_GLCard"
        Me.aPCICheckDetail_GLCard.Category = "RecordEdit"
        Me.aPCICheckDetail_GLCard.ConfirmationMessage = Nothing
        Me.aPCICheckDetail_GLCard.Id = "aPCICheckDetail_GLCard"
        Me.aPCICheckDetail_GLCard.TargetObjectType = GetType(AlroNix.Module.GLCardsRows)
        Me.aPCICheckDetail_GLCard.ToolTip = Nothing
        '
        'aGLCardsQueryPCI
        '
        Me.aGLCardsQueryPCI.Caption = "aGLCardsQueryPCI"
        Me.aGLCardsQueryPCI.Category = "aGLCardsQueryPCI"
        Me.aGLCardsQueryPCI.ConfirmationMessage = Nothing
        Me.aGLCardsQueryPCI.Id = "aGLCardsQueryPCI"
        Me.aGLCardsQueryPCI.TargetObjectType = GetType(AlroNix.Module.GLCardsHeader)
        Me.aGLCardsQueryPCI.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aGLCardsQueryPCI.ToolTip = Nothing
        Me.aGLCardsQueryPCI.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aViewPCIDGroup_GLCrads
        '
        Me.aViewPCIDGroup_GLCrads.Caption = "aViewPCIDGroup_GLCrads"
        Me.aViewPCIDGroup_GLCrads.ConfirmationMessage = Nothing
        Me.aViewPCIDGroup_GLCrads.Id = "aViewPCIDGroup_GLCrads"
        Me.aViewPCIDGroup_GLCrads.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewPCIDGroup_GLCrads.TargetObjectType = GetType(AlroNix.Module.GLCardsRowsPCI)
        Me.aViewPCIDGroup_GLCrads.TargetViewId = Global.Microsoft.VisualBasic.ChrW(0)
        Me.aViewPCIDGroup_GLCrads.ToolTip = Nothing
        '
        'aViewPCIDGroup_GLDetails_GLCards
        '
        Me.aViewPCIDGroup_GLDetails_GLCards.Caption = "aViewPCIDGroup_GLDetails_GLCards"
        Me.aViewPCIDGroup_GLDetails_GLCards.ConfirmationMessage = Nothing
        Me.aViewPCIDGroup_GLDetails_GLCards.Id = "aViewPCIDGroup_GLDetails_GLCards"
        Me.aViewPCIDGroup_GLDetails_GLCards.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewPCIDGroup_GLDetails_GLCards.TargetObjectType = GetType(AlroNix.Module.GLCardsRowsPCI)
        Me.aViewPCIDGroup_GLDetails_GLCards.TargetViewId = Global.Microsoft.VisualBasic.ChrW(0)
        Me.aViewPCIDGroup_GLDetails_GLCards.ToolTip = Nothing
        '
        'aViewAttachments_GLCards
        '
        Me.aViewAttachments_GLCards.Caption = "aViewAttachments_GLCards"
        Me.aViewAttachments_GLCards.ConfirmationMessage = Nothing
        Me.aViewAttachments_GLCards.Id = "aViewAttachments_GLCards"
        Me.aViewAttachments_GLCards.ImageName = "printer_view"
        Me.aViewAttachments_GLCards.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewAttachments_GLCards.TargetObjectType = GetType(AlroNix.Module.GLCardsRowsPCI)
        Me.aViewAttachments_GLCards.TargetViewId = Global.Microsoft.VisualBasic.ChrW(0)
        Me.aViewAttachments_GLCards.ToolTip = Nothing
        '
        'aPCICheckDetail_GLCardsRowsPCI
        '
        Me.aPCICheckDetail_GLCardsRowsPCI.Caption = "aPCICheckDetail_GLCardsRowsPCI"
        Me.aPCICheckDetail_GLCardsRowsPCI.Category = "RecordEdit"
        Me.aPCICheckDetail_GLCardsRowsPCI.ConfirmationMessage = Nothing
        Me.aPCICheckDetail_GLCardsRowsPCI.Id = "aPCICheckDetail_GLCardsRowsPCI"
        Me.aPCICheckDetail_GLCardsRowsPCI.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aPCICheckDetail_GLCardsRowsPCI.TargetObjectType = GetType(AlroNix.Module.GLCardsRowsPCI)
        Me.aPCICheckDetail_GLCardsRowsPCI.ToolTip = Nothing
        '
        'aGLCardsQueryABRQuery
        '
        Me.aGLCardsQueryABRQuery.Caption = "aGLCardsQueryABRQuery"
        Me.aGLCardsQueryABRQuery.Category = "aGLCardsQueryABRQuery"
        Me.aGLCardsQueryABRQuery.ConfirmationMessage = Nothing
        Me.aGLCardsQueryABRQuery.Id = "aGLCardsQueryABRQuery"
        Me.aGLCardsQueryABRQuery.TargetObjectType = GetType(AlroNix.Module.GLCardsHeader)
        Me.aGLCardsQueryABRQuery.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aGLCardsQueryABRQuery.ToolTip = Nothing
        Me.aGLCardsQueryABRQuery.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aGenerateOpenClosePCIRecord_GLCards
        '
        Me.aGenerateOpenClosePCIRecord_GLCards.AcceptButtonCaption = Nothing
        Me.aGenerateOpenClosePCIRecord_GLCards.CancelButtonCaption = Nothing
        Me.aGenerateOpenClosePCIRecord_GLCards.Caption = "aGenerateOpenClosePCIRecord_GLCards"
        Me.aGenerateOpenClosePCIRecord_GLCards.ConfirmationMessage = Nothing
        Me.aGenerateOpenClosePCIRecord_GLCards.Id = "aGenerateOpenClosePCIRecord_GLCards"
        Me.aGenerateOpenClosePCIRecord_GLCards.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aGenerateOpenClosePCIRecord_GLCards.TargetObjectType = GetType(AlroNix.Module.GLCardsRowsPCI)
        Me.aGenerateOpenClosePCIRecord_GLCards.ToolTip = Nothing
        '
        'aGenerateOpenClosePCIRecord_Storno_GLCards
        '
        Me.aGenerateOpenClosePCIRecord_Storno_GLCards.AcceptButtonCaption = Nothing
        Me.aGenerateOpenClosePCIRecord_Storno_GLCards.CancelButtonCaption = Nothing
        Me.aGenerateOpenClosePCIRecord_Storno_GLCards.Caption = "aGenerateOpenClosePCIRecord_Storno_GLCards"
        Me.aGenerateOpenClosePCIRecord_Storno_GLCards.ConfirmationMessage = Nothing
        Me.aGenerateOpenClosePCIRecord_Storno_GLCards.Id = "aGenerateOpenClosePCIRecord_Storno_GLCards"
        Me.aGenerateOpenClosePCIRecord_Storno_GLCards.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireMultipleObjects
        Me.aGenerateOpenClosePCIRecord_Storno_GLCards.TargetObjectType = GetType(AlroNix.Module.GLCardsRowsPCI)
        Me.aGenerateOpenClosePCIRecord_Storno_GLCards.ToolTip = Nothing

    End Sub
    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these actions' events, and assigning a new action to
    ''' a field moves those handlers to it.
    ''' </summary>
    Friend WithEvents aGLCardsQuery As SimpleAction
    Friend WithEvents aGLCardsPrint As SimpleAction
    Friend WithEvents aViewRegistry_Cards As SimpleAction
    Friend WithEvents aViewAttachments_Cards As SimpleAction
    Friend WithEvents aGLCardsChangeParam As PopupWindowShowAction
    ''' <summary>
    ''' It shares the caption "Change parameters" with aGLCardsChangeParam, so only its Id and image
    ''' tell the two apart.
    ''' </summary>
    Friend WithEvents aGLCardsMakeConnection As PopupWindowShowAction
    Friend WithEvents aGLCardsOpenDocument As SimpleAction
    ''' <summary>
    ''' This popup action is enabled only when exactly one GLCardsRows object is selected in the
    ''' rows list view.
    ''' </summary>
    Friend WithEvents aGLCardsDivideRows As PopupWindowShowAction
    Friend WithEvents aViewPCIDetail_GLCard As SimpleAction
    Friend WithEvents aPCICheckDetail_GLCard As SimpleAction
    ''' <summary>
    ''' It targets GLCardsHeader detail views by object type and view type rather than by a fixed
    ''' view id, as aGLCardsQueryABRQuery also does.
    ''' </summary>
    Friend WithEvents aGLCardsQueryPCI As SimpleAction
    Friend WithEvents aViewPCIDGroup_GLCrads As SimpleAction
    Friend WithEvents aViewPCIDGroup_GLDetails_GLCards As SimpleAction
    Friend WithEvents aViewAttachments_GLCards As SimpleAction
    ''' <summary>
    ''' It needs one or more selected GLCardsRowsPCI objects, unlike the single-selection PCI
    ''' actions above it.
    ''' </summary>
    Friend WithEvents aPCICheckDetail_GLCardsRowsPCI As SimpleAction
    Friend WithEvents aGLCardsQueryABRQuery As SimpleAction
    ''' <summary>
    ''' Both generate popups act on a selection of one or more GLCardsRowsPCI objects.
    ''' </summary>
    Friend WithEvents aGenerateOpenClosePCIRecord_GLCards As PopupWindowShowAction
    Friend WithEvents aGenerateOpenClosePCIRecord_Storno_GLCards As PopupWindowShowAction
    Public Event DoWork As DoWorkEventHandler
    Public Event InitWork As InitWorkEventHandler
    Public Event FinalWork As FinalWorkEventHandler
    Private appearanceController As AppearanceController
End Class
