' Adjusts which standard actions a frame offers according to the current view and who created the
' journal card header, and keeps a snapshot of the rows selected in the nested rows list.
' OnActivated hides link, new, delete, clone, save and process actions for the rows list, and
' disables saving, deletion, cloning and the query action in the header detail view when another
' user created the header. In the header list view it replaces the Delete action's target criteria
' so deletion needs every selected header to pass an ownership test. OnDeactivated restores the
' saved criteria and repeats the ownership test to re-enable what activation blocked. The
' selection handler, attached on activation and detached on deactivation, rebuilds the selection
' list.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.ConditionalAppearance
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports AlroNix.[Module]
Imports DevExpress.Xpo
Imports System.Windows.Forms
Imports DevExpress.XtraPrinting
Imports DevExpress.Data.Filtering

Partial Public Class GLCardVC
    Inherits ViewController

    ''' <summary>
    ''' Snapshot of the GLCardsRows objects last selected in the rows list view, rebuilt by
    ''' view_SelectionChanged.
    ''' </summary>
    Protected selection As New ArrayList

    ''' <summary>
    ''' While True, selection changes leave the snapshot untouched, so it keeps its earlier
    ''' contents.
    ''' </summary>
    Protected noselect As Boolean = False

    ''' <summary>
    ''' Delete action criteria and mode captured on activation of the header list view and written
    ''' back on deactivation.
    ''' </summary>
    Private savedDeleteCriteria As String
    Private savedDeleteCriteriaMode As TargetObjectsCriteriaMode


#Region "Init Progress Bar"

#End Region

#Region "JOURNAL CARDS actions"

    Public Sub New()
        MyBase.New()
        'This call is required by the Component Designer.
        Me.InitializeComponent()
        ' Register controls that have been added above.
        Me.RegisterActions(Me.components)
    End Sub

    Protected Overrides Sub OnActivated()
        Dim objectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim CurrentUser As User
        If objectSpace IsNot Nothing Then
            ' Loads the security user into this view's object space, so the Equals comparison
            ' against UserCreated compares objects from the same session.
            CurrentUser = objectSpace.GetObjectByKey(Of User)(objectSpace.GetKeyValue(SecuritySystem.CurrentUser))
        End If
        MyBase.OnActivated()
        AddHandler Me.View.SelectionChanged, AddressOf view_SelectionChanged
        If Me.View.Id Like "GLCardsHeader_GLCardsRows_ListView" Then
            ' A pattern without wildcard characters, so Like matches only this exact view id.
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of CloneObject.CloneObjectViewController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of ModificationsController)().Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False)
        End If
        If Me.View.Id = "GLCardsHeader_DetailView" Then
            ' The object shown by the detail view.
            Dim id As GLCardsHeader = TryCast(Me.View.SelectedObjects(0), GLCardsHeader)
            If id.UserCreated IsNot Nothing Then
                If Not id.UserCreated.Equals(CurrentUser) Then
                    Me.Frame.GetController(Of ModificationsController)().SaveAction.Active.SetItemValue("", False)
                    Me.Frame.GetController(Of ModificationsController)().SaveAndCloseAction.Active.SetItemValue("", False)
                    Me.Frame.GetController(Of ModificationsController)().SaveAndNewAction.Active.SetItemValue("", False)
                    'UPDATE DELETE
                    Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
                    Me.Frame.GetController(Of CloneObject.CloneObjectViewController)().Active.SetItemValue("", False)
                    Me.Frame.GetController(Of GLCardVC).aGLCardsQuery.Active.SetItemValue("", False)
                End If
            End If
        End If
        If Me.View.Id = "GLCardsHeader_ListView" Then
            savedDeleteCriteria = Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria
            savedDeleteCriteriaMode = Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteriaMode
            ' Parameters are embedded into the criteria string. With TrueForAll, Delete is enabled
            ' only when every selected header passes. For example, two selected headers, one
            ' created by someone else, disable Delete, unless the current user name is SysAdmin,
            ' which makes the second operand true for every object.
            Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = CriteriaOperator.Parse("UserCreated.Oid = ? or 'SysAdmin' = ?", CurrentUser.Oid.ToString, SecuritySystem.CurrentUserName).ToString()
            Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteriaMode = TargetObjectsCriteriaMode.TrueForAll
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        RemoveHandler Me.View.SelectionChanged, AddressOf view_SelectionChanged
        If Me.View.Id = "GLCardsHeader_ListView" Then
            ' Puts back the values captured in OnActivated.
            Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteria = savedDeleteCriteria
            Me.Frame.GetController(Of DeleteObjectsViewController).DeleteAction.TargetObjectsCriteriaMode = savedDeleteCriteriaMode
        End If
        If Me.appearanceController IsNot Nothing Then
            RemoveHandler Me.appearanceController.CustomApplyAppearance, AddressOf appearanceController_CustomApplyAppearance
            RemoveHandler Me.appearanceController.AppearanceApplied, AddressOf appearanceController_AppearanceApplied
        End If
        Dim objectSpace As XPObjectSpace
        Dim id As GLCardsHeader
        Dim CurrentUser As User
        If Me.View.Id = "GLCardsHeader_DetailView" Then
            objectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
            id = TryCast(Me.View.SelectedObjects(0), GLCardsHeader)
            If objectSpace IsNot Nothing Then
                CurrentUser = objectSpace.GetObjectByKey(Of User)(objectSpace.GetKeyValue(SecuritySystem.CurrentUser))
            End If
            If id.UserCreated IsNot Nothing Then
                ' The same ownership test as on activation decides whether the items blocked there
                ' are re-enabled.
                If Not id.UserCreated.Equals(CurrentUser) Then
                    ' Setting the same empty key to True clears the block that activation placed
                    ' on each action.
                    Me.Frame.GetController(Of ModificationsController)().SaveAction.Active.SetItemValue("", True)
                    Me.Frame.GetController(Of ModificationsController)().SaveAndCloseAction.Active.SetItemValue("", True)
                    Me.Frame.GetController(Of ModificationsController)().SaveAndNewAction.Active.SetItemValue("", True)
                    'UPDATE DELETE
                    Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
                    Me.Frame.GetController(Of CloneObject.CloneObjectViewController)().Active.SetItemValue("", True)
                    Me.Frame.GetController(Of GLCardVC).aGLCardsQuery.Active.SetItemValue("", True)
                End If
            End If
        End If
    End Sub

    Private Sub view_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.View Is Nothing Then
            Return
        End If
        ' Checked first because the handler can run while the controller has no view.
        If Me.View.Id Like "GLCardsHeader_GLCardsRows_ListView" And Me.noselect = False Then
            Me.selection.Clear()
            Dim obj As GLCardsRows
            ' Each selected object is taken as a GLCardsRows while it is copied into the snapshot.
            For Each obj In Me.View.SelectedObjects
                Me.selection.Add(obj)
            Next
        End If
    End Sub



#End Region
End Class
