' A view controller for role objects lets a user view and change which actions, navigation items
' and business classes a role may use, and on every activation it hides the actions denied to the
' current user's roles. Denied actions are stored as ModelActionRole rows and denied navigation
' items as NavigationItemRole rows. The popup actions first build a list from the application
' model, and their Execute handlers then add or delete denial rows in the role view's object space
' and commit them. The navigation popups first delete and rebuild the current user's
' ModelNavigation rows, keyed by MasterKey, and only then read them back. The list shown therefore
' always reflects the current model.
Imports System.Reflection
Imports System.Xml
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Security.Strategy
Imports DevExpress.ExpressApp.Templates
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports System.Security
Imports DevExpress.ExpressApp.SystemModule
Imports System.Linq
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Xpo

Partial Public Class RolesModelSecurity
    Inherits ViewController

    ''' <summary>
    ''' InitializeComponent creates the designer's actions in components, and RegisterActions
    ''' attaches them to this controller so their handlers below can run.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
        ' Target required Views (via the TargetXXX properties) and create their Actions.
    End Sub
    Protected Overrides Sub OnFrameAssigned()
        MyBase.OnFrameAssigned()
    End Sub
    ''' <summary>
    ''' Runs each time the controller activates for a view. It hides actions by turning off one
    ''' named key of their Active list, so the key is undone only by setting that same key back to
    ''' True.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Both BO model popup actions are switched off under the empty key on every activation, so
        ' they stay hidden unless that key is set back to True.
        Frame.GetController(Of RolesModelSecurity).aRoleBOModelDisable.Active.SetItemValue("", False)
        Frame.GetController(Of RolesModelSecurity).aRoleBOModelEnable.Active.SetItemValue("", False)

        ' Hiding by role only happens for an XPO object space. With any other kind the method
        ' returns early and no action is hidden.
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        If os Is Nothing Then
            Return
        End If

        ' With no logged-in user, or one that is not a User, nothing is hidden.
        Dim CurrentUser As User = TryCast(SecuritySystem.CurrentUser, User)
        If CurrentUser IsNot Nothing Then
            Dim p As Role
            ' Denials from all of the user's roles add up, so an action denied by any one role is
            ' hidden even if another role does not deny it.
            For Each p In CurrentUser.Roles
                '===============================================================================ACTION DISABLE
                Dim deniedActionRoles As XPCollection(Of ModelActionRole) = New XPCollection(Of ModelActionRole)(os.Session, CriteriaOperator.Parse("Role.Oid=?", p.Oid))
                For Each deniedActionRole As ModelActionRole In deniedActionRoles
                    For Each ctr As Controller In Frame.Controllers
                        ' Stored controller names come from the model, while a running
                        ' controller's name may carry a platform part. Replace drops every ".Win"
                        ' anywhere in the name, so "Mod.Win.Ctl" compares as "Mod.Ctl".
                        If Replace(ctr.Name, ".Win", "") = deniedActionRole.Action_Controller Then
                            For Each x As ActionBase In ctr.Actions
                                If x.Id = deniedActionRole.Action_ID Then
                                    ' Only the "AlroNixSecurity" item is switched off, so
                                    ' other reasons for showing or hiding the action still apply.
                                    ' To show the action again, this same key must be set back to
                                    ' True.
                                    x.Active.SetItemValue("AlroNixSecurity", False) ' Change to false to add logic dissable from action from operations
                                End If
                            Next
                        End If
                        ' The same test is made with ".Web" removed. A name with neither part
                        ' matches both tests, and setting the same key twice changes nothing.
                        If Replace(ctr.Name, ".Web", "") = deniedActionRole.Action_Controller Then
                            For Each x As ActionBase In ctr.Actions
                                If x.Id = deniedActionRole.Action_ID Then
                                    x.Active.SetItemValue("AlroNixSecurity", False) ' Change to false to add logic dissable from action from operations
                                End If
                            Next
                        End If
                    Next
                Next

            Next
        End If

    End Sub
#Region "aRoleActionEnable"
    ''' <summary>
    ''' Fills the popup with one row per model action whose controller name matches the pattern.
    ''' Action_Enabled is False when a denial row already exists for the selected role. The rows are
    ''' created in a fresh object space, so the view's object space is not touched.
    ''' </summary>
    Private Sub aRoleActionEnable_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aRoleActionEnable.CustomizePopupWindowParams
        Dim os As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim ModelActionsSource As New CollectionSource(os, GetType(ModelActions))
        Dim ModelActions As ModelActions
        ' At least one object must be selected, and only the first is used. If it is not a Role,
        ' the list stays empty.
        Dim SelectedRole As Role = TryCast(View.SelectedObjects(0), Role)
        If SelectedRole IsNot Nothing Then
            ModelActionsSource.BeginUpdateCriteria()
            ' The criterion "1=2" is never true, so the source loads no stored rows and holds only
            ' the objects added below.
            ModelActionsSource.Criteria.Add("Filter1", CriteriaOperator.Parse("1=2"))
            ModelActionsSource.EndUpdateCriteria()
            For Each modelAction As IModelAction In Application.Model.ActionDesign.Actions
                ' Only actions whose controller name starts with "AlroNix" are offered.
                If modelAction.Controller.Name Like "AlroNix*" Then
                    ModelActions = os.CreateObject(Of ModelActions)()
                    ModelActions.Action_ID = modelAction.Id
                    ModelActions.Action_Caption = modelAction.Caption
                    ModelActions.Action_ImageName = modelAction.ImageName
                    ModelActions.Action_Controller = modelAction.Controller.Name
                    ' The selected role belongs to the view's object space. GetObject brings it
                    ' into os so the Role criterion compares objects of the same space.
                    Dim lookup As ModelActionRole = os.FindObject(Of ModelActionRole)(CriteriaOperator.Parse("Action_ID=? AND Action_Controller=? AND Role=?", ModelActions.Action_ID, ModelActions.Action_Controller, os.GetObject(Of Role)(SelectedRole)))
                    If Not lookup Is Nothing Then
                        ModelActions.Action_Enabled = False
                    Else
                        ModelActions.Action_Enabled = True
                    End If
                    ModelActionsSource.Add(ModelActions)
                End If
            Next
        End If

        e.View = Application.CreateListView("ModelActions_ListView", ModelActionsSource, False)
    End Sub
    ''' <summary>
    ''' Deletes the denial row for each ticked action, which lets the action show again for the role
    ''' on the next activation. Ticked rows with no denial are skipped.
    ''' </summary>
    Private Sub aRoleActionEnable_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aRoleActionEnable.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim SelectedRole As Role = TryCast(View.SelectedObjects(0), Role)
        If SelectedRole IsNot Nothing Then
            For Each row As ModelActions In e.PopupWindow.View.SelectedObjects
                ' SelectedRole already belongs to View.ObjectSpace, the same space as os, so it is
                ' passed to the criterion directly.
                Dim lookup As ModelActionRole = os.FindObject(Of ModelActionRole)(CriteriaOperator.Parse("Action_ID=? AND Action_Controller=? AND Role=?", row.Action_ID, row.Action_Controller, SelectedRole))
                If Not lookup Is Nothing Then
                    os.Delete(lookup)
                End If
            Next
        End If
        ' The commit runs even when the selection is not a Role, and in that case there is nothing
        ' to save.
        os.CommitChanges()
    End Sub
#End Region
#Region "aRoleActionView"
    ''' <summary>
    ''' Read-only list of every "AlroNix" action with its group values. It is not filtered by the
    ''' selected role.
    ''' </summary>
    Private Sub aRoleActionView_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aRoleActionView.Execute
        Dim os As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim ModelActionsSource As New CollectionSource(os, GetType(ModelActions))
        Dim ModelActions As ModelActions
        ' The role is used only for the caption below, so this list is the same for every role.
        Dim SelectedRole As Role = TryCast(View.SelectedObjects(0), Role)
        ModelActionsSource.BeginUpdateCriteria()
        ModelActionsSource.Criteria.Add("Filter1", CriteriaOperator.Parse("1=2"))
        ModelActionsSource.EndUpdateCriteria()
        For Each modelAction As IModelAction In Application.Model.ActionDesign.Actions
            If modelAction.Controller.Name Like "AlroNix*" Then
                ModelActions = os.CreateObject(Of ModelActions)()
                ModelActions.Action_ID = modelAction.Id
                ModelActions.Action_Caption = modelAction.Caption
                ModelActions.Action_ImageName = modelAction.ImageName
                ModelActions.Action_Controller = modelAction.Controller.Name
                ModelActions.Action_SISGroup1 = TryCast(modelAction, IModelActionExtender).SISGroup1
                ModelActions.Action_SISGroup2 = TryCast(modelAction, IModelActionExtender).SISGroup2
                ModelActionsSource.Add(ModelActions)
            End If
        Next
        ' The list opens as a root view on the new object space, so edits in it do not reach the
        ' role's object space.
        e.ShowViewParameters.CreatedView = Application.CreateListView("ModelActions_ListView", ModelActionsSource, True)
        e.ShowViewParameters.CreatedView.Caption &= " (" & SelectedRole.Name & ")"
    End Sub
#End Region

#Region "aRoleNavigationEnable"
    ''' <summary>
    ''' Builds a tree of navigation rows for the single selected role. Each item the role denies,
    ''' and every item below it, is shown with Navigation_Enabled False.
    ''' </summary>
    Private Sub aRoleNavigationEnable_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aRoleNavigationEnable.CustomizePopupWindowParams
        Dim os As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
        ' uin is the current user's id, or an empty Guid when none is known. It keys this user's
        ' rows so that each rebuild clears only that user's earlier rows.
        Dim uin As Guid = CType(If(SecuritySystem.CurrentUserId Is Nothing, New Guid(), SecuritySystem.CurrentUserId), Guid)
        Dim strsql As String
        ' The PostgreSQL form quotes the table and column names so they keep their case. Other
        ' servers get the unquoted form.
        Select Case GLOBAL_SQLType
            Case eSQLType.PostgreSQL
                strsql = "delete from ""ModelNavigation"" where ""MasterKey""='" & uin.ToString & "'"
                os.Session.ExecuteNonQuery(strsql)
                os.CommitChanges()
            Case Else
                strsql = "delete from ModelNavigation where MasterKey='" & uin.ToString & "'"
                os.Session.ExecuteNonQuery(strsql)
                os.CommitChanges()
        End Select

        ' With zero or several selected objects no list is built and e.View is left unset.
        If View.SelectedObjects.Count = 1 Then
            Dim rl As Role = TryCast(View.SelectedObjects(0), Role)
            If rl IsNot Nothing Then
                ' The denials are read before the rows are built. They are matched to rows by name
                ' further down.
                Dim DeniedNavigationItems As XPCollection(Of NavigationItemRole) = New XPCollection(Of NavigationItemRole)(os.Session, CriteriaOperator.Parse("Role.Oid=?", rl.Oid))
                ' Each top-level navigation item starts its own walk with no parent.
                ' RecursiveAddModelNavigation saves every node through uow.
                For Each nav As IModelNavigationItem In CType(Application.Model, IModelApplicationNavigationItems).NavigationItems.Items
                    RecursiveAddModelNavigation(uow, uin, Nothing, nav)
                Next
                uow.CommitChanges()

                ' The rows are read back through os, not uow, filtered to this user's MasterKey
                ' and sorted by Index.
                Dim ModelNavigationItemsSource As CollectionSource = New CollectionSource(os, GetType(ModelNavigation))
                ModelNavigationItemsSource.BeginUpdateCriteria()
                ModelNavigationItemsSource.Criteria.Add("Filter1", CriteriaOperator.Parse("MasterKey=?", uin))
                ModelNavigationItemsSource.EndUpdateCriteria()
                ModelNavigationItemsSource.Sorting.Add(New SortProperty("Index", DevExpress.Xpo.DB.SortingDirection.Ascending))

                ' Each stored row is compared with every denial by name. For example, a denial on
                ' a group named "Reports" marks that row and every row under it as disabled. These
                ' flags are set in memory for display only.
                For Each row As ModelNavigation In ModelNavigationItemsSource.Collection
                    For Each ncp As NavigationItemRole In DeniedNavigationItems
                        If ncp.ChoiceActionItemId = row.Name Then
                            RecursiveDeny(row)
                        End If
                    Next
                Next

                e.View = Application.CreateListView("ModelNavigation_ListView", ModelNavigationItemsSource, False)
                If rl IsNot Nothing Then
                    e.View.Caption = e.View.Caption & " (" & rl.Name & ")"
                End If
            End If
        End If
        ' The rows were already committed node by node, so disposing the unit of work here loses
        ' nothing.
        uow.Dispose()
    End Sub
    ''' <summary>
    ''' Removes the denial for every pair of a selected role and a ticked item. A child's own denial
    ''' is a separate row, so clearing a parent's denial leaves that child hidden.
    ''' </summary>
    Private Sub aRoleNavigationEnable_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aRoleNavigationEnable.Execute
        Dim navigationDenial As NavigationItemRole
        Dim viewObjectSpace As IObjectSpace = View.ObjectSpace
        For Each row_rl As Role In View.SelectedObjects
            For Each row_na As ModelNavigation In e.PopupWindow.View.SelectedObjects
                navigationDenial = viewObjectSpace.FindObject(Of NavigationItemRole)(CriteriaOperator.Parse("Role.Oid=? and ChoiceActionItemId=?", row_rl.Oid, row_na.Name))
                If Not navigationDenial Is Nothing Then
                    viewObjectSpace.Delete(navigationDenial)
                End If
            Next
        Next
        viewObjectSpace.CommitChanges()
    End Sub
#End Region
#Region "aRoleNavigationDisable"

    ''' <summary>
    ''' Builds the same role-specific tree as the enable popup, so the user can tick the items to
    ''' deny.
    ''' </summary>
    Private Sub aRoleNavigationDisable_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aRoleNavigationDisable.CustomizePopupWindowParams
        Dim os As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(os.Session.DataLayer)
        Dim uin As Guid = CType(If(SecuritySystem.CurrentUserId Is Nothing, New Guid(), SecuritySystem.CurrentUserId), Guid)
        Dim strsql As String
        Select Case GLOBAL_SQLType
            Case eSQLType.PostgreSQL
                strsql = "delete from ""ModelNavigation"" where ""MasterKey""='" & uin.ToString & "'"
                os.Session.ExecuteNonQuery(strsql)
                os.CommitChanges()
            Case Else
                strsql = "delete from ModelNavigation where MasterKey='" & uin.ToString & "'"
                os.Session.ExecuteNonQuery(strsql)
                os.CommitChanges()
        End Select

        If View.SelectedObjects.Count = 1 Then
            Dim rl As Role = TryCast(View.SelectedObjects(0), Role)
            If rl IsNot Nothing Then
                Dim DeniedNavigationItems As XPCollection(Of NavigationItemRole) = New XPCollection(Of NavigationItemRole)(os.Session, CriteriaOperator.Parse("Role.Oid=?", rl.Oid))
                For Each nav As IModelNavigationItem In CType(Application.Model, IModelApplicationNavigationItems).NavigationItems.Items
                    RecursiveAddModelNavigation(uow, uin, Nothing, nav)
                Next
                ' The nodes were already committed through uow inside RecursiveAddModelNavigation,
                ' so this commit of os only saves what os itself holds.
                os.CommitChanges()

                Dim ModelNavigationItemsSource As CollectionSource = New CollectionSource(os, GetType(ModelNavigation))
                ModelNavigationItemsSource.BeginUpdateCriteria()
                ModelNavigationItemsSource.Criteria.Add("Filter1", CriteriaOperator.Parse("MasterKey=?", uin))
                ModelNavigationItemsSource.EndUpdateCriteria()
                ModelNavigationItemsSource.Sorting.Add(New SortProperty("Index", DevExpress.Xpo.DB.SortingDirection.Ascending))

                For Each row As ModelNavigation In ModelNavigationItemsSource.Collection
                    For Each ncp As NavigationItemRole In DeniedNavigationItems
                        If ncp.ChoiceActionItemId = row.Name Then
                            RecursiveDeny(row)
                        End If
                    Next
                Next

                e.View = Application.CreateListView("ModelNavigation_ListView", ModelNavigationItemsSource, False)
                If rl IsNot Nothing Then
                    e.View.Caption = e.View.Caption & " (" & rl.Name & ")"
                End If
            End If
        End If
        uow.Dispose()
    End Sub
    ''' <summary>
    ''' Adds a denial for every pair of a selected role and a ticked item that lacks one. Pairs
    ''' already denied are left alone, so no duplicate rows are made.
    ''' </summary>
    Private Sub aRoleNavigationDisable_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aRoleNavigationDisable.Execute
        Dim navigationDenial As NavigationItemRole
        Dim viewObjectSpace As IObjectSpace = View.ObjectSpace
        For Each row_rl As Role In View.SelectedObjects
            For Each row_na As ModelNavigation In e.PopupWindow.View.SelectedObjects
                navigationDenial = viewObjectSpace.FindObject(Of NavigationItemRole)(CriteriaOperator.Parse("Role.Oid=? and ChoiceActionItemId=?", row_rl.Oid, row_na.Name))
                If navigationDenial Is Nothing Then
                    navigationDenial = viewObjectSpace.CreateObject(Of NavigationItemRole)()
                    ' GetObject places the role in the same object space as the new denial before
                    ' it is linked.
                    navigationDenial.Role = viewObjectSpace.GetObject(Of Role)(row_rl)
                    navigationDenial.ChoiceActionItemId = row_na.Name
                End If
            Next
        Next
        viewObjectSpace.CommitChanges()
    End Sub
#End Region
#Region "aRoleNavigationView"
    ''' <summary>
    ''' Shows the navigation rows with the selected role's denials applied.
    ''' </summary>
    Private Sub aRoleNavigationView_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aRoleNavigationView.Execute
        Dim os As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)

        ' Unlike the popups, this source has no MasterKey filter and no rows are rebuilt here. It
        ' lists whatever ModelNavigation rows are stored at that moment.
        Dim ModelNavigationItemsSource As CollectionSource = New CollectionSource(os, GetType(ModelNavigation))
        Dim rl As Role = TryCast(View.SelectedObjects(0), Role)
        ' The first selected object must be a Role, because its Oid and Name are read.
        Dim DeniedNavigationItems As XPCollection(Of NavigationItemRole) = New XPCollection(Of NavigationItemRole)(os.Session, CriteriaOperator.Parse("Role.Oid=?", rl.Oid))

        For Each row As ModelNavigation In ModelNavigationItemsSource.Collection
            For Each ncp As NavigationItemRole In DeniedNavigationItems
                If ncp.ChoiceActionItemId = row.Name Then
                    RecursiveDeny(row)
                End If
            Next
        Next

        e.ShowViewParameters.CreatedView = Application.CreateListView("ModelNavigation_ListView", ModelNavigationItemsSource, True)
        e.ShowViewParameters.CreatedView.Caption &= " (" & rl.Name & ")"
    End Sub
    ''' <summary>
    ''' Creates one ModelNavigation row per model node, depth first, and links each row to its
    ''' parent row. For example, a group with two items gives three rows, and the group's row is the
    ''' Parent of both. Each node is committed before its children are created.
    ''' </summary>
    Public Sub RecursiveAddModelNavigation(ByVal _uow As UnitOfWork, ByVal _MasterKey As Guid, ByVal _ModelNavigationParent As ModelNavigation, ByVal _IModelNavigationItem As IModelNavigationItem)
        Dim ModelNavigationItems As ModelNavigation = New ModelNavigation(_uow)
        ModelNavigationItems.Parent = _ModelNavigationParent
        ModelNavigationItems.Name = _IModelNavigationItem.Id
        ModelNavigationItems.Navigation_Caption = _IModelNavigationItem.Caption
        ModelNavigationItems.Navigation_ImageName = _IModelNavigationItem.ImageName
        ModelNavigationItems.MasterKey = _MasterKey

        _uow.CommitChanges()

        If _IModelNavigationItem.Items.Count > 0 Then
            For Each childItem As IModelNavigationItem In _IModelNavigationItem.Items
                RecursiveAddModelNavigation(_uow, _MasterKey, ModelNavigationItems, childItem)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sets Navigation_Enabled to False on the row and on all of its descendants. Nothing is
    ''' committed here, so the change lives only in the caller's object space.
    ''' </summary>
    Public Sub RecursiveDeny(ByVal _ModelNavigation As ModelNavigation)
        _ModelNavigation.Navigation_Enabled = False
        If _ModelNavigation.Children.Count > 0 Then
            For Each childRow As ModelNavigation In _ModelNavigation.Children
                RecursiveDeny(childRow)
            Next
        End If
    End Sub
#End Region
#Region "aRoleBOModelEnable"
    ''' <summary>
    ''' Lists every business class whose name matches the pattern, with its group and popup settings
    ''' copied from the model. Unlike the action popups, the list does not depend on any role.
    ''' </summary>
    Private Sub aRoleBOModelEnable_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aRoleBOModelEnable.CustomizePopupWindowParams
        Dim os As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim ModelBOModelSource As New CollectionSource(os, GetType(ModelBOModel))
        Dim ModelBOModel As ModelBOModel
        ModelBOModelSource.BeginUpdateCriteria()
        ModelBOModelSource.Criteria.Add("Filter1", CriteriaOperator.Parse("1=2"))
        ModelBOModelSource.EndUpdateCriteria()
        For Each modelClass As IModelClass In Application.Model.BOModel
            If modelClass.Name Like "AlroNix*" Then
                ModelBOModel = os.CreateObject(Of ModelBOModel)()
                ModelBOModel.BOModel_ID = modelClass.Name
                ModelBOModel.BOModel_Caption = modelClass.Caption
                ModelBOModel.BOModel_ImageName = modelClass.ImageName
                ModelBOModel.BOModel_SISGroup1 = TryCast(modelClass, IModelClassAllowSort).SISGroup1
                ModelBOModel.BOModel_SISGroup2 = TryCast(modelClass, IModelClassAllowSort).SISGroup2
                ' The TryCast result is used directly, so each class node is assumed to implement
                ' IModelClassAllowSort.
                ModelBOModel.BOModel_NonPersistent = TryCast(modelClass, IModelClassAllowSort).NonPersistent
                ModelBOModel.BOModel_IsPopup = TryCast(modelClass, IModelClassAllowSort).IsPopup
                ModelBOModelSource.Add(ModelBOModel)
            End If
        Next
        e.View = Application.CreateListView("ModelBOModel_ListView", ModelBOModelSource, False)
    End Sub
    Private Sub aRoleBOModelEnable_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aRoleBOModelEnable.Execute
    End Sub
#End Region
#Region "aRoleBOModelView"
    ''' <summary>
    ''' Lists the "AlroNix" classes, then clears a permission flag for each Deny entry the role holds.
    ''' Any other modifier leaves the flag as the object was created.
    ''' </summary>
    Private Sub aRoleBOModelView_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aRoleBOModelView.Execute
        Dim os As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim ModelBOModelSource As New CollectionSource(os, GetType(ModelBOModel))
        Dim ModelBOModel As ModelBOModel
        Dim SelectedRole As Role = TryCast(View.SelectedObjects(0), Role)
        Dim Permissions As IPermission
        Dim Xdoc As New XmlDocument()
        ' With no resolver, loading the permission XML cannot fetch any external entity or DTD.
        Xdoc.XmlResolver = Nothing
        Dim NodIPermission As XmlNodeList
        Dim itm As XmlNode
        Dim accessItem As XmlNode
        Dim banderaID As Long = 0
        ModelBOModelSource.BeginUpdateCriteria()
        ModelBOModelSource.Criteria.Add("Filter1", CriteriaOperator.Parse("1=2"))
        ModelBOModelSource.EndUpdateCriteria()
        For Each modelClass As IModelClass In Application.Model.BOModel
            If modelClass.Name Like "AlroNix*" Then
                ModelBOModel = os.CreateObject(Of ModelBOModel)()
                ModelBOModel.BOModel_ID = modelClass.Name
                ModelBOModel.BOModel_Caption = modelClass.Caption
                ModelBOModel.BOModel_ImageName = modelClass.ImageName
                ModelBOModel.BOModel_SISGroup1 = TryCast(modelClass, IModelClassAllowSort).SISGroup1
                ModelBOModel.BOModel_SISGroup2 = TryCast(modelClass, IModelClassAllowSort).SISGroup2
                ModelBOModel.BOModel_NonPersistent = TryCast(modelClass, IModelClassAllowSort).NonPersistent
                ModelBOModel.BOModel_IsPopup = TryCast(modelClass, IModelClassAllowSort).IsPopup
                ModelBOModelSource.Add(ModelBOModel)
            End If
        Next
        ' Each permission is written to XML and loaded into the same document, replacing the
        ' previous permission's content.
        Dim accessName As String
        For Each Permissions In SelectedRole.Permissions
            Xdoc.LoadXml(Permissions.ToXml().ToString)
            ' The path is relative to the document node, so it matches only a root element named
            ' IPermission. A permission whose root has another name changes no flag.
            NodIPermission = Xdoc.SelectNodes("IPermission")
            For Each itm In NodIPermission
                banderaID = 0
                ' Each ParticularAccessItem must carry objectType, access and modifier attributes.
                ' If one is missing, reading its Value throws.
                For Each accessItem In itm.SelectNodes("ParticularAccessItem")
                    For Each ModelBOModel In ModelBOModelSource.List
                        ' Items are matched to rows by class name. For example, objectType "X"
                        ' with access "Write" and modifier "Deny" sets BOModel_Write to False on
                        ' row X.
                        If ModelBOModel.BOModel_ID = accessItem.Attributes("objectType").Value.ToString() Then
                            accessName = accessItem.Attributes("access").Value.ToString()
                            ' Access names other than these five are ignored.
                            Select Case accessName
                                Case "Create"
                                    If accessItem.Attributes("modifier").Value.ToString() = "Deny" Then
                                        ModelBOModel.BOModel_Create = False
                                    End If
                                Case "Read"
                                    If accessItem.Attributes("modifier").Value.ToString() = "Deny" Then
                                        ModelBOModel.BOModel_Read = False
                                    End If
                                Case "Write"
                                    If accessItem.Attributes("modifier").Value.ToString() = "Deny" Then
                                        ModelBOModel.BOModel_Write = False
                                    End If
                                Case "Delete"
                                    If accessItem.Attributes("modifier").Value.ToString() = "Deny" Then
                                        ModelBOModel.BOModel_Delete = False
                                    End If
                                Case "Navigate"
                                    If accessItem.Attributes("modifier").Value.ToString() = "Deny" Then
                                        ModelBOModel.BOModel_Navigate = False
                                    End If
                            End Select
                        End If
                    Next
                Next
            Next
        Next
        e.ShowViewParameters.CreatedView = Application.CreateListView("ModelBOModel_ListView", ModelBOModelSource, True)
        e.ShowViewParameters.CreatedView.Caption &= " (" & SelectedRole.Name & ")"
    End Sub
#End Region
#Region "aRoleActionDisable"
    ''' <summary>
    ''' Builds the same action list as the enable popup, marking actions already denied for the
    ''' selected role. Unlike that popup, it builds the rows without first checking that the
    ''' selection is a Role.
    ''' </summary>
    Private Sub aRoleActionDisable_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aRoleActionDisable.CustomizePopupWindowParams
        Dim os As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim ModelActionsSource As New CollectionSource(os, GetType(ModelActions))
        Dim ModelActions As ModelActions
        Dim SelectedRole As Role = TryCast(View.SelectedObjects(0), Role)
        ModelActionsSource.BeginUpdateCriteria()
        ModelActionsSource.Criteria.Add("Filter1", CriteriaOperator.Parse("1=2"))
        ModelActionsSource.EndUpdateCriteria()
        For Each modelAction As IModelAction In Application.Model.ActionDesign.Actions
            If modelAction.Controller.Name Like "AlroNix*" Then
                ModelActions = os.CreateObject(Of ModelActions)()
                ModelActions.Action_ID = modelAction.Id
                ModelActions.Action_Caption = modelAction.Caption
                ModelActions.Action_ImageName = modelAction.ImageName
                ModelActions.Action_Controller = modelAction.Controller.Name
                Dim lookup As ModelActionRole = os.FindObject(Of ModelActionRole)(CriteriaOperator.Parse("Action_ID=? AND Action_Controller=? AND Role=?", ModelActions.Action_ID, ModelActions.Action_Controller, os.GetObject(Of Role)(SelectedRole)))
                If Not lookup Is Nothing Then
                    ModelActions.Action_Enabled = False
                Else
                    ModelActions.Action_Enabled = True
                End If
                ModelActionsSource.Add(ModelActions)
            End If
        Next
        e.View = Application.CreateListView("ModelActions_ListView", ModelActionsSource, False)
    End Sub
    ''' <summary>
    ''' Adds a denial row for each ticked action that lacks one. The next OnActivated for a user
    ''' holding this role then hides that action.
    ''' </summary>
    Private Sub aRoleActionDisable_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aRoleActionDisable.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim SelectedRole As Role = TryCast(View.SelectedObjects(0), Role)
        If SelectedRole IsNot Nothing Then
            For Each row As ModelActions In e.PopupWindow.View.SelectedObjects
                Dim lookup As ModelActionRole = os.FindObject(Of ModelActionRole)(CriteriaOperator.Parse("Action_ID=? AND Action_Controller=? AND Role=?", row.Action_ID, row.Action_Controller, SelectedRole))
                If lookup Is Nothing Then
                    ' The new row is created directly in the object space's session with the role
                    ' and action keys that OnActivated and the lookups above match on.
                    lookup = New ModelActionRole(os.Session)
                    With lookup
                        .Role = SelectedRole
                        .Action_Controller = row.Action_Controller
                        .Action_ID = row.Action_ID
                    End With
                End If
            Next
        End If
        os.CommitChanges()
    End Sub
#End Region
End Class
