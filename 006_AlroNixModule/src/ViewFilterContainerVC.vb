' Adds a criteria step in front of list views whose model sets RequireCriteriaBeforeView.
' aInitCriteria stores the list view in oldListView and puts a ViewFilterContainer detail view in
' its place. In that detail view the criteria are edited, saved as ViewFilterContainerSaved,
' loaded, deleted or reset to the model default. aFindRecords then accepts, and
' AcceptAction_Execute rebuilds the stored list view over a collection source filtered by those
' criteria, so aInitCriteria must run first.
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Model
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Partial Public Class ViewFilterContainerVC
    Inherits ViewController

    ''' <summary>
    ''' Dialog controller that aInitCriteria attaches to the filter detail view.
    ''' </summary>
    Dim dialogCotnroller As DialogController
    ''' <summary>
    ''' Set only by aInitCriteria; AcceptAction_Execute rebuilds this view, so it must be set before
    ''' any accept.
    ''' </summary>
    Dim oldListView As View

    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' The filter detail view hides the dialog's accept and cancel actions, the refresh action
        ' and the modification actions, leaving aFindRecords to run the search; OnDeactivated
        ' restores them.
        If MyBase.View.Id = "ViewFilterContainer_DetailView" Then
            If Not MyBase.Frame.GetController(Of DialogController)() Is Nothing Then
                MyBase.Frame.GetController(Of DialogController)().AcceptAction.Active.SetItemValue("", False)
                MyBase.Frame.GetController(Of DialogController)().CancelAction.Active.SetItemValue("", False)
            End If
            If Not MyBase.Frame.GetController(Of RefreshController)() Is Nothing Then
                MyBase.Frame.GetController(Of RefreshController)().Active.SetItemValue("", False)
            End If
            MyBase.Frame.GetController(Of ModificationsController)().Active.SetItemValue("", False)
        End If
        ' The action is off on every view and is switched back on below only for list views that
        ' require criteria; both calls use the empty key, so the later True replaces this False.
        MyBase.Frame.GetController(Of ViewFilterContainerVC)().aInitCriteria.Active.SetItemValue("", False)
        If TypeOf MyBase.View Is ListView Then
            Dim modelListViewShortIsDefaultExtender As IModelListViewExtender = TryCast(MyBase.View.Model, IModelListViewExtender)
            If modelListViewShortIsDefaultExtender IsNot Nothing Then
                ' Such views drop the default year filter and switch to Client data access, and
                ' SaveModel keeps these model edits.
                If modelListViewShortIsDefaultExtender.RequireCriteriaBeforeView Then
                    modelListViewShortIsDefaultExtender.DefaultDateYearInFilter = False
                    TryCast(MyBase.View.Model, IModelListView).DataAccessMode = CollectionSourceDataAccessMode.Client
                    MyBase.View.SaveModel()
                    MyBase.Frame.GetController(Of ViewFilterContainerVC)().aInitCriteria.Active.SetItemValue("", True)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Restores what OnActivated hid on the filter detail view, under the same empty key.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If MyBase.View.Id = "ViewFilterContainer_DetailView" Then
            If Not MyBase.Frame.GetController(Of DialogController)() Is Nothing Then
                MyBase.Frame.GetController(Of DialogController)().AcceptAction.Active.SetItemValue("", True)
                MyBase.Frame.GetController(Of DialogController)().CancelAction.Active.SetItemValue("", True)
            End If
            If Not MyBase.Frame.GetController(Of RefreshController)() Is Nothing Then
                MyBase.Frame.GetController(Of RefreshController)().Active.SetItemValue("", True)
            End If
            MyBase.Frame.GetController(Of ModificationsController)().Active.SetItemValue("", True)
        End If
    End Sub
    ''' <summary>
    ''' Copies RequireCriteriaBeforeViewCriteria from the first application view whose Id equals the
    ''' filter's ViewID; a match that is not an IModelListViewExtender leaves Criteria unchanged.
    ''' </summary>
    Private Sub aResetRequireCriteriaBeforeView_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aResetRequireCriteriaBeforeView.Execute
        Dim currentFilterObject As ViewFilterContainer = TryCast(MyBase.View.SelectedObjects(0), ViewFilterContainer)
        Dim md As IModelListViewExtender = TryCast(MyBase.View.Model, IModelListViewExtender)
        For Each myView As DevExpress.ExpressApp.Model.IModelView In MyBase.Application.Model.Views
            If myView.Id = currentFilterObject.ViewID Then
                If TypeOf myView Is IModelListViewExtender Then
                    currentFilterObject.Criteria = TryCast(myView, IModelListViewExtender).RequireCriteriaBeforeViewCriteria
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The accept action was hidden in OnActivated, so it is reactivated before DoExecute; without
    ''' a dialog controller the handler is called directly.
    ''' </summary>
    Private Sub aFindRecords_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFindRecords.Execute
        If Not MyBase.Frame.GetController(Of DialogController)() Is Nothing Then
            MyBase.Frame.GetController(Of DialogController)().AcceptAction.Active.SetItemValue("", True)
            MyBase.Frame.GetController(Of DialogController)().AcceptAction.DoExecute()
        Else
            AcceptAction_Execute(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' The popup object only collects ShortName and IsPublic; aSaveCriteria_Execute copies those
    ''' values and does not commit this object space.
    ''' </summary>
    Private Sub aSaveCriteria_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aSaveCriteria.CustomizePopupWindowParams
        Dim objectSpace As XPObjectSpace = CType(MyBase.Application.CreateObjectSpace, XPObjectSpace)
        Dim filterContainerSaveObject As ViewFilterContainerSaved = objectSpace.CreateObject(Of ViewFilterContainerSaved)()
        e.View = MyBase.Application.CreateDetailView(objectSpace, "ViewFilterContainerSaved_DetailView", False, filterContainerSaveObject)
    End Sub

    ''' <summary>
    ''' The stored record is created in the detail view's own object space. It combines the ViewID
    ''' and Criteria of the edited filter with the popup's name and visibility, then it is committed
    ''' and the view is refreshed.
    ''' </summary>
    Private Sub aSaveCriteria_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aSaveCriteria.Execute
        Dim objectSpace As XPObjectSpace
        objectSpace = TryCast(MyBase.View.ObjectSpace, XPObjectSpace)
        Dim currentFilterObject As ViewFilterContainer = TryCast(MyBase.View.SelectedObjects(0), ViewFilterContainer)
        Dim saveCriteria As ViewFilterContainerSaved = TryCast(e.PopupWindow.View.SelectedObjects(0), ViewFilterContainerSaved)
        Dim filterContainerObject As ViewFilterContainerSaved = objectSpace.CreateObject(Of ViewFilterContainerSaved)()

        filterContainerObject.ViewID = currentFilterObject.ViewID
        filterContainerObject.ShortName = saveCriteria.ShortName
        filterContainerObject.IsPublic = saveCriteria.IsPublic
        filterContainerObject.Criteria = currentFilterObject.Criteria
        objectSpace.CommitChanges()
        MyBase.View.Refresh()
    End Sub

    ''' <summary>
    ''' Only the first selected saved row is used; with none selected the criteria stay as they are,
    ''' and nothing is committed here.
    ''' </summary>
    Private Sub aLoadCriteria_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aLoadCriteria.Execute
        Dim currentFilterObject As ViewFilterContainer = TryCast(MyBase.View.SelectedObjects(0), ViewFilterContainer)
        Dim savedCriteriaLisView As DevExpress.ExpressApp.Editors.ListPropertyEditor = CType(TryCast(MyBase.View, DetailView).FindItem("ViewFilterContainerSaved"), DevExpress.ExpressApp.Editors.ListPropertyEditor)
        If savedCriteriaLisView.ListView.SelectedObjects.Count > 0 Then
            currentFilterObject.Criteria = TryCast(savedCriteriaLisView.ListView.SelectedObjects(0), ViewFilterContainerSaved).Criteria
        End If
    End Sub

    ''' <summary>
    ''' All selected objects are deleted and then committed in one CommitChanges.
    ''' </summary>
    Private Sub aDeleteCriteria_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aDeleteCriteria.Execute
        Dim objectSpace As XPObjectSpace = TryCast(MyBase.View.ObjectSpace, XPObjectSpace)
        Dim currentFilterObject As ViewFilterContainerSaved = TryCast(MyBase.View.SelectedObjects(0), ViewFilterContainerSaved)
        For Each currentFilterObject In MyBase.View.SelectedObjects
            objectSpace.Delete(currentFilterObject)
        Next
        objectSpace.CommitChanges()
    End Sub

    ''' <summary>
    ''' The new ViewFilterContainer lives in a fresh object space that the created detail view uses,
    ''' and that detail view replaces the list view in the current window.
    ''' </summary>
    Private Sub aInitCriteria_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aInitCriteria.Execute
        Dim objectSpace As XPObjectSpace = CType(MyBase.Application.CreateObjectSpace, XPObjectSpace)
        oldListView = MyBase.View
        Dim filterContainerObject As ViewFilterContainer = objectSpace.CreateObject(Of ViewFilterContainer)()
        Dim showViewParameters As ShowViewParameters = e.ShowViewParameters
        filterContainerObject.ObjectType = oldListView.ObjectTypeInfo.Type
        filterContainerObject.ViewID = oldListView.Id
        ' Starts from the criteria last accepted, which AcceptAction_Execute writes back to
        ' AdditionalCriteria.
        filterContainerObject.Criteria = CType(oldListView.Model, IModelListViewExtender).AdditionalCriteria
        showViewParameters.CreatedView = MyBase.Application.CreateDetailView(objectSpace, filterContainerObject)
        ' The model caption is a format string that takes the list caption as {0}: "Filter: {0}"
        ' on a view titled "Orders" gives "Filter: Orders".
        showViewParameters.CreatedView.Caption = String.Format(CType(oldListView.Model, IModelListViewExtender).RequireCriteriaBeforeViewCaption, oldListView.Caption)
        showViewParameters.TargetWindow = TargetWindow.Current
        dialogCotnroller = MyBase.Application.CreateController(Of DialogController)()
        AddHandler dialogCotnroller.AcceptAction.Execute, AddressOf AcceptAction_Execute
        showViewParameters.Controllers.Add(dialogCotnroller)
    End Sub
    Private Sub AcceptAction_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs)
        Dim objectSpace As XPObjectSpace = Nothing
        Try

            Dim filterContainerObject As ViewFilterContainer = CType(e.CurrentObject, ViewFilterContainer)
            objectSpace = CType(MyBase.Application.CreateObjectSpace, XPObjectSpace)
            Dim listViewModel As IModelListView = TryCast(oldListView.Model, IModelListView)
            Dim classInfo As IModelClass = listViewModel.ModelClass
            Dim filteredCollectionSource As New CollectionSource(objectSpace, classInfo.TypeInfo.Type)
            ' The criterion goes in under the key ByViewFilterObject inside one
            ' Begin/EndUpdateCriteria pair, parsed from the criteria string against the filter's
            ' ObjectType.
            filteredCollectionSource.BeginUpdateCriteria()
            filteredCollectionSource.Criteria("ByViewFilterObject") = CriteriaEditorHelper.GetCriteriaOperator(filterContainerObject.Criteria, filterContainerObject.ObjectType, objectSpace)
            filteredCollectionSource.EndUpdateCriteria()
            CType(oldListView.Model, IModelListViewExtender).AdditionalCriteria = filterContainerObject.Criteria

            ' Reusing oldListView.Id keeps that view's model settings for the rebuilt list.
            e.ShowViewParameters.CreatedView = MyBase.Application.CreateListView(oldListView.Id, filteredCollectionSource, True)
            e.ShowViewParameters.TargetWindow = TargetWindow.Current

        Catch ex As Exception
            ' Any exception is shown by its message in a message box rather than raised, and the
            ' object space is disposed only when no view was created over it.
            MsgBox(ex.Message, , "Hiba")
            If objectSpace IsNot Nothing AndAlso e.ShowViewParameters.CreatedView Is Nothing Then
                objectSpace.Dispose()
            End If
        End Try


    End Sub


End Class
