' Rebuilds the balance records for one combination of CustomersFrom, Customers, partner type and
' ConnectInfo: a single PCIGroup and its PCIDetail rows. ReconfigurePCI runs in a fixed order on
' one UnitOfWork. It fills in missing account ConnectInfo, detaches and deletes the old group and
' details with raw SQL, then builds details from non-editable GL accounts, from unlinked invoices
' (receivables) or registry headers (payables), and from GL document rows. Every detail hangs on
' one group, created by the first source that yields a record, and the group's DEV and HUF
' balances are the running sum of the details. Finally it copies group state to the details,
' records the latest bank, cassa or compensation date, and spreads the paid HUF amount over the
' invoice installments or registry bank transfers. CorrectPCI only acts on registry headers,
' walking their audit trail.
Imports System.Data.SqlClient
Imports DevExpress.Xpo
Imports DevExpress.Data.Filtering
Imports System.Reflection
Imports DevExpress.Persistent.Base
Imports System
Imports System.Linq
Imports DevExpress.ExpressApp
Imports DevExpress.Persistent.Base.General
Imports DevExpress.Persistent.BaseImpl
Imports System.ComponentModel

Public Module GLFunctions
    ''' <summary>
    ''' Returns at once, with nothing changed, when the customer, the source or the partner type is
    ''' missing. A Nothing ConnectInfo becomes an empty string, so every later criteria and SQL
    ''' comparison matches it against ''. Each phase ends with CommitChanges, so a failure part-way
    ''' leaves the earlier phases committed. The catch block logs the error and does not rethrow it,
    ''' so the caller is not told that the rebuild stopped.
    ''' </summary>
    Public Sub ReconfigurePCI(ByVal _uow As UnitOfWork, ByVal _CustomersFrom As CustomersFrom, ByVal _Customers As Customers, ByVal _PartnerType As ePartnerType, ByVal _ConnectInfo As String)
        If _Customers Is Nothing Then Exit Sub
        If _CustomersFrom Is Nothing Then Exit Sub
        If _PartnerType = ePartnerType.eNotSet Then Exit Sub
        If _ConnectInfo Is Nothing Then _ConnectInfo = ""

        Try

            ' xPCI is reused as the detail under construction in each loop below. xPCIGroup ends
            ' up as the one group that all new details share.
            Dim xPCI As PCIDetail = Nothing
            Dim dsPCI As PCIDetail = Nothing

            Dim xPCIGroup As PCIGroup = Nothing
            Dim xGLAccounts As GLAccounts = Nothing
            Dim xGLRows As GLRows = Nothing
            Dim xInvoiceHeader As InvoiceHeader = Nothing
            Dim xRegistryHeader As RegistryHeader = Nothing
            Dim xCurrencyName As CurrencyName = Nothing

            ' These three locals carry the currency and dates of the last account, invoice or
            ' registry header processed. The GL-row phase uses them to decide how to fill the
            ' account-side fields and which amount columns to read.
            Dim xDateExecution As Date
            Dim xDatePayment As Date

            ' Every GL account whose ConnectInfo is null or empty gets its own DocumentNumber as
            ' ConnectInfo, so it can match the ConnectInfo filters used below. The update runs as
            ' raw SQL, one statement per account, with single quotes in the document number
            ' doubled.
            Dim xGLAccountsCollection As XPCollection(Of GLAccounts) = New XPCollection(Of GLAccounts)(_uow, CriteriaOperator.Parse("IsNull(ConnectInfo)=True or ConnectInfo=''"))
            For Each xGLAccounts In xGLAccountsCollection
                Select Case GeneralFunction.GLOBAL_SQLType
                    Case eSQLType.PostgreSQL
                        ' PostgreSQL needs table and column names in double quotes. The MSSQL and
                        ' MySQL branch uses bare names. Any other GLOBAL_SQLType value runs no
                        ' update here.
                        _uow.ExecuteNonQuery("update ""GLAccounts"" set ""ConnectInfo""='" & Replace(xGLAccounts.DocumentNumber, "'", "''") & "' Where ""Oid""='" & xGLAccounts.Oid.ToString & "'")
                    Case eSQLType.MSSQL, eSQLType.MySQL
                        _uow.ExecuteNonQuery("update GLAccounts set ConnectInfo='" & Replace(xGLAccounts.DocumentNumber, "'", "''") & "' Where Oid='" & xGLAccounts.Oid.ToString & "'")
                End Select

            Next
            ' Committed before the next query, so the account collection read later sees the new
            ' ConnectInfo values.
            _uow.CommitChanges()

            ' Finds the existing groups for this key. InTransaction evaluation also takes into
            ' account objects already changed in this unit of work.
            Dim xPCIGroupCollection As XPCollection(Of PCIGroup) = New XPCollection(Of PCIGroup)(PersistentCriteriaEvaluationBehavior.InTransaction, _uow, CriteriaOperator.Parse("CustomersFrom.Oid=? and Customers.Oid=? and PartnerType=? and ConnectInfo=?", _CustomersFrom.Oid, _Customers.Oid, _PartnerType, _ConnectInfo))
            For Each xPCIGroup In xPCIGroupCollection
                Select Case GeneralFunction.GLOBAL_SQLType
                    Case eSQLType.PostgreSQL
                        ' Invoices and aging rows that still point at an old group are set to Null
                        ' before the groups are deleted below, so no row is left referencing a
                        ' removed group.
                        _uow.ExecuteNonQuery("update ""InvoiceHeader"" set ""PCIGroup""=Null Where ""PCIGroup""='" & xPCIGroup.Oid.ToString & "'")
                        _uow.ExecuteNonQuery("update ""PCIGroupAging"" set ""PCIGroup""=Null Where ""PCIGroup""='" & xPCIGroup.Oid.ToString & "'")
                        _uow.CommitChanges()
                    Case Else
                        _uow.ExecuteNonQuery("update InvoiceHeader set PCIGroup=Null Where PCIGroup='" & xPCIGroup.Oid.ToString & "'")
                        _uow.ExecuteNonQuery("update PCIGroupAging set PCIGroup=Null Where PCIGroup='" & xPCIGroup.Oid.ToString & "'")
                        _uow.CommitChanges()
                End Select
            Next

            ' Details are deleted before groups, because details reference their group. Both
            ' deletes use the same four-part key. The partner type is appended as its numeric enum
            ' value, and only ConnectInfo needs quote doubling.
            Dim sqlText As String = ""
            Select Case GeneralFunction.GLOBAL_SQLType
                Case eSQLType.PostgreSQL
                    sqlText = "delete from ""PCIDetail"" where ""CustomersFrom""='" & _CustomersFrom.Oid.ToString & "' and"
                    sqlText &= " ""Customers""='" & _Customers.Oid.ToString & "' and"
                    sqlText &= " ""PartnerType""=" & _PartnerType & " and"
                    sqlText &= " ""ConnectInfo""='" & Replace(_ConnectInfo, "'", "''") & "'"
                    _uow.ExecuteNonQuery(sqlText)
                    sqlText = "delete from ""PCIGroup"" where ""CustomersFrom""='" & _CustomersFrom.Oid.ToString & "' and"
                    sqlText &= " ""Customers""='" & _Customers.Oid.ToString & "' and"
                    sqlText &= " ""PartnerType""=" & _PartnerType & " and"
                    sqlText &= " ""ConnectInfo""='" & Replace(_ConnectInfo, "'", "''") & "'"
                    _uow.ExecuteNonQuery(sqlText)
                Case Else
                    sqlText = "delete from PCIDetail where CustomersFrom='" & _CustomersFrom.Oid.ToString & "' and"
                    sqlText &= " Customers='" & _Customers.Oid.ToString & "' and"
                    sqlText &= " PartnerType=" & _PartnerType & " and"
                    sqlText &= " ConnectInfo='" & Replace(_ConnectInfo, "'", "''") & "'"
                    _uow.ExecuteNonQuery(sqlText)
                    sqlText = "delete from PCIGroup where CustomersFrom='" & _CustomersFrom.Oid.ToString & "' and"
                    sqlText &= " Customers='" & _Customers.Oid.ToString & "' and"
                    sqlText &= " PartnerType=" & _PartnerType & " and"
                    sqlText &= " ConnectInfo='" & Replace(_ConnectInfo, "'", "''") & "'"
                    _uow.ExecuteNonQuery(sqlText)
            End Select
            _uow.CommitChanges()
            ' The foreach above leaves xPCIGroup set to the last old group. Resetting it to
            ' Nothing makes the first source below create a fresh group instead of attaching to a
            ' deleted one.
            xPCIGroup = Nothing
            xPCI = Nothing



            ' Only non-deleted, non-editable accounts that match the full key become details of
            ' type "01-Account". Each account adds its gross DEV and HUF amounts to both its own
            ' detail and the shared group.
            Dim AccountsPayable As XPCollection(Of GLAccounts) = New XPCollection(Of GLAccounts)(PersistentCriteriaEvaluationBehavior.InTransaction, _uow, CriteriaOperator.Parse("IsDeleted=False and CustomersFrom.Oid=? and Customers.Oid=? and PartnerType=? and ConnectInfo=? and IsEditable=False", _CustomersFrom.Oid, _Customers.Oid, _PartnerType, _ConnectInfo))
            For Each xGLAccounts In AccountsPayable
                xPCI = New PCIDetail(_uow)
                xPCI.GLAccounts = xGLAccounts

                xPCI.MainType = "01-Account"
                xPCI.CustomersFrom = _uow.GetObjectByKey(Of CustomersFrom)(_CustomersFrom.Oid)
                xPCI.Customers = _uow.GetObjectByKey(Of Customers)(_Customers.Oid)
                xPCI.PartnerType = _PartnerType
                xPCI.ConnectInfo = _ConnectInfo
                xPCI.DocumentNumber = xGLAccounts.DocumentNumber
                xPCI.CurrencyName = xGLAccounts.CurrencyName
                xPCI.DateExecution = xGLAccounts.DateExecution
                xPCI.DateCreated = xGLAccounts.DateCreated
                xPCI.DateExecution_Account = xGLAccounts.DateExecution
                xPCI.DatePayment_Account = xGLAccounts.DatePayment
                ' An account with no PaymentOption is treated as InTransfer. The same default is
                ' used for the group and for invoices.
                If xGLAccounts.PaymentOption Is Nothing Then
                    xPCI.Paymode_Account = ePayMode.InTransfer
                Else
                    xPCI.Paymode_Account = xGLAccounts.PaymentOption.PayMode
                End If
                xPCI.CurrencyName_Account = xGLAccounts.CurrencyName
                xPCI.AmountDEV_Account = xGLAccounts.AmountDEVBrutto
                xPCI.AmountHUF_Account = xGLAccounts.AmountHUFBrutto

                xCurrencyName = xGLAccounts.CurrencyName
                xDateExecution = xGLAccounts.DateExecution
                xDatePayment = xGLAccounts.DatePayment


                ' The registry number comes from the imported registry header when there is one,
                ' and from the account's own RegistryNumber otherwise.
                If xGLAccounts.ImportedRegistryHeader IsNot Nothing Then
                    xPCI.RegistryNumber = xGLAccounts.ImportedRegistryHeader.RegistryNumber
                Else
                    xPCI.RegistryNumber = xGLAccounts.RegistryNumber
                End If


                ' Only the first account creates the group. Its document number, note, currency,
                ' dates, pay mode and gross amounts become the group's account-side fields. Later
                ' accounts only add to the group balances.
                If xPCIGroup Is Nothing Then
                    ''Group
                    xPCIGroup = New PCIGroup(_uow)
                    xPCIGroup.CustomersFrom = _uow.GetObjectByKey(Of CustomersFrom)(_CustomersFrom.Oid)
                    xPCIGroup.Customers = _uow.GetObjectByKey(Of Customers)(_Customers.Oid)
                    xPCIGroup.PartnerType = _PartnerType
                    xPCIGroup.ConnectInfo = _ConnectInfo
                    xPCIGroup.DocumentNumber = xGLAccounts.DocumentNumber
                    xPCIGroup.Description = xGLAccounts.NoteHeader
                    xPCIGroup.GLAccounts = xGLAccounts
                    xPCIGroup.CurrencyName = xCurrencyName

                    xPCIGroup.CurrencyName_Account = xCurrencyName
                    xPCIGroup.DateCreated_Account = xGLAccounts.DateCreated
                    xPCIGroup.DateExecution_Account = xDateExecution
                    xPCIGroup.DatePayment_Account = xGLAccounts.DatePayment
                    If xGLAccounts.PaymentOption Is Nothing Then
                        xPCIGroup.Paymode_Account = ePayMode.InTransfer
                    Else
                        xPCIGroup.Paymode_Account = xGLAccounts.PaymentOption.PayMode
                    End If
                    xPCIGroup.AmountDEV_Account = xGLAccounts.AmountDEVBrutto
                    xPCIGroup.AmountHUF_Account = xGLAccounts.AmountHUFBrutto

                    If xGLAccounts.ImportedRegistryHeader IsNot Nothing Then
                        xPCIGroup.RegistryNumber = xGLAccounts.ImportedRegistryHeader.RegistryNumber
                    Else
                        xPCIGroup.RegistryNumber = xGLAccounts.RegistryNumber
                    End If

                    ' For payables the group is linked to the account's imported registry header,
                    ' otherwise to its imported invoice. These links decide which installment
                    ' allocation runs at the end of the method.
                    If xGLAccounts.PartnerType = ePartnerType.ePayabels Then
                        xPCIGroup.RegistryHeader = xGLAccounts.ImportedRegistryHeader
                    Else
                        xPCIGroup.InvoiceHeader = xGLAccounts.ImportedInvoice
                    End If

                End If
                xPCI.PCIGroup = xPCIGroup

                xPCI.BallanceDEV += xGLAccounts.AmountDEVBrutto
                xPCI.BallanceHUF += xGLAccounts.AmountHUFBrutto
                xPCIGroup.BallanceDEV += xGLAccounts.AmountDEVBrutto
                xPCIGroup.BallanceHUF += xGLAccounts.AmountHUFBrutto

                ' The imported invoice is pointed at the new group, replacing the link that was
                ' cleared earlier.
                If xGLAccounts.ImportedInvoice IsNot Nothing Then
                    xGLAccounts.ImportedInvoice.PCIGroup = xPCIGroup
                End If
            Next
            _uow.CommitChanges()
            xPCI = Nothing

            ' Receivables also take invoices that have a document number but no GL account yet, so
            ' invoices not turned into accounts still appear in the balance. Invoices that do have
            ' an account were already covered through that account above.
            If _PartnerType = ePartnerType.eReceivables Then
                Dim InvoiceAccounts As XPCollection(Of InvoiceHeader) = New XPCollection(Of InvoiceHeader)(PersistentCriteriaEvaluationBehavior.InTransaction, _uow, CriteriaOperator.Parse("IsDeleted=False and isnull(DocumentNumber)=False and CustomersFrom.Oid=? and Customers.Oid=? and ConnectInfo=? and IsEditable=False and isnull(GLAccounts)=True", _CustomersFrom.Oid, _Customers.Oid, _ConnectInfo))
                For Each xInvoiceHeader In InvoiceAccounts
                    xPCI = New PCIDetail(_uow)
                    xPCI.InvoiceHeader = xInvoiceHeader

                    xPCI.MainType = "01-Account"
                    xPCI.CustomersFrom = _uow.GetObjectByKey(Of CustomersFrom)(_CustomersFrom.Oid)
                    xPCI.Customers = _uow.GetObjectByKey(Of Customers)(_Customers.Oid)
                    xPCI.PartnerType = _PartnerType
                    xPCI.ConnectInfo = _ConnectInfo
                    xPCI.DocumentNumber = xInvoiceHeader.DocumentNumber
                    xPCI.CurrencyName = xInvoiceHeader.CurrencyName
                    xPCI.DateExecution = xInvoiceHeader.DateExecution
                    xPCI.DateCreated = xInvoiceHeader.DateCreated
                    xPCI.DateExecution_Account = xInvoiceHeader.DateExecution
                    xPCI.DatePayment_Account = xInvoiceHeader.DatePayment
                    ' The detail Description is the invoice's document number, while a group
                    ' created here takes the invoice's own Description.
                    xPCI.Paymode_Account = If(xInvoiceHeader.PaymentOption Is Nothing, ePayMode.InTransfer, xInvoiceHeader.PaymentOption.PayMode)
                    xPCI.CurrencyName_Account = xInvoiceHeader.CurrencyName
                    xPCI.AmountDEV_Account = xInvoiceHeader.TotalBruttoDEV
                    xPCI.AmountHUF_Account = xInvoiceHeader.TotalBruttoHUF
                    xPCI.Description = xInvoiceHeader.DocumentNumber

                    xCurrencyName = xInvoiceHeader.CurrencyName
                    xDateExecution = xInvoiceHeader.DateExecution
                    xDatePayment = xInvoiceHeader.DatePayment

                    ' The group is created here only if no account matched above. In that case
                    ' this first invoice supplies the account-side fields.
                    If xPCIGroup Is Nothing Then
                        ''Group
                        xPCIGroup = New PCIGroup(_uow)
                        xPCIGroup.CustomersFrom = _uow.GetObjectByKey(Of CustomersFrom)(_CustomersFrom.Oid)
                        xPCIGroup.Customers = _uow.GetObjectByKey(Of Customers)(_Customers.Oid)
                        xPCIGroup.PartnerType = _PartnerType
                        xPCIGroup.ConnectInfo = _ConnectInfo
                        xPCIGroup.DocumentNumber = xInvoiceHeader.DocumentNumber
                        xPCIGroup.Description = xInvoiceHeader.Description
                        xPCIGroup.CurrencyName = xCurrencyName
                        xPCIGroup.CurrencyName_Account = xCurrencyName
                        xPCIGroup.DateCreated_Account = xInvoiceHeader.DateCreated
                        xPCIGroup.DateExecution_Account = xDateExecution
                        xPCIGroup.DatePayment_Account = xInvoiceHeader.DatePayment
                        xPCIGroup.Paymode_Account = If(xInvoiceHeader.PaymentOption Is Nothing, ePayMode.InTransfer, xInvoiceHeader.PaymentOption.PayMode)
                        xPCIGroup.InvoiceHeader = xInvoiceHeader
                        xPCIGroup.AmountDEV_Account = xInvoiceHeader.TotalBruttoDEV
                        xPCIGroup.AmountHUF_Account = xInvoiceHeader.TotalBruttoHUF
                    End If
                    xPCI.PCIGroup = xPCIGroup

                    xPCI.BallanceDEV += xInvoiceHeader.TotalBruttoDEV
                    xPCI.BallanceHUF += xInvoiceHeader.TotalBruttoHUF
                    xPCIGroup.BallanceDEV += xInvoiceHeader.TotalBruttoDEV
                    xPCIGroup.BallanceHUF += xInvoiceHeader.TotalBruttoHUF

                    ' Every invoice taken here is relinked to the group, whether or not it created
                    ' it.
                    xInvoiceHeader.PCIGroup = xPCIGroup
                Next
            End If
            _uow.CommitChanges()
            xPCI = Nothing

            ' Payables take registry headers that are not reversed, not deleted and not editable,
            ' and have no GL account yet, filtered further by the accept state and main-type
            ' values in the criteria. The amounts, dates, currency and pay mode come from the
            ' F_-prefixed fields, and the pay mode is used as stored, with no default.
            If _PartnerType = ePartnerType.ePayabels Then
                Dim RegistryPayabels As XPCollection(Of RegistryHeader) = New XPCollection(Of RegistryHeader)(PersistentCriteriaEvaluationBehavior.InTransaction, _uow, CriteriaOperator.Parse("IsStorno=False and IsDeleted=False and RegistryAcceptState=0 and RegistryType.RegistryMainType in (0,2,4) and CustomersFrom.Oid=? and Customers.Oid=? and F_ConnectInfo=? and IsEditable=False and isnull(F_GLAccounts)=True", _CustomersFrom.Oid, _Customers.Oid, _ConnectInfo))
                For Each xRegistryHeader In RegistryPayabels
                    xPCI = New PCIDetail(_uow)
                    xPCI.RegistryHeader = xRegistryHeader

                    xPCI.MainType = "01-Account"
                    xPCI.CustomersFrom = _uow.GetObjectByKey(Of CustomersFrom)(_CustomersFrom.Oid)
                    xPCI.Customers = _uow.GetObjectByKey(Of Customers)(_Customers.Oid)
                    xPCI.PartnerType = _PartnerType
                    xPCI.ConnectInfo = _ConnectInfo

                    xPCI.DocumentNumber = xRegistryHeader.DocumentNumber
                    xPCI.CurrencyName = xRegistryHeader.F_CurrencyName
                    xPCI.DateExecution = xRegistryHeader.F_DateExecution
                    xPCI.DateCreated = xRegistryHeader.DateCreated
                    xPCI.DatePayment_Account = xRegistryHeader.F_DatePayment
                    xPCI.Paymode_Account = xRegistryHeader.F_PayMode
                    xPCI.DateExecution_Account = xRegistryHeader.F_DateExecution
                    xPCI.CurrencyName_Account = xRegistryHeader.F_CurrencyName
                    xPCI.AmountDEV_Account = xRegistryHeader.F_AmountBruttoDEV
                    xPCI.AmountHUF_Account = xRegistryHeader.F_AmountBruttoHUF

                    xCurrencyName = xRegistryHeader.F_CurrencyName
                    xDateExecution = xRegistryHeader.F_DateExecution
                    xDatePayment = xRegistryHeader.F_DatePayment

                    xPCI.RegistryNumber = xRegistryHeader.RegistryNumber

                    If xPCIGroup Is Nothing Then
                        ''Group
                        xPCIGroup = New PCIGroup(_uow)
                        xPCIGroup.CustomersFrom = _uow.GetObjectByKey(Of CustomersFrom)(_CustomersFrom.Oid)
                        xPCIGroup.Customers = _uow.GetObjectByKey(Of Customers)(_Customers.Oid)
                        xPCIGroup.PartnerType = _PartnerType
                        xPCIGroup.ConnectInfo = _ConnectInfo
                        xPCIGroup.DocumentNumber = xRegistryHeader.DocumentNumber
                        ' A group created from a registry header uses its ShortName as description
                        ' and links the header, so the bank-transfer allocation at the end can
                        ' run.
                        xPCIGroup.Description = xRegistryHeader.ShortName

                        xPCIGroup.RegistryHeader = xRegistryHeader
                        xPCIGroup.CurrencyName = xCurrencyName

                        xPCIGroup.CurrencyName_Account = xCurrencyName
                        xPCIGroup.DateCreated_Account = xRegistryHeader.F_DateCreated
                        xPCIGroup.DateExecution_Account = xDateExecution
                        xPCIGroup.DatePayment_Account = xRegistryHeader.F_DatePayment
                        xPCIGroup.Paymode_Account = xRegistryHeader.F_PayMode
                        xPCIGroup.AmountDEV_Account = xRegistryHeader.F_AmountBruttoDEV
                        xPCIGroup.AmountHUF_Account = xRegistryHeader.F_AmountBruttoHUF
                        xPCIGroup.RegistryNumber = xRegistryHeader.RegistryNumber
                    End If
                    xPCI.PCIGroup = xPCIGroup

                    xPCI.BallanceDEV += xRegistryHeader.F_AmountBruttoDEV
                    xPCI.BallanceHUF += xRegistryHeader.F_AmountBruttoHUF
                    xPCIGroup.BallanceDEV += xRegistryHeader.F_AmountBruttoDEV
                    xPCIGroup.BallanceHUF += xRegistryHeader.F_AmountBruttoHUF
                Next
            End If
            _uow.CommitChanges()
            xPCI = Nothing

            ' GL document rows for this key, taken only from non-deleted headers whose document
            ' type is in the listed set, become payment-side details. Each row's signed amount is
            ' added to the group balance.
            Dim xPCICollection As XPCollection(Of GLRows) = New XPCollection(Of GLRows)(PersistentCriteriaEvaluationBehavior.InTransaction, _uow, CriteriaOperator.Parse("GLHeader.IsDeleted=False and GLHeader.CustomersFrom.Oid=? and Customer.Oid=? and PartnerType=? and ConnectInfo=? and GLHeader.GLDocumentType in (0,2,3,4,5)", _CustomersFrom.Oid, _Customers.Oid, _PartnerType, _ConnectInfo))
            For Each xGLRows In xPCICollection
                ' Mixed documents contribute only their default-statement rows. Every other row of
                ' a mixed document is passed over without a detail.
                If xGLRows.GLHeader.GLDocumentType = eGLDocumentType.eGLMixed And xGLRows.GLRowsType <> eGLRowsType.eGLDefaultStatement Then
                Else
                    xPCI = New PCIDetail(_uow)

                    xPCI.GLRows = xGLRows
                    ' If no account, invoice or registry header produced a group, the first GL row
                    ' creates one. Its account-side fields stay empty, with a NotSet pay mode and
                    ' zero amounts, and no invoice or registry header is linked.
                    If xPCIGroup Is Nothing Then
                        ''Group
                        xPCIGroup = New PCIGroup(_uow)
                        xPCIGroup.CustomersFrom = _uow.GetObjectByKey(Of CustomersFrom)(_CustomersFrom.Oid)
                        xPCIGroup.Customers = _uow.GetObjectByKey(Of Customers)(_Customers.Oid)
                        xPCIGroup.PartnerType = _PartnerType
                        xPCIGroup.ConnectInfo = _ConnectInfo
                        xPCIGroup.CurrencyName = xGLRows.GLHeader.CurrencyName
                        xPCIGroup.DateCreated_Account = Nothing
                        xPCIGroup.CurrencyName_Account = Nothing
                        xPCIGroup.DateExecution_Account = Nothing
                        xPCIGroup.DatePayment_Account = Nothing
                        xPCIGroup.Paymode_Account = ePayMode.NotSet
                        xPCIGroup.AmountDEV_Account = 0
                        xPCIGroup.AmountHUF_Account = 0
                    End If

                    xPCI.PCIGroup = xPCIGroup
                    ' The MainType prefix orders the detail kinds. "01-Account" is used for the
                    ' sources above. Mixed and late charge share the "06" prefix. The end of the
                    ' method tests only the "02", "03" and "04" strings.
                    Select Case xGLRows.GLHeader.GLDocumentType
                        Case eGLDocumentType.eGLMixed
                            xPCI.MainType = "06-Mixed"
                        Case eGLDocumentType.eGLBank
                            xPCI.MainType = "02-Bank"
                        Case eGLDocumentType.eGLCassa
                            xPCI.MainType = "03-Cassa"
                        Case eGLDocumentType.eGLCompensation
                            xPCI.MainType = "04-Compensation"
                        Case eGLDocumentType.eGLRateDiff
                            xPCI.MainType = "05-Ratediff"
                        Case eGLDocumentType.eLateCharge
                            xPCI.MainType = "06-Latecharge"
                    End Select
                    xPCI.CustomersFrom = _uow.GetObjectByKey(Of CustomersFrom)(_CustomersFrom.Oid)
                    xPCI.Customers = _uow.GetObjectByKey(Of Customers)(_Customers.Oid)
                    xPCI.PartnerType = _PartnerType
                    xPCI.ConnectInfo = _ConnectInfo
                    xPCI.DocumentNumber = xGLRows.GLHeader.DocumentNumber
                    xPCI.CurrencyName = xGLRows.GLHeader.CurrencyName
                    xPCI.DateExecution = xGLRows.GLHeader.DateExecution
                    xPCI.DateCreated = xGLRows.GLHeader.DateCreated

                    ' Payment rows carry no account amount. Their effect is recorded only in
                    ' BallanceDEV and BallanceHUF.
                    xPCI.AmountDEV_Account = 0
                    xPCI.AmountHUF_Account = 0

                    ' The description is the liquid asset's short name, or the "<NINCS>" marker
                    ' when there is none, followed by the GL document number.
                    If xGLRows.LiquidAssets IsNot Nothing Then
                        xPCI.Description = xGLRows.LiquidAssets.ShortName & ", " & xGLRows.GLHeader.DocumentNumber
                    Else
                        xPCI.Description = "<NINCS>" & ", " & xGLRows.GLHeader.DocumentNumber
                    End If

                    ' xCurrencyName is set only if at least one account, invoice or registry
                    ' header was processed. It then holds the currency of the last one, and its
                    ' dates are copied onto every payment detail.
                    If xCurrencyName IsNot Nothing Then
                        xPCI.DateExecution_Account = xDateExecution
                        xPCI.CurrencyName_Account = xCurrencyName
                        xPCI.DatePayment_Account = xDatePayment

                        ' For payables, an incoming amount is positive and an outgoing amount
                        ' negative. Receivables use the opposite signs. If both In and Out are
                        ' non-zero, the Out test runs second and its value wins. Example for
                        ' receivables: InAmountHUF=5000 and OutAmountHUF=0 give BallanceHUF=-5000.
                        Select Case _PartnerType
                            Case ePartnerType.ePayabels
                                If xGLRows.InAmountHUF <> 0 Then xPCI.BallanceHUF = xGLRows.InAmountHUF
                                If xGLRows.OutAmountHUF <> 0 Then xPCI.BallanceHUF = xGLRows.OutAmountHUF * -1
                                ' The Is test compares object references. A row in the account's
                                ' own currency uses InAmountDEV and OutAmountDEV.
                                If xGLRows.InAmountDEV <> 0 And xGLRows.GLHeader.CurrencyName Is xCurrencyName Then xPCI.BallanceDEV = xGLRows.InAmountDEV
                                If xGLRows.OutAmountDEV <> 0 And xGLRows.GLHeader.CurrencyName Is xCurrencyName Then xPCI.BallanceDEV = xGLRows.OutAmountDEV * -1

                                ' A row in another currency uses the DEV2 columns, but only when
                                ' the account currency is not HUF. Otherwise BallanceDEV keeps its
                                ' starting value.
                                If xGLRows.InAmountDEV2 <> 0 And xGLRows.GLHeader.CurrencyName IsNot xCurrencyName And xCurrencyName.ShortName <> "HUF" Then xPCI.BallanceDEV = xGLRows.InAmountDEV2
                                If xGLRows.OutAmountDEV2 <> 0 And xGLRows.GLHeader.CurrencyName IsNot xCurrencyName And xCurrencyName.ShortName <> "HUF" Then xPCI.BallanceDEV = xGLRows.OutAmountDEV2 * -1
                            Case ePartnerType.eReceivables
                                If xGLRows.InAmountHUF <> 0 Then xPCI.BallanceHUF = xGLRows.InAmountHUF * -1
                                If xGLRows.OutAmountHUF <> 0 Then xPCI.BallanceHUF = xGLRows.OutAmountHUF
                                If xGLRows.InAmountDEV <> 0 And xGLRows.GLHeader.CurrencyName Is xCurrencyName Then xPCI.BallanceDEV = xGLRows.InAmountDEV * -1
                                If xGLRows.OutAmountDEV <> 0 And xGLRows.GLHeader.CurrencyName Is xCurrencyName Then xPCI.BallanceDEV = xGLRows.OutAmountDEV

                                If xGLRows.InAmountDEV2 <> 0 And xGLRows.GLHeader.CurrencyName IsNot xCurrencyName And xCurrencyName.ShortName <> "HUF" Then xPCI.BallanceDEV = xGLRows.InAmountDEV2 * -1
                                If xGLRows.OutAmountDEV2 <> 0 And xGLRows.GLHeader.CurrencyName IsNot xCurrencyName And xCurrencyName.ShortName <> "HUF" Then xPCI.BallanceDEV = xGLRows.OutAmountDEV2
                        End Select
                    Else
                        ' With no account currency known, DatePayment_Account is not set and the
                        ' plain DEV columns are always used, with the same signs as above.
                        xPCI.DateExecution_Account = Nothing
                        xPCI.CurrencyName_Account = Nothing
                        Select Case _PartnerType
                            Case ePartnerType.ePayabels
                                If xGLRows.InAmountHUF <> 0 Then xPCI.BallanceHUF = xGLRows.InAmountHUF
                                If xGLRows.OutAmountHUF <> 0 Then xPCI.BallanceHUF = xGLRows.OutAmountHUF * -1
                                If xGLRows.InAmountDEV <> 0 Then xPCI.BallanceDEV = xGLRows.InAmountDEV
                                If xGLRows.OutAmountDEV <> 0 Then xPCI.BallanceDEV = xGLRows.OutAmountDEV * -1
                            Case ePartnerType.eReceivables
                                If xGLRows.InAmountHUF <> 0 Then xPCI.BallanceHUF = xGLRows.InAmountHUF * -1
                                If xGLRows.OutAmountHUF <> 0 Then xPCI.BallanceHUF = xGLRows.OutAmountHUF
                                If xGLRows.InAmountDEV <> 0 Then xPCI.BallanceDEV = xGLRows.InAmountDEV * -1
                                If xGLRows.OutAmountDEV <> 0 Then xPCI.BallanceDEV = xGLRows.OutAmountDEV
                        End Select
                    End If

                    ' The group balance is the sum of every detail balance, so this step has to
                    ' follow the sign logic above.
                    xPCIGroup.BallanceDEV += xPCI.BallanceDEV
                    xPCIGroup.BallanceHUF += xPCI.BallanceHUF
                End If
            Next
            _uow.CommitChanges()

            ' This step runs only when at least one record produced a group. It reloads that
            ' group's details sorted by DateExecution, newest first.
            If xPCIGroup IsNot Nothing Then
                Dim xPCICollection1 As XPCollection(Of PCIDetail) = New XPCollection(Of PCIDetail)(_uow, CriteriaOperator.Parse("PCIGroup.Oid=?", xPCIGroup.Oid))
                xPCICollection1.Sorting.Add(New SortProperty("DateExecution", DevExpress.Xpo.DB.SortingDirection.Descending))
                Dim FirstLastConnection As Boolean = False
                For Each xPCI In xPCICollection1
                    ' The group's BallanceRateDiff and BallanceState are copied onto each detail,
                    ' with a save and commit for every one.
                    xPCI.BallanceRateDiff = xPCIGroup.BallanceRateDiff
                    xPCI.BallanceState = xPCIGroup.BallanceState

                    xPCI.Save()
                    _uow.CommitChanges()

                    ' Because the list is newest first, the first bank, cassa or compensation
                    ' detail found is the latest one. Its DateExecution becomes the group's
                    ' DateLastConnected, and the flag stops later details from overwriting it.
                    If FirstLastConnection = False Then
                        Select Case xPCI.MainType
                            Case "02-Bank", "03-Cassa", "04-Compensation"
                                xPCI.PCIGroup.DateLastConnected = xPCI.DateExecution
                                FirstLastConnection = True
                                _uow.CommitChanges()
                        End Select
                    End If
                Next

                ' The installment allocation runs only for an invoice-linked group with at least
                ' one InvoiceHold and a HUF account currency.
                If xPCIGroup.InvoiceHeader IsNot Nothing Then
                    If xPCIGroup.InvoiceHeader.InvoiceHold IsNot Nothing Then
                        If xPCIGroup.InvoiceHeader.InvoiceHold.Count > 0 Then
                            If xPCIGroup.CurrencyName_Account.ShortName = "HUF" Then
                                ' HUFFEV is the paid part of the account: the gross HUF amount
                                ' minus the open balance. Example: AmountHUF_Account=100000 and
                                ' BallanceHUF=40000 give HUFFEV=60000.
                                Dim HUFFEV As Double = xPCIGroup.AmountHUF_Account - xPCIGroup.BallanceHUF
                                ' When nothing has been paid (HUFFEV zero or negative), every
                                ' installment is set fully open.
                                If HUFFEV > 0 Then
                                    ' Installments are filled in order of DatePayment, earliest
                                    ' first, so payments settle the oldest installments before
                                    ' later ones.
                                    xPCIGroup.InvoiceHeader.InvoiceHold.Sorting.Add(New SortProperty("DatePayment", DevExpress.Xpo.DB.SortingDirection.Ascending))
                                    ''visszaállítom az eredeti értékeiket''
                                    Dim xInvoiceHold As InvoiceHold
                                    ' All installments are cleared to 0 first. The loop below can
                                    ' stop early, and installments after the stop must not keep
                                    ' values from an earlier run.
                                    For Each xInvoiceHold In xPCIGroup.InvoiceHeader.InvoiceHold
                                        xInvoiceHold.BallanceHUF = 0
                                    Next
                                    ''visszaállítom az eredeti értékeiket''

                                    For Each xInvoiceHold In xPCIGroup.InvoiceHeader.InvoiceHold
                                        ' This loop puts the paid amount on each installment in
                                        ' turn. Example: with HUFFEV=60000 and two installments of
                                        ' 50000, the first gets 50000 (HUFFEV drops to 10000) and
                                        ' the second gets 10000, then the loop exits. A remainder
                                        ' exactly equal to an installment goes to the else branch
                                        ' and ends the loop there.
                                        If HUFFEV > xInvoiceHold.AmountHUF Then
                                            xInvoiceHold.BallanceHUF = xInvoiceHold.AmountHUF
                                            HUFFEV -= xInvoiceHold.AmountHUF
                                        Else
                                            xInvoiceHold.BallanceHUF = HUFFEV
                                            Exit For
                                        End If

                                    Next
                                    ' The paid amount is turned into the open amount per
                                    ' installment. In the example, 50000-50000=0 and
                                    ' 50000-10000=40000, which adds up to the group's open balance
                                    ' of 40000.
                                    For Each xInvoiceHold In xPCIGroup.InvoiceHeader.InvoiceHold
                                        xInvoiceHold.BallanceHUF = xInvoiceHold.AmountHUF - xInvoiceHold.BallanceHUF
                                    Next
                                Else
                                    For Each xOpenHold As InvoiceHold In xPCIGroup.InvoiceHeader.InvoiceHold
                                        xOpenHold.BallanceHUF = xOpenHold.AmountHUF
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
                _uow.CommitChanges()


                ' The same paid-amount allocation as for invoice installments, applied to the
                ' registry header's bank transfers. It runs only for a registry-linked group with
                ' at least one transfer and a HUF account currency.
                If xPCIGroup.RegistryHeader IsNot Nothing Then
                    If xPCIGroup.RegistryHeader.RegistryBankTransfer IsNot Nothing Then
                        If xPCIGroup.RegistryHeader.RegistryBankTransfer.Count > 0 Then
                            If xPCIGroup.CurrencyName_Account.ShortName = "HUF" Then
                                ' The paid HUF part is computed exactly as for invoices. Zero or
                                ' negative means every transfer is left fully open.
                                Dim HUFFEV As Double = xPCIGroup.AmountHUF_Account - xPCIGroup.BallanceHUF
                                If HUFFEV > 0 Then
                                    ' Transfers are filled earliest DatePayment first, after each
                                    ' BallanceHUF is reset to 0 so the early exit cannot leave old
                                    ' values behind.
                                    xPCIGroup.RegistryHeader.RegistryBankTransfer.Sorting.Add(New SortProperty("DatePayment", DevExpress.Xpo.DB.SortingDirection.Ascending))

                                    ''visszaállítom az eredeti értékeiket''
                                    Dim xRegistryHold As RegistryBankTransfer
                                    For Each xRegistryHold In xPCIGroup.RegistryHeader.RegistryBankTransfer
                                        xRegistryHold.BallanceHUF = 0
                                    Next
                                    ''visszaállítom az eredeti értékeiket''

                                    For Each xRegistryHold In xPCIGroup.RegistryHeader.RegistryBankTransfer
                                        If HUFFEV > xRegistryHold.AmountHUF Then
                                            xRegistryHold.BallanceHUF = xRegistryHold.AmountHUF
                                            HUFFEV -= xRegistryHold.AmountHUF
                                        Else
                                            xRegistryHold.BallanceHUF = HUFFEV
                                            Exit For
                                        End If
                                    Next
                                    ' Each transfer's stored BallanceHUF becomes its open
                                    ' remainder, AmountHUF minus the paid part given to it above.
                                    For Each xRegistryHold In xPCIGroup.RegistryHeader.RegistryBankTransfer
                                        xRegistryHold.BallanceHUF = xRegistryHold.AmountHUF - xRegistryHold.BallanceHUF
                                    Next
                                Else
                                    For Each xOpenHold As RegistryBankTransfer In xPCIGroup.RegistryHeader.RegistryBankTransfer
                                        xOpenHold.BallanceHUF = xOpenHold.AmountHUF
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
                _uow.CommitChanges()
            End If
            _uow.CommitChanges()
        Catch ex As Exception
            ' The error entry uses a new UnitOfWork on the same data layer. It commits on its own,
            ' without the pending changes of the failing _uow. It stores the exception message
            ' with the ConnectInfo on the next line.
            Dim xuow As UnitOfWork = New UnitOfWork(_uow.DataLayer)
            Dim ErrorLog As ErrorLog = New ErrorLog(xuow)
            ErrorLog.Description = ex.Message.ToString
            ErrorLog.Description &= "" & vbCrLf & _ConnectInfo
            ErrorLog.Save()
            xuow.CommitChanges()
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Only acts when the object is a RegistryHeader. It fetches the audit entries recorded for
    ''' that object in the given unit of work and matches each by property name. Objects of any
    ''' other type return without any work.
    ''' </summary>
    Public Sub CorrectPCI(ByVal _uow As UnitOfWork, ByVal _Object As Object)

        If TypeOf _Object Is RegistryHeader Then
            Dim xList As XPCollection(Of DevExpress.Persistent.BaseImpl.AuditDataItemPersistent) = AuditedObjectWeakReference.GetAuditTrail(_uow, _Object)
            For Each xListItem As DevExpress.Persistent.BaseImpl.AuditDataItemPersistent In xList
                Select Case xListItem.PropertyName
                    Case "DocumentNumber"
                End Select
            Next
        End If
    End Sub

End Module
