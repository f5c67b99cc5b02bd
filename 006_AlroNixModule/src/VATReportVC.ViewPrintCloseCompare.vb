' Serves the VAT report screens: it opens attachments or registry entries for a selected detail
' row, prints a VAT report, closes and reopens it, copies payment dates onto VAT ledger rows, and
' builds a comparison of two VAT reports. The action handlers work on the first object selected in
' the current view. The longer jobs run in their own UnitOfWork on the view's data layer. They
' report progress through InitWork and one DoWork per item, and the comparison also raises
' FinalWork. Because the comparison writes through that separate unit of work, it refreshes the
' view at the end.
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports AlroNix.[Module].Checker
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Reports

Partial Public Class VATReportVC
    Inherits ViewController

    ''' <summary>
    ''' Handler type for the per-item progress event, raised once for each processed record.
    ''' </summary>
    Public Delegate Sub DoWorkEventHandler()
    ''' <summary>
    ''' Handler type for the event that signals the end of a job; only the comparison raises it.
    ''' </summary>
    Public Delegate Sub FinalWorkEventHandler()
    ''' <summary>
    ''' Handler type for the start-of-job event; the raises here always pass 1 as minimum and step
    ''' and the number of items to process as maximum.
    ''' </summary>
    Public Delegate Sub InitWorkEventHandler(ByVal _Minimum As Long, ByVal _Step As Long, ByVal _Maximum As Long)

    Private Sub GenerateVATAvowalInfo(ByVal _uow As UnitOfWork, ByVal _VATReport As VATReport)
        Dim queryPCIDetail As XPQuery(Of PCIDetail) = New XPQuery(Of PCIDetail)(_uow)
    End Sub

    ''' <summary>
    ''' Takes the first selected VAT detail row and passes it to the attachment viewer.
    ''' CustomersFrom comes from the owning VATReport, while the customer and document number come
    ''' from the row itself.
    ''' </summary>
    Private Sub aViewAttachments_VAT_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewAttachments_VAT.Execute
        Dim currentObject = TryCast(View.SelectedObjects(0), VATReportDetail)
        Dim _CustomersFrom As CustomersFrom
        Dim _Customers As Customers
        Dim _DocumentNumber As String
        _CustomersFrom = currentObject.VATReport.CustomersFrom
        _Customers = currentObject.Customers
        _DocumentNumber = currentObject.DocumentNumber
        ViewAttachments.ViewAttachments(DirectCast(View.ObjectSpace, XPObjectSpace), Frame, _CustomersFrom, _Customers, _DocumentNumber, "", Nothing)
    End Sub

    ''' <summary>
    ''' Opens the registry for a selected no-pay detail row, using the same three keys as the
    ''' attachment actions.
    ''' </summary>
    Private Sub aViewRegistry_VATNoPay_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewRegistry_VATNoPay.Execute
        Dim currentObject = TryCast(View.SelectedObjects(0), VATReportNoPayDetail)
        Dim _CustomersFrom As CustomersFrom
        Dim _Customers As Customers
        Dim _DocumentNumber As String
        _CustomersFrom = currentObject.VATReport.CustomersFrom
        _Customers = currentObject.Customers
        _DocumentNumber = currentObject.DocumentNumber
        ViewRegistry.ViewRegistry(DirectCast(View.ObjectSpace, XPObjectSpace), Application, e, _CustomersFrom, _Customers, _DocumentNumber)
    End Sub

    ''' <summary>
    ''' Opens the registry for a selected VAT detail row, with CustomersFrom taken from its parent
    ''' report.
    ''' </summary>
    Private Sub aViewRegistry_VAT_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewRegistry_VAT.Execute
        Dim currentObject = TryCast(View.SelectedObjects(0), VATReportDetail)
        Dim _CustomersFrom As CustomersFrom
        Dim _Customers As Customers
        Dim _DocumentNumber As String
        _CustomersFrom = currentObject.VATReport.CustomersFrom
        _Customers = currentObject.Customers
        _DocumentNumber = currentObject.DocumentNumber
        ViewRegistry.ViewRegistry(DirectCast(View.ObjectSpace, XPObjectSpace), Application, e, _CustomersFrom, _Customers, _DocumentNumber)
    End Sub

    Private Sub aVATReportPrint_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aVATReportPrint.Execute
        Dim os = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim currentObject = TryCast(View.SelectedObjects(0), VATReport)
        If currentObject IsNot Nothing Then
            ' The print layout is looked up by its fixed report name. If no such ReportData
            ' exists, the user gets the UserFriendlyException below instead of a preview.
            Dim rep = os.FindObject(Of ReportData)(CriteriaOperator.Parse("Name=?", "ÁFA Riport"))
            If rep IsNot Nothing Then
                ' The criteria limit the report's data to rows whose VATReport is the selected
                ' report.
                Frame.GetController(Of ReportServiceController)().ShowPreview(rep, CriteriaOperator.Parse("VATReport=?", currentObject), True)
            Else
                Throw New UserFriendlyException("Nincs beállítva a ÁFA Riport nyomtatvány !")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attachment viewer for a no-pay detail row; the keys are gathered the same way as for VAT
    ''' detail rows.
    ''' </summary>
    Private Sub aViewAttachments_VATNoPay_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewAttachments_VATNoPay.Execute
        Dim currentObject = TryCast(View.SelectedObjects(0), VATReportNoPayDetail)
        Dim _CustomersFrom As CustomersFrom
        Dim _Customers As Customers
        Dim _DocumentNumber As String
        _CustomersFrom = currentObject.VATReport.CustomersFrom
        _Customers = currentObject.Customers
        _DocumentNumber = currentObject.DocumentNumber
        ViewAttachments.ViewAttachments(DirectCast(View.ObjectSpace, XPObjectSpace), Frame, _CustomersFrom, _Customers, _DocumentNumber, "", Nothing)
    End Sub

    Private Sub aVATClose_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aVATClose.Execute
        Dim os = DirectCast(View.ObjectSpace, XPObjectSpace)
        Dim currentObject = TryCast(View.SelectedObjects(0), VATReport)
        ' The Closed flag is committed at once through the view's object space, so closing needs
        ' no separate save.
        currentObject.Closed = True
        os.CommitChanges()
    End Sub

    Private Sub aVATCloseBack_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aVATCloseBack.Execute
        Dim os = DirectCast(View.ObjectSpace, XPObjectSpace)
        Dim currentObject = TryCast(View.SelectedObjects(0), VATReport)
        ' Reopening only clears the Closed flag and commits it in the same way.
        currentObject.Closed = False
        os.CommitChanges()
    End Sub

    Private Sub aVATClosePreviewPDF_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aVATClosePreviewPDF.Execute
    End Sub

    Private Sub CheckVATAvowalType(ByVal _ocur As XPObjectSpace, ByVal _FromDate As Date, ByVal _ToDate As Date)
        'Letrehozzuk az uj Sessiont a szalon belul
        Using _uow = New UnitOfWork(_ocur.Session.DataLayer)

        ' GetDate drops the time part, so both bounds cover whole days. For example, an execution
        ' late in the evening of _ToDate still matches.
        Dim _PCIDetailCollection = New XPCollection(Of PCIDetail)(_uow, CriteriaOperator.Parse("GetDate(DateExecution)>=? and GetDate(DateExecution)<=?", _FromDate, _ToDate))
        RaiseEvent InitWork(1, 1, _PCIDetailCollection.Count)
        Dim _GLAccounts As GLAccounts
        For Each _PCIDetail In _PCIDetailCollection
            RaiseEvent DoWork()
            ' Finds the finalized ledger entries of avowal type 1 for the same customer source,
            ' customer and partner type. The ledger DocumentNumber is matched against the
            ' payment's ConnectInfo.
            Dim _GLAccountsCollection = New XPCollection(Of GLAccounts)(_uow, CriteriaOperator.Parse("VATAvowalType=1 and CustomersFrom=? and Customers=? and PartnerType=? and  DocumentNumber=? and IsEditable=False", _PCIDetail.CustomersFrom, _PCIDetail.Customers, _PCIDetail.PartnerType, _PCIDetail.ConnectInfo))
            For Each _GLAccounts In _GLAccountsCollection
                For Each _GLRows As GLRows In _GLAccounts.GLRows
                    _GLRows.DateVAT = _PCIDetail.DateExecution
                    ' Each GL row's new DateVAT is committed as soon as it is set, one commit per
                    ' row.
                    _uow.CommitChanges()
                Next
            Next
        Next
        End Using
    End Sub

    Private Sub aGenerateVATCompare_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aGenerateVATCompare.Execute
        Dim os = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The comparison runs in its own UnitOfWork so its commits don't go through the view's
        ' object space.
        Using uow = New UnitOfWork(os.Session.DataLayer)
        Dim _Message As String = ""
        ' The selected VATCompare is fetched again by Oid so that it and its collections belong to
        ' uow.
        Dim _VATCompare As VATCompare = uow.GetObjectByKey(Of VATCompare)(TryCast(View.SelectedObjects(0), VATCompare).Oid)
        RaiseEvent InitWork(1, 1, 1)
        ' All earlier comparison rows are deleted and committed first, so running the action again
        ' rebuilds the rows instead of adding to them.
        uow.Delete(_VATCompare.VATCompareDetail)
        uow.CommitChanges()

        ''Source adatok feltoltese
        RaiseEvent InitWork(1, 1, _VATCompare.VATReportSource.VATReportDetail.Count)
        For Each _VATReportDetail In _VATCompare.VATReportSource.VATReportDetail
            RaiseEvent DoWork()
            ' Each source detail is reloaded in uow by Oid, so the new rows reference objects from
            ' the same session.
            _VATReportDetail = uow.GetObjectByKey(Of VATReportDetail)(_VATReportDetail.Oid)

            ' Every source detail yields its own comparison row; source rows are not merged with
            ' each other.
            Dim _VATCompareDetail = New VATCompareDetail(uow)
            _VATCompareDetail.VATCompare = _VATCompare
            _VATCompareDetail.VAT = _VATReportDetail.VAT
            _VATCompareDetail.PayMode = _VATReportDetail.PayMode
            _VATCompareDetail.PartnerType = _VATReportDetail.PartnerType
            _VATCompareDetail.Note = _VATReportDetail.Note
            _VATCompareDetail.DocumentNumber = _VATReportDetail.DocumentNumber
            _VATCompareDetail.DateVAT = _VATReportDetail.DateVAT
            _VATCompareDetail.DateExecution = _VATReportDetail.DateExecution
            _VATCompareDetail.Customers = _VATReportDetail.Customers


            ' Only the _Source amounts are filled here; the _Destination amounts keep their
            ' defaults until a matching destination row appears.
            _VATCompareDetail.AmountVATOutBase_Source = _VATReportDetail.AmountVATOutBase
            _VATCompareDetail.AmountVATOut_Source = _VATReportDetail.AmountVATOut
            _VATCompareDetail.AmountVATInBase_Source = _VATReportDetail.AmountVATInBase
            _VATCompareDetail.AmountVATIn_Source = _VATReportDetail.AmountVATIn
        Next
        ' Source rows are committed before the destination pass, because the FindObject lookup
        ' below searches the stored data by default.
        uow.CommitChanges()

        ''Detination adatok feltoltese
        RaiseEvent InitWork(1, 1, _VATCompare.VATReportDestination.VATReportDetail.Count)
        For Each _VATReportDetail In _VATCompare.VATReportDestination.VATReportDetail
            RaiseEvent DoWork()
            _VATReportDetail = uow.GetObjectByKey(Of VATReportDetail)(_VATReportDetail.Oid)

            'Megnezzuk hogy van-e mar VATCompareDetail obj.
            Dim _VATCompareDetail = uow.FindObject(Of VATCompareDetail)(CriteriaOperator.Parse("VATCompare=? and Customers=? and DocumentNumber=? and PartnerType=? and VAT=? and DateVAT=?", _VATCompare, _VATReportDetail.Customers, _VATReportDetail.DocumentNumber, _VATReportDetail.PartnerType, _VATReportDetail.VAT, _VATReportDetail.DateVAT))
            If _VATCompareDetail Is Nothing Then
                _VATCompareDetail = New VATCompareDetail(uow)
                _VATCompareDetail.VATCompare = _VATCompare
                _VATCompareDetail.VAT = _VATReportDetail.VAT
                _VATCompareDetail.PayMode = _VATReportDetail.PayMode
                _VATCompareDetail.PartnerType = _VATReportDetail.PartnerType
                _VATCompareDetail.Note = _VATReportDetail.Note
                _VATCompareDetail.DocumentNumber = _VATReportDetail.DocumentNumber
                _VATCompareDetail.DateVAT = _VATReportDetail.DateVAT
                _VATCompareDetail.DateExecution = _VATReportDetail.DateExecution
                _VATCompareDetail.Customers = _VATReportDetail.Customers
            End If

            ' A matched row only gets its _Destination amounts, so its source values are kept side
            ' by side with them.
            _VATCompareDetail.AmountVATOutBase_Destination = _VATReportDetail.AmountVATOutBase
            _VATCompareDetail.AmountVATOut_Destination = _VATReportDetail.AmountVATOut
            _VATCompareDetail.AmountVATInBase_Destination = _VATReportDetail.AmountVATInBase
            _VATCompareDetail.AmountVATIn_Destination = _VATReportDetail.AmountVATIn
        Next
        uow.CommitChanges()
        ' FinalWork is raised after the last commit, once both passes are saved.
        RaiseEvent FinalWork()
        End Using

        ' The view's object space did not take part in the changes, so refreshing reloads the
        ' regenerated rows. The refresh runs only while that action is enabled.
        If Frame.GetController(Of RefreshController).RefreshAction.Enabled Then
            Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
        End If
    End Sub

    ''' <summary>
    ''' Attachment viewer for a comparison row; here CustomersFrom is taken from the owning
    ''' VATCompare.
    ''' </summary>
    Private Sub aViewAttachments_VATCompareDetail_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewAttachments_VATCompareDetail.Execute
        Dim currentObject = TryCast(View.SelectedObjects(0), VATCompareDetail)
        Dim _CustomersFrom As CustomersFrom
        Dim _Customers As Customers
        Dim _DocumentNumber As String
        _CustomersFrom = currentObject.VATCompare.CustomersFrom
        _Customers = currentObject.Customers
        _DocumentNumber = currentObject.DocumentNumber
        ViewAttachments.ViewAttachments(DirectCast(View.ObjectSpace, XPObjectSpace), Frame, _CustomersFrom, _Customers, _DocumentNumber, "", Nothing)
    End Sub

End Class
