' Stores the layout of list views that the application model marks as central in ModelListView and
' ModelListViewColumn records, and applies that layout again when such a view is shown. On
' activation, the two actions are enabled and ControlsCreating is hooked only for central views.
' The handler then overwrites the in-memory model from the stored record. The save action reads
' the current grid or pivot state back into a record and replaces its column rows, and the reset
' action deletes the record and its columns. All three paths find the record the same way: by view
' Id, plus the master object's oid when the list is nested under a master object.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base.ReportsV2
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports System.Windows.Forms
Imports AlroNix.Module
Imports System.ComponentModel
Imports DevExpress.XtraLayout
Imports FarPoint.Win.Spread
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp.Model

Public Class CentralListViewVC
    Inherits ViewController(Of DevExpress.ExpressApp.ListView)

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)> _
    Friend WithEvents aSaveCentralListViewSettings As DevExpress.ExpressApp.Actions.SimpleAction

    <System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)> _
    Friend WithEvents aResetCentralListViewSettings As DevExpress.ExpressApp.Actions.SimpleAction

    ''' <summary>
    ''' Progress helper kept for the controller's lifetime and reused by every save run: it is
    ''' initialized per run, stepped once per column and finished in the save's Finally block.
    ''' </summary>
    Dim _WaitFormClass As New WaitFormClass

    ''' <summary>
    ''' Container-based constructor: chains to the parameterless constructor, so the actions are
    ''' created and registered, and then adds the controller to the given container.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposing components also disposes both actions, because InitializeComponent creates
        ' them with that container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aSaveCentralListViewSettings = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aResetCentralListViewSettings = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aSaveCentralListViewSettings
        '
        Me.aSaveCentralListViewSettings.Caption = "aSave Central List View Settings"
        Me.aSaveCentralListViewSettings.ConfirmationMessage = "Are you sure ?"
        Me.aSaveCentralListViewSettings.Id = "aSaveCentralListViewSettings"
        Me.aSaveCentralListViewSettings.ImageName = Nothing
        Me.aSaveCentralListViewSettings.Shortcut = Nothing
        Me.aSaveCentralListViewSettings.Tag = Nothing
        Me.aSaveCentralListViewSettings.TargetObjectsCriteria = Nothing
        Me.aSaveCentralListViewSettings.TargetViewId = Nothing
        Me.aSaveCentralListViewSettings.ToolTip = Nothing
        Me.aSaveCentralListViewSettings.TypeOfView = Nothing
        '
        'aResetCentralListViewSettings
        '
        Me.aResetCentralListViewSettings.Caption = "aReset Central List View Settings"
        Me.aResetCentralListViewSettings.ConfirmationMessage = "Are you sure ?"
        Me.aResetCentralListViewSettings.Id = "aResetCentralListViewSettings"
        Me.aResetCentralListViewSettings.ImageName = Nothing
        Me.aResetCentralListViewSettings.Shortcut = Nothing
        Me.aResetCentralListViewSettings.Tag = Nothing
        Me.aResetCentralListViewSettings.TargetObjectsCriteria = Nothing
        Me.aResetCentralListViewSettings.TargetViewId = Nothing
        Me.aResetCentralListViewSettings.ToolTip = Nothing
        Me.aResetCentralListViewSettings.TypeOfView = Nothing

    End Sub

    ''' <summary>
    ''' InitializeComponent must run before RegisterActions, because it creates the two actions
    ''' inside components, which RegisterActions then hands to the controller.
    ''' </summary>
    Sub New()
        ' This call is required by the Component Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        RegisterActions(components)
    End Sub
    ''' <summary>
    ''' Both actions are switched off first and switched back on only for central views, so
    ''' non-central list views never show them. The same key is used for the off and on calls, so
    ''' the later call replaces the earlier value.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        Frame.GetController(Of CentralListViewVC).aSaveCentralListViewSettings.Active.SetItemValue("", False)
        Frame.GetController(Of CentralListViewVC).aResetCentralListViewSettings.Active.SetItemValue("", False)
        ' The view model is expected to implement IModelListViewExtender; its IsCentralListView
        ' flag alone decides whether stored settings are applied.
        Dim MLVE As IModelListViewExtender = TryCast(View.Model, IModelListViewExtender)
        If MLVE.IsCentralListView Then
            Frame.GetController(Of CentralListViewVC).aSaveCentralListViewSettings.Active.SetItemValue("", True)
            Frame.GetController(Of CentralListViewVC).aResetCentralListViewSettings.Active.SetItemValue("", True)
            ' Subscribing to ControlsCreating lets stored settings be written into the model
            ' before the list editor builds its controls from it.
            AddHandler View.ControlsCreating, AddressOf View_ControlCreating
        End If
    End Sub
    ''' <summary>
    ''' The handler is removed unconditionally; for non-central views it was never added, so nothing
    ''' is removed.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        RemoveHandler View.ControlsCreating, AddressOf View_ControlCreating
    End Sub
    ''' <summary>
    ''' Applies the stored record to View.Model. If no record matches, the model is left as defined
    ''' and the method returns.
    ''' </summary>
    Private Sub View_ControlCreating(ByVal sender As Object, ByVal e As EventArgs)

        Using obs As XPObjectSpace = Application.CreateObjectSpace()
        Dim MLV As ModelListView
        Dim Model As IModelListView = View.Model

        ' Record lookup mirrors the save action. Example: the same nested view Id under two
        ' different master objects yields two separate records, while a root list, or a property
        ' list without a master, matches on Id alone.
        If Not TryCast(View.CollectionSource, PropertyCollectionSource) Is Nothing Then
            If Not TryCast(View.CollectionSource, PropertyCollectionSource).MasterObject Is Nothing Then
                Dim MASTEROBJECT_PK As Guid = TryCast(View.CollectionSource, PropertyCollectionSource).MasterObject.oid
                MLV = obs.FindObject(Of ModelListView)(CriteriaOperator.Parse("Id=? and MasterObject=?", View.Id, MASTEROBJECT_PK))
            Else
                MLV = obs.FindObject(Of ModelListView)(CriteriaOperator.Parse("Id=?", View.Id))
            End If
        Else
            MLV = obs.FindObject(Of ModelListView)(CriteriaOperator.Parse("Id=?", View.Id))
        End If

        ' Exit Sub inside the Using block still disposes the object space.
        If MLV Is Nothing Then
            Exit Sub
        End If
        If Model.EditorType Is GetType(DevExpress.ExpressApp.PivotGrid.Win.PivotGridListEditor) Then

            ' For pivot views, only the stored pivot settings are copied back, and the model is
            ' saved so the editor picks them up.
            CType(TryCast(View.Model, DevExpress.ExpressApp.PivotGrid.IModelPivotListView).PivotSettings, DevExpress.ExpressApp.PivotGrid.IPivotSettings).Settings = MLV.PivotSettings
            View.SaveModel()
        End If
        If Model.EditorType Is GetType(GridListEditor) Then
            View.Model.IsFooterVisible = MLV.IsFooterVisible
            View.Model.IsGroupPanelVisible = MLV.IsGroupPanelVisible
            TryCast(View.Model, DevExpress.ExpressApp.SystemModule.IModelListViewShowAutoFilterRow).ShowAutoFilterRow = MLV.ShowAutoFilterRow
            TryCast(View.Model, DevExpress.ExpressApp.Win.SystemModule.IModelListViewShowFindPanel).ShowFindPanel = MLV.ShowFindPanel

            ' Every existing column is hidden and ungrouped first, so any column not listed in the
            ' stored record stays hidden. Example: model columns A, B and C with stored rows A
            ' (Index 0) and D (Index 1) end with A at 0, B and C hidden, and D added at 1.
            For Each Column_Loop As IModelColumn In View.Model.Columns
                Column_Loop.Index = -1
                Column_Loop.GroupIndex = -1
            Next

            ' A stored column is matched to a model column by Id. A match only takes position,
            ' grouping, width and group interval, while a column missing from the model is created
            ' with every stored property.
            For Each Column_Loop As ModelListViewColumn In MLV.ModelListViewColumn
                Dim IsColumnExists As Boolean = False
                For Each Column_Loop2 As IModelColumn In View.Model.Columns
                    If Column_Loop2.Id = Column_Loop.Id Then
                        ' Stored numeric values are converted with CInt before being assigned to
                        ' the model's integer properties.
                        Column_Loop2.Index = CInt(Column_Loop.Index)
                        Column_Loop2.GroupIndex = CInt(Column_Loop.GroupIndex)
                        Column_Loop2.Width = CInt(Column_Loop.Width)
                        Column_Loop2.GroupInterval = Column_Loop.GroupInterval
                        IsColumnExists = True
                        Exit For
                    End If
                Next
                If IsColumnExists = False Then
                    ' AddNode creates a model column with the stored Id. The extender properties
                    ' are then set through IModelColumnExtender, which the new node is expected to
                    ' implement.
                    Dim NewColumn As IModelColumn = View.Model.Columns.AddNode(Of IModelColumn)(Column_Loop.Id)
                    TryCast(NewColumn, IModelColumnExtender).HideValueIfZero = Column_Loop.HideValueIfZero
                    TryCast(NewColumn, IModelColumnExtender).InLineCriteria = Column_Loop.InLineCriteria
                    TryCast(NewColumn, IModelColumnExtender).InLineEdit = Column_Loop.InLineEdit

                    NewColumn.AllowEdit = Column_Loop.AllowEdit
                    NewColumn.GroupInterval = Column_Loop.GroupInterval
                    NewColumn.ImmediatePostData = Column_Loop.ImmediatePostData
                    NewColumn.IsPassword = Column_Loop.IsPassword
                    NewColumn.PropertyName = Column_Loop.PropertyName
                    NewColumn.GroupIndex = CInt(Column_Loop.GroupIndex)
                    NewColumn.MaxLength = CInt(Column_Loop.MaxLength)
                    NewColumn.SortIndex = CInt(Column_Loop.SortIndex)
                    NewColumn.Width = CInt(Column_Loop.Width)
                    NewColumn.Caption = Column_Loop.Caption
                    NewColumn.Index = CInt(Column_Loop.Index)
                End If
            Next

            View.SaveModel()
        End If
        End Using
    End Sub
    ''' <summary>
    ''' Writes the view's current state into the matching record, creating it if none exists. The
    ''' audit flag is cleared for the whole run and set back to True in Finally, whether the save
    ''' succeeds or fails.
    ''' </summary>
    Private Sub aSaveCentralListViewSettings_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aSaveCentralListViewSettings.Execute
        Dim obs As XPObjectSpace = Application.CreateObjectSpace
        Dim MLV As ModelListView
        Dim ModelListViewColumn As ModelListViewColumn
        Dim Model As IModelListView = View.Model
        Try
            GLOBAL_HAS_Audit = False
            ' SaveModel pushes the live editor state, such as column order and grouping, into
            ' View.Model, so the values read below reflect what the user currently sees.
            View.SaveModel()
            If Not TryCast(View.CollectionSource, PropertyCollectionSource) Is Nothing AndAlso Not TryCast(View.CollectionSource, PropertyCollectionSource).MasterObject Is Nothing Then
                Dim MASTEROBJECT_PK As Guid = TryCast(View.CollectionSource, PropertyCollectionSource).MasterObject.oid
                MLV = obs.FindObject(Of ModelListView)(CriteriaOperator.Parse("Id=? and MasterObject=?", View.Id, MASTEROBJECT_PK))
                If MLV Is Nothing Then
                    MLV = obs.CreateObject(Of ModelListView)()
                    MLV.MasterObject = MASTEROBJECT_PK
                    MLV.Id = View.Id
                End If
            Else
                MLV = obs.FindObject(Of ModelListView)(CriteriaOperator.Parse("Id=?", View.Id))
                If MLV Is Nothing Then
                    MLV = obs.CreateObject(Of ModelListView)()
                    MLV.Id = View.Id
                End If
            End If
            If MLV Is Nothing Then Exit Sub
            If Model.EditorType Is GetType(DevExpress.ExpressApp.PivotGrid.Win.PivotGridListEditor) Then
                View.SaveModel()

                MLV.PivotSettings = CType(TryCast(View.Model, DevExpress.ExpressApp.PivotGrid.IModelPivotListView).PivotSettings, DevExpress.ExpressApp.PivotGrid.IPivotSettings).Settings
            End If
            If Model.EditorType Is GetType(GridListEditor) Then
                View.SaveModel()
                MLV.IsFooterVisible = View.Model.IsFooterVisible
                MLV.IsGroupPanelVisible = View.Model.IsGroupPanelVisible
                MLV.ShowAutoFilterRow = TryCast(View.Model, DevExpress.ExpressApp.SystemModule.IModelListViewShowAutoFilterRow).ShowAutoFilterRow
                MLV.ShowFindPanel = TryCast(View.Model, DevExpress.ExpressApp.Win.SystemModule.IModelListViewShowFindPanel).ShowFindPanel
                ' Existing column rows are deleted before new ones are written. Without this step,
                ' each save would append a second set of rows for the same columns.
                obs.Delete(MLV.ModelListViewColumn)
                _WaitFormClass.Initwork(1, 1, View.Model.Columns.Count)
                ' One ModelListViewColumn row is created per model column, hidden ones included,
                ' so hidden columns are stored with their Index too.
                For Each Column_Loop As IModelColumn In View.Model.Columns
                    _WaitFormClass.DoWork()
                    ModelListViewColumn = obs.CreateObject(Of ModelListViewColumn)()
                    ModelListViewColumn.ModelListView = MLV
                    ModelListViewColumn.Index = Column_Loop.Index
                    ModelListViewColumn.GroupIndex = Column_Loop.GroupIndex
                    ModelListViewColumn.HideValueIfZero = TryCast(Column_Loop, IModelColumnExtender).HideValueIfZero
                    ModelListViewColumn.InLineCriteria = TryCast(Column_Loop, IModelColumnExtender).InLineCriteria
                    ModelListViewColumn.InLineEdit = TryCast(Column_Loop, IModelColumnExtender).InLineEdit
                    ModelListViewColumn.AllowEdit = Column_Loop.AllowEdit
                    ModelListViewColumn.AllowSort = TryCast(Column_Loop, IModelColumnAllowSort).AllowSort
                    ModelListViewColumn.GroupInterval = Column_Loop.GroupInterval
                    ModelListViewColumn.ImmediatePostData = Column_Loop.ImmediatePostData
                    ModelListViewColumn.IsPassword = Column_Loop.IsPassword
                    ModelListViewColumn.PropertyName = Column_Loop.PropertyName
                    ModelListViewColumn.GroupIndex = Column_Loop.GroupIndex
                    ModelListViewColumn.MaxLength = Column_Loop.MaxLength
                    ModelListViewColumn.SortIndex = Column_Loop.SortIndex
                    ' Width is taken from the live grid only for visible columns. A hidden column
                    ' (Index -1 or Nothing) fails this test and keeps its default width. The grid
                    ' column is found by the model column Id.
                    If Column_Loop.Index >= 0 Then
                        ModelListViewColumn.Width = TryCast(View.Editor, GridListEditor).FindColumn(Column_Loop.Id).Width
                    End If

                    ModelListViewColumn.Caption = Column_Loop.Caption
                    ModelListViewColumn.Index = Column_Loop.Index
                    ModelListViewColumn.Id = Column_Loop.Id
                Next

            End If

            ' Nothing reaches the database until this commit. If anything above throws, the error
            ' is shown in a message box and the pending changes are discarded when the object
            ' space is disposed.
            obs.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "HIBA !")
        Finally
            GLOBAL_HAS_Audit = True
            _WaitFormClass.FinalWork()
            obs.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the matching record and all its column rows. On the next activation no record is
    ''' found, so the view falls back to its model definition.
    ''' </summary>
    Private Sub aResetCentralListViewSettings_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aResetCentralListViewSettings.Execute
        Using obs As XPObjectSpace = Application.CreateObjectSpace
        Dim MLV As ModelListView
        Dim Model As IModelListView = View.Model
        If Not TryCast(View.CollectionSource, PropertyCollectionSource) Is Nothing AndAlso Not TryCast(View.CollectionSource, PropertyCollectionSource).MasterObject Is Nothing Then
            Dim MASTEROBJECT_PK As Guid = TryCast(View.CollectionSource, PropertyCollectionSource).MasterObject.oid
            MLV = obs.FindObject(Of ModelListView)(CriteriaOperator.Parse("Id=? and MasterObject=?", View.Id, MASTEROBJECT_PK))
        Else
            MLV = obs.FindObject(Of ModelListView)(CriteriaOperator.Parse("Id=?", View.Id))
        End If
        If Not MLV Is Nothing Then
            ' Column rows are collected by their ModelListView reference and deleted before the
            ' record itself, then both deletions are committed together.
            Dim Collection As XPCollection(Of ModelListViewColumn) = New XPCollection(Of ModelListViewColumn)(obs.Session, CriteriaOperator.Parse("ModelListView=?", MLV))
            obs.Delete(Collection)
            obs.Delete(MLV)
            obs.CommitChanges()
        End If
        End Using
    End Sub

End Class
