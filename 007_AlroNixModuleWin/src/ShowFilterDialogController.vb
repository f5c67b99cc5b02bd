' In the main window, stops navigation to list views whose model has RequireCriteriaBeforeView
' set. It shows a ViewFilterContainer detail view with a dialog controller instead. On accept, the
' entered criteria are applied to the intercepted list view's collection source and that list view
' is shown. The navigation handler is attached in OnActivated. The two fields carry the
' intercepted view and its dialog from the navigation handler to the accept handler, and each new
' interception overwrites them.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Data.Filtering

Public Class ShowFilterDialogController
    Inherits WindowController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' The dialog controller created for the latest intercepted navigation.
    ''' </summary>
    Private dialogCotnroller As DialogController
    ''' <summary>
    ''' The list view that navigation created and that the filter dialog replaced. It is read again
    ''' on accept.
    ''' </summary>
    Private oldListView As View
    Public Sub New()
        MyBase.New()
        ' Only the main window gets this controller, which is where the navigation action runs.
        Me.TargetWindowType = WindowType.Main
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' In the handler, replacing CreatedView changes which view the navigation shows.
        AddHandler Me.Frame.GetController(Of ShowNavigationItemController)().ShowNavigationItemAction.Execute, AddressOf ShowNavigationItemAction_Execute
    End Sub
    Private Sub ShowNavigationItemAction_Execute(ByVal sender As Object, ByVal e As SingleChoiceActionExecuteEventArgs)
        Dim svp As ShowViewParameters = e.ShowViewParameters
        If TypeOf (svp.CreatedView) Is ListView Then
            oldListView = svp.CreatedView

            If CType(oldListView.Model, IModelListViewExtender).RequireCriteriaBeforeView Then
                Dim objectSpace As IObjectSpace = Application.CreateObjectSpace

                Dim ViewFilterContainer As ViewFilterContainer = objectSpace.CreateObject(Of ViewFilterContainer)()
                ViewFilterContainer.ObjectType = oldListView.ObjectTypeInfo.Type
                ViewFilterContainer.ViewID = oldListView.Id
                ' The default criteria are used only while no filter has been stored yet. After an
                ' accept stores AdditionalCriteria, that value fills the dialog instead. If the
                ' default is "", AdditionalCriteria is used even when it is empty.
                If CType(oldListView.Model, IModelListViewExtender).RequireCriteriaBeforeViewCriteria <> "" And CType(oldListView.Model, IModelListViewExtender).AdditionalCriteria = "" Then
                    ViewFilterContainer.Criteria = CType(oldListView.Model, IModelListViewExtender).RequireCriteriaBeforeViewCriteria
                Else
                    ViewFilterContainer.Criteria = CType(oldListView.Model, IModelListViewExtender).AdditionalCriteria
                End If

                svp.CreatedView = Application.CreateDetailView(objectSpace, ViewFilterContainer)
                ' The model caption is a format string. For example, "Filter: {0}" with list
                ' caption "Orders" gives "Filter: Orders".
                svp.CreatedView.Caption = String.Format(CType(oldListView.Model, IModelListViewExtender).RequireCriteriaBeforeViewCaption, oldListView.Caption)
                svp.TargetWindow = TargetWindow.Current
                dialogCotnroller = Application.CreateController(Of DialogController)()
                ' A new dialog controller is made on every interception, and its accept is wired
                ' to apply the filter.
                AddHandler dialogCotnroller.AcceptAction.Execute, AddressOf AcceptAction_Execute
                svp.Controllers.Add(dialogCotnroller)
            End If
        End If
    End Sub
    Private Sub AcceptAction_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs)
        Try
            Dim DV As ViewFilterContainer = CType(e.CurrentObject, ViewFilterContainer)
            ' Batching the change reloads the collection only once. The fixed key
            ' "ByViewFilterObject" replaces the earlier filter instead of adding another one.
            CType(oldListView, ListView).CollectionSource.BeginUpdateCriteria()
            CType(oldListView, ListView).CollectionSource.Criteria("ByViewFilterObject") = CriteriaEditorHelper.GetCriteriaOperator(DV.Criteria, DV.ObjectType, oldListView.ObjectSpace)
            CType(oldListView, ListView).CollectionSource.EndUpdateCriteria()
            ' Stored in the model, so the next navigation to this view fills the dialog with the
            ' last filter.
            CType(oldListView.Model, IModelListViewExtender).AdditionalCriteria = DV.Criteria
            ' The new list view uses the already filtered collection source and isn't a root view.
            ' Putting it into the accept's ShowViewParameters shows it in place of the dialog.
            e.ShowViewParameters.CreatedView = Application.CreateListView(oldListView.Id, CType(oldListView, ListView).CollectionSource, False)
        Catch ex As Exception
            ' Any error, such as criteria that can't be parsed, is shown in a message box instead
            ' of being thrown.
            MsgBox(ex.Message, , "Hiba")
        End Try
    End Sub
End Class
