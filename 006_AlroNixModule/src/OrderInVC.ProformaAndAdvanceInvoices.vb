' Turns order-linked proforma invoices into final invoices, deletes proforma invoices that have no
' number, and creates advance invoices from a selected payment entry, all from the order's detail
' view. Finalizing and advance creation read dates, currency, payment and bank values from an
' ORI_Invoice_Popup object. Both draw a number from the invoice type's NumberGenerator into
' DocumentNumber and ConnectInfo, then commit, call RecalculateInvoice and commit again. They then
' rebuild the partner's receivables through GLFunctions.ReconfigurePCI, keyed by ConnectInfo.
' Deleting proformas first gives back the invoiced quantities on the source rows, and each action
' ends by running the frame's RefreshController so the view shows the committed data.
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Xpo
Imports VELTEVIK.GlobalVariables
Imports DevExpress.XtraEditors
Imports VELTEVIK.Constants
Imports VELTEVIK.GlobalVariables.GlobalVariables
Imports VELTEVIK.GlobalFunctions.GLFunctions
Imports DevExpress.ExpressApp.Layout
Imports DevExpress.ExpressApp.Win
Imports System.Windows.Forms
Imports VELTEVIK.SystemModule
Imports VELTEVIK.Win
Imports System.Drawing
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.Utils
Imports DevExpress.Persistent.BaseImpl

Partial Public Class OrderInVC
  Inherits ViewController
#Region "aOrderIn_InvoiceRowFinalize_Execute"
  ''' <summary>
  ''' Finalizes the proforma that owns the first selected invoice row. The work is done in a private
  ''' object space, which the Finally block disposes whether or not the run succeeds. Only the
  ''' header of SelectedObjects(0) is finalized, even when rows of several headers are selected.
  ''' </summary>
  Private Sub aOrderIn_InvoiceRowFinalize_Execute( _
  ByVal sender As Object _
  , ByVal e As PopupWindowShowActionExecuteEventArgs _
  ) Handles aOrderIn_InvoiceRowFinalize.Execute
    Dim os As XPObjectSpace = Nothing
    Try
      os = CType(Application.CreateObjectSpace, XPObjectSpace)
      Dim LPE As ListPropertyEditor
      LPE = CType(TryCast(View, DetailView).FindItem("InvoiceRows"), ListPropertyEditor)
      ' Messages starting with "*" that are thrown here reach the Catch block and appear in a
      ' message box rather than leaving the method.
      If LPE Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
      If LPE.ListView.SelectedObjects.Count = 0 Then Throw New Exception("*Nincs kiválasztva egyetlen számla sor sem!")
      Dim tmpInvoiceHeader As InvoiceHeader
      ' GetObject brings the header from the view's object space into os, so the edits below and
      ' both commits go through os.
      tmpInvoiceHeader = os.GetObject(TryCast(LPE.ListView.SelectedObjects(0), InvoiceRows).InvoiceHeader)
      If tmpInvoiceHeader Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
      Dim ihp As ORI_Invoice_Popup = TryCast(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup)
      ' Clearing both flags turns the document into a final, locked invoice, and the number drawn
      ' next puts it outside what aORI_DeleteInvoiceProforma may delete.
      tmpInvoiceHeader.IsEditable = False
      tmpInvoiceHeader.IsProforma = False
      With tmpInvoiceHeader
        ' The number is drawn at finalize time, and the same value goes to ConnectInfo and
        ' DocumentNumber. ConnectInfo is the key later passed to ReconfigurePCI.
        .ConnectInfo = CStr(tmpInvoiceHeader.InvoiceType.NumberGenerator.GetNewNumber(tmpInvoiceHeader.InvoiceType.NumberGenerator, "", ""))
        .DocumentNumber = .ConnectInfo
        .DateCreated = ihp.DateCreated
        .DateExecution = ihp.DateExecution
        .PaymentOption = os.GetObject(ihp.PaymentOption)
        ' A cash payment leaves BankInformation as it was. Every other pay mode takes the bank
        ' account from the popup.
        If .PaymentOption.PayMode = ePayMode.InCash Then
        Else
          .BankInformation = os.GetObject(ihp.BankInformation)
        End If
        .Description = ihp.Description
        .DescriptionHeader = ihp.Description_Header
        .CurrencyRate = ihp.CurrencyRate
        .CurrencyName = os.GetObject(ihp.CurrencyName)
        ' Continuous payment falls due on the execution date. Otherwise a non-zero PayDay is added
        ' to the date chosen by DatePaymentMode, so PayDay 8 gives a due date eight days after
        ' that date. PayDay 0 leaves DatePayment unchanged.
        If .PaymentOption.PayMode = ePayMode.InContinuous Then
          .DatePayment = .DateExecution
        Else
          If .PaymentOption.PayDay = 0 Then
          Else
            Select Case .DatePaymentMode
              Case eDatePaymentMode.eDateCreated
                .DatePayment = .DateCreated.AddDays(.PaymentOption.PayDay)
              Case eDatePaymentMode.eDateExecution
                .DatePayment = .DateExecution.AddDays(.PaymentOption.PayDay)
            End Select
          End If
          ' For non-continuous modes only, IsAPCSheet replaces the computed due date with the
          ' popup's own DatePayment.
          If ihp.IsAPCSheet Then
            ' ha a követelés jelölőnégyzet engedélyezett, akkor újra számítom
            .DatePayment = ihp.DatePayment
          End If
        End If
      End With
      ' Advance payment invoice types fall due on the execution date, which overrides every rule
      ' above.
      If tmpInvoiceHeader.InvoiceType.InvoiceTypeBase = eInvoiceTypeBase.eAdvancePayment Then
        tmpInvoiceHeader.DatePayment = tmpInvoiceHeader.DateExecution
      End If
      ' An empty customer Name is filled from FullName, so the partner carries a Name when the
      ' commit below is made.
      If String.IsNullOrEmpty(tmpInvoiceHeader.Customers.Name) Then tmpInvoiceHeader.Customers.Name = tmpInvoiceHeader.Customers.FullName
      ' The first commit stores the header changes before RecalculateInvoice runs on them. The
      ' second commit stores whatever the recalculation changed.
      os.CommitChanges()
      tmpInvoiceHeader.RecalculateInvoice(tmpInvoiceHeader, os)
      os.CommitChanges()

      ' ReconfigurePCI works in a separate UnitOfWork on the same data layer, so it reads only
      ' what os has already committed. The Using block disposes it.
      Using unitofwork As New DevExpress.Xpo.UnitOfWork(os.Session.DataLayer)
        GLFunctions.ReconfigurePCI(unitofwork, tmpInvoiceHeader.CustomersFrom, tmpInvoiceHeader.Customers _
                                             , ePartnerType.eReceivables _
                                             , tmpInvoiceHeader.ConnectInfo)
      End Using
      ' The edits were made in os, not in the view's object space, so a refresh is needed before
      ' the view shows them.
      Dim rrp As RefreshController = Frame.GetController(Of RefreshController)
      rrp.RefreshAction.DoExecute()
    Catch ex As Exception
      ' Any failure ends here. Commits already made stay in place, and edits not yet committed are
      ' dropped when os is disposed.
      MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
    Finally
      If os IsNot Nothing Then os.Dispose()
    End Try
  End Sub
#End Region
#Region "aORI_DeleteInvoiceProforma_Execute"
  ''' <summary>
  ''' Deletes the proforma invoices behind the selected invoice rows, working in the view's own
  ''' object space. A header qualifies only when IsProforma is set and DocumentNumber is empty, so
  ''' numbered or finalized invoices are never removed.
  ''' </summary>
  Private Sub aORI_DeleteInvoiceProforma_Execute( _
  ByVal sender As Object _
  , ByVal e As SimpleActionExecuteEventArgs _
  ) Handles aORI_DeleteInvoiceProforma.Execute
    Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
    Dim tmpOrderIn As OrderInHeader = TryCast(View.SelectedObjects(0), OrderInHeader)
    ' The "1=2" criterion matches no record, so the collection starts empty and only holds the
    ' headers chosen below.
    Dim DelInvHeader As New XPCollection(Of InvoiceHeader)(os.Session, CriteriaOperator.Parse("1=2"))
    Dim LPE As ListPropertyEditor
    If Not tmpOrderIn Is Nothing Then
      LPE = CType(TryCast(View, DetailView).FindItem("InvoiceRows"), ListPropertyEditor)
      If Not LPE Is Nothing Then
        ' HeaderList keeps each distinct header once, compared by Oid. Three selected rows of one
        ' proforma therefore handle that proforma a single time, and its quantities are not
        ' subtracted three times.
        Dim HeaderList As New ArrayList
        For Each oInvoiceRow As InvoiceRows In LPE.ListView.SelectedObjects
          If HeaderList.Count = 0 Then
            HeaderList.Add(oInvoiceRow.InvoiceHeader)
          Else
            Dim isOK As Boolean = True
            For Each tmpHeader As InvoiceHeader In HeaderList
              If oInvoiceRow.InvoiceHeader.Oid = tmpHeader.Oid Then
                isOK = False
                Exit For
              End If
            Next
            If isOK Then HeaderList.Add(oInvoiceRow.InvoiceHeader)
          End If
        Next
        For Each tmpInvoiceHeader As InvoiceHeader In HeaderList
          If tmpInvoiceHeader.IsProforma And String.IsNullOrEmpty(tmpInvoiceHeader.DocumentNumber) Then
            DelInvHeader.Add(tmpInvoiceHeader)
            ' Before deletion, every row of the header, whether selected or not, gives its
            ' quantity back to each source row it links to. An order row with QTT_Invoiced 10 and
            ' a linked invoice row with QTT 4 drops to 6, so that amount can be invoiced again.
            For Each oInvoiceRow As InvoiceRows In tmpInvoiceHeader.InvoiceRows
              If Not oInvoiceRow.OrderInRows Is Nothing Then
                oInvoiceRow.OrderInRows.QTT_Invoiced -= oInvoiceRow.QTT
                oInvoiceRow.OrderInRows.Save()
              End If
              If Not oInvoiceRow.OrderInRowsOther Is Nothing Then
                oInvoiceRow.OrderInRowsOther.QTT_Invoiced -= oInvoiceRow.QTT
                oInvoiceRow.OrderInRowsOther.Save()
              End If
              'ha a számla eladásból generálódott, le kell vonni belőle a mennyiséget
              If Not oInvoiceRow.DeliveryNoteOutRows Is Nothing Then
                oInvoiceRow.DeliveryNoteOutRows.QTT_Invoiced -= oInvoiceRow.QTT
                oInvoiceRow.DeliveryNoteOutRows.Save()
              End If
            Next
          End If
        Next
        ' One Delete call removes all the collected headers. The commit below then writes the
        ' quantity changes and the deletions together, and it also runs when the InvoiceRows
        ' editor is not found.
        os.Delete(DelInvHeader)
      End If
      os.CommitChanges()
    End If
    ' The refresh runs only while the refresh action is enabled.
    If Frame.GetController(Of RefreshController).RefreshAction.Enabled = True Then
      Dim rrp As RefreshController = Frame.GetController(Of RefreshController)
      rrp.RefreshAction.DoExecute()
    End If
  End Sub
#End Region
#Region "aOrderInInvoiceAdvance_Execute"
  ''' <summary>
  ''' Creates a final, single-row advance invoice from the first payment entry selected in the
  ''' PCIDetail list, working in the view's object space. Only entries whose MainType is one of the
  ''' three listed values are processed. For any other entry no invoice is built and the view is
  ''' only refreshed.
  ''' </summary>
  Private Sub aOrderInInvoiceAdvance_Execute( _
  ByVal sender As Object _
  , ByVal e As PopupWindowShowActionExecuteEventArgs _
  ) Handles aOrderInInvoiceAdvance.Execute
    ' Errors 13 (type mismatch) and 91 (object not set) resume at the next statement, so a
    ' missing optional popup value or partner field skips only that assignment and the run goes on. Any
    ' other error stops the method as a UserFriendlyException.
    On Error GoTo Err_
    Dim os As XPObjectSpace = CType(View.ObjectSpace, XPObjectSpace)
    Dim tmpOrderIn As OrderInHeader
    tmpOrderIn = CType(View.SelectedObjects(0), OrderInHeader)
    Dim oInvoiceHeader As InvoiceHeader = os.CreateObject(Of InvoiceHeader)()
    Dim oInvoiceRow As InvoiceRows
    Dim NewCurrencyRate As Double
    Dim TmpNumberGen As NumberGenerator
    Dim oVAT As VAT
    Dim partName As String = ""
    Dim ihp As ORI_Invoice_Popup = CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup)
    NewCurrencyRate = os.GetObject(ihp.CurrencyRate)
    If Not tmpOrderIn Is Nothing Then

      Dim lpe As ListPropertyEditor
      lpe = CType(CType(View, DetailView).FindItem("PCIDetail"), ListPropertyEditor)

      Dim tmpPCIDetail As PCIDetail = CType(lpe.ListView.SelectedObjects(0), PCIDetail)
      If Not tmpPCIDetail Is Nothing Then
        Select Case tmpPCIDetail.MainType

          Case Is = "06-Mixed" _
          , Is = "03-Cassa" _
          , Is = "02-Bank"

            ' A missing parameter set, advance invoice type or popup currency stops the run. The
            ' handler turns this error into a UserFriendlyException because it is neither error 13
            ' nor 91.
            If tmpOrderIn.OrderInParameters Is Nothing OrElse tmpOrderIn.OrderInParameters.InvoiceTypeAdvanced Is Nothing OrElse ihp.CurrencyName Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")
            oInvoiceHeader.IsProforma = False
            oInvoiceHeader.IsEditable = False

            With oInvoiceHeader
              .CustomersFrom = tmpOrderIn.CustomersFrom
              .Customers = tmpOrderIn.Customers
              .InvoiceType = tmpOrderIn.OrderInParameters.InvoiceTypeAdvanced
              ' Without a NumberGenerator, the invoice stays unnumbered and the payment entry is
              ' kept. With one, the new number is written into the entry's GL rows as ConnectInfo
              ' and the PCIDetail is deleted, so the payment is tied to the invoice only through
              ' that number.
              If Not .InvoiceType.NumberGenerator Is Nothing Then
                TmpNumberGen = .InvoiceType.NumberGenerator
                .DocumentNumber = CStr(TmpNumberGen.GetNewNumber(TmpNumberGen, "", ""))
                .ConnectInfo = .DocumentNumber
                tmpPCIDetail.GLRows.ConnectInfo = .DocumentNumber
                tmpPCIDetail.GLRows.Save()
                os.Delete(tmpPCIDetail)
              End If
              .DateCreated = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).DateCreated)
              .DateExecution = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).DateExecution)
              .Description = ihp.Description
              .DescriptionHeader = ihp.Description_Header
              .BankInformation = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).BankInformation)
              .CurrencyName = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).CurrencyName)
              .CurrencyRate = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).CurrencyRate)
              .PaymentOption = os.GetObject(CType(e.PopupWindow.View.SelectedObjects(0), ORI_Invoice_Popup).PaymentOption)
              ' As in finalizing, an advance invoice falls due on its execution date.
              .DatePayment = .DateExecution
              ' The Saved_ fields copy the partners' names, addresses and tax numbers, plus the
              ' chosen bank account, into the invoice as text at the time it is created.
              .Saved_Customers_Name = tmpOrderIn.Customers.Name.ToString
              .Saved_Customers_Address_Country = tmpOrderIn.Customers.Address1.Country.ToString
              .Saved_Customers_Address_ZipPostal = tmpOrderIn.Customers.Address1.ZipPostal.ToString
              .Saved_Customers_Address_Street = tmpOrderIn.Customers.Address1.Street.ToString
              .Saved_Customers_Address_City = tmpOrderIn.Customers.Address1.City.ToString
              .Saved_Customers_Address_StateProvince = tmpOrderIn.Customers.Address1.StateProvince.ToString
              .Saved_Customers_VATNumber = tmpOrderIn.Customers.VATNumber.ToString
              .Saved_Customers_VATNumberEU = tmpOrderIn.Customers.VATNumberEU.ToString
              .Saved_CustomersFrom_Name = tmpOrderIn.CustomersFrom.Name.ToString
              .Saved_CustomersFrom_Address_ZipPostal = tmpOrderIn.CustomersFrom.Address1.ZipPostal.ToString
              .Saved_CustomersFrom_Address_Street = tmpOrderIn.CustomersFrom.Address1.Street.ToString
              .Saved_CustomersFrom_Address_City = tmpOrderIn.CustomersFrom.Address1.City.ToString
              .Saved_CustomersFrom_Address_StateProvince = tmpOrderIn.CustomersFrom.Address1.StateProvince.ToString
              .Saved_CustomersFrom_VATNumber = tmpOrderIn.CustomersFrom.VATNumber.ToString
              .Saved_CustomersFrom_VATNumberEU = tmpOrderIn.CustomersFrom.VATNumberEU.ToString
              .Saved_CustomersFrom_Bank_ShortName = .BankInformation.FullBankAccount.ToString
              .Saved_CustomersFrom_Bank_IBAN = .BankInformation.IBAN.ToString
              .Saved_CustomersFrom_Bank_SWIFT = .BankInformation.SWIFT.ToString
              .Saved_CustomersFrom_Bank_AccountNumber = .BankInformation.AccountNumber.ToString
            End With
            tmpOrderIn.OrderInRows.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
            tmpOrderIn.OrderInRowsOther.Sorting.Add(New SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))
            ' The invoice gets a single row with quantity 1, so its price carries the whole
            ' received amount.
            oInvoiceRow = os.CreateObject(Of InvoiceRows)()
            oInvoiceRow.InvoiceHeader = oInvoiceHeader
            oInvoiceRow.QTT = 1

            ' The VAT record is chosen by a flag that matches the order's export mode.
            ' Internal-with-VAT and any unlisted mode use the same DefaultForBusinnes record as
            ' external EU with VAT, and the run stops when no record carries the needed flag.
            Select Case tmpOrderIn.OrderInParameters.ExportMode
              Case eExportMode.eInversVAT
                oVAT = os.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForInversVAT"))
              Case eExportMode.eExternalEUwithVAT
                oVAT = os.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes"))
              Case eExportMode.eExternalEUNoVAT
                oVAT = os.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForExternalEUNoVAT"))
              Case eExportMode.eExternalOther
                oVAT = os.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForExternalOther"))
              Case eExportMode.eInternalwithVAT
                oVAT = os.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes"))
              Case Else
                oVAT = os.FindObject(Of VAT)(CriteriaOperator.Parse("DefaultForBusinnes"))
            End Select
            If oVAT Is Nothing Then Throw New Exception("*Váratlan hiba történt, a folyamat megszakadt!")

            ' Prices come from the absolute balance, so balances of -5000 and 5000 produce the
            ' same price. HUF invoices set only the HUF fields, while other currencies set both
            ' the DEV and HUF prices from the matching balances.
            If oInvoiceHeader.CurrencyName.ShortName = "HUF" Then
              With oInvoiceRow
                .DiscountPriceHUF = 0
                .ListPriceHUF = oVAT.WithourVAT(Math.Abs(tmpPCIDetail.BallanceHUF))
              End With
            Else
              With oInvoiceRow
                .DiscountPriceDEV = 0
                .DiscountPriceHUF = 0
                .ListPriceDEV = oVAT.WithourVAT(Math.Abs(tmpPCIDetail.BallanceDEV))
                .ListPriceHUF = oVAT.WithourVAT(Math.Abs(tmpPCIDetail.BallanceHUF))
              End With
            End If

            With oInvoiceRow
              .InvoiceRowtype = eInvoiceRowType.FromManual
              .VAT = oVAT
              .Units = os.FindObject(Of Units)(CriteriaOperator.Parse("DefaultForBusinnes=True"))
              .ShortName = "ELŐLEG"
              ' The row description carries the order's document number, which links the advance
              ' back to the order.
              .Description = "ELŐLEG ÁTVÉTELE RENDELÉS ALAPJÁN. RENDELÉSI SZÁM : " & tmpOrderIn.DocumentNumber
              If Not tmpOrderIn.OrderInParameters Is Nothing Then
                If Not tmpOrderIn.OrderInParameters.Controlling_InvoiceAdvance_Default Is Nothing Then
                  .Controlling = tmpOrderIn.OrderInParameters.Controlling_InvoiceAdvance_Default
                End If
              End If
              .RowIndex = 1
            End With
            ' The same commit, recalculate, commit order as in finalizing, so the recalculation
            ' works on stored data and its results are saved.
            os.CommitChanges()
            oInvoiceHeader.RecalculateInvoice(oInvoiceHeader, os)
            os.CommitChanges()

            ' ReconfigurePCI sees the committed invoice through this separate unit of work, which
            ' is disposed explicitly after the call.
            Dim unitofwork As New DevExpress.Xpo.UnitOfWork(os.Session.DataLayer)
            GLFunctions.ReconfigurePCI(unitofwork, oInvoiceHeader.CustomersFrom, oInvoiceHeader.Customers _
                                                 , ePartnerType.eReceivables _
                                                 , oInvoiceHeader.ConnectInfo)
            unitofwork.Dispose()
            ' After saving, a print preview opens filtered to this invoice's Oid. HUF invoices use
            ' ReportData and other currencies use ReportData_DEV.
            Dim ServiceController As ReportServiceController = Frame.GetController(Of ReportServiceController)
            With oInvoiceHeader
              Dim tmpReportDataHUF As ReportData = .InvoiceType.ReportData
              Dim tmpReportDataDEV As ReportData = .InvoiceType.ReportData_DEV
              Dim tmpReportDataDEVEU As ReportData = .InvoiceType.ReportData_DEV_EU
              Dim cCurrencyName As CurrencyName = oInvoiceHeader.CurrencyName
              ' The HUF report data must be set. Other currencies preview only when the DEV report
              ' is set too.
              If Not tmpReportDataHUF Is Nothing Or oInvoiceHeader Is Nothing Then
                If cCurrencyName.ShortName = "HUF" Then
                  ServiceController.ShowPreview(tmpReportDataHUF, CriteriaOperator.Parse("InvoiceHeader.Oid=?", oInvoiceHeader.Oid), True)
                ElseIf Not tmpReportDataDEV Is Nothing Then
                  ServiceController.ShowPreview(tmpReportDataDEV, CriteriaOperator.Parse("InvoiceHeader.Oid=?", oInvoiceHeader.Oid), True)
                End If
              End If
            End With
        End Select
      End If
    End If
    ' The refresh runs on every path that reaches this line, including when no invoice was built.
    Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
    Exit Sub
Err_:
    Select Case Err.Number
      Case 13, 91
        Resume Next
      Case Else
        ' Any error other than 13 or 91 ends the method, and its description becomes the message
        ' of the UserFriendlyException.
        Throw New UserFriendlyException(Err.Description)
    End Select
  End Sub
#End Region
End Class
