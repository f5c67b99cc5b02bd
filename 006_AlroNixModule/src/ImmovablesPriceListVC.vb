' Serves price-list header views in two ways: it locks down four nested row list views, and it
' provides an action that rebuilds a header's rows from the current stock. When the view is the A,
' C, G or O row list of ImmovablesPriceListHeader, activation switches off the frame's delete,
' link/unlink, new and clone controllers, and deactivation switches them back on. The generate
' action works in its own UnitOfWork. It deletes the header's rows and commits, then creates one
' row per apartment, office, garage and container in the header's group that is for sale or for
' rent. It then commits again and refreshes the view.
Imports DevExpress.Xpo

Public Class ImmovablesPriceListVC

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' RegisterActions adds the designer-created actions, including aGenerateIPriceList, to
        ' this controller so the frame shows them.
        RegisterActions(components)

    End Sub

    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()

        ' Matching is on the exact view Id string, so the lock applies only to views whose model
        ' Id equals one of these four.
        If Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsA_ListView" Then
            ' A controller stays inactive while any reason key is False, so OnDeactivated must set
            ' this same key back to True.
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
        End If

        If Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsC_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
        End If

        If Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsG_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
        End If

        If Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsO_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active("") = False
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = False
        End If

    End Sub
    Protected Overrides Sub OnDeactivated()

        MyBase.OnDeactivated()

        ' Mirrors OnActivated for the same four Ids. An Id added to one method must be added to
        ' the other, or the controllers stay off in later views of the frame.
        If Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsA_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = True
        End If

        If Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsC_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = True
        End If

        If Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsG_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = True
        End If

        If Me.View.Id = "ImmovablesPriceListHeader_ImmovablesPriceListRowsO_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active("") = True
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active("") = True
        End If
    End Sub


    Private Sub aGenerateIPriceList_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aGenerateIPriceList.Execute

        ' The action needs an XPO object space, because its Session supplies the data layer for
        ' the unit of work below.
        Dim Os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(Me.View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        ' A separate UnitOfWork on the same data layer keeps the bulk delete and insert out of the
        ' view's object space. Its changes reach the database only on CommitChanges, and the view
        ' sees them after the refresh at the end.
        Using thisUow As New UnitOfWork(Os.Session.DataLayer)
        ' Only the first selected header is used, and at least one must be selected. It is fetched
        ' again by Oid so that the object belongs to thisUow.
        Dim thisImmovablesPriceListHeader As ImmovablesPriceListHeader = thisUow.GetObjectByKey(Of ImmovablesPriceListHeader)((TryCast(Me.View.SelectedObjects(0), ImmovablesPriceListHeader).Oid))

        ' Each collection holds this header's existing rows of one kind, filtered by the header
        ' object as a parameter.
        Dim xpcImmovablesPriceListRowsA As New DevExpress.Xpo.XPCollection(thisUow, GetType(ImmovablesPriceListRowsA), DevExpress.Data.Filtering.CriteriaOperator.Parse("ImmovablesPriceListHeader=?", thisImmovablesPriceListHeader))
        Dim xpcImmovablesPriceListRowsO As New DevExpress.Xpo.XPCollection(thisUow, GetType(ImmovablesPriceListRowsO), DevExpress.Data.Filtering.CriteriaOperator.Parse("ImmovablesPriceListHeader=?", thisImmovablesPriceListHeader))
        Dim xpcImmovablesPriceListRowsG As New DevExpress.Xpo.XPCollection(thisUow, GetType(ImmovablesPriceListRowsG), DevExpress.Data.Filtering.CriteriaOperator.Parse("ImmovablesPriceListHeader=?", thisImmovablesPriceListHeader))
        Dim xpcImmovablesPriceListRowsC As New DevExpress.Xpo.XPCollection(thisUow, GetType(ImmovablesPriceListRowsC), DevExpress.Data.Filtering.CriteriaOperator.Parse("ImmovablesPriceListHeader=?", thisImmovablesPriceListHeader))

        ' Every old row is deleted and this commit stores the deletion on its own, so a failure
        ' during the inserts leaves the header with no rows.
        thisUow.Delete(xpcImmovablesPriceListRowsA)
        thisUow.Delete(xpcImmovablesPriceListRowsO)
        thisUow.Delete(xpcImmovablesPriceListRowsG)
        thisUow.Delete(xpcImmovablesPriceListRowsC)
        thisUow.CommitChanges()


        ' The same criteria is used for all four kinds: an object qualifies if it is in the
        ' header's ImmovablesGroups and is flagged for sale, for rent, or both.
        Dim xpcApartments As New DevExpress.Xpo.XPCollection(thisUow, GetType(Apartments), DevExpress.Data.Filtering.CriteriaOperator.Parse("(CanForSale=True Or CanForRent = True) and ImmovableGroups=?", thisImmovablesPriceListHeader.ImmovablesGroups))
        Dim xpcOffices As New DevExpress.Xpo.XPCollection(thisUow, GetType(Offices), DevExpress.Data.Filtering.CriteriaOperator.Parse("(CanForSale=True Or CanForRent = True) and ImmovableGroups=?", thisImmovablesPriceListHeader.ImmovablesGroups))
        Dim xpcGarages As New DevExpress.Xpo.XPCollection(thisUow, GetType(Garages), DevExpress.Data.Filtering.CriteriaOperator.Parse("(CanForSale=True Or CanForRent = True) and ImmovableGroups=?", thisImmovablesPriceListHeader.ImmovablesGroups))
        Dim xpcContainer As New DevExpress.Xpo.XPCollection(thisUow, GetType(Container), DevExpress.Data.Filtering.CriteriaOperator.Parse("(CanForSale=True Or CanForRent = True) and ImmovableGroups=?", thisImmovablesPriceListHeader.ImmovablesGroups))


        For Each thisApartments As Apartments In xpcApartments
            Dim newImmovablesPriceListRowA As New ImmovablesPriceListRowsA(thisUow)
            newImmovablesPriceListRowA.ImmovablesPriceListHeader = thisImmovablesPriceListHeader
            newImmovablesPriceListRowA.Apartments = thisApartments
            ' Save marks the new row for persistence in thisUow; it is written at the next commit.
            newImmovablesPriceListRowA.Save()
        Next
        For Each thisOffices As Offices In xpcOffices
            Dim newImmovablesPriceListRowO As New ImmovablesPriceListRowsO(thisUow)
            newImmovablesPriceListRowO.ImmovablesPriceListHeader = thisImmovablesPriceListHeader
            ' Assigning Offices here runs that row's price copy and derivation, because the new
            ' object is neither loading nor saving.
            newImmovablesPriceListRowO.Offices = thisOffices
            newImmovablesPriceListRowO.Save()
        Next
        For Each thisGarages As Garages In xpcGarages
            Dim newImmovablesPriceListRowG As New ImmovablesPriceListRowsG(thisUow)
            newImmovablesPriceListRowG.ImmovablesPriceListHeader = thisImmovablesPriceListHeader
            newImmovablesPriceListRowG.Garages = thisGarages
            newImmovablesPriceListRowG.Save()
        Next
        For Each thisContainer As Container In xpcContainer
            Dim newImmovablesPriceListRowC As New ImmovablesPriceListRowsC(thisUow)
            newImmovablesPriceListRowC.ImmovablesPriceListHeader = thisImmovablesPriceListHeader
            newImmovablesPriceListRowC.Container = thisContainer
            newImmovablesPriceListRowC.Save()
        Next

        ' The second commit writes all new rows together; End Using then disposes the unit of
        ' work.
        thisUow.CommitChanges()
        End Using

        ' The refresh runs only when the refresh action is enabled; it reloads the view so it
        ' shows the rebuilt rows from the database.
        If Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.Enabled Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
        End If

    End Sub

End Class
