' Hides navigation items from users according to stored NavigationItemRole rules. When the current
' user is SysAdmin, it also records the whole navigation tree as ModelNavigation rows.
' OnFrameAssigned subscribes ItemsInitialized to the window's ShowNavigationItemController, so the
' work runs after that controller has built its items. ItemsInitialized loads every rule once and
' walks each top-level item, passing the rules to RecursiveSetPermission and, for SysAdmin only,
' to RecursiveAddModelNavigation. Rules only ever deactivate items; none makes an item visible.
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Security

Public Class NavigationItemPermission
    Inherits WindowController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.new()

        'The Properties Window displays information about the selected item in the Designer.
        'To control which values will be displayed in the  Properties Window, use the Browsable attribute.

        'This call is required by the Visual Studio Component Designer.
        InitializeComponent()
        
        'Add any initialization after the InitializeComponent() call. 
        RegisterActions(Components)
    End Sub
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (Components IsNot Nothing) Then
            Components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Private components As System.ComponentModel.IContainer

    Private _navigationController As ShowNavigationItemController
    Private _ID As Long = 1
    Protected Overrides Sub OnFrameAssigned()
        MyBase.OnFrameAssigned()
        _navigationController = Frame.GetController(Of ShowNavigationItemController)()
        AddHandler _navigationController.ItemsInitialized, AddressOf ItemsInitialized
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
    End Sub
    Private Sub ItemsInitialized(ByVal sender As Object, ByVal e As EventArgs)
        ' The rules are read through this object space, while the UnitOfWork on the same data
        ' layer holds the SysAdmin delete and rebuild, which it commits by itself.
        Dim ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim uow As UnitOfWork = New UnitOfWork(ObjectSpace.Session.DataLayer)

        ' The criterion 1=1 matches every row, so all rules are loaded once here and then scanned
        ' in memory for each navigation item.
        Dim _NavigationItemRole_Collection As New XPCollection(Of NavigationItemRole)(ObjectSpace.Session, CriteriaOperator.Parse("1=1"))

        ' For SysAdmin, who rebuilds them below, every stored ModelNavigation row is deleted and
        ' committed before the rebuild, so the stored tree is replaced, not merged.
        If (SecuritySystem.CurrentUserName) = "SysAdmin" Then
            uow.Delete(New XPCollection(Of ModelNavigation)(uow))

            uow.CommitChanges()
        End If
        ' Permissions are applied before the tree is recorded, but RecursiveAddModelNavigation
        ' walks Items whatever their Active state, so hidden items are still recorded.
        For Each fi As ChoiceActionItem In _navigationController.ShowNavigationItemAction.Items
            RecursiveSetPermission(fi, _NavigationItemRole_Collection)
            If (SecuritySystem.CurrentUserName) = "SysAdmin" Then
                RecursiveAddModelNavigation(uow, Nothing, fi)
            End If
        Next
        ' Stores the ModelNavigation rows created in the loop; for other users the unit of work
        ' has nothing pending.
        uow.CommitChanges()
    End Sub
    ''' <summary>
    ''' Children are handled before their parent, and deactivating one item never changes another
    ''' item's Active state. Example: for item A holding A1 and A2, with one rule whose
    ''' ChoiceActionItemId is A1 and whose Role the user holds, only A1 is deactivated.
    ''' </summary>
    Public Sub RecursiveSetPermission(_ChoiceActionItem As ChoiceActionItem, _NavigationItemRole_Collection As XPCollection(Of NavigationItemRole))
        If _ChoiceActionItem.Items.Count > 0 Then
            For Each fi As ChoiceActionItem In _ChoiceActionItem.Items
                RecursiveSetPermission(fi, _NavigationItemRole_Collection)
            Next
        End If
        ' This item is hidden from every user other than SysAdmin, whatever the rules say.
        If _ChoiceActionItem.Id = "@NavigationItemPermission" Then
            If Not (SecuritySystem.CurrentUserName) = "SysAdmin" Then
                _ChoiceActionItem.Active.SetItemValue("", False)
            End If
        End If
        ' A rule matches by item Id, and any of its three role fields can hide the item on its
        ' own; several matching rules only repeat the same deactivation.
        For Each fi As NavigationItemRole In _NavigationItemRole_Collection
            If fi.ChoiceActionItemId = _ChoiceActionItem.Id Then

                If fi.Role IsNot Nothing Then
                    If SecuritySystemHelper.IsUserInRoleCurrentUser(fi.Role.Name) Then
                        _ChoiceActionItem.Active.SetItemValue("", False)
                    End If
                End If

                If fi.SubcontractorRoles IsNot Nothing Then
                    Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

                    ' Compares the rule's SubcontractorRoles Oid with that of each of the current
                    ' user's SubcontractorUserRoles links and hides the item on a match; the
                    ' SupportRoles block below does the same with SupportUserRoles.
                    Dim cllSubcontractorUserRoles = New XPCollection(Of SubcontractorUserRoles)(objectSpace.Session, CriteriaOperator.Parse("User.Oid=?", TryCast(DevExpress.ExpressApp.SecuritySystem.CurrentUser, User).Oid))
                    For Each itmSubcontractorUserRoles In cllSubcontractorUserRoles
                        If fi.SubcontractorRoles.Oid = itmSubcontractorUserRoles.SubcontractorRoles.Oid Then
                            _ChoiceActionItem.Active.SetItemValue("", False)
                        End If
                    Next
                End If

                If fi.SupportRoles IsNot Nothing Then

                    Dim objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

                    Dim cllSupportUserRoles = New XPCollection(Of SupportUserRoles)(objectSpace.Session, CriteriaOperator.Parse("User.Oid=?", TryCast(DevExpress.ExpressApp.SecuritySystem.CurrentUser, User).Oid))
                    For Each itmSupportUserRoles In cllSupportUserRoles
                        If fi.SupportRoles.Oid = itmSupportUserRoles.SupportRoles.Oid Then
                            _ChoiceActionItem.Active.SetItemValue("", False)
                        End If
                    Next
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates one ModelNavigation per item, depth first, with Parent set to the row made for the
    ''' enclosing item, or Nothing at the top level. Name takes the item Id, and the caption and
    ''' image name are copied. The rows are stored only when the caller commits the given
    ''' UnitOfWork.
    ''' </summary>
    Public Sub RecursiveAddModelNavigation(_uow As UnitOfWork, _ModelNavigationParent As ModelNavigation, _ChoiceActionItem As ChoiceActionItem)
        _ID += 1
        Dim _ModelNavigation As New ModelNavigation(_uow)
        _ModelNavigation.Parent = _ModelNavigationParent
        _ModelNavigation.Name = _ChoiceActionItem.Id
        _ModelNavigation.Navigation_Caption = _ChoiceActionItem.Caption
        _ModelNavigation.Navigation_ImageName = _ChoiceActionItem.ImageName
        If _ChoiceActionItem.Items.Count > 0 Then
            For Each fi As ChoiceActionItem In _ChoiceActionItem.Items
                RecursiveAddModelNavigation(_uow, _ModelNavigation, fi)
            Next
        End If
    End Sub
End Class
