' Drives an APCSheetHeader record through its status chain and keeps its parcel rows
' (APCSheetByTerritorial), per-product rows (APCSheetByProducts), presentation rows and area
' totals in step, through XAF popup and simple actions. Each action handler opens its own
' XPObjectSpace, pulls the selected or master header into it with GetObject, changes objects
' there, commits at the end and then calls OriginalObjectSpaceRefresh. A thrown exception skips
' the commit and is shown in a critical message box with a localized caption. Adding a parcel
' raises the matching product row's ContractQuantity and the header's TerritorialArea and
' ManagementTerritorialArea by the parcel's area, and both delete actions subtract those amounts
' again. The status and new-parcel popups are built by their CustomizePopupWindowParams handlers,
' and the Execute handlers read the values entered there, while Create_APCSheetHeader_NEW copies
' one header's data onto another header within a given object space.
Imports DevExpress.XtraReports.UI
Imports System.ComponentModel
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Actions
Imports System.Data.SqlClient
Imports DevExpress.Xpo.DB
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.Data
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.ExpressApp.SystemModule

Partial Public Class APCSheetVC
    Inherits ViewController

    ''' <summary>
    ''' Itt szedem a Header-t, és ezen alapulva berakok egy újat!
    ''' </summary>
    Private Sub Create_APCSheetHeader_NEW(ByVal onew As XPObjectSpace, ByVal APCSheetHeader_NEW As APCSheetHeader, ByVal APCSheetHeader As APCSheetHeader)
        ' Errors jump to ErrFin, which resumes after the failing statement for codes 91 and 13, so
        ' a source reference that is Nothing leaves the matching target property as it was and the
        ' copy carries on with the next field.
        On Error GoTo ErrFin

        ' References are re-read in the target object space by their Oid, so the new header points
        ' at objects of onew; plain values are copied as they are.
        With APCSheetHeader_NEW
            ' If the source header's APCParameters is Nothing, reading .Oid raises error 91 and
            ' this single assignment is skipped.
            .APCParameters = onew.GetObjectByKey(Of APCParameters)(APCSheetHeader.APCParameters.Oid)
            .HRPerson = onew.GetObjectByKey(Of HRPerson)(APCSheetHeader.HRPerson.Oid)
            .ContactsWithFullRight = onew.GetObjectByKey(Of Contacts)(APCSheetHeader.ContactsWithFullRight.Oid)
            .CustomersFrom = onew.GetObjectByKey(Of CustomersFrom)(APCSheetHeader.CustomersFrom.Oid)
            .CropProtectionSpecialist = onew.GetObjectByKey(Of Contacts)(APCSheetHeader.CropProtectionSpecialist.Oid)
            .ShortName = APCSheetHeader.ShortName
            ' The copy starts as registered and not a new contact, whatever status and flag the
            ' source header had.
            .APCStatus = eAPCStatus.eRegistered
            .IsNewContact = False
            .PaymentDiscipline = APCSheetHeader.PaymentDiscipline
            .CleanerDryerMachinetype = APCSheetHeader.CleanerDryerMachinetype
            .CleanerDryerMachineCapacity = APCSheetHeader.CleanerDryerMachineCapacity
            .ShipmentCapacityMachine = APCSheetHeader.ShipmentCapacityMachine
            .ShipmentCapacityAmount = APCSheetHeader.ShipmentCapacityAmount
            .StorageCapacitybyFlat = APCSheetHeader.StorageCapacitybyFlat
            .StorageCapacitybySilo = APCSheetHeader.StorageCapacitybySilo
            .MachineryTractors = APCSheetHeader.MachineryTractors
            .MachineryTillage = APCSheetHeader.MachineryTillage
            .MachineryHarvesting = APCSheetHeader.MachineryHarvesting
            .MachineryFighting = APCSheetHeader.MachineryFighting
            .MachinerySeedDrill = APCSheetHeader.MachinerySeedDrill
            .MachinerySpecial = APCSheetHeader.MachinerySpecial
            .EconomyArea = APCSheetHeader.EconomyArea
            .EconomyMajorCropsGrown = APCSheetHeader.EconomyMajorCropsGrown
            .EconomyAreaOwner = APCSheetHeader.EconomyAreaOwner
            .EconomyAreaRent = APCSheetHeader.EconomyAreaRent
            .MainCustomers = APCSheetHeader.MainCustomers
            .Description = APCSheetHeader.Description
            .TerritorialArea = APCSheetHeader.TerritorialArea
            .DeferredPaymentDay = APCSheetHeader.DeferredPaymentDay
            .DeferredPaymentHUF = APCSheetHeader.DeferredPaymentHUF
            .Activity = APCSheetHeader.Activity
            .ActivityStartDate = APCSheetHeader.ActivityStartDate
            .IsPrivateCredit = APCSheetHeader.IsPrivateCredit
            .IsPrivateCreditAmountHUF = APCSheetHeader.IsPrivateCreditAmountHUF
            .OtherCompanyInfo = APCSheetHeader.OtherCompanyInfo
        End With

' Also reached when the With block finishes without error; Err.Number is then 0 and neither test
' matches, so the sub just ends.
ErrFin:
        ' 91 is the code for a missing object reference, e.g. CropProtectionSpecialist being
        ' Nothing; Resume Next continues at the statement after the one that failed.
        If Err.Number = 91 Then
            Resume Next
        End If
        ' 13 is a type mismatch in one assignment; it is skipped the same way, so only that field
        ' stays uncopied.
        If Err.Number = 13 Then
            Resume Next
        End If
    End Sub
    Private Sub APCSheetByProductsOrderInRows_ListView_RefreshAction_Execute(ByVal sender As Object, _
                                                                             ByVal e As SimpleActionExecuteEventArgs)

    End Sub
    ''' <summary>
    ''' Builds the status popup: a new object space holds a fresh APCSheetHeaderSetAPCStatus_PopUp,
    ''' which is preset to the first selected header's current status so the dialog opens on it.
    ''' </summary>
    Private Sub aAPCSheetHeaderSetAPCStatus_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aAPCSheetHeaderSetAPCStatus.CustomizePopupWindowParams
        Try
            Dim onew As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim popup_APCSheetHeaderSetAPCStatus As New APCSheetHeaderSetAPCStatus_PopUp(onew.Session)
            ' Only the first selected object is used; with no selection the index access throws
            ' and the Catch shows the message, so no popup view is assigned.
            Dim APCSheetHeader As APCSheetHeader = onew.GetObject(Of APCSheetHeader)(TryCast(View.SelectedObjects(0), APCSheetHeader))
            If APCSheetHeader Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If
            popup_APCSheetHeaderSetAPCStatus.APCStatus = APCSheetHeader.APCStatus 'Blokkolva a Vezetőségtől jövő engedélyezési jelzéssel működik.
            ' The third argument makes it a root detail view over onew; the Execute handler later
            ' reads this object back from e.PopupWindow.View.
            e.View = Application.CreateDetailView(onew, "APCSheetHeaderSetAPCStatus_PopUp_DetailView", True, popup_APCSheetHeaderSetAPCStatus)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Applies the status picked in the popup to the first selected header after checking the
    ''' preconditions of that step; eRegistered and eReject are set from any state, while eSigned,
    ''' eSendToBank, eSendToInsurrance and eAccepted each require the state before it in that order.
    ''' </summary>
    Private Sub aAPCSheetHeaderSetAPCStatus_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aAPCSheetHeaderSetAPCStatus.Execute
        Try
            '******************************************************************
            'APCSheetHeaderot az Üzletkötő vezetője az alábbi értékekkel zárja:
            'APCStatus=eRegistered
            'APCStatus=eReject
            'APCStatus=eSigned A "Szerződés aláírva"
            'APCStatus=eSendToBank  A "Bankba küldés"
            'APCStatus=eSendToInsurrance A "Biztosítóhoz küldés"
            'APCStatus=eAccepted
            '******************************************************************
            Dim onew As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            ' The header is re-read in the new object space, so the status change is committed
            ' from onew and not from the view's own space.
            Dim APCSheetHeader As APCSheetHeader = onew.GetObject(Of APCSheetHeader)(TryCast(View.SelectedObjects(0), APCSheetHeader))
            If APCSheetHeader Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If
            ' The popup object is fetched into onew from the popup window's view; if it is
            ' missing, the action ends with the generic error.
            Dim popup_APCSheetHeaderSetAPCStatus As APCSheetHeaderSetAPCStatus_PopUp = onew.GetObject(Of APCSheetHeaderSetAPCStatus_PopUp)(TryCast(e.PopupWindow.View.SelectedObjects(0), APCSheetHeaderSetAPCStatus_PopUp))
            If popup_APCSheetHeaderSetAPCStatus Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If
            ' A status with no Case here changes nothing, yet the commit below still runs.
            Select Case popup_APCSheetHeaderSetAPCStatus.APCStatus
                Case eAPCStatus.eRegistered
                    'Nincs dolgom az értékekkel!
                    APCSheetHeader.APCStatus = eAPCStatus.eRegistered
                Case eAPCStatus.eReject
                    'Nincs dolgom az értékekkel!
                    APCSheetHeader.APCStatus = eAPCStatus.eReject
                Case eAPCStatus.eSigned 'Termeltetési szerződés rendszerbe vitele és valóssá tétele
                    '******************************************************************************************
                    '1.Szerződés aláírásra javasolom
                    '2.Hozzá kell adni az eredeti PDF és SIGNED PDF-et.
                    '3.Termelésbe bevont terület az szerződés bemutatkozási fülön lévő Terület darab megegyezik!
                    '******************************************************************************************
                    If APCSheetHeader.APCStatus <> eAPCStatus.eRegistered Then 'Csak iktatott terület vihető rendszerbe!
                        Throw New Exception("*A termeltetési szerződés nem iktatási állapotban van!")
                    End If
                    ' Both the original and the signed document must be attached, and the
                    ' salesperson's proposal must be eSuggest, before the area check runs.
                    If APCSheetHeader.PDFOriginal Is Nothing Then
                        Throw New Exception("*Nincs becsatolva az eredeti dokumentum!")
                    End If
                    If APCSheetHeader.PDFSigned Is Nothing Then
                        Throw New Exception("*Nincs becsatolva az aláírt dokumentum!")
                    End If
                    If APCSheetHeader.SalespersonsProposal <> eSalespersonsProposal.eSuggest Then
                        Throw New Exception("*Az üzletkötőnek javasolnia kell a szerződéskötést!")
                    End If
                    '***********************************************************************************
                    'Termelésbe bevont terület az szerződés bemutatkozási fülön lévő Terület darab megegyezik!
                    '***********************************************************************************
                    Dim PresentationInvolved As Double = 0
                    ' Sums the areas of the header's parcels marked Involved; the next query sums
                    ' the rest, and the two together must match the total of the presentation
                    ' rows.
                    Dim XPCollection_APCSheetByTerritorial_PresentationInvolved As XPCollection(Of APCSheetByTerritorial) = _
                            New XPCollection(Of APCSheetByTerritorial)(onew.Session, _
                                                                       CriteriaOperator.Parse("APCSheetHeader=? AND Involved=True", APCSheetHeader), _
                                                                       New SortProperty() {})
                    For Each APCSheetByTerritorial_PresentationInvolved In XPCollection_APCSheetByTerritorial_PresentationInvolved
                        PresentationInvolved = PresentationInvolved + APCSheetByTerritorial_PresentationInvolved.Area
                    Next
                    '***********************************************************************************
                    'Termelésbe nem bevont terület az szerződés bemutatkozási fülön lévő Terület darab megegyezik!
                    '***********************************************************************************
                    Dim PresentationNotInvolved As Double = 0
                    Dim XPCollection_APCSheetByTerritorial_PresentationNotInvolved As XPCollection(Of APCSheetByTerritorial) = _
                            New XPCollection(Of APCSheetByTerritorial)(onew.Session, _
                                                                       CriteriaOperator.Parse("APCSheetHeader=? AND Involved=False", APCSheetHeader), _
                                                                       New SortProperty() {})
                    For Each APCSheetByTerritorial_PresentationNotInvolved In XPCollection_APCSheetByTerritorial_PresentationNotInvolved
                        PresentationNotInvolved = PresentationNotInvolved + APCSheetByTerritorial_PresentationNotInvolved.Area
                    Next
                    Dim PresentationTerritorial As Double = 0
                    ' Presentation rows are totalled over every row of the header, with no
                    ' Involved filter.
                    Dim XPCollection_APCSheetPresentation As XPCollection(Of APCSheetPresentation) = _
                            New XPCollection(Of APCSheetPresentation)(onew.Session, _
                            CriteriaOperator.Parse("APCSheetHeader=?", APCSheetHeader), _
                            New SortProperty() {})
                    For Each APCSheetPresentation In XPCollection_APCSheetPresentation
                        PresentationTerritorial = PresentationTerritorial + APCSheetPresentation.Area
                    Next
                    ' Each sum is first cut to 4 decimals, then compared at 2 decimals, rounding
                    ' halves away from zero. Example: involved 10.004 plus not involved 5.0 gives
                    ' 15.004, compared as 15.00, which matches a presentation total of 15.0; a
                    ' presentation total of 15.01 would not match.
                    PresentationInvolved = Math.Round(PresentationInvolved, 4, MidpointRounding.AwayFromZero)
                    PresentationNotInvolved = Math.Round(PresentationNotInvolved, 4, MidpointRounding.AwayFromZero)
                    PresentationTerritorial = Math.Round(PresentationTerritorial, 4, MidpointRounding.AwayFromZero)
                    ' On a mismatch both rounded totals go into the message, and the Throw skips
                    ' both the status change and the commit.
                    If Math.Round(PresentationInvolved + PresentationNotInvolved, 2, MidpointRounding.AwayFromZero) <> Math.Round(PresentationTerritorial, 2, MidpointRounding.AwayFromZero) Then
                        Throw New Exception(String.Format("Nem egyezik meg a termelésbe bevont és termelésbe nem bevont területek összege a " & vbCrLf & "bemutatkozás rovatban szereplő területek összegével! Kérem, ellenőrizze! {0} {1}", _
                                            Math.Round(PresentationInvolved + PresentationNotInvolved, 2, MidpointRounding.AwayFromZero), _
                                            Math.Round(PresentationTerritorial, 2, MidpointRounding.AwayFromZero)))
                    End If
                    APCSheetHeader.APCStatus = eAPCStatus.eSigned
                Case eAPCStatus.eSendToBank 'Termeltetési szerződésnek bankba küldése és a válasz rögzítése:
                    ' Sending to the bank needs the signed state and nothing else here.
                    If APCSheetHeader.APCStatus <> eAPCStatus.eSigned Then
                        Throw New Exception("*A termeltetési szerződés nem aláírt állapotban van!")
                    End If
                    APCSheetHeader.APCStatus = eAPCStatus.eSendToBank

                Case eAPCStatus.eSendToInsurrance 'Termeltetési szerződésnek biztosítóhoz küldése:
                    If APCSheetHeader.APCStatus <> eAPCStatus.eSendToBank Then
                        Throw New Exception("*A termeltetési szerződés nem bankba küldés állapotban van!")
                    End If
                    ' Forwarding to the insurer also needs the management qualification state
                    ' eCreditental and a bank date that is set.
                    If APCSheetHeader.ManagementQualificationState <> eManagementQualificationState.eCreditental Then 'Csak a banki engedéllyel értékelt kérelmeket lehet továbbítani!
                        Throw New Exception("*Csak engedélyezett státuszú szerződés küldhető biztosítóhoz!")
                    End If
                    ' A SendToBankDate whose year is more than ten years before the database
                    ' server's current year counts as not set, which also covers the default Date
                    ' value of year 1.
                    If APCSheetHeader.SendToBankDate.Year < GetSQLTime(onew.Session).Year - 10 Then
                        Throw New Exception("*Nincs beállítva a banki döntés dátuma!")
                    End If
                    APCSheetHeader.APCStatus = eAPCStatus.eSendToInsurrance

                Case eAPCStatus.eAccepted 'Termeltetési szerződés engedélyezési okiratának megtekintése, szerkesztése:
                    ' Acceptance needs the insurer state, an attached acceptance document,
                    ' eCreditental qualification, and a nonzero approved number of days, amount
                    ' and area.
                    If APCSheetHeader.APCStatus <> eAPCStatus.eSendToInsurrance Then
                        Throw New Exception("*A termeltetési szerződés nem biztosítóhoz küldés állapotban van!")
                    End If
                    If APCSheetHeader.ManagementAcceptDocument Is Nothing Then
                        Throw New Exception("*Nincs becsatolva az engedélyezési okirat!")
                    End If
                    If APCSheetHeader.ManagementQualificationState <> eManagementQualificationState.eCreditental Then 'Csak a banki pozitív döntéssel elfogadott kérelmet lehet elfogadott státuszba helyezni!
                        Throw New Exception("*Csak a bank által jóváhagyott szerződés lehet elfogadott státuszban!")
                    End If
                    If APCSheetHeader.ManagementDeferredPaymentDay = 0 Then
                        Throw New Exception("*A halaszott fizetési napok száma nem lehet nulla!")
                    End If
                    If APCSheetHeader.ManagementDeferredPaymentHUF = 0 Then
                        Throw New Exception("*A jóváhagyott összeg értéke nem lehet nulla!")
                    End If
                    ' Both amounts are compared at one decimal, halves rounded away from zero: an
                    ' approved 999.96 becomes 1000.0 and passes against a proposed 1000.0, while
                    ' 999.94 becomes 999.9 and is refused.
                    If Math.Round(APCSheetHeader.ManagementDeferredPaymentHUF, 1, MidpointRounding.AwayFromZero) < Math.Round(APCSheetHeader.DeferredPaymentHUF, 1, MidpointRounding.AwayFromZero) Then
                        Throw New Exception("*A biztosító által enegdélyezett összeg kisebb, mint az üzletkötő által javasolt összeg!")
                    End If
                    If APCSheetHeader.ManagementTerritorialArea = 0 Then
                        Throw New Exception("*A jóváhagyott terület értéke nem lehet nulla!")
                    End If
                    APCSheetHeader.APCStatus = eAPCStatus.eAccepted

            End Select
            ' The status change is saved only here, after every check of the chosen case has
            ' passed.
            onew.CommitChanges()
            OriginalObjectSpaceRefresh()
        Catch ex As Exception
            ' Any failed check ends up here; onew is not committed, so the header keeps its
            ' previous status.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub
    ''' <summary>
    ''' Opens the new-parcel popup on a blank APCSheetByTerritorial_New_PopUp in its own object
    ''' space; the Execute handler below reads city, lot, block, area, product, owner state and rent
    ''' due date from it.
    ''' </summary>
    Private Sub aAPCSheetByTerritorial_New_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aAPCSheetByTerritorial_New.CustomizePopupWindowParams
        Try
            Dim onew As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim APCSheetByTerritorial_New_PopUp As New APCSheetByTerritorial_New_PopUp(onew.Session)
            e.View = Application.CreateDetailView(onew, "APCSheetByTerritorial_New_PopUp_DetailView", True, APCSheetByTerritorial_New_PopUp)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Adds one involved parcel to the master header of the nested list and books its area on the
    ''' matching product row and on the header's two area totals, all in one commit.
    ''' </summary>
    Private Sub aAPCSheetByTerritorial_New_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aAPCSheetByTerritorial_New.Execute
        Try
            Dim onew As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            ' The header comes from the master object of the nested list's
            ' PropertyCollectionSource; if the view is not such a list, a TryCast gives Nothing
            ' and the next member access throws into the Catch.
            Dim APCSheetHeader As APCSheetHeader = onew.GetObject(Of APCSheetHeader)(TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, APCSheetHeader))
            If APCSheetHeader Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If
            Dim popup_APCSheetByTerritorial_New As APCSheetByTerritorial_New_PopUp = onew.GetObject(Of APCSheetByTerritorial_New_PopUp)(TryCast(e.PopupWindow.View.SelectedObjects(0), APCSheetByTerritorial_New_PopUp))
            If popup_APCSheetByTerritorial_New Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If
            ' Counts only involved parcels, so the new row's index follows them: with three
            ' involved parcels it gets 4, however many non-involved rows exist.
            Dim XPCollection_APCSheetByTerritorial As XPCollection(Of APCSheetByTerritorial) = _
            New XPCollection(Of APCSheetByTerritorial)(onew.Session, CriteriaOperator.Parse("APCSheetHeader=? AND Involved=True", APCSheetHeader), New SortProperty() {})
            Dim APCSheetByTerritorial_New As New APCSheetByTerritorial(onew.Session)
            With APCSheetByTerritorial_New
                .APCSheetHeader = APCSheetHeader
                .RowIndex = XPCollection_APCSheetByTerritorial.Count + 1
                .Involved = True
                .City = popup_APCSheetByTerritorial_New.City
                .LotNumber = popup_APCSheetByTerritorial_New.LotNumber
                .BlockNumber = popup_APCSheetByTerritorial_New.BlockNumber
                .Area = popup_APCSheetByTerritorial_New.Area
                ' The popup's Products value holds the product in its own Products property; the
                ' product is re-read in onew before it is assigned.
                .Products = onew.GetObject(Of Products)(popup_APCSheetByTerritorial_New.Products.Products)
                .OwnerState = popup_APCSheetByTerritorial_New.OwnerState
                .DueDateRent = popup_APCSheetByTerritorial_New.DueDateRent
            End With
            ' One product row per header and product is looked up; if one is found, the parcel's
            ' area is added to its contract quantity, otherwise a new product row is created with
            ' that area as its starting quantity.
            Dim APCSheetByProducts As APCSheetByProducts = onew.FindObject(Of APCSheetByProducts)(CriteriaOperator.Parse("APCSheetHeader=? AND Products=?", APCSheetHeader, APCSheetByTerritorial_New.Products))
            If APCSheetByProducts IsNot Nothing Then
                With APCSheetByProducts
                    .ContractQuantity = .ContractQuantity + APCSheetByTerritorial_New.Area
                End With
            Else
                ' Funding, collateral and maximum contract quantity are taken from the product
                ' chosen in the popup.
                APCSheetByProducts = New APCSheetByProducts(onew.Session)
                With APCSheetByProducts
                    .APCSheetHeader = APCSheetHeader
                    .Products = APCSheetByTerritorial_New.Products
                    .MaxContractQuantity = popup_APCSheetByTerritorial_New.Products.MaxContractQuantity
                    .FundingHatoHUF = popup_APCSheetByTerritorial_New.Products.FundingHatoHUF
                    ' Takes the current count of the header's product rows; the parcel delete
                    ' action later renumbers these rows from 1.
                    .RowIndex = APCSheetHeader.APCSheetByProducts.Count
                    .ColleteralHatoHUF = popup_APCSheetByTerritorial_New.Products.CollateralhatoHUF
                    .ContractQuantity = popup_APCSheetByTerritorial_New.Area
                    Dim TheYear As Integer = GetSQLTime(onew.Session).Year
                    Dim TheMonth As Integer = 0
                    ' Maps the product's expiration month to 1 to 12; a value that matches no Case
                    ' leaves 0.
                    Select Case popup_APCSheetByTerritorial_New.Products.ProductExpirationDate
                        Case eMonths.eJanuary
                            TheMonth = 1
                        Case eMonths.eFebruary
                            TheMonth = 2
                        Case eMonths.eMarch
                            TheMonth = 3
                        Case eMonths.eApril
                            TheMonth = 4
                        Case eMonths.eMay
                            TheMonth = 5
                        Case eMonths.eJune
                            TheMonth = 6
                        Case eMonths.eJuly
                            TheMonth = 7
                        Case eMonths.eAugust
                            TheMonth = 8
                        Case eMonths.eSeptember
                            TheMonth = 9
                        Case eMonths.eOctober
                            TheMonth = 10
                        Case eMonths.eNovember
                            TheMonth = 11
                        Case eMonths.eDecember
                            TheMonth = 12
                    End Select

                    ' The expiry is the last day of that month: from January to August it falls in
                    ' the database server's current year, from September on in the next year.
                    ' Example: for March in October of year Y, New Date(Y+1,1,1).AddMonths(3) is
                    ' April 1 of Y+1, and one day back gives March 31 of Y+1. With month 0 the
                    ' result is December 31 of the year before.
                    If GetSQLTime(onew.Session).Month < 9 Then
                        .ProductExpirationDate = New Date(TheYear, 1, 1).AddMonths(TheMonth).AddDays(-1)
                    Else
                        .ProductExpirationDate = New Date(TheYear + 1, 1, 1).AddMonths(TheMonth).AddDays(-1)
                    End If
                End With

            End If
            ' Both header totals grow by the parcel's area, the same amount the delete actions
            ' subtract again.
            With APCSheetHeader
                .ManagementTerritorialArea = .ManagementTerritorialArea + APCSheetByTerritorial_New.Area
                .TerritorialArea = .TerritorialArea + APCSheetByTerritorial_New.Area
            End With
            onew.CommitChanges()
            OriginalObjectSpaceRefresh()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Removes the product rows chosen in the nested list of the master header; the header's totals
    ''' are cut by each row's ContractQuantity, read from the selected object itself.
    ''' </summary>
    Private Sub aAPCSheetByProducts_Delete_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aAPCSheetByProducts_Delete.Execute
        Try
            Dim onew As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim APCSheetHeader As APCSheetHeader = onew.GetObject(Of APCSheetHeader)(TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, APCSheetHeader))
            If APCSheetHeader Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If
            Dim ArrayListAPCSheetByProducts As New ArrayList
            Dim ArrayListAPCSheetPresentation As New ArrayList
            Dim ArrayListAPCSheetByTerritorial As New ArrayList
            ' Each selected product row is gathered in this object space, together with its
            ' presentation row and every parcel of the same product, and its quantity is taken
            ' off the header's totals. All three lists are then deleted in one commit.
            For Each APCSheetByProducts As APCSheetByProducts In View.SelectedObjects
                ArrayListAPCSheetByProducts.Add(onew.GetObject(Of APCSheetByProducts)(APCSheetByProducts))
                With APCSheetHeader
                    .ManagementTerritorialArea = .ManagementTerritorialArea - APCSheetByProducts.ContractQuantity
                    .TerritorialArea = .TerritorialArea - APCSheetByProducts.ContractQuantity
                End With
                ' FindObject returns a single presentation row matching header and product, so
                ' only that one is collected for this product.
                Dim APCSheetPresentation As APCSheetPresentation = onew.FindObject(Of APCSheetPresentation)(CriteriaOperator.Parse("APCSheetHeader=? AND Products=?", APCSheetHeader, onew.GetObject(Of Products)(APCSheetByProducts.Products)))
                If APCSheetPresentation IsNot Nothing Then
                    ArrayListAPCSheetPresentation.Add(onew.GetObject(Of APCSheetPresentation)(APCSheetPresentation))
                End If
                ' Parcels are matched by product alone, so both involved and non-involved parcels
                ' of the product are removed.
                Dim XPCollection_APCSheetByTerritorial As XPCollection(Of APCSheetByTerritorial) = _
                New XPCollection(Of APCSheetByTerritorial)(onew.Session, CriteriaOperator.Parse("APCSheetHeader=? AND Products=?", APCSheetHeader, onew.GetObject(Of Products)(APCSheetByProducts.Products)), New SortProperty() {})
                If XPCollection_APCSheetByTerritorial.Count > 0 Then
                    For Each APCSheetByTerritorial As APCSheetByTerritorial In XPCollection_APCSheetByTerritorial
                        ArrayListAPCSheetByTerritorial.Add(onew.GetObject(Of APCSheetByTerritorial)(APCSheetByTerritorial))
                    Next
                End If
            Next
            ' The three lists are marked for deletion in this order and saved by the single
            ' commit; an exception before it leaves all rows and totals unchanged.
            onew.Delete(ArrayListAPCSheetByProducts)
            onew.Delete(ArrayListAPCSheetByTerritorial)
            onew.Delete(ArrayListAPCSheetPresentation)
            onew.CommitChanges()
            OriginalObjectSpaceRefresh()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Removes the selected parcels, then renumbers the remaining involved parcels and all product
    ''' rows from 1 and commits a second time.
    ''' </summary>
    Private Sub aAPCSheetByTerritorial_Delete_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aAPCSheetByTerritorial_Delete.Execute
        Try
            Dim onew As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim APCSheetHeader As APCSheetHeader = onew.GetObject(Of APCSheetHeader)(TryCast(TryCast(TryCast(View, ListView).CollectionSource, PropertyCollectionSource).MasterObject, APCSheetHeader))
            If APCSheetHeader Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If
            Dim ArrayListAPCSheetByTerritorial As New ArrayList
            ' Each selected parcel's area is taken off its product's presentation row, its
            ' product row and the header's totals. When several parcels of one product are
            ' selected, the reductions add up on the same objects.
            For Each APCSheetByTerritorial As APCSheetByTerritorial In View.SelectedObjects
                ArrayListAPCSheetByTerritorial.Add(onew.GetObject(Of APCSheetByTerritorial)(APCSheetByTerritorial))
                Dim APCSheetPresentation As APCSheetPresentation = onew.FindObject(Of APCSheetPresentation)(CriteriaOperator.Parse("APCSheetHeader=? AND Products=?", APCSheetHeader, onew.GetObject(Of Products)(APCSheetByTerritorial.Products)))
                If APCSheetPresentation IsNot Nothing Then
                    ' When the parcel takes up the whole remaining presentation area, exactly 0
                    ' after subtraction, the presentation row is queued for deletion together with
                    ' the parcels instead of being reduced; e.g. 12.5 minus 12.5 deletes it, while
                    ' 12.5 minus 4 leaves 8.5.
                    If APCSheetPresentation.Area - APCSheetByTerritorial.Area = 0 Then
                        ArrayListAPCSheetByTerritorial.Add(APCSheetPresentation)
                    Else
                        With APCSheetPresentation
                            .Area = .Area - APCSheetByTerritorial.Area
                        End With
                    End If
                End If

                Dim APCSheetByProducts As APCSheetByProducts = onew.FindObject(Of APCSheetByProducts)(CriteriaOperator.Parse("APCSheetHeader=? AND Products=?", APCSheetHeader, onew.GetObject(Of Products)(APCSheetByTerritorial.Products)))
                If APCSheetByProducts IsNot Nothing Then
                    ' The same rule applies to the product row's contract quantity; the header
                    ' totals are reduced only when a product row was found.
                    If APCSheetByProducts.ContractQuantity - APCSheetByTerritorial.Area = 0 Then
                        ArrayListAPCSheetByTerritorial.Add(APCSheetByProducts)
                    Else
                        With APCSheetByProducts
                            .ContractQuantity = .ContractQuantity - APCSheetByTerritorial.Area
                        End With
                    End If
                    With APCSheetHeader
                        .ManagementTerritorialArea = .ManagementTerritorialArea - APCSheetByTerritorial.Area
                        .TerritorialArea = .TerritorialArea - APCSheetByTerritorial.Area
                    End With
                End If
            Next

            ' The list mixes parcels, presentation rows and product rows; all of them are deleted
            ' by this first commit, before any renumbering.
            onew.Delete(ArrayListAPCSheetByTerritorial)
            onew.CommitChanges()

            'A fennmaradó terület termőhelyek megjelentetése
            Dim Int64_RowIndex As Int64 = 1
            ' Reloads the involved parcels left after the commit in RowIndex order and gives them
            ' 1, 2, 3 and so on; e.g. remaining indices 1, 3, 4 become 1, 2, 3. Non-involved
            ' parcels keep their indices.
            Dim XPCollection_APCSheetByTerritorial As XPCollection(Of APCSheetByTerritorial) = _
                New XPCollection(Of APCSheetByTerritorial)(onew.Session, CriteriaOperator.Parse("APCSheetHeader=? AND Involved=True", APCSheetHeader), New SortProperty() {New SortProperty("RowIndex", SortingDirection.Ascending)})
            If XPCollection_APCSheetByTerritorial.Count > 0 Then
                For Each APCSheetByTerritorial As APCSheetByTerritorial In XPCollection_APCSheetByTerritorial
                    With APCSheetByTerritorial
                        .RowIndex = Int64_RowIndex
                    End With
                    Int64_RowIndex = Int64_RowIndex + 1
                Next
            End If
            'A fennmaradó terület - Termelési térmék neve megjelentetése
            Dim XPCollection_APCSheetByProducts As XPCollection(Of APCSheetByProducts) = _
                New XPCollection(Of APCSheetByProducts)(onew.Session, CriteriaOperator.Parse("APCSheetHeader=?", APCSheetHeader), New SortProperty() {New SortProperty("RowIndex", SortingDirection.Ascending)})
            ' Product rows are renumbered the same way, over all rows of the header.
            Int64_RowIndex = 1
            If XPCollection_APCSheetByProducts.Count > 0 Then
                For Each APCSheetByProducts As APCSheetByProducts In XPCollection_APCSheetByProducts
                    With APCSheetByProducts
                        .RowIndex = Int64_RowIndex
                    End With
                    Int64_RowIndex = Int64_RowIndex + 1
                Next
            End If
            ' This second commit saves only the new indices; if it fails, the deletions above are
            ' already saved.
            onew.CommitChanges()

            OriginalObjectSpaceRefresh()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
    ''' <summary>
    ''' Opens the new-presentation popup on a blank APCSheetPresentation_New_PopUp in its own object
    ''' space, built the same way as the parcel popup.
    ''' </summary>
    Private Sub aAPCSheetPresentation_New_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aAPCSheetPresentation_New.CustomizePopupWindowParams
        Try
            Dim onew As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
            Dim APCSheetPresentation_New_PopUp As New APCSheetPresentation_New_PopUp(onew.Session)
            e.View = Application.CreateDetailView(onew, "APCSheetPresentation_New_PopUp_DetailView", True, APCSheetPresentation_New_PopUp)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub
End Class
