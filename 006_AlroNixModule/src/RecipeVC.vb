' Adds two popup actions to the recipe line list views. The first overwrites the row groups of the
' selected lines; the second turns chosen services into new "other" lines of the recipe.
' OnActivated enables each action by view id and hooks SelectionChanged, which copies the
' selection into _selection. While the row-group popup is open, _noselect freezes that copy, so
' Execute works on the rows chosen before the popup opened. Cancel, the end of Execute and the
' empty-selection error all release the freeze.
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Xpo
Imports System.Linq
Imports DevExpress.Data.Filtering
Public Class RecipeVC
    Inherits ViewController


    Public Sub New()
        '
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        RegisterActions(Components)
    End Sub
    ''' <summary>
    ''' Snapshot of the selected lines that aRecipe_ChangeRowGroups_Execute iterates instead of
    ''' View.SelectedObjects.
    ''' </summary>
    Protected _selection As New ArrayList
    ''' <summary>
    ''' True from when the row-group popup is built until it is cancelled or executed; while set,
    ''' selection changes leave _selection untouched.
    ''' </summary>
    Protected _noselect As Boolean = False

#Region "Activate - Deactivate "
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Both actions start inactive under the same empty key, so the view-id checks below switch
        ' them on by overwriting that key; other views keep both off and get no handler.
        Me.Frame.GetController(Of RecipeVC).aRecipe_ChangeRowGroups.Active.SetItemValue("", False)
        Me.Frame.GetController(Of RecipeVC).aInsertServicesToRecipe.Active.SetItemValue("", False)

        If View.Id = "Recipe_RecipeTo_ListView" Then
            Me.Frame.GetController(Of RecipeVC).aRecipe_ChangeRowGroups.Active.SetItemValue("", True)
            AddHandler View.SelectionChanged, AddressOf RecipeLines_SelectionChange
        End If
        If View.Id = "Recipe_RecipeToOther_ListView" Then
            Me.Frame.GetController(Of RecipeVC).aInsertServicesToRecipe.Active.SetItemValue("", True)
            Me.Frame.GetController(Of RecipeVC).aRecipe_ChangeRowGroups.Active.SetItemValue("", True)
            AddHandler View.SelectionChanged, AddressOf RecipeLines_SelectionChange
        End If
        If View.Id = "Recipe_RecipeFrom_ListView" Then
            Me.Frame.GetController(Of RecipeVC).aRecipe_ChangeRowGroups.Active.SetItemValue("", True)
            AddHandler View.SelectionChanged, AddressOf RecipeLines_SelectionChange
        End If
        If View.Id = "Recipe_RecipeFromOther_ListView" Then
            Me.Frame.GetController(Of RecipeVC).aRecipe_ChangeRowGroups.Active.SetItemValue("", True)
            AddHandler View.SelectionChanged, AddressOf RecipeLines_SelectionChange

        End If

    End Sub
    Protected Overrides Sub OnDeactivated()

        MyBase.OnDeactivated()
        ' Mirrors the four checks in OnActivated so each view that was hooked there loses its
        ' SelectionChanged handler.
        If View.Id = "Recipe_RecipeTo_ListView" Then
            Me.Frame.GetController(Of RecipeVC).aRecipe_ChangeRowGroups.Active.SetItemValue("", False)
            RemoveHandler View.SelectionChanged, AddressOf RecipeLines_SelectionChange
        End If
        If View.Id = "Recipe_RecipeToOther_ListView" Then
            Me.Frame.GetController(Of RecipeVC).aRecipe_ChangeRowGroups.Active.SetItemValue("", False)
            RemoveHandler View.SelectionChanged, AddressOf RecipeLines_SelectionChange
        End If
        If View.Id = "Recipe_RecipeFrom_ListView" Then
            Me.Frame.GetController(Of RecipeVC).aRecipe_ChangeRowGroups.Active.SetItemValue("", False)
            RemoveHandler View.SelectionChanged, AddressOf RecipeLines_SelectionChange
        End If
        If View.Id = "Recipe_RecipeFromOther_ListView" Then
            Me.Frame.GetController(Of RecipeVC).aRecipe_ChangeRowGroups.Active.SetItemValue("", False)
            RemoveHandler View.SelectionChanged, AddressOf RecipeLines_SelectionChange
        End If

    End Sub
    Private Sub RecipeLines_SelectionChange(ByVal sender As Object, ByVal e As EventArgs)
        If View Is Nothing Then
            Exit Sub
        End If

        ' An empty selection keeps the previous snapshot; selecting three rows and then clearing
        ' the selection still leaves those three in _selection.
        If View.SelectedObjects.Count > 0 Then
            If Not _noselect Then
                _selection.Clear()
                For Each tmp In View.SelectedObjects
                    _selection.Add(tmp)
                Next
            End If
        End If
    End Sub

#End Region

    Private Sub aRecipe_ChangeRowGroups_Cancel(ByVal sender As Object, ByVal e As EventArgs) Handles aRecipe_ChangeRowGroups.Cancel
        _noselect = False
    End Sub
    Private Sub aRecipe_ChangeRowGroups_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aRecipe_ChangeRowGroups.CustomizePopupWindowParams

        ' Freezes the snapshot before the popup view exists, so selection events raised while the
        ' popup is shown cannot change the rows Execute edits.
        _noselect = True

        Dim ObjS As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim Obj As RecipePopup = ObjS.CreateObject(Of RecipePopup)()
        If View.SelectedObjects.Count > 0 Then
            e.View = Application.CreateDetailView(ObjS, "RecipePopup_DetailView", False, Obj)
        Else
            ' The freeze is released before throwing because neither Cancel nor Execute runs when
            ' the popup never opens.
            _noselect = False
            Throw New UserFriendlyException("Nincs kijelölt elem!")
        End If

    End Sub
    Private Sub aRecipe_ChangeRowGroups_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aRecipe_ChangeRowGroups.Execute

        Dim ObjS As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim Selelectedobject As RecipePopup = TryCast(e.PopupWindow.View.SelectedObjects(0), RecipePopup)

        ' The view id picks the line class that each _selection item is cast to, and only the
        ' matching branch runs.
        If View.Id = "Recipe_RecipeFrom_ListView" Then
            For Each Actrow As RecipeFrom In _selection
                ' Each Change_ flag guards one group: with Change_RowGroup1 True and
                ' Change_RowGroup2 False, only RowGroup1 is overwritten.
                If Selelectedobject.Change_RowGroup1 Then
                    Actrow.RowGroup1 = Selelectedobject.RowGroup1
                End If
                If Selelectedobject.Change_RowGroup2 Then
                    Actrow.RowGroup2 = Selelectedobject.RowGroup2
                End If
                Actrow.Save()
            Next
        End If

        If View.Id = "Recipe_RecipeFromOther_ListView" Then
            For Each Actrow As RecipeFromOther In _selection
                If Selelectedobject.Change_RowGroup1 Then
                    Actrow.RowGroup1 = Selelectedobject.RowGroup1
                End If
                If Selelectedobject.Change_RowGroup2 Then
                    Actrow.RowGroup2 = Selelectedobject.RowGroup2
                End If
                Actrow.Save()
            Next
        End If
        If View.Id = "Recipe_RecipeTo_ListView" Then
            For Each Actrow As RecipeTo In _selection
                If Selelectedobject.Change_RowGroup1 Then
                    Actrow.RowGroup1 = Selelectedobject.RowGroup1
                End If
                If Selelectedobject.Change_RowGroup2 Then
                    Actrow.RowGroup2 = Selelectedobject.RowGroup2
                End If
                Actrow.Save()
            Next
        End If
        If View.Id = "Recipe_RecipeToOther_ListView" Then
            For Each Actrow As RecipeToOther In _selection
                If Selelectedobject.Change_RowGroup1 Then
                    Actrow.RowGroup1 = Selelectedobject.RowGroup1
                End If
                If Selelectedobject.Change_RowGroup2 Then
                    Actrow.RowGroup2 = Selelectedobject.RowGroup2
                End If
                Actrow.Save()
            Next
        End If

        ' One commit for all edited rows through the list view's object space that holds them.
        ObjS.CommitChanges()
        _noselect = False
    End Sub

    Private Sub aInsertServicesToRecipe_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aInsertServicesToRecipe.CustomizePopupWindowParams
        Dim ObjS As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim csServices As New DevExpress.ExpressApp.CollectionSource(ObjS, GetType(Services))
        e.View = Application.CreateListView("Services_ListView_Browse", csServices, False)
    End Sub
    Private Sub aInsertServicesToRecipe_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aInsertServicesToRecipe.Execute
        Dim ObjS As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)

        ' The nested list's PropertyCollectionSource master is the Recipe being edited, and the
        ' new lines are attached to it.
        Dim ec As Recipe = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, Recipe)

        For Each SVCsel As Services In e.PopupWindow.View.SelectedObjects
            Dim newRow As RecipeToOther = ObjS.CreateObject(Of RecipeToOther)
            ' Recipe and Units are re-fetched into the list view's object space with GetObject,
            ' because the services come from the popup's separate object space.
            newRow.Recipe = ObjS.GetObject(Of Recipe)(ec)
            newRow.ShortName = SVCsel.ShortName
            newRow.Description = SVCsel.Description
            newRow.Units = ObjS.GetObject(Of Units)(SVCsel.Units)
            ' Each inserted line starts with quantity 1; picking two services adds two lines, both
            ' saved by the single commit below.
            newRow.QTT = 1
            newRow.RowGroup1 = SVCsel.RowGroup1
            newRow.RowGroup2 = SVCsel.RowGroup2
            newRow.Save()
        Next
        ObjS.CommitChanges()
    End Sub

    
End Class
