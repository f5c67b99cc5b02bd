' Runs the XAF screens for mixed general-ledger documents (GLMixed) and their rows (GLRows)
' through one view controller. OnActivated reads View.Id and switches the standard New, Delete,
' Clone, Save and Link controllers and this controller's own actions on or off, and OnDeactivated
' switches the standard ones back on under the same key. In the detail view the user fills the
' header's row_ entry fields and moves them into a GLRows row (aToTable), pulls a row back into
' them (aBackToRowEdit) or deletes it (aToTableD). Finalizing numbers and locks the document and
' then calls GLFunctions.ReconfigurePCI for its partner rows. Row deletion in the rate-difference
' list passes the deleted rows from the Executing handler to the Executed handler through the
' reconfigure field.
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports System.ComponentModel
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.Data.Filtering

''' <summary>
''' Only one GLMixedVC is expected per frame; OnActivated reaches its actions through
''' Frame.GetController(Of GLMixedVC) rather than through Me.
''' </summary>
Public Class GLMixedVC
    Inherits ViewController

    ''' <summary>
    ''' Owns every SimpleAction created in InitializeComponent, so disposing it in Dispose disposes
    ''' the actions as well.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Each action below is created in InitializeComponent and bound to its Execute handler through
    ''' WithEvents and Handles, so renaming a field also means changing its Handles clause.
    ''' </summary>
    Friend WithEvents aToTable_GLMixed As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aMakeEditable_GLMixed As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aStorno_GLMixed As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFinal_GLMixed As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aFinalAndNew_GLMixed As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aToTableD_GLMixed As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aBackToRowEdit_GLMixed As DevExpress.ExpressApp.Actions.SimpleAction
    ''' <summary>
    ''' These three row actions have GLRows rows as their selected object and are limited by a
    ''' criteria on GLHeader.GLDocumentType; OnActivated switches them on only in the
    ''' rate-difference row lists.
    ''' </summary>
    Friend WithEvents aViewPCIDW_RateDiff As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewAttachments_RateDiff_GLRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aViewRegistry_RateDiff_GLRows As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCloneGLMixed As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aSetDateGLMixed As DevExpress.ExpressApp.Actions.SimpleAction
    ''' <summary>
    ''' Scratch list for aToTableD_GLMixed, cleared and refilled on each run with the rows that
    ''' share one GLRowsGUID.
    ''' </summary>
    Protected selection As New ArrayList
    ''' <summary>
    ''' Filled by Delete_Executing just before the standard delete runs and read by Delete_Executed
    ''' after it, so the two handlers must stay subscribed as a pair.
    ''' </summary>
    Protected reconfigure As New ArrayList

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' MyClass.New calls this class's parameterless constructor, so the actions exist and are
        ' registered before the controller joins the container.
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components is Nothing until InitializeComponent has run, so the check keeps Dispose from
        ' failing on a partly built controller.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aStorno_GLMixed = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewPCIDW_RateDiff = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewAttachments_RateDiff_GLRows = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aViewRegistry_RateDiff_GLRows = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTableD_GLMixed = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aBackToRowEdit_GLMixed = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aMakeEditable_GLMixed = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aToTable_GLMixed = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aFinal_GLMixed = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aFinalAndNew_GLMixed = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCloneGLMixed = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aSetDateGLMixed = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aStorno_GLMixed
        '
        Me.aStorno_GLMixed.Caption = "aStorno_GLMixed"
        Me.aStorno_GLMixed.Category = "RecordEdit"
        Me.aStorno_GLMixed.ConfirmationMessage = "Do you want to execute command ?"
        Me.aStorno_GLMixed.Id = "aStorno_GLMixed"
        Me.aStorno_GLMixed.ImageName = Nothing
        Me.aStorno_GLMixed.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aStorno_GLMixed.Shortcut = Nothing
        Me.aStorno_GLMixed.Tag = Nothing
        Me.aStorno_GLMixed.TargetObjectsCriteria = Nothing
        Me.aStorno_GLMixed.TargetObjectType = GetType(GLMixed)
        Me.aStorno_GLMixed.TargetViewId = Nothing
        Me.aStorno_GLMixed.ToolTip = Nothing
        Me.aStorno_GLMixed.TypeOfView = GetType(DevExpress.ExpressApp.View)
        '
        'aViewPCIDW_RateDiff
        '
        Me.aViewPCIDW_RateDiff.Caption = "View detail"
        Me.aViewPCIDW_RateDiff.Category = "View"
        Me.aViewPCIDW_RateDiff.ConfirmationMessage = Nothing
        Me.aViewPCIDW_RateDiff.Id = "aViewPCIDW_RateDiff"
        Me.aViewPCIDW_RateDiff.ImageName = Nothing
        Me.aViewPCIDW_RateDiff.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewPCIDW_RateDiff.Shortcut = Nothing
        Me.aViewPCIDW_RateDiff.Tag = Nothing
        Me.aViewPCIDW_RateDiff.TargetObjectsCriteria = "GLHeader.GLDocumentType=5"
        Me.aViewPCIDW_RateDiff.TargetViewId = ""
        Me.aViewPCIDW_RateDiff.ToolTip = Nothing
        Me.aViewPCIDW_RateDiff.TypeOfView = Nothing
        '
        'aViewAttachments_RateDiff_GLRows
        '
        Me.aViewAttachments_RateDiff_GLRows.Caption = "aViewAttachments_RateDiff_GLRows"
        Me.aViewAttachments_RateDiff_GLRows.ConfirmationMessage = Nothing
        Me.aViewAttachments_RateDiff_GLRows.Id = "aViewAttachments_RateDiff_GLRows"
        Me.aViewAttachments_RateDiff_GLRows.ImageName = "printer_view"
        Me.aViewAttachments_RateDiff_GLRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewAttachments_RateDiff_GLRows.Shortcut = Nothing
        Me.aViewAttachments_RateDiff_GLRows.Tag = Nothing
        Me.aViewAttachments_RateDiff_GLRows.TargetObjectsCriteria = "GLHeader.GLDocumentType=5"
        Me.aViewAttachments_RateDiff_GLRows.TargetViewId = ""
        Me.aViewAttachments_RateDiff_GLRows.ToolTip = Nothing
        Me.aViewAttachments_RateDiff_GLRows.TypeOfView = Nothing
        '
        'aViewRegistry_RateDiff_GLRows
        '
        Me.aViewRegistry_RateDiff_GLRows.Caption = "aViewRegistry_RateDiff_GLRows"
        Me.aViewRegistry_RateDiff_GLRows.ConfirmationMessage = Nothing
        Me.aViewRegistry_RateDiff_GLRows.Id = "aViewRegistry_RateDiff_GLRows"
        Me.aViewRegistry_RateDiff_GLRows.ImageName = "document_pinned"
        Me.aViewRegistry_RateDiff_GLRows.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aViewRegistry_RateDiff_GLRows.Shortcut = Nothing
        Me.aViewRegistry_RateDiff_GLRows.Tag = Nothing
        Me.aViewRegistry_RateDiff_GLRows.TargetObjectsCriteria = "GLHeader.GLDocumentType=5"
        Me.aViewRegistry_RateDiff_GLRows.TargetViewId = ""
        Me.aViewRegistry_RateDiff_GLRows.ToolTip = Nothing
        Me.aViewRegistry_RateDiff_GLRows.TypeOfView = Nothing
        '
        'aToTableD_GLMixed
        '
        Me.aToTableD_GLMixed.Caption = "Delete row"
        Me.aToTableD_GLMixed.Category = "aToTable_GLMixed"
        Me.aToTableD_GLMixed.ConfirmationMessage = Nothing
        Me.aToTableD_GLMixed.Id = "aToTableD_GLMixed"
        Me.aToTableD_GLMixed.ImageName = Nothing
        Me.aToTableD_GLMixed.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aToTableD_GLMixed.Shortcut = Nothing
        Me.aToTableD_GLMixed.Tag = Nothing
        Me.aToTableD_GLMixed.TargetObjectsCriteria = Nothing
        Me.aToTableD_GLMixed.TargetObjectType = GetType(GLMixed)
        Me.aToTableD_GLMixed.TargetViewId = ""
        Me.aToTableD_GLMixed.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aToTableD_GLMixed.ToolTip = Nothing
        Me.aToTableD_GLMixed.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aBackToRowEdit_GLMixed
        '
        Me.aBackToRowEdit_GLMixed.Caption = "Edit row"
        Me.aBackToRowEdit_GLMixed.Category = "aToTable_GLMixed"
        Me.aBackToRowEdit_GLMixed.ConfirmationMessage = Nothing
        Me.aBackToRowEdit_GLMixed.Id = "aBackToRowEdit_GLMixed"
        Me.aBackToRowEdit_GLMixed.ImageName = Nothing
        Me.aBackToRowEdit_GLMixed.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aBackToRowEdit_GLMixed.Shortcut = Nothing
        Me.aBackToRowEdit_GLMixed.Tag = Nothing
        Me.aBackToRowEdit_GLMixed.TargetObjectsCriteria = Nothing
        Me.aBackToRowEdit_GLMixed.TargetObjectType = GetType(GLMixed)
        Me.aBackToRowEdit_GLMixed.TargetViewId = ""
        Me.aBackToRowEdit_GLMixed.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aBackToRowEdit_GLMixed.ToolTip = Nothing
        Me.aBackToRowEdit_GLMixed.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aMakeEditable_GLMixed
        '
        Me.aMakeEditable_GLMixed.Caption = "aMakeEditable_GLMixed"
        Me.aMakeEditable_GLMixed.Category = "RecordEdit"
        Me.aMakeEditable_GLMixed.ConfirmationMessage = "Do you want to execute command ?"
        Me.aMakeEditable_GLMixed.Id = "aMakeEditable_GLMixed"
        Me.aMakeEditable_GLMixed.ImageName = "Images.replace2.png"
        Me.aMakeEditable_GLMixed.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aMakeEditable_GLMixed.Shortcut = Nothing
        Me.aMakeEditable_GLMixed.Tag = Nothing
        Me.aMakeEditable_GLMixed.TargetObjectsCriteria = Nothing
        Me.aMakeEditable_GLMixed.TargetObjectType = GetType(GLMixed)
        Me.aMakeEditable_GLMixed.TargetViewId = Nothing
        Me.aMakeEditable_GLMixed.ToolTip = Nothing
        Me.aMakeEditable_GLMixed.TypeOfView = Nothing
        '
        'aToTable_GLMixed
        '
        Me.aToTable_GLMixed.Caption = "aToTable"
        Me.aToTable_GLMixed.Category = "aToTable_GLMixed"
        Me.aToTable_GLMixed.ConfirmationMessage = Nothing
        Me.aToTable_GLMixed.Id = "aToTable_GLMixed"
        Me.aToTable_GLMixed.ImageName = Nothing
        Me.aToTable_GLMixed.Shortcut = Nothing
        Me.aToTable_GLMixed.Tag = Nothing
        Me.aToTable_GLMixed.TargetObjectsCriteria = Nothing
        Me.aToTable_GLMixed.TargetObjectType = GetType(GLMixed)
        Me.aToTable_GLMixed.TargetViewId = ""
        Me.aToTable_GLMixed.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aToTable_GLMixed.ToolTip = Nothing
        Me.aToTable_GLMixed.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aFinal_GLMixed
        '
        Me.aFinal_GLMixed.Caption = "aFinal_GLMixed"
        Me.aFinal_GLMixed.ConfirmationMessage = Nothing
        Me.aFinal_GLMixed.Id = "aFinal_GLMixed"
        Me.aFinal_GLMixed.ImageName = "MenuBar_SaveAndClose"
        Me.aFinal_GLMixed.Shortcut = Nothing
        Me.aFinal_GLMixed.Tag = Nothing
        Me.aFinal_GLMixed.TargetObjectsCriteria = Nothing
        Me.aFinal_GLMixed.TargetObjectType = GetType(GLMixed)
        Me.aFinal_GLMixed.TargetViewId = Nothing
        Me.aFinal_GLMixed.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aFinal_GLMixed.ToolTip = Nothing
        Me.aFinal_GLMixed.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aFinalAndNew_GLMixed
        '
        Me.aFinalAndNew_GLMixed.Caption = "aFinalAndNew_GLMixed"
        Me.aFinalAndNew_GLMixed.ConfirmationMessage = Nothing
        Me.aFinalAndNew_GLMixed.Id = "aFinalAndNew_GLMixed"
        Me.aFinalAndNew_GLMixed.ImageName = "MenuBar_SaveAndNew"
        Me.aFinalAndNew_GLMixed.Shortcut = Nothing
        Me.aFinalAndNew_GLMixed.Tag = Nothing
        Me.aFinalAndNew_GLMixed.TargetObjectsCriteria = Nothing
        Me.aFinalAndNew_GLMixed.TargetObjectType = GetType(GLMixed)
        Me.aFinalAndNew_GLMixed.TargetViewId = Nothing
        Me.aFinalAndNew_GLMixed.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aFinalAndNew_GLMixed.ToolTip = Nothing
        Me.aFinalAndNew_GLMixed.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
        '
        'aCloneGLMixed
        '
        Me.aCloneGLMixed.Caption = "aCloneGLMixed"
        Me.aCloneGLMixed.Category = "ObjectsCreation"
        Me.aCloneGLMixed.ConfirmationMessage = Nothing
        Me.aCloneGLMixed.Id = "aCloneGLMixed"
        Me.aCloneGLMixed.ImageName = Nothing
        Me.aCloneGLMixed.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject
        Me.aCloneGLMixed.Shortcut = Nothing
        Me.aCloneGLMixed.Tag = Nothing
        Me.aCloneGLMixed.TargetObjectsCriteria = Nothing
        Me.aCloneGLMixed.TargetObjectType = GetType(GLMixed)
        Me.aCloneGLMixed.TargetViewId = Nothing
        Me.aCloneGLMixed.ToolTip = Nothing
        Me.aCloneGLMixed.TypeOfView = Nothing
        '
        'aSetDateGLMixed
        '
        Me.aSetDateGLMixed.Caption = "aSet Date GLMixed"
        Me.aSetDateGLMixed.ConfirmationMessage = Nothing
        Me.aSetDateGLMixed.Id = "aSetDateGLMixed"
        Me.aSetDateGLMixed.ImageName = Nothing
        Me.aSetDateGLMixed.Shortcut = Nothing
        Me.aSetDateGLMixed.Tag = Nothing
        Me.aSetDateGLMixed.TargetObjectsCriteria = Nothing
        Me.aSetDateGLMixed.TargetObjectType = GetType(GLMixed)
        Me.aSetDateGLMixed.TargetViewId = Nothing
        Me.aSetDateGLMixed.TargetViewType = DevExpress.ExpressApp.ViewType.DetailView
        Me.aSetDateGLMixed.ToolTip = Nothing
        Me.aSetDateGLMixed.TypeOfView = GetType(DevExpress.ExpressApp.DetailView)
    End Sub

    Public Sub New()
        InitializeComponent()
        ' RegisterActions must come after InitializeComponent, because it hands XAF the actions
        ' that InitializeComponent put into components.
        RegisterActions(components)

        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        Frame.GetController(Of GLMixedVC).aViewPCIDW_RateDiff.Active.SetItemValue("", False)
        ' Like the line above, this starts the clone action and the rate-difference row actions
        ' switched off in every view; the branches below switch back on only the ones their view
        ' needs. Active is a BoolList, so an action stays hidden while any of its keys is False.
        Frame.GetController(Of GLMixedVC).aViewAttachments_RateDiff_GLRows.Active.SetItemValue("", False)
        Frame.GetController(Of GLMixedVC).aViewRegistry_RateDiff_GLRows.Active.SetItemValue("", False)
        Frame.GetController(Of GLMixedVC).aCloneGLMixed.Active.SetItemValue("", False)
        ' The detail view reads the flags of the first selected object directly and expects it to
        ' be a GLMixed.
        If View.Id = "GLMixed_DetailView" Then
            Dim GLMixed1 As GLMixed = TryCast(View.SelectedObjects(0), GLMixed)
            Dim aControllerC = Frame.GetController(Of CloneObjectViewController)()
            aControllerC.Active.SetItemValue("", False)
            ' A document that is not editable loses Save/Cancel through ModificationsController.
            ' Delete is also switched off unless the current user is SysAdmin, whose empty branch
            ' leaves DeleteObjectsViewController untouched.
            If GLMixed1.IsEditable = False Then
                Dim aControllerM = Frame.GetController(Of ModificationsController)()
                aControllerM.Active.SetItemValue("", False)
                If SecuritySystem.CurrentUserName = "SysAdmin" Then

                Else
                    Dim aController = Frame.GetController(Of DeleteObjectsViewController)()
                    aController.Active.SetItemValue("", False)
                End If

            End If
            ' A storno-flagged document is locked the same way, whatever its IsEditable value.
            If GLMixed1.IsStorno = True Then
                Dim aControllerM = Frame.GetController(Of ModificationsController)()
                aControllerM.Active.SetItemValue("", False)
                If SecuritySystem.CurrentUserName = "SysAdmin" Then

                Else
                    Dim aController = Frame.GetController(Of DeleteObjectsViewController)()
                    aController.Active.SetItemValue("", False)
                End If
            End If
            ' Rate-difference documents also lose New. The second Clone switch-off uses the same
            ' "" key as the first one, so it leaves the state unchanged.
            If GLMixed1.GLDocumentType = eGLDocumentType.eGLRateDiff Then
                Dim aControllerN = Frame.GetController(Of NewObjectViewController)()
                aControllerN.Active.SetItemValue("", False)
                Dim aControllerM = Frame.GetController(Of ModificationsController)()
                aControllerM.Active.SetItemValue("", False)
                If SecuritySystem.CurrentUserName = "SysAdmin" Then

                Else
                    Dim aController = Frame.GetController(Of DeleteObjectsViewController)()
                    aController.Active.SetItemValue("", False)
                End If
                Dim aControllerC2 = Frame.GetController(Of CloneObjectViewController)()
                aControllerC2.Active.SetItemValue("", False)
            End If
        End If
        ' In the plain list the standard New and Clone are replaced by this controller's own
        ' aCloneGLMixed, which copies the rows as well as the header.
        If View.Id = "GLMixed_ListView" Then
            Dim aControllerN = Frame.GetController(Of NewObjectViewController)()
            aControllerN.Active.SetItemValue("", False)
            Dim aControllerC = Frame.GetController(Of CloneObjectViewController)()
            aControllerC.Active.SetItemValue("", False)
            Frame.GetController(Of GLMixedVC).aCloneGLMixed.Active.SetItemValue("", True)
        End If
        ' The editable list only gains aCloneGLMixed; the standard New and Clone keep whatever
        ' state they had.
        If View.Id = "GLMixed_ListView_Editable" Then
            Frame.GetController(Of GLMixedVC).aCloneGLMixed.Active.SetItemValue("", True)
        End If

        ' The pattern contains no wildcard characters, so Like matches only this one view id here.
        If View.Id Like "GLHeader_GLRows_ListView_Mixed" Then
            Dim aController = Frame.GetController(Of LinkUnlinkController)()
            aController.Active.SetItemValue("", False)
            Dim aControllerN = Frame.GetController(Of NewObjectViewController)()
            aControllerN.Active.SetItemValue("", False)
            Dim aControllerD = Frame.GetController(Of DeleteObjectsViewController)()
            aControllerD.Active.SetItemValue("", False)
            ' The action is switched on for the whole list, but its target criteria still hide it
            ' for rows whose header has a different document type.
            Frame.GetController(Of GLMixedVC).aViewPCIDW_RateDiff.Active.SetItemValue("", True)

            ' With ListViewProcessCurrentObjectController off, opening a row (double-click or
            ' Enter) does nothing, so the rows are only read here.
            Dim aControllerN2 = Frame.GetController(Of ListViewProcessCurrentObjectController)()
            aControllerN2.Active.SetItemValue("", False)
            Dim aControllerC = Frame.GetController(Of CloneObjectViewController)()
            aControllerC.Active.SetItemValue("", False)

            ' The casts expect this list to be a nested property collection. The handler then
            ' reacts each time the owning GLMixed changes.
            Dim lv As ListView = CType(View, ListView)
            Dim cs As PropertyCollectionSource = CType(lv.CollectionSource, PropertyCollectionSource)
            AddHandler cs.MasterObjectChanged, AddressOf cs_MasterObjectChanged

        End If
        ' Delete is switched on here explicitly, because a detail-view branch may have switched it
        ' off under the same key. The Executing/Executed handlers let link cleanup and
        ' reconfiguration run around the standard delete.
        If View.Id = "GLRows_ListView_RateDiff" Then
            Dim aController = Frame.GetController(Of DeleteObjectsViewController)()
            aController.Active.SetItemValue("", True)
            Frame.GetController(Of GLMixedVC).aViewPCIDW_RateDiff.Active.SetItemValue("", True)
            Frame.GetController(Of GLMixedVC).aViewAttachments_RateDiff_GLRows.Active.SetItemValue("", True)
            Frame.GetController(Of GLMixedVC).aViewRegistry_RateDiff_GLRows.Active.SetItemValue("", True)
            AddHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf Delete_Executing
            AddHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executed, AddressOf Delete_Executed
        End If
        If View.Id = "GLMixed_DetailView_Dividend" Then
            Dim aController = Frame.GetController(Of LinkUnlinkController)()
            aController.Active.SetItemValue("", False)
            Dim aControllerN = Frame.GetController(Of NewObjectViewController)()
            aControllerN.Active.SetItemValue("", False)
            Dim aControllerD = Frame.GetController(Of DeleteObjectsViewController)()
            aControllerD.Active.SetItemValue("", False)
            Dim aControllerC = Frame.GetController(Of CloneObjectViewController)()
            aControllerC.Active.SetItemValue("", False)

            Frame.GetController(Of GLMixedVC).aStorno_GLMixed.Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAndNewAction.Active.SetItemValue("", False)
            Frame.GetController(Of ModificationsController).SaveAndCloseAction.Active.SetItemValue("", False)
            Frame.GetController(Of GLMixedVC).aFinalAndNew_GLMixed.Active.SetItemValue("", False)

            ' The dividend view is expected to sit in a NestedFrame whose parent view has a
            ' GLOpenCloseHeader selected. Its GLMixed_AfterDividend is brought into this view's
            ' object space with GetObject before it becomes the current object.
            Dim ch As GLOpenCloseHeader = TryCast(TryCast(Frame, NestedFrame).ViewItem.View.SelectedObjects.Item(0), GLOpenCloseHeader)
            View.CurrentObject = View.ObjectSpace.GetObject(ch.GLMixed_AfterDividend)

        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
        ' The standard controllers switched off in OnActivated are switched back on under the same
        ' key. Other views shown in this frame then get them again.
        Dim aControllerC = Frame.GetController(Of CloneObjectViewController)()
        aControllerC.Active.SetItemValue("", True)
        Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
        Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
        Frame.GetController(Of ModificationsController)().Active.SetItemValue("", True)
        Frame.GetController(Of ModificationsController)().SaveAndNewAction.Active.SetItemValue("", True)
        Frame.GetController(Of ModificationsController)().SaveAndCloseAction.Active.SetItemValue("", True)
        Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
        Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", True)

        ' The handlers are removed under the same View.Id test that added them, so each activation
        ' subscribes them exactly once.
        If View.Id = "GLRows_ListView_RateDiff" Then
            RemoveHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf Delete_Executing
            RemoveHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executed, AddressOf Delete_Executed
        End If
    End Sub


    ''' <summary>
    ''' Only switches aToTable_GLMixed off when the new master GLMixed is not editable. A master
    ''' that is editable or not a GLMixed leaves the action's state unchanged.
    ''' </summary>
    Private Sub cs_MasterObjectChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim listSource As PropertyCollectionSource = CType(sender, PropertyCollectionSource)
        Dim ch As GLMixed = TryCast(listSource.MasterObject, GLMixed)
        If ch IsNot Nothing Then
            If ch.IsEditable = False Then
                Frame.GetController(Of GLMixedVC).aToTable_GLMixed.Active.SetItemValue("", False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets IsEditable and commits in the view's own object space first. When it is started from a
    ''' list, the same document is then fetched by Oid into a new object space and opened as a root
    ''' GLMixed_DetailView.
    ''' </summary>
    Private Sub aMakeEditable_GLMixed_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aMakeEditable_GLMixed.Execute
        Dim ch As GLMixed = TryCast(View.SelectedObjects(0), GLMixed)
        Dim os1 As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        If ch IsNot Nothing Then
            ch.IsEditable = True
            os1.CommitChanges()
            If TypeOf View Is ListView Then
                Dim os2 As XPObjectSpace = Application.CreateObjectSpace
                e.ShowViewParameters.CreatedView = Application.CreateDetailView(os2, "GLMixed_DetailView", True, os2.GetObjectByKey(Of GLMixed)(ch.Oid))
            End If

        End If
    End Sub
    ''' <summary>
    ''' Finalizes the shown document, then creates an empty GLMixed in a fresh object space. It
    ''' opens it in a detail view with the same model id, replacing the current one
    ''' (TargetWindow.Current).
    ''' </summary>
    Private Sub aFinalAndNew_GLMixed_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aFinalAndNew_GLMixed.Execute
        GLMixed_Final(e)
        Dim os2 As XPObjectSpace = Application.CreateObjectSpace
        Dim newModulGT As GLMixed = os2.CreateObject(Of GLMixed)()
        e.ShowViewParameters.CreatedView = Application.CreateDetailView(os2, TryCast(View.Model, IModelDetailView).Id, True, newModulGT)
        e.ShowViewParameters.TargetWindow = TargetWindow.Current

    End Sub
    ''' <summary>
    ''' Finalizes each selected document in order. A document with no rows throws, which stops the
    ''' loop, and documents handled before it stay committed.
    ''' </summary>
    Private Sub GLMixed_Final(ByVal e As SimpleActionExecuteEventArgs)
        Dim os1 As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim GLRows1 As GLRows = Nothing
        If View.SelectedObjects.Count > 0 Then
            Dim ch As GLMixed = TryCast(e.SelectedObjects(0), GLMixed)
            For Each ch In e.SelectedObjects
                If ch.GLRows.Count <= 0 Then Throw New Exception("*Nincs rögzített sor !")
                ' The number generator is looked up by the document's CustomersFrom. If none is
                ' found, DocumentNumber stays as it is; otherwise a new number is drawn only when
                ' the field is Nothing or empty, so an existing number is kept.
                Dim PrefixNumber1 As GLMixedNG = os1.FindObject(Of GLMixedNG)(CriteriaOperator.Parse("CustomersFrom=?", ch.CustomersFrom), True)
                If PrefixNumber1 IsNot Nothing Then
                    If ch.DocumentNumber Is Nothing Then
                        ch.DocumentNumber = CStr(PrefixNumber1.NumberGenerator.GetNewNumber(PrefixNumber1.NumberGenerator, "", ""))
                    End If
                    If ch.DocumentNumber = "" Then
                        ch.DocumentNumber = CStr(PrefixNumber1.NumberGenerator.GetNewNumber(PrefixNumber1.NumberGenerator, "", ""))
                    End If
                End If
                ch.IsEditable = False
                ' The commit comes before the loop because each ReconfigurePCI call below gets a
                ' new UnitOfWork on the data layer, which reads stored data rather than this
                ' object space's pending changes.
                os1.CommitChanges()
                For Each GLRows1 In ch.GLRows
                    ' Rows with PartnerType eNotSet are skipped; every other row passes its
                    ' CustomersFrom, customer, partner type and ConnectInfo to ReconfigurePCI.
                    If GLRows1.PartnerType = ePartnerType.eNotSet Then
                    Else
                        Using uow1 As New UnitOfWork(os1.Session.DataLayer)
                            GLFunctions.ReconfigurePCI(uow1, GLRows1.GLHeader.CustomersFrom, GLRows1.Customer, GLRows1.PartnerType, GLRows1.ConnectInfo)
                        End Using
                    End If
                Next
            Next

            os1.CommitChanges()
        End If

    End Sub
    ''' <summary>
    ''' Deletes the row that is current in the nested GLRows editor together with every row that has
    ''' the same GLRowsGUID. For example, three rows that share one GUID are deleted, and each
    ''' deletion is followed by a commit and a ReconfigurePCI call.
    ''' </summary>
    Private Sub aToTableD_GLMixed_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aToTableD_GLMixed.Execute
        Dim os1 As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim ch As GLMixed = TryCast(View.SelectedObjects(0), GLMixed)
        Dim ListPropertyEditor1 As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("GLRows"), ListPropertyEditor)
        Dim GLRows_ As GLRows = TryCast(ListPropertyEditor1.ListView.CurrentObject, GLRows)
        Dim g As Guid
        Dim r As Long
        Dim CustomersFrom1 As CustomersFrom = Nothing
        Dim Customer1 As Customers = Nothing
        Dim PartnerType1 As ePartnerType
        Dim ConnectInfo1 As String = ""
        If GLRows_ IsNot Nothing Then
            g = GLRows_.GLRowsGUID
            ' The matching rows are first copied into selection, because deleting them while
            ' enumerating ch.GLRows would change the collection being looped over.
            selection.Clear()
            For Each glr1 As GLRows In ch.GLRows
                If glr1.GLRowsGUID = g Then selection.Add(glr1)
            Next
            For r = 0 To selection.Count - 1
                GLRows_ = TryCast(selection(r), GLRows)
                ' Only payable or receivable rows overwrite the partner values. For any other row,
                ' the values from an earlier row (or the initial Nothing, empty and default ones)
                ' are passed to ReconfigurePCI.
                If GLRows_.PartnerType = ePartnerType.ePayabels Or GLRows_.PartnerType = ePartnerType.eReceivables Then
                    CustomersFrom1 = ch.CustomersFrom
                    Customer1 = GLRows_.Customer
                    ConnectInfo1 = GLRows_.ConnectInfo
                    PartnerType1 = GLRows_.PartnerType
                End If
                GLRows_.Delete()
                os1.CommitChanges()
                Using uow As New UnitOfWork(os1.Session.DataLayer)
                    GLFunctions.ReconfigurePCI(uow, CustomersFrom1, Customer1, PartnerType1, ConnectInfo1)
                End Using
            Next
            View.Refresh()
        End If

    End Sub
    ''' <summary>
    ''' Copies the current row's values back into the header's row_ entry fields so the user can
    ''' edit them. The row itself is neither deleted nor changed, row_TransactionType is not copied,
    ''' and nothing is committed.
    ''' </summary>
    Private Sub aBackToRowEdit_GLMixed_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aBackToRowEdit_GLMixed.Execute
        Dim ch As GLMixed = TryCast(View.SelectedObjects(0), GLMixed)
        Dim ListPropertyEditor1 As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("GLRows"), ListPropertyEditor)
        Dim GLRows_ As GLRows = TryCast(ListPropertyEditor1.ListView.CurrentObject, GLRows)
        If GLRows_ IsNot Nothing Then
            ch.row_DebitChartOfAccounts = GLRows_.DebitChartOfAccounts
            ch.row_AmountHUF = GLRows_.AmountHUF
            ch.row_AmountDEV = GLRows_.AmountDEV
            ch.row_Controlling = GLRows_.Controlling
            ch.row_Customer = GLRows_.Customer
            ch.row_ConnectInfo = GLRows_.ConnectInfo
            ch.row_JobNumberObjects = GLRows_.JobNumberObjects
            ch.row_UniqueObjects = GLRows_.UniqueObjects
            ch.row_CostHolder = GLRows_.CostHolder
            ch.row_CostPlace = GLRows_.CostPlace
            ch.row_CreditChartOfAccounts = GLRows_.CreditChartOfAccounts
            ch.row_NoteRows = GLRows_.NoteRows
            ch.row_PartnerType = GLRows_.PartnerType
        End If
        View.Refresh()

    End Sub
    ''' <summary>
    ''' Builds one new GLRows from the header's row_ entry fields. The same selected object is read
    ''' both as GLMixed (transaction and partner type) and as GLHeader (the values passed to
    ''' AddGLRows).
    ''' </summary>
    Private Sub aToTable_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aToTable_GLMixed.Execute
        Dim os1 As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim ch As GLMixed = TryCast(View.SelectedObjects(0), GLMixed)
        Dim ch1 As GLHeader = TryCast(View.SelectedObjects(0), GLHeader)
        If ch IsNot Nothing Then
            Dim GLGuid As Guid = Guid.NewGuid
            Dim new1 As GLRows = os1.CreateObject(Of GLRows)()
            ' Chooses the amount side before AddGLRows runs. For example, eNormalDebit with
            ' row_AmountHUF 1000 sets OutAmountHUF to 1000, a credit type fills the In amounts
            ' instead, and any other type zeroes all six amounts.
            Select Case ch.row_TransactionType
                Case eTransactionType.ePartnerCredit, eTransactionType.eNormalCredit
                    new1.InAmountHUF = ch.row_AmountHUF
                    new1.InAmountDEV = ch.row_AmountDEV
                Case eTransactionType.ePartnerDebit, eTransactionType.eNormalDebit
                    new1.OutAmountHUF = ch.row_AmountHUF
                    new1.OutAmountDEV = ch.row_AmountDEV
                Case Else
                    new1.InAmountDEV = 0
                    new1.InAmountDEV2 = 0
                    new1.InAmountHUF = 0
                    new1.OutAmountHUF = 0
                    new1.OutAmountDEV = 0
                    new1.OutAmountDEV2 = 0
            End Select
            ' A new Guid is made for each call, so the row or rows that AddGLRows creates here
            ' form one group that aToTableD_GLMixed later deletes together.
            new1.AddGLRows(ch1, ch1.row_DebitChartOfAccounts, ch1.row_CreditChartOfAccounts, ch1.row_AmountDEV, ch1.row_AmountHUF, ch1.row_LiquidAssets, ch1.row_Customer _
                           , ch1.row_DateVAT, ch1.row_VAT, ch1.row_NoteRows, ch1.row_UniqueObjects, ch1.row_Controlling, ch1.row_JobNumberObjects, ch1.row_CostPlace, ch1.row_CostHolder, ch1.row_ConnectInfo _
                           , eGLRowsTypeVAT.eNettoRow, GLGuid, ch.row_TransactionType, eCashType.eNormal, ch.row_PartnerType)

            os1.CommitChanges()
            View.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Finalization runs and commits before the view is closed, so an exception in GLMixed_Final
    ''' leaves the view open.
    ''' </summary>
    Private Sub aFinal_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aFinal_GLMixed.Execute
        GLMixed_Final(e)
        View.Close(False)
    End Sub

    ''' <summary>
    ''' Creates a reversal document in the view's session. The action needs a single selected
    ''' object, so the loop normally runs once, and the one new GLMixed is created before it.
    ''' </summary>
    Private Sub aStorno_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aStorno_GLMixed.Execute
        Dim newGLMixed As New GLMixed(TryCast(View.ObjectSpace, XPObjectSpace).Session)
        For Each GLMixed1 As GLMixed In e.SelectedObjects
            newGLMixed.GLDocumentType = GLMixed1.GLDocumentType
            newGLMixed.CustomersFrom = GLMixed1.CustomersFrom
            newGLMixed.CurrencyName = GLMixed1.CurrencyName
            newGLMixed.CurrencyRate = GLMixed1.CurrencyRate
            newGLMixed.DocumentNumber = GLMixed1.DocumentNumber
            newGLMixed.RegistryNumber = GLMixed1.RegistryNumber
            newGLMixed.DateCreated = GLMixed1.DateCreated
            newGLMixed.DateExecution = GLMixed1.DateExecution
            newGLMixed.DatePayment = GLMixed1.DatePayment
            newGLMixed.NoteHeader = GLMixed1.NoteHeader
            newGLMixed.IsEditable = GLMixed1.IsEditable
            newGLMixed.IsStorno = GLMixed1.IsStorno
            ' Both documents end up flagged as storno, and the reversal is not editable; the
            ' IsEditable and IsStorno values copied just above are overwritten here.
            GLMixed1.IsStorno = True
            newGLMixed.IsStorno = True
            newGLMixed.IsEditable = False
            For Each GLRows1 As GLRows In GLMixed1.GLRows
                newGLMixed.row_DebitChartOfAccounts = GLRows1.DebitChartOfAccounts
                newGLMixed.row_CreditChartOfAccounts = GLRows1.CreditChartOfAccounts
                ' Amounts are negated for the reversal: AmountHUF 1500 on the original row becomes
                ' row_AmountHUF -1500 on the new document.
                newGLMixed.row_AmountDEV = GLRows1.AmountDEV * -1
                newGLMixed.row_AmountHUF = GLRows1.AmountHUF * -1
                newGLMixed.row_LiquidAssets = GLRows1.LiquidAssets
                newGLMixed.row_Customer = GLRows1.Customer
                newGLMixed.row_DateVAT = GLRows1.DateVAT
                newGLMixed.row_VAT = GLRows1.VAT
                newGLMixed.row_NoteRows = GLRows1.NoteRows
                newGLMixed.row_UniqueObjects = GLRows1.UniqueObjects
                newGLMixed.row_Controlling = GLRows1.Controlling
                newGLMixed.row_JobNumberObjects = GLRows1.JobNumberObjects
                newGLMixed.row_CostPlace = GLRows1.CostPlace
                newGLMixed.row_CostHolder = GLRows1.CostHolder
                newGLMixed.row_ConnectInfo = GLRows1.ConnectInfo

                Dim newGLRows As New GLRows(TryCast(View.ObjectSpace, XPObjectSpace).Session)
                ' Reversal rows get a Nothing GUID and eNotSet transaction and partner types, so
                ' finalizing the reversal does not call ReconfigurePCI for these rows.
                newGLRows.AddGLRows(newGLMixed, newGLMixed.row_DebitChartOfAccounts, newGLMixed.row_CreditChartOfAccounts, newGLMixed.row_AmountDEV, newGLMixed.row_AmountHUF _
                                    , newGLMixed.row_LiquidAssets, newGLMixed.row_Customer, newGLMixed.row_DateVAT, newGLMixed.row_VAT, newGLMixed.row_NoteRows, newGLMixed.row_UniqueObjects _
                                    , newGLMixed.row_Controlling, newGLMixed.row_JobNumberObjects, newGLMixed.row_CostPlace, newGLMixed.row_CostHolder, newGLMixed.row_ConnectInfo, eGLRowsTypeVAT.eNettoRow _
                                    , Nothing, eTransactionType.eNotSet, eCashType.eNormal, ePartnerType.eNotSet)
            Next
            newGLMixed.Save()
            ' Saving and committing go straight through the session, not through the view's object
            ' space.
            TryCast(View.ObjectSpace, XPObjectSpace).Session.CommitTransaction()
        Next
    End Sub
    ''' <summary>
    ''' Opens the detail for the selected row's CustomersFrom, customer, partner type and
    ''' ConnectInfo through ViewPDCI.ViewPDCIDetail, in a new object space.
    ''' </summary>
    Private Sub aViewPCIDW_RateDiff_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewPCIDW_RateDiff.Execute
        Dim os1 As XPObjectSpace = Application.CreateObjectSpace()
        Dim os2 As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim GLRows1 As GLRows = TryCast(View.SelectedObjects(0), GLRows)
        ViewPDCI.ViewPDCIDetail(os1, Application, e, GLRows1.GLHeader.CustomersFrom, GLRows1.Customer, GLRows1.PartnerType, GLRows1.ConnectInfo)
    End Sub
    ''' <summary>
    ''' Passes the selected row's CustomersFrom, customer and ConnectInfo to ViewAttachments, with
    ''' an empty string and Nothing as the last two arguments.
    ''' </summary>
    Private Sub aViewAttachments_RateDiff_GLRows_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewAttachments_RateDiff_GLRows.Execute
        Dim GLRows1 As GLRows = TryCast(View.SelectedObjects(0), GLRows)
        Dim CustomersFrom1 As CustomersFrom = GLRows1.GLHeader.CustomersFrom
        Dim Customers1 As Customers = GLRows1.Customer
        Dim ConectInfo1 As String = GLRows1.ConnectInfo

        ViewAttachments.ViewAttachments(View.ObjectSpace, Frame, CustomersFrom1, Customers1, ConectInfo1, "", Nothing)
    End Sub
    ''' <summary>
    ''' Same inputs as the attachments action, passed to ViewRegistry together with the Application
    ''' and the event arguments.
    ''' </summary>
    Private Sub aViewRegistry_RateDiff_GLRows_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewRegistry_RateDiff_GLRows.Execute
        Dim GLRows1 As GLRows = TryCast(View.SelectedObjects(0), GLRows)
        Dim CustomersFrom1 As CustomersFrom = GLRows1.GLHeader.CustomersFrom
        Dim Customers1 As Customers = GLRows1.Customer
        Dim ConectInfo1 As String = GLRows1.ConnectInfo
        ViewRegistry.ViewRegistry(View.ObjectSpace, Application, e, CustomersFrom1, Customers1, ConectInfo1)
    End Sub
    ''' <summary>
    ''' Copies the selected document into a new editable, non-storno GLMixed. The currency name,
    ''' dates and note are copied; CustomersFrom, the numbers and the currency rate are not.
    ''' </summary>
    Private Sub aCloneGLMixed_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aCloneGLMixed.Execute
        Try

            Dim os1 As XPObjectSpace = View.ObjectSpace
            Dim ch1 As GLMixed = TryCast(View.SelectedObjects(0), GLMixed)
            ' Any exception, including a missing selection, ends up in the Catch block and is
            ' shown in a message box, so nothing is committed.
            If ch1 Is Nothing Then Throw New Exception("*Nincs kiválasztott elem!")
            Dim newG As GLMixed = os1.CreateObject(Of GLMixed)()
            newG.GLDocumentType = eGLDocumentType.eGLMixed
            newG.CurrencyName = ch1.CurrencyName
            newG.DateCreated = ch1.DateCreated
            newG.DateExecution = ch1.DateExecution
            newG.DatePayment = ch1.DatePayment
            newG.NoteHeader = ch1.NoteHeader
            newG.IsEditable = True
            newG.IsStorno = False
            Dim glr1, newGLR1 As GLRows
            If ch1.GLRows.Count > 0 Then
                For Each glr1 In ch1.GLRows
                    newGLR1 = os1.CreateObject(Of GLRows)()
                    newGLR1.GLHeader = newG
                    newGLR1.DebitChartOfAccounts = glr1.DebitChartOfAccounts
                    newGLR1.CreditChartOfAccounts = glr1.CreditChartOfAccounts
                    newGLR1.AmountHUF = glr1.AmountHUF
                    newGLR1.AmountDEV = glr1.AmountDEV
                    newGLR1.Customer = glr1.Customer
                    newGLR1.NoteRows = glr1.NoteRows
                    newGLR1.UniqueObjects = glr1.UniqueObjects
                    newGLR1.Controlling = glr1.Controlling
                    newGLR1.JobNumberObjects = glr1.JobNumberObjects
                    newGLR1.CostPlace = glr1.CostPlace
                    newGLR1.CostHolder = glr1.CostHolder
                    newGLR1.ConnectInfo = glr1.ConnectInfo
                    newGLR1.PartnerType = glr1.PartnerType
                    ' Each copied row gets its own new GUID, so deleting one cloned row with
                    ' aToTableD_GLMixed removes only that row.
                    newGLR1.GLRowsGUID = Guid.NewGuid
                    newGLR1.GLRowsTypeVAT = eGLRowsTypeVAT.eNettoRow

                Next

            End If


            Dim os2 As XPObjectSpace = Application.CreateObjectSpace
            os1.CommitChanges()
            ' The clone is committed in the view's object space and then fetched into os2 with
            ' GetObject, so the new detail view works on its own object space.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os2, "GLMixed_DetailView", True, os2.GetObject(Of GLMixed)(newG))
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs before the standard delete. It records the selected rows for Delete_Executed, and where
    ''' another row's GLRowsRateDiff points to a selected row, it clears that link on both rows so
    ''' the deleted row is no longer referenced.
    ''' </summary>
    Private Sub Delete_Executing(ByVal sender As Object, ByVal e As CancelEventArgs)
        Dim os1 As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        reconfigure.Clear()
        For Each TR1 As GLRows In View.SelectedObjects
            reconfigure.Add(TR1)

            Dim TR2 As GLRows = os1.FindObject(Of GLRows)(CriteriaOperator.Parse("GLRowsRateDiff.Oid=?", TR1.Oid))
            If TR2 IsNot Nothing Then
                TR2.GLRowsRateDiff = Nothing
                TR1.GLRowsRateDiff = Nothing
            End If
        Next
        ' Setting Cancel to False lets the standard delete go ahead after the cleanup.
        e.Cancel = False
    End Sub
    ''' <summary>
    ''' Commits the deletion and then calls ReconfigurePCI once for each recorded row and each
    ''' CustomersFrom in the session. For example, two deleted rows and three CustomersFrom records
    ''' give six calls.
    ''' </summary>
    Private Sub Delete_Executed(ByVal sender As Object, ByVal e As ActionBaseEventArgs)
        Dim os1 As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Using uow As New UnitOfWork(os1.Session.DataLayer)
            os1.CommitChanges()

            For i As Long = 0 To reconfigure.Count - 1
                Dim TR1 As GLRows = reconfigure(i)
                Dim CustomersFromPRI1 As New XPCollection(Of CustomersFrom)(os1.Session)
                For Each CustomersFromPRI2 As CustomersFrom In CustomersFromPRI1
                    GLFunctions.ReconfigurePCI(uow, CustomersFromPRI2, TR1.Customer, TR1.PartnerType, TR1.ConnectInfo)
                Next

            Next
            os1.CommitChanges()
        End Using

    End Sub
    ''' <summary>
    ''' Copies the header's DateExecution to every row, but only while the document is editable.
    ''' Nothing is committed here, so the dates are stored only when the object space is saved.
    ''' </summary>
    Private Sub aSetDateGLMixed_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aSetDateGLMixed.Execute
        Dim os1 As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim mixedHeader As GLMixed = TryCast(View.SelectedObjects(0), GLMixed)
        Dim glr1 As GLRows
        If mixedHeader IsNot Nothing Then
            If mixedHeader.IsEditable = True Then

                For Each glr1 In mixedHeader.GLRows
                    glr1.DateExecution = mixedHeader.DateExecution
                Next
            End If
        End If
    End Sub
End Class
