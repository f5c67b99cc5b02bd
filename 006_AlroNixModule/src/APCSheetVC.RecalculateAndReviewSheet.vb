' Implements actions for an APC sheet header and its child rows: territorial, presentation and
' per-product rows. The involve action opens a popup that asks for a product funding. It then
' marks one territorial row as involved and folds its area into that product's presentation and
' per-product rows, working in a separate object space. It commits twice, renumbering rows between
' the commits, and then refreshes the nested frame so the embedded list shows the result. Other
' handlers recompute the header totals from the child rows, and build or print review sheets,
' contracts and sales-policy reports filtered to the selected records. The handlers wrapped in Try
' show any exception in a critical message box with a localized caption.
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Security
Imports DevExpress.ExpressApp.Reports
Imports System.Security.Cryptography

Partial Public Class APCSheetVC
    Inherits ViewController
#Region "APCSheetByTerritorial"
    'APCSheetByTerritorial választása az összes területi sorból a finanszírozott táblába
    Private Sub aAPCSheetByTerritorial_InvolvedIN_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aAPCSheetByTerritorial_InvolvedIN.CustomizePopupWindowParams
        Try
            ' The popup gets its own object space and a new popup object created in that session,
            ' shown in the named detail view as a root view.
            Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim _obj As New APCSheetByTerritorial_InvolvedIN_PopUp(_ObjectSpace.Session)
            e.View = Application.CreateDetailView(_ObjectSpace, "APCSheetByTerritorial_InvolvedIN_PopUp_DetailView", True, _obj)
        Catch ex As Exception
            ' The exception text is shown as is, and the caption comes from the localized
            ' Exceptions\AlroNixExceptions group under the MsgBoxCheckItAgain key.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the user confirms the popup. It flags the selected territorial row as involved
    ''' for the chosen product, moves its area from the product-less presentation row to the
    ''' product's presentation row, and adds it to the product's contract quantity. After
    ''' committing, it renumbers the rows, commits again and refreshes the embedded view.
    ''' </summary>
    Private Sub aAPCSheetByTerritorial_InvolvedIN_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aAPCSheetByTerritorial_InvolvedIN.Execute
        Try
            Using _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            ' All edits go through a separate object space. Objects taken from the view, and the
            ' popup's product, are re-fetched into it with GetObject, and nothing reaches the view
            ' until commit and refresh.
            Dim _APCSheetHeaderMaster As APCSheetHeader = _objectSpace.GetObject(TryCast(CType(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, APCSheetHeader))
            If _APCSheetHeaderMaster Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            ' Only the first selected territorial row is processed; any further selected rows are
            ' ignored.
            Dim _APCSheetByTerritorial As APCSheetByTerritorial = _objectSpace.GetObject(TryCast(View.SelectedObjects(0), APCSheetByTerritorial))
            If _APCSheetByTerritorial Is Nothing Then Throw New Exception("*Nincs kijelölve egyetlen sor sem!")

            ' The popup object is read in place rather than re-fetched, because only its
            ' ProductsFunding values are copied; the product itself is brought into this object
            ' space with GetObject.
            Dim _APCSheetByTerritorialPopUpPopUp As APCSheetByTerritorial_InvolvedIN_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), APCSheetByTerritorial_InvolvedIN_PopUp)
            If _APCSheetByTerritorialPopUpPopUp Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            ' Without a ProductsFunding there is no product to assign, so the handler stops before
            ' any row is changed.
            If _APCSheetByTerritorialPopUpPopUp.ProductsFunding Is Nothing Then Throw New Exception("*Nem lett kiválasztva egyetlen termék sem a finanszírozáshoz!" & vbNewLine _
            & "A folyamat megszakadt!")

            'csak bejelölt sorokat keres, ez kell a rowindex szamolasahoz
            Dim _APCSheetByTerritorialCollectionInvolved As New XPCollection(Of APCSheetByTerritorial)(_objectSpace.Session, CriteriaOperator.Parse("APCSheetHeader=? AND Involved=True", _APCSheetHeaderMaster))
            'Change data footer
            _APCSheetByTerritorial.Involved = True
            _APCSheetByTerritorial.Products = _objectSpace.GetObject(_APCSheetByTerritorialPopUpPopUp.ProductsFunding.Products)
            ' The new index follows the rows already flagged involved; for example, with three
            ' involved rows stored, this row gets RowIndex 4.
            _APCSheetByTerritorial.RowIndex = _APCSheetByTerritorialCollectionInvolved.Count + 1

            'APCSheetPresentation
            Dim _APCSheetPresentation As APCSheetPresentation = _objectSpace.FindObject(Of APCSheetPresentation)(CriteriaOperator.Parse("APCSheetHeader=? AND Products=?", _APCSheetHeaderMaster, _objectSpace.GetObject(_APCSheetByTerritorialPopUpPopUp.ProductsFunding.Products)))
            If _APCSheetPresentation IsNot Nothing Then
                ' For example, an existing presentation area of 10 and a territorial area of 5
                ' give 15.
                _APCSheetPresentation.Area += _APCSheetByTerritorial.Area
            Else
                _APCSheetPresentation = New APCSheetPresentation(_objectSpace.Session)
                With _APCSheetPresentation
                    .APCSheetHeader = _APCSheetHeaderMaster
                    ' This index is only provisional, because every presentation row is renumbered
                    ' from 1 after the first commit.
                    .RowIndex = _APCSheetHeaderMaster.APCSheetPresentation.Count
                    .Area = _APCSheetByTerritorial.Area
                    ' The presentation year is the year after the database server's current year,
                    ' taken from GetSQLTime rather than the local clock.
                    .PresentationYear = GeneralFunction.GetSQLTime(_objectSpace.Session).Year + 1
                    .Products = _objectSpace.GetObject(_APCSheetByTerritorialPopUpPopUp.ProductsFunding.Products)
                End With
            End If

            'delete data FOR AREA OR UPDATE AREA
            Dim _APCSheetPresentationDelete As APCSheetPresentation = _objectSpace.FindObject(Of APCSheetPresentation)(CriteriaOperator.Parse("APCSheetHeader=? AND IsNull(Products)=True", _APCSheetHeaderMaster))
            If _APCSheetPresentationDelete IsNot Nothing Then
                If _APCSheetPresentationDelete.Area - _APCSheetByTerritorial.Area = 0 Then
                    _objectSpace.Delete(_APCSheetPresentationDelete)
                Else
                    _APCSheetPresentationDelete.Area -= _APCSheetByTerritorial.Area
                End If
            End If

            ' APCSheetByProducts
            Dim _APCSheetByProducts As APCSheetByProducts = _objectSpace.FindObject(Of APCSheetByProducts)(CriteriaOperator.Parse("APCSheetHeader=? AND Products=?", _APCSheetHeaderMaster, _APCSheetByTerritorial.Products))
            If _APCSheetByProducts IsNot Nothing Then
                _APCSheetByProducts.ContractQuantity += _APCSheetByTerritorial.Area
            Else
                _APCSheetByProducts = New APCSheetByProducts(_objectSpace.Session)
                With _APCSheetByProducts
                    .APCSheetHeader = _APCSheetHeaderMaster
                    .Products = _APCSheetByTerritorial.Products
                    .MaxContractQuantity = _APCSheetByTerritorialPopUpPopUp.ProductsFunding.MaxContractQuantity
                    .FundingHatoHUF = _APCSheetByTerritorialPopUpPopUp.ProductsFunding.FundingHatoHUF
                    ' Unlike presentation and non-involved territorial rows, per-product rows are
                    ' not renumbered later in this handler.
                    .RowIndex = _APCSheetHeaderMaster.APCSheetByProducts.Count
                    .ColleteralHatoHUF = _APCSheetByTerritorialPopUpPopUp.ProductsFunding.CollateralhatoHUF
                    .ContractQuantity = _APCSheetByTerritorial.Area
                    Dim _Year As Integer = GeneralFunction.GetSQLTime(_objectSpace.Session).Year
                    Dim _Month As Integer = 0
                    ' Maps the eMonths value to a month number from 1 to 12; any other value
                    ' leaves 0.
                    Select Case _APCSheetByTerritorialPopUpPopUp.ProductsFunding.ProductExpirationDate
                        Case eMonths.eJanuary
                            _Month = 1
                        Case eMonths.eFebruary
                            _Month = 2
                        Case eMonths.eMarch
                            _Month = 3
                        Case eMonths.eApril
                            _Month = 4
                        Case eMonths.eMay
                            _Month = 5
                        Case eMonths.eJune
                            _Month = 6
                        Case eMonths.eJuly
                            _Month = 7
                        Case eMonths.eAugust
                            _Month = 8
                        Case eMonths.eSeptember
                            _Month = 9
                        Case eMonths.eOctober
                            _Month = 10
                        Case eMonths.eNovember
                            _Month = 11
                        Case eMonths.eDecember
                            _Month = 12
                    End Select
                    ' The expiry is the last day of the chosen month. Before September it falls in
                    ' the server's current year, from September on in the next year. For example,
                    ' in May with eMarch, January 1 plus 3 months is April 1, minus one day gives
                    ' March 31 of this year; in October it gives March 31 of next year. A month of
                    ' 0 yields December 31 of the year before.
                    If GeneralFunction.GetSQLTime(_objectSpace.Session).Month < 9 Then
                        .ProductExpirationDate = (New DateTime(_Year, 1, 1)).AddMonths(_Month).AddDays(-1)
                    Else
                        .ProductExpirationDate = (New DateTime(_Year + 1, 1, 1)).AddMonths(_Month).AddDays(-1)
                    End If
                End With
            End If

            ' This commit stores the involved flag and any new, changed or deleted presentation
            ' rows, so the two database-criteria collections below see them.
            _objectSpace.CommitChanges()
            '-----------------------------------------------------------------------------------
            'ROWIndex újraszámolása APCSheetPresentation
            Dim _APCSheetPresentationCollection As New XPCollection(Of APCSheetPresentation)(_objectSpace.Session, CriteriaOperator.Parse("APCSheetHeader=?", _APCSheetHeaderMaster))
            ' Presentation rows get consecutive indexes from 1, in the order the collection
            ' returns them, since no sorting is set.
            Dim RowIndex As Long = 1
            For Each _obj As APCSheetPresentation In _APCSheetPresentationCollection
                _obj.RowIndex = RowIndex
                RowIndex += 1
            Next _obj

            'ROWIndex újraszámolása APCSheetByTerritorial
            Dim _APCSheetByTerritorialCollection As New XPCollection(Of APCSheetByTerritorial)(_objectSpace.Session, CriteriaOperator.Parse("APCSheetHeader=? AND Involved=False", _APCSheetHeaderMaster))
            RowIndex = 1
            For Each _obj2 As APCSheetByTerritorial In _APCSheetByTerritorialCollection
                _obj2.RowIndex = RowIndex
                RowIndex += 1
            Next _obj2
            '-----------------------------------------------------------------------------------
            _objectSpace.CommitChanges()
            ' The edits were made in a separate object space, so the embedded view's object space
            ' must reload to show them.
            OriginalObjectSpaceRefresh()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub

    'hozzáadás után a Nested Frame-nek küld egy Refresh jelet
    Private Sub OriginalObjectSpaceRefresh()
        ' Refreshes only when this controller's frame is a NestedFrame with a view; otherwise
        ' nothing is reloaded.
        Dim _nestedFrame = TryCast(Frame, NestedFrame)
        If _nestedFrame IsNot Nothing Then
            Dim _currentView = _nestedFrame.View
            If _currentView IsNot Nothing Then
                Dim _currentObjectSpace = _currentView.ObjectSpace
                _currentObjectSpace.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called after a delete on the nested presentation list. It renumbers the remaining rows in
    ''' the view's own object space, sorted by their old RowIndex so their order holds, and closes
    ''' gaps: 1, 2, 4 becomes 1, 2, 3. The commit also saves any other pending change in that object
    ''' space.
    ''' </summary>
    Private Sub APCSheetHeader_APCSheetPresentation_ListView_DeleteAction_Executed(sender As Object, e As ActionBaseEventArgs)
        Try
            Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _APCSheetHeaderMaster As APCSheetHeader = TryCast(CType(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, APCSheetHeader)
            If _APCSheetHeaderMaster Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            _APCSheetHeaderMaster.APCSheetPresentation.Sorting.Add(New DevExpress.Xpo.SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
            '-----------------------------------------------------------------------------------
            'ROWIndex újraszámolása APCSheetPresentation
            Dim RowIndex As Long = 1
            For Each _obj As APCSheetPresentation In _APCSheetHeaderMaster.APCSheetPresentation
                _obj.RowIndex = RowIndex
                RowIndex += 1
            Next _obj
            '-----------------------------------------------------------------------------------
            _objectSpace.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    'Újra számoltatja a mező értékeit
    Private Sub aAPCSheetHeader_ReCalculate_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aAPCSheetHeader_ReCalculate.Execute
        Try
            ' Totals are rebuilt in a fresh object space: each total is set to zero and then
            ' summed again, so repeated runs give the same values.
            Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim _APCSheetHeader As APCSheetHeader = _objectSpace.GetObject(TryCast(View.SelectedObjects(0), APCSheetHeader))
            If _APCSheetHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt a folyamat megszakadt!")

            _APCSheetHeader.DeferredPaymentHUF = 0
            _APCSheetHeader.TerritorialArea = 0
            _APCSheetHeader.ManagementTerritorialArea = 0
            For Each _APCSheetByProducts As APCSheetByProducts In _APCSheetHeader.APCSheetByProducts
                ' DeferredPaymentHUF sums FundingAmountHUF, while both territorial areas sum
                ' ContractQuantity over the per-product rows.
                _APCSheetHeader.DeferredPaymentHUF += _APCSheetByProducts.FundingAmountHUF
                _APCSheetHeader.TerritorialArea += _APCSheetByProducts.ContractQuantity
                _APCSheetHeader.ManagementTerritorialArea += _APCSheetByProducts.ContractQuantity 'Ez ebben az esetben még nem módosítható
                ' Comparing a Date with Nothing tests for the default Date value, so only unset
                ' funding dates fall back to the product's expiry date.
                If _APCSheetByProducts.FundingDate = Nothing Then _APCSheetByProducts.FundingDate = _APCSheetByProducts.ProductExpirationDate
            Next _APCSheetByProducts
            _APCSheetHeader.SalesDeferredPaymentHUF = _APCSheetHeader.DeferredPaymentHUF
            _APCSheetHeader.EconomyArea = 0
            For Each _APCSheetPresentation As APCSheetPresentation In _APCSheetHeader.APCSheetPresentation
                _APCSheetHeader.EconomyArea += _APCSheetPresentation.Area
            Next _APCSheetPresentation
            _APCSheetHeader.EconomyAreaOwner = 0
            ' OwnerState 0 counts toward owned area, and OwnerState 1 or 2 toward rented area;
            ' rows with any other state enter neither sum.
            Dim _APCSheetByTerritorialCollectionOwner As New XPCollection(Of APCSheetByTerritorial)(_objectSpace.Session, CriteriaOperator.Parse("APCSheetHeader=? AND OwnerState=0", _APCSheetHeader))
            If _APCSheetByTerritorialCollectionOwner.Count > 0 Then
                For Each _APCSheetByTerritorial As APCSheetByTerritorial In _APCSheetByTerritorialCollectionOwner
                    _APCSheetHeader.EconomyAreaOwner += _APCSheetByTerritorial.Area
                Next _APCSheetByTerritorial
            End If
            _APCSheetHeader.EconomyAreaRent = 0
            Dim _APCSheetByTerritorialCollectionRent As New XPCollection(Of APCSheetByTerritorial)(_objectSpace.Session, CriteriaOperator.Parse("APCSheetHeader=? AND (OwnerState=1 OR OwnerState=2)", _APCSheetHeader))
            If _APCSheetByTerritorialCollectionRent.Count > 0 Then
                For Each _APCSheetByTerritorial As APCSheetByTerritorial In _APCSheetByTerritorialCollectionRent
                    _APCSheetHeader.EconomyAreaRent += _APCSheetByTerritorial.Area
                Next _APCSheetByTerritorial
            End If
            ' A year above 1 means DateSigned differs from the default Date. With the product rows
            ' sorted by expiry descending, index 0 holds the latest expiry, and its distance from
            ' signing in whole days becomes DeferredPaymentDay; for example, an expiry 90 days
            ' after signing gives 90.
            If _APCSheetHeader.DateSigned.Year > 1 Then
                _APCSheetHeader.APCSheetByProducts.Sorting.Add(New DevExpress.Xpo.SortProperty("ProductExpirationDate", DevExpress.Xpo.DB.SortingDirection.Descending))
                If _APCSheetHeader.APCSheetByProducts.Count > 0 Then
                    Dim _maxDate As Date = _APCSheetHeader.APCSheetByProducts(0).ProductExpirationDate
                    _APCSheetHeader.DeferredPaymentDay = (_maxDate - _APCSheetHeader.DateSigned).Days
                Else
                    _APCSheetHeader.DeferredPaymentDay = 0
                End If
            Else
                _APCSheetHeader.DeferredPaymentDay = 0
            End If
            ' The management value copies the computed deferred payment day count.
            _APCSheetHeader.ManagementDeferredPaymentDay = _APCSheetHeader.DeferredPaymentDay
            ' The latest expiry is searched across all product rows, whatever the collection's
            ' order.
            If _APCSheetHeader.APCSheetByProducts.Count > 0 Then
                ' When there are no product rows, MaxExpirationDate keeps its previous value.
                _APCSheetHeader.MaxExpirationDate = _APCSheetHeader.APCSheetByProducts.Max(Function(p) p.ProductExpirationDate)
            End If
            _objectSpace.CommitChanges()
            'frissítés
            If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
                Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

#End Region

#Region "Review sheet"
    'Termék választó popup ablaka a nyomtatáshoz
    Private Sub aAPCSheetHeader_CreateReviewSheet_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aAPCSheetHeader_CreateReviewSheet.CustomizePopupWindowParams
        Try
            ' The popup lists the per-product rows of the selected header in a new object space.
            ' The criterion is added between BeginUpdateCriteria and EndUpdateCriteria so it is
            ' applied once, and the header is first fetched into that space.
            Dim _ObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
            Dim _APCSheetHeader As APCSheetHeader = TryCast(View.SelectedObjects(0), APCSheetHeader)
            Dim _APCSheetByProductsCollectionSource As New CollectionSource(_ObjectSpace, GetType(APCSheetByProducts))
            With _APCSheetByProductsCollectionSource
                .BeginUpdateCriteria()
                .Criteria.Add("Criteria", CriteriaOperator.Parse("APCSheetHeader=?", _ObjectSpace.GetObject(_APCSheetHeader)))
                .EndUpdateCriteria()
            End With
            e.View = Application.CreateListView("ProductsFunding_ListView", _APCSheetByProductsCollectionSource, False)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    'A kiválasztott termék alapján nyomtathatóvá teszi a nyomtatványokat
    Private Sub aAPCSheetHeader_CreateReviewSheet_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aAPCSheetHeader_CreateReviewSheet.Execute
        ' Prints the review sheet for the product picked in the popup. It collects the Oids of the
        ' header's involved territorial rows for that product and passes them as an Oid IN
        ' criterion to the report preview. The report comes from the header's
        ' APCParameters.ReportDataReviewSheet, and a missing report stops the handler with a
        ' message.
        Try
            Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _APCSheetHeader As APCSheetHeader = TryCast(View.SelectedObjects(0), APCSheetHeader)
            Dim _APCSheetByProducts As APCSheetByProducts = TryCast(e.PopupWindow.View.SelectedObjects(0), APCSheetByProducts)
            Dim _RDReviewSheet As ReportData = _APCSheetHeader.APCParameters.ReportDataReviewSheet
            If _RDReviewSheet Is Nothing Then Throw New Exception("*Nincs beállítva nyomtatvány!" & vbNewLine _
            & "A folyamat megszakadt!")

            Dim _APCSheetByTerritorialCollectionInvolved As New XPCollection(Of APCSheetByTerritorial)(_objectSpace.Session, CriteriaOperator.Parse("APCSheetHeader=? AND Products=? AND Involved=True", _APCSheetHeader, _objectSpace.GetObject(_APCSheetByProducts.Products)))
            Dim _arrayList As New ArrayList
            For Each _APCSheetByTerritorial As APCSheetByTerritorial In _APCSheetByTerritorialCollectionInvolved
                _arrayList.Add(_APCSheetByTerritorial.Oid)
            Next _APCSheetByTerritorial
            Dim _returnValue As CriteriaOperator = New InOperator("Oid", _arrayList)
            Frame.GetController(Of ReportServiceController)().ShowPreview(_RDReviewSheet, _returnValue, True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Works on a detail view whose APCSheetByProducts list is shown by a ListPropertyEditor and
    ''' reads the first selected product row. When that row has a contract, the contract opens in
    ''' its own object space in a separate new window; otherwise nothing happens.
    ''' </summary>
    Private Sub aAPCSheetHeader_OpenContract_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aAPCSheetHeader_OpenContract.Execute
        Try
            Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim _APCSheetHeader As APCSheetHeader = TryCast(View.SelectedObjects(0), APCSheetHeader)
            Dim _apcSheetByProducts As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("APCSheetByProducts"), ListPropertyEditor)
            Dim _apcSheetByProduct As APCSheetByProducts = CType(_apcSheetByProducts.ListView.SelectedObjects(0), APCSheetByProducts)

            If _apcSheetByProduct.Contracts IsNot Nothing Then
                ' Opens a detail view for an existing object
                Dim _objectSpace2 As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
                Dim _svp As New ShowViewParameters()
                Dim _createDetailView As New ShowViewSource(Frame, Nothing)
                _svp.CreatedView = Application.CreateDetailView(_objectSpace2, "Contracts_DetailView", True, _objectSpace2.GetObject(_apcSheetByProduct.Contracts))
                _svp.NewWindowTarget = NewWindowTarget.Separate
                _svp.TargetWindow = TargetWindow.NewWindow
                Application.ShowViewStrategy.ShowView(_svp, _createDetailView)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Creates one review header for the selected per-product row, described as "document number -
    ''' product short name", plus one review row per involved territorial row of the same header and
    ''' product. When no such rows exist nothing is created. The result is committed in the view's
    ''' object space, and this handler has no Try, so exceptions are not shown as message boxes.
    ''' </summary>
    Private Sub aAPCSheetHeader_CreateAPCSheetreviewHeader_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aAPCSheetHeader_CreateAPCSheetreviewHeader.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _APCSheetHeader As APCSheetHeader = TryCast(CType(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, APCSheetHeader)
        Dim _apcSheetByProduct As APCSheetByProducts = TryCast(View.SelectedObjects(0), APCSheetByProducts)

        If _APCSheetHeader IsNot Nothing Then
            Dim _APCSheetByTerritorialCollectionInvolved As New XPCollection(Of APCSheetByTerritorial)(_objectSpace.Session, CriteriaOperator.Parse("APCSheetHeader=? AND Products=? AND Involved=True", _APCSheetHeader, _apcSheetByProduct.Products))
            If _APCSheetByTerritorialCollectionInvolved.Count > 0 Then
                Dim _objAPCSheetReviewHeader As New APCSheetReviewHeader(_objectSpace.Session)
                With _objAPCSheetReviewHeader
                    .APCSheetByProducts = TryCast(View.SelectedObjects(0), APCSheetByProducts)
                    .Description = _APCSheetHeader.DocumentNumber & " - " & .APCSheetByProducts.Products.ShortName
                End With
                For Each _APCSheetByTerritorial As APCSheetByTerritorial In _APCSheetByTerritorialCollectionInvolved
                    Dim _objAPCSheetReviewRows As New APCSheetReviewRows(_objectSpace.Session)
                    With _objAPCSheetReviewRows
                        .APCSheetReviewHeader = _objAPCSheetReviewHeader
                        .APCSheetByTerritorial = _APCSheetByTerritorial
                    End With
                Next _APCSheetByTerritorial
                _objectSpace.CommitChanges()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the selected review header in its own detail view through the action's show-view
    ''' parameters, using a new object space, when the selection is a review header.
    ''' </summary>
    Private Sub aAPCSheetHeader_OpenAPCSheetReviewHeader_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aAPCSheetHeader_OpenAPCSheetReviewHeader.Execute
        Dim _objectSpace As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)
        Dim _APCSheetReviewHeader As APCSheetReviewHeader = _objectSpace.GetObject(TryCast(View.SelectedObjects(0), APCSheetReviewHeader))
        If _APCSheetReviewHeader IsNot Nothing Then
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(_objectSpace, "APCSheetReviewHeader_DetailView", True, _APCSheetReviewHeader)
        End If
    End Sub

#End Region

#Region "APCSheetByProductsSalesPolicyH"

    ''' <summary>
    ''' Prints the sales policy of the selected record. It uses the report of the APCParameters
    ''' whose CustomersFrom matches the record's, filtered to rows whose
    ''' APCSheetByProductsSalesPolicyH.Oid equals the selected Oid. If the parameters or the report
    ''' are missing, the handler does nothing.
    ''' </summary>
    Private Sub aAPCSheet_PSPH_Print_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aAPCSheet_PSPH_Print.Execute
        Dim _objectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _APCSheetByProductsSalesPolicyH As APCSheetByProductsSalesPolicyH = TryCast(View.SelectedObjects(0), APCSheetByProductsSalesPolicyH)
        If _APCSheetByProductsSalesPolicyH IsNot Nothing Then
            Dim _APCParameters As APCParameters = _objectSpace.FindObject(Of APCParameters)(CriteriaOperator.Parse("CustomersFrom=?", _APCSheetByProductsSalesPolicyH.CustomersFrom))
            If _APCParameters IsNot Nothing Then
                Dim _ReportDataSalesPolicy As ReportData = _APCParameters.ReportDataSalesPolicy
                If _ReportDataSalesPolicy IsNot Nothing Then
                    Frame.GetController(Of ReportServiceController)().ShowPreview(_ReportDataSalesPolicy, CriteriaOperator.Parse("APCSheetByProductsSalesPolicyH.Oid=?", _APCSheetByProductsSalesPolicyH.Oid), True)
                End If
            End If
        End If
    End Sub

#End Region

End Class
