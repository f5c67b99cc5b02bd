' Imports Landing bank statement files and turns them into ledger data. aBankImport reads the
' selected BankImportHeader's stored file line by line: each "11" record becomes a
' BankImportHeaderSum with a linked GLBank, and each "12" record becomes a
' BankImportHeaderSumDetail under the most recent "11" record. aCreateGLRows then derives one
' GLRows entry per detail, and the two popup actions let a user post or split single rows by hand.
' aFinalGLBank_Import locks a GLBank with IsEditable, and a locked GLBank makes any later
' re-import abort. OnActivated and OnDeactivated switch off standard list-view controllers for
' five specific views and switch them back on afterwards.
Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Linq
Imports System.Text
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
''' <summary>
''' Action handlers are wired with Handles, so each action's Execute or CustomizePopupWindowParams
''' event runs the matching method below.
''' </summary>
Public Class BankImportVC
    Inherits DevExpress.ExpressApp.ViewController

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As IContainer)
        ' Chains to the parameterless constructor so InitializeComponent and RegisterActions run
        ' before the controller is added to the container.
        MyClass.New()
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Progress helper shared by aBankImport and aCreateGLRows; each calls Initwork with the total
    ''' item count, DoWork once per item, and FinalWork after committing.
    ''' </summary>
    Dim _WaitFormClass As New WaitFormClass

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' RegisterActions receives the components container filled by InitializeComponent, so the
        ' two calls must stay in this order.
        RegisterActions(components)
    End Sub

    Protected Overrides Sub OnActivated()
        ' The base call comes first so View and Frame are ready before the controllers are looked
        ' up.
        MyBase.OnActivated()

        ' SetItemValue with key "" and False adds a deactivation reason, and a controller's Active
        ' list stays false while any item is false. Each block here must be mirrored by the same
        ' key and controller list in OnDeactivated, or the controllers stay disabled in later
        ' views of the same frame.
        If View.Id = "BankImportHeader_BankImportHeaderSum_ListView" Then
            ' Controller-ek
            Frame.GetController(Of LinkUnlinkController).[Active].SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).[Active].SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).[Active].SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).[Active].SetItemValue("", False)
            Frame.GetController(Of ExportController).[Active].SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController).[Active].SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).[Active].SetItemValue("", False)
            ' The summary list thus allows no linking, cloning, creating, opening, exporting,
            ' navigation, printing or deleting, but double-click processing of the current object
            ' is left on, unlike the next block.
            Frame.GetController(Of DeleteObjectsViewController).[Active].SetItemValue("", False)
        End If

        ' BankImportHeaderSumDetail
        If View.Id = "BankImportHeaderSum_BankImportHeaderSumDetail_ListView" Then
            ' Controller-ek
            Frame.GetController(Of ListViewProcessCurrentObjectController).[Active].SetItemValue("", False)
            ' For the detail list, ListViewProcessCurrentObjectController is also turned off, so
            ' double-clicking a transaction row does not open it.
            Frame.GetController(Of LinkUnlinkController).[Active].SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).[Active].SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).[Active].SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).[Active].SetItemValue("", False)
            Frame.GetController(Of ExportController).[Active].SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController).[Active].SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).[Active].SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).[Active].SetItemValue("", False)
        End If

        ' The GLRows list keeps ListViewProcessCurrentObjectController active, so rows can still
        ' be opened by double-click while every other listed controller is off.
        If View.Id = "BankImportHeaderSum_GLRows_ListView" Then
            ' Controller-ek
            Frame.GetController(Of LinkUnlinkController).[Active].SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).[Active].SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).[Active].SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).[Active].SetItemValue("", False)
            Frame.GetController(Of ExportController).[Active].SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController).[Active].SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).[Active].SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).[Active].SetItemValue("", False)
        End If

        ' Name parameter rows cannot be opened or created from this list.
        If View.Id = "BankImportHeaderSum_BankImportNameParameters_ListView" Then
            ' Controller-ek
            Frame.GetController(Of ListViewProcessCurrentObjectController).[Active].SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).[Active].SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).[Active].SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).[Active].SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).[Active].SetItemValue("", False)
            Frame.GetController(Of ExportController).[Active].SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController).[Active].SetItemValue("", False)
            ' This block leaves DeleteObjectsViewController active, so name parameter rows can
            ' still be deleted here, and OnDeactivated mirrors that by not touching it.
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).[Active].SetItemValue("", False)
        End If

        ' The popup list gets the same full set of disabled controllers as the detail list.
        If View.Id = "BankImportHeaderSum_BankImportPopup_ListView" Then
            ' Controller-ek
            Frame.GetController(Of ListViewProcessCurrentObjectController).[Active].SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).[Active].SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).[Active].SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).[Active].SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).[Active].SetItemValue("", False)
            Frame.GetController(Of ExportController).[Active].SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController).[Active].SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).[Active].SetItemValue("", False)
            Frame.GetController(Of DeleteObjectsViewController).[Active].SetItemValue("", False)
        End If

    End Sub

    Protected Overrides Sub OnDeactivated()
        ' Each block below resets the same "" key to True for exactly the controllers its
        ' OnActivated counterpart disabled.
        MyBase.OnDeactivated()

        ' View.Id is still the view being left, so the same Id checks as in OnActivated pick the
        ' matching restore block.
        If View.Id = "BankImportHeader_BankImportHeaderSum_ListView" Then
            ' Controller-ek
            Frame.GetController(Of LinkUnlinkController).[Active].SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).[Active].SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).[Active].SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).[Active].SetItemValue("", True)
            Frame.GetController(Of ExportController).[Active].SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).[Active].SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).[Active].SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).[Active].SetItemValue("", True)
        End If

        ' BankImportHeaderSumDetail
        If View.Id = "BankImportHeaderSum_BankImportHeaderSumDetail_ListView" Then
            ' Controller-ek
            Frame.GetController(Of ListViewProcessCurrentObjectController).[Active].SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).[Active].SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).[Active].SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).[Active].SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).[Active].SetItemValue("", True)
            Frame.GetController(Of ExportController).[Active].SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).[Active].SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).[Active].SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).[Active].SetItemValue("", True)
        End If

        'GLRows
        If View.Id = "BankImportHeaderSum_GLRows_ListView" Then
            ' Controller-ek
            Frame.GetController(Of LinkUnlinkController).[Active].SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).[Active].SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).[Active].SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).[Active].SetItemValue("", True)
            Frame.GetController(Of ExportController).[Active].SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).[Active].SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).[Active].SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).[Active].SetItemValue("", True)
        End If

        ' Delete is not restored here because OnActivated never disabled it for this view.
        If View.Id = "BankImportHeaderSum_BankImportNameParameters_ListView" Then
            ' Controller-ek
            Frame.GetController(Of ListViewProcessCurrentObjectController).[Active].SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).[Active].SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).[Active].SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).[Active].SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).[Active].SetItemValue("", True)
            Frame.GetController(Of ExportController).[Active].SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).[Active].SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).[Active].SetItemValue("", True)
        End If

        ' Restores all nine controllers switched off for the popup list.
        If View.Id = "BankImportHeaderSum_BankImportPopup_ListView" Then
            ' Controller-ek
            Frame.GetController(Of ListViewProcessCurrentObjectController).[Active].SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).[Active].SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.CloneObject.CloneObjectViewController).[Active].SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).[Active].SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).[Active].SetItemValue("", True)
            Frame.GetController(Of ExportController).[Active].SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).[Active].SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).[Active].SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).[Active].SetItemValue("", True)
        End If

    End Sub

    Private Sub BankImportVC_ViewControlsCreated(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Rebuilds all statement data for the selected import header from its file. Old GLBank
    ''' records, GLRows, details and sums are deleted first, then the file is parsed again. The
    ''' whole run goes through a private UnitOfWork and refreshes the view at the end.
    ''' </summary>
    Private Sub aBankImport_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aBankImport.Execute
        ' The view's object space is only used to reach its data layer, so the import works in its
        ' own UnitOfWork and does not leave pending changes in the view.
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' A UnitOfWork on the same data layer commits independently of the view's object space.
        Dim _Session As UnitOfWork = New UnitOfWork(_ObjectSpace.Session.DataLayer)
        Dim _NewBankImportHeader As BankImportHeader
        Dim _NewBankImportHeaderSum As BankImportHeaderSum = Nothing
        Dim _NewBankImportHeaderSumDetail As BankImportHeaderSumDetail
        Dim _NewBankImportNameParameters As BankImportNameParameters
        Dim _BankInformation As BankInformation

        Dim _nGLBank As GLBank
        ' Only the first selected object is processed; it is saved and committed first so the
        ' separate UnitOfWork reads the current FileData and fields from the database.
        Dim _BankImportHeader As BankImportHeader = TryCast(View.SelectedObjects(0), BankImportHeader)
        _BankImportHeader.Save()
        View.ObjectSpace.CommitChanges()

        ' The header is reloaded by Oid inside the UnitOfWork so every object created below
        ' belongs to the same session.
        _NewBankImportHeader = _Session.GetObjectByKey(Of BankImportHeader)(_BankImportHeader.Oid)


        ' Kivonatok agregata létrejön	
        Dim _Stream As New MemoryStream()
        Dim inStream As StreamReader
        Dim strLine As String
        Dim _LineCount As Integer
        Dim tmpXPCollection As XPCollection

        ' Validáció
        For Each _NewBankImportHeaderSum In _NewBankImportHeader.BankImportHeaderSum
            ' This validation pass runs before any deletion, so a single finalised statement
            ' (GLBank.IsEditable False, set by aFinalGLBank_Import) aborts the whole import with
            ' nothing changed.
            If _NewBankImportHeaderSum.GLBank IsNot Nothing Then
                If Not _NewBankImportHeaderSum.GLBank.IsEditable Then
                    Throw New System.Exception("*Nem lehet véglegesített kivonatot feldolgozni !")
                End If
            End If
        Next


        For Each _NewBankImportHeaderSum In _NewBankImportHeader.BankImportHeaderSum
            If _NewBankImportHeaderSum.GLBank IsNot Nothing Then
                ' Kivonat fõkönyvi kapcsolata törlõdik 
                ' Törlõdik a fõkönyvihez tartozó összes GLRows
                ' törlõdik a GLBank
                _nGLBank = _Session.FindObject(Of GLBank)(CriteriaOperator.Parse("Oid=?", _NewBankImportHeaderSum.GLBank.Oid))
                ' The GLBank is fetched by Oid in this session; its GLRows are deleted and its
                ' link to the sum is cleared before the GLBank itself is deleted.
                _Session.Delete(_nGLBank.GLRows)
                _nGLBank.BankImportHeaderSum = Nothing
                _nGLBank.Save()
                _Session.Delete(_nGLBank)
            End If
        Next
        ' Committing here persists the removals before the sums and details that referred to these
        ' GLBank records are deleted.
        _Session.CommitChanges()


        ' Details of this header are deleted and committed before their parent sums, so no detail
        ' is left pointing at a deleted sum.
        tmpXPCollection = New XPCollection(_Session, GetType(BankImportHeaderSumDetail), CriteriaOperator.Parse("BankImportHeader.Oid=?", _NewBankImportHeader.Oid))
        _Session.[Delete](tmpXPCollection)
        _Session.CommitChanges()

        ' After this commit the header has no sums or details left, and parsing starts from an
        ' empty state.
        tmpXPCollection = New XPCollection(_Session, GetType(BankImportHeaderSum), CriteriaOperator.Parse("BankImportHeader.Oid=?", _NewBankImportHeader.Oid))
        _Session.[Delete](tmpXPCollection)
        _Session.CommitChanges()

        ' The stored file is copied to memory so it can be read twice: once to count lines and
        ' once to parse them.
        _NewBankImportHeader.FileData.SaveToStream(_Stream)
        _Stream.Position = 0

        ' Encoding.Default is the system ANSI code page, so accented names in the file decode by
        ' the machine's regional settings.
        inStream = New StreamReader(_Stream, System.Text.Encoding.Default)
        Do Until inStream.Peek() = -1
            strLine = inStream.ReadLine()
            _LineCount = _LineCount + 1
        Loop
        ' Rewinding alone is not enough after the first reader has buffered data, so a fresh
        ' StreamReader is created for the second pass.
        _Stream.Position = 0
        inStream = New StreamReader(_Stream, System.Text.Encoding.Default)
        ' The line count from the first pass gives the progress total, and DoWork is called once
        ' per line, including lines that are neither "11" nor "12".
        _WaitFormClass.Initwork(1, 1, _LineCount)

        ' Only lines starting with "11" or "12" create objects; any other record type is read and
        ' ignored.
        Do Until inStream.Peek() = -1
            _WaitFormClass.DoWork()
            strLine = inStream.ReadLine()
            ' An "11" record opens a new statement: a sum and its GLBank are created together, and
            ' every following "12" line attaches to this sum until the next "11" line.
            If Left(strLine, 2) = "11" Then
                _NewBankImportHeaderSum = New BankImportHeaderSum(_Session)
                _nGLBank = New GLBank(_Session)
                _NewBankImportHeaderSum.BankImportHeader = _NewBankImportHeader
                ' Characters 85–88, 89–90 and 91–92 are year, month and day; they are joined with
                ' dots and parsed by Convert.ToDateTime under the current culture. DateClose uses
                ' the same layout at 93–100.
                _NewBankImportHeaderSum.DateOpen = Convert.ToDateTime(strLine.Substring(85, 4) + "." + strLine.Substring(89, 2) + "." + strLine.Substring(91, 2))
                _NewBankImportHeaderSum.DateClose = Convert.ToDateTime(strLine.Substring(93, 4) + "." + strLine.Substring(97, 2) + "." + strLine.Substring(99, 2))
                _NewBankImportHeaderSum.AccountNumber = strLine.Substring(10, 24)
                _NewBankImportHeaderSum.CurrencyName = _Session.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", strLine.Substring(34, 3)))
                ' Integer and fractional parts are separate fixed-width fields; for example
                ' "00000000000012345" at 101 and "67" at 118 give 12345 + 67/100 = 12345.67. The
                ' closing amount uses 120 and 137 the same way.
                _NewBankImportHeaderSum.AmountOpen = Convert.ToDouble(strLine.Substring(101, 17)) + Convert.ToDouble(strLine.Substring(118, 2)) / 100
                _NewBankImportHeaderSum.AmountClose = Convert.ToDouble(strLine.Substring(120, 17)) + Convert.ToDouble(strLine.Substring(137, 2)) / 100
                ' Characters 2–9 hold the statement number, trimmed of padding.
                _NewBankImportHeaderSum.DocumentNumber = strLine.Substring(2, 8).Trim

                ' BankInformation stores the account as three hyphenated groups, so
                ' "123456781234567812345678" is looked up as "12345678-12345678-12345678".
                _BankInformation = _Session.FindObject(Of BankInformation)(CriteriaOperator.Parse("AccountNumber=?", Left(_NewBankImportHeaderSum.AccountNumber, 8) + "-" + _NewBankImportHeaderSum.AccountNumber.Substring(8, 8) + "-" + _NewBankImportHeaderSum.AccountNumber.Substring(16, 8)))
                ' When no BankInformation matches, the exception is swallowed and LiquidAssets is
                ' left unset instead of stopping the import.
                Try
                    _NewBankImportHeaderSum.LiquidAssets = _BankInformation.LiquidAssests
                Catch ex As System.Exception

                End Try


                ' Fõkönyvi rekord kialakíítása ide kerül
                ' Mértékegységek
                _nGLBank.BankImportHeaderSum = _NewBankImportHeaderSum
                ' The GLBank copies currency and document number from the sum, and its customer
                ' source and main liquid asset come from the matched BankInformation.
                _nGLBank.CurrencyName = _NewBankImportHeaderSum.CurrencyName
                ' Számla
                _nGLBank.CustomersFrom = _BankInformation.LiquidAssests.CustomerFrom
                ' Dokument szám
                _nGLBank.DocumentNumber = _NewBankImportHeaderSum.DocumentNumber
                ' dátumok
                _nGLBank.DateExecution = _NewBankImportHeaderSum.DateOpen
                ' Execution, creation and payment dates of the GLBank are all taken from the
                ' statement's opening date.
                _nGLBank.DateCreated = _NewBankImportHeaderSum.DateOpen
                _nGLBank.DatePayment = _NewBankImportHeaderSum.DateOpen
                ' The source file name is kept on the GLBank as its header note.
                _nGLBank.NoteHeader = _NewBankImportHeader.FileData.FileName
                _nGLBank.LiquidAssets_Main = _BankInformation.LiquidAssests

                ' Save only registers the objects in the UnitOfWork; they are written at a later
                ' commit.
                _NewBankImportHeaderSum.Save()
                _nGLBank.Save()

            End If


            ' A "12" record is one transaction under the sum opened by the latest "11" line, so
            ' the file must place each statement's header before its transactions.
            If Left(strLine, 2) = "12" Then
                _NewBankImportHeaderSumDetail = New BankImportHeaderSumDetail(_Session)
                _NewBankImportHeaderSumDetail.BankImportHeader = _NewBankImportHeader
                _NewBankImportHeaderSumDetail.BankImportHeaderSum = _NewBankImportHeaderSum
                ' The transaction note is four 35-character fields starting at 356, each trimmed
                ' and joined with single spaces.
                _NewBankImportHeaderSumDetail.NoteRow = strLine.Substring(356, 35).Trim + " " + strLine.Substring(391, 35).Trim + " " + strLine.Substring(426, 35).Trim + " " + strLine.Substring(461, 35).Trim
                Try
                    ' Credit is a 14-digit integer part at 851 plus 2 decimals at 865; the decimal
                    ' substring is implicitly converted to a number by the division. A non-numeric
                    ' field is swallowed and leaves the amount unset. Debit uses 902 and 916 the
                    ' same way.
                    _NewBankImportHeaderSumDetail.CreditAmount = Convert.ToDouble(strLine.Substring(851, 14)) + Convert.ToDouble(strLine.Substring(865, 2) / 100)
                Catch ex As System.Exception

                End Try
                Try
                    _NewBankImportHeaderSumDetail.DebitAmount = Convert.ToDouble(strLine.Substring(902, 14)) + Convert.ToDouble(strLine.Substring(916, 2) / 100)
                Catch ex As System.Exception

                End Try

                ' A non-zero credit takes the partner name and account from the first block of
                ' fields starting at 182; otherwise they come from the block starting at 636.
                If _NewBankImportHeaderSumDetail.CreditAmount <> 0 Then
                    _NewBankImportHeaderSumDetail.PartnerString = strLine.Substring(182, 35).Trim + " " + strLine.Substring(218, 35).Trim + " " + strLine.Substring(252, 35).Trim + " " + strLine.Substring(287, 35).Trim
                    _NewBankImportHeaderSumDetail.AccountNumber = strLine.Substring(322, 34).Trim

                Else
                    _NewBankImportHeaderSumDetail.PartnerString = strLine.Substring(636, 35).Trim + " " + strLine.Substring(671, 35).Trim + " " + strLine.Substring(706, 35).Trim + " " + strLine.Substring(741, 35).Trim
                    _NewBankImportHeaderSumDetail.AccountNumber = strLine.Substring(776, 34).Trim
                End If
                ' IsNumeric is False for an empty or dashed value, so only plain digit strings are
                ' reformatted.
                If IsNumeric(_NewBankImportHeaderSumDetail.AccountNumber) Then
                    ' bankszámla string alakítása kötelezõen 24 karakteres 0 feltöltéssel
                    _NewBankImportHeaderSumDetail.AccountNumber = _NewBankImportHeaderSumDetail.AccountNumber.PadRight(24, "0"c)
                    ' For example, the 16 digits "1234567812345678" become
                    ' "123456781234567800000000" and then "12345678-12345678-00000000". A value
                    ' longer than 24 digits keeps everything after position 16 in its last group.
                    _NewBankImportHeaderSumDetail.AccountNumber = Left(_NewBankImportHeaderSumDetail.AccountNumber, 8) + "-" + _NewBankImportHeaderSumDetail.AccountNumber.Substring(8, 8) + "-" + _NewBankImportHeaderSumDetail.AccountNumber.Substring(16)
                End If
                _NewBankImportHeaderSumDetail.Save()

                ' Transactions with no partner account get a BankImportNameParameters entry keyed
                ' by the note text, unless one with that exact NoteRow already exists.
                If _NewBankImportHeaderSumDetail.AccountNumber.Trim.Length = 0 Then
                    ' FindObject here queries the database, not uncommitted objects, so the lookup
                    ' can only see entries already committed.
                    _NewBankImportNameParameters = _Session.FindObject(Of BankImportNameParameters)(CriteriaOperator.Parse("NoteRow=?", _NewBankImportHeaderSumDetail.NoteRow))
                    If _NewBankImportNameParameters Is Nothing Then
                        _NewBankImportNameParameters = New BankImportNameParameters(_Session)
                        _NewBankImportNameParameters.NoteRow = _NewBankImportHeaderSumDetail.NoteRow
                        _NewBankImportNameParameters.Save()
                        ' Committing right away makes the next identical note in the same file
                        ' find this entry instead of creating a duplicate. It also writes every
                        ' sum and detail created so far.
                        _Session.CommitChanges()
                    End If
                End If

            End If
        Loop

        ' Final commit of the remaining parsed objects, then the progress form is closed and the
        ' list is refreshed to show data written by the separate session.
        _Session.CommitChanges()
        _WaitFormClass.FinalWork()
        Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
    End Sub

    ''' <summary>
    ''' Builds the popup for posting one selected detail by hand. The BankImportPopup lives in a new
    ''' object space, so closing the popup without executing leaves nothing behind.
    ''' </summary>
    Private Sub aCreateGLBankRows_CustomizePopupWindowParams(sender As Object, e As DevExpress.ExpressApp.Actions.CustomizePopupWindowParamsEventArgs) Handles aCreateGLBankRows.CustomizePopupWindowParams
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        ' The first selected detail is reloaded in the popup's object space so that it and the new
        ' BankImportPopup share one session.
        Dim _GLRows As BankImportHeaderSumDetail = os.GetObjectByKey(Of BankImportHeaderSumDetail)(TryCast(View.SelectedObjects(0), BankImportHeaderSumDetail).Oid)
        Dim _BankImportPopup As New BankImportPopup(os.Session)
        Dim _CustomerBankAccounts As CustomerBankAccounts
        ' A customer is preselected only when a CustomerBankAccounts record has exactly the
        ' detail's formatted account number.
        _CustomerBankAccounts = os.FindObject(Of CustomerBankAccounts)(CriteriaOperator.Parse("AccountNumber=?", _GLRows.AccountNumber))
        If _CustomerBankAccounts IsNot Nothing Then
            _BankImportPopup.Customers = _CustomerBankAccounts.Customers
        End If
        ' The transaction note is copied so the user sees it in the popup.
        _BankImportPopup.NoteRows = _GLRows.NoteRow

        ' Statements in "HUF" fill AmountHUF, and any other currency fills AmountDEV.
        If _GLRows.BankImportHeaderSum.CurrencyName.ShortName = "HUF" Then
            If _GLRows.CreditAmount <> 0 Then
                _BankImportPopup.AmountHUF = _GLRows.CreditAmount
            End If

            ' Debit is assigned after credit, so if both are non-zero the popup shows the debit
            ' amount.
            If _GLRows.DebitAmount <> 0 Then
                _BankImportPopup.AmountHUF = _GLRows.DebitAmount
            End If
        Else
            If _GLRows.CreditAmount <> 0 Then
                _BankImportPopup.AmountDEV = _GLRows.CreditAmount
            End If

            If _GLRows.DebitAmount <> 0 Then
                _BankImportPopup.AmountDEV = _GLRows.DebitAmount
            End If
        End If

        ' The detail view uses the popup's own object space and is not a root view (the False
        ' argument).
        e.View = Application.CreateDetailView(os, _BankImportPopup, False)
    End Sub

    ''' <summary>
    ''' Creates one GLRows entry from the popup's choices under the selected detail's GLBank and
    ''' commits it in the view's object space.
    ''' </summary>
    Private Sub aCreateGLBankRows_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.PopupWindowShowActionExecuteEventArgs) Handles aCreateGLBankRows.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        Dim _GLRows As BankImportHeaderSumDetail
        Dim _BankImportPopup As BankImportPopup
        Dim _ChartOfAccounts As ChartOfAccounts
        Dim _GLRowsR As GLRows
        ' Both the selected detail and the popup object are fetched into the view's object space
        ' so the new row can reference them there.
        _GLRows = _ObjectSpace.GetObject(TryCast(View.SelectedObjects(0), BankImportHeaderSumDetail))
        _BankImportPopup = _ObjectSpace.GetObject(TryCast(e.PopupWindow.View.SelectedObjects(0), BankImportPopup))

        ' The account picked in the popup becomes the bank-side account of the new row.
        _ChartOfAccounts = _ObjectSpace.GetObject(Of ChartOfAccounts)(_BankImportPopup.ChartOfAccounts)

        _GLRowsR = New GLRows(_ObjectSpace.Session)
        ' The new row is attached to the GLBank of the sum that owns the selected detail.
        _GLRowsR.GLHeader = _GLRows.BankImportHeaderSum.GLBank
        _GLRowsR.Customer = _ObjectSpace.GetObject(_BankImportPopup.Customers)

        ' IC VAT CUST

        If _BankImportPopup.TransactionType = eTransactionType.ICSE Or _BankImportPopup.TransactionType = eTransactionType.ICSE_EO Then
            ' For ICSE and ICSE_EO the picked account is credited and the customer's SupVat
            ' account for the GLBank execution year is debited.
            _GLRowsR.CreditChartOfAccounts = _ChartOfAccounts
            _GLRowsR.DebitChartOfAccounts = _BankImportPopup.Customers.CustomersGLParameters.GetChartOfAccounts(_GLRows.BankImportHeaderSum.GLBank.DateExecution.Year, eVATMode.SupVat)
        End If

        ' IC VAT SUPL

        If _BankImportPopup.TransactionType = eTransactionType.ICSE_E Or _BankImportPopup.TransactionType = eTransactionType.ICSE_C Then
            ' For ICSE_E and ICSE_C the sides swap and the customer's BirVat account is credited.
            ' Any other transaction type leaves both accounts unset.
            _GLRowsR.CreditChartOfAccounts = _BankImportPopup.Customers.CustomersGLParameters.GetChartOfAccounts(_GLRows.BankImportHeaderSum.GLBank.DateExecution.Year, eVATMode.BirVat)
            _GLRowsR.DebitChartOfAccounts = _ChartOfAccounts
        End If

        ' Both amounts are copied, and the popup only filled the one matching the statement
        ' currency.
        _GLRowsR.AmountDEV = _BankImportPopup.AmountDEV
        _GLRowsR.AmountHUF = _BankImportPopup.AmountHUF
        _GLRowsR.Controlling = _BankImportPopup.Controlling
        _GLRowsR.ConnectInfo = _BankImportPopup.ConnectInfo


        _GLRowsR.Save()
        ' Only this commit writes the row; it goes through the view's object space, so the view
        ' sees it without a refresh.
        _ObjectSpace.CommitChanges()
    End Sub

    ''' <summary>
    ''' Generates one GLRows entry for every detail of the selected sum. Accounts, partner type and
    ''' amounts are chosen by whether a customer matches the detail's account and whether the amount
    ''' is credit or debit. Everything is committed at once at the end.
    ''' </summary>
    Private Sub aCreateGLRows_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aCreateGLRows.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' A separate UnitOfWork holds all generated rows, so if an exception stops the loop
        ' nothing is written.
        Dim _nSession As UnitOfWork = New UnitOfWork(_ObjectSpace.Session.DataLayer)
        Dim _BankImportHeaderSum As BankImportHeaderSum = _nSession.GetObjectByKey(Of BankImportHeaderSum)(TryCast(View.SelectedObjects(0), BankImportHeaderSum).Oid)
        Dim _BankImportHeaderSumDetail As BankImportHeaderSumDetail
        Dim _GLRows As GLRows
        Dim _BankImportNameParameters As BankImportNameParameters
        Dim _CustomerBankAccounts As CustomerBankAccounts
        Dim _CustomersGLParameters As CustomersGLParameters

        ' The criteria "1=1" matches every record, so FindObject returns one CustomersGLParameters
        ' entry; its accounts are used for rows with no matched customer.
        _CustomersGLParameters = _nSession.FindObject(Of CustomersGLParameters)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("1=1"))

        ' The progress total is the number of details, and DoWork is called once per loop pass.
        _WaitFormClass.Initwork(1, 1, _BankImportHeaderSum.BankImportHeaderSumDetail.Count)
        For Each _BankImportHeaderSumDetail In _BankImportHeaderSum.BankImportHeaderSumDetail
            _WaitFormClass.DoWork()
            _GLRows = New GLRows(_nSession)
            _GLRows.GLHeader = _BankImportHeaderSum.GLBank

            ' A missing account number skips the lookup, and the row is treated as having no
            ' customer.
            If _BankImportHeaderSumDetail.AccountNumber IsNot Nothing Then
                ' A partner is matched by the account number, as the GLBank rows popup does.
                _CustomerBankAccounts = _nSession.FindObject(Of CustomerBankAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("AccountNumber=?", _BankImportHeaderSumDetail.AccountNumber))
                ' When no CustomerBankAccounts record matches, Customer stays Nothing and the
                ' fallback branch below is taken.
                If _CustomerBankAccounts IsNot Nothing Then
                    _GLRows.Customer = _CustomerBankAccounts.Customers
                End If

            End If
            ' Ha nem találtam megfelelõ ügyfelet
            If _GLRows.Customer Is Nothing Then
                ' Without a customer, an incoming amount (credit) debits the sum's liquid asset
                ' account and credits the general BirVat account for the GLBank execution year.
                If _BankImportHeaderSumDetail.CreditAmount <> 0 Then
                    _GLRows.TransactionType = eTransactionType.ICSE_E
                    ' The second argument 0 is passed unchanged to the liquid asset's
                    ' GetChartOfAccounts, as in every liquid-asset lookup in this method.
                    _GLRows.DebitChartOfAccounts = _BankImportHeaderSum.LiquidAssets.GetChartOfAccounts(_GLRows.GLHeader.DateExecution.Year, 0)
                    _GLRows.CreditChartOfAccounts = _CustomersGLParameters.GetChartOfAccounts(_GLRows.GLHeader.DateExecution.Year, eVATMode.BirVat)
                End If

                ' An outgoing amount (debit) reverses the sides. If both amounts are non-zero,
                ' this block runs last and its values win.
                If _BankImportHeaderSumDetail.DebitAmount <> 0 Then
                    _GLRows.TransactionType = eTransactionType.ICSE_EO
                    _GLRows.DebitChartOfAccounts = _CustomersGLParameters.GetChartOfAccounts(_GLRows.GLHeader.DateExecution.Year, eVATMode.BirVat)
                    _GLRows.CreditChartOfAccounts = _BankImportHeaderSum.LiquidAssets.GetChartOfAccounts(_GLRows.GLHeader.DateExecution.Year, 0)
                End If
                _GLRows.PartnerType = ePartnerType.eNotSet
                _GLRows.CashType = eCashType.NoCash

            Else
                ' With a matched customer, credit is booked as a receivable against the customer's
                ' own BirVat account.
                If _BankImportHeaderSumDetail.CreditAmount <> 0 Then
                    _GLRows.TransactionType = eTransactionType.ICSE_C
                    _GLRows.PartnerType = ePartnerType.eReceivables
                    _GLRows.DebitChartOfAccounts = _BankImportHeaderSum.LiquidAssets.GetChartOfAccounts(_GLRows.GLHeader.DateExecution.Year, 0)
                    _GLRows.CreditChartOfAccounts = _GLRows.Customer.CustomersGLParameters.GetChartOfAccounts(_GLRows.GLHeader.DateExecution.Year, eVATMode.BirVat)
                End If

                ' Debit is booked as a payable against the customer's SupVat account. As above, if
                ' both amounts are set the debit choices overwrite the credit ones.
                If _BankImportHeaderSumDetail.DebitAmount <> 0 Then
                    _GLRows.TransactionType = eTransactionType.ICSE
                    _GLRows.PartnerType = ePartnerType.ePayabels
                    _GLRows.DebitChartOfAccounts = _GLRows.Customer.CustomersGLParameters.GetChartOfAccounts(_GLRows.GLHeader.DateExecution.Year, eVATMode.SupVat)
                    _GLRows.CreditChartOfAccounts = _BankImportHeaderSum.LiquidAssets.GetChartOfAccounts(_GLRows.GLHeader.DateExecution.Year, 0)
                End If
                _GLRows.CashType = eCashType.BankTransfer

            End If
            ' Amounts go to the HUF fields only for "HUF" statements and to the DEV fields
            ' otherwise.
            If _BankImportHeaderSum.CurrencyName.ShortName = "HUF" Then
                ' Here credit takes precedence: when credit is non-zero the debit amount is
                ' ignored, which is the reverse of the account selection above.
                If _BankImportHeaderSumDetail.CreditAmount <> 0 Then
                    _GLRows.AmountHUF = _BankImportHeaderSumDetail.CreditAmount
                    _GLRows.InAmountHUF = _BankImportHeaderSumDetail.CreditAmount
                Else
                    _GLRows.AmountHUF = _BankImportHeaderSumDetail.DebitAmount
                    _GLRows.OutAmountHUF = _BankImportHeaderSumDetail.DebitAmount
                End If
            Else
                If _BankImportHeaderSumDetail.CreditAmount <> 0 Then
                    _GLRows.AmountDEV = _BankImportHeaderSumDetail.CreditAmount
                    _GLRows.InAmountDEV = _BankImportHeaderSumDetail.CreditAmount
                Else
                    _GLRows.AmountDEV = _BankImportHeaderSumDetail.DebitAmount
                    _GLRows.OutAmountDEV = _BankImportHeaderSumDetail.DebitAmount
                End If
            End If
            ' The row is tied back to its source detail, which aFinalGLBank_Import later follows
            ' to reach the GLBank.
            _GLRows.LiquidAssets = _BankImportHeaderSum.LiquidAssets
            _GLRows.GLRowsTypeVAT = eGLRowsTypeVAT.None
            ' Each generated row gets a fresh GUID.
            _GLRows.GLRowsGUID = Guid.NewGuid
            _GLRows.NoteRows = _BankImportHeaderSumDetail.NoteRow
            _GLRows.BankImportHeaderSumDetail = _BankImportHeaderSumDetail
            ' Detail rows without a partner account get a name parameter entry keyed by their
            ' note, as the import does.
            If _BankImportHeaderSumDetail.AccountNumber.Trim.Length = 0 Then
                ' InTransaction also searches objects created earlier in this loop, so repeated
                ' notes reuse one new entry without an intermediate commit. The new entry is
                ' written by the final commit.
                _BankImportNameParameters = _nSession.FindObject(Of BankImportNameParameters)(PersistentCriteriaEvaluationBehavior.InTransaction, CriteriaOperator.Parse("NoteRow=?", _BankImportHeaderSumDetail.NoteRow))
                If _BankImportNameParameters Is Nothing Then
                    _BankImportNameParameters = New BankImportNameParameters(_nSession)
                    _BankImportNameParameters.NoteRow = _BankImportHeaderSumDetail.NoteRow
                End If
            End If
        Next

        ' One commit writes all generated rows and name parameter entries together.
        _nSession.CommitChanges()
        _WaitFormClass.FinalWork()

        Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
    End Sub

    ''' <summary>
    ''' Locks the GLBank behind the selected GLRows row so later imports of its statement are
    ''' refused.
    ''' </summary>
    Private Sub aFinalGLBank_Import_Execute(sender As Object, e As DevExpress.ExpressApp.Actions.SimpleActionExecuteEventArgs) Handles aFinalGLBank_Import.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The first selected row is taken in the view's object space, so changing its GLBank is
        ' committed by that space.
        Dim _GLRowsMain As GLRows = _ObjectSpace.GetObject(Of GLRows)(TryCast(View.SelectedObjects(0), GLRows))
        ' IsEditable False is exactly what the validation loop in aBankImport checks before it
        ' deletes anything.
        _GLRowsMain.BankImportHeaderSumDetail.BankImportHeaderSum.GLBank.IsEditable = False
        _ObjectSpace.CommitChanges()


        ' The confirmation is shown only after the commit succeeded, because an exception would
        ' leave the method earlier.
        System.Windows.Forms.MessageBox.Show("Az aktuális banki kivonathoz tartozó fõkönyvi bejegyzés végledesítésre került.")

    End Sub


    ''' <summary>
    ''' Prepares the split dialog for the selected GLRows row with a GLRowsDivideH object in a new
    ''' object space. If no GLRows row is selected, e.View stays unset.
    ''' </summary>
    Private Sub aGLBankImportsDivideRows_CustomizePopupWindowParams(sender As Object, e As CustomizePopupWindowParamsEventArgs) Handles aGLBankImportsDivideRows.CustomizePopupWindowParams
        Dim os As DevExpress.ExpressApp.Xpo.XPObjectSpace = CType(Application.CreateObjectSpace, DevExpress.ExpressApp.Xpo.XPObjectSpace)
        ' The helper object is created in the popup's object space and is not saved unless that
        ' space is committed.
        Dim _CustObject As GLRowsDivideH = os.CreateObject(Of GLRowsDivideH)()
        Dim _GLRows As GLRows
        _GLRows = TryCast(View.SelectedObjects(0), GLRows)

        If _GLRows IsNot Nothing Then
            ' Payable and receivable rows open the ConnectionDivide layout, prefilled with the
            ' row's customer (re-fetched into the popup space) and partner type.
            If _GLRows.PartnerType = ePartnerType.ePayabels Or _GLRows.PartnerType = ePartnerType.eReceivables Then
                _CustObject.GLRows_Oid = _GLRows.Oid
                _CustObject.row_Customers = os.GetObject(Of Customers)(_GLRows.Customer)
                _CustObject.row_PartnerType = _GLRows.PartnerType
                Dim _newView As DetailView = Application.CreateDetailView(os, "GLRowsDivideH_DetailView_ConnectionDivide", False, _CustObject)
                e.View = _newView
            Else
                ' Other rows carry only the source row's Oid and open the default detail view.
                _CustObject.GLRows_Oid = _GLRows.Oid
                e.View = Application.CreateDetailView(os, "GLRowsDivideH_DetailView", False, _CustObject)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Applies the split chosen in the popup to the selected GLRows row.
    ''' </summary>
    Private Sub aGLBankImportsDivideRows_Execute(sender As Object, e As PopupWindowShowActionExecuteEventArgs) Handles aGLBankImportsDivideRows.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(View.ObjectSpace, XPObjectSpace)
        ' The popup's helper object carries the user's split choices back from the dialog.
        Dim _CustObject As GLRowsDivideH = TryCast(e.PopupWindow.View.SelectedObjects(0), GLRowsDivideH)
        Dim _GLRows As GLRows
        _GLRows = TryCast(View.SelectedObjects(0), GLRows)
        If _GLRows IsNot Nothing Then
            ' DivideRows does the split; it receives the view's object space, the selected row,
            ' the popup's helper object and True.
            _GLRows.DivideRows(_ObjectSpace, _GLRows, _CustObject, True)
        End If

    End Sub

End Class
