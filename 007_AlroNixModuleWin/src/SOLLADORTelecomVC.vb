' Imports catalog and invoice files for one import header and turns them into proforma invoices,
' then finalizes, prints, bundles and exports them as PDFs. The item catalog file is read first
' into a fixed in-memory table that the invoice-file parser looks items up in. The invoice file
' becomes a flat list of import rows, marked "H" for an invoice header and "R" for an item row.
' The invoice action later replays these rows in RowIndex order. Each "H" starts an invoice, and
' each following "R" adds a row to it. Later actions work on the SOLLADORGeneratedInvoice links
' those invoices leave behind, and the PDF actions also keep temporary files in the system temp
' folder.
Imports DevExpress.ExpressApp.Win.Editors
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Reports
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.BaseImpl
Imports System.IO
Imports AlroNix.[Module]
Imports System.Globalization
Imports DevExpress.ExpressApp.Editors
Imports DevExpress.Persistent.Validation
Imports DevExpress.Xpo
Imports Gnostice.PDFOne
Imports DevExpress.ExpressApp.Utils

Partial Public Class SOLLADORTelecomVC
    Inherits ViewController

    ''' <summary>
    ''' One catalog item from the items file: its code, names and units in two languages, and the
    ''' VAT short name mapped from the file's VAT code.
    ''' </summary>
    Private Structure tItems
        Dim Name As String
        Dim FullName As String
        Dim Unit As String
        Dim VAT As String
        Dim FullName_English As String
        Dim Unit_English As String
    End Structure

    ''' <summary>
    ''' Shared by every long-running action here. Each action calls Initwork, then DoWork once per
    ''' processed object, then FinalWork.
    ''' </summary>
    Dim _WaitFormClass As New WaitFormClass
    ''' <summary>
    ''' Highest index of the item table. A VB array declared with upper bound 100 has 101 slots,
    ''' from 0 to 100.
    ''' </summary>
    Dim _ItemNumber As Integer = 100
    ''' <summary>
    ''' Filled by Import_Items and read by GetItembyName. It is a field, so its contents stay
    ''' between imports until Import_Items clears them again.
    ''' </summary>
    Dim _aItems(_ItemNumber) As tItems
    ''' <summary>
    ''' InitializeComponent has to run first because it creates the components container that
    ''' RegisterActions reads.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

    ''' <summary>
    ''' Lets a container own the controller. The parameterless constructor still runs first, so the
    ''' actions are registered either way.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Hides the standard object-editing commands in the read-only import and invoice lists. Each
    ''' one is switched off under the empty-string key, and OnDeactivated sets that same key back to
    ''' True.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        MyBase.OnActivated()


        ' Import rows can only be made by the import action, so delete, link, clone, new and open
        ' are all disabled here.
        If Me.View.Id = "SOLLADORImportHeader_SOLLADORImportRows_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).Active.SetItemValue("", False)
        End If

        ' Generated invoice links are rebuilt only by the invoice action, so editing and opening
        ' them by hand is blocked too.
        If Me.View.Id = "SOLLADORImportHeader_SOLLADORGeneratedInvoice_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).Active.SetItemValue("", False)
        End If

        ' The handler is attached on each activation and removed on deactivation, so it never runs
        ' twice for the popup.
        If View.Id = "SOLLADORInvoicePopup_DetailView" Then
            AddHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
        End If

        ' Delete stays enabled for attached document files, unlike the other two lists. Creating,
        ' linking, cloning and opening are still blocked.
        If View.Id = "SOLLADORGeneratedInvoice_DocumentFile_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).Active.SetItemValue("", False)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors OnActivated view by view. A view left out here would keep the controllers disabled
    ''' for the rest of the frame's life.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()
        If Me.View.Id = "SOLLADORImportHeader_SOLLADORImportRows_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).Active.SetItemValue("", True)
        End If

        If Me.View.Id = "SOLLADORImportHeader_SOLLADORGeneratedInvoice_ListView" Then
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.DeleteObjectsViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).Active.SetItemValue("", True)
        End If

        If View.Id = "SOLLADORInvoicePopup_DetailView" Then
            RemoveHandler Frame.GetController(Of DialogController).AcceptAction.Executing, AddressOf AcceptAction_Executing
        End If
    End Sub

    ''' <summary>
    ''' Runs before the popup's Accept proceeds. ValidateAll throws when a Save-context rule fails,
    ''' and that exception stops the accept, so the invoice action never sees an invalid popup
    ''' object.
    ''' </summary>
    Private Sub AcceptAction_Executing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Validator.RuleSet.ValidateAll(View.ObjectSpace, View.SelectedObjects, DefaultContexts.Save)
    End Sub

    ''' <summary>
    ''' Parses the semicolon-separated items file into _aItems, one entry per line that has more
    ''' than one field. For every entry, it checks that the mapped VAT short name exists in the
    ''' database.
    ''' </summary>
    Private Sub Import_Items(openString As FileData)
        Dim osXPO As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim milStream As New MemoryStream()
        Dim sr As StreamReader
        Dim s As String
        Dim u As Array
        Dim st As Integer
        Dim _VAT As VAT

        ' Clears every name slot, so items left from an earlier import cannot match a lookup.
        For i As Integer = 0 To _ItemNumber
            _aItems(i).Name = ""
        Next

        ' The file content is copied into memory and rewound before reading. It is decoded with
        ' the system default ANSI code page.
        openString.SaveToStream(milStream)
        milStream.Position = 0
        sr = New IO.StreamReader(milStream, System.Text.Encoding.Default)
        st = 0

        While sr.Peek <> -1
            s = sr.ReadLine
            u = s.Split(";")
            ' The handler is set on each pass, and it catches any failure in the field reads
            ' below. A line with fewer than 61 fields fails at u(60). More than 101 item lines
            ' fail at _aItems(101). Both raise error 9.
            On Error GoTo HibaVan
            If u.Length > 1 Then
                _aItems(st).Name = u(0)
                _aItems(st).FullName = u(4)
                _aItems(st).FullName_English = u(60)
                _aItems(st).Unit = u(8)
                _aItems(st).Unit_English = u(59)
                ' Only four file codes are known. Any other code leaves VAT empty, and the
                ' FindObject below must then find a VAT whose ShortName is empty, or the import
                ' stops.
                Select Case u(13)
                    Case "W27"
                        _aItems(st).VAT = "27 %"
                    Case "W25"
                        _aItems(st).VAT = "25 %"
                    Case "W0N"
                        _aItems(st).VAT = "EU 0"
                    Case "W00"
                        _aItems(st).VAT = "0 % Export"
                    Case Else
                        _aItems(st).VAT = ""
                End Select

                ' Every item's VAT must already exist, so the invoice action can later find it by
                ' the same ShortName.
                _VAT = osXPO.FindObject(Of VAT)(CriteriaOperator.Parse("ShortName=?", _aItems(st).VAT))
                If _VAT Is Nothing Then
                    Throw New UserFriendlyException("A keresett ÁFA kód nem található, esetleg nem a várt formátumban található az üzleti törzsben.")
                End If
                ' Only lines with at least two fields advance the slot counter. Blank or
                ' single-field lines are skipped without using a slot.
                st += 1
            End If
        End While
' A normal end of the loop also falls through to here. Err.Number is 0 in that case and
' Err.GetException() is Nothing, so none of the three checks throws.
HibaVan:
        ' The check of the VAT code above throws inside this handler's reach: it is thrown on.
        If TypeOf Err.GetException() Is UserFriendlyException Then Throw Err.GetException()
        ' Error 9 is the index-out-of-range case described above. It is shown as a generic message
        ' asking the user to check the input files.
        If Err.Number = 9 Then Throw New UserFriendlyException("Hiba történt. Kérem ellenõrizze a bemeneti fájlokat.")
        If Err.Number <> 0 Then Throw Err.GetException()
    End Sub

    ''' <summary>
    ''' Linear search over all 101 slots that returns the index of the first matching name, or -1
    ''' when nothing matches. A -1 used as an index in the caller raises error 9.
    ''' </summary>
    Private Function GetItembyName(vName As String) As Long
        Dim _return As Long = -1
        For i = 0 To _ItemNumber
            If _aItems(i).Name = vName Then Return (i)
        Next
        Return (_return)
    End Function

    ''' <summary>
    ''' Rebuilds the header's import rows from its invoice file. The header must be the first
    ''' selected object. The work happens in a separate UnitOfWork, which is committed once at the
    ''' end.
    ''' </summary>
    Private Sub aSOLLADORTelecomImports_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aSOLLADORTelecomImports.Execute
        Dim osXPO As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' A UnitOfWork on the same data layer keeps the many new rows apart from the view's object
        ' space. The view only sees them after the refresh at the end.
        Dim _tempUnitOfWork As New DevExpress.Xpo.UnitOfWork(osXPO.Session.DataLayer)
        Dim _importRowss As SOLLADORImportRows = Nothing
        Dim _importHeader As SOLLADORImportHeader = TryCast(View.SelectedObjects(0), SOLLADORImportHeader)

        ' The header is committed first, so the new UnitOfWork can load it by key from the
        ' database.
        _importHeader.Save()
        View.ObjectSpace.CommitChanges()
        Dim _importHeaderSaved As SOLLADORImportHeader = _tempUnitOfWork.GetObjectByKey(Of SOLLADORImportHeader)(_importHeader.Oid)
        Dim milStream As New MemoryStream()
        Dim sr As StreamReader
        Dim collCriteria As New XPCollection(Of SOLLADORImportRows)(_tempUnitOfWork, CriteriaOperator.Parse("SOLLADORImportHeader.Oid=?", _importHeaderSaved.Oid))
        Dim s As String
        Dim u As Array
        Dim _lastAmount As Double = 0
        ' Amount from the previous header line. _lastAmount is only changed in the header branch,
        ' and _OldAmount is set equal to it there. So after the first line, a new header starts
        ' only on a line whose first field is "0".
        Dim _OldAmount As Double = 0
        Dim _RowIndex As Int64 = 1
        Dim _TransactionId As New Guid
        Dim _Datum As Date
        ' Fixed code written into Col01 of every item row. The invoice action later looks it up as
        ' a customs tariff number.
        Dim _lastDeliveryCode As String = "SZJ 64.20.18"

        ' The catalog must be loaded before the invoice file is parsed, because item rows get
        ' their names, units and VAT from it.
        Import_Items(_importHeaderSaved.FileItems)

        ' Removes the header's existing rows, so running the import again replaces them rather
        ' than adding to them. The delete is committed together with the new rows.
        _tempUnitOfWork.Delete(collCriteria)

        _importHeaderSaved.FileInvoices.SaveToStream(milStream)
        milStream.Position = 0
        sr = New IO.StreamReader(milStream, System.Text.Encoding.Default)

        While sr.Peek <> -1
            s = sr.ReadLine()
            u = s.Split(";")
            If u.Length > 1 Then
                ' A header line makes an "H" row. Its columns are later read back by the invoice
                ' action: Col01 is the customer number, Col02 is currency;period, Col03 is the
                ' rate, and Col04 to Col06 are dates.
                If (_lastAmount <> _OldAmount) Or u(0) = "0" Then
                    _importRowss = New SOLLADORImportRows(_tempUnitOfWork)
                    _importRowss.SOLLADORImportHeader = _importHeaderSaved
                    _importRowss.RowIndex = _RowIndex
                    _RowIndex += 1
                    _TransactionId = Guid.NewGuid
                    ' The date comes from the database server's clock, formatted as text and
                    ' converted back to a Date, so the time of day is dropped.
                    _Datum = Format(GeneralFunction.GetSQLTime(osXPO.Session), "yyyy-MM-dd")

                    ' Amounts under 200000 are shifted up by 200000. For example, "1234" becomes
                    ' 201234 and "250000" stays as it is. If parsing fails, TryParse sets the
                    ' value to 0, and 0 becomes 200000.
                    If Double.TryParse(u(2), _lastAmount) Then
                        If _lastAmount < 200000 Then
                            _lastAmount = 200000 + _lastAmount
                        End If
                    End If

                    _importRowss.Col01 = _lastAmount
                    ' The first three characters of u(16) are later used as the currency short
                    ' name, and the text after the separator is used as the invoice period. This
                    ' only works if u(16) is exactly three characters long.
                    _importRowss.Col02 = u(16) & ";" & u(3)
                    ' Dots become commas because the invoice action splits the rate on "," into
                    ' whole and fractional parts.
                    _importRowss.Col03 = Replace(u(17), ".", ",")
                    _importRowss.Col04 = _Datum
                    ' Execution and payment dates are both the header date plus u(18) days. For
                    ' example, a value of 8 gives a due date 8 days after the creation date.
                    _importRowss.Col05 = _Datum.AddDays(Convert.ToInt16(u(18)))
                    _importRowss.Col06 = _Datum.AddDays(Convert.ToInt16(u(18)))

                    _importRowss.Col07 = _TransactionId.ToString
                    _importRowss.Col08 = "H"
                    ' Setting _OldAmount equal to _lastAmount here stops the next line from
                    ' opening another header unless it starts with "0".
                    _OldAmount = _lastAmount
                    _importRowss.Save()
                End If

                ' Each item spans two file lines. An odd first field (1, 3, …) starts a new import
                ' row, and the even line after it completes and saves that row.
                If u(0) <> "0" Then
                    If (Convert.ToInt16(u(0)) Mod 2 = 1) Then
                        _importRowss = New SOLLADORImportRows(_tempUnitOfWork)
                        _importRowss.SOLLADORImportHeader = _importHeaderSaved
                        _importRowss.RowIndex = _RowIndex
                        _RowIndex += 1
                        _importRowss.Col01 = _lastDeliveryCode
                        ' A line break joins the local and English names. An unknown item code
                        ' gives index -1 here and stops the action.
                        _importRowss.Col02 = _aItems(GetItembyName(u(29))).FullName & " " + vbCrLf & _aItems(GetItembyName(u(29))).FullName_English
                        ' The quantity is parsed straight into Col03. If parsing fails, Col03
                        ' becomes 0.
                        Double.TryParse(u(32), _importRowss.Col03)
                        _importRowss.Col04 = _aItems(GetItembyName(u(29))).Unit & "/" & _aItems(GetItembyName(u(29))).Unit_English
                        _importRowss.Col05 = Replace(u(36), ".", ",")
                        _importRowss.Col06 = _aItems(GetItembyName(u(29))).VAT
                    Else
                        ' The even line appends its u(39) text to the description from the odd
                        ' line. It then marks the row "R", ties it to the current header's
                        ' transaction id and saves it. An odd line that has no even line after it
                        ' is never saved.
                        _importRowss.Col02 = _importRowss.Col02 & " " & vbCrLf + u(39)
                        _importRowss.Col07 = _TransactionId.ToString
                        _importRowss.Col08 = "R"
                        _importRowss.Save()
                    End If
                End If
            End If
        End While
        ' Only this commit writes the deletions and new rows. Any exception before it leaves the
        ' database unchanged.
        _importHeaderSaved.Save()
        _tempUnitOfWork.CommitChanges()
        ' Looks up the nested rows list in the header detail view and sorts it by RowIndex, so the
        ' rows show in file order. A view without that item or without a grid editor throws here.
        Dim listPropertyEditor As ListPropertyEditor = CType(TryCast(View, DetailView).FindItem("SOLLADORImportRows"), ListPropertyEditor)
        Dim ListView As DevExpress.ExpressApp.ListView = listPropertyEditor.ListView
        Dim gridListEditor As GridListEditor = TryCast(ListView.Editor, GridListEditor)
        Dim Simplecc As ColumnWrapper = gridListEditor.FindColumn("RowIndex")
        Simplecc.SortIndex = 0
        Simplecc.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
        gridListEditor.GridView.BestFitColumns()
        ' Refreshing reloads the view's object space, so it picks up the rows committed by the
        ' separate UnitOfWork.
        Frame.GetController(Of RefreshController).RefreshAction.DoExecute()
    End Sub

    ''' <summary>
    ''' Commits the header, then builds the invoice popup in a fresh object space. Cancelling the
    ''' popup therefore discards only the popup object, not the header.
    ''' </summary>
    Private Sub aSOLLADORCreateInvoice_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aSOLLADORCreateInvoice.CustomizePopupWindowParams
        Dim _tempXpObjectSpace0 As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _importHeader As SOLLADORImportHeader = TryCast(View.SelectedObjects(0), SOLLADORImportHeader)
        _importHeader.Save()
        _tempXpObjectSpace0.CommitChanges()

        Dim _tempXpObjectSpace As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)
        Dim _importkey As SOLLADORImportHeader = _tempXpObjectSpace.GetObjectByKey(Of SOLLADORImportHeader)((TryCast(View.SelectedObjects(0), SOLLADORImportHeader)).Oid)
        Dim _InvoicePopup As SOLLADORInvoicePopup = New SOLLADORInvoicePopup(_tempXpObjectSpace.Session)
        ' The issuer comes from the header, so the popup starts with the same issuing customer.
        _InvoicePopup.CustomersFrom = _importkey.CustomersFrom
        e.View = Application.CreateDetailView(_tempXpObjectSpace, _InvoicePopup, False)
    End Sub
    ''' <summary>
    ''' Rebuilds the proforma invoices from the import rows in RowIndex order. Each "H" row creates
    ''' an invoice and a SOLLADORGeneratedInvoice link, and each "R" row adds a row to the invoice
    ''' opened last.
    ''' </summary>
    Private Sub aSOLLADORCreateInvoice_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aSOLLADORCreateInvoice.Execute
        Dim osXPO As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _importHeader As SOLLADORImportHeader = TryCast(View.SelectedObjects(0), SOLLADORImportHeader)
        Dim _InvoicePopup As SOLLADORInvoicePopup = TryCast(e.PopupWindow.View.SelectedObjects(0), SOLLADORInvoicePopup)

        Dim _actualGenIvoice As SOLLADORGeneratedInvoice
        Dim _typeIvoice As SOLLADORTelecomInvoiceType = Nothing
        Dim _newInvoice As InvoiceHeader = Nothing
        Dim _newInvoiceRow As InvoiceRows
        Dim _newImportRow As SOLLADORImportRows
        Dim _Partner As Customers
        Dim _RowIndex As Int16 = 0
        Dim _lastInvoiceRowService As String = ""
        Dim _NumGenerator As NumberGenerator
        Dim _newCustomTariff As CustomsTariffs
        Dim _newUnit As Units

        ' Regenerating is allowed only while every linked invoice is still a proforma. The first
        ' final invoice found stops the action before anything is committed.
        For Each _actualGenIvoice In _importHeader.SOLLADORGeneratedInvoice
            If _actualGenIvoice.InvoiceHeader.IsProforma Then
                osXPO.Delete(_actualGenIvoice.InvoiceHeader.InvoiceRows)
                osXPO.Delete(_actualGenIvoice.InvoiceHeader)
            Else
                Throw New UserFriendlyException("Csak proforma számlák generálhatóak újra.")
            End If
        Next

        ' The link objects are deleted after the invoices, so the header is left with no generated
        ' invoices before the rebuild.
        osXPO.Delete(_importHeader.SOLLADORGeneratedInvoice)

        ' The loop depends on this order. An "R" row attaches to whichever invoice the most recent
        ' "H" row created.
        _importHeader.SOLLADORImportRows.Sorting.Add(New DevExpress.Xpo.SortProperty("RowIndex", DevExpress.Xpo.DB.SortingDirection.Ascending))

        _WaitFormClass.Initwork(1, 1, _importHeader.SOLLADORImportRows.Count)
        For Each _newImportRow In _importHeader.SOLLADORImportRows
            _WaitFormClass.DoWork()


            ' Header row: the customer is found by number from Col01. The invoice type is found by
            ' the currency code in the first three characters of Col02.
            If _newImportRow.Col08 = "H" Then
                _Partner = osXPO.FindObject(Of Customers)(CriteriaOperator.Parse("CustomerNumber=?", _newImportRow.Col01))
                _lastInvoiceRowService = _newImportRow.Col02.Substring(4)
                ' From this point on, a null reference (error 91) or a type mismatch (error 13)
                ' skips the failing statement and continues. For example, a missing customer
                ' leaves the saved customer fields empty instead of stopping the run.
                On Error GoTo CurrencyNameError
                _typeIvoice = osXPO.FindObject(Of SOLLADORTelecomInvoiceType)(CriteriaOperator.Parse("CurrencyName.ShortName=?", _newImportRow.Col02.Substring(0, 3)))
                _newInvoice = osXPO.CreateObject(Of InvoiceHeader)()
                _newInvoice.IsProforma = True
                _newInvoice.IsEditable = False
                _newInvoice.CustomersFrom = _importHeader.CustomersFrom
                ' The invoice type supplies the invoice type, the payment option, the bank and the
                ' controlling code. If no type matches the currency, these steps hit error 91 and
                ' are skipped.
                _newInvoice.InvoiceType = _typeIvoice.InvoiceType
                ' --- proforma számlaszám generálása
                If _newInvoice.InvoiceType.NumberGeneratorProforma IsNot Nothing Then
                    ' A proforma number is drawn only when the invoice type has a proforma number
                    ' generator.
                    _NumGenerator = _newInvoice.InvoiceType.NumberGeneratorProforma
                    _newInvoice.DocumentNumberProforma = _NumGenerator.GetNewNumber(_NumGenerator, "", "")
                End If
                ' --- proforma számlaszám generálása 

                _newInvoice.Customers = _Partner
                ' Col04 to Col06 were written by the import action, so they parse back as the
                ' creation, execution and payment dates.
                _newInvoice.DateCreated = CDate(_newImportRow.Col04)
                _newInvoice.DateExecution = CDate(_newImportRow.Col05)
                _newInvoice.DatePayment = CDate(_newImportRow.Col06)
                _newInvoice.Description = _InvoicePopup.Description
                _newInvoice.CurrencyName = osXPO.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", _newImportRow.Col02.Substring(0, 3)))
                _newInvoice.InvoicePeriod = _newImportRow.Col02.Substring(4)
                Dim nfi As System.Globalization.NumberFormatInfo = New System.Globalization.NumberFormatInfo()
                Dim dblSeparator As String = nfi.NumberDecimalSeparator
                Dim _ARate As String() = Split(_newImportRow.Col03, ",")
                ' Rebuilds the rate from the comma-split text. For example, "312,45" gives 312 +
                ' 45 / 10^2 = 312.45. A rate with no comma fails at _ARate(1) and ends the action
                ' with a message.
                _newInvoice.CurrencyRate = _ARate(0) + _ARate(1) / (10 ^ _ARate(1).Length)
                _newInvoice.PaymentOption = _typeIvoice.PaymentOption
                _newInvoice.BankInformation = _typeIvoice.BankInformation

                ' Customer and issuer details are copied onto the invoice, so the invoice keeps
                ' its own copy of them.
                _newInvoice.Saved_Customers_Name = _Partner.FullName.ToString
                _newInvoice.Saved_Customers_Address_Country = _Partner.Address1.Country.ToString
                _newInvoice.Saved_Customers_Address_ZipPostal = _Partner.Address1.ZipPostal.ToString
                _newInvoice.Saved_Customers_Address_Street = _Partner.Address1.Street.ToString
                _newInvoice.Saved_Customers_Address_City = _Partner.Address1.City.ToString
                _newInvoice.Saved_Customers_Address_StateProvince = _Partner.Address1.StateProvince.ToString
                _newInvoice.Saved_Customers_VATNumber = _Partner.VATNumber.ToString
                _newInvoice.Saved_Customers_VATNumberEU = _Partner.VATNumberEU.ToString

                _newInvoice.Saved_CustomersFrom_Name = _importHeader.CustomersFrom.FullName.ToString
                _newInvoice.Saved_CustomersFrom_Address_Country = _importHeader.CustomersFrom.Address1.Country.ToString
                _newInvoice.Saved_CustomersFrom_Address_ZipPostal = _importHeader.CustomersFrom.Address1.ZipPostal.ToString
                _newInvoice.Saved_CustomersFrom_Address_Street = _importHeader.CustomersFrom.Address1.Street.ToString
                _newInvoice.Saved_CustomersFrom_Address_City = _importHeader.CustomersFrom.Address1.City.ToString
                _newInvoice.Saved_CustomersFrom_Address_StateProvince = _importHeader.CustomersFrom.Address1.StateProvince.ToString
                _newInvoice.Saved_CustomersFrom_VATNumber = _importHeader.CustomersFrom.VATNumber.ToString
                _newInvoice.Saved_CustomersFrom_VATNumberEU = _importHeader.CustomersFrom.VATNumberEU.ToString

                ' The issuer's bank details come from the invoice type's bank, not from the issuer
                ' record.
                _newInvoice.Saved_CustomersFrom_Bank_ShortName = _typeIvoice.BankInformation.FullBankAccount.ToString
                _newInvoice.Saved_CustomersFrom_Bank_IBAN = _typeIvoice.BankInformation.IBAN.ToString
                _newInvoice.Saved_CustomersFrom_Bank_SWIFT = _typeIvoice.BankInformation.SWIFT.ToString
                _newInvoice.Saved_CustomersFrom_Bank_AccountNumber = _typeIvoice.BankInformation.AccountNumber.ToString


                ' Links the new invoice to the import header, so the next run can find and replace
                ' it, and the finalize, print and export actions can work on it.
                _actualGenIvoice = osXPO.CreateObject(Of SOLLADORGeneratedInvoice)()
                _actualGenIvoice.SOLLADORImportHeader = _importHeader
                _actualGenIvoice.InvoiceHeader = _newInvoice
                ' Row numbering starts again at 0 for each new invoice.
                _RowIndex = 0
            End If

            ' Item row: it is added to the invoice opened by the last "H" row, with the VAT found
            ' by the short name the catalog import checked earlier.
            If _newImportRow.Col08 = "R" Then
                _newInvoiceRow = osXPO.CreateObject(Of InvoiceRows)
                _newInvoiceRow.InvoiceHeader = _newInvoice
                _newInvoiceRow.Controlling = _typeIvoice.Controlling
                _newInvoiceRow.InvoiceRowtype = eInvoiceRowType.normal
                _newInvoiceRow.VAT = osXPO.FindObject(Of VAT)(CriteriaOperator.Parse("ShortName=?", _newImportRow.Col06))
                _newInvoiceRow.ShortName = _newImportRow.Col02
                _newInvoiceRow.Description = _lastInvoiceRowService

                ' Tariffs and units that are not found are created, so any code in the file ends
                ' up with a matching record.
                _newCustomTariff = osXPO.FindObject(Of CustomsTariffs)(CriteriaOperator.Parse("CustomsTariffNumber=?", _newImportRow.Col01))
                If _newCustomTariff Is Nothing Then
                    _newCustomTariff = osXPO.CreateObject(Of CustomsTariffs)
                    _newCustomTariff.CustomsTariffNumber = _newImportRow.Col01
                End If
                _newInvoiceRow.CustomsTariffs = _newCustomTariff

                ' Col04 holds "unit/englishUnit". The first two characters become the unit short
                ' name, and up to four characters after the slash become the English name. For
                ' example, "PC/PCS" gives "PC" and "PCS".
                _newUnit = osXPO.FindObject(Of Units)(CriteriaOperator.Parse("ShortName=?", _newImportRow.Col04.Substring(0, 2)))
                If _newUnit Is Nothing Then
                    _newUnit = osXPO.CreateObject(Of Units)
                    _newUnit.ShortName = _newImportRow.Col04.Substring(0, 2)
                    _newUnit.ShortName_Gb = _newImportRow.Col04.Substring(3, Math.Min(4, _newImportRow.Col04.Length - 3))
                End If

                _newInvoiceRow.Units = _newUnit
                _newInvoiceRow.QTT = CDbl(_newImportRow.Col03)

                ' HUF prices are stored as they are. For other currencies, the price is multiplied
                ' by the invoice rate. For example, 10 at a rate of 312.45 gives 3124.5 in HUF,
                ' and the foreign price stays 10.
                If _newInvoice.CurrencyName.ShortName = "HUF" Then
                    _newInvoiceRow.ListPriceHUF = _newImportRow.Col05
                Else
                    _newInvoiceRow.ListPriceHUF = _newImportRow.Col05 * _newInvoice.CurrencyRate
                    _newInvoiceRow.ListPriceDEV = _newImportRow.Col05
                End If


                _newInvoiceRow.RowIndex = _RowIndex
                _RowIndex += 1
                ' The row is committed before the invoice totals are recalculated. After that,
                ' each import row ends with its own commit, so the database is updated row by row.
                osXPO.CommitChanges()
                _newInvoice.RecalculateInvoice(_newInvoice, osXPO)
            End If
            osXPO.CommitChanges()
        Next
        osXPO.CommitChanges()
        _WaitFormClass.FinalWork()
        Exit Sub
' Errors 91 and 13 resume at the statement after the one that failed. Every other error closes the
' wait form and is rethrown as a user message with the original description.
CurrencyNameError:
        If Err.Number = 91 Then Resume Next
        If Err.Number = 13 Then Resume Next
        If Err.Number = 5 Then
            _WaitFormClass.FinalWork()
            Throw New UserFriendlyException(Err.Description)
        End If
        _WaitFormClass.FinalWork()
        Throw New UserFriendlyException(Err.Description)
    End Sub

    ''' <summary>
    ''' Finalizes every proforma linked to the header that is the master of this nested list. Each
    ''' invoice's payment date is saved before FinalizeInvoice and put back afterwards, so the
    ''' imported due date is kept.
    ''' </summary>
    Private Sub aFinalizeInvoices_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aFinalizeInvoices.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _actualGenIvoice As SOLLADORGeneratedInvoice
        Dim _finalizeIvoice As New InvoiceVC
        ' The list is a nested collection of the header, so the header is read from the collection
        ' source's master object.
        Dim importHeader As SOLLADORImportHeader = CType(TryCast(TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource, PropertyCollectionSource).MasterObject, SOLLADORImportHeader)
        Dim _currentizeOfInvoice As Date
        _WaitFormClass.Initwork(1, 1, importHeader.SOLLADORGeneratedInvoice.Count)
        For Each _actualGenIvoice In importHeader.SOLLADORGeneratedInvoice
            _WaitFormClass.DoWork()
            _currentizeOfInvoice = _actualGenIvoice.InvoiceHeader.DatePayment
            _finalizeIvoice.FinalizeInvoice(_actualGenIvoice.InvoiceHeader, View, os)
            _actualGenIvoice.InvoiceHeader.DatePayment = _currentizeOfInvoice
            _actualGenIvoice.InvoiceHeader.Save()
        Next
        os.CommitChanges()
        View.Refresh()
        _WaitFormClass.FinalWork()
    End Sub

    ''' <summary>
    ''' Shows all of the header's generated invoices in one report preview. The report is the one
    ''' configured on the invoice type that matches the first invoice's currency.
    ''' </summary>
    Private Sub aPrintInvoices_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aPrintInvoices.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _actualGenIvoice As SOLLADORGeneratedInvoice
        Dim _finalizeIvoice As New InvoiceVC
        Dim importHeader As SOLLADORImportHeader = CType(TryCast(TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource, PropertyCollectionSource).MasterObject, SOLLADORImportHeader)


        Dim Currency As SOLLADORTelecomInvoiceType
        Dim _reportParameters As ReportData
        Dim _invoiceList As New List(Of InvoiceHeader)
        Dim _invoiceFilter As InOperator

        If importHeader.SOLLADORGeneratedInvoice.Count > 0 Then
            ' Only the first invoice's currency is used, so every invoice in the preview uses that
            ' type's report.
            Currency = os.FindObject(Of SOLLADORTelecomInvoiceType)(CriteriaOperator.Parse("CurrencyName=?", importHeader.SOLLADORGeneratedInvoice(0).InvoiceHeader.CurrencyName))
            _reportParameters = Currency.ReportData
            For Each _actualGenIvoice In importHeader.SOLLADORGeneratedInvoice
                _invoiceList.Add(_actualGenIvoice.InvoiceHeader)
            Next
            ' The filter limits the report to exactly the invoices collected here.
            _invoiceFilter = New InOperator("InvoiceHeader", _invoiceList)
            ' If the type has no report set, nothing is shown.
            If _reportParameters IsNot Nothing Then
                Frame.GetController(Of ReportServiceController).ShowPreview(_reportParameters, _invoiceFilter, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' For each generated invoice, makes the original PDF, attaches the invoice's document files to
    ''' it, and stores the result on the link object. It then prints a copy, and the copy's output
    ''' file is deleted.
    ''' </summary>
    Private Sub aPrinttoPdfInvoices_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aPrinttoPdfInvoices.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _actualGenIvoice As SOLLADORGeneratedInvoice
        Dim importHeader As SOLLADORImportHeader = CType(TryCast(TryCast(View, DevExpress.ExpressApp.ListView).CollectionSource, PropertyCollectionSource).MasterObject, SOLLADORImportHeader)
        Dim _actualInvoice As InvoiceHeader
        Dim _pdfA As String
        Dim _fileName As String
        Dim _fnAttachm As String
        Dim _File As FileStream
        Dim _Str As StreamReader
        Dim _cT As SOLLADORTelecomInvoiceType
        Dim fStream As FileStream
        Dim _actualDocument As SOLLADORGeneratedInvoiceDocuments
        Dim _fa As PDFFileAttachmentAnnot
        Dim attachments As New Microsoft.VisualBasic.Collection()
        Dim doc As New PDFDocument("YOUR-PDFONE-LICENSE-KEY")

        ' There is one progress step per generated invoice. All invoices are handled in order with
        ' a single PDFDocument instance.
        _WaitFormClass.Initwork(1, 1, importHeader.SOLLADORGeneratedInvoice.Count)


        For Each _actualGenIvoice In importHeader.SOLLADORGeneratedInvoice
            _WaitFormClass.DoWork()
            _pdfA = Nothing
            If _actualGenIvoice IsNot Nothing Then
                _actualInvoice = _actualGenIvoice.InvoiceHeader
                ' An original is generated only on the first print, when no original PDF is stored
                ' yet. PrintCopy is set to 1 before generation, and GeneratePDFs returns the path
                ' of the file it produced.
                If _actualInvoice.PrintCopy = 0 Then
                    If _actualInvoice.PDF_Original Is Nothing Then
                        _actualInvoice.PrintCopy = 1
                        _cT = os.FindObject(Of SOLLADORTelecomInvoiceType)(CriteriaOperator.Parse("CurrencyName.Oid=?", _actualInvoice.CurrencyName.Oid))
                        _pdfA = _actualInvoice.GeneratePDFs(os, _actualInvoice, False, _cT.ReportData)
                    End If
                End If
                If _pdfA Is Nothing Then ' ha még elõzõleg nem készült ilyen
                    ' Otherwise, the stored original is written to a fixed temp file name, and
                    ' that file is loaded in its place.
                    _pdfA = Path.GetTempPath() & "ORIGINAL.pdf"
                    fStream = New FileStream(_pdfA, FileMode.Create)
                    _actualInvoice.PDF_Original.SaveToStream(fStream)
                    fStream.Close()
                End If
                ' Each document file is copied to the temp folder under its own file name and
                ' embedded as a paperclip attachment annotation.
                doc.Load(_pdfA)
                For Each _actualDocument In _actualGenIvoice.DocumentFile
                    _fnAttachm = Path.GetTempPath() & _actualDocument.File.FileName
                    fStream = New FileStream(_fnAttachm, FileMode.Create)
                    _actualDocument.File.SaveToStream(fStream)
                    fStream.Close()
                    _fa = New PDFFileAttachmentAnnot(_fnAttachm, False, False, PDFFileAttachmentIcon.Paperclip)
                    doc.AddAnnot(_fa)
                    attachments.Add(_fnAttachm)
                Next

                If _actualInvoice.Customers IsNot Nothing Then
                    ' The file name is the customer number, then the document number with "/"
                    ' replaced by "_", then year, month and day without padding. For example,
                    ' month 3 and day 5 give "35" after the year.
                    _fileName = _actualInvoice.Customers.CustomerNumber.ToString & "_" & Replace(_actualInvoice.DocumentNumber, "/", "_") & "_" & _actualInvoice.DateCreated.Year.ToString & _actualInvoice.DateCreated.Month.ToString & _actualInvoice.DateCreated.Day.ToString & ".pdf"
                Else
                    _fileName = "Noname_" & Replace(_actualInvoice.DocumentNumber, "/", "_") & "_" & _actualInvoice.DateCreated.Year.ToString & _actualInvoice.DateCreated.Month.ToString & _actualInvoice.DateCreated.Day.ToString & ".pdf"
                End If
                Dim completePath As String = Path.GetTempPath() & _fileName
                doc.Save(completePath)
                doc.Close()

                ' The list of attachment paths is never cleared, so later invoices also try to
                ' delete earlier invoices' temp files. File.Delete does nothing for a file that is
                ' already gone.
                For Each item As String In attachments
                    System.IO.File.Delete(item)
                Next
                ' The saved PDF is read back into a new FileData on the link object, and the temp
                ' file is then deleted.
                _File = New FileStream(completePath, FileMode.Open, FileAccess.Read)
                _Str = New StreamReader(_File)
                _File.Seek(0, SeekOrigin.Begin)
                _actualGenIvoice.PdfOriginalWithAttachments = New FileData(os.Session)
                _actualGenIvoice.PdfOriginalWithAttachments.LoadFromStream(_fileName, _File)
                _actualGenIvoice.PdfOriginalWithAttachments.FileName = _fileName
                _Str.Close()
                _File.Close()
                System.IO.File.Delete(completePath)
                System.IO.File.Delete(_pdfA)
                ' PrintCopy 2 generates the copy with no report data, and its output file is
                ' deleted straight away. The commit then saves both the stored PDF and the print
                ' state for this invoice.
                _actualInvoice.PrintCopy = 2
                _pdfA = _actualInvoice.GeneratePDFs(os, _actualInvoice, False, Nothing)
                System.IO.File.Delete(_pdfA)
                os.CommitChanges()

            End If
        Next

        _WaitFormClass.FinalWork()
    End Sub

    ''' <summary>
    ''' Writes the selected invoice's combined PDF to a temp file and opens it with the default PDF
    ''' program. The temp file is deleted only if Start reports a new process and that process has
    ''' exited.
    ''' </summary>
    Private Sub aViewOriginalWithAttachment_Execute(ByVal sender As Object, ByVal e As SimpleActionExecuteEventArgs) Handles aViewOriginalWithAttachment.Execute
        Dim _actualGenIvoice As SOLLADORGeneratedInvoice = View.SelectedObjects(0)
        Dim _tmp As String
        Dim exportStream As FileStream
        If _actualGenIvoice IsNot Nothing Then
            If _actualGenIvoice.PdfOriginalWithAttachments IsNot Nothing Then
                _tmp = Path.GetTempPath() & "OriginalWithAttachments.pdf"
                exportStream = New FileStream(_tmp, FileMode.Create)
                _actualGenIvoice.PdfOriginalWithAttachments.SaveToStream(exportStream)
                exportStream.Close()
                Dim process As New System.Diagnostics.Process
                process.StartInfo.FileName = _tmp
                If process.Start() Then
                    process.WaitForExit()
                    System.IO.File.Delete(_tmp)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The popup starts with the output directory stored on the import header of the first selected
    ''' invoice.
    ''' </summary>
    Private Sub aExportPDFtoOutputDirectory_CustomizePopupWindowParams(ByVal sender As Object, ByVal e As CustomizePopupWindowParamsEventArgs) Handles aExportPDFtoOutputDirectory.CustomizePopupWindowParams
        Dim os As XPObjectSpace = CType(Application.CreateObjectSpace(), XPObjectSpace)

        Dim _currentOutPath As SOLLADORExportPathPopup = os.CreateObject(Of SOLLADORExportPathPopup)()
        Dim _ActualSelect As SOLLADORGeneratedInvoice = View.SelectedObjects(0)
        _currentOutPath.OutputDirectory = _ActualSelect.SOLLADORImportHeader.OutputDirectory
        e.View = Application.CreateDetailView(os, "SOLLADORExportPathPopup_DetailView", False, _currentOutPath)
    End Sub

    ''' <summary>
    ''' Writes the combined PDF of each selected invoice into the chosen directory under its stored
    ''' file name. Existing files are overwritten because the stream is opened with FileMode.Create.
    ''' </summary>
    Private Sub aExportPDFtoOutputDirectory_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aExportPDFtoOutputDirectory.Execute
        Dim os As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _exportPath As SOLLADORExportPathPopup = TryCast((e.PopupWindow.View.SelectedObjects(0)), SOLLADORExportPathPopup)
        Dim _actual As SOLLADORGeneratedInvoice
        Dim _stream As FileStream

        _WaitFormClass.Initwork(1, 1, View.SelectedObjects.Count)

        For Each _actual In View.SelectedObjects
            _WaitFormClass.DoWork()
            ' An invoice that has no combined PDF yet has no PdfOriginalWithAttachments, so its
            ' FileName lookup fails and stops the export.
            _stream = New FileStream(_exportPath.OutputDirectory & "/" & _actual.PdfOriginalWithAttachments.FileName, FileMode.Create, FileAccess.ReadWrite)
            _actual.PdfOriginalWithAttachments.SaveToStream(_stream)
            _stream.Close()
        Next

        _WaitFormClass.FinalWork()
    End Sub
End Class
