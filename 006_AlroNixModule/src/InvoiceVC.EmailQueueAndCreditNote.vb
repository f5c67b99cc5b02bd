' Handles the invoice-header actions of this controller: choosing stored header texts, checking
' and viewing partner connection data, opening a hold popup, recalculating HUF amounts, undoing
' quantities before deletion, finalizing through a popup, starting a credit note and filling an
' e-mail send queue with PDF attachments. The popup actions work in two steps:
' CustomizePopupWindowParams builds the popup view in a fresh object space, then Execute reads the
' popup's selection and applies it to the first selected invoice in the view's own object space.
' The batch actions raise InitWork once, DoWork per invoice and FinalWork at the end so a progress
' display can follow them.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Actions

Partial Public Class InvoiceVC
    Inherits ViewController

    ''' <summary>
    ''' Builds the popup list from the distinct non-null DescriptionHeader values of all
    ''' InvoiceHeader records, one popup object per distinct text. For example, headers "A", "A",
    ''' "B" and Nothing give two rows, A and B.
    ''' </summary>
    Private Sub aDescriptionChangerHeader_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aDescriptionChangerHeader.CustomizePopupWindowParams
        Dim os As XPObjectSpace
        os = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)

        Dim currentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The query runs through the current view's session, while the popup objects are created
        ' in the separate object space os, so the popup rows never become part of the invoice
        ' view's object space.
        Dim recs = New XPQuery(Of InvoiceHeader)(currentObjectSpace.Session)

        Dim InvoiceHeader_DescriptionChanger_PopUp As InvoiceHeader_DescriptionChanger_PopUp
        Dim TCS As New DevExpress.ExpressApp.CollectionSource(os, GetType(InvoiceHeader_DescriptionChanger_PopUp))
        ' Grouping by the text and selecting only the key removes duplicate texts, so each text
        ' appears once however many invoices share it.
        Dim query = From r In recs Where r.DescriptionHeader IsNot Nothing Group By DescriptionHeader = r.DescriptionHeader Into g = Group Select New With {DescriptionHeader}
        For Each _InvoiceHeader In query
            InvoiceHeader_DescriptionChanger_PopUp = os.CreateObject(Of InvoiceHeader_DescriptionChanger_PopUp)()
            InvoiceHeader_DescriptionChanger_PopUp.Description = _InvoiceHeader.DescriptionHeader
            TCS.Add(InvoiceHeader_DescriptionChanger_PopUp)
        Next
        ' False makes the list a non-root view inside the popup window.
        e.View = Application.CreateListView("InvoiceHeader_DescriptionChanger_PopUp_ListView", TCS, False)
    End Sub

    ''' <summary>
    ''' Appends each text chosen in the popup to the first selected invoice's DescriptionHeader, one
    ''' per new line, in the order SelectedObjects returns them. For example, "X" with "A" and "B"
    ''' chosen becomes "X", CRLF, "A", CRLF, "B". If DescriptionHeader was Nothing, VB treats it as
    ''' an empty string, so the result starts with a line break. Nothing is committed here; the
    ''' change stays in the view's object space until saved.
    ''' </summary>
    Private Sub aDescriptionChangerHeader_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aDescriptionChangerHeader.Execute
        Dim currentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim InvoiceHeader As InvoiceHeader
        InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)

        For Each obj In e.PopupWindow.View.SelectedObjects
            With InvoiceHeader
                .DescriptionHeader = .DescriptionHeader & vbCrLf & TryCast(obj, InvoiceHeader_DescriptionChanger_PopUp).Description
            End With
        Next
    End Sub

    ''' <summary>
    ''' Runs GLFunctions.ReconfigurePCI for every selected invoice with its two partners, the
    ''' receivables partner type and its ConnectInfo, through a separate UnitOfWork on the same data
    ''' layer.
    ''' </summary>
    Private Sub aPCICheckInvoice_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aPCICheckInvoice.Execute
        Dim objectSpace As XPObjectSpace
        objectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim uow As New UnitOfWork(objectSpace.Session.DataLayer)

        'ProgressBar
        RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)

        For Each _InvoiceHeader As InvoiceHeader In View.SelectedObjects
            RaiseEvent DoWork()

            If _InvoiceHeader IsNot Nothing Then
                GLFunctions.ReconfigurePCI(uow, _InvoiceHeader.CustomersFrom, _InvoiceHeader.Customers, ePartnerType.eReceivables, _InvoiceHeader.ConnectInfo)
            End If
        Next
        RaiseEvent FinalWork()

        ' Refreshing reloads the view from the database, so changes made through the separate unit
        ' of work become visible on screen.
        Frame.GetController(Of SystemModule.RefreshController)().RefreshAction.DoExecute()
    End Sub

    ''' <summary>
    ''' Passes the first selected invoice's partners, the receivables partner type and ConnectInfo
    ''' to ViewPDCI.ViewPDCIDetail, together with a fresh object space and the event args it can use
    ''' to show its view.
    ''' </summary>
    Private Sub aViewPCIDInvoice_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewPCIDInvoice.Execute
        Dim newObjectSpace As XPObjectSpace
        newObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim currentObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim InvoiceHeader As InvoiceHeader
        InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)

        ViewPDCI.ViewPDCIDetail(newObjectSpace, Application, e, InvoiceHeader.CustomersFrom, InvoiceHeader.Customers, ePartnerType.eReceivables, InvoiceHeader.ConnectInfo)
    End Sub


    ''' <summary>
    ''' Opens InvoiceHoldPopup for the first selected invoice in a fresh object space; if that item
    ''' is not an InvoiceHeader, no view is opened.
    ''' </summary>
    Private Sub aViewInvoiceHold_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aViewInvoiceHold.Execute
        Dim os As XPObjectSpace
        os = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim InvoiceHeader As InvoiceHeader
        InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)

        Dim InvoiceHoldPopup As InvoiceHoldPopup = Nothing
        If InvoiceHeader IsNot Nothing Then
            InvoiceHoldPopup = os.CreateObject(Of InvoiceHoldPopup)()
            ' GetObject brings the invoice into os, because a persistent reference must point to
            ' an object loaded in the same object space as the popup object.
            InvoiceHoldPopup.InvoiceHeader = os.GetObject(Of InvoiceHeader)(InvoiceHeader)
            e.ShowViewParameters.CreatedView = Application.CreateDetailView(os, "InvoiceHoldPopup_DetailView", False, InvoiceHoldPopup)
        End If
    End Sub

    ''' <summary>
    ''' For each selected invoice whose currency is not HUF, reloads the invoice by key into a
    ''' separate UnitOfWork and converts DEV amounts to HUF by multiplying with CurrencyRate. Every
    ''' invoice, HUF or not, then gets RecalculateInvoice on its view copy, and the view's object
    ''' space is committed once at the end. An exception stops the remaining invoices and shows its
    ''' message; FinalWork always closes the progress display.
    ''' </summary>
    Private Sub aRecalculateHUF_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aRecalculateHUF.Execute
        Dim objectSpace As XPObjectSpace
        objectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim uow As New UnitOfWork(objectSpace.Session.DataLayer)
        Dim InvoiceRows As InvoiceRows
        Dim InvoiceVATRows As InvoiceVATRows
        Dim InvoiceHeaderFromDB As InvoiceHeader
        Try


            'ProgressBar
            RaiseEvent InitWork(1, 1, View.SelectedObjects.Count)

            For Each _InvoiceHeader As InvoiceHeader In View.SelectedObjects
                RaiseEvent DoWork()

                ' HUF invoices need no conversion because their amounts are already in that
                ' currency, but they still go through RecalculateInvoice below.
                If _InvoiceHeader.CurrencyName.ShortName <> "HUF" Then
                    InvoiceHeaderFromDB = uow.GetObjectByKey(Of InvoiceHeader)(_InvoiceHeader.Oid)
                    If InvoiceHeaderFromDB IsNot Nothing Then
                        For Each InvoiceRows In InvoiceHeaderFromDB.InvoiceRows
                            ' Row prices are not rounded. For example, DiscountPriceDEV 12.5 at
                            ' rate 390 gives 4875, and 12.345 at rate 390 keeps its fraction as
                            ' 4814.55.
                            InvoiceRows.DiscountPriceHUF = InvoiceRows.DiscountPriceDEV * InvoiceHeaderFromDB.CurrencyRate
                            InvoiceRows.ListPriceHUF = InvoiceRows.ListPriceDEV * InvoiceHeaderFromDB.CurrencyRate
                        Next
                        ' This commit writes the converted row prices through the unit of work,
                        ' separately from the view's object space.
                        uow.CommitChanges()

                        For Each InvoiceVATRows In InvoiceHeaderFromDB.InvoiceVATRows
                            ' VAT amounts are rounded to whole units, with halves away from zero.
                            ' For example, 100.01 at rate 385.5 gives 38553.855, which becomes
                            ' 38554, and -0.5 becomes -1.
                            InvoiceVATRows.AmountBruttoHUF = Math.Round(InvoiceVATRows.AmountBruttoDEV * InvoiceHeaderFromDB.CurrencyRate, 0, MidpointRounding.AwayFromZero)
                            InvoiceVATRows.AmountNettoHUF = Math.Round(InvoiceVATRows.AmountNettoDEV * InvoiceHeaderFromDB.CurrencyRate, 0, MidpointRounding.AwayFromZero)
                            InvoiceVATRows.AmountVATHUF = Math.Round(InvoiceVATRows.AmountVATDEV * InvoiceHeaderFromDB.CurrencyRate, 0, MidpointRounding.AwayFromZero)
                        Next

                        ' The invoice's gross total uses the same whole-unit, away-from-zero
                        ' rounding as the VAT rows.
                        InvoiceHeaderFromDB.TotalBruttoHUF = Math.Round(InvoiceHeaderFromDB.TotalBruttoDEV * InvoiceHeaderFromDB.CurrencyRate, 0, MidpointRounding.AwayFromZero)
                    End If
                End If

                _InvoiceHeader.RecalculateInvoice(_InvoiceHeader, objectSpace)
            Next
            ' A single commit after the loop, so an exception part-way through leaves the view's
            ' object space uncommitted.
            objectSpace.CommitChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
        Finally
            RaiseEvent FinalWork()
        End Try
    End Sub


    ''' <summary>
    ''' Before the selected invoices are deleted, gives back each row's quantity to its linked order
    ''' row and delivery-note row. For a row that refers to a corrected row, it resets the matching
    ''' row's corrigendum type to eNormal, then commits. An exception only shows its message;
    ''' e.Cancel is never set here.
    ''' </summary>
    Private Sub InvoiceHeader_ListView_Editable_DeleteAction_Executing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Dim objectSpace As XPObjectSpace
        Try

            objectSpace = DirectCast(View.ObjectSpace, XPObjectSpace)

            For Each _InvoiceHeader As InvoiceHeader In View.SelectedObjects

                If _InvoiceHeader.InvoiceRows.Count > 0 Then
                    For Each InvoiceRows As InvoiceRows In _InvoiceHeader.InvoiceRows

                        If InvoiceRows.OrderInRows IsNot Nothing Then
                            ' Reverses the quantity this invoice row added. For example,
                            ' QTT_Invoiced 10 on the order row minus a row QTT of 4 leaves 6.
                            InvoiceRows.OrderInRows.QTT_Invoiced -= InvoiceRows.QTT
                        End If

                        If InvoiceRows.DeliveryNoteOutRows IsNot Nothing Then
                            InvoiceRows.DeliveryNoteOutRows.QTT_Invoiced -= InvoiceRows.QTT
                        End If

                        'javítási számla törlése esetén vissza kell állítani javított sor státuszát
                        If InvoiceRows.InvoiceRows IsNot Nothing Then
                            Dim findInvoiceRows As InvoiceRows
                            ' Looks for a row whose InvoiceRows reference has the same Oid as the
                            ' current row's referenced row and whose InvoiceRowCorrigendumType
                            ' equals 1; no match leaves everything as it is.
                            findInvoiceRows = objectSpace.FindObject(Of InvoiceRows)(CriteriaOperator.Parse("InvoiceRowCorrigendumType=1 AND InvoiceRows.Oid=?", InvoiceRows.InvoiceRows.Oid))
                            If findInvoiceRows IsNot Nothing Then
                                findInvoiceRows.InvoiceRowCorrigendumType = eInvoiceRowCorrigendumType.eNormal
                            End If
                        End If
                    Next
                End If

            Next
            objectSpace.CommitChanges()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the popup object with copies of the first selected invoice's Description and
    ''' DescriptionHeader, so the user edits the copies and the invoice changes only if the popup is
    ''' accepted.
    ''' </summary>
    Private Sub aFinalizeInvoicewithPopup_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aFinalizeInvoicewithPopup.CustomizePopupWindowParams
        Dim os As XPObjectSpace
        os = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim InvoiceHeader As InvoiceHeader
        InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)

        Dim InvoiceHeaderWithPopup As InvoiceHeaderWithPopup
        InvoiceHeaderWithPopup = os.CreateObject(Of InvoiceHeaderWithPopup)
        InvoiceHeaderWithPopup.Description = InvoiceHeader.Description
        InvoiceHeaderWithPopup.DescriptionHeader = InvoiceHeader.DescriptionHeader
        e.View = Application.CreateDetailView(os, "InvoiceHeaderWithPopup_DetailView", True, InvoiceHeaderWithPopup)
    End Sub

    ''' <summary>
    ''' Copies the edited texts and NotNeedFinancial from the popup object back to the first
    ''' selected invoice, then hands the invoice, the view and its object space to FinalizeInvoice.
    ''' Nothing happens if the selected item is not an InvoiceHeader.
    ''' </summary>
    Private Sub aFinalizeInvoicewithPopup_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aFinalizeInvoicewithPopup.Execute
        Dim objectSpace As XPObjectSpace
        objectSpace = TryCast(View.ObjectSpace, XPObjectSpace)

        Dim InvoiceHeaderWithPopup As InvoiceHeaderWithPopup
        Dim InvoiceHeader As InvoiceHeader
        InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)
        InvoiceHeaderWithPopup = TryCast(e.PopupWindow.View.SelectedObjects(0), InvoiceHeaderWithPopup)

        If InvoiceHeader IsNot Nothing Then
            InvoiceHeader.Description = InvoiceHeaderWithPopup.Description
            InvoiceHeader.DescriptionHeader = InvoiceHeaderWithPopup.DescriptionHeader
            InvoiceHeader.NotNeedFinancial = InvoiceHeaderWithPopup.NotNeedFinancial

            FinalizeInvoice(InvoiceHeader, View, objectSpace)
        End If
    End Sub

    ''' <summary>
    ''' Starts a credit note in a fresh object space with the first selected invoice's partners and
    ''' payment option, then opens it as a root detail view, so it is saved or discarded there.
    ''' </summary>
    Private Sub aCreateInvoiceCreditNote_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreateInvoiceCreditNote.Execute
        Dim newObjectSpace As XPObjectSpace

        newObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim InvoiceHeader As InvoiceHeader
        InvoiceHeader = TryCast(View.SelectedObjects(0), InvoiceHeader)

        Dim newInvoiceCreditNoteHeader = New InvoiceCreditNoteHeader(newObjectSpace.Session)
        With newInvoiceCreditNoteHeader
            ' Each reference goes through GetObject so the new credit note points to copies loaded
            ' in its own object space.
            .CustomersFrom = newObjectSpace.GetObject(InvoiceHeader.CustomersFrom)
            .Customers = newObjectSpace.GetObject(InvoiceHeader.Customers)
            .PaymentOption = newObjectSpace.GetObject(InvoiceHeader.PaymentOption)
            .Description = newObjectSpace.GetObject(InvoiceHeader.DescriptionHeader)
        End With

        e.ShowViewParameters.CreatedView = Application.CreateDetailView(newObjectSpace, "InvoiceCreditNoteHeader_DetailView", True, newInvoiceCreditNoteHeader)
    End Sub

    ''' <summary>
    ''' The popup lists the EMailSendQueueParameters records from a fresh object space; the user
    ''' picks the parameter set for the whole batch.
    ''' </summary>
    Private Sub aInvoiceHeader_GenereateEmailSendQueue_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aInvoiceHeader_GenereateEmailSendQueue.CustomizePopupWindowParams
        Dim newObjectSpace As XPObjectSpace
        newObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim cs As New CollectionSource(newObjectSpace, GetType(EMailSendQueueParameters))
        e.View = Application.CreateListView("EMailSendQueueParameters_ListView_PopUp", cs, True)
    End Sub

    ''' <summary>
    ''' Creates and commits one queue header, then adds one queue row per distinct recipient
    ''' address, with one PDF attachment per invoice. Invoices with no address, or with no PDF after
    ''' a generation attempt, are skipped and listed by document number at the end. An empty header
    ''' is deleted, and an exception rolls back and removes the header that was already committed.
    ''' </summary>
    Private Sub aInvoiceHeader_GenereateEmailSendQueue_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aInvoiceHeader_GenereateEmailSendQueue.Execute
        Dim objectSpace As XPObjectSpace
        objectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' arr collects document numbers of skipped invoices; the Finally block reports them after
        ' the progress display closes.
        Dim arr As New ArrayList
        Dim currentEMailSendQueueHeader As EMailSendQueueHeader = Nothing

        Try
            Dim l_InvoiceHeader As New ArrayList
            ' Takes a copy of the selection before any commit or refresh.
            l_InvoiceHeader.AddRange(View.SelectedObjects)

            'Készítünk egy EMailSendQueueHeader rekordot
            currentEMailSendQueueHeader = New EMailSendQueueHeader(objectSpace.Session)
            With currentEMailSendQueueHeader
                ' The popup's selected parameter is brought into the view's object space so the
                ' header can reference it.
                .EmailSendQueueParameters = objectSpace.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), EMailSendQueueParameters))
                .ShortName = "Elektronikus számla"
            End With
            ' Committing first stores the header, which is why the error path deletes it only when
            ' it is no longer a new object.
            objectSpace.CommitChanges()


            'ProgressBar
            RaiseEvent InitWork(1, 1, l_InvoiceHeader.Count)

            For Each currentInvoiceHeader As InvoiceHeader In l_InvoiceHeader
                Dim _eMailSendQueueRows As EMailSendQueueRows
                Dim email As String = ""
                Dim c As Contacts

                ' The contact marked IsInvoiceResponsible for the invoice's customer takes
                ' priority; the True argument also finds uncommitted objects. Without such a
                ' contact, the customer's own Email is used.
                c = objectSpace.FindObject(Of Contacts)(CriteriaOperator.Parse("Customers=? AND IsInvoiceResponsible=True", currentInvoiceHeader.Customers), True)

                If c IsNot Nothing Then
                    email = c.Email
                Else
                    email = currentInvoiceHeader.Customers.Email
                End If

                ' An empty or missing address skips PDF generation and lists the invoice in arr.
                If Not String.IsNullOrEmpty(email) Then

                    ' PDFs are only generated when none exists and the invoice has a currency.
                    ' With PrintCopy 0 they are generated for PrintCopy 1 and then 2; otherwise
                    ' only the user named SysAdmin triggers that regeneration.
                    If currentInvoiceHeader.PDF_Original Is Nothing Then
                        'ha nem olvassuk ki, akkor nem kapunk invalidobjectexceptiont és segíti a generálódást
                        If currentInvoiceHeader.CurrencyName IsNot Nothing Then
                            If currentInvoiceHeader.PrintCopy = 0 And currentInvoiceHeader.PDF_Original Is Nothing Then
                                currentInvoiceHeader.PrintCopy = 1
                                currentInvoiceHeader.GeneratePDFs(objectSpace, currentInvoiceHeader, True, Nothing)
                                currentInvoiceHeader.PrintCopy = 2
                                currentInvoiceHeader.GeneratePDFs(objectSpace, currentInvoiceHeader, True, Nothing)
                            Else
                                If TryCast(SecuritySystem.CurrentUser, DevExpress.Persistent.BaseImpl.User).UserName = "SysAdmin" Then
                                    currentInvoiceHeader.PrintCopy = 1
                                    currentInvoiceHeader.GeneratePDFs(objectSpace, currentInvoiceHeader, True, Nothing)
                                    currentInvoiceHeader.PrintCopy = 2
                                    currentInvoiceHeader.GeneratePDFs(objectSpace, currentInvoiceHeader, True, Nothing)
                                End If
                            End If

                        End If

                    End If

                    ' If there is still no PDF, the invoice is listed and skipped. DoWork is
                    ' raised before Continue so the progress count still reaches the number of
                    ' invoices.
                    If currentInvoiceHeader.PDF_Original Is Nothing Then
                        arr.Add(currentInvoiceHeader.DocumentNumber)
                        RaiseEvent DoWork()
                        Continue For
                    End If

                    ' Searches this header's rows for the same address, including uncommitted
                    ' ones, so invoices to one address share a row. For example, invoices 1 and 2
                    ' to one address and invoice 3 to another give two rows, the first with two
                    ' attachments.
                    _eMailSendQueueRows = objectSpace.FindObject(Of EMailSendQueueRows)(CriteriaOperator.Parse("EMailSendQueueHeader=? AND EMailTo=?", currentEMailSendQueueHeader, email), True)
                    If _eMailSendQueueRows Is Nothing Then
                        _eMailSendQueueRows = New EMailSendQueueRows(objectSpace.Session)

                        With _eMailSendQueueRows
                            .EMailSendQueueHeader = currentEMailSendQueueHeader
                            If c IsNot Nothing Then
                                ' The parameter set's HTMLBody is a format string whose {0}
                                ' receives the customer's full name; a template with unmatched
                                ' braces throws FormatException, which the Catch block handles.
                                .HTMLBody = String.Format(currentEMailSendQueueHeader.EmailSendQueueParameters.HTMLBody, c.Customers.FullName)
                            Else
                                .HTMLBody = String.Format(currentEMailSendQueueHeader.EmailSendQueueParameters.HTMLBody, currentInvoiceHeader.Customers.FullName)
                            End If

                            .EMailTo = email
                            .EMailFrom = currentEMailSendQueueHeader.EmailSendQueueParameters.EMailFrom
                            .Subject = currentEMailSendQueueHeader.EmailSendQueueParameters.Subject

                            Dim currentEMailSendQueueRows_FileAttachment As New EMailSendQueueRows_FileAttachment(objectSpace.Session)
                            With currentEMailSendQueueRows_FileAttachment
                                ' GetTempPath ends with a directory separator, so appending the
                                ' PDF's file name gives a full path.
                                Dim filePath As String = System.IO.Path.GetTempPath() & currentInvoiceHeader.PDF_Original.FileName

                                'átmentés a temp file-ba
                                Dim s As System.IO.Stream
                                ' FileMode.Create overwrites any temp file of the same name left
                                ' from an earlier invoice.
                                s = New System.IO.FileStream(filePath, IO.FileMode.Create)
                                currentInvoiceHeader.PDF_Original.SaveToStream(s)
                                s.Close()

                                .EMailSendQueueRows = _eMailSendQueueRows
                                .FileAttachments = New DevExpress.Persistent.BaseImpl.FileData(objectSpace.Session)
                                'a fájl neve nem töltődik be. PDFSZLA355-2015.pdf
                                Dim st As System.IO.FileStream = New System.IO.FileStream(filePath, IO.FileMode.Open)
                                ' The PDF is copied through the temp file into a new FileData
                                ' owned by the attachment, then FileName is set from the path and
                                ' the temp file is deleted.
                                .FileAttachments.LoadFromStream(currentInvoiceHeader.PDF_Original.FileName, st)
                                st.Close()

                                .FileAttachments.FileName = System.IO.Path.GetFileName(filePath)
                                'a temp fájl törlése.
                                IO.File.Delete(filePath)
                            End With
                            .EMailSendQueueRows_FileAttachment.Add(currentEMailSendQueueRows_FileAttachment)
                        End With
                    Else
                        ' An existing row for this address only gains another attachment; its
                        ' body, sender and subject stay as set for the first invoice that created
                        ' it.
                        With _eMailSendQueueRows
                            Dim currentEMailSendQueueRows_FileAttachment As New EMailSendQueueRows_FileAttachment(objectSpace.Session)
                            With currentEMailSendQueueRows_FileAttachment
                                Dim filePath As String = System.IO.Path.GetTempPath() & currentInvoiceHeader.PDF_Original.FileName

                                'átmentés a temp file-ba
                                Dim s As System.IO.Stream
                                s = New System.IO.FileStream(filePath, IO.FileMode.Create)
                                currentInvoiceHeader.PDF_Original.SaveToStream(s)
                                s.Close()

                                .EMailSendQueueRows = _eMailSendQueueRows
                                .FileAttachments = New DevExpress.Persistent.BaseImpl.FileData(objectSpace.Session)
                                'a fájl neve nem töltődik be. PDFSZLA355-2015.pdf
                                Dim st As System.IO.FileStream = New System.IO.FileStream(filePath, IO.FileMode.Open)
                                .FileAttachments.LoadFromStream(currentInvoiceHeader.PDF_Original.FileName, st)
                                st.Close()

                                .FileAttachments.FileName = System.IO.Path.GetFileName(filePath)
                                'a temp fájl törlése.
                                IO.File.Delete(filePath)
                            End With
                            .EMailSendQueueRows_FileAttachment.Add(currentEMailSendQueueRows_FileAttachment)
                        End With
                    End If
                Else
                    ' No address for the contact or the customer, so the invoice is listed as not
                    ' sendable.
                    arr.Add(currentInvoiceHeader.DocumentNumber)
                End If

                'ProgressBar
                RaiseEvent DoWork()
            Next

            ' Rows are committed only when at least one was added; otherwise the already-stored
            ' header is deleted so no empty batch remains.
            If currentEMailSendQueueHeader.EMailSendQueueRows.Count > 0 Then
                objectSpace.CommitChanges()
            Else
                objectSpace.Delete(currentEMailSendQueueHeader)
                objectSpace.CommitChanges()
            End If

            View.Refresh()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
            ' Rollback drops the uncommitted rows and attachments but not the header committed
            ' earlier. That header is deleted only if it was stored; if the error came before its
            ' commit, the rollback already discarded it.
            objectSpace.Rollback()
            If currentEMailSendQueueHeader IsNot Nothing AndAlso Not objectSpace.IsNewObject(currentEMailSendQueueHeader) Then
                objectSpace.Delete(currentEMailSendQueueHeader)
                objectSpace.CommitChanges()
            End If
        Finally
            'ProgressBar
            RaiseEvent FinalWork()

            ' Builds one message listing each skipped document number on its own line, followed by
            ' the reason text.
            If arr.Count > 0 Then
                Dim msg As String = "A következő számlák küldése nem lehetséges:" & vbCrLf
                For Each rr As String In arr
                    msg = msg & rr & vbCrLf
                Next

                msg = msg & "Nincs beállítva sem az ügyfélhez sem a kapcsothoz e-mail cím, vagy nincs PDF a számlához!"

                MsgBox(msg, MsgBoxStyle.Critical, String.Format(DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxCheckItAgain")))
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Throws when no parameter row, or more than one, is selected in the popup, so the e-mail
    ''' queue Execute handler's SelectedObjects(0) refers to the only chosen parameter set.
    ''' </summary>
    Private Sub EMailSendQueueParameters_ListView_PopUp_AcceptAction_Executing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        If View.SelectedObjects.Count = 0 Then Throw New Exception("*Nincs kiválasztva egyetlen paraméter sem!")
        If View.SelectedObjects.Count > 1 Then Throw New Exception("*Egy e-mail csomaghoz csak egy paraméter választható ki!")
    End Sub

End Class
