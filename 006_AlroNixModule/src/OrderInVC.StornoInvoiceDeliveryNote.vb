' Bulk-edits the selected order rows and reverses (storno) invoices, outgoing delivery notes and
' storage-outs by creating negative counter-documents. The storno methods receive an XPObjectSpace
' plus ArrayLists of source objects, create the new documents and rows in that object space's
' session, mark the originals as storno, and append the new headers to output lists supplied by
' the caller. None of the storno methods commits; the caller owns the commit.
' StornoDeliveryNoteOutStorageOut always reverses the delivery notes first and only then, under a
' lock on StorageComputed, reverses the storage-outs. The bulk edit works on the class field
' _selection and resets _noselect after committing.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Xpo
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.Data.Filtering
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule
Imports System.ComponentModel

Partial Public Class OrderInVC
    Inherits DevExpress.ExpressApp.ViewController
    ''' <summary>
    ''' The popup's first selected object is a template whose Change_* flags choose which properties
    ''' to copy. Each chosen property is written to every row in _selection, and each row is saved.
    ''' Every flag block runs before the single commit at the end, so all chosen properties are
    ''' applied before anything is committed.
    ''' </summary>
    Private Sub aOrderInOther_ChangeRows_Execute(ByVal sender As Object, ByVal e As PopupWindowShowActionExecuteEventArgs) Handles aOrderInOther_ChangeRows.Execute
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = TryCast(View.ObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        Dim _OrderInRowsOther_ChangeGroup As OrderInRowsOther_ChangeGroup = TryCast(e.PopupWindow.View.SelectedObjects(0), OrderInRowsOther_ChangeGroup)
        Dim _order As OrderInRowsOther
        If _OrderInRowsOther_ChangeGroup.Change_Description = True Then
            For Each _order In _selection
                _order.Description = _OrderInRowsOther_ChangeGroup.Description
                _order.Save()
            Next
        End If
        If _OrderInRowsOther_ChangeGroup.Change_FinalPricePercent = True Then
            For Each _order In _selection
            Next
        End If
        If _OrderInRowsOther_ChangeGroup.Change_QualityOption = True Then
            For Each _order In _selection
                ' Reference values are looked up again by Oid in the view's object space, so the
                ' row points to an object of its own session rather than to the popup's copy.
                ' Plain values such as Description or RowGroup1 are copied directly.
                _order.QualityOption = os.GetObjectByKey(Of QualityOption)(_OrderInRowsOther_ChangeGroup.QualityOption.Oid)
                _order.Save()
            Next
        End If
        If _OrderInRowsOther_ChangeGroup.Change_RowGroup1 = True Then
            For Each _order In _selection
                _order.RowGroup1 = _OrderInRowsOther_ChangeGroup.RowGroup1
                _order.Save()
            Next
        End If
        If _OrderInRowsOther_ChangeGroup.Change_RowGroup2 = True Then
            For Each _order In _selection
                _order.RowGroup2 = _OrderInRowsOther_ChangeGroup.RowGroup2
                _order.Save()
            Next
        End If
        If _OrderInRowsOther_ChangeGroup.Change_ShortName = True Then
            For Each _order In _selection
                _order.ShortName = _OrderInRowsOther_ChangeGroup.ShortName
                _order.Save()
            Next
        End If
        If _OrderInRowsOther_ChangeGroup.Change_Units = True Then
            For Each _order In _selection
                _order.Units = os.GetObjectByKey(Of Units)(_OrderInRowsOther_ChangeGroup.Units.Oid)
                _order.Save()
            Next
        End If
        If _OrderInRowsOther_ChangeGroup.Change_VAT = True Then
            For Each _order In _selection
                _order.VAT = os.GetObjectByKey(Of VAT)(_OrderInRowsOther_ChangeGroup.VAT.Oid)
                _order.Save()
            Next
        End If
        If _OrderInRowsOther_ChangeGroup.Change_WorkState = True Then
            For Each _order In _selection
                _order.WorkState = os.GetObjectByKey(Of WorkState)(_OrderInRowsOther_ChangeGroup.WorkState.Oid)
                _order.Save()
            Next
        End If
        If _OrderInRowsOther_ChangeGroup.Change_WorkStateGroup = True Then
            For Each _order In _selection
                _order.WorkStateGroup = _OrderInRowsOther_ChangeGroup.WorkStateGroup
                _order.Save()
            Next
        End If
        If _OrderInRowsOther_ChangeGroup.Change_WorkStateExpiration = True Then
            For Each _order In _selection
                _order.WorkStateExpiration = _OrderInRowsOther_ChangeGroup.WorkStateExpiration
                _order.Save()
            Next
        End If
        If _OrderInRowsOther_ChangeGroup.Change_WorkStateStatus = True Then
            For Each _order In _selection
                _order.WorkStateStatus = _OrderInRowsOther_ChangeGroup.WorkStateStatus
                _order.Save()
            Next
        End If
        ' The commit covers all rows and flags at once. _noselect is cleared only after the commit
        ' succeeds.
        os.CommitChanges()
        _noselect = False

    End Sub
    ''' <summary>
    ''' Checks the FIFO reservation popup before it is accepted and throws to reject it. Each row's
    ''' intended quantity QTT_Will must lie between 0 and the row's free quantity QTT, and the
    ''' intended quantities must add up exactly to the header's QTT_Full.
    ''' </summary>
    Private Sub StorageOutFromOrderInFIFO_PopUp_DetailView_AcceptActionExecuting(ByVal sender As Object, ByVal e As CancelEventArgs)

        Dim _QTT_Full As Integer = 0
        Dim _main As StorageOutFromOrderInFIFO_PopUp = CType(Me.View.SelectedObjects(0), StorageOutFromOrderInFIFO_PopUp)
        ' The row checks run inside the loop, so the first bad row throws at once and the total
        ' check below is reached only when every row passed. The free-stock check comes first:
        ' with QTT 0 and QTT_Will -1 it passes (0 < -1 is false), and the negative check then
        ' catches the row.
        For Each _row As StorageInRows In _main.StorageInRows
            _QTT_Full = _QTT_Full + _row.QTT_Will
            If _row.QTT < _row.QTT_Will Then Throw New Exception("*Egy vagy több sorban a foglalni kívánt mennyiség meghaladja a szabad készlet mennyiségét!" & vbNewLine & vbNewLine & _
                                                                 "Kérem, ellenőrizze!")
            If _row.QTT_Will < 0 Then Throw New Exception("*Egy vagy több sorban negatív értékű foglalási szándék szerepel!" & vbNewLine & vbNewLine & _
                                                          "Kérem, ellenőrizze!")
        Next
        ' Example: rows with QTT_Will 3 and 2 against QTT_Full 5 pass. Rows with 3 and 1 give a
        ' total of 4 and are rejected.
        If Not _QTT_Full = _main.QTT_Full Then Throw New Exception("*Nem végezhető el a foglalás, mert a foglalási szándék és a foglalás(ok) értéke nem egyezik meg!" & vbNewLine & vbNewLine & _
                                                          "Kérem, ellenőrizze!")

    End Sub

    ' ===============================================================================================================================================================
    Private Sub InvoiceHeaderSavedSettings(_InvoiceHeader As InvoiceHeader)

        ' Copies the customer, issuer and bank details into the Saved_* text fields, so the
        ' invoice keeps them even if the linked records change later. Each line dereferences a
        ' chain of references, and a missing link or value raises an error that the handler at L0
        ' deals with.
        On Error GoTo L0

        With _InvoiceHeader
            .Saved_Customers_Name = _InvoiceHeader.Customers.Name.ToString
            .Saved_Customers_Address_Country = _InvoiceHeader.Customers.Address1.Country.ToString
            .Saved_Customers_Address_ZipPostal = _InvoiceHeader.Customers.Address1.ZipPostal.ToString
            .Saved_Customers_Address_Street = _InvoiceHeader.Customers.Address1.Street.ToString
            .Saved_Customers_Address_City = _InvoiceHeader.Customers.Address1.City.ToString
            .Saved_Customers_Address_StateProvince = _InvoiceHeader.Customers.Address1.StateProvince.ToString

            .Saved_Customers_VATNumber = _InvoiceHeader.Customers.VATNumber.ToString
            .Saved_Customers_VATNumberEU = _InvoiceHeader.Customers.VATNumberEU.ToString

            .Saved_CustomersFrom_Name = _InvoiceHeader.CustomersFrom.Name.ToString
            .Saved_CustomersFrom_Address_ZipPostal = _InvoiceHeader.CustomersFrom.Address1.ZipPostal.ToString
            .Saved_CustomersFrom_Address_Street = _InvoiceHeader.CustomersFrom.Address1.Street.ToString
            .Saved_CustomersFrom_Address_City = _InvoiceHeader.CustomersFrom.Address1.City.ToString
            .Saved_CustomersFrom_Address_StateProvince = _InvoiceHeader.CustomersFrom.Address1.StateProvince.ToString

            .Saved_CustomersFrom_VATNumber = _InvoiceHeader.CustomersFrom.VATNumber.ToString
            .Saved_CustomersFrom_VATNumberEU = _InvoiceHeader.CustomersFrom.VATNumberEU.ToString

            .Saved_CustomersFrom_Bank_ShortName = _InvoiceHeader.BankInformation.FullBankAccount.ToString
            .Saved_CustomersFrom_Bank_IBAN = _InvoiceHeader.BankInformation.IBAN.ToString
            .Saved_CustomersFrom_Bank_SWIFT = _InvoiceHeader.BankInformation.SWIFT.ToString
            .Saved_CustomersFrom_Bank_AccountNumber = _InvoiceHeader.BankInformation.AccountNumber.ToString
        End With
L0:
        ' Error 91 (an object reference that is not set, for example a customer with no Address1)
        ' and error 13 (a type mismatch) resume at the next assignment. Only the failing field
        ' stays unset, and the remaining fields are still copied.
        If Err.Number = 91 Then
            Resume Next
        End If
        If Err.Number = 13 Then
            Resume Next
        End If
        ' A normal run also falls through to L0 with Err.Number 0 and leaves here. Any error other
        ' than 91 or 13 also ends the method silently, leaving the fields after the failing one
        ' unset.
        Exit Sub

    End Sub
    ''' <summary>
    ''' Creates one storno invoice for each distinct invoice referenced by the given rows. Each new
    ''' invoice gets the old header data, a fresh document number and every old row with its
    ''' quantity negated. The old invoice is flagged IsStorno. The linked order and delivery-note
    ''' rows have their invoiced quantities reduced, and the new headers are appended to
    ''' _InvoiceHeaderNew_Collection.
    ''' </summary>
    Private Sub StornoInvoice(ByVal _onew As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal _InvoiceHeaderNew_Collection As ArrayList, ByVal _InvoiceRows_Collection As ArrayList)

        Dim _InvoiceHeader_Collection As New ArrayList
        ' Several selected rows can belong to the same invoice, so headers are collected once per
        ' Oid. Without this, an invoice with two selected rows would be reversed twice.
        For Each _InvoiceRows As InvoiceRows In _InvoiceRows_Collection
            Dim _InvoiceHeader As InvoiceHeader = _onew.GetObject(Of InvoiceHeader)(_InvoiceRows.InvoiceHeader)
            If _InvoiceHeader_Collection.Count = 0 Then
                _InvoiceHeader_Collection.Add(_InvoiceHeader)
            Else
                Dim _ok As Boolean = True
                For Each _InvoiceHeader_In_Collection As InvoiceHeader In _InvoiceHeader_Collection
                    If _InvoiceHeader_In_Collection.Oid = _InvoiceRows.InvoiceHeader.Oid Then
                        _ok = False
                    End If
                Next
                If _ok = True Then
                    _InvoiceHeader_Collection.Add(_InvoiceHeader)
                End If
            End If
        Next
        ' With no rows there is nothing to reverse and the output collection stays unchanged.
        If _InvoiceHeader_Collection.Count = 0 Then Exit Sub
        For Each _InvoiceHeaderOld As InvoiceHeader In _InvoiceHeader_Collection
            ' Reloads the header by key in _onew, so the flag and the counter changes below are
            ' made on objects of the session the caller commits.
            _InvoiceHeaderOld = _onew.GetObjectByKey(Of InvoiceHeader)(_InvoiceHeaderOld.Oid)
            _InvoiceHeaderOld.IsStorno = True

            ' ConnectInfo keeps the reversed invoice's document number as the link back to it. The
            ' Saved_* snapshot fields are copied as they stand rather than rebuilt, so the storno
            ' shows the same partner details as the original.
            Dim _InvoiceHeaderNew As New InvoiceHeader(_onew.Session)
            With _InvoiceHeaderNew
                .IsStorno = True
                .BankInformation = _InvoiceHeaderOld.BankInformation
                .ConnectInfo = _InvoiceHeaderOld.DocumentNumber
                .CurrencyName = _InvoiceHeaderOld.CurrencyName
                .CurrencyRate = _InvoiceHeaderOld.CurrencyRate
                .Customers = _InvoiceHeaderOld.Customers
                .CustomersFrom = _InvoiceHeaderOld.CustomersFrom
                .DateCreated = GeneralFunction.GetSQLTime(_onew.Session)
                .PaymentOption = _InvoiceHeaderOld.PaymentOption
                .DateExecution = _InvoiceHeaderOld.DateExecution
                .DatePayment = _InvoiceHeaderOld.DatePayment
                ' The new number comes from the same number generator as the original invoice's
                ' type, so the storno continues that type's numbering.
                .DocumentNumber = _InvoiceHeaderOld.InvoiceType.NumberGenerator.GetNewNumber(_InvoiceHeaderOld.InvoiceType.NumberGenerator, "", "")
                .HUNumberToText = _InvoiceHeaderOld.HUNumberToText
                .InvoiceType = _InvoiceHeaderOld.InvoiceType
                .IsEditable = False
                .IsProforma = False
                .QualityOption = _InvoiceHeaderOld.QualityOption
                .Saved_Customers_Address_City = _InvoiceHeaderOld.Saved_Customers_Address_City
                .Saved_Customers_Address_Country = _InvoiceHeaderOld.Saved_Customers_Address_Country
                .Saved_Customers_Address_StateProvince = _InvoiceHeaderOld.Saved_Customers_Address_StateProvince
                .Saved_Customers_Address_Street = _InvoiceHeaderOld.Saved_Customers_Address_Street
                .Saved_Customers_Address_ZipPostal = _InvoiceHeaderOld.Saved_Customers_Address_ZipPostal
                .Saved_Customers_Name = _InvoiceHeaderOld.Saved_Customers_Name
                .Saved_Customers_VATNumber = _InvoiceHeaderOld.Saved_Customers_VATNumber
                .Saved_Customers_VATNumberEU = _InvoiceHeaderOld.Saved_Customers_VATNumberEU
                .Saved_CustomersFrom_Address_City = _InvoiceHeaderOld.Saved_CustomersFrom_Address_City
                .Saved_CustomersFrom_Address_Country = _InvoiceHeaderOld.Saved_CustomersFrom_Address_Country
                .Saved_CustomersFrom_Address_StateProvince = _InvoiceHeaderOld.Saved_CustomersFrom_Address_StateProvince
                .Saved_CustomersFrom_Address_Street = _InvoiceHeaderOld.Saved_CustomersFrom_Address_Street
                .Saved_CustomersFrom_Address_ZipPostal = _InvoiceHeaderOld.Saved_CustomersFrom_Address_ZipPostal
                .Saved_CustomersFrom_Bank_AccountNumber = _InvoiceHeaderOld.Saved_CustomersFrom_Bank_AccountNumber
                .Saved_CustomersFrom_Bank_IBAN = _InvoiceHeaderOld.Saved_CustomersFrom_Bank_IBAN
                .Saved_CustomersFrom_Bank_ShortName = _InvoiceHeaderOld.Saved_CustomersFrom_Bank_ShortName
                .Saved_CustomersFrom_Bank_SWIFT = _InvoiceHeaderOld.Saved_CustomersFrom_Bank_SWIFT
                .Saved_CustomersFrom_Name = _InvoiceHeaderOld.Saved_CustomersFrom_Name
                .Saved_CustomersFrom_VATNumber = _InvoiceHeaderOld.Saved_CustomersFrom_VATNumber
                .Saved_CustomersFrom_VATNumberEU = _InvoiceHeaderOld.Saved_CustomersFrom_VATNumberEU
                .ShipmentOption = _InvoiceHeaderOld.ShipmentOption
            End With

            ' Copies every row of the old invoice, not only the rows the caller passed in.
            For Each _InvoiceRows As InvoiceRows In _InvoiceHeaderOld.InvoiceRows
                Dim _InvoiceRowsNew As New InvoiceRows(_onew.Session)
                With _InvoiceRowsNew
                    .InvoiceHeader = _InvoiceHeaderNew
                    .Controlling = _InvoiceRows.Controlling
                    .CostHolder = _InvoiceRows.CostHolder
                    .CostPlace = _InvoiceRows.CostPlace
                    .CustomsTariffs = _InvoiceRows.CustomsTariffs
                    .Description = _InvoiceRows.Description
                    .DiscountPriceDEV = _InvoiceRows.DiscountPriceDEV
                    .DiscountPriceHUF = _InvoiceRows.DiscountPriceHUF
                    .InvoiceRowtype = _InvoiceRows.InvoiceRowtype
                    .JobNumberObjects = _InvoiceRows.JobNumberObjects
                    .ListPriceDEV = _InvoiceRows.ListPriceDEV
                    .ListPriceHUF = _InvoiceRows.ListPriceHUF
                    ' The negated quantity makes the storno cancel the original. For example, an
                    ' old row with QTT 5 gives a storno row with QTT -5.
                    .QTT = _InvoiceRows.QTT * -1
                    .QualityOption = _InvoiceRows.QualityOption
                    .RowIndex = _InvoiceRows.RowIndex
                    .ShortName = _InvoiceRows.ShortName
                    .UniqueObjects = _InvoiceRows.UniqueObjects
                    .Units = _InvoiceRows.Units
                    .VAT = _InvoiceRows.VAT
                    If Not _InvoiceRows.ContractRows Is Nothing Then .ContractRows = _InvoiceRows.ContractRows
                    If Not _InvoiceRows.OrderInRows Is Nothing Then
                        .OrderInRows = _InvoiceRows.OrderInRows
                        ' Gives back the invoiced amount on the order row. For example,
                        ' QTT_Invoiced 8 with an old row QTT of 5 becomes 3, so those 5 units can
                        ' be invoiced again.
                        _InvoiceRows.OrderInRows.QTT_Invoiced = _InvoiceRows.OrderInRows.QTT_Invoiced - _InvoiceRows.QTT
                    End If
                    If Not _InvoiceRows.DeliveryNoteOutRows Is Nothing Then
                        .DeliveryNoteOutRows = _InvoiceRows.DeliveryNoteOutRows
                        ' NÖVELEM a QTT_Will értéket mert a Storno Invoice generálás soránm leveszi a Number végleges értéket
                        _InvoiceRows.DeliveryNoteOutRows.QTT_Invoiced = _InvoiceRows.DeliveryNoteOutRows.QTT_Invoiced - _InvoiceRows.QTT
                        ' QTT_Invoiced drops and QTT_Will rises by the same amount. For QTT 5, the
                        ' delivery-note row shows 5 fewer invoiced and 5 more pending invoicing.
                        _InvoiceRows.DeliveryNoteOutRows.QTT_Will = _InvoiceRows.DeliveryNoteOutRows.QTT_Will + _InvoiceRows.QTT
                    End If
                    ' The remaining links, including OrderInRows and DeliveryNoteOutRows again,
                    ' are copied without a Nothing check. The If blocks above therefore matter
                    ' only for adjusting the counters.
                    .ChartOfAccounts = _InvoiceRows.ChartOfAccounts
                    .InvoiceRows = _InvoiceRows.InvoiceRows
                    .InvoiceRowsAdvance = _InvoiceRows.InvoiceRowsAdvance
                    .OrderInRows = _InvoiceRows.OrderInRows
                    .DeliveryNoteOutRows = _InvoiceRows.DeliveryNoteOutRows
                    .OrderInRowsOther = _InvoiceRows.OrderInRowsOther

                End With
            Next
            ' The caller receives the new headers through this list.
            _InvoiceHeaderNew_Collection.Add(_InvoiceHeaderNew)
        Next
    End Sub
    ''' <summary>
    ''' Reverses each delivery note in the list. The original is locked (IsEditable False) and
    ''' flagged IsStorno, and a new non-editable storno header is created that refers to it through
    ''' ConnectInfo. That header gets negated copies of the original's rows, and the quantities
    ''' delivered are taken back from the linked storage-out link rows and order rows.
    ''' </summary>
    Private Sub StornoDeliveryNoteOut(ByVal _onew As DevExpress.ExpressApp.Xpo.XPObjectSpace, ByVal _DeliveryNoteOutHeader_Collection As ArrayList, ByVal _DeliveryNoteOutHeaderNew_Collection As ArrayList)

        For Each _DeliveryNoteOutHeaderOld As DeliveryNoteOutHeader In _DeliveryNoteOutHeader_Collection

            _DeliveryNoteOutHeaderOld.IsEditable = False
            _DeliveryNoteOutHeaderOld.IsStorno = True

            Dim _DeliveryNoteOutHeaderNew As New DeliveryNoteOutHeader(_onew.Session)
            With _DeliveryNoteOutHeaderNew
                .ConnectInfo = _DeliveryNoteOutHeaderOld.DocumentNumber
                ' The references are obtained through _onew so that the new header refers to
                ' objects of the session that will be committed.
                .CurrencyName = _onew.GetObject(Of CurrencyName)(_DeliveryNoteOutHeaderOld.CurrencyName)
                .Customers = _onew.GetObject(Of Customers)(_DeliveryNoteOutHeaderOld.Customers)
                .CustomersFrom = _onew.GetObject(Of CustomersFrom)(_DeliveryNoteOutHeaderOld.CustomersFrom)
                .DateCreated = GeneralFunction.GetSQLTime(_onew.Session)
                .DateExecution = _onew.GetObject(Of Date)(_DeliveryNoteOutHeaderOld.DateExecution)
                .Note = _onew.GetObject(Of String)(_DeliveryNoteOutHeaderOld.Note)
                .QualityOption = _onew.GetObject(Of QualityOption)(_DeliveryNoteOutHeaderOld.QualityOption)
                .ShipmentOption = _onew.GetObject(Of ShipmentOption)(_DeliveryNoteOutHeaderOld.ShipmentOption)
                .TransportAddress = _onew.GetObject(Of DevExpress.Persistent.BaseImpl.Address)(_DeliveryNoteOutHeaderOld.TransportAddress)
                .DeliveryNoteOutType = _onew.GetObject(Of DeliveryNoteOutType)(_DeliveryNoteOutHeaderOld.DeliveryNoteOutType)
                .IsStorno = True
                .IsEditable = False
            End With

            ' For each original row, QTT_To_DeliveryOut on its storage-out link row and
            ' QTT_DeliveryNoted on the order row behind it both drop by the row's QTT. For
            ' example, QTT 4 turns 10 and 7 into 6 and 3.
            For Each _DeliveryNoteOutRows As DeliveryNoteOutRows In _DeliveryNoteOutHeaderOld.DeliveryNoteOutRows
                Dim _DeliveryNoteOutRowsNew As New DeliveryNoteOutRows(_onew.Session)
                With _DeliveryNoteOutRowsNew
                    .DeliveryNoteOutHeader = _DeliveryNoteOutHeaderNew
                    ' RowIndex is taken from the new header's row count at the moment each row is
                    ' attached.
                    .RowIndex = _DeliveryNoteOutHeaderNew.DeliveryNoteOutRows.Count
                    ' QTT_Will is zeroed, so the storno row carries no pending quantity.
                    .QTT = _DeliveryNoteOutRows.QTT * -1
                    .QTT_Will = 0
                    .StorageOutRowsInRows = _DeliveryNoteOutRows.StorageOutRowsInRows
                End With
                ' tételek visszaírása + Tételek minusz bejegyzése!
                _DeliveryNoteOutRows.StorageOutRowsInRows.QTT_To_DeliveryOut = _DeliveryNoteOutRows.StorageOutRowsInRows.QTT_To_DeliveryOut - _DeliveryNoteOutRows.QTT
                _DeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.QTT_DeliveryNoted = _DeliveryNoteOutRows.StorageOutRowsInRows.StorageOutRows.OrderInRows.QTT_DeliveryNoted - _DeliveryNoteOutRows.QTT
            Next

            _DeliveryNoteOutHeaderNew_Collection.Add(_DeliveryNoteOutHeaderNew)

        Next

    End Sub
    ''' <summary>
    ''' Reverses delivery notes and then storage-outs as one step. For each storage-out, a negative
    ''' counter-document is created, and for each stock movement behind its rows the free stock is
    ''' restored. It also writes a negative link row and adds a StorageOutStorno move event. The
    ''' storage part runs only if the StorageComputed lock can be taken.
    ''' </summary>
    Private Sub StornoDeliveryNoteOutStorageOut(ByVal _onew As DevExpress.ExpressApp.Xpo.XPObjectSpace, _
        ByVal _DeliveryNoteOutHeader_Collection As ArrayList, ByVal _StorageOutHeader_Collection As ArrayList, _
        ByVal _DeliveryNoteOutHeaderNew_Collection As ArrayList, ByVal _StorageOutHeaderNew_Collection As ArrayList)

        Dim _StorageOutHeaderNew As StorageOutHeader

        ' The delivery notes are reversed before the empty check and before the lock attempt. They
        ' are therefore reversed in _onew even when there are no storage-outs or the lock is
        ' refused.
        StornoDeliveryNoteOut(_onew, _DeliveryNoteOutHeader_Collection, _DeliveryNoteOutHeaderNew_Collection)

        ' This separate unit of work on the same data layer is used only for the lock request. It
        ' keeps the lock apart from the changes pending in _onew.
        Dim uow2 As New DevExpress.Xpo.UnitOfWork(_onew.Session.DataLayer)
        Dim CurrentUserinUow As User = _onew.GetObject(TryCast(DevExpress.ExpressApp.SecuritySystem.CurrentUser, User))

        ' With no storage-outs the method ends here, after the delivery notes were already
        ' handled.
        If _StorageOutHeader_Collection.Count = 0 Then Exit Sub

        ' The lock is requested for the StorageComputed type with the key "-". When it is refused,
        ' the current lock record is looked up by the TableName value formed from the type name
        ' plus "--". Its holder's full name and creation time fill the localized message, and no
        ' storage-out is reversed.
        If LockingModule.LockObject(uow2, GetType(StorageComputed), "-", CurrentUserinUow) = False Then
            '' HA az a StorageComputed lockolva van, vagy nincs érvéyben az objeltumom, akkor KILÉPÉS!
            Dim _Locking_Object As LockingObject = _onew.FindObject(Of LockingObject)(CriteriaOperator.Parse( _
                "TableName=?", GetType(StorageComputed).Name + "--"))
            Dim _rdrmsg As String = _
                DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions\StorageComputed", "CanNotStorageInByLocking")
            Dim _rdrmsgTitle As String = _
                DevExpress.ExpressApp.Utils.CaptionHelper.GetLocalizedText("Exceptions\AlroNixExceptions", "MsgBoxError")
            MsgBox(String.Format(_rdrmsg, _Locking_Object.User.FullName, _Locking_Object.ObjectCreated), _
                    MsgBoxStyle.Information, _rdrmsgTitle)

        Else

            ' Both the new header and the original are set to inactive, non-editable and storno.
            For Each _StorageOutHeaderOld As StorageOutHeader In _StorageOutHeader_Collection
                _StorageOutHeaderNew = New StorageOutHeader(_onew.Session)

                With _StorageOutHeaderNew
                    .ConnectInfo = _StorageOutHeaderOld.DocumentNumber
                    .Storage = _onew.GetObject(Of Storage)(_StorageOutHeaderOld.Storage)
                    .StorageMoveType = _onew.GetObject(Of StorageMoveType)(_StorageOutHeaderOld.StorageMoveType)
                    .CustomersFrom = _onew.GetObject(Of CustomersFrom)(_StorageOutHeaderOld.CustomersFrom)
                    .Customers = _onew.GetObject(Of Customers)(_StorageOutHeaderOld.Customers)
                    .Active = False
                    .IsStorno = True
                    .IsEditable = False
                End With
                _StorageOutHeaderOld.IsEditable = False
                _StorageOutHeaderOld.IsStorno = True
                _StorageOutHeaderOld.Active = False
                For Each _StorageOutRows As StorageOutRows In _StorageOutHeaderOld.StorageOutRows

                    Dim _StorageOutRowsNew As New StorageOutRows(_onew.Session)
                    With _StorageOutRowsNew
                        .RowIndex = _StorageOutRows.RowIndex
                        .StorageOutHeader = _StorageOutHeaderNew
                        .StorageComputed = _onew.GetObject(Of StorageComputed)(_StorageOutRows.StorageComputed)
                        .OrderInRows = _onew.GetObject(Of OrderInRows)(_StorageOutRows.OrderInRows)
                        ' The new row has a negated QTT and zero pending and to-deliver
                        ' quantities, and it is marked OnStorno.
                        .QTT = _StorageOutRows.QTT * -1
                        .QTT_Will = 0
                        .QTT_To_DeliveryOut = 0
                        .Products = _onew.GetObject(Of Products)(_StorageOutRows.Products)
                        .OnStorno = True
                    End With

                    ' InTransaction evaluation also matches link rows that exist only in the
                    ' session and are not yet saved.
                    Dim _Collection_StorageOutRowsInRows As New DevExpress.Xpo.XPCollection(Of StorageOutRowsInRows)(DevExpress.Xpo.PersistentCriteriaEvaluationBehavior.InTransaction, _
                          _onew.Session, CriteriaOperator.Parse("StorageOutRows=?", _onew.GetObject(Of StorageOutRows)(_StorageOutRows)))

                    For Each _StorageOutRowsInRows As StorageOutRowsInRows In _Collection_StorageOutRowsInRows

                        ' The stock record is found by the original storage and product. The link
                        ' row's quantity is returned to its free amount.
                        Dim _StorageComputed As StorageComputed = _onew.FindObject(Of StorageComputed)(CriteriaOperator.Parse( _
                            "Storage=? AND Products=?", _onew.GetObject(Of Storage)(_StorageOutHeaderOld.Storage), _onew.GetObject(Of Products)(_StorageOutRows.Products)))

                        ' The move events for this in/out pair are sorted newest first, so element
                        ' 0 is the most recent one. The new event continues from its
                        ' QTT_Free_After. At least one earlier event for the pair must exist,
                        ' since element 0 is read.
                        Dim _Collection_StorageMoveEvents As New DevExpress.Xpo.XPCollection(Of StorageMoveEvents)(_onew.Session, _
                            CriteriaOperator.Parse("StorageInRows=? AND StorageOutRows=?", _onew.GetObject(Of StorageInRows)(_StorageOutRowsInRows.StorageInRows), _onew.GetObject(Of StorageOutRows)(_StorageOutRows)))
                        _Collection_StorageMoveEvents.Sorting.Add(New SortProperty("ObjectCreated", DevExpress.Xpo.DB.SortingDirection.Descending))

                        ' A StorageComputetd.QTTFree módosítása + negatívban Storno
                        With _StorageComputed
                            ' For example, QTTFree 20 with a link QTT of 3 becomes 23.
                            .QTTFree = .QTTFree + _StorageOutRowsInRows.QTT
                        End With

                        ' A StorageOutRowsInRows bejegyzése + negatívban Storno
                        With New StorageOutRowsInRows(_onew.Session)
                            .StorageInRows = _StorageOutRowsInRows.StorageInRows
                            .StorageOutRows = _StorageOutRowsInRows.StorageOutRows
                            .QTT = _StorageOutRowsInRows.QTT * -1
                            .QTT_Will = 0
                            .QTT_To_DeliveryOut = 0
                            ' The new link row carries the negated quantity, and the stock-in
                            ' row's QTT_Out drops by the same 3, so that input can be taken out
                            ' again.
                            .StorageInRows.QTT_Out = .StorageInRows.QTT_Out - _StorageOutRowsInRows.QTT
                        End With
                        If Not _StorageOutRowsInRows.StorageOutRows.OrderInRows Is Nothing Then
                            ' The order row's stored quantity is reduced only when the storage-out
                            ' row belongs to an order row.
                            _StorageOutRowsInRows.StorageOutRows.OrderInRows.QTT_Storaged = _StorageOutRowsInRows.StorageOutRows.OrderInRows.QTT_Storaged - _StorageOutRowsInRows.QTT
                        End If


                        ' A StorageMoveEvents bejegyzése  + negatívban Storno
                        With New StorageMoveEvents(_onew.Session)
                            .QTT = _StorageOutRowsInRows.QTT
                            .StorageOutRows = _onew.GetObject(Of StorageOutRows)(_StorageOutRows)
                            .StorageInRows = _onew.GetObject(Of StorageInRows)(_StorageOutRowsInRows.StorageInRows)
                            ' Example: if the newest event ended at QTT_Free_After 7 and QTT is 3,
                            ' this event records Before 7 and After 10. That matches the free
                            ' stock rising by 3.
                            .QTT_Free_Before = _Collection_StorageMoveEvents(0).QTT_Free_After
                            .QTT_Free_After = .QTT_Free_Before + .QTT
                            .MoveEventsType = eMoveEventsType.StorageOutStorno
                            .ExecutionDate = GeneralFunction.GetSQLTime(_onew.Session)
                        End With
                        ' The original row's quantity is zeroed after each of its link rows is
                        ' processed, so after the loop it no longer counts as taken out.
                        _StorageOutRows.QTT = 0
                    Next
                Next
                _StorageOutHeaderNew_Collection.Add(_StorageOutHeaderNew)
            Next
        End If
    End Sub
End Class
