' Window controller that adds a live count to one entry of the tree-style navigation bar and draws
' counted entries in bold. On activation it opens its own object space, finds the task list view
' model and waits for the window to process its navigation container. Whenever that container is
' processed, or its control is created, SetupNavBar finds the entry's tree node and hooks the
' tree's expand and cell-style events. Deactivation detaches every handler and disposes the object
' space and the bold font.
Imports Microsoft.VisualBasic
Imports System
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Win.Templates.ActionContainers
Imports DevExpress.Persistent.Base
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList
Imports DevExpress.ExpressApp.Xpo
Imports System.Drawing
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Win
Imports DevExpress.ExpressApp.Win.Controls

Public Class NavbarTreeList
    Inherits WindowController

    Private components As System.ComponentModel.IContainer
    Private navActionContainer As NavigationActionContainer
    Private _TreeNode As TreeListNode
    Private _ObjectSpace As XPObjectSpace
    Private _ListViewModel As IModelListView
    Private _BoldFont As Font

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Target required Windows (via the TargetXXX properties) and create their Actions.
        RegisterActions(components)

    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        _ObjectSpace = Application.CreateObjectSpace()
        _ListViewModel = Application.FindModelView("RegistryTasks_ListView_Not_Completed")

        AddHandler Window.ProcessActionContainer, New EventHandler(Of ProcessActionContainerEventArgs)(AddressOf _
            Window_ProcessActionContainer)
    End Sub

    Protected Overrides Sub OnDeactivated()
        RemoveHandler Window.ProcessActionContainer, New EventHandler(Of ProcessActionContainerEventArgs)(AddressOf _
            Window_ProcessActionContainer)
        ' Tree handlers are removed while navActionContainer still holds the container. Both
        ' unsubscribe routines reach the control through that field and do nothing once it is
        ' Nothing.
        UnsubscribeFromTreeEvents()
        UnsubscribeFromContainerEvents()
        navActionContainer = Nothing
        If _ObjectSpace IsNot Nothing Then
            _ObjectSpace.Dispose()
            _ObjectSpace = Nothing
        End If
        If _BoldFont IsNot Nothing Then
            _BoldFont.Dispose()
            _BoldFont = Nothing
        End If

        MyBase.OnDeactivated()
    End Sub

    ''' <summary>
    ''' Only navigation containers matter. The old container and its tree lose their handlers first,
    ''' so a replaced container stops calling into this controller.
    ''' </summary>
    Private Sub Window_ProcessActionContainer(ByVal sender As Object, ByVal e As ProcessActionContainerEventArgs)
        If TypeOf e.ActionContainer Is NavigationActionContainer Then
            UnsubscribeFromTreeEvents()
            UnsubscribeFromContainerEvents()
            navActionContainer = TryCast(e.ActionContainer, NavigationActionContainer)
            SubscribeToContainerEvents()
            SetupNavBar()
        End If
    End Sub

    Private Sub SubscribeToContainerEvents()
        If navActionContainer IsNot Nothing Then
            AddHandler navActionContainer.NavigationControlCreated,
                           New EventHandler(Of EventArgs)(AddressOf navigationControlCreated)
        End If
    End Sub

    Private Sub UnsubscribeFromContainerEvents()
        If navActionContainer IsNot Nothing Then
            RemoveHandler navActionContainer.NavigationControlCreated,
                          New EventHandler(Of EventArgs)(AddressOf navigationControlCreated)
        End If
    End Sub

    Private Sub navigationControlCreated(sender As Object, e As EventArgs)
        SetupNavBar()
    End Sub

    Private Sub UnsubscribeFromTreeEvents()
        If navActionContainer IsNot Nothing AndAlso TypeOf navActionContainer.NavigationControl Is _
            TreeListNavigationControl Then
            Dim navigationControl As TreeListNavigationControl = DirectCast(navActionContainer.NavigationControl, TreeListNavigationControl)
            RemoveHandler navigationControl.AfterExpand, New NodeEventHandler(AddressOf NavigationTreeList_AfterExpand)
            RemoveHandler navigationControl.NodeCellStyle, New GetCustomNodeCellStyleEventHandler(AddressOf NavigationTreeList_NodeCellStyle)
        End If
    End Sub

    Private Sub SetupNavBar()
        If navActionContainer IsNot Nothing AndAlso TypeOf navActionContainer.NavigationControl Is _
            TreeListNavigationControl Then
            Dim navigationControl As TreeListNavigationControl
            navigationControl = DirectCast(navActionContainer.NavigationControl, TreeListNavigationControl)

            Dim itemRegistryTasks As ChoiceActionItem = _
                    DirectCast(Window.GetController(Of ShowNavigationItemController)().ShowNavigationItemAction, _
                                                    ChoiceActionBase).Items.Find(("@" & "RegistryTask_ListView_Not_Completed"))
            If itemRegistryTasks IsNot Nothing Then
                _TreeNode = navigationControl.FindNodeByActionItem(itemRegistryTasks)

                ' Removing each handler before adding it keeps a single subscription, even when
                ' SetupNavBar runs both for the container and for its later-created control.
                RemoveHandler navigationControl.AfterExpand, New NodeEventHandler(AddressOf NavigationTreeList_AfterExpand)
                RemoveHandler navigationControl.NodeCellStyle, New GetCustomNodeCellStyleEventHandler(AddressOf NavigationTreeList_NodeCellStyle)
                AddHandler navigationControl.AfterExpand, New NodeEventHandler(AddressOf NavigationTreeList_AfterExpand)

                AddHandler navigationControl.NodeCellStyle, New GetCustomNodeCellStyleEventHandler(AddressOf NavigationTreeList_NodeCellStyle)

            End If
        End If
    End Sub

    Private Sub NavigationTreeList_NodeCellStyle(sender As Object, e As GetCustomNodeCellStyleEventArgs)
        ' Any first-column caption containing " [" is drawn bold; this is how a count suffix added
        ' by NavigationTreeList_AfterExpand is recognised. The bold font is built once from the
        ' first matching cell's font and then reused.
        If e.Node.GetDisplayText(e.Node.TreeList.Columns(0)).Contains(" [") Then
            If _BoldFont Is Nothing Then _BoldFont = New Font(e.Appearance.Font, FontStyle.Bold)
            e.Appearance.Font = _BoldFont
        End If
    End Sub

    ''' <summary>
    ''' Counts are refreshed only when a parent group is expanded, and only for the stored node
    ''' among that group's direct children.
    ''' </summary>
    Private Sub NavigationTreeList_AfterExpand(sender As Object, e As NodeEventArgs)

        For Each _node As TreeListNode In e.Node.Nodes
            If _node.Equals(_TreeNode) Then

                Dim _nodeCaption As String = _TreeNode.GetValue(_TreeNode.TreeList.Columns(0))

                ' Any earlier suffix is cut off first, so "Tasks [3]" becomes "Tasks" and the
                ' count is replaced, not appended twice.
                If _nodeCaption.Contains(" [") Then _nodeCaption = _nodeCaption.Remove(_nodeCaption.IndexOf(" ["))

                ' Counts objects of the list view's class whose Status is not 4 and whose
                ' HRPerson's user name matches the logged-in user, using this controller's own
                ' session.
                Dim recCount As Integer = _ObjectSpace.Session.Evaluate(_ListViewModel.ModelClass.TypeInfo.Type, New AggregateOperand("", Aggregate.Count), CriteriaOperator.Parse("Status<>4 and HRPerson.User.UserName=?", SecuritySystem.CurrentUserName))

                ' A count of 5 gives "Tasks [5]". A count of zero leaves the plain caption, which
                ' is then not drawn bold.
                If recCount > 0 Then _nodeCaption += String.Format(" [{0}]", recCount)


                _node.SetValue(_TreeNode.TreeList.Columns(0), _nodeCaption)

            End If
        Next

    End Sub

End Class
