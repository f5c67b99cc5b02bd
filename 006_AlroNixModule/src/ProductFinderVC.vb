' Runs the product finder screen. When a view opens, the controller switches its own add action
' and several standard XAF controllers on or off, depending on the view Id. Its two actions move
' products from the ProductSelect list to the ProductSelected list of the current ProductFinder
' detail view, and back out again. Adding either raises the quantity of a matching row or creates
' a new row, working in the view's own object space. Removing deletes through a separate object
' space and then reloads the list.
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.DC
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject

Partial Public Class ProductFinderVC
    Inherits ViewController

    ''' <summary>
    ''' RegisterActions reads the components container, so it runs after InitializeComponent.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        Me.Frame.GetController(Of ProductFinderVC)().aToTableProductFinder.Active.SetItemValue("", False)
        If (Me.View.Id = "ProductFinder_DetailView") Then
            Me.Frame.GetController(Of ProductFinderVC)().aToTableProductFinder.Active.SetItemValue("", True)
            ' Turns the standard controllers off for the whole frame, so this controller's actions
            ' are the only way to change the lists.
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False) '   disable New button 
            Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)    '   disable Delete button
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False) '   disable process current object button
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False) '   disable link, unlink  button
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False) '   disable Clone button
            Me.Frame.GetController(Of ModificationsController)().Active.SetItemValue("", False) '   dissable save and close button
        End If

        ' The nested product lists keep New and Delete but lose open-on-click and link/unlink. The
        ' storage and info lists below also lose New, Delete and Clone.
        If (Me.View.Id = "ProductFinder_ProductSelect_ListView") Then
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False) '   disable process current object button
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False) '   disable link, unlink  button
        End If
        If (Me.View.Id = "ProductFinder_ProductSelected_ListView") Then
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False) '   disable process current object button
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False) '   disable link, unlink  button
        End If
        If (Me.View.Id = "ProductFinder_StorageOutCirculation_ListView") Then
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False) '   disable New button 
            Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)    '   disable Delete button
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False) '   disable process current object button
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False) '   disable link, unlink  button
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False) '   disable Clone button
        End If
        If (Me.View.Id = "ProductFinder_ProductFinderInfo_ListView") Then
            Me.Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False) '   disable New button 
            Me.Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)    '   disable Delete button
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController)().Active.SetItemValue("", False) '   disable process current object button
            Me.Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False) '   disable link, unlink  button
            Me.Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False) '   disable Clone button
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
    End Sub
    Private Sub aToTableProductFinder_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTableProductFinder.Execute
        ' New rows are created in the detail view's object space, which the nested list editors
        ' share, so they appear there at once.
        Dim os As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        Dim pe As ListPropertyEditor = DirectCast(TryCast(Me.View, DetailView).FindItem("ProductSelect"), ListPropertyEditor)
        Dim pe_o As ListPropertyEditor = DirectCast(TryCast(Me.View, DetailView).FindItem("ProductSelected"), ListPropertyEditor)
        ' This is the ProductFinder shown in the detail view; its MasterKey is written into each
        ' new row.
        Dim curobj As ProductFinder = TryCast(View.SelectedObjects(0), ProductFinder)


        If pe IsNot Nothing Then
            For Each obj As ProductSelect In pe.ListView.SelectedObjects
                If pe_o IsNot Nothing Then
                    Dim find As Boolean = False
                    Dim dobj As ProductSelected
                    ' A linear scan of the rows already listed. A match needs the very same
                    ' Products instance, because Is compares references.
                    For Each dobj In pe_o.ListView.CollectionSource.List
                        If dobj.Products Is obj.Products Then
                            find = True
                            Exit For
                        End If
                    Next
                    ' Example: a product already listed with QTT 2 becomes 3, while a product not
                    ' yet listed gets a new row with QTT 1.
                    If find Then
                        dobj.QTT += 1
                    Else
                        dobj = os.CreateObject(Of ProductSelected)()
                        dobj.MasterKey = curobj.MasterKey
                        dobj.Products = obj.Products
                        dobj.QTT = 1
                        pe_o.ListView.CollectionSource.Add(dobj)
                    End If
                    ' Commits after every selected row, so each change is saved before the next
                    ' row is handled.
                    os.CommitChanges()
                End If
            Next
        End If
    End Sub

    Private Sub aToTableD_ProductFinder_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aToTableD_ProductFinder.Execute
        ' The selected rows belong to the view's object space, so each one is fetched into this
        ' separate space with GetObject before it is deleted.
        Using os As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim dv As DetailView = TryCast(Me.View, DetailView)
        Dim pe_o As ListPropertyEditor = If(dv Is Nothing, Nothing, DirectCast(dv.FindItem("ProductSelected"), ListPropertyEditor))
        Dim curobj As ProductFinder = TryCast(View.SelectedObjects(0), ProductFinder)
        ' The criteria 1=2 never matches, so the collection starts empty and only holds the rows
        ' to delete.
        Dim s As New XPCollection(Of ProductSelected)(os.Session, CriteriaOperator.Parse("1=2"))

        If pe_o IsNot Nothing Then
            For Each obj As ProductSelected In pe_o.ListView.SelectedObjects
                s.Add(os.GetObject(Of ProductSelected)(obj))
            Next
            os.Delete(s)
            os.CommitChanges()
            ' The view's object space did not see the delete, so the nested list is reloaded to
            ' drop the removed rows.
            pe_o.ListView.CollectionSource.Reload()
        End If
        End Using

    End Sub
End Class
