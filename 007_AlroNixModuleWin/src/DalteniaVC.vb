' Imports a semicolon-delimited text file attached to a Daltenia record and turns its rows into GL
' account documents with their rows. It also offers an action that lists document numbers it
' cannot find, and one that deletes the documents a record produced. The import and check actions
' read the attachment into a string, count its records in a first pass for the progress form, then
' do the work in a second pass. The import groups consecutive rows by document number and creates
' a header only when no matching one exists. It commits after each document, with validation and
' the global audit flag switched off until the Finally block restores them. Separately, activation
' switches a fixed set of framework controllers off for four list views, and deactivation switches
' them back on.
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.Actions
Imports DevExpress.ExpressApp.Model
Imports DevExpress.ExpressApp.SystemModule
Imports DevExpress.ExpressApp.CloneObject
Imports DevExpress.ExpressApp.Win.Editors
Imports System.ComponentModel
Imports DevExpress.Persistent.Base
Imports DevExpress.ExpressApp.Validation
Imports DevExpress.ExpressApp.Updating
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.ExpressApp.Xpo
Imports DevExpress.Data.Filtering
Imports DevExpress.Xpo

''' <summary>
''' Controller for the Daltenia import detail view: it imports, checks and removes generated GL
''' documents. On the related list views it also switches off toolbar commands.
''' </summary>
Public Class DalteniaVC
    Inherits ViewController

    'XtraCreateObject - Do not modify
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor, so the actions are built and registered before
        ' this component is added to the container.
        Me.New
        Container.Add(Me)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are released only when called through Dispose, not from finalization.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.aCreateGLAccounts_Daltenia = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aCheckName_Daltenia = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        Me.aRemoveGLAccounts_Daltenia = New DevExpress.ExpressApp.Actions.SimpleAction(Me.components)
        '
        'aCreateGLAccounts_Daltenia
        '
        Me.aCreateGLAccounts_Daltenia.Caption = "Create GL Accounts"
        Me.aCreateGLAccounts_Daltenia.ConfirmationMessage = "Do you want to execute ?"
        Me.aCreateGLAccounts_Daltenia.Id = "aCreateGLAccounts_Daltenia"
        Me.aCreateGLAccounts_Daltenia.ImageName = Nothing
        Me.aCreateGLAccounts_Daltenia.Shortcut = Nothing
        Me.aCreateGLAccounts_Daltenia.Tag = Nothing
        Me.aCreateGLAccounts_Daltenia.TargetObjectsCriteria = Nothing
        Me.aCreateGLAccounts_Daltenia.TargetViewId = "Daltenia_DetailView"
        Me.aCreateGLAccounts_Daltenia.ToolTip = Nothing
        Me.aCreateGLAccounts_Daltenia.TypeOfView = Nothing
        '
        'aCheckName_Daltenia
        '
        Me.aCheckName_Daltenia.Caption = "Check names"
        Me.aCheckName_Daltenia.ConfirmationMessage = "Do you want to execute ?"
        Me.aCheckName_Daltenia.Id = "aCheckName_Daltenia"
        Me.aCheckName_Daltenia.ImageName = Nothing
        Me.aCheckName_Daltenia.Shortcut = Nothing
        Me.aCheckName_Daltenia.Tag = Nothing
        Me.aCheckName_Daltenia.TargetObjectsCriteria = Nothing
        Me.aCheckName_Daltenia.TargetViewId = "Daltenia_DetailView"
        Me.aCheckName_Daltenia.ToolTip = Nothing
        Me.aCheckName_Daltenia.TypeOfView = Nothing
        '
        'aRemoveGLAccounts_Daltenia
        '
        Me.aRemoveGLAccounts_Daltenia.Caption = "Remove GL Accounts"
        Me.aRemoveGLAccounts_Daltenia.ConfirmationMessage = "Do you want to execute command ?"
        Me.aRemoveGLAccounts_Daltenia.Id = "aRemoveGLAccounts_Daltenia"
        Me.aRemoveGLAccounts_Daltenia.ImageName = Nothing
        Me.aRemoveGLAccounts_Daltenia.Shortcut = Nothing
        Me.aRemoveGLAccounts_Daltenia.Tag = Nothing
        Me.aRemoveGLAccounts_Daltenia.TargetObjectsCriteria = Nothing
        Me.aRemoveGLAccounts_Daltenia.TargetViewId = "Daltenia_DetailView"
        Me.aRemoveGLAccounts_Daltenia.ToolTip = Nothing
        Me.aRemoveGLAccounts_Daltenia.TypeOfView = Nothing

    End Sub
    Friend WithEvents aCreateGLAccounts_Daltenia As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aCheckName_Daltenia As DevExpress.ExpressApp.Actions.SimpleAction
    Friend WithEvents aRemoveGLAccounts_Daltenia As DevExpress.ExpressApp.Actions.SimpleAction

    ''' <summary>
    ''' Progress form helper shared by the import and check actions; OnActivated replaces it on
    ''' every activation.
    ''' </summary>
    Dim _WaitFormClass As WaitFormClass = New WaitFormClass
    Dim _GridListEditor As GridListEditor
    ''' <summary>
    ''' InitializeComponent must run before RegisterActions, because the three actions exist only
    ''' once it has built them into the components container.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        RegisterActions(components)
    End Sub

#Region "Common"
    Protected Overrides Sub OnActivated()
        ' Organize the actual logic of the Controller here.
        ' You are able to access the Frame and View (if available) and subscribe to their events.
        ' Actions can be accessed through the Controller's Actions property.

        MyBase.OnActivated()
        ' A fresh progress helper per activation, so progress state from an earlier view does not
        ' carry over.
        _WaitFormClass = New WaitFormClass
        ' Each controller is switched off by setting the "" key of its Active list to False.
        ' OnDeactivated sets the same key back to True, so both methods must keep the same key and
        ' the same controller list for each view.
        If View.Id = "Daltenia_InvoiceNameParameters_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ExportController).Active.SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).Active.SetItemValue("", False)
        End If
        If View.Id = "Daltenia_CustomerNameParameters_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ExportController).Active.SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).Active.SetItemValue("", False)
        End If
        If View.Id = "Daltenia_GLAccounts_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ExportController).Active.SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).Active.SetItemValue("", False)

            ' Only this view also turns off object deletion, and OnDeactivated turns it back on
            ' for this view alone.
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", False)
        End If
        If View.Id = "GLHeader_GLRows_ListView_Accounts" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", False)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", False)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ExportController).Active.SetItemValue("", False)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", False)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).Active.SetItemValue("", False)
        End If
        If View.Id = "Daltenia_DetailView" Then
            ' The same handler is attached to all three save commands and detached in
            ' OnDeactivated with identical arguments; if the two sets drift apart, handlers pile
            ' up across activations.
            AddHandler Frame.GetController(Of ModificationsController).SaveAction.Executing, AddressOf SaveAction_Executing
            AddHandler Frame.GetController(Of ModificationsController).SaveAndCloseAction.Executing, AddressOf SaveAction_Executing
            AddHandler Frame.GetController(Of ModificationsController).SaveAndNewAction.Executing, AddressOf SaveAction_Executing
        End If
    End Sub
    ''' <summary>
    ''' Undoes OnActivated view by view; the Id tests must match those in OnActivated exactly, or a
    ''' controller stays disabled after the view closes.
    ''' </summary>
    Protected Overrides Sub OnDeactivated()
        MyBase.OnDeactivated()

        If View.Id = "Daltenia_InvoiceNameParameters_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ExportController).Active.SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).Active.SetItemValue("", True)
        End If
        If View.Id = "Daltenia_CustomerNameParameters_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ExportController).Active.SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).Active.SetItemValue("", True)
        End If
        If View.Id = "Daltenia_GLAccounts_ListView" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ExportController).Active.SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).Active.SetItemValue("", True)
            Frame.GetController(Of DeleteObjectsViewController).Active.SetItemValue("", True)
        End If
        If View.Id = "GLHeader_GLRows_ListView_Accounts" Then
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of LinkUnlinkController).Active.SetItemValue("", True)
            Frame.GetController(Of CloneObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of NewObjectViewController).Active.SetItemValue("", True)
            Frame.GetController(Of ListViewProcessCurrentObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.OpenObjectController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.SystemModule.ExportController).Active.SetItemValue("", True)
            Frame.GetController(Of RecordsNavigationController).Active.SetItemValue("", True)
            Frame.GetController(Of DevExpress.ExpressApp.Win.SystemModule.PrintingController).Active.SetItemValue("", True)
        End If
        If View.Id = "Daltenia_DetailView" Then
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAction.Executing, AddressOf SaveAction_Executing
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAndCloseAction.Executing, AddressOf SaveAction_Executing
            RemoveHandler Frame.GetController(Of ModificationsController).SaveAndNewAction.Executing, AddressOf SaveAction_Executing
        End If
    End Sub
    Protected Overrides Sub OnViewControlsCreated()
        MyBase.OnViewControlsCreated()
        ' Access and customize the target View control.


    End Sub
#End Region
    Public Sub SaveAction_Executing(sender As Object, e As System.ComponentModel.CancelEventArgs)
    End Sub
#Region "Modules"
    ''' <summary>
    ''' Import action. It works in its own object space, so the detail view's unsaved state is not
    ''' touched, and it commits each finished document before starting the next.
    ''' </summary>
    Private Sub aCreateGLAccounts_Daltenia_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCreateGLAccounts_Daltenia.Execute
        Dim _ObjectSpace As XPObjectSpace = Application.CreateObjectSpace
        ' Assumes the detail view has a current object; GetObject brings that record into the new
        ' object space so its references can be used with objects created there.
        Dim _Daltenia As Daltenia = _ObjectSpace.GetObject(TryCast(View.SelectedObjects(0), Daltenia))
        Dim iRecCount As Long = 0
        ' Without an attached file nothing is imported; the object space is released here because
        ' the Finally block below is not yet in effect.
        If _Daltenia.ExcelFile Is Nothing Then _ObjectSpace.Dispose() : Exit Sub
        Dim _GLAccount As GLAccounts = Nothing
        Dim _GLRows As GLRows
        Dim _VAT As VAT
        Dim newGLDocumentNumber As String = ""
        Dim oldGLDocumentNumber As String = ""
        Dim oldIncome As String = ""

        Dim stream = New System.IO.MemoryStream
        ' The attachment is written to memory and decoded as Windows-1250 text; holding the whole
        ' content in cLine lets both parser passes start from the beginning.
        _Daltenia.ExcelFile.SaveToStream(stream)
        Dim reader As System.IO.StreamReader = New System.IO.StreamReader(stream, System.Text.Encoding.GetEncoding(1250))
        Dim cLine As String = ""
        Dim currentRow As String()
        Dim lNewGLAccounts As Boolean = False
        stream.Seek(0, IO.SeekOrigin.Begin)
        cLine = reader.ReadToEnd

        reader.Close()
        stream.Close()

        ' Counting pass: it only sets the record total for the progress form. Lines the parser
        ' rejects are skipped and not counted, matching the second pass, where DoWork also runs
        ' only after a successful read.
        Using MyReader As New FileIO.TextFieldParser(New System.IO.StringReader(cLine))
            MyReader.TextFieldType = FileIO.FieldType.Delimited
            MyReader.SetDelimiters(";")
            ' Process one line at a time.
            Do While Not MyReader.EndOfData
                Try
                    currentRow = MyReader.ReadFields()
                    iRecCount = iRecCount + 1
                Catch ex As FileIO.MalformedLineException
                End Try
            Loop
        End Using

        Try
            ' Validation on save and the global audit flag are switched off for the bulk import;
            ' the Finally block restores both whether the import succeeds or fails.
            Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
            GLOBAL_HAS_Audit = False
            Using MyReader As New FileIO.TextFieldParser(New System.IO.StringReader(cLine))
                MyReader.TextFieldType = FileIO.FieldType.Delimited
                MyReader.SetDelimiters(";")
                MyReader.TrimWhiteSpace = True
                _WaitFormClass.Initwork(1, 1, iRecCount)
                ' Process one line at a time.
                Do While Not MyReader.EndOfData
                    Try
                        currentRow = MyReader.ReadFields()
                        _WaitFormClass.DoWork()
                        ' LineNumber holds the number of the next line to read, so after the first
                        ' record it is 2 and that header record is skipped. After the last line it
                        ' is -1, and the second test keeps that final record.
                        If MyReader.LineNumber > 2 Or MyReader.LineNumber = -1 Then
                            ' Spaces are removed from the document number in column 3, so "12 345"
                            ' and "12345" group into the same document.
                            newGLDocumentNumber = Replace(currentRow(3).ToString, " ", "")
                            ' Consecutive rows sharing a document number form one document; a
                            ' change of number closes the previous document by recalculating its
                            ' totals and committing it.
                            If oldGLDocumentNumber <> newGLDocumentNumber Then
                                If oldGLDocumentNumber <> "" Then
                                    If Not _GLAccount Is Nothing Then
                                        _GLAccount.RecalculateTotal(False)
                                        ' Committing at each boundary means a later failure leaves
                                        ' the earlier documents saved.
                                        _ObjectSpace.CommitChanges()
                                    End If
                                End If
                                lNewGLAccounts = False
                                ' Looks for an existing non-editable document with the same source
                                ' customer and number. The final True makes the search include
                                ' objects created but not yet committed in this object space, so a
                                ' number that reappears later in the file is still found.
                                _GLAccount = _ObjectSpace.FindObject(Of GLAccounts)(CriteriaOperator.Parse("CustomersFrom=? and DocumentNumber=? and PartnerType=0 and IsEditable=False", _Daltenia.CustomersFrom, newGLDocumentNumber), True)
                                ' Only when no document exists is a new header built and
                                ' lNewGLAccounts set. For an existing one, lNewGLAccounts stays
                                ' False and its rows are skipped below, so a second run of the
                                ' import does not add the rows again.
                                If _GLAccount Is Nothing Then
                                    lNewGLAccounts = True
                                    _GLAccount = _ObjectSpace.CreateObject(Of GLAccounts)()
                                    _GLAccount.ConnectInfo = newGLDocumentNumber
                                    ' The currency comes from column 18 by short name, falling
                                    ' back to the currency whose short name is HUF when that name
                                    ' is not found.
                                    _GLAccount.CurrencyName = _ObjectSpace.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName=?", currentRow(18).ToString))
                                    If _GLAccount.CurrencyName Is Nothing Then
                                        _GLAccount.CurrencyName = _ObjectSpace.FindObject(Of CurrencyName)(CriteriaOperator.Parse("ShortName='HUF'", currentRow(18).ToString))
                                    End If
                                    _GLAccount.Customers = _Daltenia.Customers_ATM
                                    ' The customer defaults to the ATM customer and is switched to
                                    ' the cash customer only when column 0 reads KPS; HKS keeps
                                    ' the ATM customer.
                                    If currentRow(0).ToString = "KPS" Then _GLAccount.Customers = _Daltenia.Customers_Cash
                                    If currentRow(0).ToString = "HKS" Then _GLAccount.Customers = _Daltenia.Customers_ATM
                                    _GLAccount.CustomersFrom = _Daltenia.CustomersFrom
                                    ' The payment option follows from comparing the chosen
                                    ' customer's Oid with the cash customer's, so it must come
                                    ' after the customer is set.
                                    If _GLAccount.Customers.Oid = _Daltenia.Customers_Cash.Oid Then
                                        _GLAccount.PaymentOption = _ObjectSpace.FindObject(Of PaymentOption)(CriteriaOperator.Parse("ShortName='Készpénz'"))
                                    Else
                                        _GLAccount.PaymentOption = _ObjectSpace.FindObject(Of PaymentOption)(CriteriaOperator.Parse("ShortName='Átutalás'"))
                                    End If

                                    ' Columns 5 to 7 are assigned as strings and rely on VB's
                                    ' implicit conversion to dates under the current culture.
                                    _GLAccount.DateCreated = currentRow(5)
                                    _GLAccount.DateExecution = currentRow(6)
                                    _GLAccount.DatePayment = currentRow(7)
                                    _GLAccount.DocumentNumber = _GLAccount.ConnectInfo
                                    _GLAccount.GLDocumentType = eGLDocumentType.eGLAccount
                                    ' Stamping the Daltenia Oid here is what lets the remove
                                    ' action find and delete every document this record produced.
                                    _GLAccount.ImportedOther = _Daltenia.Oid
                                    ' IsEditable False matches the criteria of the lookup above,
                                    ' so a later run finds these documents again.
                                    _GLAccount.IsEditable = False
                                    _GLAccount.IsStorno = False
                                    _GLAccount.NoteHeader = ""
                                    _GLAccount.PartnerType = ePartnerType.Forgalmi
                                    _GLAccount.VATAvowalType = eVATAvowalType.None

                                End If
                                oldGLDocumentNumber = newGLDocumentNumber
                            Else
                            End If
                            ' Rows are added only to headers created in this run, never to
                            ' documents that already existed.
                            If Not _GLAccount Is Nothing And lNewGLAccounts Then
                                ' _aritm is the total of columns 13 and 16 divided by the column
                                ' 17 amount, rounded to four decimals; it stays 1 when column 17
                                ' is zero. Example: 1000 and 270 against 5 give 1270 / 5 = 254, so
                                ' the base row gets 1000 / 254 = 3.937 and the VAT row 270 / 254 =
                                ' 1.063, which add back up to 5.
                                Dim _aritm As Double = 1.0
                                If Val(GeneralFunction.SQLNum(currentRow(17))) <> 0 Then
                                    _aritm = Math.Round((Val(GeneralFunction.SQLNum(currentRow(13))) + Val(GeneralFunction.SQLNum(currentRow(16)))) / Val(GeneralFunction.SQLNum(currentRow(17))), 4, MidpointRounding.AwayFromZero)
                                End If
                                _GLRows = _ObjectSpace.CreateObject(Of GLRows)()
                                _GLRows.GLHeader = _GLAccount
                                ' Column 13 is the amount of the base row. AmountDEV is left as is
                                ' here when column 17 is zero, whereas the VAT row below sets it
                                ' to 0 first.
                                _GLRows.AmountHUF = Val(GeneralFunction.SQLNum(currentRow(13)))
                                If Val(GeneralFunction.SQLNum(currentRow(17))) <> 0 Then
                                    _GLRows.AmountDEV = Math.Round(_GLRows.AmountHUF / _aritm, 4, MidpointRounding.AwayFromZero)
                                End If

                                _GLRows.ConnectInfo = _GLAccount.ConnectInfo
                                _GLRows.Controlling = Nothing
                                _GLRows.CostHolder = _Daltenia.CostHolder
                                _GLRows.CostPlace = Nothing
                                ' Column 11 picks the side. With K, the column 8 account for the
                                ' execution year goes to credit and the customer's GL parameter
                                ' account to debit. With T the sides swap, and any other value
                                ' leaves both accounts unset.
                                If currentRow(11) = "K" Then
                                    _GLRows.CreditChartOfAccounts = _ObjectSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountYear=? and AccountNumber=?", Year(_GLAccount.DateExecution), currentRow(8).ToString))
                                    _GLRows.DebitChartOfAccounts = _GLAccount.Customers.CustomersGLParameters.GetChartOfAccounts(Year(_GLAccount.DateExecution), eVATMode.Tartalmaz)
                                ElseIf currentRow(11) = "T" Then

                                    _GLRows.DebitChartOfAccounts = _ObjectSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountYear=? and AccountNumber=?", Year(_GLAccount.DateExecution), currentRow(8).ToString))
                                    _GLRows.CreditChartOfAccounts = _GLAccount.Customers.CustomersGLParameters.GetChartOfAccounts(Year(_GLAccount.DateExecution), eVATMode.Tartalmaz)

                                End If
                                _GLRows.Customer = _GLAccount.Customers
                                _GLRows.DateExecution = _GLAccount.DateExecution
                                _GLRows.DateVAT = _GLAccount.DateExecution
                                _GLRows.GLRowsType = eGLRowsType.Egyéb
                                _GLRows.GLRowsTypeVAT = eGLRowsTypeVAT.None
                                _GLRows.NoteRows = currentRow(12).ToString
                                _GLRows.PartnerType = ePartnerType.Forgalmi
                                ' RowIndex comes from column 4, and the VAT row takes that value
                                ' plus one so it follows its base row.
                                _GLRows.RowIndex = Val(currentRow(4))
                                _GLRows.TransactionType = eTransactionType.Egyéb
                                ' The VAT entry is found by the key in column 14 and reused for
                                ' the VAT row; when none matches, neither row gets a VAT value.
                                _VAT = _ObjectSpace.FindObject(Of VAT)(CriteriaOperator.Parse("VATBag=?", currentRow(14)))
                                If Not _VAT Is Nothing Then
                                    _GLRows.VAT = _VAT
                                End If
                                ' A second, VAT-type row is added only when the VAT amount in
                                ' column 16 is positive; its account comes from column 15 under
                                ' the same K and T rule.
                                If Val(GeneralFunction.SQLNum(currentRow(16))) > 0 Then
                                    _GLRows = _ObjectSpace.CreateObject(Of GLRows)()
                                    _GLRows.GLHeader = _GLAccount
                                    _GLRows.AmountDEV = 0
                                    _GLRows.AmountHUF = Val(GeneralFunction.SQLNum(currentRow(16)))
                                    If Val(GeneralFunction.SQLNum(currentRow(17))) <> 0 Then
                                        _GLRows.AmountDEV = Math.Round(_GLRows.AmountHUF / _aritm, 4, MidpointRounding.AwayFromZero)
                                    End If

                                    _GLRows.ConnectInfo = _GLAccount.ConnectInfo

                                    _GLRows.CostHolder = _Daltenia.CostHolder
                                    If currentRow(11) = "K" Then
                                        _GLRows.CreditChartOfAccounts = _ObjectSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountYear=? and AccountNumber=?", Year(_GLAccount.DateExecution), currentRow(15).ToString))
                                        _GLRows.DebitChartOfAccounts = _GLAccount.Customers.CustomersGLParameters.GetChartOfAccounts(Year(_GLAccount.DateExecution), eVATMode.Tartalmaz)
                                    ElseIf currentRow(11) = "T" Then

                                        _GLRows.DebitChartOfAccounts = _ObjectSpace.FindObject(Of ChartOfAccounts)(CriteriaOperator.Parse("AccountYear=? and AccountNumber=?", Year(_GLAccount.DateExecution), currentRow(15).ToString))
                                        _GLRows.CreditChartOfAccounts = _GLAccount.Customers.CustomersGLParameters.GetChartOfAccounts(Year(_GLAccount.DateExecution), eVATMode.Tartalmaz)

                                    End If
                                    _GLRows.Customer = _GLAccount.Customers
                                    _GLRows.DateExecution = _GLAccount.DateExecution
                                    _GLRows.DateVAT = _GLAccount.DateExecution
                                    _GLRows.GLRowsType = eGLRowsType.Egyéb
                                    _GLRows.GLRowsTypeVAT = eGLRowsTypeVAT.eVATRow
                                    _GLRows.NoteRows = ""
                                    _GLRows.PartnerType = ePartnerType.Forgalmi
                                    _GLRows.RowIndex = Val(currentRow(4)) + 1
                                    If Not _VAT Is Nothing Then
                                        _GLRows.VAT = _VAT
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As FileIO.MalformedLineException

                    End Try
                Loop
                ' The last document never meets a change of number inside the loop, so its totals
                ' are recalculated here before the final commit.
                If Not _GLAccount Is Nothing Then
                    _GLAccount.RecalculateTotal(False)
                End If

                _ObjectSpace.CommitChanges()
                _WaitFormClass.FinalWork()

            End Using
        Catch ex As Exception
            ' Documents committed before the failure stay saved; the current uncommitted one is
            ' dropped when the object space is disposed in Finally.
            _WaitFormClass.FinalWork()
            MsgBox(ex.Message, MsgBoxStyle.Critical, Nothing)
        Finally
            GLOBAL_HAS_Audit = True
            Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
            _ObjectSpace.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Check action: parses the file the same way as the import but only looks documents up,
    ''' printing each missing number to the debug output; nothing is created or committed.
    ''' </summary>
    Private Sub aCheckName_Daltenia_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aCheckName_Daltenia.Execute
        Dim _ObjectSpace As XPObjectSpace = Application.CreateObjectSpace
        Dim _Daltenia As Daltenia = _ObjectSpace.GetObject(TryCast(View.SelectedObjects(0), Daltenia))
        Dim iRecCount As Long = 0
        If _Daltenia.ExcelFile Is Nothing Then _ObjectSpace.Dispose() : Exit Sub
        Dim _GLAccount As GLAccounts
        Dim _GLRows As GLRows
        Dim _VAT As VAT
        Dim newGLDocumentNumber As String
        Dim k As Long = 1
        Dim stream = New System.IO.MemoryStream
        _Daltenia.ExcelFile.SaveToStream(stream)
        Dim reader As System.IO.StreamReader = New System.IO.StreamReader(stream, System.Text.Encoding.GetEncoding(1250))
        Dim cLine As String = ""
        Dim currentRow As String()
        stream.Seek(0, IO.SeekOrigin.Begin)
        cLine = reader.ReadToEnd

        reader.Close()
        stream.Close()

        Using MyReader As New FileIO.TextFieldParser(New System.IO.StringReader(cLine))
            MyReader.TextFieldType = FileIO.FieldType.Delimited
            MyReader.SetDelimiters(";")
            ' Process one line at a time.
            Do While Not MyReader.EndOfData
                Try
                    currentRow = MyReader.ReadFields()
                    iRecCount = iRecCount + 1
                Catch ex As FileIO.MalformedLineException
                End Try
            Loop
        End Using

        Try
            Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", False)
            GLOBAL_HAS_Audit = False
            Using MyReader As New FileIO.TextFieldParser(New System.IO.StringReader(cLine))
                MyReader.TextFieldType = FileIO.FieldType.Delimited
                MyReader.SetDelimiters(";")
                MyReader.TrimWhiteSpace = True
                _WaitFormClass.Initwork(1L, 1L, iRecCount)
                ' Process one line at a time.
                Do While Not MyReader.EndOfData
                    Try
                        currentRow = MyReader.ReadFields()
                        _WaitFormClass.DoWork()
                        If MyReader.LineNumber > 2 Or MyReader.LineNumber = -1 Then
                            newGLDocumentNumber = Replace(currentRow(3).ToString, " ", "")
                            ' Unlike the import lookup, this one does not filter on IsEditable, so
                            ' a matching editable document also counts as found.
                            _GLAccount = _ObjectSpace.FindObject(Of GLAccounts)(CriteriaOperator.Parse("CustomersFrom=? and DocumentNumber=? and PartnerType=0", _Daltenia.CustomersFrom, newGLDocumentNumber), True)
                            If _GLAccount Is Nothing Then

                                ' Missing numbers are counted with k in four digits; the first
                                ' prints as "0001. " followed by the number. A document spanning
                                ' several rows is printed once for each of its rows.
                                Debug.Print(String.Format("{0:0000}. {1}", k, newGLDocumentNumber))
                                k = k + 1
                            End If
                        End If
                    Catch ex As FileIO.MalformedLineException

                    End Try
                Loop

                _WaitFormClass.FinalWork()

            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Nothing)
        Finally
            GLOBAL_HAS_Audit = True
            Frame.GetController(Of PersistenceValidationController).Active.SetItemValue("", True)
            _ObjectSpace.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Remove action: deletes every GLAccounts whose ImportedOther holds the selected Daltenia's
    ''' Oid, as stamped by the import.
    ''' </summary>
    Private Sub aRemoveGLAccounts_Daltenia_Execute(sender As Object, e As SimpleActionExecuteEventArgs) Handles aRemoveGLAccounts_Daltenia.Execute
        Dim _ObjectSpace As XPObjectSpace = TryCast(Me.View.ObjectSpace, XPObjectSpace)
        ' A separate UnitOfWork on the view's data layer deletes and commits at once, apart from
        ' any unsaved changes in the view's own object space.
        Dim uow As UnitOfWork = New UnitOfWork(_ObjectSpace.Session.DataLayer)
        Dim _Daltenia As Daltenia = TryCast(Me.View.SelectedObjects(0), Daltenia)
        Dim glacc As New XPCollection(Of GLAccounts)(uow, CriteriaOperator.Parse("ImportedOther=?", _Daltenia.Oid))
        uow.Delete(glacc)
        uow.CommitChanges()
        uow.Dispose()
        ' The view's object space does not see the deletion made through the separate UnitOfWork,
        ' so the refresh reloads its data.
        Frame.GetController(Of DevExpress.ExpressApp.SystemModule.RefreshController).RefreshAction.DoExecute()
    End Sub
#End Region
End Class
