' Implements a view controller for product lists that runs bulk actions on the selected Products
' rows: mass edits of parameters and prices, EAN-13 barcode assignment and printing, document
' regrouping and removal, business-directory creation, and a pass that marks which products were
' ever used. OnActivated and OnDeactivated switch built-in controllers on and off per view Id and
' hook selection and delete events only for the main list. SelectionChanged keeps its own copy of
' the selection in _Selection, which the mass-edit popup later reads. Long-running loops raise
' InitWork once, DoWork per item and FinalWork after the commit.
Imports System.ComponentModel
Imports System.Linq
Imports DevExpress.ExpressApp
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.Reports

Partial Public Class ProductsVC

    Inherits ViewController

    ''' <summary>
    ''' While this flag is True, SelectionChanged leaves _Selection untouched. The flag starts False
    ''' and nothing shown here sets it.
    ''' </summary>
    Private _NoSelect As Boolean = False
    ''' <summary>
    ''' Holds the Products rows selected in the main list. aModifyProductsParameters_Execute loops
    ''' over this copy, not over View.SelectedObjects.
    ''' </summary>
    Private _Selection As New ArrayList

#Region "Processbar"
    ''' <summary>
    ''' InitWork passes the minimum, the step and the maximum of a progress range. The bulk loops
    ''' raise it before they start, DoWork once per item, and FinalWork after their commit.
    ''' </summary>
    Public Event InitWork(ByVal _Minimum As Long, _Step As Long, _Maximum As Long)
    Public Event DoWork()
    Public Event FinalWork()
#End Region

    ''' <summary>
    ''' RegisterActions needs the components container that InitializeComponent fills in, so the two
    ''' calls must keep this order.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Insert any initialization after the InitializeComponent() call.
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Each branch matches one exact view Id, so at most one of them runs for a given view.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Perform various tasks depending on the target View.
        If View.Id = "Products_ListView" Then
            ' Both handlers are added only for the main list and are removed under the same Id in
            ' OnDeactivated, so the controller leaves no subscription behind.
            AddHandler View.SelectionChanged, AddressOf Me.SelectionChanged
            AddHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf Me.Products_ListView_DeleteAction_Executing
        End If
        If View.Id = "Products_LookupListView" Then
            ' Turns off cloning and creating new objects in the lookup list. OnDeactivated turns
            ' them back on with the same key.
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
        End If
        If View.Id = "Products_Products_BusinessDirectory_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
        End If
        If View.Id = "Products_ListView_EverUsed" Then
            ' This branch only ever enables deletion, and OnDeactivated has no matching branch to
            ' undo it.
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "Products_ListView_Deleted" Then
            ' The chain of checks only sets SelectDeleted when the list is backed by a
            ' ProxyCollection that wraps an XPCollection, so XPO also returns the objects marked
            ' as deleted. For any other shape the collection is left as it is.
            If TypeOf View Is ListView Then
                If TryCast(View, ListView).CollectionSource IsNot Nothing Then
                    If TryCast(View, ListView).CollectionSource.Collection IsNot Nothing Then
                        If TypeOf TryCast(View, ListView).CollectionSource.Collection Is ProxyCollection Then
                            If TryCast(TryCast(View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection IsNot Nothing Then
                                If TypeOf TryCast(TryCast(View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection Is XPCollection Then
                                    TryCast(TryCast(TryCast(View, ListView).CollectionSource.Collection, ProxyCollection).OriginalCollection, XPCollection).SelectDeleted = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Undoes the handlers and the Active flags set in OnActivated, using the same view Ids and
    ''' keys.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        ' Unsubscribe from previously subscribed events and release other references and resources.
        MyBase.OnDeactivated()
        If View.Id = "Products_ListView" Then
            RemoveHandler View.SelectionChanged, AddressOf Me.SelectionChanged
            RemoveHandler Frame.GetController(Of DeleteObjectsViewController).DeleteAction.Executing, AddressOf Me.Products_ListView_DeleteAction_Executing
        End If
        If View.Id = "Products_LookupListView" Then
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "Products_Products_BusinessDirectory_ListView" Then
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds _Selection from scratch on each change. The For Each casts every selected object to
    ''' Products, so the list must only show Products.
    ''' </summary>
    Private Sub SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If _NoSelect = False Then
            _Selection.Clear()
            For Each Item As Products In View.SelectedObjects
                _Selection.Add(Item)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The parameter object lives in a new object space of its own. It stays separate from the
    ''' list's objects and is never committed by this controller.
    ''' </summary>
    Private Sub aModifyProductsParameters_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aModifyProductsParameters.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _create As ModifyProductsParameters = os.CreateObject(Of ModifyProductsParameters)()
        e.View = Application.CreateDetailView(os, _create)
    End Sub

    ''' <summary>
    ''' Applies only the values whose Is flag is ticked on the popup object to every product in
    ''' _Selection. Changes collect in the view's object space and are committed once after the
    ''' loop.
    ''' </summary>
    Private Sub aModifyProductsParameters_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aModifyProductsParameters.Execute
        Dim OsResults As ModifyProductsParameters = TryCast(e.PopupWindow.View.SelectedObjects(0), ModifyProductsParameters)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The progress maximum is taken from the current selection count of the view.
        RaiseEvent InitWork(0, 1, View.SelectedObjects.Count)
        For Each _pitem As Products In _Selection
            RaiseEvent DoWork()
            ' Each Is flag guards its own field. A field whose flag is off keeps its old value on
            ' every product.
            If OsResults.IsParameter_01 = True Then _pitem.Parameter_01 = OsResults.Parameter_01
            If OsResults.IsParameter_02 = True Then _pitem.Parameter_02 = OsResults.Parameter_02
            If OsResults.IsParameter_03 = True Then _pitem.Parameter_03 = OsResults.Parameter_03
            If OsResults.IsParameter_04 = True Then _pitem.Parameter_04 = OsResults.Parameter_04
            If OsResults.IsParameter_05 = True Then _pitem.Parameter_05 = OsResults.Parameter_05
            If OsResults.IsParameter_06 = True Then _pitem.Parameter_06 = OsResults.Parameter_06
            If OsResults.IsParameter_07 = True Then _pitem.Parameter_07 = OsResults.Parameter_07
            If OsResults.IsParameter_08 = True Then _pitem.Parameter_08 = OsResults.Parameter_08
            If OsResults.IsParameter_09 = True Then _pitem.Parameter_09 = OsResults.Parameter_09
            If OsResults.IsParameter_10 = True Then _pitem.Parameter_10 = OsResults.Parameter_10
            ' Reference values come from the popup's separate object space, so each one is
            ' reloaded by Oid into this view's object space before it is assigned.
            If OsResults.IsUnits = True Then _pitem.Units = os.GetObjectByKey(Of Units)(OsResults.Units.Oid)
            If OsResults.IsVAT = True Then _pitem.VAT = os.GetObjectByKey(Of VAT)(OsResults.VAT.Oid)
            If OsResults.IsCurrencyName = True Then _pitem.CurrencyName = os.GetObjectByKey(Of CurrencyName)(OsResults.CurrencyName.Oid)
            If OsResults.IsCustomsTariffs = True Then _pitem.CustomsTariff = os.GetObjectByKey(Of CustomsTariffs)(OsResults.CustomsTariffs.Oid)
            If OsResults.IsCountryFrom = True Then _pitem.CountryFrom = os.GetObjectByKey(Of Country)(OsResults.CountryFrom.Oid)
            If OsResults.IsProductType = True Then _pitem.ProductType = OsResults.ProductType
            ' Product groups have no Is flag. The group is applied whenever one is picked on the
            ' popup and can be found by its Oid.
            If OsResults.ProductsGroups IsNot Nothing Then
                Dim _SelectedGroup As ProductsGroups = os.GetObjectByKey(Of ProductsGroups)(OsResults.ProductsGroups.Oid)
                If _SelectedGroup IsNot Nothing Then
                    _pitem.ProductGroups = _SelectedGroup
                End If
            End If
            ' A product keeps customer-order priority rows keyed by RowIndex 1 to 3. If a row with
            ' this index exists, only its CustomersOrder is replaced; otherwise a new row is
            ' created and linked to the product. Slots 2 and 3 below follow the same pattern.
            If OsResults.IsCustomersOrder1 = True Then
                Dim _FoundItem As Boolean = False
                For Each _CustomersOrderPriorityItem As CustomersOrderPriority In _pitem.CustomersOrderPriority
                    If _CustomersOrderPriorityItem.RowIndex = 1 Then
                        _FoundItem = True
                        _CustomersOrderPriorityItem.CustomersOrder = os.GetObjectByKey(Of CustomersOrder)(OsResults.CustomersOrder1.Oid)
                        Exit For
                    End If
                Next
                If _FoundItem = False Then
                    Dim _cop As CustomersOrderPriority = os.CreateObject(Of CustomersOrderPriority)
                    _cop.RowIndex = 1
                    _cop.Products = _pitem
                    _cop.CustomersOrder = os.GetObjectByKey(Of CustomersOrder)(OsResults.CustomersOrder1.Oid)
                    _cop.Save()
                 End If
            End If
            If OsResults.IsCustomersOrder2 = True Then
                Dim _FoundItem As Boolean = False
                For Each _CustomersOrderPriorityItem As CustomersOrderPriority In _pitem.CustomersOrderPriority
                    If _CustomersOrderPriorityItem.RowIndex = 2 Then
                        _FoundItem = True
                        _CustomersOrderPriorityItem.CustomersOrder = os.GetObjectByKey(Of CustomersOrder)(OsResults.CustomersOrder2.Oid)
                        Exit For
                    End If
                Next
                If _FoundItem = False Then
                    Dim _cop As CustomersOrderPriority = os.CreateObject(Of CustomersOrderPriority)
                    _cop.RowIndex = 2
                    _cop.Products = _pitem
                    _cop.CustomersOrder = os.GetObjectByKey(Of CustomersOrder)(OsResults.CustomersOrder2.Oid)
                    _cop.Save()
                End If
            End If
            If OsResults.IsCustomersOrder3 = True Then
                Dim _FoundItem As Boolean = False
                For Each _CustomersOrderPriorityItem As CustomersOrderPriority In _pitem.CustomersOrderPriority
                    If _CustomersOrderPriorityItem.RowIndex = 3 Then
                        _FoundItem = True
                        _CustomersOrderPriorityItem.CustomersOrder = os.GetObjectByKey(Of CustomersOrder)(OsResults.CustomersOrder3.Oid)
                        Exit For
                    End If
                Next
                If _FoundItem = False Then
                    Dim _cop As CustomersOrderPriority = os.CreateObject(Of CustomersOrderPriority)
                    _cop.RowIndex = 3
                    _cop.Products = _pitem
                    _cop.CustomersOrder = os.GetObjectByKey(Of CustomersOrder)(OsResults.CustomersOrder3.Oid)
                    _cop.Save()
                End If
            End If
            ' Both price lists use the same percentage. For example 1000 with ListPricePercent 10
            ' becomes 1000 + 100 = 1100, and -10 lowers it to 900.
            If OsResults.IsListPriceHUF = True Then
                _pitem.ListPriceOutHUF = _pitem.ListPriceOutHUF + (_pitem.ListPriceOutHUF * (OsResults.ListPricePercent / 100))
            End If
            If OsResults.IsListPriceDEV = True Then
                _pitem.ListPriceOutDEV = _pitem.ListPriceOutDEV + (_pitem.ListPriceOutDEV * (OsResults.ListPricePercent / 100))
            End If
            ' Runs after the percentage step, so it works on the adjusted prices. For example DEV
            ' 10 at rate 400 gives HUF 4000, and HUF 4000 at rate 400 gives DEV 10. Any other
            ' PriceMode changes nothing.
            If OsResults.IsListPriceRegenerate = True Then
                Select Case OsResults.PriceMode
                    Case ePriceMode.eDEVToHUF
                        _pitem.ListPriceOutHUF = _pitem.ListPriceOutDEV * OsResults.CurrencyRate
                    Case ePriceMode.eHUFToDEV
                        _pitem.ListPriceOutDEV = _pitem.ListPriceOutHUF / OsResults.CurrencyRate
                End Select
            End If
            If OsResults.IsProducer = True Then
                _pitem.Producer = os.GetObjectByKey(Of Customers)(OsResults.Producer.Oid)
            End If
            If OsResults.IsDecimalIn = True Then
                _pitem.DecimalIn = OsResults.DecimalIn
            End If
            If OsResults.IsDecimalOut = True Then
                _pitem.DecimalOut = OsResults.DecimalOut
            End If
            ' Each product is saved inside the loop, but only the CommitChanges after the loop
            ' writes them, so the whole batch goes in as one commit.
            _pitem.Save()
        Next
        os.CommitChanges()
        RaiseEvent FinalWork()
    End Sub

    ''' <summary>
    ''' Looks up the label report by its fixed Name and previews it for the selected products only,
    ''' using an InOperator on their Oids. Every failure, including the two thrown here, is shown as
    ''' a message box instead of being raised.
    ''' </summary>
    Private Sub aPrintSelectedProductsBarcode_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aPrintSelectedProductsBarcode.Execute
        Try
            Dim os As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _ReportData As ReportData = os.FindObject(Of ReportData)(CriteriaOperator.Parse("Name=?", "Termékek - etikett"))
            If _ReportData Is Nothing Then Throw New Exception("*Nincs beállítva nyomtatvány!")
            If View.SelectedObjects.Count = 0 Then Throw New Exception("*Egy sort ki kell jelölni, hogy a raktár azonosítható legyen!")
            Dim _work As New ArrayList
            For Each Item As Products In View.SelectedObjects
                _work.Add(Item.Oid)
            Next
            Dim _Filter As New DevExpress.Data.Filtering.InOperator("Oid", _work)
            Dim rc As ReportServiceController = Frame.GetController(Of ReportServiceController)
            rc.ShowPreview(_ReportData, _Filter, True)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a StorageMoveInfo for the first selected product. It uses a new object space, so
    ''' GetObject brings the product into that space. The detail view is not a root view, so this
    ''' object space is not committed here.
    ''' </summary>
    Private Sub aViewStorageMoveInfo_Products_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewStorageMoveInfo_Products.Execute
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim Selected As Products = TryCast(View.SelectedObjects(0), Products)
        If Selected IsNot Nothing Then
            Dim _SMI As StorageMoveInfo = os.CreateObject(Of StorageMoveInfo)
            _SMI.Products = os.GetObject(Of Products)(Selected)
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "StorageMoveInfo_DetailView", False, _SMI)
        End If
    End Sub

    ''' <summary>
    ''' Reads existing barcodes through a separate UnitOfWork on the same data layer, so the view's
    ''' object space is not touched by the search. The first 12 characters of the highest barcode
    ''' plus one give the next base. For example, a top barcode of 4000001000057 yields the base
    ''' 400000100006.
    ''' </summary>
    Private Sub aProductsBarcodeGenerator_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aProductsBarcodeGenerator.Execute
        Try
            Dim _BaseObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim unit As New UnitOfWork(_BaseObjectSpace.Session.DataLayer)
            ' The descending sort compares the barcodes as strings, so "highest" means last in
            ' text order.
            Dim _Products As New XPCollection(Of Products)(unit, CriteriaOperator.Parse("IsNull(Barcode)=False AND Barcode!=''"))
            _Products.Sorting.Add(New DevExpress.Xpo.SortProperty("Barcode", DevExpress.Xpo.DB.SortingDirection.Descending))
            RaiseEvent InitWork(0, 1, View.SelectedObjects.Count)
            Dim LastBarcode As Double
            ' When no product has a barcode yet, numbering starts at this fixed base.
            If _Products.Count = 0 Then
                LastBarcode = 400000100001
            Else
                LastBarcode = Convert.ToDouble(Mid(_Products(0).Barcode, 1, 12)) + 1
            End If
            For Each ItemProducts As Products In View.SelectedObjects
                RaiseEvent DoWork()
                ' Only products whose Barcode is Nothing receive one. An empty string counts as
                ' set, and the counter only advances when a code is assigned.
                If ItemProducts.Barcode Is Nothing Then
                    ItemProducts.Barcode = EAN13Generator(LastBarcode.ToString)
                    LastBarcode += 1
                End If
            Next
            _BaseObjectSpace.CommitChanges()
            RaiseEvent FinalWork()
        Catch ex As Exception
            MsgBox(ex.Message, , "Hiba")
        End Try
    End Sub

    ''' <summary>
    ''' Appends the EAN-13 check digit to a 12-digit base. Odd positions weigh 1 and even positions
    ''' weigh 3, and the check digit is (10 - sum Mod 10) Mod 10. For example, 400000100001 gives 4
    ''' + 1 + 1*3 = 8, so the check digit is 2 and the result is 4000001000012.
    ''' </summary>
    Public Function EAN13Generator(ByVal _Base As String) As String
        ' Any input that is not exactly 12 characters returns an empty string and no check digit.
        If _Base.Length <> 12 Then
            Return ""
        End If
        Dim p As Long
        Dim sz As Long = 0
        For p = 1 To Len(_Base)
            If (p Mod 2) = 0 Then
                sz = sz + Val(Mid$(_Base, p, 1)) * 3
            Else
                sz = sz + Val(Mid$(_Base, p, 1))
            End If
        Next
        '  Calculating checkdigit with modulo 10
        sz = 10 - (sz Mod 10)
        ' A sum that is a multiple of 10 would give 10 here, and it is folded to the single digit
        ' 0.
        If sz = 10 Then sz = 0
        '  Add the checkdigit on the RIGHT side of the code
        EAN13Generator = _Base + LTrim(RTrim(sz))
    End Function

    ''' <summary>
    ''' Builds the popup in a fresh object space and stores the action Id in the view's Tag so the
    ''' popup view can tell which action opened it.
    ''' </summary>
    Private Sub aProductsDocumentations_ChangeGroup_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aProductsDocumentations_ChangeGroup.CustomizePopupWindowParams
        Try
            Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim _create As ChangeFileAttachment_PopUp = os.CreateObject(Of ChangeFileAttachment_PopUp)()
            e.View = Application.CreateDetailView(os, "ChangeFileAttachment_PopUp_DetailView", True, _create)
            e.View.Tag = e.Action.Id
        Catch ex As Exception
            MsgBox(ex.Message, , "Hiba")
        End Try
    End Sub

    ''' <summary>
    ''' For each selected documentation row, copies Status, RowGroup1 and RowGroup2 only where the
    ''' matching Change flag is set, then commits the view's object space once.
    ''' </summary>
    Private Sub aProductsDocumentations_ChangeGroup_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aProductsDocumentations_ChangeGroup.Execute
        Try
            Dim os As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
            Dim _ChangeFileAttachement As ChangeFileAttachment_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), ChangeFileAttachment_PopUp)
            For Each Item As ProductsDocumentations In View.SelectedObjects
                If _ChangeFileAttachement.ChangeStatus Then Item.Status = _ChangeFileAttachement.Status
                If _ChangeFileAttachement.ChangeRowGroup1 Then Item.RowGroup1 = _ChangeFileAttachement.RowGroup1
                If _ChangeFileAttachement.ChangeRowGroup2 Then Item.RowGroup2 = _ChangeFileAttachement.RowGroup2
            Next
            os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, , "Hiba")
        End Try
    End Sub

    ''' <summary>
    ''' Takes the selected documentation rows out of the master product's ProductsDocumentations
    ''' collection. The master product is read from the PropertyCollectionSource of this nested
    ''' list. If the master is not a Products object, nothing is removed, but the commit still runs.
    ''' </summary>
    Private Sub aProductsDocumentations_Remove_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aProductsDocumentations_Remove.Execute
        Try
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _OurListView As ListView = TryCast(View, ListView)
            Dim _OurPropertyCollectionSource As PropertyCollectionSource = TryCast(_OurListView.CollectionSource, PropertyCollectionSource)
            Dim _OurMasterProduct As Products = TryCast(_OurPropertyCollectionSource.MasterObject, Products)
            For Each ItemProductDocumentation As ProductsDocumentations In e.SelectedObjects
                If _OurMasterProduct IsNot Nothing Then
                    _OurMasterProduct.ProductsDocumentations.Remove(ItemProductDocumentation)
                End If
            Next
            os.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Opens the first selected product in its own object space as a root detail view, so edits
    ''' there are saved apart from this list.
    ''' </summary>
    Private Sub aProducts_Open_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aProducts_Open.Execute
        Try
            Dim os As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim _selectedObject As Products = os.GetObject(Of Products)(TryCast(View.SelectedObjects(0), Products))
            If _selectedObject Is Nothing Then Throw New Exception("*Nem lehet azonosítani a terméket!")
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "Products_DetailView", True, _selectedObject)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    Private Sub Products_ListView_DeleteAction_Executing(sender As Object, e As CancelEventArgs)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    End Sub

    ''' <summary>
    ''' For each selected product without a MasterBusinessDirectory, builds a directory chain: a
    ''' top-level root found by its fixed ShortName or created, then a group directory, then a
    ''' product directory under it. Products with no group get Nothing, so their
    ''' MasterBusinessDirectory stays empty.
    ''' </summary>
    Private Sub aProducts_CreateBusinessDirectory_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aProducts_CreateBusinessDirectory.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        For Each Item As Products In View.SelectedObjects
            ' Ha nincs logikai azonosítója használati helye. 
            Dim _LocalBusinessDirectory As BusinessDirectory = Nothing
            Dim _presentBusinessDirectory As BusinessDirectory = Nothing
            If Item.MasterBusinessDirectory Is Nothing Then
                ' Ha csoport van megadva, akkor azt kiegyenlítem, csoporthoz kell sorolni majd!
                If Item.ProductGroups IsNot Nothing Then
                    ' Elsődleges feladat, hogy van e egy Aloldal a termékek-hez
                    If Item.ProductGroups.MasterBusinessDirectory IsNot Nothing Then
                        ' Mivel a csoportbhoz van hozzá rendelve alólap, ráírjuk lokális használati helyre.
                        _presentBusinessDirectory = Item.ProductGroups.MasterBusinessDirectory
                    Else
                        ' Itt oldjuk meg, hogy nincs hozzá rendelve alólap, ezért készíttetink egyet.
                        Dim _ProductParentBusinessDirectory As BusinessDirectory = os.FindObject(Of BusinessDirectory)(CriteriaOperator.Parse("ShortName='Termékek' AND IsNull(BusinessDirectory_Parent)=True"), True)
                        If _ProductParentBusinessDirectory Is Nothing Then
                            _ProductParentBusinessDirectory = New BusinessDirectory(os.Session)
                            With _ProductParentBusinessDirectory
                                .ShortName = "Termékek"
                                .BusinessDirectory_Parent = Nothing
                            End With
                        End If
                        _presentBusinessDirectory = New BusinessDirectory(os.Session)
                        With _presentBusinessDirectory
                            .ShortName = Item.ProductGroups.ShortName
                            .BusinessDirectory_Parent = _ProductParentBusinessDirectory
                        End With
                        ' The new group directory is stored on the group, so later products of the
                        ' same group take the branch above and reuse it.
                        Item.ProductGroups.MasterBusinessDirectory = _presentBusinessDirectory
                    End If
                    _LocalBusinessDirectory = New BusinessDirectory(os.Session)
                    With _LocalBusinessDirectory
                        .ShortName = Item.ShortName
                        .BusinessDirectory_Parent = _presentBusinessDirectory
                    End With
                End If
                ' The product's own directory is a new child named after the product's ShortName.
                ' Products that already have a directory are skipped, so running the action again
                ' adds nothing for them.
                Item.MasterBusinessDirectory = _LocalBusinessDirectory
            End If
        Next
        os.CommitChanges()
    End Sub

    ''' <summary>
    ''' Loads every product in the session. Each one not yet flagged is marked as ever used when it
    ''' appears in storage-in rows, order-in rows or order-out rows, checked in that order, and the
    ''' check stops at the first match.
    ''' </summary>
    Private Sub aProducts_GenerateNotUsedList_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aProducts_GenerateNotUsedList.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _Products As New XPCollection(Of Products)(os.Session)
        RaiseEvent InitWork(1, 1, _Products.Count)
        For Each itemProduct As Products In _Products
            ' A product already flagged True is never checked again or reset here, so the flag can
            ' only move from False to True.
            If itemProduct.IsStoragEverUsed = False Then
                Dim _StorageInRows As New XPCollection(Of StorageInRows)(os.Session, CriteriaOperator.Parse("Products=?", itemProduct))
                If _StorageInRows.Count > 0 Then
                    itemProduct.IsStoragEverUsed = True
                Else
                    Dim _OrderInRows As New XPCollection(Of OrderInRows)(os.Session, CriteriaOperator.Parse("Products=?", itemProduct))
                    If _OrderInRows.Count > 0 Then
                        itemProduct.IsStoragEverUsed = True
                    Else
                        Dim _OrderOutRows As New XPCollection(Of OrderOutRows)(os.Session, CriteriaOperator.Parse("Products=?", itemProduct))
                        If _OrderOutRows.Count > 0 Then
                            itemProduct.IsStoragEverUsed = True
                        Else
                            itemProduct.IsStoragEverUsed = False
                        End If
                    End If
                End If
            End If
            RaiseEvent DoWork()
        Next
        ' All flag changes are written in one commit after the whole pass, and FinalWork is raised
        ' only after that commit.
        os.CommitChanges()
        RaiseEvent FinalWork()
    End Sub

End Class
