' Part of the APCSheetVC view controller: it exports a sales-policy header to PDF and attaches the
' file, clones an APC sheet header with its territorial rows, and checks the clone popup before it
' is accepted. Cloning runs in two steps: CustomizePopupWindowParams builds the parameter popup in
' its own object space, then Execute reads the chosen parameters, copies the sheet, commits,
' recomputes totals from the new sheet's rows and commits again. Progress is reported through
' InitWork, DoWork and FinalWork, raised in that order around the territorial copy loop.
Imports DevExpress.Persistent.Base
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports System.IO

Partial Public Class APCSheetVC
    Inherits DevExpress.ExpressApp.ViewController

    ''' <summary>
    ''' Progress callbacks: InitWork receives minimum, step and maximum (the clone passes 1, 1 and
    ''' the territorial row count), DoWork fires once per copied row, and FinalWork fires once at
    ''' the end, including after an error.
    ''' </summary>
    Public Delegate Sub InitWorkEventHandler(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)
    Public Delegate Sub DoWorkEventHandler()
    Public Delegate Sub FinalWorkEventHandler()

#Region "Create Reports"

    ''' <summary>
    ''' Finds the APCParameters whose CustomersFrom matches the selected header, loads its
    ''' sales-policy report, filters it to this header and renders it to a temporary PDF. The file
    ''' is then stored as a new FileData on the header and committed. If no header is selected, no
    ''' parameter matches or no report is set, the method returns without doing anything.
    ''' </summary>
    Private Sub aAPCSheet_PSPH_GeneratePDFFile_Execute(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aAPCSheet_PSPH_GeneratePDFFile.Execute
        Dim _os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim APCSheetObject As APCSheetByProductsSalesPolicyH = TryCast(View.SelectedObjects(0), APCSheetByProductsSalesPolicyH)
        If APCSheetObject IsNot Nothing Then
            ' FindObject yields a single object, so if several parameter records share this
            ' CustomersFrom value only one of them is used.
            Dim APCParameter As APCParameters = _os.FindObject(Of APCParameters)(CriteriaOperator.Parse("CustomersFrom=?", APCSheetObject.CustomersFrom))
            If APCParameter IsNot Nothing Then
                Dim APCReportData As ReportData = APCParameter.ReportDataSalesPolicy
                If APCReportData IsNot Nothing Then
                    Dim report As DevExpress.ExpressApp.Reports.XafReport = APCReportData.LoadReport(_os)
                    ' The filter compares against the header's Oid in quotes, e.g.
                    ' [APCSheetByProductsSalesPolicyH.Oid]='<guid>', so the report's data rows
                    ' must expose that member path.
                    Dim _ReportCrit As String = "[APCSheetByProductsSalesPolicyH.Oid]='" + APCSheetObject.Oid.ToString + "'"
                    report.FilterString = _ReportCrit
                    ' The file name is the temp folder plus DocumentNumber and a fixed suffix;
                    ' FileMode.Create overwrites any leftover file with the same name.
                    Dim FileNameAndPath As String = Path.GetTempPath + APCSheetObject.DocumentNumber + " nyilatkozat.pdf"
                    Dim fsr As New FileStream(FileNameAndPath, FileMode.Create)
                    report.ExportToPdf(fsr)
                    ' The write stream is closed before the file is reopened for reading, so the
                    ' PDF is fully flushed and the file handle released.
                    fsr.Close()
                    Dim fs As New System.IO.FileStream(FileNameAndPath, FileMode.Open)
                    ' Each run assigns a fresh FileData, so regenerating replaces the header's
                    ' attachment reference with the new PDF.
                    APCSheetObject.FileData = New FileData(_os.Session)
                    APCSheetObject.FileData.LoadFromStream(APCSheetObject.DocumentNumber + " nyilatkozat.pdf", fs)
                    fs.Close()
                    ' Saves the FileData and the header change in the view's object space before
                    ' the temporary file is removed.
                    _os.CommitChanges()
                    If File.Exists(FileNameAndPath) Then
                        File.Delete(FileNameAndPath)
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Clone APC Sheet"

    ''' <summary>
    ''' Uses a fresh object space for the popup, so the popup object and its chosen APCParameter
    ''' live apart from the view's space, and Execute fetches that choice with GetObject. Any error
    ''' shows a message box and leaves e.View unset.
    ''' </summary>
    Private Sub aAPCSheetHeader_Clones_CustomizePopupWindowParams(ByVal sender As System.Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aAPCSheetHeader_Clones.CustomizePopupWindowParams
        Try
            Dim _os As XPObjectSpace = DirectCast(Application.CreateObjectSpace, XPObjectSpace)
            Dim SheetPopUp As New APCSheetHeaderSetAPCParameters_PopUp(_os.Session)
            e.View = Application.CreateDetailView(_os, "APCSheetHeaderSetAPCParameters_PopUp_DetailView", True, SheetPopUp)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try

    End Sub

    ''' <summary>
    ''' Copies the selected header's descriptive fields into a new APCSheetHeader and resets its
    ''' approval, payment and area fields to zero or not-set. Each territorial row is copied with
    ''' Involved cleared, and the sheet is committed. Totals are then recomputed from the new
    ''' sheet's related rows, and everything is committed again. An exception shows a message box,
    ''' and FinalWork is raised either way.
    ''' </summary>
    Private Sub aAPCSheetHeader_Clones_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aAPCSheetHeader_Clones.Execute
        Dim _os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim APCSheetObject As APCSheetHeader = TryCast(View.SelectedObjects(0), APCSheetHeader)

        Dim actualYear As String = Now.Year.ToString

        ' The popup object comes from another object space, so its APCParameter is fetched into
        ' this one before it is used.
        Dim SelectParameter As APCSheetHeaderSetAPCParameters_PopUp = TryCast(e.PopupWindow.View.SelectedObjects(0), APCSheetHeaderSetAPCParameters_PopUp)

        Try
            ' InitWork receives the territorial row count as its maximum, which matches the one
            ' DoWork raised per copied row.
            RaiseEvent InitWork(1, 1, APCSheetObject.APCSheetByTerritorial.Count)
            'Sheet Header
            If APCSheetObject IsNot Nothing Then
                ' The new header is created in the view's object space, so the CommitChanges calls
                ' below save it together with its copied rows.
                Dim NewAPCSheet As APCSheetHeader = New APCSheetHeader(_os.Session)
                With NewAPCSheet
                    .APCParameters = _os.GetObject(Of APCParameters)(SelectParameter.APCParameter)
                    .HRPerson = APCSheetObject.HRPerson
                    .Customers = APCSheetObject.Customers
                    .Contacts = APCSheetObject.Contacts
                    .ContactsWithFullRight = APCSheetObject.ContactsWithFullRight
                    .CustomersFrom = APCSheetObject.CustomersFrom
                    .CropProtectionSpecialist = APCSheetObject.CropProtectionSpecialist
                    .ShortName = APCSheetObject.ShortName
                    ' A clone always starts as registered, with no PDFs and flagged as a new
                    ' contact, whatever state the source sheet is in.
                    .APCStatus = eAPCStatus.eRegistered
                    .PDFOriginal = Nothing
                    .PDFSigned = Nothing
                    .IsNewContact = True
                    .PaymentDiscipline = APCSheetObject.PaymentDiscipline
                    .CleanerDryerMachinetype = APCSheetObject.CleanerDryerMachinetype
                    .CleanerDryerMachineCapacity = APCSheetObject.CleanerDryerMachineCapacity
                    .ShipmentCapacityMachine = APCSheetObject.ShipmentCapacityMachine
                    .ShipmentCapacityAmount = APCSheetObject.ShipmentCapacityAmount
                    .StorageCapacitybyFlat = APCSheetObject.StorageCapacitybyFlat
                    .StorageCapacitybySilo = APCSheetObject.StorageCapacitybySilo
                    .MachineryTractors = APCSheetObject.MachineryTractors
                    .MachineryTillage = APCSheetObject.MachineryTillage
                    .MachineryHarvesting = APCSheetObject.MachineryHarvesting
                    .MachineryFighting = APCSheetObject.MachineryFighting
                    .MachinerySeedDrill = APCSheetObject.MachinerySeedDrill
                    .MachinerySpecial = APCSheetObject.MachinerySpecial
                    .EconomyMajorCropsGrown = APCSheetObject.EconomyMajorCropsGrown
                    .MainCustomers = APCSheetObject.MainCustomers
                    .Description = APCSheetObject.Description
                    ' These figures are zeroed here, and some of them are rebuilt after the first
                    ' commit from the new sheet's own rows.
                    .TerritorialArea = 0
                    .DeferredPaymentDay = 0
                    .DeferredPaymentHUF = 0
                    .SalespersonsProposal = eSalespersonsProposal.eNotRecommended
                    .SalesDeferredPaymentHUF = 0
                    .BankPreQualificationState = eBankPreQualificationState.eNotSet
                    .ManagementQualificationState = eManagementQualificationState.eNotSet
                    .ManagementDeferredPaymentDay = 0
                    .ManagementDeferredPaymentHUF = 0
                    .ManagementTerritorialArea = 0
                    .ManagementAcceptType = eManagementAcceptType.eNotSet
                    .ManagementAcceptDocument = Nothing
                    .ManagementAcceptPerson = Nothing
                    .Activity = APCSheetObject.Activity
                    .ActivityStartDate = APCSheetObject.ActivityStartDate
                    .IsPrivateCredit = APCSheetObject.IsPrivateCredit
                    .IsPrivateCreditAmountHUF = APCSheetObject.IsPrivateCreditAmountHUF
                    .OtherCompanyInfo = APCSheetObject.OtherCompanyInfo
                    .APCSheetAdministrator = APCSheetObject.APCSheetAdministrator
                    .APCSheetContractHandlingPlace = APCSheetObject.APCSheetContractHandlingPlace
                    'Sheet Territorial
                    For Each APCSheetTerritorial As APCSheetByTerritorial In APCSheetObject.APCSheetByTerritorial
                        Dim NewAPCSheetTerritorial As APCSheetByTerritorial = New APCSheetByTerritorial(_os.Session)
                        With NewAPCSheetTerritorial
                            ' Setting APCSheetHeader attaches the copy to the new sheet, and
                            ' RowIndex is carried over so the copies keep the source's order
                            ' numbers.
                            .APCSheetHeader = NewAPCSheet
                            .RowIndex = APCSheetTerritorial.RowIndex
                            ' Involved is always cleared, so no copied row keeps the source row's
                            ' involvement.
                            .Involved = False
                            .City = APCSheetTerritorial.City
                            .LotNumber = APCSheetTerritorial.LotNumber
                            .BlockNumber = APCSheetTerritorial.BlockNumber
                            .Area = APCSheetTerritorial.Area
                            .Products = APCSheetTerritorial.Products
                            .OwnerState = APCSheetTerritorial.OwnerState
                            .DueDateRent = APCSheetTerritorial.DueDateRent
                        End With
                        RaiseEvent DoWork()
                    Next
                    'Sheet by products
                    _os.CommitChanges()
                    ' The totals below are recomputed from the new sheet's own product and
                    ' presentation rows as they read after the first commit, not from the source
                    ' sheet's rows.
                    NewAPCSheet.DeferredPaymentHUF = 0
                    NewAPCSheet.TerritorialArea = 0
                    NewAPCSheet.ManagementTerritorialArea = 0
                    For Each APCSheetProduct As APCSheetByProducts In NewAPCSheet.APCSheetByProducts
                        ' Example: two product rows with FundingAmountHUF 100 and 50 and
                        ' ContractQuantity 10 and 5 give DeferredPaymentHUF 150, and
                        ' TerritorialArea and ManagementTerritorialArea of 15 each.
                        NewAPCSheet.DeferredPaymentHUF += APCSheetProduct.FundingAmountHUF
                        NewAPCSheet.TerritorialArea += APCSheetProduct.ContractQuantity
                        NewAPCSheet.ManagementTerritorialArea += APCSheetProduct.ContractQuantity
                    Next
                    ' The sales deferred amount starts out equal to the computed deferred total.
                    NewAPCSheet.SalesDeferredPaymentHUF = NewAPCSheet.DeferredPaymentHUF
                    NewAPCSheet.EconomyArea = 0
                    For Each APCSheetPresentation As APCSheetPresentation In NewAPCSheet.APCSheetPresentation
                        NewAPCSheet.EconomyArea += APCSheetPresentation.Area
                    Next
                    NewAPCSheet.EconomyAreaOwner = 0
                    ' Rows with OwnerState 0 feed EconomyAreaOwner; the query reads the new
                    ' sheet's territorial rows, which are in the database after the first commit.
                    Dim APCSheetbyTerritorialOWNER As XPCollection(Of APCSheetByTerritorial) = New XPCollection(Of APCSheetByTerritorial)(_os.Session, CriteriaOperator.Parse("APCSheetHeader=? AND OwnerState=0", NewAPCSheet))
                    If APCSheetbyTerritorialOWNER.Count > 0 Then
                        For Each APCSheetbyTerritorial As APCSheetByTerritorial In APCSheetbyTerritorialOWNER
                            NewAPCSheet.EconomyAreaOwner += APCSheetbyTerritorial.Area
                        Next
                    End If
                    NewAPCSheet.EconomyAreaRent = 0
                    ' Rows with OwnerState 1 or 2 feed EconomyAreaRent, and rows with any other
                    ' state count in neither sum. Example: areas 3 (state 0), 2 (state 1) and 4
                    ' (state 2) give owner 3 and rent 6.
                    Dim APCSheetbyTerritorialRENT As XPCollection(Of APCSheetByTerritorial) = New XPCollection(Of APCSheetByTerritorial)(_os.Session, CriteriaOperator.Parse("APCSheetHeader=? AND (OwnerState=1 OR OwnerState=2)", NewAPCSheet))
                    If APCSheetbyTerritorialRENT.Count > 0 Then
                        For Each APCSheetbyTerritorial As APCSheetByTerritorial In APCSheetbyTerritorialRENT
                            NewAPCSheet.EconomyAreaRent += APCSheetbyTerritorial.Area
                        Next
                    End If
                    ' Year > 1 checks that a signing date is set, because an unset Date value has
                    ' year 1.
                    If NewAPCSheet.DateSigned.Year > 1 Then
                        ' Descending sort puts the latest ProductExpirationDate at index 0, so the
                        ' day count runs to the latest expiry; for example, an expiry 90 days
                        ' after DateSigned gives DeferredPaymentDay 90.
                        NewAPCSheet.APCSheetByProducts.Sorting.Add(New SortProperty("ProductExpirationDate", DevExpress.Xpo.DB.SortingDirection.Descending))
                        If NewAPCSheet.APCSheetByProducts.Count > 0 Then
                            Dim FirstDeferredPaymentDay As Date = NewAPCSheet.APCSheetByProducts(0).ProductExpirationDate
                            NewAPCSheet.DeferredPaymentDay = (FirstDeferredPaymentDay - NewAPCSheet.DateSigned).Days
                        Else
                            NewAPCSheet.DeferredPaymentDay = 0
                        End If
                    Else
                        NewAPCSheet.DeferredPaymentDay = 0
                    End If
                    ' The management day count mirrors the computed DeferredPaymentDay.
                    NewAPCSheet.ManagementDeferredPaymentDay = NewAPCSheet.DeferredPaymentDay
                    ' This updates MaxExpirationDate on the source sheet from the latest
                    ' ProductExpirationDate among its product rows. The commit below saves it as well.
                    If APCSheetObject.APCSheetByProducts.Count > 0 Then
                        ' The Count check above keeps Max from running on an empty collection,
                        ' where it would throw.
                        APCSheetObject.MaxExpirationDate = APCSheetObject.APCSheetByProducts.Max(Function(p) p.ProductExpirationDate)
                    End If
                    ' The second commit saves the recomputed totals and the source sheet's
                    ' MaxExpirationDate together.
                    _os.CommitChanges()
                End With
            End If
        Catch ex As Exception
            ' An exception ends the clone with a message box; whatever the first commit already
            ' saved stays in the database.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            ' Raised in every case so that the progress display is closed even after a failure.
            RaiseEvent FinalWork()
        End Try
    End Sub

#End Region    'Clone APC Sheet

#Region "XPCollectionSource"

    ''' <summary>
    ''' Blocks acceptance of the parameter popup while no APCParameter is chosen, by cancelling the
    ''' accept and showing a critical message box.
    ''' </summary>
    Private Sub APCSheetHeaderSetAPCParameters_PopUp_AcceptAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim xObject As APCSheetHeaderSetAPCParameters_PopUp = TryCast(View.SelectedObjects(0), APCSheetHeaderSetAPCParameters_PopUp)
        If xObject.APCParameter Is Nothing Then
            e.Cancel = True
            MsgBox("A paraméreteket kötelező megadni!", MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End If
    End Sub

#End Region

End Class
