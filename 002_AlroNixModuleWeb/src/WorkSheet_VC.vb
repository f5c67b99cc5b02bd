' Web controller for the subcontractor work sheet list views. It shows the open and close popup
' actions only in the matching list and switches off the standard row-open and edit handling
' there. Opening a work sheet builds a popup object in a separate object space, then copies it
' into a new WorkSheet_Header in the list's object space. It commits that header, renders its
' report to PDF and attaches the PDF. Closing copies an uploaded work sheet file and an optional
' invoice onto the selected header. The remaining helpers write header values into cells of the
' _FpSpread control and copy a stream into memory.
Imports System.ComponentModel
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.Actions
Imports FarPoint.Win.Spread
Imports FarPoint.CalcEngine
Imports FarPoint.Win.Spread.CellType
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.XtraReports.UI
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering

Partial Public Class WorkSheet_VC
    Inherits AlroNix.[Module].WorkSheet_VC

    ''' <summary>
    ''' Spreadsheet control that SetDatatoFpSpread writes into; every cell it touches is addressed
    ''' through ActiveSheet.
    ''' </summary>
    Private _FpSpread As FpSpread
    Private _FpPdf As PrintInfo

    ''' <summary>
    ''' The designer-created components are set up first, so RegisterActions can register the
    ''' actions they hold.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.RegisterActions(components)

    End Sub

    ''' <summary>
    ''' The work sheet controller's open and close actions are first switched off in every view,
    ''' then switched back on only in the open subcontractor list. Each SetItemValue call uses the
    ''' same "" key, so a later call replaces the earlier value.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()
        Me.Frame.GetController(Of WorkSheet_VC).aCloseWorkSheet_Subcontractor.Active.SetItemValue("", False)
        Me.Frame.GetController(Of WorkSheet_VC).aOpenWorkSheet_Subcontractor.Active.SetItemValue("", False)
        ' In the open subcontractor list, turning off ListViewProcessCurrentObjectController stops
        ' a row from opening its detail view, and hiding EditAction blocks in-place editing, so
        ' headers change only through the two popup actions.
        If (Me.View.Id = "WorkSheet_Header_ListView_Subcontractor") Then
            Me.Frame.GetController(Of WorkSheet_VC).aCloseWorkSheet_Subcontractor.Active.SetItemValue("", True)
            Me.Frame.GetController(Of WorkSheet_VC).aOpenWorkSheet_Subcontractor.Active.SetItemValue("", True)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.Web.SystemModule.ListViewController).EditAction.Active.SetItemValue("", False)

        End If
        ' The closed list gets the same row-open and edit lock but no open/close actions, so
        ' closed work sheets are read-only from here.
        If (Me.View.Id = "WorkSheet_Header_ListView_Subcontractor_Closed") Then
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Me.Frame.GetController(Of DevExpress.ExpressApp.Web.SystemModule.ListViewController).EditAction.Active.SetItemValue("", False)

        End If
    End Sub
    ''' <summary>
    ''' Undoes what OnActivated switched off, keyed on the same view ids. Otherwise the frame's
    ''' shared controllers would stay disabled for the next view shown in the frame.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If (Me.View.Id = "WorkSheet_Header_ListView_Subcontractor") Then
            Me.Frame.GetController(Of WorkSheet_VC).aCloseWorkSheet_Subcontractor.Active.SetItemValue("", False)
            Me.Frame.GetController(Of WorkSheet_VC).aOpenWorkSheet_Subcontractor.Active.SetItemValue("", False)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.Web.SystemModule.ListViewController).EditAction.Active.SetItemValue("", True)

        End If
        If (Me.View.Id = "WorkSheet_Header_ListView_Subcontractor_Closed") Then
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Me.Frame.GetController(Of DevExpress.ExpressApp.Web.SystemModule.ListViewController).EditAction.Active.SetItemValue("", True)
            Me.Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
        End If
    End Sub
    ''' <summary>
    ''' The popup object lives in its own new object space (_ocur), so cancelling the popup leaves
    ''' the list's object space untouched. The list's space (os) serves only to find the current
    ''' user's Contacts record and, through it, the Customers. The code requires such a Contacts
    ''' record to exist, because _Contacts.Customers is read without a check.
    ''' </summary>
    Protected Overrides Sub aOpenWorkSheet_Subcontractor_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs)
        MyBase.aOpenWorkSheet_Subcontractor_CustomizePopupWindowParams(sender, e)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _ocur As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim currentUser As User = os.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(os.GetKeyValue(SecuritySystem.CurrentUser))
        Dim _Contacts As Contacts = os.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", currentUser))
        Dim _Customers As Customers = _Contacts.Customers
        Dim _OpenWorkSheet_SubcontractorPopUp As OpenWorkSheet_SubcontractorPopUp = _ocur.CreateObject(Of OpenWorkSheet_SubcontractorPopUp)()
        ' The subcontractor is looked up in _ocur by the customer's Oid rather than by object, so
        ' the reference assigned to the popup object belongs to the same object space as that
        ' object.
        Dim _Subcontractor As Subcontractor = _ocur.FindObject(Of Subcontractor)(CriteriaOperator.Parse("Customers.Oid=?", _Customers.Oid))
        _OpenWorkSheet_SubcontractorPopUp.Subcontractor = _Subcontractor
        e.View = Application.CreateDetailView(_ocur, "OpenWorkSheet_SubcontractorPopUp_DetailView", False, _OpenWorkSheet_SubcontractorPopUp)
    End Sub
    ''' <summary>
    ''' Every object taken from the popup is re-fetched by Oid in the list's object space (os)
    ''' before being assigned. The new header must not reference objects from the popup's separate
    ''' space.
    ''' </summary>
    Protected Overrides Sub aOpenWorkSheet_Subcontractor_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs)
        MyBase.aOpenWorkSheet_Subcontractor_Execute(sender, e)
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _OpenWorkSheet_SubcontractorPopUp As OpenWorkSheet_SubcontractorPopUp = os.GetObject(Of OpenWorkSheet_SubcontractorPopUp)(TryCast(e.PopupWindow.View.SelectedObjects(0), OpenWorkSheet_SubcontractorPopUp))
        Dim _Subcontractor As Subcontractor = os.GetObjectByKey(Of Subcontractor)(_OpenWorkSheet_SubcontractorPopUp.Subcontractor.Oid)
        Dim currentUser As User = os.GetObjectByKey(Of DevExpress.Persistent.BaseImpl.User)(os.GetKeyValue(SecuritySystem.CurrentUser))
        Dim _Contacts As Contacts = os.FindObject(Of Contacts)(CriteriaOperator.Parse("User=?", currentUser))
        Dim _Customers As Customers = _Contacts.Customers
        ' The header is marked as a subcontractor work sheet in opened state, with
        ' SubcontractorCustomers set to the current user's customer. Customers comes from the
        ' chosen WorkPlace, and the currency is the one whose ShortName is 'HUF'.
        Dim _WorkSheet_Header As WorkSheet_Header = os.CreateObject(Of WorkSheet_Header)()
        _WorkSheet_Header.Customers = os.GetObjectByKey(Of Customers)(_OpenWorkSheet_SubcontractorPopUp.WorkPlace.Customers.Oid)
        _WorkSheet_Header.CustomersFrom = os.GetObjectByKey(Of CustomersFrom)(_OpenWorkSheet_SubcontractorPopUp.CustomersFrom.Oid)
        _WorkSheet_Header.WorkSheetType = os.GetObjectByKey(Of WorkSheetType)(_OpenWorkSheet_SubcontractorPopUp.WorkSheetType.Oid)
        _WorkSheet_Header.DateExecution = _OpenWorkSheet_SubcontractorPopUp.DateCreated
        _WorkSheet_Header.DateCreated = GeneralFunction.GetSQLTime(os.Session)
        _WorkSheet_Header.IsSubcontractor = True
        _WorkSheet_Header.SubcontractorCustomers = _Customers
        _WorkSheet_Header.Description = _OpenWorkSheet_SubcontractorPopUp.Description
        _WorkSheet_Header.WorkPlace = os.GetObjectByKey(Of WorkPlace)(_OpenWorkSheet_SubcontractorPopUp.WorkPlace.Oid)
        _WorkSheet_Header.WorkSheetState = eWorkSheetState.eOpened
        _WorkSheet_Header.CurrencyName = os.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'"))
        _WorkSheet_Header.WorkHour = _OpenWorkSheet_SubcontractorPopUp.WorkHour
        _WorkSheet_Header.WorkDescription = _OpenWorkSheet_SubcontractorPopUp.WorkDescription
        _WorkSheet_Header.WorkUsedMaterialDescription = _OpenWorkSheet_SubcontractorPopUp.WorkUsedMaterialDescription
        _WorkSheet_Header.WorkDescriptionOther = _OpenWorkSheet_SubcontractorPopUp.WorkDescriptionOther
        _WorkSheet_Header.WorkTravelKm = _OpenWorkSheet_SubcontractorPopUp.WorkTravelKm
        _WorkSheet_Header.InvoiceState = _OpenWorkSheet_SubcontractorPopUp.InvoiceState
        ' This first commit stores the header before the report runs, because the report selects
        ' its row by the header's Oid (see FilterString below).
        os.CommitChanges()
        ' The report is the one linked to the header's WorkSheetType. If no ReportData is found,
        ' no PDF is made and the method just commits and closes the view.
        Dim _ReportData As ReportData = os.FindObject(Of ReportData)(CriteriaOperator.Parse("Oid=?", _WorkSheet_Header.WorkSheetType.ReportData.Oid), True)
        If _ReportData IsNot Nothing Then
            Dim _XafReport As XafReport = CType(_ReportData.LoadReport(os), XafReport)

            ' Only a parameter named "Workplace" is filled. Its value comes from the
            ' SubcontractorCustomers link between this subcontractor and the header's customer:
            ' the link's Workplace ShortName, or fixed placeholder text when that Workplace is
            ' empty.
            For Each prt As DevExpress.XtraReports.Parameters.Parameter In _XafReport.Parameters
                If prt.Name = "Workplace" Then
                    Dim _SubcontractorCustomers As SubcontractorCustomers = os.FindObject(Of SubcontractorCustomers)(CriteriaOperator.Parse("Subcontractor=? AND Customers=?", _Subcontractor, _WorkSheet_Header.Customers))
                    If _SubcontractorCustomers.Workplace Is Nothing Then
                        prt.Value = "Nincs megadva!"
                    Else
                        prt.Value = _SubcontractorCustomers.Workplace.ShortName
                    End If
                End If
            Next
            ' Limits the report to the single header just created, by matching its Oid as a quoted
            ' string.
            _XafReport.FilterString = "[Oid]='" & _WorkSheet_Header.Oid.ToString & "'"
            ' GetTempPath ends with a directory separator, so plain concatenation gives a valid
            ' path. For example, DocumentNumber "WS-12" yields "<temp>WS-12_Munkalap.pdf".
            ' FileMode.Create overwrites an earlier export with the same number.
            Dim _FileName As String = IO.Path.GetTempPath() + _WorkSheet_Header.DocumentNumber & "_Munkalap.pdf"
            Dim outFileStream As IO.FileStream = New IO.FileStream(_FileName, IO.FileMode.Create)
            _XafReport.ExportToPdf(outFileStream)
            outFileStream.Close()
            ' The PDF is read back from the temp file and stored as a new FileData in the header's
            ' session, which becomes WorkSheetFile_Original.
            Dim newReadFile As New IO.FileStream(_FileName, IO.FileMode.Open)
            _WorkSheet_Header.WorkSheetFile_Original = New FileData(os.Session)
            _WorkSheet_Header.WorkSheetFile_Original.LoadFromStream(_WorkSheet_Header.DocumentNumber & "_Munkalap.pdf", newReadFile)
            newReadFile.Close()
            ' This opens the file with its associated program on the machine running this code; where
            ' that machine has none (a web server), the save and close below still run.
            Try
                Process.Start(_FileName)
            Catch ex As System.ComponentModel.Win32Exception
            End Try
        End If
        ' The second commit saves the attached PDF. Closing the view afterwards leaves the list
        ' view once the work sheet is opened.
        os.CommitChanges()
        View.Close()

    End Sub
    ''' <summary>
    ''' Like the open popup, the close popup object is created blank in a fresh object space, so
    ''' cancelling discards it without touching the list.
    ''' </summary>
    Protected Overrides Sub aCloseWorkSheet_Subcontractor_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs)
        MyBase.aCloseWorkSheet_Subcontractor_CustomizePopupWindowParams(sender, e)
        Dim _ocur As XPObjectSpace = DirectCast(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _CloseWorkSheet_SubcontractorpopUp As CloseWorkSheet_SubcontractorpopUp = _ocur.CreateObject(Of CloseWorkSheet_SubcontractorpopUp)()
        e.View = Application.CreateDetailView(_ocur, "CloseWorkSheet_SubcontractorpopUp_DetailView", False, _CloseWorkSheet_SubcontractorpopUp)
    End Sub
    Protected Overrides Sub aCloseWorkSheet_Subcontractor_Execute(ByVal sender As Object, ByVal e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs)
        MyBase.aCloseWorkSheet_Subcontractor_Execute(sender, e)
        ' Any failure, including a missing work sheet file, skips CommitChanges. Changes made so
        ' far are rolled back instead of being saved.
        Try
            Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
            ' The popup object is brought into the list's object space, so its file data can be
            ' read and copied inside the same session as the header.
            Dim _CloseWorksheet_Subcontractor As CloseWorkSheet_SubcontractorpopUp = os.GetObject(Of CloseWorkSheet_SubcontractorpopUp)(TryCast(e.PopupWindow.View.SelectedObjects(0), CloseWorkSheet_SubcontractorpopUp))
            If _CloseWorksheet_Subcontractor.WorkSheetFile Is Nothing Then
                Throw New Exception("Lezáráshooz kötelezõ munkalapot csatolni!")
            End If

            ' The target is the first selected row of the list; only that one header is closed,
            ' even when several rows are selected.
            Dim _WorkSheet_Header As WorkSheet_Header = TryCast(View.SelectedObjects(0), WorkSheet_Header)
            _WorkSheet_Header.WorkSheetState = eWorkSheetState.eClosed
            _WorkSheet_Header.Description = _CloseWorksheet_Subcontractor.Description
            _WorkSheet_Header.DateClosed = _CloseWorksheet_Subcontractor.DateClosed
            'Munkalap fájl mentés
            Dim _FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetFileName(_CloseWorksheet_Subcontractor.WorkSheetFile.FileName))
            ' The uploaded file goes through a temp file named by its file name alone, because
            ' GetFileName strips any directory part. It is then loaded into a new FileData owned
            ' by the header's session instead of the popup's.
            Dim outFileStream As IO.FileStream = New IO.FileStream(_FileName, IO.FileMode.Create)
            _CloseWorksheet_Subcontractor.WorkSheetFile.SaveToStream(outFileStream)
            outFileStream.Close()
            Dim newReadFile As New IO.FileStream(_FileName, IO.FileMode.Open)
            _WorkSheet_Header.WorkSheetFile = New FileData(os.Session)
            _WorkSheet_Header.WorkSheetFile.LoadFromStream(_CloseWorksheet_Subcontractor.WorkSheetFile.FileName, newReadFile)
            _WorkSheet_Header.Save()
            newReadFile.Close()
            ' The invoice is optional. When present, it takes the same temp-file round trip and is
            ' attached as SubcontractorInvoice; otherwise the header keeps its current invoice
            ' value.
            If _CloseWorksheet_Subcontractor.SubcontractorInvoice IsNot Nothing Then
                ' kiszámlázás fájl mentés
                _FileName = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetFileName(_CloseWorksheet_Subcontractor.SubcontractorInvoice.FileName))
                outFileStream = New IO.FileStream(_FileName, IO.FileMode.Create)
                _CloseWorksheet_Subcontractor.SubcontractorInvoice.SaveToStream(outFileStream)
                outFileStream.Close()
                newReadFile = New IO.FileStream(_FileName, IO.FileMode.Open)

                _WorkSheet_Header.SubcontractorInvoice = New FileData(os.Session)
                _WorkSheet_Header.SubcontractorInvoice.LoadFromStream(_CloseWorksheet_Subcontractor.SubcontractorInvoice.FileName, newReadFile)
                _WorkSheet_Header.Save()
                newReadFile.Close()

            End If
            ' Nothing is stored until this single commit, so the closed state and both attachments
            ' are saved together.
            os.CommitChanges()


        Catch ex As Exception
            ' Rollback throws away every change made in the try block, and the user sees the
            ' exception text in a message box.
            View.ObjectSpace.Rollback()
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Of its parameters, only _WorkSheet_Header and xPCollection are read. Each
    ''' WorkSheetTypeExcelParam in xPCollection names a property (PropertiesInfo) and a target cell
    ''' (XLSCellAdress). A matched cell is locked, dropped from tab order, cleared and then filled,
    ''' so the user cannot edit the printed header values.
    ''' </summary>
    Private Sub SetDatatoFpSpread(ByVal _WorkSheet_Header As WorkSheet_Header, ByVal xPCollection As DevExpress.Xpo.XPCollection, ByVal _Subcontractor As Subcontractor, ByVal _Customers As Customers, ByVal _ocur As XPObjectSpace)
        Dim _Worksheet_Header_type As Type = GetType(WorkSheet_Header)
        Dim _SubcontractorCustomers_type As Type = GetType(SubcontractorCustomers)
        Dim _CustomersFrom_Type As Type = GetType(CustomersFrom)
        Dim _Worksheet_Header_propertyInfo As System.Reflection.PropertyInfo() = _Worksheet_Header_type.GetProperties()
        Dim _SubcontractorCustomers_propertyInfo As System.Reflection.PropertyInfo() = _SubcontractorCustomers_type.GetProperties()
        Dim _CustomersFrom_propertyInfo As System.Reflection.PropertyInfo() = _CustomersFrom_Type.GetProperties()
        ''WorkSheet Header
        For Each _WorkSheetTypeExcelParam As WorkSheetTypeExcelParam In xPCollection

            ' PropertiesInfo is first checked against WorkSheet_Header's property names, and only
            ' DocumentNumber, CustomersFrom and DateExecution are written. Exit For leaves the
            ' property loop after the first match and moves on to the next parameter.
            For Each x As System.Reflection.PropertyInfo In _Worksheet_Header_propertyInfo
                If _WorkSheetTypeExcelParam.PropertiesInfo = x.Name Then
                    Select Case x.Name
                        Case "DocumentNumber"
                            _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).Locked = True
                            _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).TabStop = False
                            _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).ResetText()
                            If _WorkSheet_Header.DocumentNumber IsNot Nothing Or _WorkSheet_Header.DocumentNumber <> "" Then
                                _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).Text = _WorkSheet_Header.DocumentNumber.ToString()
                            Else
                                _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).Text = ""
                            End If

                            Exit For
                        Case "CustomersFrom"
                            _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).Locked = True
                            _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).TabStop = False
                            _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).ResetText()
                            ' The header must have a CustomersFrom, since its FullName is read
                            ' without a null check.
                            _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).Text = _WorkSheet_Header.CustomersFrom.FullName.ToString()
                            Exit For
                        Case "DateExecution"
                            _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).Locked = True
                            _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).TabStop = False
                            _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).ResetText()
                            _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).Text = _WorkSheet_Header.DateExecution.ToString()
                            Exit For
                    End Select
                End If
            Next

        Next
        ' A second pass matches the same parameters against CustomersFrom's property names. Only
        ' Address1 is written, and it is taken from the header's CustomersFrom.
        For Each _WorkSheetTypeExcelParam As WorkSheetTypeExcelParam In xPCollection

            For Each x As System.Reflection.PropertyInfo In _CustomersFrom_propertyInfo
                If _WorkSheetTypeExcelParam.PropertiesInfo = x.Name Then
                    Select Case x.Name
                        Case "Address1"
                            _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).Locked = True
                            _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).TabStop = False
                            _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).ResetText()
                            _FpSpread.ActiveSheet.Cells(_WorkSheetTypeExcelParam.XLSCellAdress).Text = _WorkSheet_Header.CustomersFrom.Address1.ToString()
                            Exit For
                    End Select
                End If
            Next

        Next
    End Sub
    ''' <summary>
    ''' Copies the whole input into a MemoryStream and rewinds it. When the input can seek, the
    ''' output is allocated at the input's length in advance, so it needs no regrowth.
    ''' </summary>
    Public Function StreamToMemory(ByVal input As IO.Stream) As IO.MemoryStream
        Dim buffer(1023) As Byte  ' read in chunks of 1KB
        Dim bufferSize As Integer = 1024
        Dim output As IO.MemoryStream
        If input.CanSeek Then
            output = New IO.MemoryStream(CType(input.Length, Integer))

        Else
            output = New IO.MemoryStream()


        End If

        Do
            ' Read returns the number of bytes actually read. That count is what gets written, and
            ' it also becomes the request size for the next read. A count of 0 marks the end of
            ' the input.
            bufferSize = input.Read(buffer, 0, bufferSize)

            If bufferSize = 0 Then
                Exit Do
            End If

            output.Write(buffer, 0, bufferSize)

        Loop
        ' Rewinding lets the caller read the copy from its first byte without seeking.
        output.Position = 0
        Return output

    End Function
End Class
