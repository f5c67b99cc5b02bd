' Maintains the permission matrix list view: it rebuilds PermissionMatrix rows from the stored
' permissions of every Role, applies one set of access flags to many selected rows through a
' popup, and adds NotSet rows for object types picked in a second popup. Loading parses each
' permission's XML into one row per IPermission node, with one flag per access kind. Selection
' changes are copied into _selection. While the group popup is open, _noselect freezes that copy,
' so the popup's Execute applies its values to the rows chosen before it opened.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports AlroNix.Module.Utils
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Security.Strategy
Imports System.Linq
Imports System.Security
Imports System.Xml

Partial Public Class CustomRoleEditorVC
    Inherits ViewController(Of ListView)

#Region "Initiallization"
    Private components As System.ComponentModel.IContainer
    Friend WithEvents aCustomRoleLoad As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCustomRoleSave As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCustomRoleGroupSetUp As DevExpress.ExpressApp.Actions.PopupWindowShowAction
    Friend WithEvents aCreateCustomRoleObjectTypes As DevExpress.ExpressApp.Actions.PopupWindowShowAction

    Dim _GridListEditor As DevExpress.ExpressApp.Win.Editors.GridListEditor
    ''' <summary>
    ''' Snapshot of the selected PermissionMatrix rows. It is refilled on each selection change
    ''' unless _noselect is set, and aCustomRoleGroupSetUp_Execute reads it.
    ''' </summary>
    Protected _selection As New ArrayList
    ''' <summary>
    ''' True from the moment the group popup opens until it is cancelled, executed or refused for
    ''' having no rows. While it is True, selection events leave _selection untouched.
    ''' </summary>
    Protected _noselect As Boolean = False

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' MyClass.New runs this class's own parameterless constructor, so the actions are built,
        ' registered and wired before the controller joins the container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)

    End Sub
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aCustomRoleLoad = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCustomRoleSave = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCustomRoleGroupSetUp = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        Me.aCreateCustomRoleObjectTypes = New DevExpress.ExpressApp.Actions.PopupWindowShowAction(Me.components)
        '
        'aCustomRoleLoad
        '
        Me.aCustomRoleLoad.Caption = "Custom Role Load"
        Me.aCustomRoleLoad.ConfirmationMessage = Nothing
        Me.aCustomRoleLoad.Id = "aCustomRoleLoad"
        Me.aCustomRoleLoad.ImageName = Nothing
        Me.aCustomRoleLoad.Shortcut = Nothing
        Me.aCustomRoleLoad.Tag = Nothing
        Me.aCustomRoleLoad.TargetObjectsCriteria = Nothing
        Me.aCustomRoleLoad.TargetViewId = "PermissionMatrix_ListView"
        Me.aCustomRoleLoad.ToolTip = Nothing
        Me.aCustomRoleLoad.TypeOfView = Nothing
        '
        'aCustomRoleSave
        '
        Me.aCustomRoleSave.Caption = "Custom Role Save"
        Me.aCustomRoleSave.ConfirmationMessage = Nothing
        Me.aCustomRoleSave.Id = "aCustomRoleSave"
        Me.aCustomRoleSave.ImageName = Nothing
        Me.aCustomRoleSave.Shortcut = Nothing
        Me.aCustomRoleSave.Tag = Nothing
        Me.aCustomRoleSave.TargetObjectsCriteria = Nothing
        Me.aCustomRoleSave.TargetViewId = "PermissionMatrix_ListView"
        Me.aCustomRoleSave.ToolTip = Nothing
        Me.aCustomRoleSave.TypeOfView = Nothing
        '
        'aCustomRoleGroupSetUp
        '
        Me.aCustomRoleGroupSetUp.AcceptButtonCaption = Nothing
        Me.aCustomRoleGroupSetUp.CancelButtonCaption = Nothing
        Me.aCustomRoleGroupSetUp.Caption = "Custom Role Group SetUp"
        Me.aCustomRoleGroupSetUp.Category = "ObjectsCreation"
        Me.aCustomRoleGroupSetUp.ConfirmationMessage = Nothing
        Me.aCustomRoleGroupSetUp.Id = "aCustomRoleGroupSetUp"
        Me.aCustomRoleGroupSetUp.ImageName = Nothing
        Me.aCustomRoleGroupSetUp.Shortcut = Nothing
        Me.aCustomRoleGroupSetUp.Tag = Nothing
        Me.aCustomRoleGroupSetUp.TargetObjectsCriteria = Nothing
        Me.aCustomRoleGroupSetUp.TargetViewId = "PermissionMatrix_ListView"
        Me.aCustomRoleGroupSetUp.ToolTip = Nothing
        Me.aCustomRoleGroupSetUp.TypeOfView = Nothing
        '
        'aCreateCustomRoleObjectTypes
        '
        Me.aCreateCustomRoleObjectTypes.AcceptButtonCaption = Nothing
        Me.aCreateCustomRoleObjectTypes.CancelButtonCaption = Nothing
        Me.aCreateCustomRoleObjectTypes.Caption = "Create Custom Role ObjectTypes"
        Me.aCreateCustomRoleObjectTypes.Category = "ObjectsCreation"
        Me.aCreateCustomRoleObjectTypes.ConfirmationMessage = Nothing
        Me.aCreateCustomRoleObjectTypes.Id = "aCreateCustomRoleObjectTypes"
        Me.aCreateCustomRoleObjectTypes.ImageName = Nothing
        Me.aCreateCustomRoleObjectTypes.Shortcut = Nothing
        Me.aCreateCustomRoleObjectTypes.Tag = Nothing
        Me.aCreateCustomRoleObjectTypes.TargetObjectsCriteria = Nothing
        Me.aCreateCustomRoleObjectTypes.TargetViewId = "PermissionMatrix_ListView"
        Me.aCreateCustomRoleObjectTypes.ToolTip = Nothing
        Me.aCreateCustomRoleObjectTypes.TypeOfView = Nothing

    End Sub

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        ' Makes the four designer-created actions known to the framework so they show for the
        ' target view.
        RegisterActions(components)
        ' Target required Views (via the TargetXXX properties) and create their Actions.

        AddHandler aCustomRoleSave.Execute, AddressOf aCustomRoleSave_Execute
        ' These two handlers are attached here explicitly, while the other action handlers use
        ' Handles clauses.
        AddHandler aCreateCustomRoleObjectTypes.CustomizePopupWindowParams, AddressOf aCreateCustomRoleObjectTypes_CustomizePopupWindowParams
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Setting the empty-key item to False turns off the default process-current-object and
        ' open-object controllers, so opening a matrix row does not leave the list. OnDeactivated
        ' sets the same key back to True, so both keys must stay equal.
        If (Me.View.Id = "PermissionMatrix_ListView") Then
            Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController)().Active.SetItemValue("", False)

            AddHandler Me.View.SelectionChanged, AddressOf PermissionMatrix_selection_changed
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If (Me.View.Id = "PermissionMatrix_ListView") Then
            Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController)().Active.SetItemValue("", True)

            ' Mirrors the AddHandler in OnActivated, so reactivating the view does not attach the
            ' handler twice.
            RemoveHandler Me.View.SelectionChanged, AddressOf PermissionMatrix_selection_changed

        End If
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
    End Sub

    Public Sub PermissionMatrix_selection_changed(sender As Object, e As EventArgs)
        If Me.View Is Nothing Then Exit Sub
        If (Me.View.Id = "PermissionMatrix_ListView") Then
            ' While the group popup is open, its own selection events must not replace the rows
            ' the popup will write to.
            If Not _noselect Then
                _selection.Clear()
                For Each rec As PermissionMatrix In Me.View.SelectedObjects
                    _selection.Add(rec)
                Next
            End If
        End If
    End Sub
#End Region

    Public Sub CreatePermissionMatrix(ByVal ObjectSpace As XPObjectSpace)

        ' The "Oid=Oid" criteria is true for every record with an Oid, so every existing matrix
        ' row is loaded; the Role collection below uses it the same way.
        Dim matrixRecords As XPCollection(Of PermissionMatrix) = New XPCollection(Of PermissionMatrix)(ObjectSpace.Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=Oid"))

        Dim roles As XPCollection(Of Role) = New XPCollection(Of Role)(ObjectSpace.Session, DevExpress.Data.Filtering.CriteriaOperator.Parse("Oid=Oid"))

        Dim currentRole As Role
        Dim perm As IPermission
        Dim rewrite As New XmlDocument
        ' Every old row is marked for deletion before rebuilding, so a load is a full refresh. The
        ' deletes commit together with the new rows at CommitChanges.
        ObjectSpace.Delete(matrixRecords)

        Dim rec As PermissionMatrix = Nothing

        For Each currentRole In roles
            For Each perm In currentRole.Permissions
                ' The same XmlDocument is reused, and LoadXml replaces its previous content for
                ' each permission.
                rewrite.LoadXml(perm.ToXml.ToString)
                Dim Node As XmlNodeList = rewrite.SelectNodes("IPermission")
                Dim ChildNode As XmlNode
                Dim ChildNode2 As XmlNode
                For Each ChildNode In Node
                    ' Counts the ParticularAccessItem children of this node. The first child
                    ' creates the row and the later ones only set flags on it, so one node gives
                    ' one row.
                    Dim i As Long = 0

                    For Each ChildNode2 In ChildNode.SelectNodes("ParticularAccessItem")
                        If i = 0 Then
                            rec = ObjectSpace.CreateObject(Of PermissionMatrix)()
                            rec.Role = currentRole
                            ' Every occurrence of "AlroNix.Module." is removed, not only a
                            ' leading one, so types under that namespace are stored by their
                            ' short name.
                            rec.ObjectType = Replace(ChildNode2.Attributes.ItemOf("objectType").Value.ToString, "AlroNix.Module.", "")
                        End If
                        ' For example, items Read/Allow and Write/Deny under one node give IsRead
                        ' = Allow and IsWrite = Deny, and the other three flags keep their
                        ' defaults. A modifier other than Allow or Deny leaves the flag as it was.
                        If ChildNode2.Attributes.ItemOf("access").Value.ToString = "Create" Then
                            If ChildNode2.Attributes.ItemOf("modifier").Value.ToString = "Allow" Then
                                rec.IsCreate = ePermissionType.Allow
                            End If
                            If ChildNode2.Attributes.ItemOf("modifier").Value.ToString = "Deny" Then
                                rec.IsCreate = ePermissionType.Deny
                            End If
                        End If
                        If ChildNode2.Attributes.ItemOf("access").Value.ToString = "Read" Then
                            If ChildNode2.Attributes.ItemOf("modifier").Value.ToString = "Allow" Then
                                rec.IsRead = ePermissionType.Allow
                            End If
                            If ChildNode2.Attributes.ItemOf("modifier").Value.ToString = "Deny" Then
                                rec.IsRead = ePermissionType.Deny
                            End If
                        End If
                        If ChildNode2.Attributes.ItemOf("access").Value.ToString = "Write" Then
                            If ChildNode2.Attributes.ItemOf("modifier").Value.ToString = "Allow" Then
                                rec.IsWrite = ePermissionType.Allow
                            End If
                            If ChildNode2.Attributes.ItemOf("modifier").Value.ToString = "Deny" Then
                                rec.IsWrite = ePermissionType.Deny
                            End If
                        End If
                        If ChildNode2.Attributes.ItemOf("access").Value.ToString = "Delete" Then
                            If ChildNode2.Attributes.ItemOf("modifier").Value.ToString = "Allow" Then
                                rec.IsDelete = ePermissionType.Allow
                            End If
                            If ChildNode2.Attributes.ItemOf("modifier").Value.ToString = "Deny" Then
                                rec.IsDelete = ePermissionType.Deny
                            End If
                        End If
                        If ChildNode2.Attributes.ItemOf("access").Value.ToString = "Navigate" Then
                            If ChildNode2.Attributes.ItemOf("modifier").Value.ToString = "Allow" Then
                                rec.IsNavigate = ePermissionType.Allow
                            End If
                            If ChildNode2.Attributes.ItemOf("modifier").Value.ToString = "Deny" Then
                                rec.IsNavigate = ePermissionType.Deny
                            End If
                        End If
                        i = i + 1
                    Next
                    ' A node without ParticularAccessItem (the model-edit permission) makes no row.
                    If i > 0 Then rec.Save()
                Next

            Next
        Next
        ' One commit stores the deletions and the rebuilt rows together, and the refresh shows the
        ' new set.
        ObjectSpace.CommitChanges()
        Me.View.Refresh()
    End Sub

#Region "logic"
    Private Sub aCustomRoleLoad_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCustomRoleLoad.Execute
        CreatePermissionMatrix(View.ObjectSpace)
    End Sub
    Private Sub aCustomRoleGroupSetUp_Cancel(sender As Object, e As EventArgs) Handles aCustomRoleGroupSetUp.Cancel
        _noselect = False
    End Sub
    ''' <summary>
    ''' The popup edits a fresh CustomRoleGroupSetUpPopUp in its own object space. _noselect is set
    ''' first, so selection events raised while the popup opens cannot clear the snapshot.
    ''' </summary>
    Private Sub aCustomRoleGroupSetUp_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aCustomRoleGroupSetUp.CustomizePopupWindowParams
        _noselect = True
        If _selection.Count > 0 Then
            Dim objectSpaceInPopup As XPObjectSpace = Application.CreateObjectSpace()
            Dim OType As CustomRoleGroupSetUpPopUp = objectSpaceInPopup.CreateObject(Of CustomRoleGroupSetUpPopUp)()
            e.View = Application.CreateDetailView(objectSpaceInPopup, "CustomRoleGroupSetUpPopUp_DetailView", False, OType)
        Else
            ' Resets the flag before throwing, so selection tracking resumes when the popup is
            ' refused.
            _noselect = False
            Throw New Exception("*Nincs kiválasztott sor(ok)!")
        End If
    End Sub
    Private Sub aCustomRoleGroupSetUp_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCustomRoleGroupSetUp.Execute
        Dim objectSpaceInPopup As XPObjectSpace = CType(e.PopupWindow.View.ObjectSpace, XPObjectSpace)
        ' The popup detail view holds a single CustomRoleGroupSetUpPopUp, which is the object
        ' created in CustomizePopupWindowParams.
        Dim OType As CustomRoleGroupSetUpPopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), CustomRoleGroupSetUpPopUp)
        Dim C1 As ePermissionType = OType.IsCreate
        Dim C2 As ePermissionType = OType.IsDelete
        Dim C3 As ePermissionType = OType.IsWrite
        Dim C4 As ePermissionType = OType.IsRead
        Dim C5 As ePermissionType = OType.IsNavigate
        ' All five flags are overwritten on each row, NotSet included, so a field left NotSet in
        ' the popup clears that flag on every row in the snapshot.
        For Each rec As PermissionMatrix In _selection
            rec.IsCreate = C1
            rec.IsDelete = C2
            rec.IsWrite = C3
            rec.IsRead = C4
            rec.IsNavigate = C5
            rec.Save()
        Next
        ' The rows belong to the list view's object space, so that space is committed rather than
        ' the popup's.
        View.ObjectSpace.CommitChanges()
        _noselect = False
    End Sub
    Private Sub aCreateCustomRoleObjectTypes_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateCustomRoleObjectTypes.Execute
        If e.PopupWindow.View.SelectedObjects.Count > 0 Then
            ' New rows take the Role of the first selected matrix row, so one run adds types to
            ' only one role.
            Dim currentRole As Role = TryCast(Me.View.SelectedObjects(0), PermissionMatrix).Role
            ' Despite its name, this is the list view's object space, so the new rows appear in
            ' the matrix and commit with it.
            Dim objectSpaceInPopup As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            For Each MissingObjType As CreateCustomRoleObjectTypes In e.PopupWindow.View.SelectedObjects
                Dim rec As PermissionMatrix
                rec = objectSpaceInPopup.CreateObject(Of PermissionMatrix)()
                rec.Role = currentRole
                rec.ObjectType = MissingObjType.MissingObjectType
                ' Each new row starts with all five access flags NotSet, so adding a type grants
                ' and denies nothing until the flags are edited.
                rec.IsCreate = ePermissionType.NotSet
                rec.IsDelete = ePermissionType.NotSet
                rec.IsNavigate = ePermissionType.NotSet
                rec.IsRead = ePermissionType.NotSet
                rec.IsWrite = ePermissionType.NotSet
                rec.Save()
            Next
            objectSpaceInPopup.CommitChanges()
        Else
            ' Raised when no object type was picked in the popup, and nothing is created.
            Throw New Exception("*Legalább egy sort ki kell választani!")
        End If
    End Sub
#End Region
End Class
