' Runs two popup actions on incoming offer rows: one adds picked operations as rows of an incoming
' offer, and the other turns a selected row into outgoing requests, one for each picked customer
' qualification. Each action builds its popup in CustomizePopupWindowParams with a fresh object
' space, then writes into the current view's object space in Execute and commits once after the
' loop. Objects taken from the popup are re-fetched by key or through GetObject so that they
' belong to the view's object space before they are assigned. OnActivated and OnDeactivated switch
' standard list controllers off and back on for one popup list view, and every handler shows any
' exception in a message box.
Imports System
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.CloneObject

Partial Public Class OfferAskIn_VC
    Inherits ViewController

    ' Constructors and Methods
    '------------------------------------------------------------------------------------------
    Public Sub New()
        InitializeComponent() 'This call is required by the Component Designer.
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' In the customer qualification list inside the outgoing-request popup, delete, link/unlink,
    ''' new, clone and open-current-object are switched off so the list is used only for picking.
    ''' OnDeactivated sets the same Active items back to True, so the two methods must stay in step.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        If View.Id = "OfferAskInCreateOfferAskOutFromCustomersPopUp_CustomersQualification_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
        End If
    End Sub
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "OfferAskInCreateOfferAskOutFromCustomersPopUp_CustomersQualification_ListView" Then
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If
    End Sub

    ''' <summary>
    ''' The operations list comes from a separate object space, so the objects picked in it do not
    ''' belong to the view's object space; Execute re-fetches them by Oid for that reason.
    ''' </summary>
    Private Sub aOfferAskInRowsAddOperations_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aOfferAskInRowsAddOperations.CustomizePopupWindowParams
        Try
            Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            e.View = Application.CreateListView(os, GetType(Operations), False)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub aOfferAskInRowsAddOperations_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aOfferAskInRowsAddOperations.Execute
        Try
            Dim os As XPObjectSpace = View.ObjectSpace
            Dim ea As OfferAskIn = Nothing

            ' The header is found through the master object of a nested list, which is either the
            ' incoming offer itself or one of its rows. In a detail view, the first selected
            ' object is expected to be a row. If none of these yields a header, ea stays Nothing
            ' and the throw below stops the action before anything is created.
            If TypeOf View Is ListView Then
                ea = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, OfferAskIn)
                If ea Is Nothing Then
                    ea = TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, OfferAskInRows).OfferAskIn
                End If
            ElseIf TypeOf View Is DetailView Then
                ea = TryCast(View.SelectedObjects.Item(0), OfferAskInRows).OfferAskIn
            End If

            If ea Is Nothing Then
                Throw New System.Exception("*Nincs bejövő ajánlat fejléc!")
            End If

            ' A row is created only when no row with the same header and operation is found.
            ' Running the action again with the same picks therefore adds no second row for that
            ' pair.
            For Each o As Operations In e.PopupWindow.View.SelectedObjects
                Dim eart As OfferAskInRows = os.FindObject(Of OfferAskInRows)(CriteriaOperator.Parse("OfferAskIn=? AND Operations=?", os.GetObjectByKey(Of OfferAskIn)(ea.Oid), os.GetObjectByKey(Of Operations)(o.Oid)))
                If eart Is Nothing Then
                    eart = os.CreateObject(Of OfferAskInRows)()
                    eart.OfferAskIn = os.GetObjectByKey(Of OfferAskIn)(ea.Oid)
                    eart.Operations = os.GetObjectByKey(Of Operations)(o.Oid)
                End If
            Next
            ' One commit saves all new rows together. An exception inside the loop skips the
            ' commit and leaves the new objects uncommitted in the view's object space.
            os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The popup shows a new, unsaved parameter object that carries the operation of the first
    ''' selected row. If there is no such row, the exception is shown in a message box and e.View is
    ''' left unset.
    ''' </summary>
    Private Sub aOfferAskInCreateOfferAskOutFromCustomers_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aOfferAskInCreateOfferAskOutFromCustomers.CustomizePopupWindowParams
        Try
            Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim ra As OfferAskInCreateOfferAskOutFromCustomersPopUp = os.CreateObject(Of OfferAskInCreateOfferAskOutFromCustomersPopUp)()
            Dim oart As OfferAskInRows = TryCast(View.SelectedObjects.Item(0), OfferAskInRows)

            If oart Is Nothing Then
                Throw New System.Exception("*Nincs kiválasztott művelet!")
            End If

            ra.Operations = os.GetObject(Of Operations)(oart.Operations)
            e.View = Application.CreateDetailView(os, "OfferAskInCreateOfferAskOutFromCustomersPopUp_DetailView", False, ra)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' For each customer qualification selected in the popup's nested list, an outgoing request is
    ''' found or created for the header's originating customer and that qualification's customer.
    ''' One new row for the popup's operation is then added to that request.
    ''' </summary>
    Private Sub aOfferAskInCreateOfferAskOutFromCustomers_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aOfferAskInCreateOfferAskOutFromCustomers.Execute
        Try
            Dim os As XPObjectSpace = View.ObjectSpace
            Dim oart As OfferAskInRows = TryCast(View.SelectedObjects.Item(0), OfferAskInRows)
            Dim ra As OfferAskInCreateOfferAskOutFromCustomersPopUp = TryCast(e.PopupWindow.View.SelectedObjects.Item(0), OfferAskInCreateOfferAskOutFromCustomersPopUp)
            Dim le As ListPropertyEditor = CType(TryCast(e.PopupWindow.View, DetailView).FindItem("CustomersQualification"), ListPropertyEditor)
            For Each ga As CustomersQualification In le.ListView.SelectedObjects
                ' An outgoing request to the same partner for the same originating customer that
                ' is still in progress is reused. The state is matched by its enum value.
                Dim eao As OfferAskOut = os.FindObject(Of OfferAskOut)(CriteriaOperator.Parse("CustomersFrom=? AND Customers=? AND OfferAskOutState=?", os.GetObject(Of CustomersFrom)(oart.OfferAskIn.CustomersFrom), os.GetObject(Of Customers)(ga.Customers), eOfferAskOutState.eInProgress))
                If eao Is Nothing Then
                    eao = os.CreateObject(Of OfferAskOut)()
                    eao.CustomersFrom = os.GetObject(Of CustomersFrom)(oart.OfferAskIn.CustomersFrom)
                    eao.Customers = os.GetObject(Of Customers)(ga.Customers)
                    eao.OfferAskOutState = eOfferAskOutState.eInProgress
                    ' The job number is copied from the incoming offer only when a request is
                    ' created; a reused request keeps its own job number.
                    eao.JobNumberObjects = os.GetObject(Of JobNumberObjects)(oart.OfferAskIn.JobNumberObjects)
                End If
                ' The date is assigned to reused requests as well, so an existing request takes
                ' the date entered in the latest popup.
                eao.DateValid = ra.DateValid
                ' A row is added even when the request already has one for this operation, so
                ' repeating the action adds further rows.
                Dim eaor As OfferAskOutRows = os.CreateObject(Of OfferAskOutRows)()
                eaor.OfferAskOut = os.GetObject(Of OfferAskOut)(eao)
                eaor.Operations = os.GetObjectByKey(Of Operations)(ra.Operations.Oid)
            Next
            os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
