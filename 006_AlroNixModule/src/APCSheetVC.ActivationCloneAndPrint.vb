' Manages APC sheet headers and their row lists. Each time it activates, it hides built-in XAF
' controllers depending on the view Id and attaches a few action handlers. OnDeactivated
' re-enables those controllers and detaches the Delete and Refresh handlers. Its actions clone a
' header with its child rows, preview the header's report, store a PDF export of that report on
' the header, and add product rows picked from a ProductsFunding popup. Cloning and row adding
' build objects in a second object space from Application.CreateObjectSpace, so referenced objects
' are first pulled into that space with GetObject. Every action catches its own exceptions and
' shows the message in a critical MsgBox.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Persistent.Validation
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.ExpressApp.Xpo
Imports AlroNix.Module.GeneralFunction
Imports DevExpress.ExpressApp.Editors
Imports System.IO
Imports DevExpress.Utils
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Base.General
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Model.Core
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Reports

Partial Public Class APCSheetVC
    Inherits ViewController

    Public Sub New()
        InitializeComponent()
        ' Registers the actions declared by InitializeComponent with this controller, so they
        ' appear in the frame.
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Each Active list is keyed by the string "", and OnDeactivated later sets the same key back
    ''' to True for the standard controllers. Using the same key on both sides is what lets the pair
    ''' cancel out.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        ' Hides three of this controller's own actions in every view where it activates.
        ' OnDeactivated does not set these keys back to True.
        Frame.GetController(Of APCSheetVC)().aAPCSheetByProducts_New.Active.SetItemValue("", False)
        Frame.GetController(Of APCSheetVC)().aAPCSheetHeader_CreateReviewSheet.Active.SetItemValue("", False)
        Frame.GetController(Of APCSheetVC)().aCloneAPCSheet.Active.SetItemValue("", False)
        ' The header list and detail views keep New, Delete and Link/Unlink, but lose the standard
        ' clone action. Copying goes through aCloneAPCSheet instead, which also copies the child
        ' rows.
        If View.Id = "APCSheetHeader_ListView" Then
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If
        If View.Id = "APCSheetHeader_DetailView" Then
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If
        ' The by-products and territorial row lists are read-only for structure: they cannot be
        ' linked, cloned, created or deleted. By-products rows are added only through
        ' aAPCSheetByProducts_New.
        If View.Id = "APCSheetHeader_APCSheetByProducts_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
        End If
        If View.Id = "APCSheetHeader_APCSheetByTerritorial_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
        End If
        If View.Id = "APCSheetHeader_APCSheetByTerritorial_ListView_No" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", False)
        End If
        ' The presentation list keeps its Delete action and gets a handler that runs after each
        ' delete. OnDeactivated removes the handler, so re-activation does not subscribe it twice.
        If View.Id = "APCSheetHeader_APCSheetPresentation_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", False)
            AddHandler Frame.GetController(Of DeleteObjectsViewController)().DeleteAction.Executed, AddressOf APCSheetHeader_APCSheetPresentation_ListView_DeleteAction_Executed
        End If
        ' The credit classification lists keep New and Delete, and lose only Link/Unlink and
        ' Clone.
        If View.Id = "APCSheetHeader_APCSheetCreditClassificationFinancialRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If
        If View.Id = "APCSheetHeader_APCSheetCreditClassificationAnimalRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If
        If View.Id = "APCSheetByProductsOrderInRows_ListView" Then
            ' Attaches to the Refresh action's Execute event for this view only, and is detached
            ' in OnDeactivated.
            AddHandler Frame.GetController(Of RefreshController)().RefreshAction.Execute, AddressOf APCSheetByProductsOrderInRows_ListView_RefreshAction_Execute
        End If
        If View.Id = "APCSheetByProductsSalesPolicyH_APCSheetByProductsSalesPolicyR_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If
        If View.Id = "APCSheetByProductsSalesPolicyH_DetailView" Then
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", False)
        End If
        If View.Id = "APCSheetHeaderSetAPCParameters_PopUp_DetailView" Then
            ' Attaches a handler that runs before the popup's Accept action executes.
            AddHandler Frame.GetController(Of DialogController)().AcceptAction.Executing, AddressOf APCSheetHeaderSetAPCParameters_PopUp_AcceptAction_Executing
        End If
    End Sub

    ''' <summary>
    ''' Mirrors OnActivated view by view, setting the same "" keys back to True and removing the
    ''' handlers added there.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If View.Id = "APCSheetHeader_ListView" Then
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
        End If
        If View.Id = "APCSheetHeader_DetailView" Then
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
        End If
        If View.Id = "APCSheetHeader_APCSheetByProducts_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
        End If
        If View.Id = "APCSheetHeader_APCSheetByTerritorial_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
        End If
        If View.Id = "APCSheetHeader_APCSheetByTerritorial_ListView_No" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController)().Active.SetItemValue("", True)
        End If
        If View.Id = "APCSheetHeader_APCSheetPresentation_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController)().Active.SetItemValue("", True)
            RemoveHandler Frame.GetController(Of DeleteObjectsViewController)().DeleteAction.Executed, AddressOf APCSheetHeader_APCSheetPresentation_ListView_DeleteAction_Executed
        End If
        If View.Id = "APCSheetHeader_APCSheetCreditClassificationFinancialRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
        End If
        If View.Id = "APCSheetHeader_APCSheetCreditClassificationAnimalRows_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
        End If
        If View.Id = "APCSheetByProductsOrderInRows_ListView" Then
            RemoveHandler Frame.GetController(Of RefreshController)().RefreshAction.Execute, AddressOf APCSheetByProductsOrderInRows_ListView_RefreshAction_Execute
        End If
        If View.Id = "APCSheetByProductsSalesPolicyH_APCSheetByProductsSalesPolicyR_ListView" Then
            Frame.GetController(Of LinkUnlinkController)().Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
        End If
        If View.Id = "APCSheetByProductsSalesPolicyH_DetailView" Then
            Frame.GetController(Of CloneObjectViewController)().Active.SetItemValue("", True)
        End If
    End Sub

    ''' <summary>
    ''' Builds an unsaved copy of the selected header, with its by-products, presentation,
    ''' territorial and animal rows, and opens it in a new detail view.
    ''' </summary>
    Private Sub aCloneAPCSheet_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCloneAPCSheet.Execute
        Try
            Dim osMain As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' The copy is built in a separate object space, so the view's own object space is not
            ' changed by the clone.
            Dim osSub As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)

            ' Only the first selected object is cloned. If it is not an APCSheetHeader, the
            ' exception message is shown and nothing is created.
            Dim sourceHeader As APCSheetHeader = TryCast(View.SelectedObjects(0), APCSheetHeader)
            If sourceHeader Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            Dim newHeader As New APCSheetHeader(osSub.Session)
            ' Create_APCSheetHeader_NEW fills newHeader from sourceHeader inside osSub. The child
            ' rows are copied below it.
            Create_APCSheetHeader_NEW(osSub, newHeader, sourceHeader)

            If sourceHeader.APCSheetByProducts.Count > 0 Then
                ' Each row is copied into a new row of osSub, so the source header keeps its
                ' own rows. An XPO collection only accepts objects from the same session as its
                ' owner, and newHeader lives in osSub, so references are fetched into osSub too.
                For Each row As APCSheetByProducts In sourceHeader.APCSheetByProducts
                    newHeader.APCSheetByProducts.Add(New APCSheetByProducts(osSub.Session) With {.ColleteralHatoHUF = row.ColleteralHatoHUF, .ContractQuantity = row.ContractQuantity, _
                        .Contracts = osSub.GetObject(row.Contracts), .ContractsSignatureDate = row.ContractsSignatureDate, .FundingAmountAvailableHUF = row.FundingAmountAvailableHUF, _
                        .FundingAmountHUF = row.FundingAmountHUF, .FundingAmountUsedHUF = row.FundingAmountUsedHUF, .FundingDate = row.FundingDate, .FundingHatoHUF = row.FundingHatoHUF, _
                        .MaxContractQuantity = row.MaxContractQuantity, .ProductExpirationDate = row.ProductExpirationDate, .Products = osSub.GetObject(row.Products), _
                        .RowIndex = row.RowIndex, .SumContractQuantity = row.SumContractQuantity})
                Next
            End If

            ' Presentation rows copy the row index, year and area, and take Products re-fetched
            ' into osSub.
            If sourceHeader.APCSheetPresentation.Count > 0 Then
                For Each row As APCSheetPresentation In sourceHeader.APCSheetPresentation
                    newHeader.APCSheetPresentation.Add(New APCSheetPresentation(osSub.Session) With {.RowIndex = row.RowIndex, .Products = osSub.GetObject(row.Products), .PresentationYear = row.PresentationYear, .Area = row.Area})
                Next
            End If

            ' Territorial rows copy their scalar fields, and only Products needs fetching into
            ' osSub.
            If sourceHeader.APCSheetByTerritorial.Count > 0 Then
                For Each row As APCSheetByTerritorial In sourceHeader.APCSheetByTerritorial
                    newHeader.APCSheetByTerritorial.Add(New APCSheetByTerritorial(osSub.Session) With {.RowIndex = row.RowIndex, .Involved = row.Involved, .City = row.City, .LotNumber = row.LotNumber, _
                        .BlockNumber = row.BlockNumber, .Area = row.Area, .Products = osSub.GetObject(row.Products), .OwnerState = row.OwnerState, .DueDateRent = row.DueDateRent})
                Next
            End If

            ' Animal rows hold only scalar values, so they are copied without GetObject.
            If sourceHeader.APCSheetCreditClassificationAnimalRows.Count > 0 Then
                For Each row As APCSheetCreditClassificationAnimalRows In sourceHeader.APCSheetCreditClassificationAnimalRows
                    newHeader.APCSheetCreditClassificationAnimalRows.Add(New APCSheetCreditClassificationAnimalRows(osSub.Session) With {.RowIndex = row.RowIndex, .ShortName = row.ShortName, .QTT = row.QTT, .EstimatedWeight = row.EstimatedWeight})
                Next
            End If

            ' The detail view is a root view over osSub, and nothing in this method commits. The
            ' copy exists in the database only once the user saves it from this view.
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(osSub, "APCSheetHeader_DetailView", True, newHeader)
        Catch ex As Exception
            ' Every exception in the clone, including the one thrown for a missing header, ends
            ' here. The caption text comes from the localized "Exceptions\AlroNixExceptions"
            ' group.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Opens a preview of the report configured on the selected header's APCParameters.
    ''' </summary>
    Private Sub aPrintAPCSheet_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aPrintAPCSheet.Execute
        Try
            Dim osMain As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

            Dim header As APCSheetHeader = TryCast(View.SelectedObjects(0), APCSheetHeader)
            If header Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            ' The report is chosen per header through its APCParameters, not fixed in the
            ' controller. A header whose parameters have no report aborts with a message.
            Dim report As ReportData = header.APCParameters.ReportData
            If report Is Nothing Then
                Throw New Exception("*Nincs beállítva nyomtatvány!" & vbCrLf & "A folyamat megszakadt!")
            End If

            ' The criteria "Oid=?" with header.Oid limits the report to this one header.
            Frame.GetController(Of ReportServiceController)().ShowPreview(report, CriteriaOperator.Parse("Oid=?", header.Oid), True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Exports the header's report to a temporary PDF, attaches it to the header as PDFOriginal and
    ''' saves.
    ''' </summary>
    Private Sub aAPCSheet_GeneratePDFOriginal_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aAPCSheet_GeneratePDFOriginal.Execute
        Try
            Dim osMain As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

            Dim header As APCSheetHeader = TryCast(View.SelectedObjects(0), APCSheetHeader)
            If header Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            Dim reportData As ReportData = header.APCParameters.ReportData
            If reportData Is Nothing Then
                Throw New Exception("*Nincs beállítva nyomtatvány!" & vbCrLf & "A folyamat megszakadt!")
            End If

            ' The report is loaded through osMain, the view's object space, and filtered on the
            ' header's Oid so it renders only this header.
            Dim report As XafReport = CType(reportData.LoadReport(osMain), XafReport)
            Dim filter As String = "[Oid]='" & header.Oid.ToString() & "'"
            report.FilterString = filter

            ' The temporary file is named from DocumentNumber. FileMode.Create overwrites any
            ' leftover file with the same name.
            Dim fileName As String = Path.GetTempPath() & header.DocumentNumber & " szerződés.pdf"
            Try
                ' The export stream is closed by its Using block before the file is reopened for
                ' reading. The write must finish before LoadFromStream reads the content.
                Using exportStream As New FileStream(fileName, FileMode.Create)
                    report.ExportToPdf(exportStream)
                End Using

                Using loadStream As New FileStream(fileName, FileMode.Open)
                    ' The new FileData is created in osMain's session, the same session the header
                    ' belongs to, so it can be assigned to PDFOriginal.
                    header.PDFOriginal = New FileData(osMain.Session)
                    header.PDFOriginal.LoadFromStream(header.DocumentNumber & " szerződés.pdf", loadStream)
                End Using

                ' CommitChanges saves everything pending in the view's object space, including the
                ' new FileData and the header change, not only the PDF.
                osMain.CommitChanges()
            Finally
                ' The temporary file is deleted whether the export, the load or the commit
                ' succeeded or threw. The outer Catch then reports any error.
                If File.Exists(fileName) Then
                    File.Delete(fileName)
                End If
            End Try
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Supplies the popup for aAPCSheetByProducts_New: a list of all ProductsFunding objects,
    ''' loaded in a fresh object space.
    ''' </summary>
    Private Sub aAPCSheetByProducts_New_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aAPCSheetByProducts_New.CustomizePopupWindowParams
        Try
            Dim osNew As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)

            Dim cs As New CollectionSource(osNew, GetType(ProductsFunding))

            ' The list view is created as non-root (False). The selected objects live in osNew, so
            ' Execute re-fetches their Products into its own space.
            e.View = Application.CreateListView("ProductsFunding_ListView", cs, False)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

    ''' <summary>
    ''' Turns each ProductsFunding chosen in the popup into a new APCSheetByProducts row of the
    ''' master header, commits those rows and refreshes the view.
    ''' </summary>
    Private Sub aAPCSheetByProducts_New_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aAPCSheetByProducts_New.Execute
        Try
            ' An empty selection is reported as an error rather than silently doing nothing.
            If e.PopupWindow.View.SelectedObjects.Count = 0 Then
                Throw New Exception("*Nem került kiválasztásra egyetlen sor sem!")
            End If

            Dim osMain As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            Dim osSub As XPObjectSpace = CType(Application.CreateObjectSpace, XPObjectSpace)

            Dim lvMain As ListView = TryCast(View, ListView)
            ' This only works when the view is a nested list of a header's collection: the master
            ' object of the PropertyCollectionSource is the header that receives the rows.
            Dim pcsMain As PropertyCollectionSource = TryCast(lvMain.CollectionSource, PropertyCollectionSource)
            Dim mainObject As APCSheetHeader = TryCast(pcsMain.MasterObject, APCSheetHeader)
            If mainObject Is Nothing Then
                Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            End If

            ' New rows continue numbering after the existing ones. With 3 rows already on the
            ' header, the first added row gets RowIndex 3, the next 4, and so on, in selection
            ' order.
            Dim rowIndex As Integer = mainObject.APCSheetByProducts.Count
            For Each row As ProductsFunding In e.PopupWindow.View.SelectedObjects
                Dim byProducts As New APCSheetByProducts(osSub.Session)
                With byProducts
                    ' Header and product are fetched into osSub, because an XPO object can only
                    ' reference objects from its own session.
                    .APCSheetHeader = osSub.GetObject(mainObject)
                    .Products = osSub.GetObject(row.Products)
                    .MaxContractQuantity = row.MaxContractQuantity
                    .FundingHatoHUF = row.FundingHatoHUF
                    .RowIndex = rowIndex
                    rowIndex += 1
                    .ColleteralHatoHUF = row.CollateralhatoHUF

                    ' The expiration year comes from GetSQLTime on osSub's session, not from the
                    ' client clock.
                    Dim expirationYear As Integer = GetSQLTime(osSub.Session).Year
                    Dim expirationMonth As Integer = 0
                    ' Maps the month enum to 1–12. A value matching no case leaves expirationMonth
                    ' at 0.
                    Select Case row.ProductExpirationDate
                        Case eMonths.eJanuary
                            expirationMonth = 1
                        Case eMonths.eFebruary
                            expirationMonth = 2
                        Case eMonths.eMarch
                            expirationMonth = 3
                        Case eMonths.eApril
                            expirationMonth = 4
                        Case eMonths.eMay
                            expirationMonth = 5
                        Case eMonths.eJune
                            expirationMonth = 6
                        Case eMonths.eJuly
                            expirationMonth = 7
                        Case eMonths.eAugust
                            expirationMonth = 8
                        Case eMonths.eSeptember
                            expirationMonth = 9
                        Case eMonths.eOctober
                            expirationMonth = 10
                        Case eMonths.eNovember
                            expirationMonth = 11
                        Case eMonths.eDecember
                            expirationMonth = 12
                    End Select

                    ' Gives the last day of the chosen month: 1 January, plus that many months,
                    ' minus one day. With a GetSQLTime month of 5 in year Y and eMarch, this is 1
                    ' April Y − 1 day = 31 March Y. From month 8 on, the same date falls in Y+1. A
                    ' month of 0 yields 31 December of the year before.
                    If GetSQLTime(osSub.Session).Month < 8 Then
                        .ProductExpirationDate = New DateTime(expirationYear, 1, 1).AddMonths(expirationMonth).AddDays(-1)
                    Else
                        .ProductExpirationDate = New DateTime(expirationYear + 1, 1, 1).AddMonths(expirationMonth).AddDays(-1)
                    End If
                End With
            Next

            ' Rows are saved immediately through osSub, independent of any unsaved edits in the
            ' view's own object space.
            osSub.CommitChanges()

            ' After the commit, the object space of the frame's view is refreshed so the list
            ' reloads and shows the committed rows. This happens only when the frame is a
            ' NestedFrame with a view.
            Dim nestedFrame As NestedFrame = TryCast(Me.Frame, NestedFrame)
            If nestedFrame IsNot Nothing Then
                Dim mainView As View = nestedFrame.View
                If mainView IsNot Nothing Then
                    mainView.ObjectSpace.Refresh()
                End If
            End If
        Catch ex As Exception
            ' Errors from validation, lookup or commit all end here as a message box. If the
            ' commit failed, the rows from osSub are not saved.
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        End Try
    End Sub

End Class
